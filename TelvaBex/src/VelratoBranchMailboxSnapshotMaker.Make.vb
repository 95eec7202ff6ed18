' Builds an encrypted mailbox snapshot in one pass. The company keys and desktop devices are read
' first, and each device's settled request sequence is recorded as coverage. A copy-only backup is
' then taken over the master connection, and the backup is encrypted under one content key. That
' key is wrapped separately for each device, and the finished manifest is signed. The content key
' and the plain backup file are shared by the Try and Finally blocks, so both are cleaned up after
' success, failure or cancellation.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading

Partial Public NotInheritable Class VelratoBranchMailboxSnapshotMaker

    ''' <summary>
    ''' Makes the mailbox snapshot of the company database: a copy-only backup in the engine's
    ''' backup folder, encrypted into <paramref name="folder"/> under a new content key that is
    ''' sealed for every desktop device, and a manifest signed with the company key. Coverage is
    ''' read before the backup, so every request it names as settled is inside the copy. The plain
    ''' backup is deleted in every case. Status: ok, no_keys, no_devices, no_right or failed.
    ''' </summary>
    Public Shared Function Make(companyConnectionString As String, folder As String, token As CancellationToken) As VelratoBranchMailboxSnapshotMade
        ' A fresh id on every call, used for both the manifest and the cipher file name.
        Dim made As New VelratoBranchMailboxSnapshotMade() With {.SnapshotId = Guid.NewGuid()}
        Dim publicKey As String = Nothing, privateKey As String = Nothing
        If Not ReadCompanyKeys(companyConnectionString, publicKey, privateKey) Then
            ' Both early exits return before any connection, key or file exists, so nothing needs
            ' cleaning up.
            made.Status = "no_keys" : Return made
        End If
        Dim devices = ReadDevices(companyConnectionString)
        If devices.Count = 0 Then
            made.Status = "no_devices" : Return made
        End If
        Dim manifest As New SilaBranchSnapshotManifest() With {
            .SnapshotId = made.SnapshotId, .MailboxId = SilaMailboxIdentity.MailboxIdFor(publicKey),
            .CreatedUtc = DateTime.UtcNow, .ProgramVersion = VelratoBranchRemoteCopy.ProgramVersionProvider()}
        ' A device whose answers file has a status other than "ok" is recorded as settled through
        ' 0. For example, "ok" with sequence 57 records 57, and any other status records 0.
        For Each device In devices
            token.ThrowIfCancellationRequested()
            Dim answers = SilaOfflineAnswersFile.Build(companyConnectionString, device.DeviceKey)
            manifest.Coverage.Add(New SilaBranchSnapshotCoverage() With {
                .DeviceKey = device.DeviceKey, .SettledThroughSeq = If(answers.Status = "ok", answers.SettledThroughSeq, 0L)})
        Next
        ' Assigned only after the folder check passes, so an earlier exit hands DeletePlain a
        ' Nothing path.
        Dim plainPath As String = Nothing
        Dim contentKey = SilaBranchSnapshotEnvelope.NewContentKey()
        Using m As New SqlConnection(SilaBranchSeedService.MasterConnection(companyConnectionString))
            Try
                m.Open()
                Dim backupFolder = EngineBackupFolder(m)
                If Not CanWriteIn(backupFolder) Then
                    ' Returning here still runs the Finally block, which clears the key.
                    made.Status = "no_right" : made.Detail = "backup folder not reachable" : Return made
                End If
                plainPath = Path.Combine(backupFolder, PlainFileName)
                Dim database = New SqlConnectionStringBuilder(companyConnectionString).InitialCatalog
                SilaBranchSeedService.Exec(m, SilaBranchSeedService.BuildBackupSql(database, False), "@p", plainPath)
                manifest.BackupFinishedUtc = DateTime.UtcNow
                ' PARSENAME part 4 is the first dotted field of the version, so "15.0.2000.5"
                ' gives 15.
                manifest.SqlMajor = Convert.ToInt32(SilaBranchSeedService.Scalar(m,
                    "SELECT CONVERT(int,PARSENAME(CONVERT(nvarchar(128),SERVERPROPERTY('ProductVersion')),4))"), Globalization.CultureInfo.InvariantCulture)
                token.ThrowIfCancellationRequested()
                ' Set before encryption starts, so a later failure still leaves this path on the
                ' result.
                made.CipherPath = Path.Combine(folder, "snapshot-" & made.SnapshotId.ToString("N") & ".cipher")
                Dim info = SilaBranchSnapshotEnvelope.EncryptFile(plainPath, made.CipherPath, contentKey, token)
                manifest.PlainSize = info.PlainSize : manifest.PlainSha256 = info.PlainSha256
                manifest.CipherSize = info.CipherSize : manifest.CipherSha256 = info.CipherSha256
                ' Every device receives the same content key, wrapped with that device's own
                ' SignKey.
                For Each device In devices
                    manifest.Keys.Add(New SilaBranchSnapshotKey() With {
                        .DeviceKey = device.DeviceKey, .Wrapped = SilaBranchSnapshotEnvelope.WrapKey(contentKey, device.SignKey)})
                Next
                ' Signed only after the sizes, hashes, coverage and keys are all filled in.
                made.ManifestBytes = SilaBranchSnapshotEnvelope.SignManifest(manifest, privateKey)
                made.BackupFinishedUtc = manifest.BackupFinishedUtc
                made.PlainSize = info.PlainSize : made.CipherSize = info.CipherSize
                made.Coverage.AddRange(manifest.Coverage)
                made.Status = "ok"
            Catch ex As SqlException When ex.Number = 262 OrElse ex.Number = 229
                made.Status = "no_right" : made.Detail = SilaBranchSeedService.SqlNumbers(ex)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is OperationCanceledException
                made.Status = "failed" : made.Detail = ex.GetType().Name
            Finally
                Array.Clear(contentKey, 0, contentKey.Length)
                DeletePlain(m, plainPath)
            End Try
        End Using
        Return made
    End Function

End Class
