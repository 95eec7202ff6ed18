Imports System.Data.SqlClient
Imports System.IO

' The backup step that Run calls (the same step as the service part's runner).
Partial Public NotInheritable Class SilaScheduledBackupRunner

    ''' <summary>
    ''' Backs the database up to bakPath through the master connection, then trims an oversized
    ''' log. BACKUP writes from the SQL Server side, so a file that does not appear here is a
    ''' failure.
    ''' </summary>
    Private Shared Sub BackupDatabase(masterConnectionString As String, [database] As String, bakPath As String)
        Using connection As New SqlConnection(masterConnectionString)
            connection.Open()
            Using command As New SqlCommand("BACKUP DATABASE @database TO DISK=@path WITH INIT, CHECKSUM", connection)
                command.CommandTimeout = 0
                command.Parameters.Add("@database", SqlDbType.NVarChar, 128).Value = [database]
                command.Parameters.Add("@path", SqlDbType.NVarChar, 4000).Value = bakPath
                command.ExecuteNonQuery()
            End Using
        End Using
        If Not File.Exists(bakPath) Then Throw New IOException("Backup file was not written.")
        TrimOversizedLog(New SqlConnectionStringBuilder(masterConnectionString) With {.InitialCatalog = [database]}.ConnectionString)
    End Sub
End Class
