Imports System.Data.SqlClient
Imports System.Threading

''' <summary>
''' محرّك خدمة النسخة المحلية للفرع. يشغّل دورة تحديث فقط عندما يستوجب
''' منطق VelratoBranchRefreshSchedule بدءها.
''' </summary>
Public NotInheritable Class VelratoBranchLocalCopyService
    Private Sub New()
    End Sub

    Private Shared _timer As System.Threading.Timer
    Private Shared _busy As Integer
    Private Shared _demand As Integer
    Private Shared _cancel As CancellationTokenSource
    Private Shared ReadOnly Gate As New Object
    Private Shared _database As String = String.Empty
    Private Shared _companyCs As String = String.Empty
    Private Shared ReadOnly _state As New VelratoBranchRefreshState

    ''' <summary>آخر نتيجة تحديث منفذة في هذه العملية، لظهورها في سجل المزامنة بالشاشة.</summary>
    Public Shared Property LastResult As VelratoBranchRemoteCopyResult
    Private Shared _started As Boolean
    ' زمن أول طلب فوري (UTC) وحالة إعادة المحاولة، لبناء نافذة تمهّل زمنية.
    Private Shared _demandSinceUtc As DateTime?
    Private Shared _demandRetry As Boolean

    Public Shared OutboxStarter As Action(Of String) = AddressOf SilaBranchOutboxHost.StartIfServerPc

    ''' <summary>تحرير جلسات الوصل قبل تحديث النسخة المحلية لتفادي بقاء القاعدة مشغولة.</summary>
    Public Shared PoolReleaser As Action(Of String) = AddressOf SilaBranchOutboxHost.ReleaseSessions

    ''' <summary>جدولة المؤقت. اختبار الخدمة تُعطّلها كي لا تجري دورات فور الإنشاء.</summary>
    Public Shared TimerEnabled As Boolean = True

    ''' <summary>مدة بقاء طلب التزامن الفوري في غير وقته قبل سقوطه بهدوء.</summary>
    Public Shared ReadOnly DemandKeep As TimeSpan = TimeSpan.FromHours(12)

    ''' <summary>
    ''' محمّل ملف تعريف الشركة محليًا. يمكن استبداله في الاختبار لتفادي
    ''' حالة الجهاز المضيف التي يقرؤها VelratoBranchProfileStore.TryLoad.
    ''' </summary>
    Public Shared ProfileLoader As Func(Of String, SilaBranchLocalProfile) = AddressOf VelratoBranchProfileStore.TryLoad

    ''' <summary>فحص وصول الشركة المباشرة باتصال قصير المهلة. يُستبدل في الاختبارات.</summary>
    Public Shared ProbeCompany As Func(Of String, Boolean) = AddressOf CompanyAnswers

    ''' <summary>المنفذ الفعلي للتحديث الكامل. يُستبدل في الاختبارات.</summary>
    Public Shared Runner As Func(Of String, SilaBranchLocalProfile, IProgress(Of String), CancellationToken, VelratoBranchRemoteCopyResult) = Function(cs, profile, progress, token) VelratoBranchRemoteCopy.PullAndRefresh(cs, profile, progress, token)

    ''' <summary>سجل الخدمة.</summary>
    Public Shared Log As Action(Of String) = AddressOf WriteServiceLog

    ''' <summary>
    ''' يبدأ الخدمة لقاعدة الشركة، ولا يعيد إنشاء مؤقته الزمني إن كان قائمًا.
    ''' القاعدة الفارغة تُتجاهل بهدوء.
    ''' </summary>
    Public Shared Sub StartForService(companyDatabase As String, onlineCompanyCs As String)
        Try
            If String.IsNullOrWhiteSpace(companyDatabase) Then Return
            ' Without a company connection string, the service starts only if a cloud device
            ' or an enabled mailbox gives it a source.
            If String.IsNullOrWhiteSpace(onlineCompanyCs) AndAlso VelratoBranchRemoteCopy.CloudDeviceLoader.Invoke(companyDatabase) Is Nothing AndAlso Not ServedByMailbox(companyDatabase) Then Return
            ' Every pass needs the local profile, so there is no point starting without one.
            If ProfileLoader.Invoke(companyDatabase) Is Nothing Then Return
            SilaBranchServerHooks.EnsureComposed(False)
            SyncLock Gate
                _database = companyDatabase.Trim()
                _companyCs = onlineCompanyCs
                ' A new token source is made on each start. A pass takes its token at the
                ' moment it begins, so StopService cancels only passes that were already
                ' running.
                _cancel = New CancellationTokenSource()
                _started = True
                ' Calling Start again updates the database and connection string but keeps the
                ' existing timer.
                If TimerEnabled AndAlso _timer Is Nothing Then
                    ' The first tick comes after 20 seconds, then one every 60 seconds.
                    _timer = New System.Threading.Timer(AddressOf OnTimer, Nothing, 20000, 60000)
                End If
            End SyncLock
            Log("LOCAL_COPY_SERVICE started")
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Local copy service start: " & ex.GetType().Name)
        End Try
    End Sub

    '----------------------------------------------------------------------
    ' هل تخدم الخدمة هذه الشركة عبر البريد، بحسب الملف المحلي.
    '----------------------------------------------------------------------
    Private Shared Function ServedByMailbox(companyDatabase As String) As Boolean
        Try
            Dim profile = ProfileLoader.Invoke(companyDatabase)
            Return profile IsNot Nothing AndAlso SilaBranchMailboxSettings.Enabled(profile.ConnectionString(15))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>إيقاف نظيف عند خروج الخدمة ثم إيقاف مضيف الصادر.</summary>
    Public Shared Sub StopService()
        SyncLock Gate
            If _cancel IsNot Nothing Then
                Try
                    _cancel.Cancel()
                Catch ex As Exception
                End Try
            End If
            If _timer IsNot Nothing Then
                _timer.Dispose()
                _timer = Nothing
            End If
            _started = False
        End SyncLock
        ' Pending demand and the retry window are cleared, so a later start does not inherit
        ' an old request.
        Interlocked.Exchange(_demand, 0)
        _demandSinceUtc = Nothing
        _demandRetry = False
        SilaBranchOutboxHost.Stop()
    End Sub

    ''' <summary>
    ''' هل الخدمة تعمل، لعرض تشغيلها ضمن «حالة الاتصال بالشركة».
    ''' </summary>
    Public Shared ReadOnly Property IsRunning As Boolean
        Get
            SyncLock Gate : Return _started : End SyncLock
        End Get
    End Property

    ''' <summary>حالة التحديث لسجل المزامنة الموحّد.</summary>
    Public Shared ReadOnly Property State As VelratoBranchRefreshState
        Get
            Return _state
        End Get
    End Property

    ''' <summary>
    ''' يطلب تحديثًا فوريًا ويقدّم موعد المؤقت.
    ''' </summary>
    Public Shared Sub RequestRefreshNow()
        ' The flag is set before the timer is moved forward, so the early tick sees it. If
        ' there is no timer, the flag waits for whatever runs RunPass next.
        Interlocked.Exchange(_demand, 1)
        SyncLock Gate
            ' Only the next tick moves to half a second from now; the 60-second period stays.
            If _timer IsNot Nothing Then _timer.Change(500, 60000)
        End SyncLock
    End Sub

    Private Shared Sub OnTimer(stateObject As Object)
        ' The flag is swapped to 1 atomically, so a tick that arrives while a pass is still
        ' running returns at once. Timer callbacks can overlap when a pass runs longer than
        ' the 60-second period, and only one pass may run at a time.
        If Interlocked.Exchange(_busy, 1) = 1 Then Return
        Try
            RunPass(DateTime.UtcNow)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Local copy pass: " & ex.GetType().Name)
        Finally
            Interlocked.Exchange(_busy, 0)
        End Try
    End Sub

    ''' <summary>
    ''' تنفّذ دورة واحدة ثم ترجع.
    ''' </summary>
    Public Shared Function RunPass(nowUtc As DateTime) As SilaBranchRefreshTrigger
        Dim branchDb As String
        Dim companyCs As String
        Dim token As CancellationToken
        SyncLock Gate
            branchDb = _database
            companyCs = _companyCs
            ' A service that was never started runs with a token that cannot be cancelled.
            token = If(_cancel Is Nothing, CancellationToken.None, _cancel.Token)
        End SyncLock
        ' An empty database means the service is not started, so no pass runs.
        If String.IsNullOrEmpty(branchDb) Then Return SilaBranchRefreshTrigger.None
        Dim profile = ProfileLoader.Invoke(branchDb)
        If profile Is Nothing Then Return SilaBranchRefreshTrigger.None
        Dim localCs = profile.ConnectionString(15)

        ' استعادة آخر نجاح من الملف بعد إعادة التشغيل تمنع إعادة التحديث بلا داعٍ.
        If Not _state.LastSuccessUtc.HasValue AndAlso profile.LastRefreshUtc.HasValue Then
            _state.LastSuccessUtc = profile.LastRefreshUtc
        End If

        ' This runs on every pass, but only when the local database is a branch database.
        If SilaBranchLicenceRuntime.IsBranchDatabase(localCs) Then OutboxStarter.Invoke(localCs)

        Dim cloudDevice = VelratoBranchRemoteCopy.CloudDeviceLoader.Invoke(branchDb)
        Dim online As Boolean
        If cloudDevice IsNot Nothing Then
            ' مكتب السحاب: حالة الشركة تُحسَب من ربطه المحفوظ على هذا الجهاز.
            online = VelratoBranchRemoteCopy.CloudAnswers(cloudDevice)
        Else
            ' مسار الاتصالات التقليدية: اتصال قصير المهلة بالشركة المباشرة.
            online = ProbeCompany.Invoke(companyCs)
        End If
        ' WasOffline must be read before NoteCompany updates the state. Otherwise the
        ' offline-to-online change could not be seen, and NoteCompanyBack would not be called.
        Dim waitedOffline = _state.WasOffline
        VelratoBranchRefreshSchedule.NoteCompany(_state, online)
        If online AndAlso waitedOffline Then VelratoBranchOutboxUpload.NoteCompanyBack()

        ' Reading and clearing the flag in one step means a request made after this line stays
        ' set for the next pass.
        Dim demand = Interlocked.Exchange(_demand, 0) = 1
        ' A request taken from the profile counts as a new demand and clears the retry mark,
        ' so its wait window starts again.
        If VelratoBranchRemoteCopy.TakeRefreshRequest(profile) Then
            demand = True
            _demandRetry = False
        End If
        ' The start time is set only for a fresh request, never for a re-armed retry. So
        ' DemandKeep counts from the first request: a request at 08:00 that is still waiting
        ' at 19:59 is re-armed, and at 20:00 it is dropped.
        If demand AndAlso Not _demandRetry Then _demandSinceUtc = nowUtc
        ' The schedule gets local time as well as UTC; everything else in the pass uses UTC.
        Dim trigger = VelratoBranchRefreshSchedule.Decide(_state, nowUtc, nowUtc.ToLocalTime(), OutboxSettled(localCs, profile.Database), online, demand)
        If trigger = SilaBranchRefreshTrigger.None Then Return trigger
        ' إعادة انتظار طلب فوري هي ضجيج خالص، فلا تُسجَّل.
        Dim quietDemandRetry = trigger = SilaBranchRefreshTrigger.OnDemand AndAlso _demandRetry
        If Not quietDemandRetry Then Log("LOCAL_COPY_REFRESH " & trigger.ToString())
        PoolReleaser.Invoke(localCs)
        ' The measured time covers both the direct attempt and any mailbox fallback.
        Dim watch = Stopwatch.StartNew()
        Dim result = Runner.Invoke(companyCs, profile, New LogProgress, token)
        ' مسار البريد عند تعذّر المسار المباشر.
        result = MailboxFallback(result, profile, localCs, companyCs, cloudDevice IsNot Nothing, token)
        ' The attempt is recorded with the result after the fallback, not with the direct
        ' result.
        VelratoBranchRefreshSchedule.NoteAttempt(_state, result.Status, DateTime.UtcNow, watch.Elapsed)
        LastResult = result
        ' طلب فوري معلّق بانتظار الجلسات أو الوثائق يبقى حيًّا حتى تنقضي DemandKeep.
        If trigger = SilaBranchRefreshTrigger.OnDemand Then
            ' Only a waiting result with an open-sessions, unknown-sessions or
            ' pending-documents code keeps the request alive. Any other outcome, or an expired
            ' window, ends it.
            If String.Equals(result.Status, "waiting", StringComparison.Ordinal) AndAlso
               (result.Code = SilaBranchSeedCode.SessionsOpen OrElse result.Code = SilaBranchSeedCode.SessionsUnknown OrElse result.Code = SilaBranchSeedCode.PendingDocuments) AndAlso
               _demandSinceUtc.HasValue AndAlso nowUtc - _demandSinceUtc.Value < DemandKeep Then
                ' The flag is set again so the next tick retries the request without a new
                ' call to RequestRefreshNow.
                Interlocked.Exchange(_demand, 1)
                _demandRetry = True
            Else
                _demandSinceUtc = Nothing
                _demandRetry = False
            End If
        End If
        ' A quiet retry that is still waiting writes nothing, so a long wait does not log a
        ' result every minute.
        If Not (quietDemandRetry AndAlso String.Equals(result.Status, "waiting", StringComparison.Ordinal)) Then _
            Log("LOCAL_COPY_RESULT " & result.Status & " " & result.Detail)
        Return trigger
    End Function

    ''' <summary>
    ''' يلجأ إلى محرّك البريد عند تعذّر المسار المباشر، وبشرط تفعيل البريد
    ''' لهذه النسخة المحلية.
    ''' </summary>
    Private Shared Function MailboxFallback(direct As VelratoBranchRemoteCopyResult, profile As SilaBranchLocalProfile, localCs As String, companyCs As String, hasCloudDevice As Boolean, token As CancellationToken) As VelratoBranchRemoteCopyResult
        Try
            ' With no company connection string and no cloud device, the direct path has no
            ' source, so the mailbox is the only route.
            Dim serverPassThrough = String.IsNullOrWhiteSpace(companyCs) AndAlso Not hasCloudDevice
            ' The unreachable case is matched only by status "failed" together with this exact
            ' line, compared ordinally. Any change to that wording stops the mailbox fallback
            ' here.
            Dim companyUnreachable = direct IsNot Nothing AndAlso String.Equals(direct.Status, "failed", StringComparison.Ordinal) AndAlso String.Equals(direct.Line, "تعذر الوصول إلى الشركة الآن؛ يُعاد التحديث تلقائيًا حين يعود الاتصال.", StringComparison.Ordinal)
            If Not serverPassThrough AndAlso Not companyUnreachable Then Return direct
            If Not SilaBranchMailboxSettings.Enabled(localCs) Then Return direct
            Dim mailbox = SilaBranchMailboxTransport.Run(profile, localCs, True, New LogProgress, token)
            If mailbox Is Nothing Then Return direct
            Select Case mailbox.Status
                ' These statuses mean the mailbox could not act, so the direct result is kept
                ' as is.
                Case "off", "not_provisioned", "unreachable"
                    Return direct
                Case "refreshed"
                    Return New VelratoBranchRemoteCopyResult With {.Status = "done", .Code = SilaBranchSeedCode.Ok, .Line = mailbox.Line, .Detail = "mailbox refreshed"}
                Case Else
                    Dim waitCode = mailbox.WaitCode
                    ' A "sent" mailbox run with a Failed wait code is treated as pending
                    ' documents. It becomes "waiting", which lets an on-demand request re-arm
                    ' instead of ending.
                    If waitCode = SilaBranchSeedCode.Failed AndAlso String.Equals(mailbox.Status, "sent", StringComparison.Ordinal) Then
                        waitCode = SilaBranchSeedCode.PendingDocuments
                    End If
                    If waitCode = SilaBranchSeedCode.SessionsOpen OrElse waitCode = SilaBranchSeedCode.SessionsUnknown OrElse waitCode = SilaBranchSeedCode.PendingDocuments Then
                        Return New VelratoBranchRemoteCopyResult With {.Status = "waiting", .Code = waitCode, .Line = mailbox.Line, .Detail = "mailbox " & mailbox.Status & " " & mailbox.Detail}
                    End If
                    ' Any other mailbox status becomes "failed" with no code set.
                    Return New VelratoBranchRemoteCopyResult With {.Status = "failed", .Line = mailbox.Line, .Detail = "mailbox " & mailbox.Status & " " & mailbox.Detail}
            End Select
        Catch ex As OperationCanceledException
            Return direct
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("VELRATO_LOCAL_COPY_MAILBOX " & ex.GetType().Name)
            Return direct
        End Try
    End Function

    ''' <summary>
    ''' لا يُعدّ التحديث آمنًا إلا بعد استقرار وصولات الفرع. إن لم تكن القاعدة
    ''' المحلية موجودة بعد فلا شيء يُخشى عليه.
    ''' </summary>
    Private Shared Function OutboxSettled(localCs As String, localDatabase As String) As Boolean
        Try
            Using master = New SqlConnection(SilaBranchSeedService.MasterConnection(localCs))
                master.Open()
                ' When the lookup returns Nothing, the local database does not exist yet, so a
                ' refresh has nothing to overwrite.
                If SilaBranchSeedService.Scalar(master, "SELECT DB_ID(@d)", "@d", localDatabase) Is Nothing Then Return True
            End Using
            Dim safety = SilaBranchSeedService.ReadRefreshSafety(localCs)
            ' A missing safety record counts as unsettled and holds the refresh back.
            Return safety IsNot Nothing AndAlso safety.Safe
        Catch ex As SqlClient.SqlException
            Return False
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' اتصال قصير المهلة بلا تجميع للتحقق من وصول الشركة.
    ''' </summary>
    Private Shared Function CompanyAnswers(companyCs As String) As Boolean
        Try
            ' The 4-second connect timeout and the unpooled connection make each probe open a
            ' fresh connection that fails fast. Together with the command timeout, a probe
            ' waits about 8 seconds at most.
            Dim builder = New SqlConnectionStringBuilder(companyCs) With {
                .ConnectTimeout = 4,
                .Pooling = False}
            Using c = New SqlConnection(builder.ConnectionString)
                c.Open()
                Using command = New SqlCommand("SELECT 1", c) With {.CommandTimeout = 4}
                    command.ExecuteScalar()
                End Using
            End Using
            Return True
        Catch ex As SqlException
            Return False
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    Private Shared Sub WriteServiceLog(line As String)
        Try
            ' This reads the field outside the lock; before any start it is empty.
            Dim database As String = _database
            VelratoServicePaths.WriteLog("company-" & VelratoServicePaths.CompanyKey(database), line)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(line)
        End Try
    End Sub

    ''' <summary>
    ''' إعدادات اتصال الخدمة على النسخة المحلية: خادم الملف المحلي وبيانات
    ''' دخوله، وباقي الإعدادات من إعدادات الشركة.
    ''' </summary>
    Public Shared Function LocalServiceConfig(companyDatabase As String, onlineConfig As VelratoServiceConnectionConfig, Optional ByRef localProfile As SilaBranchLocalProfile = Nothing) As VelratoServiceConnectionConfig
        Try
            Dim profile = ProfileLoader.Invoke(companyDatabase)
            ' The result is Nothing whenever there is no local profile or no online
            ' configuration.
            If profile Is Nothing OrElse onlineConfig Is Nothing Then Return Nothing
            localProfile = profile
            Dim builder = New SqlClient.SqlConnectionStringBuilder(profile.ConnectionString(15))
            Return New VelratoServiceConnectionConfig With {
            .ServerName = builder.DataSource,
            .UserName = If(builder.IntegratedSecurity, String.Empty, builder.UserID),
            .Password = If(builder.IntegratedSecurity, String.Empty, builder.Password),
            .RegistryDatabase = onlineConfig.RegistryDatabase,
            .SharingPath = onlineConfig.SharingPath,
            .DefaultCompany = onlineConfig.DefaultCompany,
            .ConfiguredBy = onlineConfig.ConfiguredBy
        }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' ترحيل مفتاح الفرع القديم إلى مخزن الجهاز. يرجع «none» إن لم يوجد
    ''' ملف محلي، و«failed» عند الخطأ.
    ''' </summary>
    Public Shared Function MigrateForCurrentUser(companyDatabase As String) As String
        Try
            Dim profile = ProfileLoader.Invoke(companyDatabase)
            If profile Is Nothing Then Return "none"
            VelratoBranchLicence.MigrateLegacy(companyDatabase)
            Return VelratoBranchMachineStore.EnsureMigrated(SilaBranchOutboxHost.StoreKeyFor(profile.ConnectionString(15)))
        Catch ex As Exception
            Return "failed"
        End Try
    End Function

    ''' <summary>
    ''' تحديث فوري من الشاشة: يُنفَّذ مباشرة إن كان للمستخدم صلاحية sysadmin
    ''' على الخادم، وإلا يُطلب من الخدمة.
    ''' </summary>
    Public Shared Function RefreshNow(branchConnectionString As String, progress As IProgress(Of String), token As CancellationToken) As VelratoBranchRemoteCopyResult
        Dim result As New VelratoBranchRemoteCopyResult With {.Status = "failed", .Line = "لم يكتمل تحديث النسخة المحلية، وبقيت بيانات الفرع كما كانت. تُعاد المحاولة تلقائيًا."}
        Try
            Dim branchDatabase = New SqlClient.SqlConnectionStringBuilder(branchConnectionString).InitialCatalog
            Dim profile = ProfileLoader.Invoke(branchDatabase)
            ' If the direct load finds nothing, every profile is searched for one whose
            ' Database matches, ignoring case.
            If profile Is Nothing Then profile = VelratoBranchProfileStore.ListAll().FirstOrDefault(Function(p) String.Equals(p.Database, branchDatabase, StringComparison.OrdinalIgnoreCase))
            If profile Is Nothing Then
                result.Line = "هذا الجهاز لا يحمل نسخة محلية لهذه الشركة."
                Return result
            End If
            Dim cloudDevice = VelratoBranchRemoteCopy.CloudDeviceLoader.Invoke(profile.CompanyDatabase)
            Dim companyLink As SilaBranchCompanyLinkData = Nothing
            If cloudDevice Is Nothing AndAlso
                Not VelratoBranchOutboxUpload.TryReadLink(VelratoBranchOutboxUpload.StoreFolderFor(branchConnectionString), companyLink) Then
                result.Line = "ربط الشركة غير محفوظ. اضبطه من «ربط الشركة» ثم أعد المحاولة."
                Return result
            End If
            ' A user without sysadmin rights cannot refresh here, so the request is handed to
            ' the service.
            If Not VelratoBranchRemoteCopy.IsSysadmin(VelratoBranchRemoteCopy.MaintenanceConnection(profile)) Then
                If Not VelratoBranchRemoteCopy.ServiceServes(profile) Then
                    result.Line = "تعذر تحديث بيانات الشركة على هذا الجهاز: «خدمات سيلا» لا تعمل لهذه الشركة. اطلب من فني سيلا تشغيلها ثم اضغط «مزامنة»."
                    result.Detail = "BRANCH_REFRESH_NOW no-service"
                    Return result
                End If
                ' If the request cannot be placed, the default failed result is returned with
                ' its default line.
                If VelratoBranchRemoteCopy.RequestRefreshByService(profile) Then
                    result.Status = "waiting"
                    result.Line = "طُلب تحديث النسخة المحلية، وتقوم به «خدمات سيلا» في الخلفية خلال دقيقة."
                    result.Detail = "BRANCH_REFRESH_NOW requested-service"
                End If
                Return result
            End If
            SilaBranchServerHooks.EnsureComposed(False)
            ' A cloud device gets an empty company connection string; otherwise the saved
            ' company link supplies it.
            Return VelratoBranchRemoteCopy.PullAndRefresh(If(cloudDevice IsNot Nothing, String.Empty, VelratoBranchOutboxUpload.CompanyConnectionString(companyLink)), profile, progress, token)
        Catch ex As Exception
            result.Detail = "BRANCH_REFRESH_NOW " & ex.GetType().Name
            Return result
        End Try
    End Function

    Private NotInheritable Class LogProgress
        Implements IProgress(Of String)
        Private _last As String = String.Empty
        Public Sub Report(value As String) Implements IProgress(Of String).Report
            ' Percentage updates and repeated lines are dropped, so the log holds one line per
            ' distinct step.
            If value Is Nothing OrElse value.Contains("%") OrElse value = _last Then Return
            _last = value
            Log("LOCAL_COPY_STEP " & value)
        End Sub
    End Class

