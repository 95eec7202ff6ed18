''' <summary>
''' One declared work-order card field: client token, storage type, and label.
''' </summary>
Public Class VelratoWorkOrderCardField
    ''' <summary>
    ''' Type is n, i, d or h. Any other code is handled as trimmed text.
    ''' </summary>
    Public Sub New(column As String, type As Char, caption As String)
        Me.Column = column
        Me.Type = type
        Me.Caption = caption
    End Sub

    Public ReadOnly Property Column As String
    Public ReadOnly Property Type As Char
    Public ReadOnly Property Caption As String
End Class

''' <summary>
''' Structured service result returned to the web-callable adapter.
''' </summary>
Public Class VelratoWorkOrderCardResult
    Public Sub New()
        ' Holds field captions, plus the lines caption, for edits that were not applied.
        Me.Conflicts = New List(Of String)()
    End Sub

    Public Property WorkOrderId As Long
    Public Property DocumentNo As String
    Public Property NumberUsed As Boolean
    Public Property Applied As Integer
    Public ReadOnly Property Conflicts As List(Of String)
End Class
