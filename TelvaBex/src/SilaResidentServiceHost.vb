' Decides whether this desktop process runs the company's main-device background services, starts
' and stops them, and explains the outcome as status text. A named mutex in the logon session's
' Local namespace leaves one process in charge. For online companies, a claim row in the company
' database also decides which device serves. A heartbeat timer keeps that claim alive, and a
' takeover timer polls for a free claim and retries the start. Callers acquire ownership first,
' start services once a company database is open, and call ReleaseOwnership on exit; all state
' sits in shared fields.
Imports Microsoft.Win32
Imports System.Threading
Imports System.Text

Public NotInheritable Class SilaResidentServiceHost
    Private Shared instanceMutex As Mutex
    Private Shared ownsInstance As Boolean
    ''' <summary>
    ''' True once StartLicensedCompany has launched the workers; RetryNow and TakeoverTick check it
    ''' so they do not start them twice.
    ''' </summary>
    Private Shared companyActive As Boolean
    Private Shared claimTimer As System.Windows.Forms.Timer
    Private Shared claimHeld As Boolean
    Private Shared hostReason As String = "الخدمات غير مفعلة قبل اختيار شركة مرخصة."
    ''' <summary>
    ''' Connection string captured when the claim is taken, so heartbeat and release use the same
    ''' database even if OBJ.SQLconn later changes.
    ''' </summary>
    Private Shared claimConnection As String = String.Empty
    Private Shared claimReason As String = String.Empty
    Private Shared serviceRunning As Boolean
    Private Shared powerAppliedDesktop As Boolean
    Private Shared takeoverTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' When set, it replaces the cloud online check, though headless mode still forces offline.
    ''' </summary>
    Friend Shared TestOnlineOverride As Func(Of Boolean)
    ''' <summary>
    ''' MinValue forces the first ServiceRunsHere call to query the service state.
    ''' </summary>
    Private Shared serviceCheckedUtc As Date = Date.MinValue
    Private Sub New()
    End Sub
    Private Shared ReadOnly Property OnlineCompany As Boolean
        Get
            ' Headless hosts always behave as offline, so they never take the desktop claim path
            ' or its online messages.
            If SilaHeadlessCompanyHost.IsHeadless Then Return False
            If TestOnlineOverride IsNot Nothing Then Return TestOnlineOverride.Invoke()
            Return SilaCloudRuntime.IsOnline
        End Get
    End Property
    Public Shared Function TryAcquireOwnership() As Boolean
        If SilaHeadlessCompanyHost.IsHeadless Then Return True
        If SilaBranchMode.IsBranchDatabase Then Return False
        Dim online = OnlineCompany
        If Not online AndAlso Not My.Settings.IsMainServer Then Return False
        ' An offline main server defers to the installed service when that service is already
        ' running, so the same workers are not run twice on one machine.
        If Not online AndAlso ServiceRunsHere() Then
            hostReason = "خدمات سيلا تعمل على هذا الجهاز وتشغّل خدمات الجهاز الرئيسي؛ البرنامج المفتوح لا يكرّرها."
            Return False
        End If
        If ownsInstance Then Return True
        ' The mutex is created once and reused across calls; the Local prefix scopes it to the
        ' current logon session.
        If instanceMutex Is Nothing Then instanceMutex = New Mutex(False, "Local\SilaResidentMainDevice")
        Try
            ' A zero timeout tests the mutex without blocking; False means another process in this
            ' session holds it.
            ownsInstance = instanceMutex.WaitOne(0)
        Catch ex As AbandonedMutexException
            ' An abandoned mutex is still acquired by this thread when its previous owner exited
            ' without releasing it, so ownership is taken.
            ownsInstance = True
        End Try
        If Not ownsInstance Then hostReason = "تعارض: توجد نسخة أخرى مسؤولة عن خدمات الجهاز الرئيسي."
        Return ownsInstance
    End Function
    Public Shared Function ServiceRunsHere() As Boolean
        If SilaHeadlessCompanyHost.IsHeadless Then Return False
        ' Caches the service query for 30 seconds: a call at 0 s queries, a call at 10 s reuses
        ' the result, and a call at 31 s queries again.
        If Date.UtcNow - serviceCheckedUtc > TimeSpan.FromSeconds(30) Then
            serviceRunning = VelratoServiceInstaller.QueryState() = VelratoServiceInstaller.ServiceState.Running
            serviceCheckedUtc = Date.UtcNow
        End If
        Return serviceRunning
    End Function
    Public Shared Sub StartLicensedCompany()
        If SilaBranchMode.IsBranchDatabase Then
            hostReason = "هذه قاعدة خادم فرع: خدمات الجهاز الرئيسي تعمل عند الشركة."
            Return
        End If
        Dim online = OnlineCompany
        If Not online AndAlso Not My.Settings.IsMainServer Then Return
        If Not online AndAlso ServiceRunsHere() Then
            hostReason = "خدمات سيلا تعمل على هذا الجهاز وتشغّل خدمات الجهاز الرئيسي؛ البرنامج المفتوح لا يكرّرها."
            Return
        End If
        ' Headless hosts skip the database claim. A desktop that loses the claim starts the
        ' takeover timer only for an online company; offline, it just returns with the reason that
        ' TryClaimDesktop set.
        If Not SilaHeadlessCompanyHost.IsHeadless AndAlso Not TryClaimDesktop() Then
            If online Then
                hostReason = "جهاز آخر في الشركة يخدم سيلا ويب الآن."
                EnsureTakeoverTimer()
            End If
            Return
        End If
        ' The claim is now held, so polling for a takeover is no longer needed.
        StopTakeoverTimer()
        companyActive = True
        VelratoStoreWorker.Start(OBJ.SQLconn.ConnectionString)
        SilaWebWorker.Start(OBJ.SQLconn.ConnectionString)
        ' The branch inbox and mailbox services start only when headless, and offsite backup only
        ' when allowed, while StopCompanyServices stops all of them regardless.
        If SilaHeadlessCompanyHost.IsHeadless Then SilaBranchInboxHost.StartService(OBJ.SQLconn.ConnectionString)
        If SilaHeadlessCompanyHost.IsHeadless Then SilaBranchMailboxPump.StartService(OBJ.SQLconn.ConnectionString)
        SilaWebAssistantWorker.Start(OBJ.SQLconn.ConnectionString)
        SilaServiceJobWorker.Start(OBJ.SQLconn.ConnectionString)
        If SilaHeadlessCompanyHost.AllowsOffsite Then SilaOffsiteBackupWorker.Start()
        ' Renewal failures are swallowed so that they cannot keep the remaining workers from
        ' starting.
        Try : SilaWebSecureLink.StartDailyRenewal(OBJ.SQLconn.ConnectionString) : Catch ex As Exception : End Try
        If SilaHeadlessCompanyHost.IsHeadless Then
            Try : SilaWebAutoUpkeep.StartHeadless(OBJ.SQLconn.ConnectionString, SilaHeadlessCompanyHost.CompanyDisplayName) : Catch ex As Exception : End Try
            Try
                ZaldaTorAgent.PublishServiceIdentityOnly(Convert.ToString(ServerConnectionString), Convert.ToString(My.Settings.ApplicationName_), Convert.ToString(GlobalVariables.ActivationKeyCode), Convert.ToString(GlobalVariables.MachineSerial), Convert.ToString(Application.ProductVersion))
            Catch
            End Try
        End If
        hostReason = If(online, "هذا الجهاز يخدم سيلا ويب لهذه الشركة ما دام البرنامج مفتوحًا.", "خدمات الجهاز الرئيسي تعمل لهذه الشركة على هذا الجهاز.")
    End Sub
    Public Shared Sub RetryNow()
        ' Skips the retry when services already run, when the company is neither online nor a main
        ' server, or when headless.
        If companyActive OrElse Not (OnlineCompany OrElse My.Settings.IsMainServer) OrElse SilaHeadlessCompanyHost.IsHeadless Then Return
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse String.IsNullOrWhiteSpace(OBJ.SQLconn.Database) Then Return
        ' Resets the cache so the retry sees the current service state rather than a result up to
        ' 30 seconds old.
        serviceCheckedUtc = Date.MinValue
        StartLicensedCompany()
    End Sub
    Public Shared Sub StopCompanyServices()
        ' Stops polling for a takeover and gives up the claim first, which also restores the sleep
        ' setting, before the workers are stopped.
        StopTakeoverTimer()
        ReleaseDesktopClaim()
        VelratoStoreWorker.Stop()
        SilaWebWorker.Stop()
        SilaBranchInboxHost.StopService()
        SilaBranchMailboxPump.StopService()
        SilaWebAssistantWorker.Stop()
        SilaServiceJobWorker.Stop()
        SilaOffsiteBackupWorker.Stop()
        Try : SilaWebSecureLink.StopDailyRenewal() : Catch ex As Exception : End Try
        Try : SilaWebAutoUpkeep.StopHeadless() : Catch ex As Exception : End Try
        companyActive = False
        hostReason = "الخدمات متوقفة؛ لم يعد هناك نطاق شركة مرخصة نشط."
    End Sub
    Public Shared ReadOnly Property OwnsMainDeviceServices As Boolean
        Get
            Return ownsInstance
        End Get
    End Property
    Public Shared Sub ReleaseOwnership()
        StopCompanyServices()
        ' Releases only when owned, and only on the thread that acquired the mutex, since only the
        ' owning thread can release it. Disposing afterwards lets a later TryAcquireOwnership
        ' create a fresh mutex.
        If ownsInstance AndAlso instanceMutex IsNot Nothing Then instanceMutex.ReleaseMutex()
        ownsInstance = False
        If instanceMutex IsNot Nothing Then instanceMutex.Dispose()
        instanceMutex = Nothing
    End Sub
    ''' <summary>
    ''' Also serves as the heartbeat payload that ClaimTick sends.
    ''' </summary>
    Public Shared Function StatusText() As String
        Dim text As New StringBuilder()
        text.AppendLine(hostReason)
        If claimReason.Length > 0 Then text.AppendLine(claimReason)
        text.AppendLine() : text.AppendLine(SilaWebWorker.ServiceStatusLines()) : text.AppendLine(SilaWebAssistantWorker.StatusLine()) : text.AppendLine(SilaServiceJobWorker.StatusLine()) : text.AppendLine(LabDeviceListener.StatusLine()) : text.AppendLine()
        text.AppendLine(If(SilaHeadlessCompanyHost.IsHeadless, "تعمل هذه الخدمات عبر خدمات سيلا ولو أُغلق البرنامج.", "تحتاج هذه الخدمات بقاء ويندوز والبرنامج قيد التشغيل على هذا الجهاز، أو تثبيت خدمات سيلا عليه."))
        Return text.ToString()
    End Function
    Private Shared Function TryClaimDesktop() As Boolean
        Try
            claimConnection = OBJ.SQLconn.ConnectionString
            Dim state = SilaMainDeviceClaimRepository.Read(claimConnection)
            ' Without a ready claim table, the desktop runs unclaimed and reports no claim reason.
            If Not state.TableReady Then claimReason = String.Empty : Return True
            If SilaMainDeviceClaimRepository.TryClaim(claimConnection, SilaMainDeviceIdentity.Fingerprint, SilaMainDeviceIdentity.MachineName, "desktop", TelvaBexModule.TelvaBexVersion) Then
                ' On success, the heartbeat timer keeps the claim alive and sleep is disabled so
                ' the machine stays available.
                claimHeld = True : claimReason = "هذا الجهاز هو الجهاز الرئيسي لهذه الشركة (البرنامج المفتوح)." : EnsureClaimTimer() : ApplyDesktopPowerPolicy() : Return True
            End If
            ' Reads again after a failed claim so the text describes the current holder, timed
            ' against the database clock.
            Dim latest = SilaMainDeviceClaimRepository.Read(claimConnection)
            claimReason = SilaMainDeviceClaimPolicy.StateText(latest, latest.DatabaseUtcNow, SilaMainDeviceIdentity.Fingerprint)
            hostReason = "الخدمات لا تعمل هنا: " & claimReason : Return False
        Catch ex As Exception
            ' A failure to read or take the claim still lets the services start, and the reason
            ' names only the exception type.
            claimReason = "تعذر قراءة سجل الجهاز الرئيسي: " & ex.GetType().Name : Return True
        End Try
    End Function
    Private Shared Sub EnsureClaimTimer()
        If claimTimer Is Nothing Then
            ' The handler is attached only when the timer is created, so repeated calls restart
            ' the timer without stacking handlers; the interval is the heartbeat period in
            ' milliseconds.
            claimTimer = New System.Windows.Forms.Timer With {.Interval = CInt(SilaMainDeviceClaimPolicy.HeartbeatEvery.TotalMilliseconds)}
            AddHandler claimTimer.Tick, AddressOf ClaimTick
        End If
        claimTimer.Start()
    End Sub
    Friend Shared ReadOnly Property TestTakeoverTimerRunning As Boolean
        Get
            Return takeoverTimer IsNot Nothing AndAlso takeoverTimer.Enabled
        End Get
    End Property
    ' True while this desktop still owns any company service (or is waiting
    ' for the seat to return).
    Public Shared ReadOnly Property OnlineCompanyNeedsStop As Boolean
        Get
            Return OnlineCompany AndAlso (companyActive OrElse claimHeld OrElse TestTakeoverTimerRunning)
        End Get
    End Property
    Private Shared Sub EnsureTakeoverTimer()
        If takeoverTimer Is Nothing Then
            takeoverTimer = New System.Windows.Forms.Timer With {.Interval = CInt(SilaMainDeviceClaimPolicy.HeartbeatEvery.TotalMilliseconds)}
            AddHandler takeoverTimer.Tick, AddressOf TakeoverTick
        End If
        takeoverTimer.Start()
    End Sub
    Private Shared Sub StopTakeoverTimer()
        If takeoverTimer IsNot Nothing Then takeoverTimer.Stop()
    End Sub
    Private Shared Sub ApplyDesktopPowerPolicy()
        Try
            Dim detail = SilaMainDevicePowerPolicy.DisableSleep()
            ' Set only after DisableSleep returns, so RestoreDesktopPowerPolicy undoes only a
            ' change that was actually applied.
            powerAppliedDesktop = True
            VelratoServicePaths.WriteLog("service", "POWER_SLEEP_DISABLED tray" & If(detail.Length = 0, String.Empty, " " & detail))
        Catch
        End Try
    End Sub
    Private Shared Sub RestoreDesktopPowerPolicy()
        If Not powerAppliedDesktop Then Return
        ' Cleared before the attempt so the restore runs at most once per apply, even if it
        ' throws.
        powerAppliedDesktop = False
        Try
            ' If the service took over this device on its own, leave the
            ' power policy to it; restoring here races the service's write.
            If ServiceRunsHere() Then Return
            SilaMainDevicePowerPolicy.RestoreSleep()
            VelratoServicePaths.WriteLog("service", "POWER_SLEEP_RESTORED tray")
        Catch
        End Try
    End Sub
    Private Shared Sub ReleaseDesktopClaim()
        If claimTimer IsNot Nothing Then claimTimer.Stop()
        ' Clearing claimHeld first prevents a second release. The release runs on the thread pool
        ' with a copied connection string, so the UI thread does not wait, and errors are ignored.
        If claimHeld AndAlso claimConnection.Length <> 0 Then
            claimHeld = False
            RestoreDesktopPowerPolicy()
            Dim connection = claimConnection
            Task.Run(Sub()
                         Try : SilaMainDeviceClaimRepository.Release(connection, SilaMainDeviceIdentity.Fingerprint, "desktop") : Catch : End Try
                     End Sub)
        End If
    End Sub
    Private Shared Async Sub TakeoverTick(sender As Object, e As EventArgs)
        ' The timer stops itself once services are running or the company is no longer online.
        If companyActive OrElse Not OnlineCompany Then StopTakeoverTimer() : Return
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse String.IsNullOrWhiteSpace(OBJ.SQLconn.Database) Then Return
        Dim connection = OBJ.SQLconn.ConnectionString
        Dim state As SilaMainDeviceClaimSnapshot = Nothing
        ' The database read runs off the UI thread; if it fails, the tick just ends and the timer
        ' tries again at the next interval.
        Try : state = Await Task.Run(Function() SilaMainDeviceClaimRepository.Read(connection)) : Catch : Return : End Try
        If state Is Nothing OrElse Not state.TableReady OrElse Not SilaMainDeviceClaimPolicy.CanClaim(state, SilaMainDeviceIdentity.Fingerprint, "desktop", state.DatabaseUtcNow) Then
            If state IsNot Nothing AndAlso state.TableReady Then claimReason = SilaMainDeviceClaimPolicy.StateText(state, state.DatabaseUtcNow, SilaMainDeviceIdentity.Fingerprint)
            hostReason = "جهاز آخر في الشركة يخدم سيلا ويب الآن."
        Else
            ' RetryNow leads to TryClaimDesktop, which takes the claim; success there stops this
            ' timer.
            RetryNow()
        End If
    End Sub
    Private Shared Async Sub ClaimTick(sender As Object, e As EventArgs)
        If Not claimHeld OrElse claimConnection.Length = 0 Then Return
        Dim connection = claimConnection
        Dim status = String.Empty
        ' The status is built on the UI thread before the background heartbeat; if building it
        ' fails, an empty status is sent.
        Try : status = StatusText() : Catch : End Try
        Dim result = Await Task.Run(Function() SilaMainDeviceClaimRepository.Heartbeat(connection, SilaMainDeviceIdentity.Fingerprint, "desktop", status, Nothing))
        If result = SilaMainDeviceHeartbeatResult.Lost OrElse result = SilaMainDeviceHeartbeatResult.Yielded Then
            ' Cleared first so StopCompanyServices sends no release for a seat this device no
            ' longer holds; the sleep setting this desktop changed is restored here instead.
            claimHeld = False
            RestoreDesktopPowerPolicy()
            claimReason = If(result = SilaMainDeviceHeartbeatResult.Yielded, "تنحّى هذا الجهاز لجهاز رئيسي آخر بطلب منه.", "أصبح جهاز آخر هو الجهاز الرئيسي لهذه الشركة.")
            ' hostReason is assigned after StopCompanyServices because that call overwrites it
            ' with its own text.
            StopCompanyServices()
            hostReason = claimReason
        End If
    End Sub
End Class
