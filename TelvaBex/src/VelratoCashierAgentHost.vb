' Runs a per-user background cashier agent and manages its install, uninstall and status from the
' main executable's command line. TryHandle routes the flags: install writes a Windows Run entry
' and launches the agent; uninstall sets a named stop event, waits for the named mutex to vanish
' and deletes the data folder; the agent flag enters RunAgent. The running agent holds the named
' mutex for its lifetime and loads its DPAPI-protected files before StartServer and StartSync. It
' then pumps a WinForms message loop whose one-second timer watches the stop event and rewrites
' status.json. Shared state is guarded by _gate, and status.json is how other processes learn the
' agent's state.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost

    Public Const AgentFlag As String = "--cashier-agent"
    Public Const InstallFlag As String = "--cashier-agent-install"
    Public Const UninstallFlag As String = "--cashier-agent-uninstall"
    Public Const TestRootFlag As String = "--cashier-agent-test-root"
    Public Const RunKeyPath As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Public Const RunValueName As String = "VelratoCashierAgent"
    ''' <summary>
    ''' The Local\ prefix scopes the mutex to the current Windows session, so another logged-on user
    ''' can run an agent of their own.
    ''' </summary>
    Public Const MutexName As String = "Local\VelratoCashierAgent"
    ''' <summary>
    ''' Named manual-reset event that any process in the session can set to ask the running agent to
    ''' exit; it is polled by OnUiTick.
    ''' </summary>
    Public Const StopEventName As String = "Local\VelratoCashierAgentStop"
    Public Const TrayText As String = "مساعد كاشير سيلا ويب"

    Private Shared _context As ApplicationContext
    Private Shared _tray As NotifyIcon
    Private Shared _stopEvent As Threading.EventWaitHandle
    Private Shared _uiTimer As Timer
    Private Shared _statusForm As SilaCashierAgentStatusForm
    Private Shared _startedUtc As DateTime

    ''' <summary>
    ''' 12 * 1024 * 1024 = 12,582,912 bytes.
    ''' </summary>
    Private Const MaxBodyBytes As Long = 12 * 1024 * 1024
    Private Const MaxHeaderBytes As Integer = 32768
    Private Shared _syncTimer As Threading.Timer
    ''' <summary>
    ''' Integer rather than Boolean, which suits Interlocked-style flag updates.
    ''' </summary>
    Private Shared _syncBusy As Integer

    ''' <summary>
    ''' Extra entropy passed to ProtectedData in WriteProtected and ReadProtected; the same bytes
    ''' must be used for both, or stored files cannot be unprotected.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Text.Encoding.UTF8.GetBytes("VelratoCashierAgent|store|v1")
    ''' <summary>
    ''' Guards the pairing, snapshot, queue and port state that the UI timer, status readers and
    ''' LoadStore touch.
    ''' </summary>
    Private Shared ReadOnly _gate As New Object
    Private Shared ReadOnly _logGate As New Object
    Private Shared _rootOverride As String = String.Empty
    Private Shared _portState As String = String.Empty
    Private Shared _lastStatusFileUtc As DateTime = DateTime.MinValue
    Private Shared _snapshotVersion As String = String.Empty
    Private Shared ReadOnly _queue As New List(Of QueueItem)
    ''' <summary>
    ''' Maps a job key to the UTC time it was printed; LoadStore reloads only entries younger than
    ''' 24 hours.
    ''' </summary>
    Private Shared ReadOnly _printedJobs As New Dictionary(Of String, DateTime)(StringComparer.Ordinal)
    Private Shared ReadOnly _jobsInProgress As New HashSet(Of String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Semaphore created with an initial count of 16.
    ''' </summary>
    Private Shared ReadOnly _connections As New Threading.SemaphoreSlim(16)
    Private Shared _lastOrigin As String = String.Empty
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
    Private Shared ReadOnly OfflineKinds As String() = New String() {"sale.invoice", "sale.return", "receipt.collection"}
    Private Shared ReadOnly _printGate As New Object
    Private Shared ReadOnly DrawerPulse As Byte() = New Byte() {27, 112, 0, 25, 250}
    Private Shared ReadOnly _http As Net.Http.HttpClient = CreateHttpClient()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False when the arguments are not agent-related, so the caller can continue normal
    ''' startup; otherwise exitCode carries the result. Install and uninstall are checked first and
    ''' win if several flags are present.
    ''' </summary>
    Public Shared Function TryHandle(ByVal args As ReadOnlyCollection(Of String), ByRef exitCode As Integer) As Boolean
        If args Is Nothing OrElse args.Count = 0 Then Return False

        If HasFlag(args, InstallFlag) Then
            exitCode = InstallForCurrentUser()
            Return True
        End If
        If HasFlag(args, UninstallFlag) Then
            exitCode = UninstallForCurrentUser()
            Return True
        End If
        If Not HasFlag(args, AgentFlag) Then
            Return False
        End If

        Dim testRoot As String = ArgumentValue(args, TestRootFlag)
        ' A non-empty test-root value switches on test mode, which moves all files under that
        ' folder and suppresses the tray icon. GetFullPath fixes a relative path against the
        ' current directory at startup.
        If testRoot.Length > 0 Then
            _testMode = True
            _rootOverride = IO.Path.GetFullPath(testRoot)
        End If

        exitCode = RunAgent()
        Return True
    End Function

    ''' <summary>
    ''' Every stored file, status.json and the uninstall delete target resolve from this path, so in
    ''' test mode nothing under LocalApplicationData is touched.
    ''' </summary>
    Friend Shared ReadOnly Property Root As String
        Get
            If Not String.IsNullOrEmpty(_rootOverride) Then
                Return _rootOverride
            End If
            Return IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "VelratoTechnology",
                "TelvaBex",
                "CashierAgent")
        End Get
    End Property

    Friend Shared ReadOnly Property IsTestMode As Boolean
        Get
            Return _testMode
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 on success and 1 on any exception, logging only the exception type.
    ''' </summary>
    Friend Shared Function InstallForCurrentUser() As Integer
        Try
            Dim exePath As String = Application.ExecutablePath
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(RunKeyPath)
                ' The Run value is the quoted executable path followed by the agent flag, so
                ' Windows starts the agent at the user's next sign-in even when the path contains
                ' spaces.
                key.SetValue(RunValueName, """" & exePath & """ " & AgentFlag, RegistryValueKind.String)
            End Using
            Log("INSTALL")
            ' Launches the agent now only if no instance holds the mutex. A duplicate start would
            ' still exit at once in RunAgent.
            If Not IsRunning() Then
                Process.Start(New ProcessStartInfo(exePath, AgentFlag) With {
                    .UseShellExecute = False,
                    .WorkingDirectory = IO.Path.GetDirectoryName(exePath)
                })
            End If
            Return 0
        Catch ex As Exception
            Log("INSTALL_FAILED " & ex.GetType().Name)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Every step is attempted even after an earlier one fails. Any failure turns the exit code
    ''' into 1.
    ''' </summary>
    Friend Shared Function UninstallForCurrentUser() As Integer
        Dim ok As Boolean = True
        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RunKeyPath, True)
                If key IsNot Nothing AndAlso key.GetValue(RunValueName) IsNot Nothing Then
                    key.DeleteValue(RunValueName, False)
                End If
            End Using
        Catch
            ok = False
        End Try

        ' The agent must be gone before the folder delete, because its open files would block it.
        If Not StopRunningAgent(TimeSpan.FromSeconds(10)) Then ok = False

        ' Up to three delete attempts with 700 ms pauses between them, giving files released by
        ' the exiting process time to close. A missing folder counts as success.
        For i As Integer = 1 To 3
            Try
                If IO.Directory.Exists(Root) Then IO.Directory.Delete(Root, True)
                Exit For
            Catch
                If i = 3 Then
                    ok = False
                Else
                    Threading.Thread.Sleep(700)
                End If
            End Try
        Next

        Return If(ok, 0, 1)
    End Function

    Friend Shared Function IsInstalled() As Boolean
        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RunKeyPath, False)
                Return key IsNot Nothing AndAlso key.GetValue(RunValueName) IsNot Nothing
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Presence of the named mutex is the only running test. The opened handle is disposed
    ''' immediately, so this check never keeps the mutex alive.
    ''' </summary>
    Friend Shared Function IsRunning() As Boolean
        Dim mutex As Threading.Mutex = Nothing
        If Threading.Mutex.TryOpenExisting(MutexName, mutex) Then
            mutex.Dispose()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Setting the event is skipped when no agent created it. The loop then polls every 250 ms
    ''' until the mutex disappears or the wait ends; with 10 seconds that is at most about 40
    ''' checks. The result is True whenever no agent is left running, including when none was
    ''' running.
    ''' </summary>
    Friend Shared Function StopRunningAgent(ByVal wait As TimeSpan) As Boolean
        Dim stopHandle As Threading.EventWaitHandle = Nothing
        If Threading.EventWaitHandle.TryOpenExisting(StopEventName, stopHandle) Then
            Using stopHandle
                stopHandle.Set()
            End Using
        End If

        Dim retryUntil As DateTime = DateTime.UtcNow + wait
        While IsRunning() AndAlso DateTime.UtcNow < retryUntil
            Threading.Thread.Sleep(250)
        End While
        Return Not IsRunning()
    End Function

    ''' <summary>
    ''' Checks run in priority order: neither installed nor running, installed but stopped, then the
    ''' running agent's status.json. An unreadable or missing file falls back to a plain running
    ''' message. A port-in-use state beats pairing details, and a pending count is appended only
    ''' when above zero.
    ''' </summary>
    Friend Shared Function SettingsStatusText() As String
        Dim installed As Boolean = IsInstalled()
        Dim running As Boolean = IsRunning()
        If Not installed AndAlso Not running Then
            Return "غير مفعّل على هذا الجهاز."
        End If
        If Not running Then
            Return "مفعّل ولا يعمل الآن؛ يبدأ تلقائيًا عند الدخول التالي إلى Windows."
        End If

        Dim status As JObject = Nothing
        Try
            Dim statusPath As String = IO.Path.Combine(Root, "status.json")
            If IO.File.Exists(statusPath) Then
                status = TryCast(ParseToken(IO.File.ReadAllText(statusPath, Text.Encoding.UTF8)), JObject)
            End If
        Catch
            status = Nothing
        End Try

        If status Is Nothing Then Return "يعمل."
        If TextOf(status("state")) = PortInUseText Then
            Return "لا يعمل: المنفذ 9471 مستخدم من برنامج آخر على هذا الجهاز."
        End If
        If BoolOf(status("paired")) Then
            Dim pending As Long = LongOf(status("pending"))
            Return "يعمل ومقترن بـ " & TextOf(status("origin")) &
                If(pending > 0, " · بانتظار الإرسال: " & pending.ToString(Globalization.CultureInfo.InvariantCulture), "")
        End If
        Return "يعمل وغير مقترن: افتح «إعدادات الطباعة» في سيلا ويب على هذا الجهاز لإتمام الاقتران."
    End Function

    Private Shared Function RunAgent() As Integer
        Dim createdNew As Boolean
        ' Requesting initial ownership with createdNew tells a second launch apart; it returns 0
        ' without doing anything while the first keeps running.
        Using mutex As New Threading.Mutex(True, MutexName, createdNew)
            If Not createdNew Then Return 0

            Try
                Return RunOwned()
            Finally
                ' Release errors are ignored so that the Using block still disposes the mutex and
                ' RunOwned's result is returned.
                Try
                    mutex.ReleaseMutex()
                Catch
                End Try
            End Try
        End Using
    End Function

    Private Shared Function RunOwned() As Integer
        _startedUtc = DateTime.UtcNow
        ' Zero is SystemDefault, so the OS choice of protocol is left alone. TLS 1.2 is only added
        ' when an explicit protocol set is configured.
        If Net.ServicePointManager.SecurityProtocol <> 0 Then
            Net.ServicePointManager.SecurityProtocol =
                Net.ServicePointManager.SecurityProtocol Or Net.SecurityProtocolType.Tls12
        End If
        DevExpress.XtraReports.Security.ScriptPermissionManager.GlobalInstance =
            New DevExpress.XtraReports.Security.ScriptPermissionManager(DevExpress.XtraReports.Security.ExecutionMode.Unrestricted)
        IO.Directory.CreateDirectory(Root)
        Log("START pid=" & Process.GetCurrentProcess().Id.ToString(Globalization.CultureInfo.InvariantCulture) &
            " test=" & _testMode.ToString())

        Try
            _stopEvent = New Threading.EventWaitHandle(False, Threading.EventResetMode.ManualReset, StopEventName)
            ' The named event may already exist in the set state, for example left by a stop
            ' request during an earlier shutdown. Without Reset, the first tick would exit the new
            ' agent at once.
            _stopEvent.Reset()
        Catch ex As Exception
            Log("STOP_EVENT_UNAVAILABLE " & ex.GetType().Name)
        End Try

        ' The store is loaded before the server and sync start, so their first work already sees
        ' the pairing, snapshot and queue.
        LoadStore()
        StartServer()
        StartSync()
        _context = New ApplicationContext()
        If Not _testMode Then CreateTray()

        _uiTimer = New Timer With {.Interval = 1000}
        AddHandler _uiTimer.Tick, AddressOf OnUiTick
        _uiTimer.Start()
        WriteStatusFile()

        ' Blocks until ExitThread is called from the tray menu or from OnUiTick after a stop
        ' request.
        Application.Run(_context)

        ' The timer is stopped first so that no tick rewrites status.json after the final stopped
        ' state is written below.
        _uiTimer.Stop()
        StopSync()
        StopServer()
        If _tray IsNot Nothing Then
            _tray.Visible = False
            _tray.Dispose()
        End If
        WriteStatusFile("متوقف")
        Log("STOP")
        Return 0
    End Function

    Private Shared Sub CreateTray()
        Dim menu As New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}
        menu.Items.Add("الحالة", Nothing, AddressOf OnStatusClick)
        menu.Items.Add("إيقاف المساعد", Nothing, AddressOf OnStopClick)

        _tray = New NotifyIcon With {
            .Icon = My.Resources.OS_ico,
            .Text = TrayText,
            .ContextMenuStrip = menu,
            .Visible = True
        }
        AddHandler _tray.DoubleClick, AddressOf OnStatusClick
    End Sub

    Private Shared Sub OnStatusClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Reuses one status window and recreates it only after it has been closed and
            ' disposed.
            If _statusForm Is Nothing OrElse _statusForm.IsDisposed Then
                _statusForm = New SilaCashierAgentStatusForm()
            End If
            _statusForm.Show()
            _statusForm.Activate()
        Catch ex As Exception
            Log("STATUS_FORM_FAILED " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Sub OnStopClick(ByVal sender As Object, ByVal e As EventArgs)
        Log("STOP_FROM_TRAY")
        If _context IsNot Nothing Then _context.ExitThread()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, since it is a WinForms timer, so ExitThread and form closing here
    ''' need no marshalling. WaitOne(0) polls the stop event without blocking.
    ''' </summary>
    Private Shared Sub OnUiTick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If _stopEvent IsNot Nothing AndAlso _stopEvent.WaitOne(0) Then
                Log("STOP_REQUESTED")
                If _statusForm IsNot Nothing AndAlso Not _statusForm.IsDisposed Then _statusForm.Close()
                _context.ExitThread()
                Return
            End If

            ' With one-second ticks, status.json is refreshed about every 15 seconds, or on the
            ' next tick after SetPortState resets the timestamp.
            If DateTime.UtcNow - _lastStatusFileUtc >= TimeSpan.FromSeconds(15) Then
                WriteStatusFile()
            End If

            If _tray IsNot Nothing Then
                Dim tip As String = CurrentStatus().PortState
                ' An empty port state shows the plain tray text; otherwise the state is appended.
                ' Assigning only on change avoids needless tray updates.
                Dim expected As String = If(tip.Length = 0, TrayText, "مساعد كاشير سيلا ويب — " & tip)
                If _tray.Text <> expected Then _tray.Text = expected
            End If
        Catch ex As Exception
            Log("TICK_FAILED " & ex.GetType().Name)
        End Try
    End Sub

    Friend Shared Sub SetPortState(ByVal value As String)
        Dim changed As Boolean
        SyncLock _gate
            changed = Not String.Equals(_portState, value, StringComparison.Ordinal)
            _portState = value
        End SyncLock
        ' Resetting to MinValue makes the next UI tick write status.json at once, so a port change
        ' shows up within about a second instead of up to 15.
        If changed Then _lastStatusFileUtc = DateTime.MinValue
    End Sub

    ''' <summary>
    ''' Copies the shared fields into a new AgentStatus under _gate, so callers get a consistent
    ''' picture without holding the lock. Queue items in any state other than the five counted ones,
    ''' such as print_only, appear in no counter.
    ''' </summary>
    Friend Shared Function CurrentStatus() As AgentStatus
        Dim status As New AgentStatus()
        SyncLock _gate
            status.PortState = _portState
            If _pairing IsNot Nothing Then
                status.Paired = True
                status.Origin = _pairing.Origin
                status.DeviceCode = _pairing.DeviceCode
                status.KitchenStation = _pairing.KitchenStation
            End If
            For Each item As QueueItem In _queue
                Select Case item.State
                    Case "pending" : status.Pending += 1
                    Case "sent" : status.Sent += 1
                    Case "waiting" : status.Waiting += 1
                    Case "done" : status.Done += 1
                    Case "failed" : status.Failed += 1
                End Select
            Next
            status.LastSyncUtc = _lastSyncUtc
            status.HasSnapshot = _snapshotText IsNot Nothing
            status.SnapshotVersion = _snapshotVersion
        End SyncLock
        Return status
    End Function

    Private Shared Sub WriteStatusFile(Optional ByVal stateOverride As String = Nothing)
        ' The timestamp is set before the attempt, so a failing write is also retried no sooner
        ' than the next 15-second interval.
        _lastStatusFileUtc = DateTime.UtcNow
        Try
            Dim status As AgentStatus = CurrentStatus()
            ' An explicit override wins. Otherwise the port state is used when set, or the default
            ' running text when empty.
            Dim state As String = If(stateOverride, If(status.PortState.Length > 0, status.PortState, "يعمل"))
            Dim payload As New JObject From {
                {"state", state},
                {"paired", status.Paired},
                {"origin", status.Origin},
                {"pending", status.Pending},
                {"lastSyncUtc", If(status.LastSyncUtc.HasValue,
                    CType(status.LastSyncUtc.Value.ToString("o", Globalization.CultureInfo.InvariantCulture), JToken), JValue.CreateNull())},
                {"pid", Process.GetCurrentProcess().Id},
                {"updatedUtc", DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture)}
            }
            IO.Directory.CreateDirectory(Root)
            Dim path As String = IO.Path.Combine(Root, "status.json")
            ' Writing to a temp file and then replacing or moving it means readers such as
            ' SettingsStatusText see either the old or the new full file, never a partial one.
            Dim temp As String = path & ".tmp"
            IO.File.WriteAllText(temp, payload.ToString(Newtonsoft.Json.Formatting.None), New Text.UTF8Encoding(False))
            If IO.File.Exists(path) Then
                IO.File.Replace(temp, path, Nothing)
            Else
                IO.File.Move(temp, path)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Encrypts with DPAPI in CurrentUser scope plus Entropy, so only the same Windows user can
    ''' read the file back. Unlike WriteStatusFile, errors propagate to the caller.
    ''' </summary>
    Private Shared Sub WriteProtected(ByVal name As String, ByVal content As String)
        IO.Directory.CreateDirectory(Root)
        Dim path As String = IO.Path.Combine(Root, name)
        Dim temp As String = path & ".tmp"
        IO.File.WriteAllBytes(temp, Security.Cryptography.ProtectedData.Protect(
            Text.Encoding.UTF8.GetBytes(content), Entropy, Security.Cryptography.DataProtectionScope.CurrentUser))
        If IO.File.Exists(path) Then
            IO.File.Replace(temp, path, Nothing)
        Else
            IO.File.Move(temp, path)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing both for a missing file and for one that cannot be decrypted or decoded,
    ''' logging only the file name and exception type.
    ''' </summary>
    Private Shared Function ReadProtected(ByVal name As String) As String
        Try
            Dim path As String = IO.Path.Combine(Root, name)
            If Not IO.File.Exists(path) Then Return Nothing
            Return Text.Encoding.UTF8.GetString(Security.Cryptography.ProtectedData.Unprotect(
                IO.File.ReadAllBytes(path), Entropy, Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Log("STORE_UNREADABLE " & IO.Path.GetFileName(name) & " " & ex.GetType().Name)
            Return Nothing
        End Try
    End Function

    Private Shared Sub DeleteStoreFile(ByVal name As String)
        Try
            Dim path As String = IO.Path.Combine(Root, name)
            If IO.File.Exists(path) Then IO.File.Delete(path)
        Catch
        End Try
    End Sub

    Private Shared Sub LoadStore()
        ' The whole reload runs under _gate, so other threads never see a half-loaded pairing,
        ' snapshot or queue.
        SyncLock _gate
            _pairing = Nothing
            Dim pairingJson As String = ReadProtected("pairing.dat")
            If pairingJson IsNot Nothing Then
                Try
                    Dim pairJson As JObject = CType(ParseToken(pairingJson), JObject)
                    Dim pair As New AgentPairing() With {
                        .Origin = TextOf(pairJson("origin")),
                        .ApiBase = TextOf(pairJson("apiBase")),
                        .DeviceKey = TextOf(pairJson("deviceKey")),
                        .AgentToken = TextOf(pairJson("agentToken")),
                        .DeviceCode = TextOf(pairJson("deviceCode")),
                        .LocalKey = TextOf(pairJson("localKey")),
                        .PairedUtc = DateOf(pairJson("pairedUtc")),
                        .KitchenStation = BoolOf(pairJson("kitchenStation"))
                    }
                    ' The last origin is remembered even when the pairing is rejected below as
                    ' incomplete.
                    _lastOrigin = pair.Origin
                    ' A pairing is kept only with a non-empty origin, agent token and local key.
                    ' Otherwise the agent runs unpaired.
                    If pair.Origin.Length > 0 AndAlso pair.AgentToken.Length > 0 _
                       AndAlso pair.LocalKey.Length > 0 Then
                        _pairing = pair
                    End If
                Catch
                    _pairing = Nothing
                End Try
            End If

            _snapshotText = ReadProtected("snapshot.dat")
            _snapshot = Nothing
            _snapshotVersion = String.Empty
            If _snapshotText IsNot Nothing Then
                Try
                    _snapshot = CType(ParseToken(_snapshotText), JObject)
                    _snapshotVersion = SnapshotVersionOf(_snapshot, _snapshotText)
                Catch
                    ' A snapshot that does not parse is dropped entirely, so HasSnapshot reports
                    ' false rather than exposing unparsed text.
                    _snapshotText = Nothing
                    _snapshot = Nothing
                End Try
            End If

            _queue.Clear()
            If IO.Directory.Exists(Root) Then
                ' Items from every queue-*.dat file are merged into one list. A file that fails to
                ' parse midway keeps the items already added from it and skips the rest.
                For Each file As String In IO.Directory.GetFiles(Root, "queue-*.dat")
                    Dim json As String = ReadProtected(IO.Path.GetFileName(file))
                    If json Is Nothing Then Continue For
                    Try
                        For Each t As JToken In CType(ParseToken(json), JArray)
                            Dim item As QueueItem = ItemFromJson(TryCast(t, JObject))
                            If item IsNot Nothing Then _queue.Add(item)
                        Next
                    Catch
                    End Try
                Next
            End If
            ' Finished items are pruned after 30 days and print_only items after 2. For example, a
            ' done item captured 31 days ago is dropped, while pending, sent and waiting items
            ' stay regardless of age.
            _queue.RemoveAll(Function(q) (q.State = "done" OrElse q.State = "failed") AndAlso q.CapturedUtc < DateTime.UtcNow.AddDays(-30))
            _queue.RemoveAll(Function(q) q.State = "print_only" AndAlso q.CapturedUtc < DateTime.UtcNow.AddDays(-2))

            _printedJobs.Clear()
            Dim jobsText As String = ReadProtected("jobs.dat")
            If jobsText IsNot Nothing Then
                Try
                    For Each p As JProperty In CType(ParseToken(jobsText), JObject).Properties()
                        Dim printedAt As DateTime = DateOf(p.Value)
                        ' Only print records from the last 24 hours are restored; an entry printed
                        ' 25 hours ago is forgotten.
                        If printedAt > DateTime.UtcNow.AddHours(-24) Then _printedJobs(p.Name) = printedAt
                    Next
                Catch
                End Try
            End If
        End SyncLock

        Log("STORE_LOADED paired=" & (_pairing IsNot Nothing).ToString() &
            " items=" & _queue.Count.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Writes the same keys that LoadStore reads back. The pairing time uses the round-trip "o"
    ''' format so DateOf can restore it exactly.
    ''' </summary>
    Private Shared Sub SavePairing(ByVal p As AgentPairing)
        Dim json As New JObject From {
            {"origin", p.Origin},
            {"apiBase", p.ApiBase},
            {"deviceKey", p.DeviceKey},
            {"agentToken", p.AgentToken},
            {"deviceCode", p.DeviceCode},
            {"localKey", p.LocalKey},
            {"pairedUtc", p.PairedUtc.ToString("o", Globalization.CultureInfo.InvariantCulture)},
            {"kitchenStation", p.KitchenStation}
        }
        WriteProtected("pairing.dat", json.ToString(Newtonsoft.Json.Formatting.None))
    End Sub

End Class
