Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
'''   The single place a desktop installation becomes a registered web device.
''' </summary>
Public NotInheritable Class VelratoOfflineSync

    ''' <summary>Longest official number kept in the store.</summary>
    Private Const OfficialNoMaxLength As Integer = 100

    ''' <summary>Rows per status answer, so one poll never serializes the world.</summary>
    Private Const StatusChunk As Integer = 200

    ''' <summary>
    ''' Every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary><c>True</c> once the company's master switch is on.</summary>
    Public Shared Function IsEnabled(ByVal connectionString As String) As Boolean
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            Return SilaWebRequests.DesktopSwitchOn(connection, Nothing)
        End Using
    End Function

    ''' <summary>
    '''   Brings the company database to a supported web contract before any
    '''   offline RPC can reach it. Returns one of: unavailable, headless, off,
    '''   notinstalled (nobody here may install it), installed, current,
    '''   outdated (an update exists but may not be applied here), applied,
    '''   or failed:&lt;errortype&gt; for a caught error.
    ''' </summary>
    Public Shared Function EnsureContract(ByVal connectionString As String, ByVal actor As Long, ByVal isCloud As Boolean) As String
        ' Only SqlException, InvalidOperationException and UnauthorizedAccessException become
        ' "failed:<type>"; any other exception reaches the caller.
        Try
            If Not SilaWebAvailability.IsAvailable Then Return "unavailable"

            ' Availability and headless are checked before IsEnabled, which is the first step that
            ' opens a connection.
            If SilaHeadlessCompanyHost.IsHeadless Then Return "headless"
            If Not IsEnabled(connectionString) Then Return "off"

            Dim repo As New SilaWebRepository(connectionString, actor)
            ' A fresh install returns "installed" without the hash comparison below.
            If Not repo.IsInstalled() Then
                If Not repo.CanAdminister() Then Return "notinstalled"
                repo.Install(Nothing)
                Return "installed"
            End If
            If Not SilaWebContractUpkeep.NeedsUpdate(True, repo.InstalledContractHash(),
                                                     SilaWebContractUpkeep.EmbeddedHash) Then Return "current"
            If Not SilaWebContractUpkeep.MayApplyHere(isCloud, False, repo.CanAdminister(), False, True) Then Return "outdated"
            repo.ApplyContractUpdate()
            Return "applied"
        Catch ex As SqlException
            Return "failed:" & ex.GetType().Name
        Catch ex As InvalidOperationException
            Return "failed:" & ex.GetType().Name
        Catch ex As UnauthorizedAccessException
            Return "failed:" & ex.GetType().Name
        End Try
    End Function

    ''' <summary>
    '''   The two-digit form for device codes, the bare number once a code
    '''   reaches 100.
    ''' </summary>
    Private Shared Function CodeText(ByVal code As Integer) As String
        ' Codes below 100 get two digits (7 gives "07"); 100 and above print as they are (123
        ' gives "123").
        If code >= OfficialNoMaxLength Then
            Return code.ToString(CultureInfo.InvariantCulture)
        End If
        Return code.ToString("00", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    '''   Registers this installation's device account. Admin work, so a
    '''   normal desktop logon. Outcomes:
    '''     "already"       - the store already is registered
    '''     "disabled"      - the master switch is off, come back later
    '''     "device_invalid"/"not_admin"/"device_limit"
    '''                     - refused, the status says why
    '''     "contract"      - the database is not on the current contract yet
    '''     "failed"        - missing input or no answer from the registration
    '''     "transport"     - any other database error
    '''   A refusal never stores any credentials.
    ''' </summary>
    Public Shared Function ProvisionDevice(ByVal connectionString As String, ByVal actor As Long,
                                           ByVal isCloud As Boolean, ByVal store As VelratoOfflineStore,
                                           ByVal machineHash As String) As VelratoOfflineProvisionResult
        Dim result As New VelratoOfflineProvisionResult
        ' An empty machine hash is refused before any key is generated or the database is touched.
        If store Is Nothing OrElse String.IsNullOrEmpty(machineHash) Then
            result.Status = "failed"
            Return result
        End If
        If store.IsProvisioned Then
            result.Status = "already"
            Return result
        End If

        Dim contract As String = EnsureContract(connectionString, actor, isCloud)
        If contract = "off" Then
            result.Status = "disabled"
            Return result
        End If
        ' Every other contract outcome (notinstalled, outdated, unavailable, headless, failed:...)
        ' is reported as "contract", with the raw outcome in Message.
        If contract <> "current" AndAlso contract <> "installed" AndAlso contract <> "applied" Then
            result.Status = "contract"
            result.Message = contract
            Return result
        End If

        ' The device key and its RSA pair exist only in memory until store.Provision; on a refusal
        ' or any exception they are discarded.
        Dim deviceKey As Guid = Guid.NewGuid()
        Dim keyPair As VelratoOfflineKeyPair = VelratoOfflineCrypto.CreateRsaKeyPair()
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()

                ' The first registration also creates the company-wide key pair;
                ' once it exists, none is sent again.
                Dim companyPublicExists As Object = VelratoStoreRepository.Scalar(connection, Nothing,
                    "SELECT PublicKey FROM sila_web.DesktopOfflineKey WHERE Id=1")
                Dim companyKey As VelratoOfflineKeyPair = Nothing
                ' A NULL column and a missing row both count as "no company key yet".
                If companyPublicExists Is Nothing OrElse IsDBNull(companyPublicExists) Then
                    companyKey = VelratoOfflineCrypto.CreateRsaKeyPair()
                End If

                Using cmd = New SqlCommand("sila_web.v1_desktop_device_register", connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = 60
                    cmd.Parameters.Add("@DeviceKey", SqlDbType.UniqueIdentifier).Value = deviceKey
                    cmd.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = actor
                    cmd.Parameters.Add("@Machine", SqlDbType.VarChar, 128).Value = machineHash
                    cmd.Parameters.Add("@SignKey", SqlDbType.NVarChar, -1).Value = keyPair.PublicKey
                    ' Both company key halves are sent only on the first registration; otherwise
                    ' both parameters are DBNull.
                    cmd.Parameters.Add("@CompanyPublicKey", SqlDbType.NVarChar, -1).Value = If(companyKey Is Nothing, DBNull.Value, CType(companyKey.PublicKey, Object))
                    cmd.Parameters.Add("@CompanyPrivateKey", SqlDbType.NVarChar, -1).Value = If(companyKey Is Nothing, DBNull.Value, CType(companyKey.PrivateKey, Object))

                    Using reader = cmd.ExecuteReader()
                        ' An empty result set leaves the store unprovisioned.
                        If Not reader.Read() Then
                            result.Status = "failed"
                            Return result
                        End If
                        Dim deviceCode As Integer = Convert.ToInt32(reader("DeviceCode"), CultureInfo.InvariantCulture)
                        Dim nextSeq As Long = Convert.ToInt64(reader("NextSeq"), CultureInfo.InvariantCulture)
                        Dim companyPublicKey As String = Convert.ToString(reader("CompanyPublicKey"), CultureInfo.InvariantCulture)
                        ' The reader is closed before the local store is written, so the
                        ' connection is idle while Provision runs.
                        reader.Close()
                        ' The device code is stored in its CodeText form, and the same text is
                        ' returned to the caller.
                        store.Provision(deviceKey.ToString("D"), CodeText(deviceCode), keyPair, companyPublicKey, nextSeq)
                        result.DeviceCode = CodeText(deviceCode)
                        result.NextSeq = nextSeq
                    End Using
                End Using
            End Using
        Catch ex As SqlException
            ' Only SqlException is mapped here; other exceptions propagate with the store
            ' unchanged.
            result.Status = ErrorStatus(ex)
            result.Message = ex.Message
        End Try

        Return result
    End Function

    Private Shared Function ErrorStatus(ByVal ex As SqlException) As String
        ' Database error numbers map to stable outcome strings; any number not listed becomes
        ' "transport".
        Select Case ex.Number
            Case 51700 : Return "disabled"
            Case 51701 : Return "device_invalid"
            Case 51702 : Return "not_admin"
            Case 51703 : Return "device_limit"
            Case Else : Return "transport"
        End Select
    End Function

    ' ---------------------------------------------------------------------
    '  The two offline services
    ' ---------------------------------------------------------------------

    ''' <summary>
    '''   Pushes every waiting local entry into the web database. The outcome
    '''   of every entry is known only after a read-back; this call therefore
    '''   only transports. An already-received row is not an error. Outcomes:
    '''     "not_provisioned"
    '''     "disabled"       - nobody processes server side, stop
    '''     "device_invalid" - the registration was withdrawn
    '''     "transport"      - connectivity/protocol problem; anything
    '''                        deposited so far is safe and resumes next time
    ''' </summary>
    Public Shared Function DepositAll(ByVal connectionString As String,
                                      ByVal store As VelratoOfflineStore) As VelratoOfflineDepositResult
        Dim result As New VelratoOfflineDepositResult
        If store Is Nothing OrElse Not store.IsProvisioned Then
            result.Status = "not_provisioned"
            Return result
        End If

        ' A DeviceKey that is not a GUID throws FormatException here, outside the Try.
        Dim deviceKey As Guid = Guid.Parse(store.Device.DeviceKey)
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                For Each stored In store.Pending()
                    Dim entry As SilaOfflineEntry = stored.Entry
                    Try
                        ' The local void flag is deposited together with the entry.
                        Dim answer As String = Submit(connection, deviceKey, entry, stored.State.Voided)
                        ' "already_received" counts as deposited too, so a repeated run after a
                        ' partial transport is harmless.
                        store.SetState(entry.Seq, "deposited", "", "", stored.State.Attempts + 1)
                        result.Deposited += 1
                        If answer = "already_received" Then result.AlreadyReceived += 1
                    Catch ex As SqlException
                        Dim num As Integer = ex.Number
                        ' A refused entry will never pass, so it is marked failed and
                        ' not retried. A switched-off or withdrawn registration stops
                        ' the run; any other error is a transport problem and the run
                        ' resumes next time.
                        If num = 51410 OrElse num = 51411 OrElse num = 51705 OrElse num = 51706 Then
                            ' Database messages with spaces fail the SafeCode pattern, so "Seq
                            ' gap" is stored as "WEB_REJECTED".
                            store.SetState(entry.Seq, "failed", SafeCode(ex.Message), "", stored.State.Attempts + 1)
                            result.Refused += 1
                        ElseIf num = 51700 OrElse num = 51701 Then
                            result.Status = If(num = 51700, "disabled", "device_invalid")
                            result.StoppedAtSeq = entry.Seq
                            result.Message = ex.Message
                            ' Entries before StoppedAtSeq keep their new state; this one and all
                            ' later ones stay pending.
                            Return result
                        Else
                            result.Status = "transport"
                            result.StoppedAtSeq = entry.Seq
                            result.Message = ex.Message
                            Return result
                        End If
                    End Try
                Next
            End Using
        Catch ex As SqlException
            ' Covers errors outside a single submit, such as opening the connection.
            result.Status = "transport"
            result.Message = ex.Message
        Catch ex As InvalidOperationException
            result.Status = "transport"
            result.Message = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    '''   A text the specs take as code - up to 64 characters of
    '''   [A-Z a-z 0-9 _ . -]. A text outside that set is replaced by
    '''   "WEB_REJECTED".
    ''' </summary>
    Friend Shared Function SafeCode(ByVal text As String) As String
        ' Trimming first also removes a trailing newline, which "$" would otherwise allow before
        ' the end. Null becomes "" and fails the {1,64} length, giving "WEB_REJECTED".
        Dim token As String = If(text, "").Trim()
        If Not Regex.IsMatch(token, "^[0-9A-Za-z_.\-]{1,64}$") Then Return "WEB_REJECTED"
        Return token
    End Function

    ''' <summary>
    '''   One deposit call - the single transport into the web database. An
    '''   SqlException is the spec's verdict and propagates for the caller to
    '''   classify. Answers the Status column, e.g. "already_received".
    '''   sendDepositClock = False omits the deposit time.
    ''' </summary>
    Friend Shared Function Submit(ByVal connection As SqlConnection, ByVal deviceKey As Guid,
                                  ByVal entry As SilaOfflineEntry, ByVal voided As Boolean,
                                  Optional sendDepositClock As Boolean = True) As String
        Using command = New SqlCommand("sila_web.v1_desktop_submit", connection)
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 120
            command.Parameters.Add("@DeviceKey", SqlDbType.UniqueIdentifier).Value = deviceKey
            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = CLng(entry.UserNo)
            command.Parameters.Add("@BranchID", SqlDbType.BigInt).Value = CLng(entry.BranchId)
            command.Parameters.Add("@RequestID", SqlDbType.UniqueIdentifier).Value = Guid.Parse(entry.RequestId)
            command.Parameters.Add("@Kind", SqlDbType.VarChar, 40).Value = entry.Kind
            command.Parameters.Add("@Payload", SqlDbType.NVarChar, -1).Value = entry.Payload
            command.Parameters.Add("@Seq", SqlDbType.BigInt).Value = entry.Seq
            command.Parameters.Add("@PrevSeal", SqlDbType.VarChar, 64).Value = entry.PrevSeal
            command.Parameters.Add("@Seal", SqlDbType.VarChar, 64).Value = entry.Seal
            command.Parameters.Add("@Signature", SqlDbType.VarChar, 1024).Value = entry.Signature
            command.Parameters.Add("@App", SqlDbType.VarChar, 32).Value = entry.App
            ' CapturedUtc and the deposit clock are sent as UTC wall-clock values with no kind
            ' attached.
            command.Parameters.Add("@CapturedUtc", SqlDbType.DateTime2).Value =
                DateTime.SpecifyKind(entry.CapturedUtc, DateTimeKind.Unspecified)
            ' A LocalDate not in yyyy-MM-dd form throws FormatException here, not an SqlException.
            command.Parameters.Add("@LocalDate", SqlDbType.Date).Value =
                Date.ParseExact(entry.LocalDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)
            command.Parameters.Add("@Voided", SqlDbType.Bit).Value = voided
            command.Parameters.Add("@DepositUtc", SqlDbType.DateTime2).Value =
                If(sendDepositClock,
                   CObj(DateTime.SpecifyKind(DateTime.UtcNow, DateTimeKind.Unspecified)),
                   CObj(DBNull.Value))
            Using reader = command.ExecuteReader()
                ' A call that returns no row is an InvalidOperationException, which DepositAll
                ' treats as a transport problem.
                If Not reader.Read() Then Throw New InvalidOperationException("no answer from the deposit")
                Return Convert.ToString(reader("Status"), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>Runs off the user thread only - the worker waits on the database.</summary>
    Private Shared Sub GuardNotUiThread()
        ' Only a thread carrying the Windows Forms synchronization context is detected; other
        ' threads pass.
        If TypeOf System.Threading.SynchronizationContext.Current Is System.Windows.Forms.WindowsFormsSynchronizationContext Then
            Throw New InvalidOperationException("VelratoOfflineSync.ProcessIfNoWorker must not run on the UI thread.")
        End If
    End Sub

    ''' <summary>
    '''   Processes the waiting requests of this device while no other worker
    '''   holds the lease. Outcomes:
    '''     "not_provisioned"
    '''     "notready"    - the web contract is not ready
    '''     "off"         - the master switch is off
    '''     "waiting"     - another instance holds the lease
    '''     "lease_lost"  - the lease ran out during the run
    '''   Processed counts the requests handled by this call.
    ''' </summary>
    Public Shared Function ProcessIfNoWorker(ByVal connectionString As String, ByVal store As VelratoOfflineStore,
                                             Optional ByVal token As System.Threading.CancellationToken = Nothing) As VelratoOfflineProcessResult
        GuardNotUiThread()
        Dim result As New VelratoOfflineProcessResult
        If store Is Nothing OrElse Not store.IsProvisioned Then
            result.Status = "not_provisioned"
            Return result
        End If
        ' The stored device code text (e.g. "07") is passed to the worker exactly as CodeText
        ' produced it.
        Return ProcessDeviceIfNoWorker(connectionString, store.Device.DeviceCode, token)
    End Function

    ''' <summary> Runs the worker for one device code under the shared lease. </summary>
    Friend Shared Function ProcessDeviceIfNoWorker(ByVal connectionString As String, ByVal deviceCode As String,
                                                   Optional ByVal token As System.Threading.CancellationToken = Nothing) As VelratoOfflineProcessResult

        ' Checked again because this Friend entry point can be called directly.
        GuardNotUiThread()
        Dim result As New VelratoOfflineProcessResult
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            If Not SilaWebRepository.Ready(connection, Nothing) Then
                result.Status = "notready"
                Return result
            End If
            If Not SilaWebRequests.DesktopSwitchOn(connection, Nothing) Then
                result.Status = "off"
                Return result
            End If

            ' The database decides who takes the lease.
            Dim owner As Guid = Guid.NewGuid()
            Dim acquired As Boolean
            ' The single-row UPDATE succeeds only while the lease is free or expired, so at most
            ' one caller gets 1 row affected. The lease lasts two minutes of database time.
            Using acquire = VelratoStoreRepository.Cmd(connection, Nothing,
                "UPDATE sila_web.WorkerLease SET Token=@t,UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND (UntilUtc IS NULL OR UntilUtc<SYSUTCDATETIME())",
                "@t", owner)
                acquired = acquire.ExecuteNonQuery() = 1
            End Using
            If Not acquired Then
                ' sp_executesql defers compiling the UPDATE, so the batch still runs on a database
                ' without the WakeRequestedUtc column. Only the first wake time is kept.
                VelratoStoreRepository.Exec(connection, Nothing,
                    "IF COL_LENGTH(N'sila_web.Settings',N'WakeRequestedUtc') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.Settings SET WakeRequestedUtc=SYSUTCDATETIME() WHERE Id=1 AND WakeRequestedUtc IS NULL'")
                result.Status = "waiting"
                Return result
            End If

            Try
                Do
                    ' Cancellation is seen only between requests; the Finally still releases the
                    ' lease, and the Processed count is lost with the exception.
                    If token.IsCancellationRequested Then Throw New OperationCanceledException(token)

                    Dim renewed As Integer
                    ' Renewal needs our token and an unexpired lease. Each ProcessNextDesktop call
                    ' must therefore finish within two minutes, or the next pass reports
                    ' "lease_lost".
                    Using renew = VelratoStoreRepository.Cmd(connection, Nothing,
                        "UPDATE sila_web.WorkerLease SET UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND Token=@t AND UntilUtc>SYSUTCDATETIME()", "@t", owner)
                        renewed = renew.ExecuteNonQuery()
                    End Using
                    If renewed <> 1 Then
                        result.Status = "lease_lost"
                        Return result
                    End If
                    Dim answer As String = ""
                    ' False means nothing is left for this device, which ends the run normally.
                    ' The call uses its own connection from the connection string.
                    If Not SilaWebRequests.ProcessNextDesktop(connectionString, deviceCode, answer) Then Exit Do
                    result.Processed += 1
                Loop
            Finally
                ' Release clears only a lease still holding our token. An SqlException here is
                ' swallowed so it cannot replace the run's outcome; an unreleased lease expires
                ' within two minutes.
                Try
                    VelratoStoreRepository.Exec(connection, Nothing,
                        "UPDATE sila_web.WorkerLease SET Token=NULL,UntilUtc=NULL WHERE Id=1 AND Token=@t", "@t", owner)
                Catch ex As SqlException
                End Try
            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    '''   Reads the processing results back for all non-final entries and
    '''   updates the store (state, result code, official no.).
    '''   Status "not_provisioned" or an error status from the database.
    ''' </summary>
    Public Shared Function ReadResults(ByVal connectionString As String,
                                       ByVal store As VelratoOfflineStore) As VelratoOfflineReadResult
        Dim result As New VelratoOfflineReadResult
        If store Is Nothing OrElse Not store.IsProvisioned Then
            result.Status = "not_provisioned"
            Return result
        End If

        Dim pending As New List(Of SilaOfflineStateInfo)
        For Each st In store.ListStates()
            ' Locally failed entries are asked again, because the server's later answer can
            ' overwrite them.
            If st.State = "deposited" OrElse st.State = "waiting" OrElse st.State = "failed" Then
                pending.Add(st)
            End If
        Next
        If pending.Count = 0 Then Return result

        Dim deviceKey As Guid = Guid.Parse(store.Device.DeviceKey)
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                ' Chunks of StatusChunk rows: 450 pending entries are sent as 200, 200 and 50 from
                ' offsets 0, 200 and 400.
                For offset As Integer = 0 To pending.Count - 1 Step StatusChunk
                    Dim chunk As List(Of SilaOfflineStateInfo) = pending.GetRange(offset, Math.Min(StatusChunk, pending.Count - offset))
                    Dim ids As New JArray()
                    Dim byRequest As New Dictionary(Of Guid, SilaOfflineStateInfo)
                    For Each st In chunk
                        ids.Add(New JValue(st.RequestId))
                        ' If two entries share a request ID, the later one wins.
                        byRequest(Guid.Parse(st.RequestId)) = st
                    Next

                    Dim table As DataTable
                    Using command = New SqlCommand("sila_web.v1_desktop_status", connection)
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = 120
                        command.Parameters.Add("@DeviceKey", SqlDbType.UniqueIdentifier).Value = deviceKey
                        command.Parameters.Add("@RequestIDs", SqlDbType.NVarChar, -1).Value = ids.ToString(Newtonsoft.Json.Formatting.None)
                        Using adapter = New SqlDataAdapter(command)
                            table = New DataTable()
                            adapter.Fill(table)
                        End Using
                    End Using
                    For Each row As DataRow In table.Rows
                        Dim current As SilaOfflineStateInfo = Nothing
                        ' Rows whose RequestID was not asked for in this chunk are ignored.
                        If byRequest.TryGetValue(CType(row("RequestID"), Guid), current) Then
                            Apply(store, current, row, result)
                        End If
                    Next
                Next
            End Using
        Catch ex As SqlException
            ' A database error stops the remaining chunks; chunks already applied stay in the
            ' store.
            result.Status = ErrorStatus(ex)
            result.Message = ex.Message
        End Try
        Return result
    End Function

    Private Shared Sub Apply(ByVal store As VelratoOfflineStore, ByVal st As SilaOfflineStateInfo,
                             ByVal row As DataRow, ByVal result As VelratoOfflineReadResult)
        Dim state As String = Convert.ToString(row("State"), CultureInfo.InvariantCulture)
        Dim resultCode As String = If(IsDBNull(row("ResultCode")), "", Convert.ToString(row("ResultCode"), CultureInfo.InvariantCulture))
        Dim errorCode As String = If(IsDBNull(row("ErrorCode")), "", Convert.ToString(row("ErrorCode"), CultureInfo.InvariantCulture))
        Dim number As String = OfficialNumber(row)
        ApplyAnswer(store, st, state, resultCode, errorCode, number, result)
    End Sub

    Friend Shared Sub ApplyAnswer(ByVal store As VelratoOfflineStore, ByVal st As SilaOfflineStateInfo,
                                  ByVal state As String, ByVal resultCode As String,
                                  ByVal errorCode As String, ByVal number As String,
                                  ByVal result As VelratoOfflineReadResult)
        ' Reading results never changes the attempt count; only deposits raise it.
        Dim attempts As Integer = st.Attempts
        Select Case state
            Case "done"
                store.SetState(st.Seq, "done", SafeCodeOrEmpty(resultCode), number, attempts)
                result.Done += 1
            ' The server's "awaiting_approval" is stored locally as "waiting".
            Case "awaiting_approval"
                store.SetState(st.Seq, "waiting", SafeCodeOrEmpty(resultCode), number, attempts)
                result.Waiting += 1
            Case "failed"
                ' A failure without a code is stored as "WEB_FAILED".
                store.SetState(st.Seq, "failed", If(errorCode = "", "WEB_FAILED", SafeCode(errorCode)), number, attempts)
                result.Failed += 1
            Case "cancelled"
                ' A cancellation without a code or voided on the web counts as
                ' done; any other code is a failure.
                If errorCode = "" OrElse errorCode = "WEB_DESKTOP_VOIDED" Then
                    ' A cancelled entry stored as done carries "cancelled" as its result code and
                    ' no official number.
                    store.SetState(st.Seq, "done", "cancelled", "", attempts)
                    result.Done += 1
                Else
                    store.SetState(st.Seq, "failed", SafeCode(errorCode), "", attempts)
                    result.Failed += 1
                End If
            Case Else
                ' Still processing; the stored state stays.
                result.Unchanged += 1
        End Select
    End Sub

    Private Shared Function SafeCodeOrEmpty(ByVal text As String) As String
        ' Blank result codes stay empty instead of becoming "WEB_REJECTED".
        If String.IsNullOrWhiteSpace(text) Then Return ""
        Return SafeCode(text)
    End Function

    Private Shared Function OfficialNumber(ByVal row As DataRow) As String
        If IsDBNull(row("DocumentNo")) Then Return ""
        Return OfficialNumberOf(Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    '''   The server's official number, cleaned for the store: control
    '''   characters removed, trimmed and bounded to OfficialNoMaxLength.
    ''' </summary>
    Friend Shared Function OfficialNumberOf(ByVal text As String) As String
        If text Is Nothing Then Return ""
        Dim builder As New System.Text.StringBuilder()
        ' Control characters are dropped, not replaced: "A\tB" becomes "AB", and "  AB12\r\n"
        ' becomes "AB12" after the trim.
        For Each character In text
            If Not Char.IsControl(character) Then builder.Append(character)
        Next
        Dim visible As String = builder.ToString().Trim()

        If visible.Length > OfficialNoMaxLength Then
            ' The second Trim drops spaces exposed by the cut, so the result can be shorter than
            ' OfficialNoMaxLength.
            visible = visible.Substring(0, OfficialNoMaxLength).Trim()
        End If
        Return visible
    End Function


End Class
