''' <summary>
''' Holds a branch migration preview: per-branch table, mixed-journal count, total rows.
''' </summary>
Public NotInheritable Class VelratoBranchMigrationPreview
    Public Property ByBranch As DataTable
    Public Property MixedJournals As Integer
    Public Property TotalRows As Long
End Class
