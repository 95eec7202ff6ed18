' Coordinates opening a company, switching users, moving a live session between the online company
' and a local branch copy, and watching the licence during a session, all through shared state on
' one class that cannot be instantiated. StartCompanySession, Reauthenticate and
' SwitchSessionConnection follow the same order: set _isBusy, stop the old scopes, check the
' licence with EnsureLicenseReady, show a modal FrmLogin owned by the main form, check the licence
' again, apply the signed-in shell, then start user services. Any failure falls back to
' ReturnToCompanySelection. A WinForms timer and background silent refreshes keep checking the
' licence; a generation counter lets newer work cancel the results of older work. A confirmed stop
' is held in a latch and handled on the UI thread.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen

''' <summary>
''' Every member is Shared and the constructor is private, so each field below is process-wide state
''' that the flows read and set in turn on the UI thread, apart from the background refresh task.
''' </summary>
Public NotInheritable Class VelratoStartupCoordinator
    ''' <summary>
    ''' True while StartCompanySession, Reauthenticate or SwitchSessionConnection is running; each
    ''' one returns early when it finds this set and clears it in its Finally.
    ''' </summary>
    Private Shared _isBusy As Boolean
    ''' <summary>
    ''' Checked after every modal dialog and before every fallback, so an exit the application has
    ''' asked for is never followed by a return to the company picker.
    ''' </summary>
    Public Shared Property IsFinalExitRequested As Boolean
    ''' <summary>
    ''' Login dialog currently shown by a coordinated flow; ReturnToCompanySelection closes it with
    ''' Cancel, and UpdateStatus reaches the main form through its Owner.
    ''' </summary>
    Private Shared _activeLogin As FrmLogin
    ''' <summary>
    ''' Re-entry guard for ReturnToCompanySelection; it also makes IsCoordinatedStartup true and
    ''' makes SwitchSessionConnection and SwitchToCompanySelection refuse to start.
    ''' </summary>
    Private Shared _returningToSelection As Boolean
    ''' <summary>
    ''' Set by RememberCurrentLoginUser and used to preset the next login dialog only when it is
    ''' above zero; ForgetLoginUser sets it back to zero.
    ''' </summary>
    Private Shared _lastLoginUserNo As Long
    Private Shared _lastLoginUserName As String = ""
    ''' <summary>
    ''' Increased by every queued silent refresh and every cancellation; background work captures it
    ''' at start and drops its result when the value has moved on.
    ''' </summary>
    Private Shared _silentLicenseRefreshGeneration As Integer
    ''' <summary>
    ''' Cancellation source of the most recent silent refresh; it is replaced or cleared only under
    ''' SilentLicenseRefreshLock.
    ''' </summary>
    Private Shared _silentLicenseRefreshCancellation As CancellationTokenSource
    ''' <summary>
    ''' Created by StartLicenseMonitor; because it is a Forms timer, its Tick runs
    ''' CheckLicenseDuringSession on the UI thread.
    ''' </summary>
    Private Shared _licenseMonitor As System.Windows.Forms.Timer
    ''' <summary>
    ''' CheckLicenseDuringSession is an Async Sub that can still be awaiting when the next tick
    ''' fires; this flag makes that later tick return at once.
    ''' </summary>
    Private Shared _licenseMonitorBusy As Boolean
    ''' <summary>
    ''' No silent refresh is queued from the monitor before this UTC time; it is set one hour ahead
    ''' after a healthy check and one minute ahead after a transient miss.
    ''' </summary>
    Private Shared _nextLicenseRefreshUtc As DateTime
    ''' <summary>
    ''' Consecutive transient misses, capped at LicenseMonitorTransientLimit and reset to zero after
    ''' a Ready or definitive result.
    ''' </summary>
    Private Shared _licenseMonitorMisses As Integer
    ''' <summary>
    ''' Normal monitor interval of 60 seconds; a transient miss switches the timer to the 15-second
    ''' retry interval until a Ready check restores this value.
    ''' </summary>
    Private Const LicenseMonitorIntervalMs As Integer = 60000
    Private Const LicenseMonitorRetryMs As Integer = 15000
    Private Const LicenseMonitorTransientLimit As Integer = 3
    Private Shared ReadOnly SilentLicenseRefreshLock As New Object()
    ''' <summary>
    ''' Key of the last expiry warning shown; a warning appears again only when its key changes.
    ''' </summary>
    Private Shared _lastExpiryWarning As String = ""
    ''' <summary>
    ''' Holds a confirmed-stop refresh result between the background task that finds it and the
    ''' UI-thread handler that acts on it.
    ''' </summary>
    Private Shared ReadOnly _confirmedStop As New VelratoConfirmedStopLatch(Of SilaLicenseRefreshResult)()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' StartCompanySession refuses to start while this is true, so a company open cannot overlap
    ''' another coordinated flow or a return to the picker.
    ''' </summary>
    Public Shared ReadOnly Property IsCoordinatedStartup As Boolean
        Get
            Return _isBusy OrElse _returningToSelection
        End Get
    End Property

    ''' <summary>
    ''' Builds a diagnostic record for a startup failure, writes it to the log file and to Trace,
    ''' and returns a user message that names the stage, a reference and, if written, the log path.
    ''' </summary>
    Private Shared Function DescribeStartupFailure(stage As String, failure As Exception) As String
        ' The "N" format gives 32 hex digits with no hyphens; the same value goes into the log and
        ' into the user's message, so a report can be matched to its record.
        Dim reference = Guid.NewGuid().ToString("N")
        Dim lines As New List(Of String) From {
            DateTime.UtcNow.ToString("O"),
            "Reference=" & reference,
            "Stage=" & stage
        }

        ' Walks the exception chain from outer to inner; each level adds a Type line, one line per
        ' SqlError and one line per stack frame method.
        Dim current = failure
        Dim sqlNumber = 0
        Do While current IsNot Nothing
            lines.Add("Type=" & current.GetType().FullName & "; HResult=" & current.HResult.ToString())
            Dim sqlFailure = TryCast(current, SqlException)
            If sqlFailure IsNot Nothing Then
                ' Each SqlException met in the chain overwrites this value, so the innermost one
                ' decides the guidance; for example, an InvalidOperationException wrapping
                ' SqlException 18456 ends with 18456 and takes the login-failure branch.
                sqlNumber = sqlFailure.Number
                For Each sqlError As SqlError In sqlFailure.Errors
                    lines.Add("SqlNumber=" & CStr(sqlError.Number) & "; State=" & CStr(sqlError.State) & "; Class=" & CStr(sqlError.Class))
                Next
            End If

            ' Frames are taken without file information, so the log holds type and method names
            ' only, not line numbers; GetFrames can return Nothing, hence the check.
            Dim frames = New StackTrace(current, False).GetFrames()
            If frames IsNot Nothing Then
                ' Frames whose method or declaring type is missing are skipped, so every At line
                ' has a full type name.
                For Each method In frames.Select(Function(frame) frame.GetMethod()).Where(Function(item) item IsNot Nothing AndAlso item.DeclaringType IsNot Nothing)
                    lines.Add("At=" & method.DeclaringType.FullName & "." & method.Name)
                Next
            End If

            current = current.InnerException
        Loop

        ' Default guidance used when there is no SqlException in the chain or its number is not in
        ' one of the groups below.
        Dim guidance = "حدث خطأ أثناء تجهيز الشركة؛ يلزم مراجعة سجل التشخيص."
        Select Case sqlNumber
            ' SQL client timeout (-2), network path not found (53), and the socket timeout and
            ' refused errors (10060, 10061): the server could not be reached or did not answer.
            Case -2, 53, 10060, 10061
                guidance = "تعذر الاتصال بخادم قاعدة البيانات أو انتهت مهلة الاستجابة."
            ' Invalid column, invalid object and missing stored procedure: the database schema is
            ' not what the program expects.
            Case 207, 208, 2812
                guidance = "بنية قاعدة البيانات غير مكتملة أو لا يمكن الوصول إلى بعض عناصرها. يلزم التحقق من تحديث الشركة."
            ' Permission-denied numbers for the SQL connection account; the message separates
            ' these from the user's rights inside the program.
            Case 229, 262, 2760
                guidance = "حساب اتصال قاعدة البيانات لا يملك صلاحيات SQL المطلوبة. هذه ليست صلاحيات المستخدم داخل سيلا."
            ' Cannot open the database (4060) or the login failed (18456): the company connection
            ' was not accepted.
            Case 4060, 18456
                guidance = "تعذر اعتماد اتصال قاعدة الشركة. يلزم التحقق من إعدادات الوصول الأونلاين."
        End Select

        ' AppendStartupLog returns an empty string when writing failed; in that case the log-path
        ' line is left out of the returned message.
        Dim persistedLogPath = AppendStartupLog(lines)
        Dim detailsPersisted = persistedLogPath <> String.Empty
        ' Trace receives the record even when the file could not be written.
        Trace.TraceError(String.Join(Environment.NewLine, lines))
        Return "تعذر تجهيز النظام." & Environment.NewLine &
            guidance & Environment.NewLine &
            "المرحلة: " & stage & Environment.NewLine &
            "مرجع الخطأ: " & reference &
            If(detailsPersisted, Environment.NewLine & "سجل التشخيص: " & persistedLogPath, String.Empty)
    End Function

    ''' <summary>
    ''' Appends the lines as one block, followed by a blank line, to a log file under the user's
    ''' LocalApplicationData folder, creating the folder when needed; returns the full path, or an
    ''' empty string on failure. Other callers pass two short strings: a stage text and an exception
    ''' type name.
    ''' </summary>
    Friend Shared Function AppendStartupLog(lines As IEnumerable(Of String)) As String
        Dim logPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "startup-errors.log")
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(logPath))
            File.AppendAllText(logPath, String.Join(Environment.NewLine, lines) & Environment.NewLine & Environment.NewLine, Encoding.UTF8)
            Return logPath
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Captures the signed-in user before a user switch or connection switch so the next login
    ''' dialog can be preset; it stores the values only when FrmLogin.CanRememberLoginUser accepts
    ''' them and clears them otherwise.
    ''' </summary>
    Private Shared Sub RememberCurrentLoginUser()
        Dim currentUserNo As Long = 0
        Dim currentUserName = ""
        Try
            ' A conversion error here lands in the Catch, which resets both values to zero and
            ' empty, so the accept check below then decides on empty input.
            currentUserNo = CLng(OBJ.ToDec(User, Nothing))
            ' Appending an empty string turns Nothing into an empty string before Trim.
            currentUserName = (UserCaption & "").Trim()
            ' The UserName column is used only when the caption is empty and the user row really
            ' has that column.
            If currentUserName = "" AndAlso UserDr IsNot Nothing AndAlso UserDr.Table IsNot Nothing AndAlso UserDr.Table.Columns.Contains("UserName") Then
                currentUserName = Convert.ToString(UserDr("UserName")).Trim()
            End If
        Catch
            currentUserNo = 0
            currentUserName = ""
        End Try

        If FrmLogin.CanRememberLoginUser(currentUserNo, currentUserName) Then
            _lastLoginUserNo = currentUserNo
            _lastLoginUserName = currentUserName
        Else
            ForgetLoginUser()
        End If
    End Sub

    ''' <summary>
    ''' Called when a new company opens and when the session returns to the picker, so a user from
    ''' an earlier company is never preset into the next login.
    ''' </summary>
    Private Shared Sub ForgetLoginUser()
        _lastLoginUserNo = 0
        _lastLoginUserName = ""
    End Sub

    ''' <summary>Set when the last switch was cancelled because the target branch was
    ''' never opened online.</summary>
    Friend Shared Property LastSwitchMissingIdentity As Boolean

    ''' <summary>
    ''' Asks the main form that owns the active login dialog to begin its workspace login
    ''' presentation; nothing happens when no login is active or its owner is not a FrmMain.
    ''' </summary>
    Public Shared Sub UpdateStatus(message As String)
        Dim mainForm = TryCast(_activeLogin?.Owner, FrmMain)
        mainForm?.BeginWorkspaceLoginPresentation()
    End Sub

    ''' <summary>
    ''' Public entry point; the same skip rules as QueueSilentLicenseRefresh apply: nothing runs on
    ''' a branch copy or for a disposed form.
    ''' </summary>
    Public Shared Sub RequestSilentLicenseRefresh(mainForm As FrmMain)
        QueueSilentLicenseRefresh(mainForm)
    End Sub

    ''' <summary>
    ''' Shows a licence notice through the error-details dialog with a support code and icon chosen
    ''' from transient and reason: transient with a clock reason gives ACTIVATION_DEVICE_CLOCK,
    ''' other transient cases give ACTIVATION_CENTER_UNAVAILABLE, a non-transient
    ''' "AuthoritativeStop" gives ACTIVATION_CODE_STOPPED, and any other non-transient case gives
    ''' ACTIVATION_RETRY_REQUIRED.
    ''' </summary>
    Private Shared Sub ShowActivationNotice(owner As IWin32Window, message As String, reason As String, transient As Boolean)
        ' Removes bracketed codes made of capitals, digits and underscores together with the space
        ' before them; for example "Licence expired [LIC_EXPIRED]" becomes "Licence expired".
        ' Bracketed text with lowercase letters stays.
        Dim detail = System.Text.RegularExpressions.Regex.Replace(If(message, ""), "\s*\[[A-Z0-9_]+\]", "").Trim()
        If String.IsNullOrWhiteSpace(detail) Then detail = "تعذر تأكيد حالة التفعيل بهذه المحاولة."
        ' The transient text says the saved activation was kept and asks the user to retry; the
        ' other text sends the user to the activation screen.
        Dim action = If(transient,
                       "التفعيل المحفوظ لم يُحذف. انتظر قليلًا ثم افتح الشركة مرة أخرى. إذا تكرر التعذر، افتح «التفاصيل» وأرسل مرجع الدعم إلى سيلا.",
                       "افتح شاشة التفعيل وأدخل كودًا ساريًا، أو اضغط «أصلح هذا الجهاز» للتحقق بالكود المكتوب. لا تحذف ملفات الشركة. إذا كان الكود موقوفًا يلزم استئنافه من المركز.")
        ' The reason is wrapped in an InvalidOperationException so the details dialog has an
        ' exception to show and report.
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            detail & vbCrLf & action,
            New InvalidOperationException(reason),
            "Activation.Startup",
            owner,
            If(transient, If(IsClockReason(reason), "ACTIVATION_DEVICE_CLOCK", "ACTIVATION_CENTER_UNAVAILABLE"),
               If(reason = "AuthoritativeStop", "ACTIVATION_CODE_STOPPED", "ACTIVATION_RETRY_REQUIRED")),
            If(transient, MessageBoxIcon.Information, MessageBoxIcon.Warning),
            "")
    End Sub

    ''' <summary>
    ''' Exact ordinal match on the two reason codes that mean a device-clock problem;
    ''' EnsureLicenseReady uses it both for the notice code and to decide on the online clock-repair
    ''' retry.
    ''' </summary>
    Friend Shared Function IsClockReason(reason As String) As Boolean
        Return String.Equals(reason, "CLOCK_ROLLBACK", StringComparison.Ordinal) OrElse
               String.Equals(reason, "DEVICE_CLOCK_OR_ATTEMPT_DENIED", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' After a successful online open, records this machine's licence grant for the company on a
    ''' background task, so a later branch-copy start can rely on it without a connection.
    ''' </summary>
    Private Shared Sub RecordBranchLicenceConfirmation()
        Try
            ' A branch copy records nothing; only an open made online counts as a confirmation.
            If VelratoConnectionSettings.LocalCopyActive Then Return
            Dim facts = SilaOfflineDesk.CaptureLicenceFacts()
            If facts Is Nothing OrElse Not facts.IsComplete() Then Return
            ' A grouped licence is server-wide, so it must not sign in a branch.
            If facts.Route = "grouped" Then Return
            Dim grant = SilaOfflineDesk.CaptureLicenceGrant(facts)
            If grant Is Nothing Then Return
            Dim route = facts.Route
            Dim cloudAuthority As DateTime? = Nothing
            ' Only the cloud route carries a server authority time; other routes pass Nothing for
            ' it.
            If route = "cloud" Then
                cloudAuthority = SilaCloudRuntime.BranchGrantAuthorityUtc
                ' Server-confirmed only: an unconfirmed cloud grant is not recorded.
                If Not cloudAuthority.HasValue OrElse cloudAuthority.Value = DateTime.MinValue Then Return
            End If
            ' Every value is read on the calling thread before Task.Run, so the background record
            ' does not read globals such as DataBaseName that a later company switch may change.
            Dim businessId = facts.BusinessId
            Dim companyDatabase = Convert.ToString(DataBaseName)
            Dim product = facts.Product
            Dim confirmedUtc = grant.ConfirmedUtc
            Dim timeSource = grant.TimeSource
            Dim licenceUntilUtc As DateTime? = grant.LicenceUntilUtc
            Dim warningDays = grant.WarningDays
            Dim blockDays = grant.BlockDays
            Dim machineHash = SilaOfflineDesk.MachineHash()
            Dim registryScope = SilaBranchStartupIdentity.RegistryScope(SilaBranchStartupIdentity.OnlineRegistryConnection())
            ' The caller does not wait for this task and its exceptions are swallowed, so
            ' recording can neither fail nor delay the open.
            Task.Run(
                Sub()
                    Try
                        VelratoBranchLicence.TryRecord(Nothing, route, businessId, companyDatabase,
                                                    product, confirmedUtc, timeSource, licenceUntilUtc,
                                                    warningDays, blockDays, machineHash, registryScope, cloudAuthority)
                    Catch
                    End Try
                End Sub)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Starts user services, a one-off silent refresh and the licence monitor, but only after
    ''' messages already queued on the main form have run.
    ''' </summary>
    Private Shared Sub StartUserScopeAfterShell(mainForm As FrmMain)
        If mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        Dim start As MethodInvoker =
            Sub()
                ' A deferred shell transition can complete after the company was
                ' closed; never restart user services against a dropped scope.
                If mainForm.IsDisposed OrElse mainForm.ShellDisplayState = SilaMainShellDisplayState.PreLogin Then Return
                ' The order matters: user services first, then one immediate silent refresh, then
                ' the monitor, which also runs a check at once.
                SilaRuntimeServiceCoordinator.StartUserScope(mainForm)
                QueueSilentLicenseRefresh(mainForm)
                StartLicenseMonitor(mainForm)
            End Sub
        ' BeginInvoke needs a window handle; without one the delegate runs at once, still guarded
        ' by the same PreLogin check.
        If mainForm.IsHandleCreated Then
            mainForm.BeginInvoke(start)
        Else
            start.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Replaces any running monitor with a new timer, resets the miss count, puts the monitor's
    ''' first silent refresh one hour ahead, and runs one check immediately.
    ''' </summary>
    Private Shared Sub StartLicenseMonitor(mainForm As FrmMain)
        ' Disposing the old timer also drops its Tick handler, which was bound to an earlier main
        ' form, so only one monitor is ever ticking.
        If _licenseMonitor IsNot Nothing Then
            _licenseMonitor.Stop()
            _licenseMonitor.Dispose()
        End If
        _licenseMonitor = New System.Windows.Forms.Timer() With {.Interval = LicenseMonitorIntervalMs}
        _licenseMonitorMisses = 0
        AddHandler _licenseMonitor.Tick, Sub(tickSender, tickArgs) CheckLicenseDuringSession(mainForm)
        ' StartUserScopeAfterShell already queues a refresh, so the monitor waits an hour before
        ' queuing its own.
        _nextLicenseRefreshUtc = DateTime.UtcNow.AddHours(1)
        _licenseMonitor.Start()
        ' Checks now; the timer's first tick comes only after a full interval.
        CheckLicenseDuringSession(mainForm)
    End Sub

    ''' <summary>
    ''' Starts one background online licence refresh and cancels any earlier one; only a result that
    ''' requires stopping and still belongs to the newest generation reaches the UI, through the
    ''' latch and HandleConfirmedStopOnUi.
    ''' </summary>
    Private Shared Sub QueueSilentLicenseRefresh(mainForm As FrmMain)
        ' A branch works on its own licence, so the cloud refresh never runs there.
        If VelratoConnectionSettings.LocalCopyActive Then Return
        If mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        Dim refreshCancellation As CancellationTokenSource
        Dim refreshGeneration As Integer
        Dim licenseWork As SilaLicenseWork
        SyncLock SilentLicenseRefreshLock
            ' Prior generation results may not revoke the newer work in the same UI session.
            If _silentLicenseRefreshCancellation IsNot Nothing Then _silentLicenseRefreshCancellation.Cancel()
            ' The captured number identifies this run; for example, a run holding 5 drops its stop
            ' result once a later queue or a cancellation has moved the counter to 6.
            refreshGeneration = Interlocked.Increment(_silentLicenseRefreshGeneration)
            refreshCancellation = New CancellationTokenSource()
            _silentLicenseRefreshCancellation = refreshCancellation
        End SyncLock
        ' The licence work is captured on the calling thread before the task starts.
        licenseWork = SilaActivationRuntime.CaptureLicenseWork()
        Task.Run(Sub()
                     Try
                         ' A refresh cancelled before the task got to run does no network work.
                         If refreshCancellation.IsCancellationRequested Then Return
                         ' The refresh is called with Startup mode, 6 and the captured work;
                         ' anything short of a stop result ends the task quietly.
                         Dim refreshResult = SilaActivationRuntime.TryRefreshLicenseOnline(SilaLicenseRefreshMode.Startup, 6, licenseWork)
                         If Not SilaActivationRuntime.ShouldStopApplication(refreshResult) Then Return
                         If refreshGeneration <> Volatile.Read(_silentLicenseRefreshGeneration) Then Return
                         ' The stop is latched before the cancellation and handle checks, so even
                         ' when the UI post below is skipped, CheckLicenseDuringSession can still
                         ' find it through PendingDecision.
                         _confirmedStop.Capture(refreshResult)
                         If refreshCancellation.IsCancellationRequested Then Return
                         If mainForm.IsDisposed OrElse Not mainForm.IsHandleCreated Then Return
                         ' The result is handed to the UI thread, because stop handling shows
                         ' dialogs and tears down scopes.
                         mainForm.BeginInvoke(CType(Sub()
                                                        HandleConfirmedStopOnUi(mainForm, refreshResult, refreshGeneration)
                                                    End Sub, MethodInvoker))
                         Return
                     Catch ex As Exception
                         ' Only the exception type name is logged; an inconclusive refresh never
                         ' changes the session.
                         Trace.WriteLine("Silent license refresh was inconclusive. ErrorType=" & ex.GetType().Name)
                     Finally
                         SyncLock SilentLicenseRefreshLock
                             ' Clears the shared source only if it is still this run's, because a
                             ' newer queue may already have replaced it; this run's own source is
                             ' disposed either way.
                             If ReferenceEquals(_silentLicenseRefreshCancellation, refreshCancellation) Then _silentLicenseRefreshCancellation = Nothing
                         End SyncLock
                         refreshCancellation.Dispose()
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Predicate the latch calls when UI handling begins. The candidate must still require a stop.
    ''' It counts when the runtime says it is the current authoritative stop, and otherwise counts
    ''' unless a newer last refresh result is authoritative. With no last result it still counts.
    ''' </summary>
    Private Shared Function ConfirmedStopStillAuthoritative(candidate As SilaLicenseRefreshResult) As Boolean
        If Not SilaActivationRuntime.ShouldStopApplication(candidate) Then Return False
        If SilaActivationRuntime.IsCurrentAuthoritativeStop(candidate) Then Return True
        Dim current = SilaActivationRuntime.LastRefreshResult
        Return current Is Nothing OrElse current.AuthorityKind <> SilaLicenseAuthorityKind.Authoritative
    End Function

    ''' <summary>
    ''' Called at the start of every coordinated flow and return to the picker: removes the monitor,
    ''' moves the generation on so that running refreshes and checks drop their results, cancels the
    ''' pending source, and asks the latch to cancel unless handling is already in progress.
    ''' </summary>
    Private Shared Sub CancelSilentLicenseRefresh()
        If _licenseMonitor IsNot Nothing Then
            _licenseMonitor.Stop()
            _licenseMonitor.Dispose()
            _licenseMonitor = Nothing
        End If
        SyncLock SilentLicenseRefreshLock
            ' The counter moves even when no refresh is pending, so a CheckLicenseDuringSession
            ' that is still awaiting also sees that its generation has changed.
            Interlocked.Increment(_silentLicenseRefreshGeneration)
            If _silentLicenseRefreshCancellation IsNot Nothing Then
                _silentLicenseRefreshCancellation.Cancel()
                _silentLicenseRefreshCancellation = Nothing
            End If
        End SyncLock
        _confirmedStop.CancelIfNotInFlight()
    End Sub

    ''' <summary>
    ''' Closes every MDI child and hides any that stayed open, then hides visible owned forms; each
    ''' form's exceptions are ignored so one bad form cannot stop the rest.
    ''' </summary>
    Private Shared Sub CloseMainFormChildren(mainForm As FrmMain)
        If mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        ' MdiChildren returns an array copy, so closing children does not disturb the loop.
        For Each child In mainForm.MdiChildren
            Try
                child.Close()
            Catch
            End Try
            If Not child.IsDisposed AndAlso child.Visible Then
                Try
                    child.Hide()
                Catch
                End Try
            End If
        Next
        For Each child In mainForm.OwnedForms
            If child.Visible Then
                Try
                    child.Hide()
                Catch
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the selected company end to end and returns True on success. After a cancelled login,
    ''' a refused licence, an early exit or a busy refusal it returns True for an online open
    ''' (localProfile Nothing) and False for a branch open. After an exception it shows the stage
    ''' message, unless automatic is set, and returns False.
    ''' </summary>
    Public Shared Async Function StartCompanySession(companyForm As FrmChoseCombany,
                                                     prepareCompanyConnection As Action,
                                                     configurationConnection As String,
                                                     selectedRegistryKey As String,
                                                     Optional automatic As Boolean = False,
                                                     Optional prepareCompanyConnectionAsync As Func(Of Task) = Nothing,
                                                     Optional localProfile As SilaBranchLocalProfile = Nothing) As Task(Of Boolean)
        ' Example: a second call while a flow is running returns True at once when localProfile is
        ' Nothing and False for a branch profile, and changes nothing.
        If companyForm Is Nothing OrElse companyForm.IsDisposed OrElse IsCoordinatedStartup Then Return localProfile Is Nothing
        ' Set busy, stop any licence refresh, and forget the previous user, all before any await.
        _isBusy = True
        CancelSilentLicenseRefresh()
        Dim mainForm As FrmMain = Nothing
        ForgetLoginUser()
        Dim phase = "تهيئة الشاشة الرئيسية"
        Dim startupFailureMessage = String.Empty
        Try
            Try
                Try
                    ' Errors from closing a splash form that is not open are ignored.
                    SplashScreenManager.CloseForm()
                Catch
                End Try
                ' FrmMain here is the default form instance.
                mainForm = FrmMain
                ' The phase text is updated before each step, so DescribeStartupFailure names the
                ' step that threw.
                phase = "إغلاق جلسة الشركة السابقة"
                ' The previous user and company scopes, the licence company and the main form's
                ' session are all reset before any new licence context is chosen.
                SilaRuntimeServiceCoordinator.StopUserScope(mainForm)
                Await SilaRuntimeServiceCoordinator.ResetCompanyScopeAsync()
                SilaActivationRuntime.ClearLicenseCompany()
                mainForm.PrepareForReauthentication()
                phase = "اختيار سياق ترخيص الشركة"
                ' An online open selects its licence company from the configuration connection and
                ' registry key; a branch open must first resolve a remembered identity and throws
                ' the outage message when it cannot, with the selection run on the thread pool.
                If localProfile Is Nothing Then
                    SilaActivationRuntime.SelectLicenseCompany(configurationConnection, selectedRegistryKey)
                Else
                    Dim branchIdentity = SilaBranchStartupIdentity.Resolve(localProfile, configurationConnection, selectedRegistryKey, False)
                    If branchIdentity Is Nothing Then Throw New InvalidOperationException("هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع.")
                    Await Task.Run(Sub() SilaActivationRuntime.SelectBranchLicenseCompany(configurationConnection, selectedRegistryKey, branchIdentity, localProfile.RememberedIdentity.SelectionDigest))
                End If
                phase = "ربط اتصال الشركة المختارة"
                ' The async preparer wins when both are given; with neither, ArgumentNullException
                ' is thrown and reported under this phase.
                If prepareCompanyConnectionAsync IsNot Nothing Then
                    Await prepareCompanyConnectionAsync()
                ElseIf prepareCompanyConnection IsNot Nothing Then
                    prepareCompanyConnection()
                Else
                    Throw New ArgumentNullException(NameOf(prepareCompanyConnection))
                End If
                ' The picker is hidden only once the connection is ready; ReturnToCompanySelection
                ' shows it again on any later failure.
                companyForm.Hide()
                phase = "تحميل الشاشة الرئيسية قبل الدخول"
                ' The main form is shown before the licence check so that the licence dialogs have
                ' an owner.
                mainForm.Show()
                mainForm.EnableResidentTray()
                phase = "التحقق من ترخيص الشركة"
                ' The automatic flag reaches EnsureLicenseReady, which throws rather than ask an
                ' unattended open for a new activation code.
                If Not Await EnsureLicenseReady(mainForm, automatic) Then
                    Await ReturnToCompanySelection(companyForm, mainForm)
                    Return localProfile Is Nothing
                End If
                ' Only a successful locally-initialized open is a trusted remembrance;
                ' never overwrite a good device identity with a transient reading.
                If localProfile Is Nothing Then
                    RecordBranchLicenceConfirmation()
                    SilaBranchStartupIdentity.RememberCurrent(selectedRegistryKey)
                End If
                phase = "تحميل إعدادات وخدمات الشركة"
                ' Company services and the licence monitor start before the login dialog, so the
                ' monitor already runs while the user signs in.
                SilaRuntimeServiceCoordinator.StartCompanyScope()
                StartLicenseMonitor(mainForm)
                phase = "تحميل شاشة الدخول والتحقق من المستخدم"
                Dim loginForm As New FrmLogin()
                Dim result As DialogResult
                Try
                    ' Registered so that ReturnToCompanySelection, when called from the monitor or
                    ' a stop, can close this dialog with Cancel.
                    _activeLogin = loginForm
                    loginForm.UseAtomicStartup = True
                    loginForm.ReturnToCompanySelectionOnCancel = True
                    ' Once the login is visible, the picker's automatic resident selection is
                    ' cancelled.
                    AddHandler loginForm.Shown, Sub() companyForm.CancelResidentAutomaticSelection()
                    result = loginForm.ShowDialog(mainForm)
                    _activeLogin = Nothing
                Finally
                    loginForm?.Dispose()
                End Try
                ' After an exit request or a disposed main form, the flow stops without taking the
                ' user back to the picker.
                If IsFinalExitRequested Then Return localProfile Is Nothing
                If mainForm.IsDisposed Then Return localProfile Is Nothing

                If result <> DialogResult.OK Then
                    Await ReturnToCompanySelection(companyForm, mainForm)
                    Return localProfile Is Nothing
                End If

                phase = "تجهيز جلسة المستخدم"
                ' Post-login order: refresh the session context, record the online sign-in, reset
                ' the activation guard, then check the licence again non-automatically.
                VelratoSessionContext.Refresh(0)
                ' The confirmed interactive sign-in is this device's local roster.
                SilaBranchFallback.CaptureOnlineSignIn()
                GlobalVariables.ResetActivationInitializationGuard()
                ' This second check runs after the guard reset, so it can see a licence state
                ' different from the one checked before login.
                If Not Await EnsureLicenseReady(mainForm, False) Then
                    Await ReturnToCompanySelection(companyForm, mainForm)
                    Return localProfile Is Nothing
                End If
                phase = "تجهيز خدمات المستخدم"
                ' User services are prepared, the shell is applied for the resolved mode, and then
                ' user-scope services start after the shell.
                mainForm.PrepareCriticalUserServicesBeforeDisplay()
                phase = "تطبيق الصلاحيات وعرض واجهة المستخدم"
                Await mainForm.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
                phase = "تشغيل خدمات المستخدم"
                StartUserScopeAfterShell(mainForm)
                ' Replay a document held during an outage now that the operator is signed in.
                If localProfile Is Nothing Then Await ReplayBranchReleasesAsync(selectedRegistryKey)
                Return True
            Catch ex As Exception
                ' The phase at the moment of the throw is kept as the failure stage.
                Dim startupFailureStage = phase
                startupFailureMessage = DescribeStartupFailure(startupFailureStage, ex)
            End Try

            ' Preserve the final exit; other failures return to the picker.
            If IsFinalExitRequested Then Return localProfile Is Nothing

            ' On failure the session goes back to the picker; the message appears only for a
            ' manual open, and the result is always False here.
            Await ReturnToCompanySelection(companyForm, mainForm)
            If Not automatic Then XtraMessageBox.Show(startupFailureMessage, "تشغيل النظام", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            ' Runs on every exit path: it ends the workspace presentation that UpdateStatus may
            ' have started and clears the busy flag.
            mainForm?.CancelWorkspaceLoginPresentation()
            _isBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Signs a new user into the same company; as an Async Sub it cannot be awaited. Company
    ''' services stay up; on a cancelled login, a refused licence or an exception it returns to the
    ''' picker, and only the exception path also shows a message.
    ''' </summary>
    Public Shared Async Sub Reauthenticate(mainForm As FrmMain)
        If mainForm Is Nothing OrElse mainForm.IsDisposed OrElse _isBusy Then Return
        _isBusy = True
        CancelSilentLicenseRefresh()
        Try
            Try
                ' Captured before user services stop, so the login dialog can be preset with the
                ' user who is leaving.
                RememberCurrentLoginUser()
                SilaRuntimeServiceCoordinator.StopUserScope(mainForm)
                mainForm.PrepareForReauthentication()
                ' The monitor restarts while the login dialog is open, so licence checks go on
                ' during the switch.
                StartLicenseMonitor(mainForm)
                Dim loginForm As New FrmLogin()
                Dim result As DialogResult
                Try
                    _activeLogin = loginForm
                    ' The dialog opens in "LogOut" mode with the last user preset when one was
                    ' remembered.
                    loginForm.FormType = "LogOut"
                    If _lastLoginUserNo > 0 Then loginForm.PresetUser(_lastLoginUserNo, _lastLoginUserName)
                    loginForm.UseAtomicStartup = True
                    loginForm.ReturnToCompanySelectionOnCancel = True
                    result = loginForm.ShowDialog(mainForm)
                    _activeLogin = Nothing
                Finally
                    loginForm?.Dispose()
                End Try
                If IsFinalExitRequested OrElse mainForm.IsDisposed Then Return
                If result <> DialogResult.OK Then
                    ' FrmChoseCombany here is the default form instance of the picker.
                    Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
                    Return
                End If
                ' Same post-login sequence as StartCompanySession: context refresh, sign-in
                ' capture, guard reset, then a licence check before the shell.
                VelratoSessionContext.Refresh(0)
                SilaBranchFallback.CaptureOnlineSignIn()
                GlobalVariables.ResetActivationInitializationGuard()
                If Not Await EnsureLicenseReady(mainForm, False) Then
                    ' A refused licence returns to the picker only if no exit was requested and
                    ' the main form is still alive.
                    If IsFinalExitRequested OrElse mainForm.IsDisposed Then Return
                    Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
                    Return
                End If
                mainForm.PrepareCriticalUserServicesBeforeDisplay()
                Await mainForm.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
                StartUserScopeAfterShell(mainForm)
                Return
            Catch ex As Exception
                ' The full exception text goes to Trace; the user only sees a generic retry
                ' message.
                Trace.WriteLine("User switch failed: " & ex.ToString())
            End Try
            If IsFinalExitRequested OrElse mainForm.IsDisposed Then Return
            Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
            XtraMessageBox.Show("تعذر تبديل المستخدم. الرجاء المحاولة مرة أخرى.", "تبديل المستخدم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The main form is not Nothing here, because entry already returned for a null or
            ' disposed form before the Try.
            mainForm.CancelWorkspaceLoginPresentation()
            _isBusy = False
        End Try
    End Sub

    ''' <summary>Applies an already selected branch connection on a live session.</summary>
    Friend Shared Async Function SwitchSessionConnection(mainForm As FrmMain,
                                                         configurationConnection As String,
                                                         registryKey As String,
                                                         applyConnection As Func(Of Task),
                                                         silentPassword As String,
                                                         Optional toLocal As Boolean = True,
                                                         Optional localProfile As SilaBranchLocalProfile = Nothing) As Task(Of Boolean)
        ' Moves a live session to a branch copy (toLocal) or back to the online company and
        ' returns True only when sign-in on the new connection has finished;
        ' LastSwitchMissingIdentity is cleared first, so it describes only this call.
        LastSwitchMissingIdentity = False
        ' Refused while another flow runs or the session is returning to the picker.
        If mainForm Is Nothing OrElse mainForm.IsDisposed OrElse _isBusy OrElse _returningToSelection Then Return False
        _isBusy = True
        ' The copy in use now is where a failed move to the online company returns.
        Dim previousCopy As SilaBranchLocalProfile = VelratoConnectionSettings.LocalCopy
        ' Filled only when moving online from a branch copy; it signs back into that copy silently
        ' if the move fails after handoff.
        Dim rollbackPassword As String = Nothing
        ' Stays False while the running session is still untouched; it decides whether a failure
        ' just returns or must tear down and roll back.
        Dim reachedRuntimeHandoff = False
        Dim stage = "التحقق من هوية الشركة"
        ' Marks the one pre-handoff failure that needs the outage notice and the
        ' LastSwitchMissingIdentity flag.
        Dim unresolvedIdentity = False
        Try
            Try
                Dim identity As VelratoCompanyStartupIdentity
                If toLocal Then
                    ' When no profile is passed, it is loaded from the profile store for this
                    ' registry key.
                    If localProfile Is Nothing Then localProfile = VelratoBranchProfileStore.TryLoad(registryKey)
                    ' Keep the profile's remembered identity in step with the run just captured.
                    Dim runIdentity = SilaBranchStartupIdentity.CaptureCurrent(registryKey)
                    If localProfile IsNot Nothing AndAlso runIdentity IsNot Nothing Then
                        localProfile.RememberedIdentity = runIdentity
                    End If
                    ' A Nothing identity means this device has not opened the company online since
                    ' the last update; the throw is caught below before handoff.
                    identity = SilaBranchStartupIdentity.Resolve(localProfile, configurationConnection, registryKey, False)
                    If identity Is Nothing Then
                        unresolvedIdentity = True
                        Throw New InvalidOperationException("هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع.")
                    End If
                Else
                    ' The online identity is read from the server, and the previous copy's silent
                    ' password is worked out off the UI thread for a possible rollback.
                    identity = Await SilaBranchStartupIdentity.ReadOnlineAsync(configurationConnection, registryKey)
                    If previousCopy IsNot Nothing Then
                        rollbackPassword = Await Task.Run(Function() SilaBranchFallback.SilentPasswordFor(previousCopy))
                    End If
                End If
                ' Checked again after the awaits above, because the form may have closed or an
                ' exit may have been requested meanwhile.
                If mainForm.IsDisposed OrElse IsFinalExitRequested Then Return False
                RememberCurrentLoginUser()
                ' Remember where this device was before it may drop, so the session
                ' can come home. A move back online restores that preference.
                If toLocal Then
                    ' Example: a session on branch 3 moving to a local profile for branch 7 sets
                    ' BranchBeforeOutage to 3 and PreferredBranchID to 7; a later move online sets
                    ' PreferredBranchID to 3 and BranchBeforeOutage to 0.
                    SilaBranchSession.BranchBeforeOutage = CurrentBranchID
                    SilaBranchSession.PreferredBranchID = If(localProfile Is Nothing, 0, localProfile.BranchID)
                ElseIf SilaBranchSession.BranchBeforeOutage > 0 Then
                    SilaBranchSession.PreferredBranchID = SilaBranchSession.BranchBeforeOutage
                    SilaBranchSession.BranchBeforeOutage = 0
                ElseIf previousCopy IsNot Nothing Then
                    ' With no earlier outage recorded, a move online prefers the branch of the
                    ' copy being left.
                    SilaBranchSession.PreferredBranchID = previousCopy.BranchID
                End If
                ' From here the running session is torn down, so any failure from this point leads
                ' to rollback or the picker.
                CancelSilentLicenseRefresh()
                reachedRuntimeHandoff = True
                stage = "إغلاق خدمات الجلسة السابقة"
                SilaRuntimeServiceCoordinator.StopUserScope(mainForm)
                Await SilaRuntimeServiceCoordinator.ResetCompanyScopeAsync()
                ' The licence company is cleared only for a move to a branch copy.
                If toLocal Then SilaActivationRuntime.ClearLicenseCompany()
                mainForm.PrepareForReauthentication()
                stage = "اختيار ترخيص الشركة"
                If toLocal Then
                    Await Task.Run(Sub() SilaActivationRuntime.SelectBranchLicenseCompany(configurationConnection, registryKey, identity, localProfile.RememberedIdentity.SelectionDigest))
                Else
                    ' The contacted online identity is stronger than a local form read;
                    ' it must name the same company before this file remembers the branch.
                    Await Task.Run(Sub() SilaActivationRuntime.SelectVerifiedOnlineLicenseCompany(configurationConnection, registryKey, identity))
                End If
                stage = "فتح اتصال الشركة"
                ' The connection is applied only after the licence company has been selected for
                ' it.
                Await applyConnection()
                stage = "الدخول إلى الشركة"
                ' A False from the login sequence is turned into an exception so that it takes the
                ' post-handoff failure path.
                If Not Await FinishConnectionSwitch(mainForm, silentPassword, toLocal) Then
                    Throw New OperationCanceledException()
                End If
                If Not toLocal Then
                    ' A successful online sign-in remembers this branch, so the next
                    ' outage needs no selection at all.
                    RecordBranchLicenceConfirmation()
                    SilaBranchStartupIdentity.RememberCurrent(registryKey)
                    ' Only after the branch is confirmed open is a document held for it replayed.
                    Await ReplayBranchReleasesAsync(registryKey)
                End If
                Return True
            Catch ex As Exception
                ' Only the stage text and the exception type name are logged.
                AppendStartupLog({"تعذر الانتقال أثناء " & stage, ex.GetType().Name})
            End Try
            ' After an exit request or a disposed form, no fallback runs.
            If IsFinalExitRequested OrElse mainForm.IsDisposed Then Return False
            ' A failure before handoff preserves the current session exactly;
            ' any later handoff failure still escalates.
            If Not reachedRuntimeHandoff Then
                If unresolvedIdentity Then
                    LastSwitchMissingIdentity = True
                    VelratoOfflineDialogs.NoticeOne(mainForm, "العمل على الفرع",
                        "هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع.",
                        VelratoOfflineDialogs.DialogIcon.Information)
                End If
                ' A pre-handoff failure returns False with the current session unchanged.
                Return False
            End If
            ' A failed move to the online company goes back to the branch copy it left.
            If Not toLocal AndAlso previousCopy IsNot Nothing Then
                ' Rollback runs the same teardown again, resolves the previous copy's identity,
                ' selects its branch licence, binds its connection (built with 15), prefers its
                ' branch, and signs in silently with rollbackPassword.
                Try
                    SilaRuntimeServiceCoordinator.StopUserScope(mainForm)
                    Await SilaRuntimeServiceCoordinator.ResetCompanyScopeAsync()
                    SilaActivationRuntime.ClearLicenseCompany()
                    mainForm.PrepareForReauthentication()
                    Dim restoreIdentity = SilaBranchStartupIdentity.Resolve(previousCopy, configurationConnection, registryKey, False)
                    If restoreIdentity Is Nothing Then Throw New InvalidOperationException("هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع.")
                    Await Task.Run(Sub() SilaActivationRuntime.SelectBranchLicenseCompany(configurationConnection, registryKey, restoreIdentity, previousCopy.RememberedIdentity.SelectionDigest))
                    SilaBranchFallback.BindLocalGlobals(previousCopy, previousCopy.ConnectionString(15))
                    SilaBranchSession.PreferredBranchID = previousCopy.BranchID
                    ' A successful rollback still returns False, because the move that was asked
                    ' for did not happen.
                    If Await FinishConnectionSwitch(mainForm, rollbackPassword, False) Then Return False
                Catch ex As Exception
                    AppendStartupLog({"تعذر استرجاع جلسة الفرع", ex.GetType().Name})
                End Try
            End If
            If IsFinalExitRequested OrElse mainForm.IsDisposed Then Return False
            ' Reached when no rollback applies or the rollback failed; the user returns to the
            ' picker.
            Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
            Return False
        Finally
            ' The preferred branch only lives for this handoff.
            SilaBranchSession.PreferredBranchID = 0
            ' Cleanup for every path: end the workspace presentation, drop the login reference and
            ' clear busy.
            mainForm.CancelWorkspaceLoginPresentation()
            _activeLogin = Nothing
            _isBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Login half of a connection switch: licence check, one-time missing-user notice, company
    ''' scope and monitor, a preset login, then a post-login licence check and the shell. It returns
    ''' False at the first failed step and leaves any fallback to the caller.
    ''' </summary>
    Private Shared Async Function FinishConnectionSwitch(mainForm As FrmMain, silentPassword As String,
                                                         Optional toLocalCopy As Boolean = False) As Task(Of Boolean)
        If Not Await EnsureLicenseReady(mainForm, False) Then Return False
        ' A user added after the local copy was refreshed is missing there;
        ' tell the operator once.
        If toLocalCopy AndAlso SilaBranchFallback.CopyUserMissing Then
            ' The flag is cleared before the notice, so the notice appears once per occurrence.
            SilaBranchFallback.CopyUserMissing = False
            VelratoOfflineDialogs.NoticeOne(mainForm, "العمل على الفرع",
                "هذا المستخدم أُضيف بعد آخر تحديث للنسخة. ادخل بمستخدم آخر أو انتظر الاتصال.",
                VelratoOfflineDialogs.DialogIcon.Information)
        End If
        SilaRuntimeServiceCoordinator.StartCompanyScope()
        StartLicenseMonitor(mainForm)
        Dim loginForm As New FrmLogin()
        Dim result As DialogResult
        Try
            _activeLogin = loginForm
            loginForm.FormType = "LogOut"
            If _lastLoginUserNo > 0 Then loginForm.PresetUser(_lastLoginUserNo, _lastLoginUserName)
            ' The silent password is passed only when one is given; an empty value leaves the
            ' dialog waiting for normal input.
            If Not String.IsNullOrEmpty(silentPassword) Then loginForm.SilentPassword = silentPassword
            loginForm.UseAtomicStartup = True
            loginForm.ReturnToCompanySelectionOnCancel = True
            result = loginForm.ShowDialog(mainForm)
            _activeLogin = Nothing
        Finally
            loginForm?.Dispose()
        End Try
        If IsFinalExitRequested OrElse mainForm.IsDisposed Then Return False
        ' A cancelled or failed login returns False without further teardown.
        If result <> DialogResult.OK Then Return False
        VelratoSessionContext.Refresh(0)
        SilaBranchFallback.CaptureOnlineSignIn()
        GlobalVariables.ResetActivationInitializationGuard()
        If Not Await EnsureLicenseReady(mainForm, False) Then Return False
        mainForm.PrepareCriticalUserServicesBeforeDisplay()
        Await mainForm.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
        StartUserScopeAfterShell(mainForm)
        Return True
    End Function

    ' Replays documents held during an outage once the branch's profile is
    ' known and a company connection is open.
    Private Shared Async Function ReplayBranchReleasesAsync(company As String) As Task
        ' Nothing is replayed when this company has no stored branch profile or no company
        ' connection is open.
        If VelratoBranchProfileStore.TryLoad(company) Is Nothing OrElse
           OBJ.SQLconn Is Nothing Then Return
        Try
            ' Replay uses the connection string of the company connection open now.
            Await SilaOutageDocuments.ReplayAsync(
                company, OBJ.SQLconn.ConnectionString)
        Catch ex As Exception When TypeOf ex IsNot
            OutOfMemoryException
            ' Log the failure instead of letting it vanish.
            AppendStartupLog({"تعذر تحرير حجز المستند المؤجل",
                              ex.GetType().Name})
        End Try
    End Function

    ''' <summary>
    ''' Returns True once the licence is Ready by any route, trying in this order: the branch grant;
    ''' local initialization; on a branch copy, its grant; on a managed cloud licence, a renewal
    ''' bounded to 8 seconds; spaced retries; an online clock repair; an online refresh; and finally
    ''' the activation dialog. It shows a notice and returns False where a route ends without
    ''' success.
    ''' </summary>
    Private Shared Async Function EnsureLicenseReady(mainForm As FrmMain, Optional automatic As Boolean = False) As Task(Of Boolean)
        ' A verified branch grant is the trust for an offline branch: it vouches
        ' that this company holds a valid licence even when its cloud lease could
        ' not be refreshed.
        If SilaBranchStartupIdentity.RequiresCloudGrant(VelratoConnectionSettings.LocalCopy) Then
            ' TryBranchGrantAtStartup returns a decision only when the grant allows use, so
            ' non-Nothing means the branch may open.
            Dim branchGrant = Await TryBranchGrantAtStartup()
            If branchGrant IsNot Nothing Then Return True
            VelratoOfflineDialogs.NoticeOne(mainForm, "ترخيص الشركة", "تعذر تأكيد ترخيص هذه الشركة دون اتصال.", VelratoOfflineDialogs.DialogIcon.Information)
            Return False
        End If
        ' A pending activation replacement is resumed first, so the initialization below sees its
        ' outcome.
        Await Task.Run(Function() SilaActivationRuntime.ResumePendingActivationReplacement())
        Dim licenseResult As SilaLocalLicenseInitializationResult
        If VelratoConnectionSettings.LocalCopyActive Then
            ' On a branch copy the first initialization runs on the thread pool, and online it
            ' runs on the calling thread; this first call passes False first, while every later
            ' call passes True.
            licenseResult = Await Task.Run(Function() SilaActivationRuntime.EnsureLocalLicenseInitialized(False, Nothing, False))
        Else
            licenseResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(False, Nothing, False)
        End If
        If licenseResult.Status = SilaLocalLicenseInitializationStatus.Ready Then Return True
        ' A branch has no cloud to consult; its own grant can still vouch for the
        ' licence when the local data file could not be read.
        If VelratoConnectionSettings.LocalCopyActive Then
            ' AndAlso means the grant lookup runs only when MayUseGrant allows it for this result.
            Dim branchGrant = SilaBranchStartupIdentity.MayUseGrant(licenseResult) AndAlso
                               (Await TryBranchGrantAtStartup()) IsNot Nothing
            If branchGrant Then Return True
            ' An empty result message is replaced by the default wait-for-connection text.
            Dim unverifiable = If(String.IsNullOrWhiteSpace(licenseResult.Message),
                "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال.", licenseResult.Message)
            VelratoOfflineDialogs.NoticeOne(mainForm, "ترخيص الشركة", unverifiable, VelratoOfflineDialogs.DialogIcon.Information)
            Return False
        End If
        If SilaCloudRuntime.UsesManagedEntitlement Then
            ' Renew the cloud lease before retrying the local license file.
            ' Bounded independently: an unreachable centre must not stall startup.
            Dim renewal = SilaCloudRuntime.RefreshAsync(CancellationToken.None)
            Try
                Await Task.WhenAny(renewal, Task.Delay(TimeSpan.FromSeconds(8)))
                ' Checked right after the race: a renewal still running after 8 seconds is not
                ' faulted yet and logs nothing.
                If renewal.IsFaulted Then Trace.WriteLine("Cloud startup renewal: " & renewal.Exception.GetBaseException().GetType().Name)
            Catch ex As Exception
                Trace.WriteLine("Cloud startup renewal: " & ex.GetType().Name)
            End Try
            licenseResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
            If licenseResult.Status = SilaLocalLicenseInitializationStatus.Ready Then Return True
            If SilaBranchStartupIdentity.MayUseGrant(licenseResult) AndAlso
               (Await TryBranchGrantAtStartup()) IsNot Nothing Then
                Return True
            End If
            ' The managed path ends here with the result's own caption and message; a transient
            ' result gets the Information icon, any other the Warning icon.
            XtraMessageBox.Show(licenseResult.Message, licenseResult.Caption, MessageBoxButtons.OK, If(licenseResult.IsTransient, MessageBoxIcon.Information, MessageBoxIcon.Warning))
            Return False
        End If
        ' Load and device failures get up to three retries spaced 0.5, 2 and 5 seconds apart, four
        ' attempts in all with 7.5 seconds of waiting; the awaited delays keep the UI responsive.
        If licenseResult.Status = SilaLocalLicenseInitializationStatus.LoadFailed OrElse
           licenseResult.Status = SilaLocalLicenseInitializationStatus.DeviceUnavailable Then
            Await Task.Delay(500)
            licenseResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
            If licenseResult.Status = SilaLocalLicenseInitializationStatus.Ready Then Return True
        End If
        If licenseResult.Status = SilaLocalLicenseInitializationStatus.LoadFailed OrElse
           licenseResult.Status = SilaLocalLicenseInitializationStatus.DeviceUnavailable Then
            Await Task.Delay(2000)
            licenseResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
            If licenseResult.Status = SilaLocalLicenseInitializationStatus.Ready Then Return True
            Await Task.Delay(5000)
            licenseResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
            If licenseResult.Status = SilaLocalLicenseInitializationStatus.Ready Then Return True
        End If
        ' A clock fault that the centre confirms online gets one more local try.
        If licenseResult.Status <> SilaLocalLicenseInitializationStatus.Ready AndAlso
           licenseResult.IsTransient AndAlso IsClockReason(licenseResult.ReasonCode) AndAlso
           SilaActivationRuntime.TryRefreshLicenseOnline(SilaLicenseRefreshMode.Startup, 8, Nothing).AuthorityKind = SilaLicenseAuthorityKind.Authoritative Then
            ' Runs only for a transient clock reason after an authoritative online refresh made
            ' with 8; because AndAlso evaluates left to right, that refresh is never made for
            ' other results.
            Dim tamperRetry = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
            If tamperRetry.Status = SilaLocalLicenseInitializationStatus.Ready Then
                VelratoActivationLog.Note("Startup", "License", "CLOCK_REPAIRED_ONLINE", Nothing)
                Return True
            End If
            licenseResult = tamperRetry
        End If
        ' An automatic pass must not request a new activation code.
        If automatic AndAlso licenseResult.Status = SilaLocalLicenseInitializationStatus.LoadFailed Then
            ' The exception is caught by StartCompanySession, which returns to the picker without
            ' a message for an automatic open.
            Throw New InvalidOperationException("Automatic license load is temporarily unavailable.")
        End If
        ' Transient load or device failures show a notice and return False before the activation
        ' dialog can open.
        If licenseResult.IsTransient Then
            If licenseResult.Status = SilaLocalLicenseInitializationStatus.LoadFailed OrElse
               licenseResult.Status = SilaLocalLicenseInitializationStatus.DeviceUnavailable Then
                ' Explain in the system's own words before stepping aside, then
                ' leave selection open for another company or a later retry.
                ShowActivationNotice(mainForm, licenseResult.Message,
                                     If(IsClockReason(licenseResult.ReasonCode), licenseResult.ReasonCode, licenseResult.Status.ToString()), True)
                Return False
            End If
        End If
        ' For a stop, an invalid or expired licence, or a needed device check, an online refresh
        ' is tried first; the licence is accepted only if the refresh is authoritative and local
        ' initialization then reports Ready.
        If licenseResult.Status = SilaLocalLicenseInitializationStatus.AuthoritativeStop OrElse
           licenseResult.Status = SilaLocalLicenseInitializationStatus.InvalidOrExpired OrElse
           licenseResult.Status = SilaLocalLicenseInitializationStatus.DeviceVerificationRequired Then
            Dim refreshResult = SilaActivationRuntime.TryRefreshLicenseOnline(SilaLicenseRefreshMode.Startup, 8, Nothing)
            If refreshResult.AuthorityKind = SilaLicenseAuthorityKind.Authoritative AndAlso
               SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False).Status = SilaLocalLicenseInitializationStatus.Ready Then
                Return True
            End If
            ' Report the center's definitive answer rather than the stale local
            ' status when the refresh just reported the code stopped.
            Dim stopMessage = SilaActivationRuntime.ShouldStopApplication(refreshResult)
            ShowActivationNotice(mainForm, If(stopMessage, refreshResult.Message, licenseResult.Message),
                                 licenseResult.Status.ToString(), licenseResult.IsTransient AndAlso Not stopMessage)
            ' A transient failure returns to selection instead of opening activation.
            If licenseResult.IsTransient AndAlso Not stopMessage Then Return False
        ElseIf licenseResult.Status = SilaLocalLicenseInitializationStatus.LoadFailed OrElse
               licenseResult.Status = SilaLocalLicenseInitializationStatus.DeviceMismatch OrElse
               licenseResult.Status = SilaLocalLicenseInitializationStatus.DeviceUnavailable Then
            ' Surface the actual cause in system words, once, when the device cannot
            ' use its stored proof and activation will have to restore or replace it.
            ShowActivationNotice(mainForm, licenseResult.Message, licenseResult.Status.ToString(), licenseResult.IsTransient)
        End If
        ' A branch whose licence is in its grant does not need the activation screen.
        If SilaBranchStartupIdentity.MayUseGrant(licenseResult) AndAlso
           (Await TryBranchGrantAtStartup()) IsNot Nothing Then Return True
        ' Cancelling activation neither closes nor restarts the application; it returns False, and
        ' the caller moves on to the picker.
        Using activateForm As New frmActivate()
            activateForm.CloseApplicationOnCancel = False
            activateForm.RestartApplicationAfterActivation = False
            If activateForm.ShowDialog(mainForm) <> DialogResult.OK Then Return False
        End Using
        ' Activation alone is not trusted; the licence must initialize as Ready afterwards.
        licenseResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
        Return licenseResult.Status = SilaLocalLicenseInitializationStatus.Ready
    End Function

    ' Checks whether this machine holds a valid branch grant for the open
    ' company. The check runs off the UI thread; any failure counts as no grant.
    Private Shared Async Function TryBranchGrantAtStartup() As Task(Of SilaOfflineLicenceDecision)
        ' Any failure while reading the company name or machine hash leaves them empty, which
        ' makes the method return Nothing without a lookup.
        Dim company As String = String.Empty
        Dim machineHash As String = String.Empty
        Try
            company = Convert.ToString(DataBaseName)
            ' On a branch copy the company is the copy's database rather than the global
            ' DataBaseName.
            If VelratoConnectionSettings.LocalCopyActive Then company = VelratoConnectionSettings.LocalCopy.CompanyDatabase
            machineHash = SilaOfflineDesk.MachineHash()
        Catch
        End Try
        If String.IsNullOrWhiteSpace(company) OrElse machineHash.Length = 0 Then Return Nothing
        Dim decision = Await Task.Run(Function() As SilaOfflineLicenceDecision
                                          Try
                                              Dim connectionString As String = Nothing
                                              Try
                                                  ' The connection string is read inside the task; a
                                                  ' connection that is not a branch database never
                                                  ' gets a grant.
                                                  If OBJ.SQLconn IsNot Nothing Then connectionString = OBJ.SQLconn.ConnectionString
                                              Catch
                                              End Try
                                              If Not SilaBranchLicenceRuntime.IsBranchDatabase(connectionString) Then Return Nothing
                                              ' The grant is decided against the online registry
                                              ' connection; only an allowed decision is marked
                                              ' seen at the current UTC time, logged and returned.
                                              Dim grantDecision = SilaBranchStartupIdentity.GrantDecision(company, SilaBranchStartupIdentity.OnlineRegistryConnection(), machineHash, False)
                                              If grantDecision Is Nothing OrElse Not grantDecision.Allowed Then Return Nothing
                                              VelratoBranchLicence.MarkSeen(Nothing, company, DateTime.UtcNow)
                                              VelratoActivationLog.Note("Branch", "Licence", "GRANT_HONOURED", Nothing)
                                              Return grantDecision
                                          Catch
                                              ' Any failure during the lookup counts as no grant.
                                              Return Nothing
                                          End Try
                                      End Function)
        ' The grant's licence horizon sets the branch deadline.
        If decision IsNot Nothing Then SilaBranchMode.SetLicenceDeadline(VelratoBranchLicence.DeadlineOf(Nothing, company))
        Return decision
    End Function

    ''' <summary>
    ''' Timer handler that re-checks the licence during a session. It records the generation at the
    ''' start and stops without acting whenever the generation changes during its awaits, the
    ''' company link is lost or the form is disposed.
    ''' </summary>
    Private Shared Async Sub CheckLicenseDuringSession(mainForm As FrmMain)
        If SilaCompanyLinkState.IsLost OrElse _licenseMonitorBusy OrElse mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        _licenseMonitorBusy = True
        Dim refreshGeneration = Volatile.Read(_silentLicenseRefreshGeneration)
        Dim licenseWork = SilaActivationRuntime.CaptureLicenseWork()
        Dim refreshFailed = False
        Try
            ' Example: on a branch that needs its cloud grant, a missing grant sends the session
            ' to the picker and shows a notice, unless a newer generation has begun meanwhile.
            If SilaBranchStartupIdentity.RequiresCloudGrant(VelratoConnectionSettings.LocalCopy) Then
                ' A branch that needs its cloud grant keeps the session only while the grant holds.
                Dim branchDecision = Await TryBranchGrantAtStartup()
                If refreshGeneration <> Volatile.Read(_silentLicenseRefreshGeneration) OrElse branchDecision IsNot Nothing Then Return
                Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
                VelratoOfflineDialogs.NoticeOne(mainForm, "ترخيص الشركة", "تعذر تأكيد ترخيص هذه الشركة دون اتصال.", VelratoOfflineDialogs.DialogIcon.Information)
                Return
            End If
            ' Online sessions on a managed licence renew their lease first; a failed renewal is
            ' recorded and keeps the 15-second interval even if the licence checks Ready.
            If Not VelratoConnectionSettings.LocalCopyActive AndAlso SilaCloudRuntime.UsesManagedEntitlement Then
                Try
                    Await SilaCloudRuntime.RefreshAsync(CancellationToken.None)
                Catch ex As Exception
                    refreshFailed = True
                    Trace.WriteLine("Cloud lease refresh: " & ex.GetType().Name)
                End Try
            End If
            ' Runs on the thread pool with the captured licence work;
            ' IsLicenseInitializationCurrent below drops a result that is no longer current.
            Dim licenseResult = Await Task.Run(Function() SilaActivationRuntime.EnsureLocalLicenseInitialized(True, licenseWork, True))
            If SilaCompanyLinkState.IsLost OrElse mainForm.IsDisposed OrElse refreshGeneration <> Volatile.Read(_silentLicenseRefreshGeneration) OrElse Not SilaActivationRuntime.IsLicenseInitializationCurrent(licenseResult) Then Return
            ' While a confirmed stop is latched or being handled, normal checking stops; a latched
            ' stop whose UI post was skipped is handled here.
            If _confirmedStop.IsPendingOrInFlight Then
                If _confirmedStop.PendingDecision() IsNot Nothing Then
                    HandleConfirmedStopOnUi(mainForm, Nothing, Volatile.Read(_silentLicenseRefreshGeneration))
                End If
                Return
            End If
            If licenseResult.Status <> SilaLocalLicenseInitializationStatus.Ready Then
                ' On a branch, its own grant can vouch for the session's licence.
                If VelratoConnectionSettings.LocalCopyActive AndAlso SilaBranchStartupIdentity.MayUseGrant(licenseResult) Then
                    Dim branchDecision = Await TryBranchGrantAtStartup()
                    If refreshGeneration <> Volatile.Read(_silentLicenseRefreshGeneration) OrElse branchDecision IsNot Nothing Then Return
                End If
                ' A center gap leaves the workspace open and keeps observing;
                ' definitive stops and device changes act immediately below.
                If licenseResult.IsTransient Then
                    ' Retry sooner and queue at most one online refresh per minute.
                    _licenseMonitorMisses = Math.Min(LicenseMonitorTransientLimit, _licenseMonitorMisses + 1)
                    If _licenseMonitor IsNot Nothing Then _licenseMonitor.Interval = LicenseMonitorRetryMs
                    ' At most one silent refresh per minute while misses continue.
                    If DateTime.UtcNow >= _nextLicenseRefreshUtc Then
                        _nextLicenseRefreshUtc = DateTime.UtcNow.AddMinutes(1)
                        QueueSilentLicenseRefresh(mainForm)
                    End If
                    Trace.WriteLine("License monitor awaiting automatic recovery: " & licenseResult.Caption)
                    Return
                End If
                ' A definitive failure resets the count, returns to the picker, and then shows the
                ' reason over the main form.
                _licenseMonitorMisses = 0
                Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
                ShowActivationNotice(mainForm, licenseResult.Message, licenseResult.Status.ToString(), licenseResult.IsTransient)
                Return
            End If
            _licenseMonitorMisses = 0
            ' After a Ready check the interval goes back to 60 seconds, or stays at 15 seconds if
            ' the lease renewal failed.
            If _licenseMonitor IsNot Nothing Then _licenseMonitor.Interval = If(refreshFailed, LicenseMonitorRetryMs, LicenseMonitorIntervalMs)
            Dim decision = SilaActivationRuntime.EvaluateLocalLicense(Nothing)
            If SilaCloudRuntime.UsesManagedEntitlement Then
                ' Warn at most once a day of a pending trial deadline.
                Dim trialWarning = GlobalVariables.ActivationKeyCode & "|" & SilaCloudRuntime.TrustedCloudUtc.ToString("yyyyMMdd")
                If decision.ShowExpiryWarning AndAlso _lastExpiryWarning <> trialWarning Then
                    _lastExpiryWarning = trialWarning
                    XtraMessageBox.Show(
                        SilaCloudRuntime.TrialCaption(Nothing) & vbCrLf &
                        "فعّل الشركة قبل هذا الموعد للاحتفاظ ببياناتك؛ تُحذف التجربة نهائيًا عند انتهاء المدة.",
                        "تنبيه انتهاء التجربة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                ' Managed cloud sessions return here, so the hourly silent refresh below is never
                ' queued from the monitor for them.
                Return
            End If
            If decision.ShowExpiryWarning AndAlso String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase) Then
                ' The same activation code carries the renewal once online.
                Dim subscriptionWarning = GlobalVariables.ActivationKeyCode & "|" & GlobalVariables.ActivationExpireDate.ToString("O") & "|" & SilaActivationRuntime.EffectiveLicenseUtc().ToString("yyyyMMdd")
                If _lastExpiryWarning <> subscriptionWarning Then
                    _lastExpiryWarning = subscriptionWarning
                    XtraMessageBox.Show(
                        "ينتهي الاشتراك بتاريخ " & GlobalVariables.ActivationExpireDate.ToString("dd/MM/yyyy") & ". جدّده مع سيلا قبل هذا الموعد؛ يصل التجديد بنفس الكود عند الاتصال بالإنترنت.",
                        "تنبيه الاشتراك", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' Healthy sessions queue a silent refresh at most once an hour.
            If DateTime.UtcNow >= _nextLicenseRefreshUtc Then
                _nextLicenseRefreshUtc = DateTime.UtcNow.AddHours(1)
                QueueSilentLicenseRefresh(mainForm)
            End If
        Catch ex As Exception
            Trace.WriteLine("Session license check failed: " & ex.GetType().Name)
        Finally
            ' Always cleared, so the next tick can run even after an exception.
            _licenseMonitorBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first open FrmMain, if any, and returns to the picker; ReturnToCompanySelection
    ''' also works when no main form is found.
    ''' </summary>
    Public Shared Async Sub HandleLocalActivationCleared()
        Dim mainForm As FrmMain = Nothing
        For Each openForm As Form In Application.OpenForms
            Dim candidate = TryCast(openForm, FrmMain)
            If candidate IsNot Nothing Then
                mainForm = candidate
                Exit For
            End If
        Next
        Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
    End Sub

    ''' <summary>
    ''' Handles a confirmed licence stop on the UI thread. The latch hands out the result only when
    ''' it is pending, not already being handled, and still authoritative. Company services stop
    ''' first; a successful activation that then checks Ready restarts them, and any other outcome
    ''' closes the company screens and returns to the picker.
    ''' </summary>
    Private Shared Async Sub HandleConfirmedStopOnUi(mainForm As FrmMain,
                                                     refreshResult As SilaLicenseRefreshResult,
                                                     generation As Integer)
        If mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        ' Nothing here means there is nothing to handle or the stop was overtaken, so the session
        ' continues.
        Dim stoppedResult = _confirmedStop.TryBeginHandling(AddressOf ConfirmedStopStillAuthoritative)
        If stoppedResult Is Nothing Then Return
        Try
            ' Company services are stopped before the current screens so a stopped
            ' code cannot leave protected work running.
            Await SilaRuntimeServiceCoordinator.ResetCompanyScopeAsync()
            If mainForm.IsDisposed Then Return
            ShowActivationNotice(mainForm, stoppedResult.Message, "AuthoritativeStop", False)
            Using activateForm As New frmActivate()
                activateForm.CloseApplicationOnCancel = False
                activateForm.RestartApplicationAfterActivation = False
                If activateForm.ShowDialog(mainForm) = DialogResult.OK Then
                    If SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False).Status = SilaLocalLicenseInitializationStatus.Ready Then
                        SilaRuntimeServiceCoordinator.StartCompanyScope()
                        Return
                    End If
                End If
            End Using
            ' A stopped licence withdraws every open company screen with the session.
            CloseMainFormChildren(mainForm)
            Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
        Finally
            ' Always releases the latch, so a later stop can be handled.
            _confirmedStop.CompleteHandling()
        End Try
    End Sub

    ''' <summary>
    ''' User-requested return to the picker; ignored while busy, already returning or exiting. After
    ''' returning it clears the session's read-only cache and resumes cloud company selection.
    ''' </summary>
    Public Shared Async Function SwitchToCompanySelection(mainForm As FrmMain) As Task
        If _isBusy OrElse _returningToSelection OrElse IsFinalExitRequested Then Return
        SilaRuntimeServiceCoordinator.StopUserScope(mainForm)
        Await ReturnToCompanySelection(FrmChoseCombany, mainForm)
        VelratoReadOnlyDataLoader.ClearSessionCache()
        FrmChoseCombany.ResumeCloudCompanySelection()
    End Function

    ''' <summary>
    ''' Tears the session down to the picker and is guarded against re-entry. It closes an open
    ''' login with Cancel, which makes a waiting ShowDialog in a coordinated flow return non-OK. It
    ''' then cancels licence work, resets the company scope and licence company, ends branch and
    ''' sign-in state, closes the cloud connection, hides the main form and shows the picker.
    ''' </summary>
    Private Shared Async Function ReturnToCompanySelection(companyForm As FrmChoseCombany, mainForm As FrmMain) As Task
        If IsFinalExitRequested OrElse _returningToSelection Then Return
        _returningToSelection = True
        ForgetLoginUser()
        Try
            If _activeLogin IsNot Nothing AndAlso Not _activeLogin.IsDisposed Then
                ' Set before Close, so the dialog allows this return to the picker.
                _activeLogin.AllowResidentSelectionReturn = True
                _activeLogin.DialogResult = DialogResult.Cancel
                _activeLogin.Close()
            End If
            CancelSilentLicenseRefresh()
            Await SilaRuntimeServiceCoordinator.ResetCompanyScopeAsync()
            SilaActivationRuntime.ClearLicenseCompany()
            SilaBranchFallback.EndLocalSession()
            SilaBranchFallback.ForgetOnlineSignIn()
            ' Close the company connection held by the cloud session.
            If SilaCloudRuntime.IsOnline Then
                If OBJ.SQLconn IsNot Nothing Then
                    OBJ.SQLconn.Close()
                    ' ClearPool drops pooled physical connections for this connection string, so
                    ' the next company cannot reuse one left by this session.
                    SqlConnection.ClearPool(OBJ.SQLconn)
                End If
                SilaCloudRuntime.EndSelectedCompany()
            End If
            If mainForm IsNot Nothing AndAlso Not mainForm.IsDisposed Then
                mainForm.PrepareForReauthentication()
                mainForm.Hide()
            End If
            If companyForm IsNot Nothing AndAlso Not companyForm.IsDisposed Then
                companyForm.Show()
                companyForm.Activate()
            End If
        Finally
            ' Cleared in Finally, so a teardown that throws does not block every later return to
            ' the picker.
            _returningToSelection = False
        End Try
    End Function

End Class
