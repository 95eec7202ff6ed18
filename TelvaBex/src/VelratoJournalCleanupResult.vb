''' <summary>
''' Returns old trees from a journal cleanup as a table that starts empty, along with an error
''' message that defaults to empty.
''' </summary>
Public NotInheritable Class VelratoJournalCleanupResult
    Public Property OldTrees As New DataTable
    Public Property ErrorMessage As String = ""
End Class
