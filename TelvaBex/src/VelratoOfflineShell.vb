' Wires the desktop offline features into the running application: background auto-sync, a
' send-only drain for a retired entrance, the prompt when a Web connection is lost, and
' provisioning or removing the local store. Attach runs first at boot and decides between a normal
' auto-sync and a quiet drain. Status events from the single shared auto-sync go to OnStatus,
' which either ends the drain or updates the host. Probe results reach a lazily created loss
' coordinator, whose environment delegates call back into this class. All state is shared and
' static, and most changes to it are posted to the UI context captured when the work started.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
''' <summary>Module-level seam that wires desktop offline work.</summary>
Public NotInheritable Class VelratoOfflineShell
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Supplied once by Attach, and read later by the environment and loss delegates. When it is
    ''' Nothing, EnsureAutoSync substitutes a host that always reports connected.
    ''' </summary>
    Private Shared _host As VelratoOfflineHost
    ''' <summary>
    ''' The single auto-sync instance. It is Nothing until EnsureAutoSync runs, and StopDrain resets
    ''' it to Nothing. While it is non-Nothing, Attach and StartDrain both return early.
    ''' </summary>
    Private Shared _autoSync As VelratoOfflineAutoSync
    ''' <summary>
    ''' Created only on the first failed probe, so successful probes cost nothing until a loss has
    ''' happened.
    ''' </summary>
    Private Shared _coordinator As VelratoOfflineLossCoordinator
    ''' <summary>
    ''' Set by the SessionSwitch handler. While it is True, UserAvailableNow reports the user as
    ''' away.
    ''' </summary>
    Private Shared _sessionLocked As Boolean
    Private Shared _lockWatched As Boolean
    ''' <summary>
    ''' True while the auto-sync runs in send-only drain mode. OnStatus then routes status to
    ''' FinishDrainIfDone instead of the host.
    ''' </summary>
    Private Shared _draining As Boolean
    ''' <summary>
    ''' Holds 0 or 1 and is changed only through Interlocked. It stops a second drain-completion
    ''' check from starting while one is still on a worker thread.
    ''' </summary>
    Private Shared _drainChecking As Integer
    ''' <summary>Automatic drainer only. Existing code observes it.</summary>
    Public Shared ReadOnly Property AutoSync As VelratoOfflineAutoSync
        Get
            Return _autoSync
        End Get
    End Property
    Private Shared Function SwitchOn() As Boolean
        ' Both conditions must hold: Web is reported available and the settings row has the
        ' desktop offline switch on.
        Return SilaWebAvailability.IsAvailable AndAlso SilaOfflineDesk.DesktopOfflineSwitchOn(TelvaBexModule.ProgDr)
    End Function
    Private Shared Function StoreProvisioned() As Boolean
        Return SilaOfflineDesk.HasProvisionedStore(SilaOfflineDesk.CurrentCompanyKey())
    End Function
    ''' <summary>How the runner talks to Web now.</summary>
    Public Shared Function BuildRunnerOptions() As VelratoOfflineRunnerOptions
        ' CurrentUserNo returns -1 when the user lookup throws, so the options may carry -1.
        Dim userNo As Long = CurrentUserNo()
        Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Return New VelratoOfflineRunnerOptions() With {
            .ConnectionString = connectionString,
            .UserNo = userNo,
            .BranchId = TelvaBexModule.CurrentBranchID,
            .PrepareUsers = True,
            .IsSaving = Function() VelratoInvoiceApprovalLedger.PendingCount(connectionString) > 0}
    End Function
    Private Shared Function OpenForCycle() As VelratoOfflineStore
        ' The failure reason is discarded. A cycle that cannot open the store just gets Nothing.
        Dim reason As String = String.Empty
        Return SilaOfflineDesk.TryOpenStore(SilaOfflineDesk.CurrentCompanyKey(), reason)
    End Function
    Private Shared Function CreateEnvironment(host As VelratoOfflineHost) As VelratoOfflineAutoSyncEnvironment
        ' Captured on the thread that builds the environment, normally the UI thread during
        ' Attach. A worker thread has no context, so Post then runs actions inline.
        Dim uiContext As SynchronizationContext = SynchronizationContext.Current
        Return New VelratoOfflineAutoSyncEnvironment() With {
            .SwitchOn = AddressOf SwitchOn,
            .IsProvisioned = AddressOf StoreProvisioned,
            .OpenStore = AddressOf OpenForCycle,
            .BuildOptions = AddressOf BuildRunnerOptions,
            .IdleSeconds = Function() CInt(VelratoIdleLogout.IdleMilliseconds() \ 1000),
            .IsConnected = host.IsConnected,
            .IsSaving = Function() VelratoInvoiceApprovalLedger.PendingCount(TelvaBexModule.OBJ.SQLconn.ConnectionString) > 0,
            .Post = Sub(action As Action)
                        If uiContext Is Nothing Then
                            action.Invoke()
                            Return
                        End If
                        uiContext.Post(Sub(ignored As Object) action.Invoke(), Nothing)
                    End Sub}
    End Function
    ''' <summary>Boot wiring. If this entrance is already quiet-drain-only, continue only sending older waiting work.</summary>
    Public Shared Sub Attach(host As VelratoOfflineHost)
        ' Attach takes effect only once. A second call, or a call after EnsureAutoSync already
        ' created the instance, is ignored.
        If host Is Nothing OrElse _autoSync IsNot Nothing Then Return
        _host = host
        ' If the switch is off or no store is provisioned, nothing starts. The host is still
        ' stored for later OnProbe calls.
        If SwitchOn() AndAlso StoreProvisioned() Then
            If Not SilaOfflineDeskRetirement.EntriesRetired Then
                EnsureAutoSync()
                _autoSync.Start()
            Else
                ' Once entries are retired, a full auto-sync is never started. Only the send-only
                ' drain may run, and only if the store reports work left.
                BeginQuietDrain()
            End If
        End If
    End Sub
    ''' <summary>True only when quiet-drain-only is sending older waiting work.</summary>
    Public Shared ReadOnly Property IsDraining As Boolean
        Get
            Return _draining
        End Get
    End Property
    ''' <summary>Starts a quiet drain, if work may be waiting, without probing Web.</summary>
    Private Shared Sub BeginQuietDrain()
        ' Returns early when a drain is already active or when the current folder itself is
        ' retired.
        If _draining OrElse SilaOfflineDeskRetirement.IsRetired(SilaOfflineDeskRetirement.CurrentFolder()) Then Return
        Dim uiContext As SynchronizationContext = SynchronizationContext.Current
        Task.Run(Sub()
                     Dim keep As Boolean = True
                     Try
                         ' The store is opened on a worker thread so that opening it, which may
                         ' wait on its mutex, does not block the UI.
                         Using store As VelratoOfflineStore = OpenForCycle()
                             keep = SilaOfflineDeskRetirement.KeepDraining(store)
                         End Using
                     Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                         ' On any failure except out-of-memory, the drain is assumed to be needed.
                         ' Waiting work is not stranded just because the check failed.
                         keep = True
                     End Try
                     ' StartDrain changes shared state, so it is posted back to the context
                     ' captured on the calling thread.
                     If keep Then PostToUi(uiContext, AddressOf StartDrain)
                 End Sub)
    End Sub
    ''' <summary>Run a UI mutation on the captured form message pump.</summary>
    Private Shared Sub PostToUi(uiContext As SynchronizationContext, action As Action)
        If uiContext Is Nothing Then
            action.Invoke()
            Return
        End If
        ' Post queues the action asynchronously. It runs later on the UI message pump, not before
        ' this method returns.
        uiContext.Post(Sub(ignored As Object) action.Invoke(), Nothing)
    End Sub
    Private Shared Sub StartDrain()
        ' A drain is refused if any auto-sync already exists, including a normal one created
        ' through EnsureAutoSync in the meantime.
        If _draining OrElse _autoSync IsNot Nothing Then Return
        _draining = True
        EnsureAutoSync()
        ' The string "send" is the mode value the auto-sync receives for this send-only drain.
        _autoSync.DefaultMode = "send"
        _autoSync.Start()
    End Sub
    Private Shared Sub StopDrain()
        _draining = False
        If _autoSync Is Nothing Then Return
        ' The field is cleared before Dispose, so a status raised during disposal sees no
        ' instance. A later EnsureAutoSync then builds a fresh one.
        Dim toStop As VelratoOfflineAutoSync = _autoSync
        _autoSync = Nothing
        toStop.Dispose()
    End Sub
    Private Shared Sub FinishDrainIfDone(status As VelratoOfflineRunnerStatus)
        ' Only a successful cycle can end the drain. Failed, busy or cancelled cycles leave it
        ' running.
        If status Is Nothing OrElse Not String.Equals(status.Result, "ok", StringComparison.Ordinal) Then Return
        ' If the flag is already 1, this status is skipped because the earlier check will decide.
        If Interlocked.CompareExchange(_drainChecking, 1, 0) <> 0 Then Return
        Dim uiContext As SynchronizationContext = SynchronizationContext.Current
        Task.Run(Sub()
                     Dim keep As Boolean = True
                     Try
                         Using store As VelratoOfflineStore = OpenForCycle()
                             keep = SilaOfflineDeskRetirement.KeepDraining(store)
                         End Using
                     Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                         keep = True
                     End Try
                     ' The flag is reset before posting StopDrain, so the next successful status
                     ' can check again if this one keeps draining.
                     Interlocked.Exchange(_drainChecking, 0)
                     ' Stopping only happens when KeepDraining returns False. Exceptions set keep
                     ' to True, so the drain continues.
                     If Not keep Then PostToUi(uiContext, AddressOf StopDrain)
                 End Sub)
    End Sub
    ''' <summary>Lazy creator used when there was no boot wiring.</summary>
    Public Shared Function EnsureAutoSync() As VelratoOfflineAutoSync
        If _autoSync Is Nothing Then
            Dim host As VelratoOfflineHost = _host
            If host Is Nothing Then
                ' Fallback used when EnsureAutoSync runs before Attach: the connection test always
                ' passes.
                host = New VelratoOfflineHost() With {.IsConnected = Function() True}
            End If
            _autoSync = New VelratoOfflineAutoSync(CreateEnvironment(host))
            ' The handler is attached exactly once per instance, because this branch runs only
            ' when the field was Nothing.
            AddHandler _autoSync.StatusChanged, AddressOf OnStatus
        End If
        Return _autoSync
    End Function
    Private Shared Sub OnStatus(status As VelratoOfflineRunnerStatus)
        ' In drain mode the host's waiting counter and the licence card are left alone. Status is
        ' used only to decide when to stop.
        If _draining Then
            FinishDrainIfDone(status)
            Return
        End If
        If status IsNot Nothing AndAlso String.Equals(status.Result, "ok", StringComparison.Ordinal) Then
            SilaOfflineDesk.RefreshLicenceCard()
        End If
        If _host Is Nothing OrElse _host.SetWaiting Is Nothing Then Return
        Try
            ' Any exception from the host callback, including from reading Waiting, is swallowed,
            ' so a UI fault never stops the auto-sync event.
            _host.SetWaiting.Invoke(status.Waiting)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub
    ''' <summary>Module-level seam that reports each Web probe result (online and offline).</summary>
    Public Shared Sub OnProbe(ok As Boolean)
        ' After retirement, probe results are ignored entirely and no loss prompt can appear.
        If SilaOfflineDeskRetirement.EntriesRetired Then Return
        If _coordinator Is Nothing Then
            ' A coordinator is created only when a probe fails, a host exists and the switch is
            ' on. Successful probes before any loss return here.
            If ok OrElse _host Is Nothing OrElse Not SwitchOn() Then Return
            _coordinator = New VelratoOfflineLossCoordinator(CreateLossEnvironment())
            ' Lock tracking starts together with the coordinator, because only the loss prompt
            ' uses it.
            WatchSessionLock()
        End If
        Dim owner As Form = If(_host Is Nothing, Nothing, _host.Owner)
        If owner IsNot Nothing AndAlso owner.IsHandleCreated AndAlso Not owner.IsDisposed Then
            ' Probes may come from a background thread. BeginInvoke moves the coordinator call
            ' onto the owner form's thread when that form has a live handle.
            owner.BeginInvoke(New Action(Sub() ProbeSafely(ok)))
        Else
            ' With no usable owner form, the coordinator runs on the calling thread.
            ProbeSafely(ok)
        End If
    End Sub
    Private Shared Sub ProbeSafely(ok As Boolean)
        Try
            ' Every exception except out-of-memory is traced by type name only, so probing
            ' continues after a handler fault.
            _coordinator.OnProbe(ok)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("VELRATO_DESKTOP_OFFLINE_LOSS_HANDLER_FAILED " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>In-app reopen path used by the offline state button.</summary>
    Public Shared Sub OpenFromButton()
        If _coordinator IsNot Nothing Then
            _coordinator.OpenFromButton()
        Else
            ' Before any loss has been seen there is no coordinator, so the desk opens directly.
            OpenDeskForCurrentUser()
        End If
    End Sub
    ''' <summary>Tracks a locked Windows session so the loss prompt waits.</summary>
    Private Shared Sub WatchSessionLock()
        If _lockWatched Then Return
        _lockWatched = True
        ' The handler is never removed. The _lockWatched flag ensures it is added only once for
        ' the process.
        AddHandler SystemEvents.SessionSwitch, Sub(sender As Object, e As SessionSwitchEventArgs)
                                                   If e.Reason = SessionSwitchReason.SessionLock Then _sessionLocked = True
                                                   If e.Reason = SessionSwitchReason.SessionUnlock Then _sessionLocked = False
                                               End Sub
    End Sub
    Private Shared Function CurrentUserNo() As Long
        Try
            Return VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' -1 marks an unknown user. IsKnownActor checks later turn this into a False or
            ' Nothing result.
            Return -1
        End Try
    End Function
    Public Shared Function UserHasOfflineData(rootFolder As String, companyKey As String, userNo As Long) As Boolean
        ' Unknown actors or an empty company key never count as having offline data.
        If Not SilaOfflineActor.IsKnownActor(userNo) OrElse String.IsNullOrEmpty(companyKey) Then Return False
        Try
            Dim storeFolder As String = IO.Path.Combine(rootFolder, companyKey)
            ' Two files are required: the user's snapshot, with '/' in its relative name mapped to
            ' the Windows separator, and a login file named after the user number. Administrators
            ' need only the snapshot.
            Return IO.File.Exists(IO.Path.Combine(storeFolder, VelratoOfflineSnapshot.FileName(userNo).Replace("/"c, "\"c))) AndAlso
                   (SilaOfflineActor.IsSilaAdministrator(userNo) OrElse
                    IO.File.Exists(IO.Path.Combine(storeFolder, "login", userNo.ToString(CultureInfo.InvariantCulture) & ".vrf")))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Path or IO errors count as having no data, so the loss flow does not offer offline
            ' work.
            Return False
        End Try
    End Function
    Private Shared Function UserAvailableNow() As Boolean
        ' The user counts as available only when every check passes: session unlocked, owner
        ' window neither missing, disposed nor minimized, some form of this application active,
        ' and no visible modal dialog open.
        If _sessionLocked Then Return False
        Dim owner As Form = If(_host Is Nothing, Nothing, _host.Owner)
        If owner Is Nothing OrElse owner.IsDisposed OrElse owner.WindowState = FormWindowState.Minimized Then Return False
        If Form.ActiveForm Is Nothing Then Return False
        For Each other As Form In Application.OpenForms
            If other.Modal AndAlso other.Visible AndAlso Not other.IsDisposed Then Return False
        Next
        ' The user must also have been idle for at least 3000 ms, so the loss prompt does not
        ' interrupt active typing.
        Return VelratoIdleLogout.IdleMilliseconds() >= 3000
    End Function
    Private Shared Function CreateLossEnvironment() As VelratoOfflineLossEnvironment
        Return New VelratoOfflineLossEnvironment() With {
            .Eligible = Function() SwitchOn() AndAlso StoreProvisioned(),
            .HasOfflineData = Function() UserHasOfflineData(VelratoOfflineStore.DefaultRoot(), SilaOfflineDesk.CurrentCompanyKey(), CurrentUserNo()),
            .AutomaticMode = AddressOf AutomaticFromSettings,
            .UserAvailable = AddressOf UserAvailableNow,
            .Ask = Function() VelratoOfflineDialogs.AskContinueOffline(If(_host Is Nothing, Nothing, _host.Owner)),
            .OpenDesk = Sub(automatic As Boolean) OpenDeskForCurrentUser(),
            .SetButtonVisible = Sub(visible As Boolean)
                                    If _host IsNot Nothing AndAlso _host.SetWorkButton IsNot Nothing Then _host.SetWorkButton.Invoke(visible)
                                End Sub,
            .ShowReconnectNotice = Sub()
                                       ' The notice text is fixed Arabic shown through the host,
                                       ' if the host supplies ShowNotice.
                                       If _host IsNot Nothing AndAlso _host.ShowNotice IsNot Nothing Then _host.ShowNotice.Invoke("عاد الاتصال بالخادم. تُرسل مستنداتك الآن.")
                                   End Sub,
            .StartCycle = Sub() EnsureAutoSync().TriggerAsync("reconnect", False, Nothing)}
    End Function
    ''' <summary>Settings mode. Default is asking until administrator changes it.</summary>
    Public Shared Function AutomaticFromSettings() As Boolean
        Return AutomaticFromRow(TelvaBexModule.ProgDr)
    End Function
    Public Shared Function AutomaticFromRow(settingsRow As DataRow) As Boolean
        ' A missing row, a missing table or a missing column all mean "ask", not automatic.
        If settingsRow Is Nothing OrElse settingsRow.Table Is Nothing OrElse Not settingsRow.Table.Columns.Contains("DesktopOfflineOnLoss") Then Return False
        Try
            If Convert.IsDBNull(settingsRow("DesktopOfflineOnLoss")) Then Return False
            ' Any value that converts to decimal 1 means automatic. For example, 1 or "1" gives
            ' True, while 0, 2 or DBNull give False. Values that cannot be converted fall to the
            ' catch and give False.
            Return Convert.ToDecimal(settingsRow("DesktopOfflineOnLoss")) = 1
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function
    Public Shared Sub OpenDeskForCurrentUser()
        Dim userNo As Long = CurrentUserNo()
        Dim userName As String = String.Empty
        Try
            ' The user name is optional. Lookup failures leave it empty, and the session keeps it
            ' empty.
            If TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table.Columns.Contains("UserName") Then userName = Convert.ToString(TelvaBexModule.UserDr("UserName"))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            userName = String.Empty
        End Try
        ' For the administrator actor, the fixed name "Administrator" replaces whatever the row
        ' held.
        If SilaOfflineActor.IsSilaAdministrator(userNo) Then userName = "Administrator"
        Dim session As SilaOfflineSession = BuildSession(VelratoOfflineStore.DefaultRoot(), SilaOfflineDesk.CurrentCompanyKey(), userNo, userName)
        ' If the store cannot be opened or the user is unknown, nothing is opened and no message
        ' is shown.
        If session IsNot Nothing Then SilaOfflineDesk.OpenDesk(session)
    End Sub
    Public Shared Function BuildSession(rootFolder As String, companyKey As String, userNo As Long, userName As String) As SilaOfflineSession
        If Not SilaOfflineActor.IsKnownActor(userNo) Then Return Nothing
        Dim reason As String = String.Empty
        ' The store is only read here. The session copies the company card and device code, and
        ' the store is disposed before the desk opens.
        Using store As VelratoOfflineStore = SilaOfflineDesk.TryOpenStore(rootFolder, companyKey, reason)
            If store Is Nothing Then Return Nothing
            Dim company As SilaOfflineCompanyCard = SilaOfflineLogin.TryReadCompanyCard(store)
            ' When no company card has been saved yet, a minimal card holding only the key is
            ' used, so the session can still be built.
            If company Is Nothing Then company = New SilaOfflineCompanyCard() With {.CompanyKey = companyKey}
            Return New SilaOfflineSession() With {
                .UserNo = userNo,
                .UserName = If(userName, String.Empty),
                .Company = company,
                .DeviceCode = store.Device.DeviceCode,
                .SignedInUtc = DateTime.UtcNow,
                .Warnings = SilaOfflineSessionWarnings.None}
        End Using
    End Function
    Public Shared Function OpenStoreAnyState(rootFolder As String, companyKey As String, machineHash As String,
                                              ByRef reason As String) As VelratoOfflineStore
        reason = String.Empty
        ' The arguments are checked before touching disk. The reason "arguments" distinguishes
        ' this case from store open failures.
        If String.IsNullOrWhiteSpace(rootFolder) OrElse String.IsNullOrEmpty(companyKey) OrElse String.IsNullOrEmpty(machineHash) Then
            reason = "arguments"
            Return Nothing
        End If
        Dim opened As SilaOfflineOpenResult = VelratoOfflineStore.Open(rootFolder, companyKey, machineHash,
            Function() DateTime.UtcNow,
            New SilaOfflineStoreOptions() With {.MutexWaitMs = 3000})
        If opened.Status <> VelratoOfflineOpenStatus.Ok Then
            ' The reason is the status enum name. ProvisionThisPc places it in the outcome
            ' message.
            reason = opened.Status.ToString()
            Return Nothing
        End If
        Return opened.Store
    End Function
    ''' <summary>Configures the store for the signed-in actor.</summary>
    Public Shared Function ProvisionThisPc(connectionString As String, actor As Long, isCloud As Boolean,
                               rootFolder As String, companyKey As String, machineHash As String,
                               displayName As String, server As String, database As String,
                               userNo As Long, branchId As Long,
                               cancel As Threading.CancellationToken,
                               Optional deviceName As String = Nothing,
                               Optional prepareUsers As Boolean = False,
                               Optional licenceWriter As Action(Of VelratoOfflineStore) = Nothing) As VelratoOfflineProvisionOutcome
        Dim outcome As New VelratoOfflineProvisionOutcome()
        Dim reason As String = String.Empty
        Using store As VelratoOfflineStore = OpenStoreAnyState(rootFolder, companyKey, machineHash, reason)
            If store Is Nothing Then
                ' The "store" status maps to the ProvisionMessage text asking the user to close
                ' other screens.
                outcome.Status = "store"
                outcome.Message = reason
                Return outcome
            End If
            Dim provision As VelratoOfflineProvisionResult =
                VelratoOfflineSync.ProvisionDevice(connectionString, actor, isCloud, store, machineHash)
            outcome.Status = provision.Status
            outcome.DeviceCode = provision.DeviceCode
            ' Only "ok" and "already" continue. Any other server status, such as device_limit,
            ' returns at once with nothing written locally.
            If provision.Status <> "ok" AndAlso provision.Status <> "already" Then Return outcome
            ' When provisioning is repeated the server may return no code, so the code already
            ' stored on the device is reported instead.
            If String.IsNullOrEmpty(outcome.DeviceCode) Then outcome.DeviceCode = store.Device.DeviceCode
            ' The device is named only on first provisioning. An "already" result keeps its
            ' existing name.
            If provision.Status = "ok" AndAlso deviceName IsNot Nothing Then
                outcome.DeviceName = TryNameDevice(connectionString, store.Device.DeviceKey, deviceName, actor)
            End If
            ' The company details are written to the store before the snapshots, so a later
            ' BuildSession can read the company card.
            SilaOfflineLogin.RememberCompany(store, displayName, server, database, displayName)
            If licenceWriter IsNot Nothing Then
                Try
                    ' A licence writer failure is traced and does not fail provisioning.
                    licenceWriter(store)
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Trace.TraceWarning("VELRATO_DESKTOP_OFFLINE_LICENCE_CARD_FAILED " & ex.GetType().Name)
                End Try
            End If
            Dim shelfSavedUtc As DateTime = DateTime.MinValue
            If SilaOfflineActor.IsKnownActor(userNo) Then
                Try
                    Dim shelf As VelratoOfflineSnapshot =
                        SilaOfflineSnapshotBuilder.Build(connectionString, userNo, branchId, cancel, Nothing)
                    shelf.Save(store)
                    ' The build time of the signed-in user's snapshot is passed to user
                    ' preparation. It stays at DateTime.MinValue when no snapshot was saved.
                    shelfSavedUtc = shelf.BuiltUtc
                Catch ex As SilaOfflineSnapshotException
                    ' Snapshot failures are reported through the outcome message with the
                    ' exception's code. The status stays "ok" or "already".
                    outcome.Message = ex.Code
                End Try
            End If
            If Not SilaOfflineActor.IsSilaAdministrator(userNo) Then
                Try
                    ' The snapshot built for user number 0 is saved as well, unless the signed-in
                    ' user is the administrator actor, whose snapshot was already built above.
                    SilaOfflineSnapshotBuilder.Build(connectionString, 0, branchId, cancel, Nothing).Save(store)
                Catch ex As SilaOfflineSnapshotException
                    Trace.TraceWarning("VELRATO_DESKTOP_OFFLINE_ADMIN_SNAPSHOT_FAILED " & ex.Code)
                End Try
            End If
            If prepareUsers Then
                Try
                    outcome.Users = SilaOfflineUsers.Prepare(connectionString, store,
                        New SilaOfflineUserPrepareOptions() With {
                            .PcBranchId = branchId,
                            .SignedInUserNo = userNo,
                            .SignedInSnapshotUtc = shelfSavedUtc},
                        cancel)
                Catch ex As OperationCanceledException
                    ' Cancellation is the only failure that escapes user preparation. Every other
                    ' exception except out-of-memory is traced and ignored.
                    Throw
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Trace.TraceWarning("VELRATO_DESKTOP_OFFLINE_PREPARE_USERS_FAILED " & ex.GetType().Name)
                End Try
            End If
            Return outcome
        End Using
    End Function
    Private Shared Function TryNameDevice(connectionString As String, deviceKey As String, deviceName As String, actor As Long) As String
        Try
            Dim deviceId As Guid
            ' A device key that is not a GUID means the name is not written, and Nothing is
            ' returned.
            If Not Guid.TryParse(deviceKey, deviceId) Then Return Nothing
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Return SilaWebSyncCenterService.WriteDeviceName(connection, deviceId, deviceName, actor)
            End Using
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidOperationException
            Return Nothing
        End Try
    End Function
    Public Shared Function RemoveProvisioning(rootFolder As String, companyKey As String, machineHash As String) As String
        Dim reason As String = String.Empty
        Dim folder As String = String.Empty
        Using store As VelratoOfflineStore = OpenStoreAnyState(rootFolder, companyKey, machineHash, reason)
            ' The result codes are "store", "none", "waiting", "reference", "move", or an empty
            ' string for success.
            If store Is Nothing Then Return "store"
            If Not store.IsProvisioned Then Return "none"
            For Each row As SilaOfflineStateInfo In store.ListStates()
                ' Removal is refused while any state row is still "pending", so unsent work is
                ' never moved away.
                If row.State = "pending" Then Return "waiting"
            Next
            ' The folder path is kept before the Using block ends, because the store must be
            ' disposed before the folder can be moved.
            folder = store.Folder
        End Using
        If Not SilaReferenceManager.RemoveForFolder(folder).Ok Then Return "reference"
        Try
            ' The removed-store area is a sibling of the root. For example, root C:\Data\Offline\
            ' is trimmed to C:\Data\Offline, its parent is C:\Data, and the target becomes
            ' C:\Data\OfflineRemoved.
            Dim removedParent As String = IO.Path.Combine(IO.Path.GetDirectoryName(rootFolder.TrimEnd("\"c)), "OfflineRemoved")
            IO.Directory.CreateDirectory(removedParent)
            IO.Directory.Move(folder, IO.Path.Combine(removedParent,
                companyKey & "-" & DateTime.UtcNow.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)))
            Return String.Empty
        Catch ex As IO.IOException
            Return "move"
        Catch ex As UnauthorizedAccessException
            Return "move"
        End Try
    End Function
    Public Shared Function ProvisionMessage(status As String) As String
        ' A Nothing status maps to the final generic connection message, like any unknown code.
        Select Case If(status, String.Empty)
            Case "ok" : Return "تم تجهيز الجهاز. يُجهَّز موظفو الشركة للعمل دون اتصال على هذا الحاسوب وحدهم مع كل اتصال."
            Case "already" : Return "هذا الجهاز مجهّز من قبل."
            Case "disabled" : Return "فعّل «العمل دون اتصال» من الإعدادات أولًا."
            Case "not_admin" : Return "تجهيز الجهاز للمدير فقط."
            Case "device_limit" : Return "بلغت الشركة أقصى عدد من الأجهزة المجهّزة."
            Case "contract" : Return "تعذر تجهيز ربط العمل دون اتصال على قاعدة الشركة. اطلب من المدير تجهيزه من جهاز الخادم."
            Case "unavailable" : Return "تعذر تجهيز ربط العمل دون اتصال على قاعدة الشركة. اطلب من المدير تجهيزه من جهاز الخادم."
            Case "store" : Return "تعذر فتح بيانات العمل دون اتصال على هذا الجهاز. أغلق الشاشات الأخرى المفتوحة لها ثم أعد المحاولة."
            Case Else : Return "تعذر الاتصال بالخادم. تأكد من الاتصال ثم أعد المحاولة."
        End Select
    End Function
    Public Shared Function CycleMessage(status As VelratoOfflineRunnerStatus) As String
        If status Is Nothing Then Return String.Empty
        Select Case status.Result
            Case "ok"
                ' The waiting count appears only when it is non-zero. It is formatted with
                ' invariant digits.
                Return If(status.Waiting = 0,
                    "تمت المزامنة. لا مستندات بانتظار الإرسال.",
                    "تمت المزامنة. مستندات بانتظار الإرسال: " & status.Waiting.ToString(CultureInfo.InvariantCulture))
            Case "transport"
                Return "تعذر الاتصال بالخادم الآن. أعد المحاولة عند عودة الاتصال."
            Case "off"
                Return "العمل دون اتصال غير مفعّل. فعّله من الإعدادات."
            Case "stopped"
                Return "هذا الجهاز موقوف من المدير. تبقى مستنداتك محفوظة عليه."
            Case "notready"
                Return "ربط العمل دون اتصال غير جاهز على قاعدة الشركة. جهّز هذا الجهاز من جديد أو اطلب من المدير تجهيزه."
            Case "busy"
                Return "المزامنة تعمل الآن."
            Case "store_busy"
                Return "بيانات العمل دون اتصال مفتوحة في شاشة أخرى. أغلقها ثم أعد المحاولة."
            Case "not_provisioned"
                Return "هذا الجهاز غير مجهّز للعمل دون اتصال."
            Case "cancelled"
                Return "أُوقفت المزامنة."
            Case Else
                Return "تعذرت المزامنة. أعد المحاولة بعد قليل."
        End Select
    End Function
    Public Shared Function AgeWords(age As TimeSpan) As String
        ' A negative age, for example from clock skew, is treated as zero.
        If age < TimeSpan.Zero Then age = TimeSpan.Zero
        If age.TotalMinutes < 1 Then Return "منذ لحظات"
        ' The largest unit below its ceiling is chosen, and its floored count is used. For
        ' example, 90 minutes gives TotalHours 1.5, which is not below 1, and TotalDays under 1,
        ' so Floor(1.5)=1 selects the single-hour form.
        If age.TotalHours < 1 Then Return Counted(CInt(Math.Floor(age.TotalMinutes)), "دقيقة واحدة", "دقيقتين", "دقائق", "دقيقة")
        If age.TotalDays < 1 Then Return Counted(CInt(Math.Floor(age.TotalHours)), "ساعة واحدة", "ساعتين", "ساعات", "ساعة")
        ' From one day up, days are counted. For example, 49 hours gives Floor(2.04)=2, the dual
        ' form.
        Return Counted(CInt(Math.Floor(age.TotalDays)), "يوم واحد", "يومين", "أيام", "يومًا")
    End Function
    Private Shared Function Counted(n As Integer, one As String, two As String, few As String, many As String) As String
        Dim digits As String = n.ToString(CultureInfo.InvariantCulture)
        If n = 1 Then Return "منذ " & one
        If n = 2 Then Return "منذ " & two
        ' Counts from 3 to 10 use the plural form after the digits. For example, 7 gives the
        ' prefix, "7" and the few-form.
        If n <= 10 Then Return "منذ " & digits & " " & few
        ' Counts of 11 and above, and 0, use the many-form after the digits. For example, 15 days
        ' gives the prefix, "15" and the day many-form.
        Return "منذ " & digits & " " & many
    End Function
End Class
