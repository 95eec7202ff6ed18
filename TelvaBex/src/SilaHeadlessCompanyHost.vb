' Runs one company as a windowless process chosen by command-line flags. TryHandle sends the
' arguments either to RunCompany or to the service install, configure and uninstall commands.
' RunCompany applies the online connection, falls back to a branch local copy if that fails, opens
' the company with its license and starts its services. It then pumps a WinForms message loop
' until a 5-second timer calls ExitLoop. All state lives in shared fields, so one process hosts
' one company, and the code that ExitLoop stores is returned after StopCompany runs.
Imports System.Collections.ObjectModel
Imports System.Threading

''' <summary>
''' تشغيل شركة واحدة في جلسة خدمة Windows بلا واجهة.
''' </summary>
Friend NotInheritable Class SilaHeadlessCompanyHost

    ''' <summary>
    ''' Set only by RunCompany. Until then RequestRoleChange does nothing and Publish adds no worker
    ''' text.
    ''' </summary>
    Private Shared _isHeadless As Boolean
    Private Shared _database As String = String.Empty
    Private Shared _installRoot As String = String.Empty
    Private Shared _companyConnection As String = String.Empty
    Private Shared _stopEvent As EventWaitHandle
    Private Shared _context As ApplicationContext
    Private Shared _timer As System.Windows.Forms.Timer
    ''' <summary>
    ''' UTC time of the next CheckLicense. It starts one hour after start-up, moves to an hour after
    ''' each check, or to five minutes after a transient miss.
    ''' </summary>
    Private Shared _nextLicenseCheckUtc As Date
    ''' <summary>
    ''' Counts consecutive failed license checks. A Ready result or an honoured branch grant resets
    ''' it to zero.
    ''' </summary>
    Private Shared _licenseMisses As Integer
    Private Shared _exitCode As Integer
    Private Shared _whatsAppState As String = String.Empty
    ''' <summary>
    ''' Comes from --local-copy-only. It skips the claim-table check, the display name, the
    ''' coordinator and WhatsApp, and it makes IsMainServer False.
    ''' </summary>
    Private Shared _localCopyOnly As Boolean
    Private Shared _localProfile As SilaBranchLocalProfile
    Private Shared _onlineRegistry As String
    ''' <summary>
    ''' True only when the online connection failed and the local config was applied. It turns on
    ''' return probing in OnTick.
    ''' </summary>
    Private Shared _onLocalCopy As Boolean
    Private Shared _nextReturnProbeUtc As Date = Date.MinValue
    ''' <summary>
    ''' These three 0/1 flags are written by background tasks or outside callers and read on the
    ''' timer thread, so they go through Interlocked and Volatile.
    ''' </summary>
    Private Shared _returnProbeBusy As Integer
    Private Shared _companyBack As Integer
    Private Shared _roleChanged As Integer
    Private Shared _licenceSkipped As Boolean
    ''' <summary>
    ''' Interval between return probes. CheckCompanyBack clamps values below 1 up to 1 second.
    ''' </summary>
    Friend Shared ReturnProbeEverySeconds As Integer = 20
    ''' <summary>
    ''' Captured before any fallback, so the return probe and the local-copy service always target
    ''' the online server, even while running on the local copy.
    ''' </summary>
    Private Shared _onlineCompanyConnection As String = String.Empty
    ''' <summary>
    ''' اسم الشركة التجاري بلا كود، للواجهة وحدها؛ قاعدة البيانات المؤلفة نفسها
    ''' تبقى معرّف المسار واللوج كما كانت. فارغ قبل قراءته فيُسقط إليها.
    ''' </summary>
    Private Shared _companyDisplayName As String = String.Empty

    Public Shared ReadOnly Property IsHeadless As Boolean
        Get
            Return _isHeadless
        End Get
    End Property

    ''' <summary>اسم الشركة كما يظهر للبشر، لا معرّف المسار.</summary>
    Public Shared ReadOnly Property CompanyDisplayName As String
        Get
            ' Falls back to the database identifier while no display name has been read, or when
            ' the read returned empty.
            If Not String.IsNullOrWhiteSpace(_companyDisplayName) Then Return _companyDisplayName
            Return _database
        End Get
    End Property

    ''' <summary>
    ''' RunCompany overwrites this with whether --with-offsite was passed.
    ''' </summary>
    Public Shared Property AllowsOffsite As Boolean = True

    Private Sub New()
    End Sub

    ''' <summary>
    ''' إن حوّل وسيط التشغيل إلى هذا الجهاز من بين وسائط هذه النسخة فينفذها
    ''' ويعيد رمز الخروج؛ غير المعروف لا يُحمَّل بل يعود False فتفتح الواجهة.
    ''' </summary>
    Public Shared Function TryHandle(args As ReadOnlyCollection(Of String), ByRef exitCode As Integer) As Boolean
        ' With no arguments the caller gets False and opens the normal interface.
        If args Is Nothing OrElse args.Count = 0 Then Return False
        ' The cashier agent host gets the first chance. If it claims the arguments, nothing below
        ' runs.
        If SilaCashierAgentHost.TryHandle(args, exitCode) Then Return True
        ' The installer receives the full argument list before any flag is matched, even when none
        ' matches.
        VelratoServiceInstaller.CommandLine = args.ToList()
        If HasFlag(args, "--sila-service-company") Then
            ' The company flag is tested first, so it wins when several flags are present. For
            ' example, "--sila-service-company X --install-service" runs company X and installs
            ' nothing.
            exitCode = RunCompany(ArgumentValue(args, "--sila-service-company"), HasFlag(args, "--with-offsite"), HasFlag(args, "--local-copy-only"))
            Return True
        End If
        If HasFlag(args, "--install-service") Then
            exitCode = VelratoServiceInstaller.InstallFromCommandLine(ArgumentValue(args, "--install-root"), ArgumentValue(args, "--owner-sid"))
            Return True
        End If
        If HasFlag(args, "--configure-service") Then
            exitCode = VelratoServiceInstaller.ConfigureFromCommandLine()
            Return True
        End If
        If HasFlag(args, "--uninstall-service") Then
            exitCode = VelratoServiceInstaller.UninstallFromCommandLine()
            Return True
        End If
        Return False
    End Function


    Private Shared Function RunCompany(database As String, withOffsite As Boolean, Optional localCopyOnly As Boolean = False) As Integer
        ' Exit codes used here: 2 for a missing database or a failed connection, 4 for a claim
        ' table that is not ready, 3 for a license problem, 9 for a failed service start.
        ' Otherwise the code set by ExitLoop is returned.
        If String.IsNullOrWhiteSpace(database) Then Return 2
        _isHeadless = True
        _localCopyOnly = localCopyOnly
        VelratoWhatsAppSessionKeyStore.ServiceMode = True
        _database = database.Trim()
        ' The install root is later used to locate the update lock file that OnTick watches.
        _installRoot = Application.StartupPath
        AllowsOffsite = withOffsite
        Log("START pid=" & Process.GetCurrentProcess().Id & " offsite=" & AllowsOffsite)

        Dim connection As VelratoServiceConnectionConfig = VelratoServiceConnectionConfig.Load()
        ' Both online strings are taken from the loaded config before ApplyConnection can fail.
        ' They keep their online values if the local copy is used.
        _onlineCompanyConnection = connection.CompanyConnectionString(_database)
        _onlineRegistry = connection.RegistryConnectionString()
        Try
            ApplyConnection(connection)
        Catch ex As Exception
            ' When the online connection fails, the branch local config is tried instead. A
            ' Nothing result ends with code 2 and publishes the first error.
            Dim localConfig As VelratoServiceConnectionConfig = VelratoBranchLocalCopyService.LocalServiceConfig(_database, connection, _localProfile)
            If localConfig Is Nothing Then
                Publish("تعذر الاتصال", Describe(ex))
                Return 2
            End If
            Try
                ' Passing the profile makes the settings database and the connection string come
                ' from it. Replacing connection makes OpenCompanyWithLicense use the local config.
                ApplyConnection(localConfig, _localProfile)
                connection = localConfig
                _onLocalCopy = True
                Log("LOCAL_COPY_MODE")
            Catch localError As Exception
                Publish("تعذر الاتصال", Describe(localError))
                Return 2
            End Try
        End Try

        ' The claim table is checked only when not in local-copy-only mode. If TableReady is
        ' False, the process stops with code 4 before any service starts.
        If Not _localCopyOnly Then
            Dim claim As SilaMainDeviceClaimSnapshot
            Try
                claim = SilaMainDeviceClaimRepository.Read(_companyConnection)
            Catch ex As Exception
                Publish("تعذر الاتصال", Describe(ex))
                Return 2
            End Try
            If Not claim.TableReady Then
                Publish("الشركة غير محدثة", "افتح الشركة مرة على الجهاز الرئيسي ليكتمل تحديثها، ثم تبدأ خدماتها تلقائيًا.")
                Return 4
            End If
        End If

        Try
            ' A named manual-reset event keyed by database, so another process can signal a stop.
            ' It stays signalled, so the 5-second poll cannot miss it. If it cannot be created, it
            ' stays Nothing and OnTick skips the check.
            _stopEvent = New EventWaitHandle(False, EventResetMode.ManualReset, VelratoServicePaths.StopEventName(_database))
        Catch ex As Exception
            Log("STOP_EVENT_UNAVAILABLE " & ex.GetType().Name)
        End Try

        ' An empty string means the company opened. Any text is the blocker to publish.
        Dim licenseProblem As String = OpenCompanyWithLicense(connection)
        If licenseProblem.Length > 0 Then
            Publish("الترخيص غير جاهز", licenseProblem)
            Return 3
        End If

        If Not _localCopyOnly Then
            ' On the local copy the name comes from the profile rather than from a registry query.
            _companyDisplayName = If(_onLocalCopy, _localProfile.CompanyName, ReadCompanyDisplayName(connection))
            Try
                ' Recording the license kind is best effort. Its failures are swallowed so
                ' start-up continues.
                SilaMainDeviceClaimRepository.RecordLicenseKind(_companyConnection, SilaMainDeviceIdentity.Fingerprint, CurrentLicenseKind())
            Catch
            End Try
        End If
        If withOffsite Then OffsiteState.PathOverride = VelratoServicePaths.OffsiteStateFile()

        ' The service scope is disposed only after the loop and StopCompany have finished, so all
        ' service work runs inside it.
        Using SilaExecutionUserContext.BeginCompanyServiceScope()
            TelvaBexModule.User = "0"
            Try
                If Not _localCopyOnly Then
                    SilaRuntimeServiceCoordinator.StartCompanyScope()
                    StartWhatsAppDispatcher()
                End If
                ' The local-copy service starts in every mode and is always given the online
                ' company connection.
                VelratoBranchLocalCopyService.StartForService(_database, _onlineCompanyConnection)
            Catch ex As Exception
                Publish("تعذر تشغيل الخدمات", Describe(ex))
                Log("START_FAILED " & ex.ToString())
                Return 9
            End Try

            Publish("تعمل", String.Empty)
            _nextLicenseCheckUtc = Date.UtcNow.AddHours(1)
            SilaBranchFallback.ResetReturnCounter()
            _exitCode = 0
            ' Application.Run blocks this thread until ExitThread is called. The Forms timer
            ' raises Tick on this same thread, so OnTick never overlaps itself.
            _context = New ApplicationContext()
            _timer = New System.Windows.Forms.Timer() With {.Interval = 5000}
            AddHandler _timer.Tick, AddressOf OnTick
            _timer.Start()
            Application.Run(_context)
            _timer.Stop()
            StopCompany()
        End Using
        Log("STOP exit=" & _exitCode)
        Return _exitCode
    End Function

    Friend Shared Sub RequestRoleChange()
        ' Only raises the flag. OnTick leaves the loop on its next tick.
        If _isHeadless Then Interlocked.Exchange(_roleChanged, 1)
    End Sub

    ''' <summary>
    ''' Writes the settings and module globals, then opens a test connection. An exception from Open
    ''' is what sends RunCompany to the local fallback. A failed online attempt leaves its settings
    ''' in place until the local call overwrites them.
    ''' </summary>
    Private Shared Sub ApplyConnection(config As VelratoServiceConnectionConfig, Optional localProfile As SilaBranchLocalProfile = Nothing)
        My.Settings.server_name = config.ServerName
        My.Settings.name_sa = config.UserName
        My.Settings.pas_sa = config.Password
        My.Settings.Company_db = config.RegistryDatabase
        My.Settings.AccessPort = config.AccessPort
        My.Settings.SharingPath = config.SharingPath
        My.Settings.Database = If(localProfile Is Nothing, _database, localProfile.Database)
        My.Settings.IsMainServer = Not _localCopyOnly
        TelvaBexModule.AccessPort = config.AccessPort
        TelvaBexModule.SharingPath = config.SharingPath
        TelvaBexModule.Company_db = config.RegistryDatabase
        TelvaBexModule.IsMainServer = Not _localCopyOnly
        ' The system type is picked from the registry and database names joined together, and the
        ' Velrato name is checked first. If neither name appears, SystemTypeName is left
        ' unchanged.
        Dim regpack As String = config.RegistryDatabase & "|" & _database
        If regpack.IndexOf(TelvaBexModule.VelratoName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            TelvaBexModule.SystemTypeName = TelvaBexModule.VelratoName
        ElseIf regpack.IndexOf(TelvaBexModule.PelvatixName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            TelvaBexModule.SystemTypeName = TelvaBexModule.PelvatixName
        End If
        _companyConnection = If(localProfile Is Nothing, config.CompanyConnectionString(_database), localProfile.ConnectionString(15))
        Using check As SqlClient.SqlConnection = New SqlClient.SqlConnection(_companyConnection)
            check.Open()
        End Using
    End Sub

    ''' <summary> يعيد نص العائق أو فارغًا إن فتحت الشركة والترخيص حاضر. </summary>
    Private Shared Function OpenCompanyWithLicense(config As VelratoServiceConnectionConfig) As String
        Try
            SilaActivationRuntime.ClearLicenseCompany()
            ' licenseOpens is False only in local-copy-only mode on the online connection when the
            ' registry cannot be reached. Example: _localCopyOnly True, _onLocalCopy False, probe
            ' fails, so the company opens but the license is skipped.
            Dim licenseOpens As Boolean = Not _localCopyOnly OrElse _onLocalCopy OrElse RegistryOpens(config)
            If _onLocalCopy Then
                ' On the local copy the license company is chosen from a resolved branch identity.
                ' If none resolves, the explanatory text is returned as the blocker.
                Dim branchIdentity As VelratoCompanyStartupIdentity = SilaBranchStartupIdentity.Resolve(_localProfile, _onlineRegistry, _database, True)
                If branchIdentity Is Nothing Then Return "هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع."
                SilaActivationRuntime.SelectBranchLicenseCompany(_onlineRegistry, _database, branchIdentity, Nothing)
            ElseIf licenseOpens Then
                SilaActivationRuntime.SelectLicenseCompany(config.RegistryConnectionString(), _database)
            End If
            Dim startup As New SilaStartupConnectionProfile(config.ServerName, config.UserName, config.Password, config.RegistryDatabase, False)
            ' The local copy reuses the connection built in ApplyConnection. Online, the string is
            ' built from the startup profile and access port.
            Dim companyConnection As String = If(_onLocalCopy, _companyConnection, SilaStartupConnectionDefaults.BuildCompanyConnectionString(startup, _database, config.AccessPort))
            My.Settings.CnDataBase = companyConnection
            SilaStartupConnectionDefaults.OpenCompanyConnection(TelvaBexModule.OBJ.SQLconn, companyConnection)
            TelvaBexModule.ServerName = startup.ServerName
            TelvaBexModule.UserID = startup.UserName
            TelvaBexModule.UserPassword = startup.Password
            TelvaBexModule.DataBaseName = If(_onLocalCopy, _localProfile.Database, _database)
            TelvaBexModule.DefultDataBaseName = companyConnection
            TelvaBexModule.SysCompanyName = _database
            ' Setting _licenceSkipped also turns off the hourly license checks in OnTick.
            If Not licenseOpens Then
                _licenceSkipped = True
                Log("LICENCE_SKIPPED_NO_REGISTRY")
                Return String.Empty
            End If
            ' A branch that needs a cloud grant is judged by the grant alone, without local
            ' license initialization.
            If _onLocalCopy AndAlso SilaBranchStartupIdentity.RequiresCloudGrant(_localProfile) Then
                If BranchGrantAllows() Then Return String.Empty
                Return "تعذر تأكيد ترخيص هذه الشركة دون اتصال."
            End If
            ' The first attempt passes False. If it is not Ready, the code waits 500 ms, retries
            ' with True, and then tries the branch grant. If all fail, it returns the message, or
            ' the status name when the message is blank.
            Dim license As SilaLocalLicenseInitializationResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(False, Nothing, False)
            If license.Status = SilaLocalLicenseInitializationStatus.Ready Then Return String.Empty
            Thread.Sleep(500)
            license = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
            If license.Status = SilaLocalLicenseInitializationStatus.Ready Then Return String.Empty
            If SilaBranchStartupIdentity.MayUseGrant(license) AndAlso BranchGrantAllows() Then Return String.Empty
            Return If(String.IsNullOrWhiteSpace(license.Message), license.Status.ToString(), license.Message)
        Catch ex As Exception
            Log("LICENSE_OPEN_FAILED " & ex.ToString())
            Return "تعذر فتح الشركة: " & Describe(ex)
        End Try
    End Function

    ''' <summary>ضغطة واحدة بمهلة قصيرة: يميز انقطاع الشبكة عن جدار ثقيل.</summary>
    Private Shared Function RegistryOpens(config As VelratoServiceConnectionConfig) As Boolean
        Try
            ' An 8-second timeout with pooling off forces a real fresh open. Only SQL,
            ' invalid-operation and argument errors count as unreachable; other exceptions reach
            ' OpenCompanyWithLicense's catch.
            Dim builder As New SqlClient.SqlConnectionStringBuilder(config.RegistryConnectionString()) With {
                .ConnectTimeout = 8,
                .Pooling = False
            }
            Using probe As New SqlClient.SqlConnection(builder.ConnectionString)
                probe.Open()
            End Using
            Return True
        Catch ex As SqlClient.SqlException
            Return False
        Catch ex As InvalidOperationException
            Return False
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary> يقرأ اسم الشركة من سجل COMPANY، أو يعيد فارغًا فلا يبقى إلا المعرّف. </summary>
    Private Shared Function ReadCompanyDisplayName(config As VelratoServiceConnectionConfig) As String
        Try
            Using connection As New SqlClient.SqlConnection(config.RegistryConnectionString())
                connection.Open()
                ' The lookup is parameterized. When no row matches, Convert.ToString of Nothing
                ' gives an empty string, so CompanyDisplayName falls back to the identifier.
                Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand("SELECT TOP (1) CONVERT(nvarchar(200), COMPANY) FROM dbo.COMPANY WHERE databasename=@d", connection)
                    command.CommandTimeout = 15
                    command.Parameters.AddWithValue("@d", _database)
                    Return Convert.ToString(command.ExecuteScalar()).Trim()
                End Using
            End Using
        Catch ex As Exception
            Log("COMPANY_NAME_UNAVAILABLE " & Describe(ex))
            Return String.Empty
        End Try
    End Function

    Private Shared Sub StartWhatsAppDispatcher()
        Try
            ' WhatsApp starts only when FormAccess allows it. The resulting text is shown in the
            ' worker status from Publish.
            If GlobalVariables.FormAccess("الواتساب", False) Then
                Dim started As SilaWhatsAppApplicationWorkerStartResult = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
                _whatsAppState = If(started.IsRunning, "يعمل", "متوقف: " & started.DiagnosticCode)
            Else
                _whatsAppState = "غير مرخص"
            End If
        Catch ex As Exception
            _whatsAppState = "تعذر التشغيل: " & ex.GetType().Name
        End Try
    End Sub

    Private Shared Sub OnTick(sender As Object, e As EventArgs)
        Try
            ' Checks run in order: stop event, update lock file, role change. Each one ends the
            ' loop with code 0 before anything else runs on that tick.
            If _stopEvent IsNot Nothing AndAlso _stopEvent.WaitOne(0) Then
                Log("STOP_REQUESTED")
                ExitLoop(0) : Return
            End If
            If IO.File.Exists(VelratoServicePaths.UpdateLockPath(_installRoot)) Then
                Log("UPDATE_LOCK")
                ExitLoop(0) : Return
            End If
            ' المدير بدّل أسلوب تشغيل الجهاز: نوقف الخدمة من خيط التايمر وحده.
            If Volatile.Read(_roleChanged) = 1 Then
                Log("ROLE_CHANGED")
                ExitLoop(0) : Return
            End If
            ' Return probing happens only while running on the local copy.
            If _onLocalCopy Then CheckCompanyBack()
            If Date.UtcNow >= _nextLicenseCheckUtc AndAlso Not _licenceSkipped Then CheckLicense()
            ' _lastStatusUtc starts at Date.MinValue, so the first tick publishes right away.
            ' After that it publishes every 30 seconds.
            If (Date.UtcNow - _lastStatusUtc) >= TimeSpan.FromSeconds(30) Then
                _lastStatusUtc = Date.UtcNow
                Publish("تعمل", String.Empty)
            End If
        Catch ex As Exception
            ' Exceptions from a tick are logged and the loop keeps running.
            Log("TICK_FAILED " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Sub CheckLicense()
        ' The next check is rescheduled first, so every early return below still waits an hour.
        _nextLicenseCheckUtc = Date.UtcNow.AddHours(1)
        If _onLocalCopy AndAlso SilaBranchStartupIdentity.RequiresCloudGrant(_localProfile) Then
            If Not BranchGrantAllows() Then
                Publish("الترخيص غير جاهز", "تعذر تأكيد ترخيص هذه الشركة دون اتصال.")
                ExitLoop(3) : Return
            End If
            Return
        End If
        ' The online refresh runs fire-and-forget with the captured work, off the local copy only,
        ' while local initialization runs synchronously.
        Dim licenseWork As SilaLicenseWork = SilaActivationRuntime.CaptureLicenseWork()
        If Not _onLocalCopy Then
            Task.Run(Sub()
                         Try
                             SilaActivationRuntime.TryRefreshLicenseOnline(SilaLicenseRefreshMode.Startup, 6, licenseWork)
                         Catch
                         End Try
                     End Sub)
        End If
        Dim result As SilaLocalLicenseInitializationResult = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, licenseWork, True)
        If result.Status = SilaLocalLicenseInitializationStatus.Ready Then
            _licenseMisses = 0
            If Not _localCopyOnly Then
                Try
                    SilaMainDeviceClaimRepository.RecordLicenseKind(_companyConnection, SilaMainDeviceIdentity.Fingerprint, CurrentLicenseKind())
                Catch
                End Try
            End If
            Return
        End If
        If SilaBranchStartupIdentity.MayUseGrant(result) AndAlso BranchGrantAllows() Then
            _licenseMisses = 0
            Return
        End If
        _licenseMisses += 1
        ' Example of transient misses: the first and second retry after 5 minutes, and the third
        ' publishes and exits with code 3. A non-transient miss exits at once.
        If result.IsTransient AndAlso _licenseMisses < 3 Then
            _nextLicenseCheckUtc = Date.UtcNow.AddMinutes(5)
            Return
        End If
        Publish("الترخيص غير جاهز", If(String.IsNullOrWhiteSpace(result.Message), result.Status.ToString(), result.Message))
        ExitLoop(3)
    End Sub

    Private Shared Function BranchGrantAllows() As Boolean
        Try
            ' A grant needs a branch database and a non-empty machine hash. An allowed decision is
            ' marked seen and logged, and any exception counts as a denial.
            If Not SilaBranchLicenceRuntime.IsBranchDatabase(_companyConnection) Then Return False
            Dim machine As String = SilaOfflineDesk.MachineHash()
            If String.IsNullOrEmpty(machine) Then Return False
            Dim decision As SilaOfflineLicenceDecision = SilaBranchStartupIdentity.GrantDecision(_database, _onlineRegistry, machine, True)
            If decision Is Nothing OrElse Not decision.Allowed Then Return False
            VelratoBranchLicence.MarkSeen(Nothing, _database, Date.UtcNow)
            Log("BRANCH_GRANT_HONOURED")
            Return True
        Catch ex As Exception
            Log("BRANCH_GRANT_FAILED " & ex.GetType().Name)
            Return False
        End Try
    End Function

    Private Shared Sub CheckCompanyBack()
        ' The flag was set by an earlier probe task. Exiting with code 0 ends the local-copy run.
        If Volatile.Read(_companyBack) = 1 Then
            Log("COMPANY_BACK")
            ExitLoop(0) : Return
        End If
        ' Interlocked.Exchange returns the previous value, so only one probe is ever in flight.
        ' The schedule advances before the task starts; for example, an interval of 0 gives a
        ' probe every second.
        If Date.UtcNow >= _nextReturnProbeUtc AndAlso Interlocked.Exchange(_returnProbeBusy, 1) <> 1 Then
            _nextReturnProbeUtc = Date.UtcNow.AddSeconds(Math.Max(1, ReturnProbeEverySeconds))
            Dim online As String = _onlineCompanyConnection
            Task.Run(Sub()
                         Try
                             ' The reachability result is passed to CountReturnProbe, and the flag
                             ' is set only when it returns True. Finally clears the busy flag even
                             ' after an error.
                             If SilaBranchFallback.CountReturnProbe(SilaBranchFallback.ProbeSql(online, 4) = SilaBranchProbeResult.Reachable) Then Interlocked.Exchange(_companyBack, 1)
                         Catch
                         Finally
                             Interlocked.Exchange(_returnProbeBusy, 0)
                         End Try
                     End Sub)
        End If
    End Sub

    ''' <summary>
    ''' ExitThread ends Application.Run, and RunCompany then returns the stored code. If no context
    ''' exists yet, only the code is stored.
    ''' </summary>
    Private Shared Sub ExitLoop(code As Integer)
        _exitCode = code
        If _context IsNot Nothing Then _context.ExitThread()
    End Sub


    Private Shared Sub StopCompany()
        ' Each shutdown step is isolated so one failure cannot skip the rest. The coordinator
        ' reset is awaited for at most 20 seconds.
        Try : VelratoBranchLocalCopyService.StopService() : Catch : End Try
        Try : VelratoWhatsAppApplicationWorkerHost.Stop() : Catch : End Try
        Try
            SilaRuntimeServiceCoordinator.ResetCompanyScopeAsync().Wait(TimeSpan.FromSeconds(20))
        Catch ex As Exception
            Log("STOP_FAILED " & ex.GetType().Name)
        End Try
        Publish("متوقفة", String.Empty)
    End Sub

    ''' <summary> نوع الترخيص الحالي؛ فارغ إن تعذر تحديده. </summary>
    Friend Shared Function CurrentLicenseKind() As String
        Try
            ' Precedence is Perpetual, then Trial, then Free (by caption prefix), then
            ' Subscription. An unknown kind or any exception gives an empty string. The literals
            ' are matched exactly as written.
            If String.Equals(Convert.ToString(GlobalVariables.ModernLicenseKind), "Perpetual",
                StringComparison.OrdinalIgnoreCase) OrElse
                Not GlobalVariables.IsModernLicense AndAlso
                String.Equals(Convert.ToString(GlobalVariables.ActivateionType), "Full Version",
                StringComparison.OrdinalIgnoreCase) Then
                Return "Perpetual"
            End If
            If String.Equals(Convert.ToString(GlobalVariables.ModernLicenseKind), "Trial",
                StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(Convert.ToString(GlobalVariables.ActivateionType), "Trail Version",
                StringComparison.OrdinalIgnoreCase) Then
                Return "Trial"
            End If
            If SilaActivationRuntime.ActivationStatusCaption(SilaActivationRuntime.CaptureLicenseWork()).StartsWith("فترة مجانية", StringComparison.Ordinal) Then Return "Free"
            If String.Equals(Convert.ToString(GlobalVariables.ActivateionType), "Subscription", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(Convert.ToString(GlobalVariables.ModernLicenseKind), "Subscription", StringComparison.OrdinalIgnoreCase) Then
                Return "Subscription"
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Time of the last periodic status publish, read by OnTick.
    ''' </summary>
    Private Shared _lastStatusUtc As Date

    Private Shared Sub Publish(state As String, detail As String)
        Dim workers As String = String.Empty
        Try
            ' Worker and WhatsApp text are added only when headless, in the running state, and not
            ' in local-copy-only mode.
            If _isHeadless AndAlso state = "تعمل" AndAlso Not _localCopyOnly Then workers = SilaResidentServiceHost.StatusText().Trim() & Environment.NewLine & "WhatsApp: " & _whatsAppState
        Catch
        End Try
        ' In local-copy-only mode a running state with no detail gets a fixed detail, which
        ' depends on whether the local copy is in use.
        If _localCopyOnly AndAlso state = "تعمل" AndAlso String.IsNullOrEmpty(detail) Then detail = If(_onLocalCopy, "نسخة الفرع المحلية فقط؛ الشركة لا تجيب", "نسخة الفرع المحلية فقط")
        Dim companyStatus As New VelratoServiceCompanyStatus With {.Database = _database, .State = state, .Detail = If(detail, String.Empty), .ProcessId = Process.GetCurrentProcess().Id, .UpdatedUtc = Date.UtcNow, .Workers = workers}
        ' The status file is overwritten on each publish. Non-running states are also written to
        ' the log.
        VelratoServicePaths.WriteJson(VelratoServicePaths.CompanyStatusFile(_database), companyStatus)
        If state <> "تعمل" Then Log("STATE " & state & " " & detail)
        ' The heartbeat is sent only when worker text exists and a company connection is set. Its
        ' errors are ignored.
        If workers.Length > 0 AndAlso _companyConnection.Length > 0 Then
            Try : SilaMainDeviceClaimRepository.Heartbeat(_companyConnection, SilaMainDeviceIdentity.Fingerprint, "service", state & Environment.NewLine & workers, Nothing) : Catch : End Try
        End If
    End Sub

    Private Shared Sub Log(line As String)
        ' One log per company key. Before RunCompany sets _database, the key is built from the
        ' initial empty string.
        VelratoServicePaths.WriteLog("company-" & VelratoServicePaths.CompanyKey(_database), line)
    End Sub


    Private Shared Function Describe(ex As Exception) As String
        Return VelratoSqlDiagnostics.Describe(ex)
    End Function

    Private Shared Function HasFlag(args As ReadOnlyCollection(Of String), flag As String) As Boolean
        ' Flags match only as whole arguments, compared case-insensitively.
        Return args.Any(Function(value) String.Equals(value, flag, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function ArgumentValue(args As ReadOnlyCollection(Of String), flag As String) As String
        ' Returns the trimmed item after the first matching flag. The loop stops one item early,
        ' so a flag in last position yields an empty string.
        For index As Integer = 0 To args.Count - 2
            If String.Equals(args(index), flag, StringComparison.OrdinalIgnoreCase) Then Return args(index + 1).Trim()
        Next
        Return String.Empty
    End Function


End Class
