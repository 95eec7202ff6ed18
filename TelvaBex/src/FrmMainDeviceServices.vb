' Drives a form that shows which device is the main device for the open company, lists every
' company on the SQL server, and lets an administrator take over the main role, repair this
' device, install the web server, or edit background job settings. A refresh runs on show, on each
' timer tick, on F5, and after every action. In a refresh, CaptureState gathers the claim, backup
' schedule, job settings, service state, local status files and a cached company registry into a
' Snapshot on a worker thread. Bind then writes that Snapshot into the controls on the UI thread.
' The _busy flag keeps refreshes from overlapping, and _jobsDirty stops a refresh from overwriting
' job edits that have not been saved.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmMainDeviceServices
#Region "State"
    ''' <summary>
    ''' Set for the whole of RefreshAllAsync; a refresh requested while another runs returns at once
    ''' instead of queueing, so timer ticks never stack up.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Connection string of the open company, captured once on Load. Empty means no company is
    ''' open: CaptureState then skips every company read, and the company actions return early.
    ''' </summary>
    Private _companyConnection As String = String.Empty
    ''' <summary>
    ''' Copy of the backup folder from the last bound snapshot, so the open-folder button opens
    ''' exactly the path that was displayed.
    ''' </summary>
    Private _backupFolder As String = String.Empty
    ''' <summary>
    ''' Shared by every instance of the form and guarded by RegistryGate together with _registryKey
    ''' and _registryReadUtc; holds the last successful registry read.
    ''' </summary>
    Private Shared _registryRows As List(Of RegistryCompany)
    ''' <summary>
    ''' Caps the TOP clause of the registry query, so at most 60 companies are listed and at most 60
    ''' claim reads run per registry refresh.
    ''' </summary>
    Private Const MaxRegistryCompanies As Integer = 60
    ''' <summary>
    ''' Set by any user change to a job switch or job cell, and cleared only after a save attempt.
    ''' While it is set, BindJobs leaves the check boxes and grid untouched, and SaveStatus sees it
    ''' through the delegate installed on Load.
    ''' </summary>
    Private _jobsDirty As Boolean
    ''' <summary>
    ''' True while the web server download or install runs. Bind reads it, so a timer refresh during
    ''' the install does not re-enable the button.
    ''' </summary>
    Private _webServerBusy As Boolean
    ''' <summary>
    ''' True while RepairAndStartAsync runs. Bind reads it to keep MakeMainButton disabled, and
    ''' RepairAndStartAsync uses it to reject a second run.
    ''' </summary>
    Private _repairBusy As Boolean
    ''' <summary>
    ''' Whether the last bound claim belongs to this device's fingerprint; MakeMainButton_Click uses
    ''' it to choose between repair and takeover.
    ''' </summary>
    Private _ownedHere As Boolean
    ''' <summary>
    ''' Tooltip for MakeMainButton when this device does not own the claim.
    ''' </summary>
    Private Const MainTakeoverHint As String = "اجعل هذا الجهاز هو الجهاز الرئيسي للشركة المفتوحة (يتنحى الجهاز الحالي خلال نصف دقيقة)"
    ''' <summary>
    ''' Tooltip for MakeMainButton when this device already owns the claim and the button runs the
    ''' repair.
    ''' </summary>
    Private Const MainRepairHint As String = "يفحص هذا الجهاز الرئيسي ويصلح ما يستطيع سيلا إصلاحه بنفسه ثم يشغّله: اتصال قاعدة البيانات وصلاحيات «خدمات سيلا» وحساب ربط سيلا ويب، وتثبيت الخدمة أو تحديثها أو تشغيلها، وتشغيل سيلا ويب ثم يتأكد أن كل شيء جاهز (يطلب إذن المسؤول مرة واحدة إن لزم، ويسأل قبل إعادة تشغيل SQL Server)"

    ''' <summary>
    ''' Lock for the three shared registry cache fields. The SQL work itself runs outside the lock,
    ''' so two concurrent callers may both query, and the later one's result is the one stored.
    ''' </summary>
    Private Shared ReadOnly RegistryGate As New Object()
    ''' <summary>
    ''' Time of the last stored registry read. Setting it to MinValue makes the 30-second age test
    ''' fail, so the next call goes back to the server.
    ''' </summary>
    Private Shared _registryReadUtc As Date = Date.MinValue
    ''' <summary>
    ''' Server name and registry database joined by "|". A cached list is reused only when this key
    ''' matches, so switching server or directory database forces a fresh read.
    ''' </summary>
    Private Shared _registryKey As String = String.Empty

    ''' <summary>
    ''' True when TelvaBexModule.User converts to a blank string or to "0". It is re-read on every
    ''' access, and the management buttons and job editing all test it.
    ''' </summary>
    Private Shared ReadOnly Property CanManage As Boolean
        Get
            Dim user As String = Convert.ToString(TelvaBexModule.User)
            Return String.IsNullOrWhiteSpace(user) OrElse user = "0"
        End Get
    End Property

    ''' <summary>
    ''' Unsaved-change tracking is hooked up first. The connection string is taken only when OBJ and
    ''' its SQLconn exist and name a database; any exception leaves it empty. The timer started here
    ''' is stopped in FormClosed, and the first refresh comes from Shown.
    ''' </summary>
    Private Sub FrmMainDeviceServices_Load(sender As Object, e As EventArgs) Handles Me.Load
        SaveStatus.ExternalUnsavedChanges = Function() _jobsDirty
        Try
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing _
               AndAlso Not String.IsNullOrWhiteSpace(TelvaBexModule.OBJ.SQLconn.Database) Then
                _companyConnection = TelvaBexModule.OBJ.SQLconn.ConnectionString
            End If
        Catch
        End Try
        ThisDeviceValue.Text = SilaMainDeviceIdentity.MachineName
        RefreshTimer.Start()
    End Sub

    ''' <summary>
    ''' F5 goes through RefreshButton.PerformClick so the shortcut runs the same handler as the
    ''' button; returning True stops further processing of that key.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.F5 Then
            RefreshButton.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Plain data built on a worker thread by CaptureState and read only by Bind and BindJobs on
    ''' the UI thread, so no control is touched off the UI thread. Companies holds anonymous objects
    ''' with Company, State, Detail and Updated, which CompaniesGrid binds by property name.
    ''' </summary>
    Private NotInheritable Class Snapshot
        Public Claim As SilaMainDeviceClaimSnapshot
        Public Schedule As SilaBackupSchedule
        Public ServiceState As VelratoServiceInstaller.ServiceState
        Public Companies As New List(Of Object)
        Public BackupFolder As String = String.Empty
        Public Problem As String = String.Empty
        Public WebServerVersion As String = String.Empty
        Public JobsReady As Boolean
        Public JobsOn As Boolean
        Public DeskSlimmingOn As Boolean
        Public WorkerAlive As Boolean
        Public WorkerStatus As String = String.Empty
        Public Kinds As New List(Of VelratoServiceJobKindRow)
        ''' <summary>
        ''' Left as Nothing when job settings are not ready; BindJobs substitutes an empty
        ''' case-insensitive dictionary.
        ''' </summary>
        Public Depths As Dictionary(Of String, Integer)
    End Class

    ''' <summary>
    ''' One dbo.COMPANY row, plus the claim read from that company's own database, or Problem text
    ''' when that read threw.
    ''' </summary>
    Private NotInheritable Class RegistryCompany
        Public Name As String = String.Empty
        Public Database As String = String.Empty
        Public Claim As SilaMainDeviceClaimSnapshot
        Public Problem As String = String.Empty
    End Class

    ''' <summary>
    ''' Runs on a worker thread. Each source sits in its own Try, so one failure leaves the others
    ''' intact. Only the claim and schedule failure is surfaced, through Problem; the other failures
    ''' keep their defaults.
    ''' </summary>
    Private Shared Function CaptureState(companyConnection As String) As Snapshot
        Dim data As New Snapshot With {.ServiceState = VelratoServiceInstaller.QueryState()}
        ' With no company open, Claim and Schedule stay Nothing and the job fields stay false or
        ' empty.
        If companyConnection.Length > 0 Then
            Try
                ' Claim and schedule share one Try: if the claim read throws, the schedule is not
                ' read, and Problem carries the message that Bind puts in StatusLabel.
                data.Claim = SilaMainDeviceClaimRepository.Read(companyConnection)
                data.Schedule = SilaScheduledBackupRunner.ReadSchedule(companyConnection)
            Catch ex As Exception
                data.Problem = ex.Message
            End Try
            Try
                ' The job settings are read only when the repository reports Ready. Otherwise
                ' JobsReady stays false, which shows "—" for the worker and locks the jobs page.
                data.JobsReady = VelratoServiceJobRepository.Ready(companyConnection)
                If data.JobsReady Then
                    data.JobsOn = VelratoServiceJobRepository.JobsSwitchOn(companyConnection)
                    data.DeskSlimmingOn = VelratoServiceJobRepository.DeskSlimmingOn(companyConnection)
                    data.Kinds = VelratoServiceJobRepository.ReadKinds(companyConnection)
                    data.Depths = VelratoServiceJobRepository.QueueDepth(companyConnection)
                    data.WorkerAlive = VelratoServiceJobRepository.IsWorkerAlive(companyConnection)
                    data.WorkerStatus = VelratoServiceJobRepository.WorkerStatusLine(companyConnection)
                End If
            Catch
            End Try
        End If
        Try
            ' The backup folder is resolved against the application startup path. A failure leaves
            ' it empty, which disables the open-folder button in Bind.
            data.BackupFolder = VelratoServiceConnectionConfig.Load().BackupFolder(Application.StartupPath)
        Catch
        End Try
        Try
            ' When Locate returns Nothing, the version stays empty and Bind shows the
            ' not-installed message.
            Dim web As SilaWebServerInstall = SilaWebLocalServer.Locate()
            If web IsNot Nothing Then data.WebServerVersion = web.Version
        Catch
        End Try

        ' The local status files are read on every refresh, while the registry rows may come from
        ' the 30-second cache.
        Dim statuses = ReadServiceStatuses()
        Dim registryRows = ReadRegistryCompanies()
        ' Nothing from the registry (online mode, no server name, or any failure) falls back to
        ' listing only the companies that have local status files. Such a row's Detail uses the
        ' first line of Workers when Detail is blank.
        If registryRows Is Nothing Then
            For Each status As VelratoServiceCompanyStatus In statuses.Values
                data.Companies.Add(New With {.Company = status.Database, .State = status.State,
                                             .Detail = If(String.IsNullOrWhiteSpace(status.Detail),
                                                          FirstLine(status.Workers), status.Detail),
                                             .Updated = status.UpdatedUtc.ToLocalTime.ToString("yyyy/MM/dd HH:mm")})
            Next
        Else
            ' Otherwise each registry row is merged with its status file, if one exists, by
            ' database name.
            data.Companies.AddRange(registryRows.Select(Function(row) CompanyRow(row, statuses)))
        End If
        Return data
    End Function

    ''' <summary>يُسقط السجل المخزن مؤقتًا فيُجلب حالة جديدة من السيرفر — بعد اختيار سيرفر SQL آخر.</summary>
    Friend Shared Sub ForgetRegistry()
        SyncLock RegistryGate
            _registryReadUtc = Date.MinValue
        End SyncLock
    End Sub

    ''' <summary>
    ''' يقرأ سجل الشركات على سيرفر SQL المتصل، مع ذاكرة مؤقتة 30 ثانية، ثم يضمّ
    ''' إليه جهازها الرئيسي المخزّن في قاعدة كل شركة. يعيد Nothing إن تعذر
    ''' الاتصال، فتُستخدم المجلدات المحلية كاحتياطي.
    ''' </summary>
    Private Shared Function ReadRegistryCompanies() As List(Of RegistryCompany)
        Try
            ' Returns Nothing before any SQL work when the cloud runtime is online or no server
            ' name is saved, which sends CaptureState to the local-file fallback.
            If SilaCloudRuntime.IsOnline OrElse String.IsNullOrWhiteSpace(My.Settings.server_name) Then Return Nothing
            ' Connection settings come from the saved user settings; the registry database
            ' defaults to "A_TelvaBex" when Company_db is blank.
            Dim config As New VelratoServiceConnectionConfig With {
                .ServerName = My.Settings.server_name,
                .UserName = My.Settings.name_sa,
                .Password = My.Settings.pas_sa,
                .RegistryDatabase = If(String.IsNullOrWhiteSpace(My.Settings.Company_db), "A_TelvaBex", My.Settings.Company_db),
                .AccessPort = Convert.ToString(My.Settings.AccessPort)}
            ' Example: server "SRV1" with a blank Company_db gives the key "SRV1|A_TelvaBex";
            ' changing either part misses the cache.
            Dim key As String = config.ServerName & "|" & config.RegistryDatabase
            SyncLock RegistryGate
                ' A cache hit needs stored rows, the same key, and an age under 30 seconds. For
                ' example, rows read at 10:00:00 are reused until just before 10:00:30 and
                ' re-queried from then on, so most timer ticks reuse them.
                If _registryRows IsNot Nothing AndAlso key = _registryKey AndAlso
                   Date.UtcNow - _registryReadUtc < TimeSpan.FromSeconds(30) Then
                    Return _registryRows
                End If
            End SyncLock

            Dim rows As New List(Of RegistryCompany)
            Using c As New SqlConnection(config.RegistryConnectionString())
                c.Open()
                ' The TOP value is a constant formatted with the invariant culture. Ordering by
                ' COMPANY keeps the grid order stable between reads.
                Using cmd As New SqlCommand("SELECT TOP(" & MaxRegistryCompanies.ToString(System.Globalization.CultureInfo.InvariantCulture) & ") COMPANY, databasename FROM dbo.COMPANY ORDER BY COMPANY", c)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim database As String = Convert.ToString(r("databasename")).Trim()
                            ' Rows with a blank database name are dropped, since no company
                            ' connection can be built for them. A blank COMPANY name is kept, and
                            ' CompanyRow then shows the database name instead.
                            If database.Length = 0 Then Continue While
                            rows.Add(New RegistryCompany() With {.Name = Convert.ToString(r("COMPANY")).Trim(), .Database = database})
                        End While
                    End Using
                End Using
            End Using

            ' جهاز كل شركة صفٌّ واحد: نجلبه باتصال منفصل قصير لكل شركة.
            ' قاعدة شركة غير سليمة لا تكسر سطر السجلّ: تُسجَّل «غير متاحة» فيه.
            For Each row As RegistryCompany In rows
                Try
                    ' Each company's claim is read over a connection string built for that
                    ' company's database.
                    row.Claim = SilaMainDeviceClaimRepository.Read(config.CompanyConnectionString(row.Database))
                Catch ex As Exception
                    row.Problem = "تعذر فتح قاعدة الشركة: " & VelratoSqlDiagnostics.Describe(ex)
                End Try
            Next
            ' The cache is stored only after every claim read has finished. An exception earlier
            ' lands in the outer Catch, which returns Nothing and leaves the previous cache as it
            ' was.
            SyncLock RegistryGate
                _registryRows = rows
                _registryKey = key
                _registryReadUtc = Date.UtcNow
            End SyncLock
            Return rows
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Scans the status folder for company-*.json files, keyed case-insensitively by database so
    ''' keys match registry names whatever their case. When two files name the same database, the
    ''' later one wins. A missing folder gives an empty result, and an error mid-scan returns
    ''' whatever was collected up to that point.
    ''' </summary>
    Private Shared Function ReadServiceStatuses() As Dictionary(Of String, VelratoServiceCompanyStatus)
        Dim result As New Dictionary(Of String, VelratoServiceCompanyStatus)(StringComparer.OrdinalIgnoreCase)
        Try
            If IO.Directory.Exists(VelratoServicePaths.StatusFolder) Then
                For Each file As String In IO.Directory.GetFiles(VelratoServicePaths.StatusFolder, "company-*.json")
                    Dim status As VelratoServiceCompanyStatus = VelratoServicePaths.ReadJson(Of VelratoServiceCompanyStatus)(file)
                    If status IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(status.Database) Then
                        result(status.Database) = status
                    End If
                Next
            End If
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Chooses State in priority order: the registry read problem, then a missing claim or unready
    ''' table, then no owner, and finally the owner's name with a running, stopped, or
    ''' stopped-over-a-day suffix. Details are joined with " | ". For example, a row with a problem
    ''' and a status file gives Detail "problem | service line".
    ''' </summary>
    Private Shared Function CompanyRow(row As RegistryCompany, statuses As Dictionary(Of String, VelratoServiceCompanyStatus)) As Object
        Dim claim As SilaMainDeviceClaimSnapshot = row.Claim
        Dim state As String
        Dim details As New List(Of String)
        Dim updated As String = String.Empty
        If row.Problem.Length > 0 Then
            state = "غير متاحة"
            details.Add(row.Problem)
        ElseIf claim Is Nothing OrElse Not claim.TableReady Then
            state = "غير محدثة"
            details.Add("افتح الشركة مرة على هذا الجهاز لتحديثها.")
        ElseIf Not SilaMainDeviceClaimPolicy.HasOwner(claim) Then
            state = "لا يوجد جهاز رئيسي"
            details.Add("اضغط «اجعله الرئيسي» على الجهاز الذي يجب أن يخدم هذه الشركة.")
        Else
            ' Liveness is judged against the database server's clock carried in the claim, not
            ' this machine's clock, so local clock drift does not change the suffix.
            Dim now As Date = claim.DatabaseUtcNow
            state = If(SilaMainDeviceClaimPolicy.IsOwnedBy(claim, SilaMainDeviceIdentity.Fingerprint),
                       "هذا الجهاز (" & claim.MachineName & ")", claim.MachineName) &
               If(SilaMainDeviceClaimPolicy.IsAlive(claim, now), " — يعمل",
                  If(SilaMainDeviceClaimPolicy.IsDropped(claim, now), " — متوقف أكثر من يوم", " — متوقف"))
            ' Host mode "service" is matched case-insensitively; any other value is reported as
            ' the open program.
            details.Add(If(String.Equals(claim.HostMode, "service", StringComparison.OrdinalIgnoreCase),
                           "عبر خدمات سيلا", "البرنامج المفتوح"))
            If Not String.IsNullOrWhiteSpace(claim.TakeoverRequestedBy) Then
                details.Add("طلب نقل إلى جهاز آخر قيد التنفيذ")
            End If
            ' Updated stays empty unless the row reached this final branch and the claim has a
            ' heartbeat.
            If claim.LastHeartbeatUtc.HasValue Then updated = claim.LastHeartbeatUtc.Value.ToLocalTime.ToString("yyyy/MM/dd HH:mm")
        End If
        Dim item As VelratoServiceCompanyStatus = Nothing
        ' The status-file line is appended in every branch, including when the claim read failed.
        If statuses.TryGetValue(row.Database, item) Then
            details.Add("عملية الخدمة: " & item.State & If(String.IsNullOrWhiteSpace(item.Detail), "", " — " & item.Detail))
        End If
        ' The Company column falls back to the database name when the registry name is blank.
        Return New With {.Company = If(row.Name.Length > 0, row.Name, row.Database), .State = state,
                         .Detail = String.Join(" | ", details), .Updated = updated}
    End Function

    ''' <summary>
    ''' Returns the first non-empty line. CR and LF are both separators with empties removed, so "a"
    ''' CR LF CR LF "b" gives "a"; Nothing or whitespace gives an empty string.
    ''' </summary>
    Private Shared Function FirstLine(text As String) As String
        If String.IsNullOrWhiteSpace(text) Then Return String.Empty
        Dim parts As String() = text.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Return If(parts.Length = 0, String.Empty, parts(0))
    End Function

    ''' <summary>
    ''' Runs on the UI thread inside SaveStatus.BeginLoading, so control changes made while binding
    ''' are not counted as edits, and ReportLoaded follows once the scope closes. BindJobs runs
    ''' last, still inside that scope.
    ''' </summary>
    Private Sub Bind(data As Snapshot)
        Using SaveStatus.BeginLoading()
        Dim machine As String = SilaMainDeviceIdentity.Fingerprint
        ThisDeviceValue.Text = SilaMainDeviceIdentity.MachineName

        Dim claim As SilaMainDeviceClaimSnapshot = data.Claim
        ' With no claim, the local UTC time stands in; with a claim, the database clock is used,
        ' as in CompanyRow.
        Dim now As Date = If(claim Is Nothing, Date.UtcNow, claim.DatabaseUtcNow)
        ' Worked out once and reused for the main-device label, the button's mode and enabled
        ' rule, ConfigureButton's visibility, and _ownedHere.
        Dim owned As Boolean = SilaMainDeviceClaimPolicy.IsOwnedBy(claim, machine)
        ' The branches follow the same order as CompanyRow, with an extra first case for when no
        ' company is open.
        If _companyConnection.Length = 0 Then
            MainDeviceValue.Text = "لا توجد شركة مفتوحة"
        ElseIf claim Is Nothing OrElse Not claim.TableReady Then
            MainDeviceValue.Text = "غير جاهز (افتح الشركة مرة لتحديثها)"
        ElseIf Not SilaMainDeviceClaimPolicy.HasOwner(claim) Then
            MainDeviceValue.Text = "لا يوجد جهاز رئيسي"
        Else
            MainDeviceValue.Text = (If(owned, "هذا الجهاز (" & claim.MachineName & ")", claim.MachineName)) &
               If(SilaMainDeviceClaimPolicy.IsAlive(claim, now), " — يعمل",
                  If(SilaMainDeviceClaimPolicy.IsDropped(claim, now), " — متوقف أكثر من يوم", " — متوقف"))
        End If

        HostModeValue.Text = If(claim Is Nothing OrElse Not SilaMainDeviceClaimPolicy.HasOwner(claim), "—",
            If(String.Equals(claim.HostMode, "service", StringComparison.OrdinalIgnoreCase),
               "خدمات سيلا (يعمل والبرنامج مغلق)", "البرنامج المفتوح (يتوقف بإغلاقه)"))
        HeartbeatValue.Text = If(claim Is Nothing OrElse claim.LastHeartbeatUtc Is Nothing, "—",
            claim.LastHeartbeatUtc.Value.ToLocalTime.ToString("yyyy/MM/dd HH:mm:ss"))

        ServiceStateValue.Text = VelratoServiceInstaller.StateCaption(data.ServiceState)
        LicenseValue.Text = LicenseCaption(If(claim Is Nothing, String.Empty, claim.LicenseKind))
        CompaniesGrid.DataSource = data.Companies
        ' The workers JSON from the claim is shown only when the claim says the service is alive
        ' and the JSON is present; otherwise the in-process host's status text is shown.
        If claim IsNot Nothing AndAlso SilaMainDeviceClaimPolicy.IsServiceAlive(claim, now) AndAlso
           Not String.IsNullOrWhiteSpace(claim.WorkersJson) Then
            WorkersMemo.Text = claim.WorkersJson
        Else
            WorkersMemo.Text = SilaResidentServiceHost.StatusText()
        End If
        Try
            ' Lines from the supervisor status file are appended: its power line, and its state
            ' when that begins with the same failure prefix the form uses in its own messages. Any
            ' read error leaves the memo as it was.
            Dim supervisor As VelratoServiceSupervisorStatus = VelratoServicePaths.ReadJson(Of VelratoServiceSupervisorStatus)(VelratoServicePaths.SupervisorStatusFile)
            If supervisor IsNot Nothing Then
                Dim extra As New List(Of String)
                If Not String.IsNullOrWhiteSpace(supervisor.PowerLine) Then extra.Add(supervisor.PowerLine)
                If supervisor.State.StartsWith("تعذر", StringComparison.Ordinal) Then extra.Add("خدمات سيلا: " & supervisor.State)
                If extra.Count > 0 Then WorkersMemo.Text = WorkersMemo.Text & Environment.NewLine & String.Join(Environment.NewLine, extra)
            End If
        Catch
        End Try

        LastBackupValue.Text = If(claim Is Nothing OrElse claim.LastBackupUtc Is Nothing, "لا توجد نسخة تلقائية بعد",
            claim.LastBackupUtc.Value.ToLocalTime.ToString("yyyy/MM/dd HH:mm"))
        ' When the claim carries no backup state, BackupHint explains why no backup has run yet.
        BackupStateValue.Text = If(claim Is Nothing OrElse String.IsNullOrWhiteSpace(claim.LastBackupState),
                                   BackupHint(data, claim), claim.LastBackupState)
        ' The schedule fields are written only when a schedule was read; otherwise they keep
        ' whatever text they already had.
        If data.Schedule IsNot Nothing Then
            ' The backslash escapes the colon in the custom time format, so a daily time of 2:30
            ' shows as "02:30".
            DailyValue.Text = If(data.Schedule.Stopped, "موقوف من الإعدادات", data.Schedule.DailyTime.ToString("hh\:mm"))
            ' Zero hours means daily backups only; for example, 6 shows as "6" followed by the
            ' hours word.
            IntervalValue.Text = If(data.Schedule.IntervalHours = 0, "لا (اليومية فقط)", data.Schedule.IntervalHours & " ساعات")
            KeepValue.Text = data.Schedule.KeepDays & " أيام + آخر نسخة من كل شهر"
            SecondPathValue.Text = If(String.IsNullOrWhiteSpace(data.Schedule.SecondPath), "غير محدد", data.Schedule.SecondPath)
        End If
        _backupFolder = data.BackupFolder
        BackupFolderValue.Text = data.BackupFolder
        WebServerValue.Text = If(String.IsNullOrWhiteSpace(data.WebServerVersion),
                                 "غير مثبت على هذا الجهاز — اضغط «خادم سيلا ويب» لتنزيله وتثبيته",
                                 "مثبت (الإصدار " & data.WebServerVersion & ") — «خادم سيلا ويب» يحدّثه إذا صدر أحدث")

        ' The busy flags are tested here because timer refreshes keep calling Bind during long
        ' operations, which would otherwise re-enable the buttons mid-run.
        WebServerButton.Enabled = CanManage AndAlso Not _webServerBusy
        _ownedHere = owned
        MakeMainButton.Text = If(owned, "إصلاح وتشغيل", "اجعله الرئيسي")
        MakeMainButton.ToolTip = If(owned, MainRepairHint, MainTakeoverHint)
        ' On the owner device the button repairs and needs only an open company; elsewhere it
        ' requests a takeover and needs a claim whose table is ready.
        MakeMainButton.Enabled = CanManage AndAlso Not _repairBusy AndAlso
                         If(owned, _companyConnection.Length > 0, claim IsNot Nothing AndAlso claim.TableReady)
        ' The server-connection button is hidden on the owner device and shown to everyone else,
        ' but it is enabled only for administrators.
        ConfigureButton.Visible = Not owned
        ConfigureButton.Enabled = CanManage
        OpenFolderButton.Enabled = data.BackupFolder.Length > 0 AndAlso IO.Directory.Exists(data.BackupFolder)

        ' Status priority: the company read problem, then the prompt to open a company, then the
        ' claim policy's own state text. A note for non-administrators is appended after.
        StatusLabel.Text = If(data.Problem.Length > 0, "تعذر قراءة الشركة: " & data.Problem,
            If(claim Is Nothing, "افتح شركة لعرض جهازها الرئيسي. حالة خدمات سيلا على هذا الجهاز: " & ServiceStateValue.Text & ".",
               SilaMainDeviceClaimPolicy.StateText(claim, now, machine)))
        If Not CanManage Then StatusLabel.Text &= " تغيير الجهاز الرئيسي وتثبيت الخدمة للمسؤول فقط."
        BindJobs(data)
        End Using
        SaveStatus.ReportLoaded()
    End Sub
