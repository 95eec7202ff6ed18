''' <summary>
''' Holds a migration run's ID, affected rows and backup path.
''' </summary>
Public NotInheritable Class VelratoBranchMigrationResult
    Public Property RunID As Long
    Public Property RowsAffected As Long
    Public Property BackupPath As String = ""
End Class
