''' <summary>
''' Files handed from the archive centre to one record's archive: the record or general folder
''' they go to, the source key that archive writes under, the staging that holds the copies and
''' the pending entries (IDNumber 0) to save.
''' </summary>
Public NotInheritable Class VelratoArchiveImportRequest
    Public Property Target As VelratoArchiveFileRef
    Public Property SourceKey As String = ""
    Public Property Staging As SilaArchiveStaging
    Public ReadOnly Property Entries As New List(Of SilaArchiveEntry)
End Class