End Class

''' <summary>
''' عناوين حالة النسخ المحلية للفروع.
''' </summary>
Friend NotInheritable Class VelratoBranchOfflineStatusLine
    Private Sub New()
    End Sub

    ''' <summary>يُعرض حين لا توجد نسخة محلية لأي فرع.</summary>
    Public Const NoneLine As String = "لم تُجهَّز نسخة محلية لأي فرع بعد"

    ''' <summary>يُعرض قبل القراءة الأولى.</summary>
    Public Const LoadingLine As String = "جارٍ قراءة حالة النسخ المحلية..."

    ''' <summary>يُعرض حين يتعذر الاتصال بالشركة.</summary>
    Public Const UnknownLine As String = "تُعرض الفروع التي لها نسخة محلية بعد الاتصال بالشركة."

    ''' <summary>العنوان بحسب عدد الفروع التي لها نسخة محلية.</summary>
    Public Shared Function CountLine(count As Integer) As String
        ' Zero or a negative count shows the no-copies line.
        If count <= 0 Then Return NoneLine
        ' The invariant culture keeps the digits and format the same on every machine.
        Return "الفروع التي لها نسخة محلية: " & count.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' يقرأ سجل النسخ المحلية من قاعدة الشركة باتصال قصير المهلة بلا تجميع.
    ''' غياب الجدول يعني أنه لا نسخ محلية.
    ''' </summary>
    Public Shared Function Read(companyCs As String) As String
        If String.IsNullOrWhiteSpace(companyCs) Then Return UnknownLine
        Try
            ' A 3-second unpooled connection keeps a status read from hanging when the company
            ' server is down.
            Dim builder = New SqlClient.SqlConnectionStringBuilder(companyCs) With {.ConnectTimeout = 3, .Pooling = False}
            Return CountLine(VelratoBranchLocalCopyRegistry.ReadAll(builder.ConnectionString).Count)
        Catch ex As SqlClient.SqlException When ex.Number = 208
            Return NoneLine
        Catch ex As Exception
            Return UnknownLine
        End Try
    End Function

    ''' <summary>
    ''' قراءة في الخلفية كي لا تتعطل الواجهة.
    ''' </summary>
    Public Shared Function ReadAsync(companyCs As String) As Threading.Tasks.Task(Of String)
        Return Threading.Tasks.Task.Run(Function() Read(companyCs))
    End Function
End Class