#End Region

#Region "Jobs"
    Private _bindingJobs As Boolean
    Private _jobsSwitchSaved As Boolean

    ''' <summary>
    ''' Editing needs an administrator, an open company, and a job schema that the repository
    ''' reported as ready.
    ''' </summary>
    Private ReadOnly Property JobsEditable(data As Snapshot) As Boolean
        Get
            Return CanManage AndAlso _companyConnection.Length > 0 AndAlso data.JobsReady
        End Get
    End Property

    ''' <summary>
    ''' _jobsSwitchSaved comes from the saved data, not from the check box, so Run Now needs the
    ''' switch to be on in the database. When edits are pending, the grid rebuild is skipped, but
    ''' the enabled states are still recomputed.
    ''' </summary>
    Private Sub BindJobs(data As Snapshot)
        Dim editable As Boolean = JobsEditable(data)
        _jobsSwitchSaved = data.JobsReady AndAlso data.JobsOn
        WorkerStateValue.Text = If(Not data.JobsReady, "—", If(data.WorkerAlive, "يعمل", "متوقف") &
            If(String.IsNullOrWhiteSpace(data.WorkerStatus), "", " — " & data.WorkerStatus))
        If Not _jobsDirty Then
            ' _bindingJobs stops the CheckedChanged events raised by these assignments from
            ' marking the page dirty; Finally clears it even if building the rows throws.
            _bindingJobs = True
            Try
                ServiceJobsCheck.Checked = data.JobsOn
                DeskSlimmingCheck.Checked = data.DeskSlimmingOn
                Dim rows As New List(Of JobRow)
                Dim depths As Dictionary(Of String, Integer) = If(data.Depths, New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase))
                For Each row As VelratoServiceJobKindRow In If(data.Kinds, New List(Of VelratoServiceJobKindRow))
                    Dim pending As Integer
                    ' A kind missing from the queue-depth dictionary leaves pending at 0.
                    depths.TryGetValue(row.Kind, pending)
                    rows.Add(New JobRow With {
                        .Kind = row.Kind,
                        .KindCaption = VelratoServiceJobKinds.ArabicCaption(row.Kind),
                        .Enabled = row.Enabled,
                        .IntervalText = If(row.IntervalMinutes.HasValue, row.IntervalMinutes.Value.ToString(Globalization.CultureInfo.InvariantCulture), String.Empty),
                        .AllowedHours = If(row.AllowedHourFrom.HasValue AndAlso row.AllowedHourTo.HasValue,
                                           "من " & row.AllowedHourFrom.Value.ToString(Globalization.CultureInfo.InvariantCulture) &
                                           " إلى " & row.AllowedHourTo.Value.ToString(Globalization.CultureInfo.InvariantCulture), "أي وقت"),
                        .LastRunText = If(row.LastRunUtc Is Nothing, "—", row.LastRunUtc.Value.ToLocalTime.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)),
                        .Result = row.LastResult,
                        .Pending = pending})
                Next
                JobsGrid.DataSource = rows
            Finally
                _bindingJobs = False
            End Try
        End If

        ServiceJobsCheck.Enabled = editable
        DeskSlimmingCheck.Enabled = editable
        JobsView.OptionsBehavior.Editable = editable
        JobsView.OptionsBehavior.ReadOnly = Not editable
        SaveJobsButton.Enabled = editable
        ' «تشغيل الآن»: هذه التي تخصّ الشركة كلها فقط، ولا بعد تعديلٍ لم يُحفظ.
        RunJobNowButton.Enabled = editable AndAlso CompanyWideFocusedJob()
        ' The explanation overrides the status label only while the jobs tab is selected, so the
        ' other tabs keep Bind's status.
        If Not editable AndAlso Pages.SelectedTabPage Is JobsTab Then
            StatusLabel.Text = If(Not CanManage, "تغيير الإعداد للمسؤول فقط.",
                                  If(_companyConnection.Length = 0, "افتح شركة أولًا.",
                                     "المعالجة غير مهيأة لهذه الشركة؛ افتح الشركة مرة لتحديثها."))
        End If
    End Sub

    ''' <summary>
    ''' A fixed list of five kind strings compared exactly and case-sensitively; every other kind is
    ''' treated as a per-item kind that this form will not run.
    ''' </summary>
    Private Shared Function IsCompanyWideJob(kind As String) As Boolean
        Return kind = "stock.rebuild.all" OrElse kind = "reminders.sync" OrElse
               kind = "ai.daily_briefing" OrElse kind = "ai.schedules" OrElse
               kind = "webserver.update"
    End Function

    ''' <summary>هل الصف المحدّد نوع يخص الشركة كلها ومفعّل، وكل إعداد المعالجة محفوظ؟</summary>
    Private Function CompanyWideFocusedJob() As Boolean
        ' The focused row reflects grid edits, but any unsaved edit also sets _jobsDirty, which
        ' makes this return False.
        Dim row As JobRow = TryCast(JobsView.GetFocusedRow(), JobRow)
        Return row IsNot Nothing AndAlso IsCompanyWideJob(row.Kind) AndAlso
               row.Enabled AndAlso _jobsSwitchSaved AndAlso Not _jobsDirty
    End Function

    ''' <summary>تغيير مفتاح إعدادي يُبقي الشاشة في وضع الإدخال حتى الحفظ أو التحديث.</summary>
    Private Sub JobsSwitch_CheckedChanged(sender As Object, e As EventArgs) Handles ServiceJobsCheck.CheckedChanged, DeskSlimmingCheck.CheckedChanged
        ' Ignored while binding, and while the switch is disabled because editing is not allowed.
        If _bindingJobs OrElse Not ServiceJobsCheck.Enabled Then Return
        _jobsDirty = True
    End Sub

    ''' <summary>تغيير خلية جدول الأنواع يُبقي الشاشة في وضع الإدخال حتى الحفظ أو التحديث.</summary>
    Private Sub JobsView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles JobsView.CellValueChanged
        ' Ignored while binding and when the view is not editable, so only real user edits mark
        ' the page dirty.
        If _bindingJobs OrElse Not JobsView.OptionsBehavior.Editable Then Return
        _jobsDirty = True
    End Sub

    ''' <summary>
    ''' SaveJobsButton.Enabled stands in for the editable state, since BindJobs sets both from the
    ''' same value.
    ''' </summary>
    Private Sub JobsView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles JobsView.FocusedRowChanged
        RunJobNowButton.Enabled = SaveJobsButton.Enabled AndAlso CompanyWideFocusedJob()
    End Sub

    ''' <summary>
    ''' Three outcomes: Nothing for blank input, -1 for text that is not an integer or lies outside
    ''' 1..1440, otherwise the minutes. For example, " 30 " gives 30, "0" and "1441" give -1, and
    ''' "abc" gives -1. TryParse uses the current culture.
    ''' </summary>
    Private Shared Function ParseJobInterval(text As String) As Integer?
        Dim value As String = If(text, String.Empty).Trim()
        If value.Length = 0 Then Return Nothing
        Dim minutes As Integer
        If Not Integer.TryParse(value, minutes) OrElse minutes < 1 OrElse minutes > 1440 Then
            Return -1
        End If
        Return minutes
    End Function

    ''' <summary>
    ''' Matching is case-insensitive through ToLowerInvariant; Nothing is treated as empty, and any
    ''' unknown kind gets the not-yet-confirmed caption.
    ''' </summary>
    Private Shared Function LicenseCaption(kind As String) As String
        Select Case (If(kind, String.Empty)).ToLowerInvariant()
            Case "perpetual" : Return "تفعيل دائم — نسخ تلقائي"
            Case "subscription" : Return "اشتراك — نسخ تلقائي"
            Case "trial" : Return "نسخة تجريبية — بلا نسخ تلقائي"
            Case "free" : Return "فترة مجانية — بلا نسخ تلقائي"
            Case Else : Return "لم يتأكد بعد"
        End Select
    End Function

    ''' <summary>
    ''' Checked in order: service not installed, then a license kind the policy does not allow to
    ''' back up, and otherwise waiting for the next scheduled time.
    ''' </summary>
    Private Shared Function BackupHint(data As Snapshot, claim As SilaMainDeviceClaimSnapshot) As String
        If data.ServiceState = VelratoServiceInstaller.ServiceState.NotInstalled Then Return "يعمل النسخ التلقائي من خدمة سيلا؛ ثبّت الخدمة على الجهاز الرئيسي."
        If claim IsNot Nothing AndAlso Not SilaMainDeviceClaimPolicy.BackupAllowed(claim.LicenseKind) _
            Then Return "ينتظر تأكيد ترخيص دائم أو اشتراك."
        Return "بانتظار الموعد التالي."
    End Function

    ''' <summary>
    ''' يعرض سؤال نعم/لا على سلسلة الواجهة وينتظر الرد؛ إن أُغلقت النافذة يُعد الرد «لا».
    ''' </summary>
    Private Function AskOnUi(text As String, caption As String) As Boolean
        ' The question is posted to the UI thread with BeginInvoke, and the calling thread then
        ' blocks on Result until it is answered. It is called from the repair run on a worker
        ' thread; a call made on the UI thread would wait for a dialog that could never be shown.
        Dim done As New Threading.Tasks.TaskCompletionSource(Of Boolean)()
        BeginInvoke(New MethodInvoker(Sub()
            Try
                done.SetResult(XtraMessageBox.Show(Me, text, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes)
            Catch ex As ObjectDisposedException
                Try
                    done.SetResult(False)
                Catch
                End Try
            End Try
        End Sub))
        Return done.Task.Result
    End Function

    ''' <summary>
    ''' JobsGrid binds these by property name. Enabled and IntervalText are the cells the user
    ''' edits, and they are read back on save.
    ''' </summary>
    Private Class JobRow
        Public Property Kind As String = String.Empty
        Public Property KindCaption As String = String.Empty
        Public Property Enabled As Boolean
        Public Property IntervalText As String = String.Empty
        Public Property AllowedHours As String = String.Empty
        Public Property LastRunText As String = String.Empty
        Public Property Result As String = String.Empty
        Public Property Pending As Integer
    End Class

    ''' <summary>
    ''' The editable values of one row, copied on the UI thread so the save task never reads the
    ''' grid.
    ''' </summary>
    Private Class SilaServiceJobSave
        Public Kind As String = String.Empty
        Public Enabled As Boolean
        Public IntervalMinutes As Integer?
    End Class

#End Region

    ''' <summary>
    ''' Returns silently when the folder is missing; the path is quoted so that spaces survive as a
    ''' single argument.
    ''' </summary>
    Private Sub OpenFolderButton_Click(sender As Object, e As EventArgs) Handles OpenFolderButton.Click
        If _backupFolder.Length = 0 OrElse Not IO.Directory.Exists(_backupFolder) Then Return
        Process.Start(New ProcessStartInfo("explorer.exe", """" & _backupFolder & """") With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Only a plain Escape counts, and VelratoEscClose decides whether the form should close.
    ''' </summary>
    Private Sub FrmMainDeviceServices_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The timer is stopped so no Tick arrives after close; RefreshAllAsync also tests IsDisposed
    ''' after its await.
    ''' </summary>
    Private Sub FrmMainDeviceServices_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        RefreshTimer.Stop()
    End Sub

    Private Async Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Await RefreshAllAsync()
    End Sub

    ''' <summary>
    ''' The connection string is copied to a local before Task.Run so the worker never reads the
    ''' form's field. IsDisposed is tested again after the await, because the form may close while
    ''' the snapshot is built. For an administrator with an open company, auto-repair is started
    ''' without being awaited, using a registry connection built on the UI thread.
    ''' </summary>
    Private Async Function RefreshAllAsync() As Task
        If _busy OrElse IsDisposed Then Return
        _busy = True
        Try
            Dim companyConnection As String = _companyConnection
            Dim data As Snapshot = Await Task.Run(Function() CaptureState(companyConnection))
            If IsDisposed Then Return
            Bind(data)
            If CanManage AndAlso companyConnection.Length > 0 Then
                Dim registryConnection As String = SilaMainDeviceAutoRepair.BuildRegistryConnection()
                Task.Run(Function() SilaMainDeviceAutoRepair.MaybeRunNow(companyConnection, registryConnection))
            End If
        Catch ex As Exception
            ' Any failure, including one from Bind, ends up in the status label through the
            ' diagnostics helper; Finally always releases _busy.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMainDeviceServices.RefreshAllAsync", "تعذر قراءة الحالة: " & ex.Message)
        Finally
            _busy = False
        End Try
    End Function

    ''' <summary>
    ''' Every row is validated before anything is written: the first bad interval shows a message
    ''' and aborts with nothing saved. The switches are saved first and then each kind. One failed
    ''' SaveKind sets the result to False, but the loop goes on so the remaining kinds are still
    ''' attempted.
    ''' </summary>
    Private Async Sub SaveJobsButton_Click(sender As Object, e As EventArgs) Handles SaveJobsButton.Click
        If Not CanManage OrElse _companyConnection.Length = 0 Then Return
        Dim rows As List(Of JobRow) = TryCast(JobsGrid.DataSource, List(Of JobRow))
        If rows Is Nothing Then Return
        Dim saves As New List(Of SilaServiceJobSave)
        For Each row As JobRow In rows
            Dim interval As Integer? = ParseJobInterval(row.IntervalText)
            If interval.HasValue AndAlso interval.Value < 0 Then
                XtraMessageBox.Show(Me, "الفاصل لـ«" & row.KindCaption & "» يجب أن يكون عدد دقائق بين 1 و1440، أو فراغًا (تشغيل بالطلب فقط).", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            saves.Add(New SilaServiceJobSave With {.Kind = row.Kind, .Enabled = row.Enabled, .IntervalMinutes = interval})
        Next
        Dim companyConnection As String = _companyConnection
        ' Val reads the leading number of the user text, so "12" gives 12 and a blank user gives
        ' 0.
        Dim userId As Long = CLng(Val(Convert.ToString(TelvaBexModule.User)))
        Dim jobsOn As Boolean = ServiceJobsCheck.Checked
        Dim deskSlimming As Boolean = DeskSlimmingCheck.Checked
        StatusLabel.Text = "يُحفظ إعداد المعالجة…"
        Dim operation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
        Dim saved As Boolean = Await Task.Run(Function()
                                                  Dim allSaved As Boolean = VelratoServiceJobRepository.SaveSwitches(companyConnection, jobsOn, deskSlimming, userId)
                                                  For Each save As SilaServiceJobSave In saves
                                                      ' Once allSaved is False it stays False, whatever
                                                      ' the later SaveKind calls return.
                                                      allSaved = If(Not VelratoServiceJobRepository.SaveKind(companyConnection, save.Kind, save.Enabled, save.IntervalMinutes, userId), False, allSaved)
                                                  Next
                                                  Return allSaved
                                              End Function)
        ' The client cache and the dirty flag are cleared whether or not the save succeeded, so
        ' the refresh that follows reloads the grid from the database.
        VelratoServiceJobClient.ForgetCache()
        _jobsDirty = False
        If saved Then
            SaveStatus.ReportSaved(operation, "تم الحفظ")
            StatusLabel.Text = "حُفظ إعداد المعالجة."
        Else
            XtraMessageBox.Show(Me, "لم يُحفظ إعداد المعالجة بالكامل؛ افتح الشركة مرة على الجهاز الرئيسي لتحديثها ثم أعد المحاولة.", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Await RefreshAllAsync()
    End Sub

    ''' <summary>
    ''' The checks are repeated at click time and give distinct messages for a per-item kind and for
    ''' unsaved or disabled settings. A job id greater than 0 is treated as success.
    ''' </summary>
    Private Async Sub RunJobNowButton_Click(sender As Object, e As EventArgs) Handles RunJobNowButton.Click
        If Not CanManage OrElse _companyConnection.Length = 0 Then Return
        Dim row As JobRow = TryCast(JobsView.GetFocusedRow(), JobRow)
        If row Is Nothing Then Return
        If Not IsCompanyWideJob(row.Kind) Then
            StatusLabel.Text = "«تشغيل الآن» للأنواع التي تخص الشركة كلها؛ أنواع الصنف الواحد تُشغَّل من شاشتها."
            Return
        End If
        If Not CompanyWideFocusedJob() Then
            StatusLabel.Text = "فعّل «تنفيذ المعالجة الثقيلة على الجهاز الرئيسي» وهذا النوع ثم اضغط «حفظ» قبل «تشغيل الآن»."
            Return
        End If
        Dim companyConnection As String = _companyConnection
        Dim userId As Long = CLng(Val(Convert.ToString(TelvaBexModule.User)))
        Dim kind As String = row.Kind
        Dim caption As String = row.KindCaption
        StatusLabel.Text = "تُرسل مهمة «" & caption & "» إلى طابور الجهاز الرئيسي…"
        Dim jobId As Long = Await Task.Run(Function() VelratoServiceJobRepository.Enqueue(companyConnection, kind, String.Empty, Nothing, 1, userId, SilaMainDeviceIdentity.MachineName))
        StatusLabel.Text = If(jobId > 0, "أُرسلت مهمة «" & caption & "» إلى الطابور (رقم " & jobId.ToString(Globalization.CultureInfo.InvariantCulture) & ").",
                              "تعذر إرسال المهمة إلى الطابور؛ أعد المحاولة أو نفّذها من شاشتها.")
        Await RefreshAllAsync()
    End Sub

    Private Async Sub MakeMainButton_Click(sender As Object, e As EventArgs) Handles MakeMainButton.Click
        If Not CanManage OrElse _companyConnection.Length = 0 Then Return
        ' On the owner device the button means repair; everywhere else it asks for confirmation
        ' and then requests a takeover.
        If _ownedHere Then
            Await RepairAndStartAsync()
            Return
        End If
        If XtraMessageBox.Show(Me, "سيصبح هذا الجهاز هو الجهاز الرئيسي للشركة المفتوحة، وتنتقل إليه خدمات سيلا ويب والمتجر والنسخ الاحتياطي." & vbCrLf & "يتنحى الجهاز الحالي خلال نصف دقيقة. متابعة؟", "الجهاز الرئيسي", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim companyConnection As String = _companyConnection
        Try
            ' The button is disabled for the request; the refresh at the end recomputes it through
            ' Bind.
            MakeMainButton.Enabled = False
            StatusLabel.Text = "تم إرسال الطلب؛ بانتظار تنحي الجهاز الحالي…"
            ' The takeover request runs on a worker thread with this device's fingerprint.
            Await Task.Run(Sub() SilaMainDeviceClaimRepository.RequestTakeover(companyConnection, SilaMainDeviceIdentity.Fingerprint))
            ' The main-server flag is saved and mirrored into the module only after
            ' RequestTakeover returns; if it throws, the Catch skips all of these lines.
            My.Settings.IsMainServer = True
            My.Settings.Save()
            TelvaBexModule.IsMainServer = True
            ' When the Windows service is not installed, the in-process resident host is told to
            ' retry at once.
            If VelratoServiceInstaller.QueryState() = VelratoServiceInstaller.ServiceState.NotInstalled Then
                SilaResidentServiceHost.RetryNow()
            End If
            StatusLabel.Text = "تم الطلب. يصبح هذا الجهاز رئيسيًا خلال دقيقة (أو فور تنحي الجهاز الحالي)."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMainDeviceServices.MakeMainButton_Click", "تعذر الطلب: " & ex.Message)
        End Try
        ' The registry cache is cleared even after a failure, so the company list shows the claim
        ' as it now stands.
        ForgetRegistry()
        Await RefreshAllAsync()
    End Sub

    Private Async Sub WebServerButton_Click(sender As Object, e As EventArgs) Handles WebServerButton.Click
        ' Runs only for an administrator, when no install is already in progress, and after the
        ' user confirms.
        If Not CanManage OrElse _webServerBusy OrElse XtraMessageBox.Show(Me, "سينزّل خادم سيلا ويب من الإنترنت (حوالي 330 ميغابايت)، ويتحقق من بصمته، ثم يثبّته أو يحدّثه على هذا الجهاز." & vbCrLf & "يطلب ويندوز إذن المسؤول للتثبيت فقط؛ وإن كان الخادم مثبتًا بآخر إصدار فلا ينزّل شيئًا. متابعة؟", "خادم سيلا ويب", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        _webServerBusy = True
        WebServerButton.Enabled = False
        ' Progress lines come from the worker and are posted to the UI thread.
        ' InvalidOperationException is swallowed for the case where the window handle is already
        ' gone.
        Dim progress As Action(Of String) = Sub(line As String)
                                                If Not IsDisposed Then
                                                    Try
                                                        BeginInvoke(New MethodInvoker(Sub() StatusLabel.Text = line))
                                                    Catch ex As InvalidOperationException
                                                    End Try
                                                End If
                                            End Sub
        Dim result As SilaWebProvisionResult = Nothing
        Try
            ' An exception becomes a failed result, so success and failure both reach the status
            ' label and the event log the same way.
            result = Await Task.Run(Function() VelratoWebServerDownloader.DownloadAndInstall(progress))
        Catch ex As Exception
            result = New SilaWebProvisionResult(False, "تعذر تثبيت خادم سيلا ويب: " & ex.Message)
        Finally
            _webServerBusy = False
        End Try
        If IsDisposed Then Return
        StatusLabel.Text = result.Message
        VelratoWebEvents.Add("خادم سيلا ويب: " & result.Message)
        Await RefreshAllAsync()
    End Sub

    ''' <summary>
    ''' After the modal dialog closes, the status shows the current saved server and directory
    ''' whatever the dialog's outcome. The registry cache is cleared because the server may have
    ''' changed.
    ''' </summary>
    Private Async Sub ConfigureButton_Click(sender As Object, e As EventArgs) Handles ConfigureButton.Click
        If Not CanManage Then Return
        Using dialog As New FrmConnectServer()
            dialog.StartPosition = FormStartPosition.CenterParent
            dialog.ShowDialog(Me)
        End Using
        StatusLabel.Text = "خادم SQL الحالي: " & My.Settings.server_name & " — دليل الشركات: " & My.Settings.Company_db & "."
        ForgetRegistry()
        Await RefreshAllAsync()
    End Sub

    ''' <summary>
    ''' The two question callbacks are invoked by the repair run on its worker thread and reach the
    ''' user through AskOnUi. Every step of the report is logged to the web events, and the summary
    ''' is shown in the status label.
    ''' </summary>
    Private Async Function RepairAndStartAsync() As Task
        If _repairBusy Then Return
        If _companyConnection.Length = 0 Then
            StatusLabel.Text = "افتح شركة أولًا ثم اضغط «إصلاح وتشغيل»."
            Return
        End If
        _repairBusy = True
        MakeMainButton.Enabled = False
        StatusLabel.Text = "يفحص سيلا هذا الجهاز ويصلح ما يلزم ثم يشغّل خدماته…"
        ' The host is built on the UI thread from the company connection, the company name and the
        ' registry connection.
        Dim host As New SilaMainDeviceRepairHost(_companyConnection, Convert.ToString(TelvaBexModule.SysCompanyName), SilaMainDeviceAutoRepair.BuildRegistryConnection())
        Dim questions As New SilaMainDeviceRepairQuestions With {
            .RestartSql = Function(sessions As Integer) AskOnUi("سيُعاد تشغيل SQL Server لحظات؛ أغلق سيلا على الأجهزة الأخرى." & vbCrLf &
                                                               If(sessions > 0, "يوجد الآن " & sessions.ToString() & " جلسة عمل متصلة بالخادم.", "لا جلسات عمل أخرى متصلة الآن.") &
                                                               vbCrLf & "متابعة؟", "إصلاح وتشغيل"),
            .MoveService = Function(otherServer As String) AskOnUi("«خدمات سيلا» مضبوطة الآن على خادم SQL آخر («" & otherServer & "»)." & vbCrLf &
                                                                  "هل تنقلها إلى الخادم الذي يعمل عليه هذا البرنامج («" & Convert.ToString(My.Settings.server_name) & "»)؟", "إصلاح وتشغيل")}
        Dim progress As Action(Of String) = Sub(line As String)
                                                If Not IsDisposed Then
                                                    Try
                                                        BeginInvoke(New MethodInvoker(Sub() StatusLabel.Text = line))
                                                    Catch ex As InvalidOperationException
                                                    End Try
                                                End If
                                            End Sub
        Dim report As VelratoWebRepairReport = Nothing
        Try
            report = Await Task.Run(Function() SilaMainDeviceRepair.Run(host, questions, progress, Threading.CancellationToken.None))
        Catch ex As Exception
            ' An exception becomes a failed report, so logging and the summary below run for both
            ' outcomes.
            report = New VelratoWebRepairReport With {.Ok = False, .Summary = "توقف «إصلاح وتشغيل»: " & ex.Message}
        Finally
            _repairBusy = False
        End Try
        If IsDisposed Then Return
        For Each repairStep As VelratoWebRepairStep In report.Steps
            VelratoWebEvents.Add("إصلاح وتشغيل: " & repairStep.Line)
        Next
        StatusLabel.Text = report.Summary & " " & report.SummaryLine()
        ForgetRegistry()
        Await RefreshAllAsync()
    End Function

    ''' <summary>
    ''' The first refresh runs once the form is visible, so the window appears while the state is
    ''' still loading.
    ''' </summary>
    Private Async Sub FrmMainDeviceServices_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Await RefreshAllAsync()
    End Sub

    ''' <summary>
    ''' Ticks that arrive while a refresh runs are dropped by _busy.
    ''' </summary>
    Private Async Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        Await RefreshAllAsync()
    End Sub

    ''' <summary>
    ''' The resource string holds SVG markup; it is encoded as UTF-8 and parsed from a memory
    ''' stream.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Sets a tab page's name, caption, padding and an 18-pixel icon loaded from the resources.
    ''' </summary>
    Private Shared Sub ConfigurePage(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal name As String, ByVal caption As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New System.Windows.Forms.Padding(4)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' The height is 38 plus the sum of the row heights; for example, rows {30, 30, 40} give 138.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String, ByVal rows() As Integer)
        group.Name = name
        group.Text = caption
        group.Dock = System.Windows.Forms.DockStyle.Top
        group.Height = 38 + System.Linq.Enumerable.Sum(rows)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Four columns form two caption/value pairs: the captions take a fixed 120 pixels and the
    ''' value columns share the rest 50/50. Each entry of rows adds one fixed-height row.
    ''' </summary>
    Private Shared Sub ConfigurePairs(ByVal grid As System.Windows.Forms.TableLayoutPanel, ByVal name As String, ByVal rows() As Integer)
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        grid.ColumnCount = 4
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        grid.RowCount = rows.Length
        For Each row As Integer In rows
            grid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, row))
        Next
    End Sub

    ''' <summary>
    ''' The pair index picks the columns: pair 0 uses columns 0 and 1, and pair 1 uses 2 and 3. With
    ''' pairSpan 2 the editor spans 3 columns, from its value column to the last one. The editor is
    ''' made read-only and left out of the tab order.
    ''' </summary>
    Private Shared Sub PlaceValue(ByVal grid As System.Windows.Forms.TableLayoutPanel, ByVal caption As String, ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String, ByVal pair As Integer, ByVal row As Integer, Optional ByVal pairSpan As Integer = 1)
        Dim label As New DevExpress.XtraEditors.LabelControl()
        label.Name = name & "Caption"
        label.Text = caption
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        grid.Controls.Add(label, pair * 2, row)
        grid.Controls.Add(editor, pair * 2 + 1, row)
        If pairSpan > 1 Then
            grid.SetColumnSpan(editor, pairSpan * 2 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Sets a note label to fill its cell with word wrap, vertical centering and small padding.
    ''' </summary>
    Private Shared Sub ConfigureNote(ByVal note As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        note.Name = name
        note.Text = text
        note.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        note.Dock = System.Windows.Forms.DockStyle.Fill
        note.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        note.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        note.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        note.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Places a control in column 0 spanning all four columns of a pairs grid.
    ''' </summary>
    Private Shared Sub PlaceWide(ByVal grid As System.Windows.Forms.TableLayoutPanel, ByVal control As System.Windows.Forms.Control, ByVal row As Integer)
        grid.Controls.Add(control, 0, row)
        grid.SetColumnSpan(control, 4)
    End Sub

    ''' <summary>
    ''' Grids start read-only; BindJobs later makes JobsView editable when editing is allowed.
    ''' </summary>
    Private Shared Sub ConfigureGrid(ByVal grid As DevExpress.XtraGrid.GridControl, ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal gridName As String, ByVal viewName As String)
        grid.Name = gridName
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsCustomization.AllowGroup = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
    End Sub

    ''' <summary>
    ''' MinWidth is the smaller of width and 90; for example, width 60 gives 60 and width 150 gives
    ''' 90.
    ''' </summary>
    Private Shared Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal name As String, ByVal field As String, ByVal caption As String, ByVal index As Integer, ByVal width As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = Math.Min(width, 90)
    End Sub

    ''' <summary>
    ''' Centers and wraps the view's header and row text, and then each column present at call time;
    ''' columns added later are not covered.
    ''' </summary>
    Private Shared Sub CenterGrid(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            Next
        Next
    End Sub

    ''' <summary>
    ''' Buttons get a fixed height of 41 pixels, small side margins, and a 20-pixel icon placed to
    ''' the right of the text.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub
End Class
