' Moves a branch server onto its company server in background passes. PassIfDue throttles and
' serialises RunPass, then calls MoveServiceIfNeeded, and stops once both succeed for the same
' store key. RunPass works through these steps in order: send the outbox until the safety check
' passes, return books, register the local copy with the company, and save the branch profile.
' PcPass is the branch-PC side: once a usable registry entry exists, it writes the company server
' into the connection settings. Every outside call goes through a public shared delegate field,
' and Made publishes each outcome's status line to CurrentLine.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' شغّال الانتقال الخلفي للفروع القديمة: كل عشر دقائق على الأكثر يتقدّم
''' كل فرع شوطًا، والنسخة لا تُسجَّل في الشركة إلا بعد وصول كل ما أُنجز
''' في الفرع إليها (نجاح حراس السلامة كاملًا). عقله هو
''' <see cref="RunPass"/> بأبدال قابلة للحقن.
''' </summary>
Public NotInheritable Class VelratoBranchMigration

    ''' <summary>سطر الحالة خلال الانتظار الطبيعي.</summary>
    Public Const WaitingLine As String = "نسخة الفرع تُجهَّز في الشركة بعد أن يصل إليها كل ما أُنجز في الفرع. بعدها يربط الفني كل جهاز بخادم الشركة من «إعدادات الاتصال» مرة واحدة."

    ''' <summary>سطر انتظار الفني حين توقف الانتقال عند تهيئة الاتصال.</summary>
    Public Const NeedsTechnicianLine As String = "لإكمال انتقال الفرع: يربط الفني هذا الجهاز بخادم الشركة من «إعدادات الاتصال» مرة واحدة، ثم يضغط «جهّز هذا الجهاز للعمل دون اتصال»."

    ''' <summary>سطر إقلاع جهاز الفرع بعدما أرجعه الفني للعمل المتصل.</summary>
    Public Const PcReturnedLine As String = "رُبط هذا الجهاز بخادم الشركة؛ يبدأ العمل المتصل عند فتح البرنامج من جديد."

    ''' <summary>سطر جهاز مُسجَّل قبل الانتقال بعدما صار للفرع نسخة في الشركة.</summary>
    Public Const PcNeedsTechnicianLine As String = "نسخة الفرع جاهزة في الشركة. يربط الفني هذا الجهاز بخادم الشركة من «إعدادات الاتصال» مرة واحدة، فيعمل متصلًا بها وتبقى نسخة الفرع احتياطًا."

    ''' <summary>أقل فترة بين شوطين للفرع الواحد.</summary>
    Public Const PassEveryMinutes As Integer = 10

    ''' <summary>حدّ محاولات الإرسال لكل شوط، فلا تنشأ دورة لا نهاية لها.</summary>
    Public Const MaxSendCycles As Integer = 3

    ' نداءان متزامنان لا يُشغِّلان شوطين متوازيين.
    Private Shared _passBusy As Integer

    ''' <summary>
    ''' Each delegate defaults to a real implementation and can be reassigned. Reassigning one
    ''' changes every later call in the process, because the pass methods call only through these
    ''' fields.
    ''' </summary>
    Public Shared ProfileLoader As Func(Of String, SilaBranchLocalProfile) = AddressOf VelratoBranchProfileStore.TryLoad
    Public Shared ProfileSaver As Action(Of SilaBranchLocalProfile, String) = AddressOf VelratoBranchProfileStore.Save
    Public Shared Registrar As Action(Of String, VelratoBranchLocalCopyEntry) = AddressOf VelratoBranchLocalCopyRegistry.Register
    Public Shared RegistryReader As Func(Of String, Integer, VelratoBranchLocalCopyEntry) = AddressOf VelratoBranchLocalCopyRegistry.ReadForBranch
    Public Shared BookReturner As Action(Of String, Long) = AddressOf ReturnBooks
    Public Shared SafetyReader As Func(Of String, VelratoBranchRefreshSafety) = AddressOf SilaBranchSeedService.ReadRefreshSafety
    Public Shared Sender As Func(Of String, SilaBranchOutboxSendResult) = AddressOf VelratoBranchOutboxUpload.SendNow
    ''' <summary>
    ''' CompanyProbe also checks the registry catalog in PcPass, not only the company database.
    ''' </summary>
    Public Shared CompanyProbe As Func(Of String, Boolean) = AddressOf OpensWith
    Public Shared NetworkNamer As Func(Of String, String) = AddressOf NetworkNameOf
    Public Shared SettingsWriter As Action(Of String, String, String) = AddressOf WriteConnectionSettings
    Public Shared RegistryNameReader As Func(Of String) = AddressOf ReadRegistryName
    ''' <summary>
    ''' These lambdas read their source on each call, so every pass sees the current state.
    ''' </summary>
    Public Shared CloudBound As Func(Of Boolean) = Function() SilaCloudRuntime.IsOnline
    Public Shared ServiceMover As Func(Of String, SilaBranchCompanyLinkData, String) = AddressOf MoveServiceToCompany
    Public Shared ServiceChildReader As Func(Of Boolean) = Function() SilaHeadlessCompanyHost.IsHeadless
    Public Shared MainMarkReader As Func(Of Boolean) = Function() My.Settings.IsMainServer
    Public Shared MainMarkClearer As Action = AddressOf ClearMainDeviceMark
    Public Shared BranchOnlyMarkReader As Func(Of Boolean) = AddressOf VelratoServicePaths.BranchOnlyMarked

    ''' <summary>
    ''' PassGate guards _nextPassUtc and _doneScope together. _passBusy is separate and only stops
    ''' overlapping passes.
    ''' </summary>
    Private Shared ReadOnly PassGate As New Object()
    ''' <summary>
    ''' MinValue makes the first PassIfDue call due at once.
    ''' </summary>
    Private Shared _nextPassUtc As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Holds the store key whose migration and service move both succeeded. Repeated calls with
    ''' that key return immediately, while a different key resumes passes.
    ''' </summary>
    Private Shared _doneScope As String = String.Empty
    ''' <summary>
    ''' Last line written by Made, from either RunPass or PcPass; whichever wrote last wins.
    ''' </summary>
    Private Shared _currentLine As String = String.Empty

    ''' <summary>
    ''' Becomes 1 only when PcPass reaches "returned"; outside tests nothing sets it back to 0.
    ''' </summary>
    Private Shared _pcDone As Integer

    Private Sub New()
    End Sub

    ''' <summary>سطر الحالة الأخير لشاشة المدبّر (فارغ حين لا ينتظر شيء).</summary>
    Public Shared ReadOnly Property CurrentLine As String
        Get
            ' A volatile read lets the UI thread see a line written by a background pass without
            ' taking a lock.
            Return Threading.Volatile.Read(_currentLine)
        End Get
    End Property

    ''' <summary>يصفّر الذاكرة القابلة للتعيين بين الاختبارات.</summary>
    Public Shared Sub ResetForTests()
        SyncLock PassGate
            _nextPassUtc = DateTime.MinValue
            _doneScope = String.Empty
        End SyncLock
        ' The line and the PC flag sit outside PassGate because elsewhere they are only touched
        ' through Volatile and Interlocked.
        Threading.Volatile.Write(_currentLine, String.Empty)
        Threading.Interlocked.Exchange(_pcDone, 0)
    End Sub

    ''' <summary>
    ''' يشغّل شوط الانتقال الخلفي متى استحقّ وقته، مرة كل عشر دقائق على
    ''' الأكثر. الخطأ يسقط الشوط بصمت، لا يسقط المدبّر.
    ''' </summary>
    Friend Shared Sub PassIfDue(branchCs As String)
        ' Exchange returns the old value, so a call that finds 1 skips without waiting or
        ' queueing. It returns before the Try, so it never clears a flag owned by another call.
        If Threading.Interlocked.Exchange(_passBusy, 1) <> 0 Then Return
        Try
            Dim scope As String = SilaBranchOutboxHost.StoreKeyFor(branchCs)
            SyncLock PassGate
                ' Returning inside the Try still runs Finally, which releases _passBusy.
                If String.Equals(_doneScope, scope, StringComparison.Ordinal) Then Return
                ' _nextPassUtc is one value for all keys, so the ten-minute throttle is shared,
                ' not per branch.
                If DateTime.UtcNow < _nextPassUtc Then Return
                ' The next slot is booked before the pass runs, so a failed or waiting pass still
                ' waits the full time. A pass at t blocks all others until t plus 10 minutes.
                _nextPassUtc = DateTime.UtcNow.AddMinutes(PassEveryMinutes)
            End SyncLock
            ' The service move runs only after "done". If it fails, the scope stays unmarked, so a
            ' later pass retries it; RunPass then returns "done" at once because the profile
            ' exists.
            If String.Equals(RunPass(branchCs).Status, "done", StringComparison.Ordinal) _
               AndAlso MoveServiceIfNeeded(branchCs) Then
                SyncLock PassGate
                    _doneScope = scope
                End SyncLock
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch migration: " & ex.GetType().Name)
        Finally
            Threading.Interlocked.Exchange(_passBusy, 0)
        End Try
    End Sub

    ''' <summary>
    ''' بعد نجاح الانتقال ينقل خدمة الفرع إلى خادم الشركة حين يعمل البرنامج
    ''' خدمةً. يُرجع هل النقل بخير؛ الفشل يدع الخدمة القديمة بمكانها.
    ''' </summary>
    Public Shared Function MoveServiceIfNeeded(branchCs As String) As Boolean
        Try
            ' When not running headless there is no service to move, and that counts as success.
            If Not ServiceChildReader() Then Return True
            Dim link As SilaBranchCompanyLinkData = Nothing
            Try
                ' Only these exception types return False here; any other reaches the outer catch,
                ' which also returns False.
                link = ReadLink(branchCs)
            Catch ex As Exception When TypeOf ex Is SqlException _
                                       OrElse TypeOf ex Is ArgumentException _
                                       OrElse TypeOf ex Is InvalidOperationException
                Return False
            End Try
            ' No stored or seed link means nothing to move, reported as success.
            If link Is Nothing Then Return True
            ' "none" and "moved" both count as success; only "failed" makes the caller retry.
            Return Not String.Equals(
                ServiceMover(branchCs, link), "failed", StringComparison.Ordinal)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch service move: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns "none" when nothing needs moving, "moved" after saving a configuration aimed at the
    ''' company, and "failed" on any exception other than out-of-memory.
    ''' </summary>
    Private Shared Function MoveServiceToCompany(branchCs As String,
                                                 link As SilaBranchCompanyLinkData) As String
        Try
            Dim linked = VelratoServiceConnectionConfig.Load()
            ' A configuration already marked BranchOnly stops here. Because the saved
            ' configuration sets BranchOnly, a second move after success returns "none".
            If linked.IsDefault OrElse linked.BranchOnly Then Return "none"
            ' The branch catalog name is passed to the linked configuration to build the company
            ' connection.
            Dim companyName As String = New SqlConnectionStringBuilder(branchCs).InitialCatalog
            ' An eight-second timeout and no pooling keep a dead company server from stalling the
            ' pass or leaving a pooled connection.
            Dim hopLine = New SqlConnectionStringBuilder(linked.CompanyConnectionString(companyName)) With {
                .ConnectTimeout = 8, .Pooling = False}
            Using probe As New SqlConnection(hopLine.ConnectionString)
                probe.Open()
                ' A company database without a branch-server row is not a branch setup, so nothing
                ' moves.
                If VelratoBranchServerStore.TryRead(probe, Nothing) Is Nothing Then Return "none"
            End Using
            ' Server, login and default company come from the link. The registry, sharing path and
            ' offsite flag carry over from the current configuration, and the access port is
            ' cleared.
            Dim moved As New VelratoServiceConnectionConfig() With {
                .ServerName = link.Server.Trim(),
                .UserName = link.LoginName.Trim(),
                .Password = link.Password,
                .RegistryDatabase = linked.RegistryDatabase,
                .AccessPort = String.Empty,
                .SharingPath = linked.SharingPath,
                .DefaultCompany = link.Database.Trim(),
                .NoOffsite = linked.NoOffsite,
                .ConfiguredBy = "VelratoBranchMigration",
                .BranchOnly = True
            }
            ' If Save throws, nothing is logged, no role change is requested, and the result is
            ' "failed".
            moved.Save()
            VelratoServicePaths.WriteLog("service",
                "BRANCH_SERVICE_MOVED database=" & link.Database.Trim())
            SilaHeadlessCompanyHost.RequestRoleChange()
            Return "moved"
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch service move: " & ex.GetType().Name)
            Return "failed"
        End Try
    End Function

    ''' <summary>
    ''' يُنزل علامة «الخادم الرئيسي» عن جهاز الفرع حين تُربط خدمته بخادم
    ''' الشركة. يُرجع هل أُنزلت العلامة الآن.
    ''' </summary>
    Public Shared Function ReleaseMainMarkOfBranchPc() As Boolean
        Try
            ' Both the main-server mark and the branch-only mark must be set; otherwise nothing
            ' changes and False is returned.
            If Not MainMarkReader() Then Return False
            If Not BranchOnlyMarkReader() Then Return False
            ' If clearing throws partway, False is returned even though some settings may already
            ' have changed.
            MainMarkClearer()
            Return True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch main mark release: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    Private Shared Sub ClearMainDeviceMark()
        ' The stored setting, the startup flag and the in-memory module flag are all cleared, so
        ' the current session and later starts agree.
        SilaSettingsStore.UpdateSettings(Sub()
            My.Settings.IsMainServer = False
        End Sub)
        SilaResidentDeviceSettings.SetStartup(False)
        TelvaBexModule.IsMainServer = False
    End Sub

    ''' <summary>
    ''' شوط واحد لفرع واحد: يرسل ما تراكم، ثم يسجّل نسخة الفرع في الشركة
    ''' ويحفظ ملفها متى وصل كل شيء.
    ''' </summary>
    Public Shared Function RunPass(branchCs As String) As SilaBranchOnlineMoveResult
        ' Returns that skip Made leave Status at the type's default and do not touch CurrentLine.
        Dim result As New SilaBranchOnlineMoveResult()
        Try
            If String.IsNullOrWhiteSpace(branchCs) Then Return result

            Dim branch As VelratoBranchServerRow = Nothing
            Dim link As SilaBranchCompanyLinkData = Nothing
            Try
                ' Read failures of the listed kinds end the pass quietly; other kinds reach the
                ' outer catch and report "waiting".
                branch = VelratoBranchServerStore.TryRead(branchCs)
                If branch Is Nothing Then Return result
                link = ReadLink(branchCs)
            Catch ex As Exception When TypeOf ex Is SqlException _
                                       OrElse TypeOf ex Is ArgumentException _
                                       OrElse TypeOf ex Is InvalidOperationException
                Return result
            End Try
            If link Is Nothing Then Return result

            ' An existing profile marks the migration as finished. It is checked here as a cheap
            ' exit and again under the mutex, because another process may finish in between.
            If ProfileLoader(link.Database) IsNot Nothing Then
                Return Made(result, "done", String.Empty)
            End If
            ' The later of the two timestamps is passed. For example, seeded at 09:00 with the
            ' backup finished at 09:30 passes 09:30.
            If SilaBranchReset.IsBlocked(link.Database,
                                         If(branch.SeededUtc > branch.SeedBackupFinishedUtc,
                                            branch.SeededUtc, branch.SeedBackupFinishedUtc)) Then
                Return Made(result, "reset", String.Empty)
            End If
            If Not branch.IsActive Then
                Return Made(result, "waiting", WaitingLine)
            End If

            Dim storeKey As String = SilaBranchOutboxHost.StoreKeyFor(branchCs)
            Using holder = SilaOfflineMutexHolder.TryAcquire(
                        "VelratoBranchMigration-" & Hash(storeKey), 0, True)
                ' No holder means another pass owns this branch, so this one reports "busy" and
                ' changes nothing.
                If holder Is Nothing Then Return Made(result, "busy", String.Empty)
                If ProfileLoader(link.Database) IsNot Nothing Then
                    Return Made(result, "done", String.Empty)
                End If
                SilaBranchServerHooks.EnsureComposed(False)

                Dim safety As VelratoBranchRefreshSafety = SafetyReader(branchCs)
                Dim sendCycles As Integer = 0
                ' A missing safety result counts as unsafe. After at most three sends the pass
                ' gives up with "waiting". For example, if the check turns safe after the second
                ' send, Sender runs exactly twice.
                While (safety Is Nothing OrElse Not safety.Safe) AndAlso sendCycles < MaxSendCycles
                    sendCycles += 1
                    Try
                        ' Sender's result is ignored, and its failures are only traced; only the
                        ' reread safety decides.
                        Sender(branchCs)
                    Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                        Trace.WriteLine("Branch migration send: " & ex.GetType().Name)
                    End Try
                    safety = SafetyReader(branchCs)
                End While
                If safety Is Nothing OrElse Not safety.Safe Then
                    Return Made(result, "waiting", WaitingLine)
                End If

                Dim companyCs As String = VelratoBranchOutboxUpload.CompanyConnectionString(link)
                ' The company is probed before any write, so an unreachable server leaves both
                ' branch and company untouched.
                If Not CompanyProbe(companyCs) Then
                    Return Made(result, "company_unreachable", WaitingLine)
                End If

                Try
                    ' Books are returned before registration, so a failure here leaves the branch
                    ' unregistered. Exception kinds not listed fall through to the outer
                    ' "waiting".
                    BookReturner(companyCs, branch.BranchID)
                Catch ex As Exception When TypeOf ex Is SqlException _
                                           OrElse TypeOf ex Is InvalidOperationException
                    Return Made(result, "company_unreachable", WaitingLine)
                End Try
                result.BooksReturned = True

                Dim builder As New SqlConnectionStringBuilder(branchCs)
                ' SeedLoginOf opens the branch database; if it cannot, the outer catch reports
                ' "waiting".
                Dim branchAdmin As String = SeedLoginOf(branchCs)
                ' A technician is needed for integrated security, a missing user or password, no
                ' recorded seed login, or a user that differs from the seed login. The comparison
                ' ignores case after trimming, so " Admin" matches "admin".
                If builder.IntegratedSecurity OrElse String.IsNullOrWhiteSpace(builder.UserID) _
                   OrElse String.IsNullOrEmpty(builder.Password) OrElse branchAdmin.Length = 0 _
                   OrElse Not String.Equals(branchAdmin, builder.UserID.Trim(),
                                            StringComparison.OrdinalIgnoreCase) Then
                    Return Made(result, "needs_technician", NeedsTechnicianLine)
                End If

                ' LastRefreshUtc is nullable; when absent, the backup finish time stands in.
                Dim refreshedAt As DateTime = If(branch.LastRefreshUtc, branch.SeedBackupFinishedUtc)
                Dim entry As New VelratoBranchLocalCopyEntry() With {
                    .BranchID = CInt(branch.BranchID),
                    .ServerName = NetworkNamer(branchCs),
                    .DatabaseName = builder.InitialCatalog,
                    .MachineName = Environment.MachineName,
                    .LoginName = builder.UserID.Trim(),
                    .LoginSecret = builder.Password,
                    .LastRefreshUtc = refreshedAt,
                    .ProgramVersion = FrmBranchServerSetup.ProgramVersion(),
                    .MachineKey = SilaOfflineDesk.MachineHash()
                }
                Try
                    ' Registered is set only after Registrar returns, so a failure leaves it False
                    ' with "company_unreachable".
                    Registrar(companyCs, entry)
                Catch ex As Exception When TypeOf ex Is SqlException _
                                           OrElse TypeOf ex Is InvalidOperationException _
                                           OrElse TypeOf ex Is ArgumentException
                    Return Made(result, "company_unreachable", WaitingLine)
                End Try
                result.Registered = True

                ' The profile is saved last, and its presence is what the "done" checks read. Any
                ' earlier failure therefore leaves the branch to be retried on the next pass.
                Dim profile As New SilaBranchLocalProfile() With {
                    .CompanyDatabase = link.Database.Trim(),
                    .Server = builder.DataSource,
                    .Database = builder.InitialCatalog,
                    .Login = builder.UserID.Trim(),
                    .BranchID = CInt(branch.BranchID),
                    .BranchName = branch.BranchName,
                    .IsServerPc = True,
                    .LastRefreshUtc = refreshedAt
                }
                ProfileSaver(profile, builder.Password)
                Return Made(result, "done", String.Empty)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch migration pass: " & ex.GetType().Name)
            Return Made(result, "waiting", WaitingLine)
        End Try
    End Function

    ''' <summary>
    ''' يشغّل إرجاع جهاز الفرع في خيط خلفي، ما لم ينجح مرة في الجلسة.
    ''' </summary>
    Public Shared Sub PcReturnInBackground(branchCs As String)
        ' The flag is checked only before scheduling. Two calls before the first PcPass finishes
        ' can both run it, and the task is never awaited.
        If Threading.Volatile.Read(_pcDone) = 1 Then Return
        Task.Run(
            Sub()
                Try
                    PcPass(branchCs)
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Trace.WriteLine("Branch PC return: " & ex.GetType().Name)
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' شوط واحد لجهاز الفرع: متى سُجّلت نسخة الفرع في الشركة وبلغ الجهاز
    ''' قاعدة السجل، يحفظ ملف الفرع إن لزم ويربط الجهاز بخادم الشركة.
    ''' </summary>
    Public Shared Function PcPass(branchCs As String) As SilaBranchOnlineMoveResult
        Dim result As New SilaBranchOnlineMoveResult()
        Try
            ' The PC-side step is skipped when the session is cloud-bound or a local copy is
            ' already active.
            If String.IsNullOrWhiteSpace(branchCs) OrElse CloudBound() OrElse
               VelratoConnectionSettings.LocalCopyActive Then Return result
            ' Unlike RunPass, failures here are not filtered; the outer catch returns the result
            ' with no status and no line.
            Dim branch As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(branchCs)
            If branch Is Nothing Then Return result
            Dim link As SilaBranchCompanyLinkData = ReadLink(branchCs)
            If link Is Nothing Then Return result
            Dim companyCs As String = VelratoBranchOutboxUpload.CompanyConnectionString(link)
            ' This status carries an empty line, so it clears CurrentLine.
            If Not CompanyProbe(companyCs) Then Return Made(result, "company_unreachable", String.Empty)
            Dim entry As VelratoBranchLocalCopyEntry = Nothing
            Try
                entry = RegistryReader(companyCs, CInt(branch.BranchID))
            Catch ex As Exception When TypeOf ex Is SqlException _
                                       OrElse TypeOf ex Is InvalidOperationException
                Return Made(result, "company_unreachable", String.Empty)
            End Try
            ' IsUsable receives the entry even when the registry returned Nothing.
            If Not VelratoBranchLocalCopyRegistry.IsUsable(entry) Then
                Return Made(result, "waiting", WaitingLine)
            End If
            ' An empty registry name, including after a failed read, sends the PC to the
            ' technician.
            Dim registeredDb As String = If(RegistryNameReader(), String.Empty).Trim()
            If registeredDb.Length = 0 Then
                Return Made(result, "needs_technician", PcNeedsTechnicianLine)
            End If
            ' Same server and credentials as the company connection, but aimed at the registry
            ' catalog this PC is configured for.
            Dim linkLine As New SqlConnectionStringBuilder(companyCs) _
                With {.InitialCatalog = registeredDb}
            If Not CompanyProbe(linkLine.ConnectionString) Then
                Return Made(result, "needs_technician", PcNeedsTechnicianLine)
            End If
            Dim profile As SilaBranchLocalProfile = ProfileLoader(link.Database)
            ' AndAlso binds tighter than OrElse. A profile is saved when missing, or when it is
            ' not a server-PC profile and NeedsSave says so; a server-PC profile is never
            ' overwritten.
            If profile Is Nothing OrElse Not profile.IsServerPc AndAlso
               VelratoBranchPcLink.NeedsSave(profile, entry) Then
                ProfileSaver(VelratoBranchPcLink.ProfileFor(
                                 link.Database, branch.BranchName, entry),
                             entry.LoginSecret)
            End If
            ' The company server's login and password go into the saved settings, replacing the
            ' current connection values.
            SettingsWriter(link.Server, link.LoginName, link.Password)
            ' Set only after the settings are written, so any earlier failure lets a later
            ' background call try again.
            Threading.Interlocked.Exchange(_pcDone, 1)
            Return Made(result, "returned", PcReturnedLine)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch PC return pass: " & ex.GetType().Name)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Sets status and line together and publishes the line, so CurrentLine follows the most recent
    ''' outcome.
    ''' </summary>
    Private Shared Function Made(result As SilaBranchOnlineMoveResult,
                                 status As String,
                                 line As String) As SilaBranchOnlineMoveResult
        result.Status = status
        result.Line = line
        Threading.Volatile.Write(_currentLine, line)
        Return result
    End Function

    Private Shared Function ReadLink(branchCs As String) As SilaBranchCompanyLinkData
        Dim stored As SilaBranchCompanyLinkData = Nothing
        ' A link stored in the branch's outbox folder takes priority over the seed service's link.
        If VelratoBranchOutboxUpload.TryReadLink(
                VelratoBranchOutboxUpload.StoreFolderFor(branchCs), stored) Then Return stored
        Dim seedLink = SilaBranchSeedService.ReadCompanyLink(branchCs)
        ' An incomplete seed link counts as no link, and every caller then stops quietly.
        If seedLink Is Nothing OrElse Not seedLink.IsComplete Then Return Nothing
        Return New SilaBranchCompanyLinkData() With {
            .Server = seedLink.Engine.Trim(),
            .Database = seedLink.Database.Trim(),
            .LoginName = seedLink.LoginName.Trim(),
            .Password = seedLink.Password,
            .CompanyName = seedLink.Database.Trim()
        }
    End Function

    Private Shared Function SeedLoginOf(branchCs As String) As String
        ' Opening failures propagate to RunPass, which reports "waiting".
        Using cn As New SqlConnection(branchCs)
            cn.Open()
            Dim state = VelratoBranchServerStore.TryReadState(cn, Nothing)
            ' A missing state or a null login yields an empty string, which RunPass treats as
            ' needing a technician.
            Return If(state Is Nothing, String.Empty, If(state.LoginName, String.Empty).Trim())
        End Using
    End Function

    Private Shared Sub ReturnBooks(companyCs As String, branchId As Long)
        Dim loan As New SilaBranchBookLoan()
        loan.Return(companyCs, branchId)
    End Sub

    Private Shared Function Hash(text As String) As String
        Using sha As SHA1 = SHA1.Create()
            ' SHA-1 over UTF-8 gives 20 bytes. BitConverter writes them as uppercase hex pairs
            ' joined by dashes, and stripping the dashes leaves 40 characters. Nothing is hashed
            ' as an empty string.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(If(text, String.Empty)))).Replace("-", String.Empty)
        End Using
    End Function

    Private Shared Function OpensWith(connectionString As String) As Boolean
        Try
            ' Both the connect and command timeouts are eight seconds, so one probe waits at most
            ' about sixteen seconds.
            Dim probeline As New SqlConnectionStringBuilder(connectionString) With {
                .ConnectTimeout = 8, .Pooling = False}
            Using cn As New SqlConnection(probeline.ConnectionString)
                cn.Open()
                Using probe As New SqlCommand("SELECT 1", cn) With {.CommandTimeout = 8}
                    probe.ExecuteScalar()
                End Using
            End Using
            Return True
        Catch ex As Exception When TypeOf ex Is SqlException _
                                   OrElse TypeOf ex Is InvalidOperationException _
                                   OrElse TypeOf ex Is ArgumentException
            ' Only these three kinds mean unreachable; any other exception propagates to the
            ' calling pass.
            Return False
        End Try
    End Function

    Private Shared Function NetworkNameOf(branchCs As String) As String
        Try
            ' Asks the engine itself for its network name through the master connection.
            Using cn As New SqlConnection(SilaBranchSeedService.MasterConnection(branchCs))
                cn.Open()
                Return SilaBranchSeedService.NetworkEngineName(cn)
            End Using
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidOperationException
            Dim source As String = (New SqlConnectionStringBuilder(branchCs)).DataSource.Trim()
            ' A local data source starting with "." is rewritten with the machine name. ".\INST"
            ' on machine PC1 becomes "PC1\INST", so the company sees a name other machines can
            ' reach.
            If source.StartsWith(".", StringComparison.Ordinal) Then
                Return Environment.MachineName & source.Substring(1)
            End If
            Return source
        End Try
    End Function

    Private Shared Function ReadRegistryName() As String
        Try
            ' Convert.ToString turns Nothing into an empty string, and any failure also yields
            ' empty; PcPass treats both the same way.
            Return Convert.ToString(VelratoConnectionSettings.Company_db, Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return String.Empty
        End Try
    End Function

    Private Shared Sub WriteConnectionSettings(engine As String, login As String, password As String)
        ' SQL authentication is forced. The combined string holds the raw values, while the
        ' separate settings store cleaned copies.
        Dim cn As String = (New SqlConnectionStringBuilder() With {
            .DataSource = engine,
            .UserID = login,
            .Password = password,
            .IntegratedSecurity = False
        }).ConnectionString
        SilaSettingsStore.UpdateSettings(Sub()
                                             My.Settings.server_name = SilaSettingsStore.CleanXml(engine)
                                             My.Settings.name_sa = SilaSettingsStore.CleanXml(login)
                                             My.Settings.pas_sa = SilaSettingsStore.CleanXml(password)
                                             ' Both connection settings receive the same string.
                                             My.Settings.serverCn = cn
                                             My.Settings.CnServer = cn
                                         End Sub)
    End Sub

End Class
