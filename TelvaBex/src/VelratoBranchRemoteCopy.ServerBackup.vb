Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading

' The server half of a pull over the company connection: the copy-only backup made in the
' company server's own backup folder, and the reads of that file in chunks.
Partial Public NotInheritable Class VelratoBranchRemoteCopy

    ''' <summary>
    ''' Backs the company database up to one file in the server's backup folder and returns the
    ''' plan of that file: its path, size and hash as the server reads them back.
    ''' </summary>
    Private Shared Function MakeRemoteBackup(login As SqlConnection, companyCs As String, source As String, profile As SilaBranchLocalProfile,
                                             workFolder As String, progress As IProgress(Of String), token As CancellationToken) As RemotePlan
        Dim plan As New RemotePlan() With {.SeedId = Guid.NewGuid()}
        Dim remotePath = RemoteBackupFolder(login) & "\" & SilaBranchSeedService.CopyFileName(source, profile.BranchID, Date.Now)
        Say(progress, CloudPreparingLine)
        Try
            SilaBranchSeedService.Exec(login, SilaBranchSeedService.BuildBackupSql(source, False), "@p", remotePath)
        Catch ex As SqlException When IsNoRight(ex)
            Throw New RemoteStop("no_right", NoRightLine, "backup " & SilaBranchSeedService.SqlNumbers(ex))
        End Try
        token.ThrowIfCancellationRequested()
        Dim size As Long, hash As String = Nothing
        If Not RemoteInfo(login, remotePath, size, hash) Then Throw New RemoteStop("failed", FailedLine, "backup file not readable")
        plan.Stripes.Add(New RemoteStripe() With {.RemotePath = remotePath, .Size = size, .Hash = hash})
        Return plan
    End Function

    ''' <summary>
    ''' Reads up to <paramref name="want"/> bytes of a server file from <paramref name="position"/>.
    ''' A read that fails on the connection clears <paramref name="network"/> and stops the pull
    ''' as interrupted, so the next run resumes from the bytes already on disk.
    ''' </summary>
    Private Shared Function ReadChunk(m As SqlConnection, remotePath As String, position As Long, want As Long, ByRef network As Boolean) As Byte()
        Dim piece As Byte()
        Try
            Using command As New SqlCommand("SELECT SUBSTRING(x.BulkColumn,@from,@count) FROM OPENROWSET(BULK " & Literal(remotePath) & ", SINGLE_BLOB) AS x", m) With {.CommandTimeout = 0}
                command.Parameters.Add("@from", SqlDbType.BigInt).Value = position + 1L
                command.Parameters.Add("@count", SqlDbType.BigInt).Value = want
                Dim value = command.ExecuteScalar()
                piece = If(value Is Nothing OrElse IsDBNull(value), New Byte() {}, CType(value, Byte()))
            End Using
        Catch ex As SqlException When Not IsNoRight(ex) AndAlso Not IsMissingFile(ex)
            network = False
            Throw New RemoteStop("failed", InterruptedLine, "chunk " & SilaBranchSeedService.SqlNumbers(ex))
        End Try
        network = True
        If piece.Length = 0 Then Throw New RemoteStop("failed", InterruptedLine, "empty chunk at " & position.ToString(CultureInfo.InvariantCulture))
        Return piece
    End Function

End Class
