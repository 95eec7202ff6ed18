' Links a branch machine to a company database and carries the branch outbox there. The link is
' saved encrypted in the outbox store folder and read back to build a SQL connection string. That
' string is used to provision the store, deposit sealed documents, process them when needed, read
' results and mirror their states back to the branch. The shared fields schedule the automatic
' upload: the busy flags stop overlapping runs in the process, and failures push the next attempt
' further out. AutoUploadIfDue drives the periodic path. It sends first, then reconciles on
' success, or falls back to a mailbox pass when no link exists or transport fails.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' يربط جهاز الفرع بجهاز الشركة ويدير إرسال صندوق الفرع واستلام النتائج
''' والمطابقة التلقائية.
''' </summary>
Public NotInheritable Class VelratoBranchOutboxUpload
    ''' <summary>
    ''' ملف رابط الشركة في مجلد متجر الصندوق.
    ''' </summary>
    Private Const LinkFileName As String = "company-link.dat"

    ''' <summary>
    ''' Makes link values and the company version read convert the same way under any machine
    ''' culture.
    ''' </summary>
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Guards _nextUploadUtc and _backedOff together; the two busy flags use Interlocked instead.
    ''' </summary>
    Private Shared ReadOnly UploadGate As New Object()

    ''' <summary>
    ''' Earliest UTC time at which AutoUploadIfDue will run; MinValue means it is due at once.
    ''' </summary>
    Private Shared _nextUploadUtc As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Set to 1 through Interlocked.Exchange, so a concurrent ReadAnswersIfWaiting returns -1
    ''' instead of running twice.
    ''' </summary>
    Private Shared _answersBusy As Integer

    ''' <summary>
    ''' The same guard for AutoUploadIfDue, also read by AutoUploadRunning.
    ''' </summary>
    Private Shared _uploadBusy As Integer

    ''' <summary>
    ''' True only while the current wait came from a failed upload, which lets NoteCompanyBack
    ''' cancel that wait without touching the normal schedule.
    ''' </summary>
    Private Shared _backedOff As Boolean

    ''' <summary>
    ''' Blocks instances, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function LinkFilePath(storeFolder As String) As String
        ' A null folder becomes empty, so the path is just the bare file name.
        Return Path.Combine(If(storeFolder, String.Empty), LinkFileName)
    End Function

    Public Const AutoUploadEveryMinutes As Integer = 5

    Public Const AutoUploadBackoffMinutes As Integer = 30

    ''' <summary>
    ''' With 500 ms polls in OpenOutboxStoreForSend, this allows about 40 extra attempts.
    ''' </summary>
    Public Const InteractiveStoreWaitSeconds As Integer = 20

    ''' <summary>
    ''' Becomes the cancellation budget handed to company-side processing during an automatic send.
    ''' </summary>
    Public Const AutoUploadProcessBudgetSeconds As Integer = 90

    ''' <summary>
    ''' Uses the same store key as TryOpenOutboxStore, so both resolve to one folder.
    ''' </summary>
    Public Shared Function StoreFolderFor(branchConnectionString As String) As String
        Return VelratoBranchMachineStore.FolderFor(SilaBranchOutboxHost.StoreKeyFor(branchConnectionString))
    End Function

    Public Shared Sub SaveLink(storeFolder As String, link As SilaBranchCompanyLinkData)
        ' Nothing is written for a null or unusable link.
        If link Is Nothing OrElse Not link.IsUsable Then Throw New ArgumentException(NameOf(link))
        Dim json As New JObject()
        json("server") = New JValue(link.Server.Trim())
        json("database") = New JValue(link.Database.Trim())
        json("login") = New JValue(link.LoginName.Trim())
        ' Unlike the other fields, the password is stored untrimmed; only null becomes empty.
        json("password") = New JValue(If(link.Password, String.Empty))
        json("name") = New JValue((If(link.CompanyName, String.Empty)).Trim())
        ' The key is written only when true, and TryReadLink reads a missing key as false.
        If link.IsCloud Then
            json("cloud") = New JValue(True)
        End If
        Dim path As String = LinkFilePath(storeFolder)
        Directory.CreateDirectory(storeFolder)
        ' The payload goes to a uniquely named temp file and then replaces or becomes the link
        ' file, so the file is swapped whole rather than rewritten in place.
        Dim tmp As String = path & "." & Guid.NewGuid().ToString("N").Substring(0, 8) & ".tmp"
        ' الرابط يُخزَّن مغلَّفًا.
        File.WriteAllBytes(tmp, VelratoOfflineCrypto.Protect(
                           Encoding.UTF8.GetBytes(json.ToString(Newtonsoft.Json.Formatting.None)), True))
        If File.Exists(path) Then
            File.Replace(tmp, path, Nothing)
        Else
            File.Move(tmp, path)
        End If
        ' Mirrors the link only after the final file is in place.
        VelratoBranchMachineStore.MirrorLooseFile(storeFolder, path)
    End Sub

    Public Shared Function TryReadLink(storeFolder As String, ByRef link As SilaBranchCompanyLinkData) As Boolean
        ' Cleared first, so the caller sees Nothing on every False return.
        link = Nothing
        Try
            Dim path As String = LinkFilePath(storeFolder)
            If Not File.Exists(path) Then Return False
            Dim bytes As Byte() = File.ReadAllBytes(path)
            ' Files over 64 KiB are rejected before any decryption.
            If bytes.Length > 65536 Then Return False
            Dim json As JObject
            Using reader As New JsonTextReader(New StringReader(Encoding.UTF8.GetString(VelratoOfflineCrypto.Unprotect(bytes))))
                ' Keeps date-like strings as plain text and limits JSON nesting to six levels.
                reader.DateParseHandling = DateParseHandling.None
                reader.MaxDepth = 6
                json = JObject.Load(reader)
            End Using
            Dim value As New SilaBranchCompanyLinkData With {
                .Server = Convert.ToString(json("server"), Inv),
                .Database = Convert.ToString(json("database"), Inv),
                .LoginName = Convert.ToString(json("login"), Inv),
                .Password = Convert.ToString(json("password"), Inv),
                .CompanyName = Convert.ToString(json("name"), Inv),
                .IsCloud = json("cloud") IsNot Nothing AndAlso Convert.ToBoolean(json("cloud"), Inv)
            }
            ' A file that decrypts and parses but lacks required values counts as no link.
            If Not value.IsUsable Then Return False
            link = value
            Return True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Calls Trim on Server, Database and LoginName, so these must not be null.
    ''' </summary>
    Public Shared Function CompanyConnectionString(link As SilaBranchCompanyLinkData) As String
        Dim builder As New SqlConnectionStringBuilder With {
            .DataSource = link.Server.Trim(),
            .InitialCatalog = link.Database.Trim(),
            .IntegratedSecurity = False,
            .UserID = link.LoginName.Trim(),
            .Password = If(link.Password, String.Empty),
            .ConnectTimeout = 8,
            .TrustServerCertificate = True
        }
        ' Either the link flag or the database check marks a cloud company. It then switches to
        ' required encryption with certificate validation; other links keep the
        ' trusted-certificate setting.
        If link.IsCloud OrElse VelratoBranchCloudDevice.IsCloudCompany(link.Database) Then
            builder.Encrypt = True
            builder.TrustServerCertificate = False
        End If
        Return builder.ConnectionString
    End Function

    Public Shared Function TryOpenOutboxStore(branchConnectionString As String, ByRef reason As String) As VelratoOfflineStore
        reason = String.Empty
        ' Returns Nothing when the store cannot be opened, and reason is filled in by the machine
        ' store.
        Return VelratoBranchMachineStore.TryOpen(SilaBranchOutboxHost.StoreKeyFor(branchConnectionString), reason, False)
    End Function

    Friend Shared Function OpenOutboxStoreForSend(branchConnectionString As String, interactiveStoreWait As Boolean, ByRef reason As String) As VelratoOfflineStore
        Dim store As VelratoOfflineStore = TryOpenOutboxStore(branchConnectionString, reason)
        ' Non-interactive callers get a single attempt. Interactive callers poll every 500 ms for
        ' up to 20 seconds, so a store busy for 3 s needs about 6 retries.
        If store IsNot Nothing OrElse Not interactiveStoreWait Then Return store
        Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(InteractiveStoreWaitSeconds)
        Do While DateTime.UtcNow < deadline
            Thread.Sleep(500)
            store = TryOpenOutboxStore(branchConnectionString, reason)
            If store IsNot Nothing Then Return store
        Loop
        ' After the deadline, reason holds the explanation from the last attempt.
        Return Nothing
    End Function

    ''' <summary>
    ''' The link is read only to confirm one exists; provisioning uses the given connection string.
    ''' An already provisioned store returns True without contacting the company.
    ''' </summary>
    Public Shared Function TryProvision(companyConnectionString As String, store As VelratoOfflineStore, ByRef message As String) As Boolean
        message = String.Empty
        Try
            If store Is Nothing Then Return False
            If store.IsProvisioned Then Return True
            Dim link As SilaBranchCompanyLinkData = Nothing
            If Not TryReadLink(store.Folder, link) Then
                message = "no_link"
                Return False
            End If
            Dim result As VelratoOfflineProvisionResult = VelratoOfflineSync.ProvisionDevice(
                companyConnectionString, 0, False, store, SilaOfflineDesk.MachineHash())
            ' Both "ok" and "already" count as success; any other status is copied to message.
            If result.Status = "ok" OrElse result.Status = "already" Then Return True
            message = result.Status
            Return False
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' On an exception, message holds only its type name.
            message = ex.GetType().Name
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SendNow, SendNowInteractive and SendNowAuto differ only in the cancellation token and in
    ''' whether a busy store is waited for.
    ''' </summary>
    Public Shared Function SendNow(branchConnectionString As String) As SilaBranchOutboxSendResult
        Return SendNowCore(branchConnectionString, Nothing, False)
    End Function

    Friend Shared Function SendNowInteractive(branchConnectionString As String) As SilaBranchOutboxSendResult
        Return SendNowCore(branchConnectionString, Nothing, True)
    End Function

    Friend Shared Function SendNowAuto(branchConnectionString As String, processToken As CancellationToken) As SilaBranchOutboxSendResult
        Return SendNowCore(branchConnectionString, processToken, False)
    End Function

    ''' <summary>
    ''' Steps run in order: seal pending documents, read the link, provision, check the binding,
    ''' check the company version, deposit, process, read results and mirror. Each failing check
    ''' returns its own status at once.
    ''' </summary>
    Private Shared Function SendNowCore(branchConnectionString As String, processToken As CancellationToken, interactiveStoreWait As Boolean) As SilaBranchOutboxSendResult
        Dim result As New SilaBranchOutboxSendResult()
        Dim reason As String = String.Empty
        Using store As VelratoOfflineStore = OpenOutboxStoreForSend(branchConnectionString, interactiveStoreWait, reason)
            If store Is Nothing Then
                result.Status = "store_busy"
                result.Message = reason
                Return result
            End If
            Dim runResult As SilaBranchOutboxRunResult =
                SilaBranchOutbox.RunOnce(branchConnectionString, store, 1, 500)
            result.Built = runResult.Sealed
            Dim link As SilaBranchCompanyLinkData = Nothing
            If Not TryReadLink(store.Folder, link) Then
                ' Without a link, the status tells a provisioned store ("no_link") apart from an
                ' unprovisioned one.
                result.Status = If(store.IsProvisioned, "no_link", "not_provisioned")
                Return result
            End If
            If Not store.IsProvisioned Then
                Dim provisionMessage As String = String.Empty
                If Not TryProvision(CompanyConnectionString(link), store, provisionMessage) Then
                    result.Status = "not_provisioned"
                    result.Message = provisionMessage
                    Return result
                End If
            End If

            Dim connectionString As String = CompanyConnectionString(link)
            ' A verdict of Other means this branch's data does not belong to the linked company,
            ' so nothing is deposited.
            If SilaBranchBinding.Judge("upload", link.Database, branchConnectionString, connectionString, Nothing).Verdict =
               SilaBranchBinding.Verdict.Other Then
                result.Status = "other_company"
                result.Message = "مستندات هذا الفرع لم تُرسل لأن النسخة لا تخص الشركة المتصلة."
                Return result
            End If
            ' Reading the version also records it for the branch. When the company is too old,
            ' states are still mirrored before returning.
            If SilaBranchOutbox.CompanyBelowMinimum(RecordCompanyVersion(branchConnectionString, connectionString)) Then
                result.Status = "company_older"
                result.Message = SilaBranchOutbox.ReasonLine("COMPANY_OLDER")
                MirrorQuietly(branchConnectionString, store)
                Return result
            End If
            Dim depositResult As VelratoOfflineDepositResult =
                VelratoOfflineSync.DepositAll(connectionString, store)
            result.Deposited = depositResult.Deposited
            result.AlreadyReceived = depositResult.AlreadyReceived
            ' Any other deposit status gets a prefix; for example, "transport" becomes
            ' "deposit:transport", which AutoUploadIfDue treats as a reason for a mailbox pass.
            If depositResult.Status <> "ok" Then
                result.Status = "deposit:" & depositResult.Status
                result.Message = depositResult.Message
                MirrorQuietly(branchConnectionString, store)
                Return result
            End If
            ' Processing is tried only when new documents arrived. Its exceptions are ignored so
            ' results are still read.
            If depositResult.Deposited > 0 Then
                Try
                    Dim processResult As VelratoOfflineProcessResult =
                        VelratoOfflineSync.ProcessIfNoWorker(
                            connectionString, store, processToken)
                    result.Processed = processResult.Processed
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                End Try
            End If
            Dim readResult As VelratoOfflineReadResult =
                VelratoOfflineSync.ReadResults(connectionString, store)
            result.Done = readResult.Done
            result.Waiting = readResult.Waiting
            result.Failed = readResult.Failed
            ' A failed results read only sets Message; the status and the copied counts stay as
            ' they are.
            If readResult.Status <> "ok" Then result.Message = readResult.Message
            MirrorQuietly(branchConnectionString, store)
            ' "nothing" needs every count to be zero, including Built. For example, Built 2 with
            ' all else 0 is not "nothing".
            If depositResult.Deposited = 0 AndAlso result.Done = 0 AndAlso
               result.Waiting = 0 AndAlso result.Failed = 0 AndAlso result.Built = 0 Then
                result.Status = "nothing"
            End If
            Return result
        End Using
    End Function

    ''' <summary>
    ''' The query is wrapped in sp_executesql, so it compiles only when the table and column exist;
    ''' otherwise the scalar is Nothing and the version stays empty. Connection or query errors also
    ''' return empty.
    ''' </summary>
    Public Shared Function RecordCompanyVersion(branchConnectionString As String, companyConnectionString As String) As String
        Dim version As String = String.Empty
        Try
            Using connection As New SqlConnection(companyConnectionString)
                connection.Open()
                Using command As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'VerNumber') IS NOT NULL " &
                    "EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(nvarchar(50), VerNumber) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo, 0) = 0 ORDER BY IDNumber'",
                    connection)
                    command.CommandTimeout = 15
                    Dim value As Object = command.ExecuteScalar()
                    If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                        version = Convert.ToString(value, Inv).Trim()
                    End If
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox company version read: " & ex.GetType().Name)
            Return String.Empty
        End Try
        ' Only a non-empty version is recorded for the branch.
        If version.Length > 0 Then SilaBranchOutbox.NoteCompanyVersion(branchConnectionString, version)
        Return version
    End Function

    ''' <summary>
    ''' Returns -1 when busy, skipped or failed, and 0 when nothing awaits an answer. Otherwise it
    ''' returns the done, waiting and failed total from the company, or the mailbox transport's
    ''' result.
    ''' </summary>
    Public Shared Function ReadAnswersIfWaiting(branchConnectionString As String) As Integer
        If Interlocked.Exchange(_answersBusy, 1) = 1 Then Return -1
        Try
            Dim counts As SilaBranchOutboxCounts = SilaBranchOutbox.ReadCounts(branchConnectionString)
            If counts Is Nothing OrElse Not counts.CaptureInstalled OrElse
               counts.Sent + counts.WaitingAtCompany <= 0 Then Return 0
            Dim reason As String = String.Empty
            Dim mailboxOnly As Boolean = False
            Using store As VelratoOfflineStore = TryOpenOutboxStore(branchConnectionString, reason)
                If store Is Nothing OrElse Not store.IsProvisioned Then Return -1
                Dim link As SilaBranchCompanyLinkData = Nothing
                ' A missing link or a failed results read falls back to the mailbox. That call
                ' runs after the Using block, once the store is released.
                If Not TryReadLink(store.Folder, link) Then
                    mailboxOnly = True
                Else
                    Dim connectionString As String = CompanyConnectionString(link)
                    If SilaBranchBinding.Judge("upload", link.Database, branchConnectionString,
                               connectionString, Nothing).Verdict = SilaBranchBinding.Verdict.Other Then
                        ' A foreign company returns -1 with no mailbox fallback.
                        Return -1
                    End If
                    Dim readResult As VelratoOfflineReadResult = VelratoOfflineSync.ReadResults(connectionString, store)
                    If readResult.Status <> "ok" Then
                        mailboxOnly = True
                    Else
                        MirrorQuietly(branchConnectionString, store)
                        Return readResult.Done + readResult.Waiting + readResult.Failed
                    End If
                End If
            End Using
            If mailboxOnly Then Return SilaBranchMailboxTransport.ReadAnswersOnly(branchConnectionString)
            Return -1
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox answers only: " & ex.GetType().Name)
            Return -1
        Finally
            ' Resets the flag on every exit, including the early returns inside the Try.
            Interlocked.Exchange(_answersBusy, 0)
        End Try
    End Function

    ''' <summary>
    ''' Mirror failures are traced but never thrown, so they cannot replace the send result.
    ''' </summary>
    Private Shared Sub MirrorQuietly(branchConnectionString As String, store As VelratoOfflineStore)
        Try
            SilaBranchOutbox.MirrorStates(branchConnectionString, store)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox mirror: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a provisioned store but no link. It seals pending documents before exporting, and
    ''' filePath stays empty unless the export sets it.
    ''' </summary>
    Public Shared Function ExportToFile(branchConnectionString As String, targetFolder As String, ByRef filePath As String) As String
        filePath = String.Empty
        Dim reason As String = String.Empty
        Using store As VelratoOfflineStore = TryOpenOutboxStore(branchConnectionString, reason)
            If store Is Nothing Then Return "store_busy"
            If Not store.IsProvisioned Then Return "not_provisioned"
            SilaBranchOutbox.RunOnce(branchConnectionString, store, 5, 500)
            Dim fileResult As SilaOfflineFileExportResult =
                VelratoOfflineFileSync.Export(store, targetFolder, Nothing)
            filePath = fileResult.FilePath
            Return fileResult.Status
        End Using
    End Function


    ''' <summary>
    ''' True while an AutoUploadIfDue call holds the busy flag.
    ''' </summary>
    Friend Shared ReadOnly Property AutoUploadRunning As Boolean
        Get
            Return Volatile.Read(_uploadBusy) = 1
        End Get
    End Property

    ''' <summary>
    ''' "off" and "not_provisioned" leave the schedule alone. "unreachable" or "failed" schedule 30
    ''' minutes, unless the failure detail starts with "store ", which keeps 5 minutes. Any other
    ''' status also schedules 5 minutes. _backedOff is never set here.
    ''' </summary>
    Private Shared Sub MailboxPassQuietly(branchConnectionString As String)
        Try
            Dim mailboxResult As VelratoBranchMailboxResult = SilaBranchMailboxTransport.Run(
                Nothing, branchConnectionString, False, Nothing, CancellationToken.None)
            If mailboxResult Is Nothing OrElse
               mailboxResult.Status = "off" OrElse
               mailboxResult.Status = "not_provisioned" Then Return
            Dim storeFault As Boolean =
                mailboxResult.Status = "failed" AndAlso
                mailboxResult.Detail.StartsWith("store ", StringComparison.Ordinal)
            SyncLock UploadGate
                _nextUploadUtc = DateTime.UtcNow.AddMinutes(
                   If((mailboxResult.Status = "unreachable" OrElse
                       mailboxResult.Status = "failed") AndAlso
                      Not storeFault,
                      AutoUploadBackoffMinutes, AutoUploadEveryMinutes))
            End SyncLock
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox mailbox pass: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Only a wait set by a failed upload is cancelled, so the next AutoUploadIfDue call runs at
    ''' once. Waits set by the normal schedule or by the mailbox pass remain.
    ''' </summary>
    Friend Shared Sub NoteCompanyBack()
        Try
            SyncLock UploadGate
                If _backedOff Then
                    _backedOff = False
                    _nextUploadUtc = DateTime.MinValue
                End If
            End SyncLock
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    Friend Shared Sub AutoUploadIfDue(branchConnectionString As String)
        ' A call made while another upload runs returns immediately.
        If Interlocked.Exchange(_uploadBusy, 1) = 1 Then Return
        Try
            SyncLock UploadGate
                ' The next slot is claimed before any work. Early returns below still wait 5
                ' minutes, and concurrent callers see the new time.
                If DateTime.UtcNow < _nextUploadUtc Then Return
                _nextUploadUtc = DateTime.UtcNow.AddMinutes(AutoUploadEveryMinutes)
                _backedOff = False
            End SyncLock

            ' Always-local branches and stores that are not provisioned skip without opening the
            ' store.
            If AlwaysLocalMode(branchConnectionString) Then Return
            If Not VelratoBranchMachineStore.HasProvisionedStore(SilaBranchOutboxHost.StoreKeyFor(branchConnectionString)) Then Return

            Dim reason As String = String.Empty
            Dim mailboxWork As Boolean = False
            Dim link As SilaBranchCompanyLinkData = Nothing
            ' The store is opened only to read the link and is closed before sending, because
            ' SendNowAuto opens it again. A busy store ends this run quietly.
            Using store As VelratoOfflineStore = TryOpenOutboxStore(branchConnectionString, reason)
                If store Is Nothing Then Return
                If Not TryReadLink(store.Folder, link) Then mailboxWork = True
            End Using

            If link IsNot Nothing Then
                Dim budget As CancellationTokenSource =
                    New CancellationTokenSource(TimeSpan.FromSeconds(AutoUploadProcessBudgetSeconds))
                Dim uploadResult As SilaBranchOutboxSendResult
                Try
                    uploadResult = SendNowAuto(branchConnectionString, budget.Token)
                Finally
                    budget.Dispose()
                End Try
                ' Reconciliation follows only a clean send. Its last argument is true when
                ' anything was deposited, done or processed.
                If uploadResult.Status = "ok" OrElse uploadResult.Status = "nothing" Then
                    Dim reconcileReason As String = String.Empty
                    Using store As VelratoOfflineStore = TryOpenOutboxStore(branchConnectionString, reconcileReason)
                        If store IsNot Nothing Then
                            SilaBranchReconcile.RunIfDue(branchConnectionString,
                                                         CompanyConnectionString(link), store,
                                                         uploadResult.Deposited > 0 OrElse uploadResult.Done > 0 OrElse
                                                         uploadResult.Processed > 0)
                        End If
                    End Using
                ElseIf uploadResult.Status <> "store_busy" Then
                    ' Any failure other than a busy store pushes the next run out 30 minutes and
                    ' marks it as backed off; a busy store keeps the 5-minute slot.
                    SyncLock UploadGate
                        _nextUploadUtc = DateTime.UtcNow.AddMinutes(AutoUploadBackoffMinutes)
                        _backedOff = True
                    End SyncLock
                    ' Only transport failures lead to a mailbox pass, and that pass may then reset
                    ' the next run time.
                    mailboxWork =
                        uploadResult.Status = "transport" OrElse
                        uploadResult.Status = "deposit:transport"
                End If
            End If
            If mailboxWork Then MailboxPassQuietly(branchConnectionString)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox auto upload: " & ex.GetType().Name)
        Finally
            Interlocked.Exchange(_uploadBusy, 0)
        End Try
    End Sub

    ''' <summary>
    ''' A missing seed link, a blank database or any error returns False, so uploads go ahead.
    ''' </summary>
    Private Shared Function AlwaysLocalMode(branchConnectionString As String) As Boolean
        Try
            Dim seedLink As VelratoBranchSeedLink = SilaBranchSeedService.ReadCompanyLink(branchConnectionString)
            If seedLink Is Nothing OrElse String.IsNullOrWhiteSpace(seedLink.Database) Then Return False
            Return VelratoBranchSync.IsAlwaysLocal(seedLink.Database.Trim())
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function
End Class
