''' <summary>
''' One save begun on a SilaSaveStatusBar: the record and company it was begun on, and its place
''' in the session's sequence, so only the latest save's result is shown.
''' </summary>
Public NotInheritable Class SilaSaveStatusOperation
    Friend ReadOnly Serial As Long
    Friend ReadOnly Company As String
    Friend ReadOnly RecordKey As String

    Friend Sub New(serial As Long, company As String, recordKey As String)
        Me.Serial = serial
        Me.Company = company
        Me.RecordKey = recordKey
    End Sub
End Class
