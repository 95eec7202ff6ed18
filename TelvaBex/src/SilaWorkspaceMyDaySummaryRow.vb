''' <summary>
''' One row of the "my day" grid on the workspace home: pending documents of a module, the alerts
''' line or the last document worked on. The grid binds IconImage, Caption and CountText; a click
''' hands Kind, ModuleKey and the document's identity to the host.
''' </summary>
Public NotInheritable Class SilaWorkspaceMyDaySummaryRow
    Public Sub New(kind As String, moduleKey As String, caption As String, countText As String,
                   total As Integer, documentType As Integer, documentID As Long, sheetID As Long, iconImage As Image)
        Me.Kind = kind
        Me.ModuleKey = moduleKey
        Me.Caption = caption
        Me.CountText = countText
        Me.Total = total
        Me.DocumentType = documentType
        Me.DocumentID = documentID
        Me.SheetID = sheetID
        Me.IconImage = iconImage
    End Sub

    Public ReadOnly Property Kind As String
    Public ReadOnly Property ModuleKey As String
    Public ReadOnly Property Caption As String
    Public ReadOnly Property CountText As String
    Public ReadOnly Property Total As Integer
    Public ReadOnly Property DocumentType As Integer
    Public ReadOnly Property DocumentID As Long
    Public ReadOnly Property SheetID As Long
    Public ReadOnly Property IconImage As Image
End Class
