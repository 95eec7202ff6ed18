' Pulls a fresh backup of the company database onto the branch's server PC, then seeds or
' refreshes the local branch database from it. PullAndRefresh chooses the route. If a cloud device
' is registered for the company, it orders a copy from the cloud service over HTTP, polls until
' the copy is ready and downloads it. Otherwise it connects to the company SQL Server, has the
' server write a backup, reads the backup files back in chunks through OPENROWSET and then deletes
' them on the server. Both routes stage files in a work folder keyed to company, branch and
' Windows user, and keep a meta file there so an interrupted or cancelled run can resume. The
' staged files go to RefreshFromLocalFiles, which calls SilaBranchSeedService. Any stop inside the
' pull is raised as RemoteStop and becomes the result's status, user line and detail.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class VelratoBranchRemoteCopy

    ''' <summary>
    ''' User-facing lines stored in result.Line. Each is paired with a "failed" or "waiting" status
    ''' and a short English detail wherever it is raised.
    ''' </summary>
    Public Const NoRightLine As String = "لا يملك اتصال هذا الفرع بالشركة صلاحية نقل النسخة عبر الشبكة؛ استعمل «من ملف» أو اطلب من فني سيلا منح الصلاحية."
    Public Const CloudLine As String = "هذا الجهاز لم يُجهَّز بعد لتحديث نسخة شركة السحابة؛ أعد «جهّز هذا الجهاز للعمل دون اتصال» وهو متصل بالشركة، أو استعمل «من ملف»."
    Public Const UnreachableLine As String = "تعذر الوصول إلى الشركة الآن؛ يُعاد التحديث تلقائيًا حين يعود الاتصال."
    Public Const RefusedLine As String = "الشركة لم تقبل اسم الدخول أو كلمة المرور الخاصين بالفرع؛ اطلب «نسخة للفرع» جديدة من الشركة."
    Public Const InterruptedLine As String = "انقطع نقل النسخة من الشركة؛ يُستأنف من حيث وصل."
    Public Const CancelledLine As String = "أُوقف تحديث النسخة المحلية؛ يُستأنف من حيث وصل."
    Public Const CompanyIsBranchLine As String = "هذه قاعدة فرع وليست قاعدة الشركة. التحديث يطلب النسخة من الشركة نفسها."
    Public Const NotHereLine As String = "قاعدة النسخة المحلية ليست على هذا الجهاز؛ يُحدّث الجهاز الذي عليه خادم الفرع."
    Public Const IncompleteLine As String = "بيانات الاتصال بالشركة أو بالنسخة المحلية ناقصة."
    Public Const FailedLine As String = "لم يكتمل تحديث النسخة المحلية، وبقيت بيانات الفرع كما كانت. تُعاد المحاولة تلقائيًا."
    Public Const DoneLine As String = "حُدّثت النسخة المحلية من الشركة."
    Public Const SeededLine As String = "جُهّزت النسخة المحلية من الشركة."
    Public Const FolderLine As String = "تعذر تجهيز مكان مؤقت لنقل النسخة على هذا الجهاز."

    ''' <summary>
    ''' Called after every chunk written in PullFile with the bytes written so far and the stripe
    ''' size. Only the company route calls it.
    ''' </summary>
    Public Shared AfterChunk As Action(Of Long, Long)
    ''' <summary>
    ''' Copied into SilaBranchSeedOptions.SkipCheckDb for every seed or refresh.
    ''' </summary>
    Public Shared SkipCheckDb As Boolean
    ''' <summary>
    ''' Called with a source name, a local file path and the expected hash once a file has fully
    ''' arrived. On the company route the source is the remote path and the file is still the .part
    ''' file. On the cloud route the source is "cloud:" plus the request id.
    ''' </summary>
    Public Shared FilePulled As Action(Of String, String, String)
    Public Shared ForceUncompressed As Boolean
    ''' <summary>
    ''' Resume plan for the company route. WriteMeta writes it to the work folder and ReadMeta reads
    ''' it back. CleanWork deletes it along with the staged backup files.
    ''' </summary>
    Private Const MetaFile As String = "pull.meta"

    ''' <summary>
    ''' When set, IsSysadmin returns this delegate's answer and opens no connection.
    ''' </summary>
    Public Shared SysadminProbe As Func(Of String, Boolean)

    Public Const RequestedLine As String = "طُلب تحديث النسخة المحلية، وتقوم به «خدمات سيلا» في الخلفية خلال دقيقة."
    Public Const NoServiceLine As String = "تعذر تحديث بيانات الشركة على هذا الجهاز: «خدمات سيلا» لا تعمل لهذه الشركة. اطلب من فني سيلا تشغيلها ثم اضغط «مزامنة»."

    ''' <summary>
    ''' When set, ServiceServes returns this delegate's answer and skips the status file.
    ''' </summary>
    Public Shared ServiceProbe As Func(Of SilaBranchLocalProfile, Boolean)

    Public Const CloudDeviceRefusedLine As String = "لم تعد السحابة تقبل هذا الجهاز لتحديث النسخة المحلية؛ أعد «جهّز هذا الجهاز للعمل دون اتصال» وهو متصل بالشركة."
    Public Const CloudTooSoonLine As String = "حُدّثت نسخة الفرع قبل قليل؛ يُعاد التحديث تلقائيًا بعد مرور ساعتين على آخر نسخة."
    Public Const CloudBusyLine As String = "الشركة تجهّز نسخة أخرى الآن؛ يُعاد التحديث تلقائيًا بعد قليل."
    Public Const CloudPreparingLine As String = "تُجهَّز نسخة الشركة على الخادم وقد تستغرق بضع دقائق؛ يستمر التحديث تلقائيًا."
    Public Const CloudPaidOnlyLine As String = "تحديث النسخة المحلية من السحابة متاح للشركة المفعّلة بالاشتراك فقط."
    Public Const CloudCompanyLine As String = "الشركة غير متاحة في السحابة الآن؛ يُعاد التحديث تلقائيًا حين تعود."
    Public Const CloudBranchLine As String = "هذا الفرع غير موجود في الشركة. اختر فرعًا من قائمة فروع الشركة."
    Public Const CloudScopedLine As String = "تحديث النسخة المحلية تلقائيًا من السحابة غير متاح لهذه الشركة بعد؛ استعمل «من ملف»."
    Public Const CloudRevokeFailedLine As String = "لم تؤكد السحابة إلغاء تسجيل هذا الجهاز، فلم يتغير شيء. تأكد من الاتصال وأعد المحاولة."
    Public Const CloudRegisterFailedLine As String = "تعذر تسجيل هذا الجهاز لتحديث النسخة المحلية من السحابة. تأكد من الاتصال وأعد المحاولة."

    ''' <summary>
    ''' Resume record for the cloud route: the request id, the expected size and the SHA-256 of the
    ''' copy being downloaded.
    ''' </summary>
    Private Const CloudMetaFile As String = "cloud.meta"

    ''' <summary>
    ''' Largest byte count asked of ReadChunk at a time. With 64 MiB, a 150 MiB stripe is read as
    ''' 64, 64 and 22 MiB, and the .part file is flushed to disk after each read.
    ''' </summary>
    Public Shared ChunkBytes As Long = 64 * 1024 * 1024
    Public Shared StripeLimitBytes As Long = 1800L * 1024 * 1024
    Public Shared StripeTargetBytes As Long = 1500L * 1024 * 1024

    ''' <summary>
    ''' When this returns True and no cloud device is registered, PullAndRefresh stops with
    ''' CloudLine instead of trying the company SQL connection.
    ''' </summary>
    Public Shared CloudBoundProbe As Func(Of Boolean) = Function() SilaCloudRuntime.IsOnline

    ''' <summary>
    ''' When True, a first-time seed, but not a refresh, is followed by
    ''' SilaBranchCompanyLink.TryAdopt on the new local database.
    ''' </summary>
    Public Shared AdoptLinkAfterSeed As Boolean = True
    ''' <summary>
    ''' A non-blank value replaces the default Pull folder under
    ''' VelratoBranchMachineStore.BaseFolder as the parent of every work folder.
    ''' </summary>
    Public Shared WorkFolderOverride As String = String.Empty
    Public Shared CompanyRegistryName As Func(Of String) = Function() String.Empty
    ''' <summary>
    ''' Supplies the registry database name only for a first seed. A refresh takes the name from the
    ''' previous seed state instead.
    ''' </summary>
    Public Shared LocalRegistryName As Func(Of String) = Function() String.Empty

    ''' <summary>
    ''' Called once per seed or refresh to stamp SilaBranchSeedOptions.ProgramVersion.
    ''' </summary>
    Public Shared ProgramVersionProvider As Func(Of String) = AddressOf DefaultProgramVersion

    ''' <summary>
    ''' A service status file last updated longer ago than this counts as a service that is not
    ''' running, even if its state says otherwise.
    ''' </summary>
    Public Shared ReadOnly ServiceFresh As TimeSpan = TimeSpan.FromMinutes(3)

    ''' <summary>
    ''' Returns Nothing when the company has no registered cloud device, and that is what sends
    ''' PullAndRefresh down the company SQL route. PullFromCloud calls it again after a refusal to
    ''' pick up a token stored by another process.
    ''' </summary>
    Public Shared CloudDeviceLoader As Func(Of String, VelratoBranchCloudDeviceData) = AddressOf VelratoBranchCloudDevice.TryLoad

    ''' <summary>
    ''' Each call makes a new handler, because NewCloudClient and DownloadBackupFileAsync each take
    ''' ownership of one. Redirects are off, so a 3xx status reaches RequireCloudOk and is reported
    ''' as FailedLine.
    ''' </summary>
    Public Shared CloudHandlerFactory As Func(Of HttpMessageHandler) = Function() New HttpClientHandler() With {.AllowAutoRedirect = False}

    ''' <summary>
    ''' The wait between status polls. The cancellation token is passed through, so cancelling ends
    ''' the wait with OperationCanceledException.
    ''' </summary>
    Public Shared CloudDelay As Func(Of TimeSpan, CancellationToken, Task) = Function(span, token) Task.Delay(span, token)

    ''' <summary>
    ''' Compared with the sum of CloudBackoff pauses, not with wall-clock time. Time spent in the
    ''' polling requests themselves is not counted.
    ''' </summary>
    Public Shared CloudPollDeadline As TimeSpan = TimeSpan.FromMinutes(45)
    Public Shared CloudRequestTimeout As TimeSpan = TimeSpan.FromSeconds(30)
    ''' <summary>
    ''' The shorter timeout, used for the device self-check and for token rotation.
    ''' </summary>
    Public Shared CloudProbeTimeout As TimeSpan = TimeSpan.FromSeconds(8)
    ''' <summary>
    ''' Minimum age of the device token, counted from its last rotation or else from registration,
    ''' before TryRotateAsync asks for a new one.
    ''' </summary>
    Public Shared CloudRotateEvery As TimeSpan = TimeSpan.FromHours(1)

    Public Shared CloudDeviceRegistrar As Func(Of String, Long, CancellationToken, VelratoBranchCloudDeviceData) = AddressOf RegisterCloudDevice

    ''' <summary>
    ''' Only shared members exist, so the constructor is private.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Carries a result status ("failed", "waiting" or "no_right"), the user line and a detail from
    ''' deep inside either route up to PullAndRefresh, which copies the three values onto the result
    ''' through Stopped.
    ''' </summary>
    Private NotInheritable Class RemoteStop
        Inherits Exception

        Public ReadOnly Property Status As String
        Public ReadOnly Property Line As String
        Public ReadOnly Property Detail As String

        Public Sub New(status As String, line As String, detail As String)
            MyBase.New(detail)
            Me.Status = status
            Me.Line = line
            Me.Detail = detail
        End Sub

    End Class

    ''' <summary>
    ''' One backup file on the company server. Size and Hash come from the plan and are checked
    ''' again when resuming. PullFile fills LocalPath.
    ''' </summary>
    Private NotInheritable Class RemoteStripe

        Public Property RemotePath As String = String.Empty
        Public Property Size As Long
        Public Property Hash As String = String.Empty
        Public Property LocalPath As String = String.Empty

    End Class

    ''' <summary>
    ''' The backup set for one pull. Stripes are kept in order, and the first becomes the main
    ''' BackupPath for the seed.
    ''' </summary>
    Private NotInheritable Class RemotePlan

        Public Property SeedId As Guid
        Public ReadOnly Property Stripes() As New List(Of RemoteStripe)

    End Class

    ''' <summary>
    ''' Status is the numeric HTTP status code. Content is the full response body read as text, even
    ''' for error replies, so CloudCode can read the error code from it.
    ''' </summary>
    Private NotInheritable Class CloudReply
        Public Status As Integer
        Public Content As String = String.Empty
    End Class

    ''' <summary>
    ''' In-memory form of cloud.meta. Size is 0 and Sha is empty until the copy is ready.
    ''' </summary>
    Private NotInheritable Class CloudMeta
        Public RequestId As Guid
        Public Size As Long
        Public Sha As String = String.Empty
    End Class

    ''' <summary>
    ''' Adapts the download's integer percent to the string progress sink, in the same wording the
    ''' company route uses.
    ''' </summary>
    Private NotInheritable Class CloudProgress
        Implements IProgress(Of Integer)

        Private ReadOnly inner As IProgress(Of String)
        Private last As Integer = -1

        Public Sub New(inner As IProgress(Of String))
            Me.inner = inner
        End Sub

        Public Sub Report(percent As Integer) Implements IProgress(Of Integer).Report
            ' Skips the report when there is no sink or the percent has not changed, so a download
            ' reporting many times per percent sends each value once.
            If inner Is Nothing OrElse percent = last Then Return
            last = percent
            Say(inner, "يُنقل ملف النسخة من الشركة: " & percent.ToString(CultureInfo.InvariantCulture) & "%")
        End Sub

    End Class

    ''' <summary>
    ''' Prefers the assembly file's FileVersion, falls back to its ProductVersion, and if both are
    ''' blank or reading fails uses Application.ProductVersion.
    ''' </summary>
    Public Shared Function DefaultProgramVersion() As String

        Try

            Dim fileVersion = FileVersionInfo.GetVersionInfo(GetType(VelratoBranchRemoteCopy).Assembly.Location)

            Dim version As String = If(String.IsNullOrWhiteSpace(fileVersion.FileVersion), fileVersion.ProductVersion, fileVersion.FileVersion)

            If Not String.IsNullOrWhiteSpace(version) Then

                Return version.Trim()

            End If

        Catch
        End Try

        Return Convert.ToString(Application.ProductVersion, CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Runs a whole pull-and-refresh and never throws for expected failures. Each exit path,
    ''' including cancellation, returns the result with Status, Line and Detail filled, and Seconds
    ''' is always set in Finally. It first validates inputs and location, checks whether the local
    ''' database exists, verifies a refresh is possible, then downloads through one route and
    ''' restores through RefreshFromLocalFiles.
    ''' </summary>
    Public Shared Function PullAndRefresh(companyCs As String, localProfile As SilaBranchLocalProfile, progress As IProgress(Of String), token As CancellationToken) As VelratoBranchRemoteCopyResult

        Dim clock As Stopwatch = Stopwatch.StartNew()
        Dim result As VelratoBranchRemoteCopyResult = New VelratoBranchRemoteCopyResult()
        Dim work As String = String.Empty
        ' Stays True until the download has finished, so a stop during the pull leaves the staged
        ' files and meta for the next attempt to resume.
        Dim keepWork = True

        Try
            Dim device As VelratoBranchCloudDeviceData = Nothing

            If Not localProfile Is Nothing AndAlso Not CloudDeviceLoader Is Nothing Then

                device = CloudDeviceLoader(localProfile.CompanyDatabase)

            End If

            ' A company connection string is only required when there is no cloud device. A local
            ' server and database are always required.
            If (String.IsNullOrWhiteSpace(companyCs) AndAlso device Is Nothing) OrElse localProfile Is Nothing OrElse String.IsNullOrWhiteSpace(localProfile.Server) OrElse String.IsNullOrWhiteSpace(localProfile.Database) Then

                Return Stopped(result, "failed", IncompleteLine, "args")

            End If

            Dim cloud = CloudBoundProbe

            ' A cloud-bound company without a registered device cannot use the SQL route, so it
            ' stops here with CloudLine.
            If device Is Nothing AndAlso Not cloud Is Nothing AndAlso cloud() Then

                Return Stopped(result, "failed", CloudLine, "cloud")

            End If

            ' Uses the profile's restore connection string when it has one; otherwise it uses a
            ' maintenance connection that prefers Windows authentication with sysadmin rights.
            Dim localCs = DatabaseCs(If(String.IsNullOrWhiteSpace(localProfile.RestoreConnectionString),
                MaintenanceConnection(localProfile), localProfile.RestoreConnectionString), localProfile.Database)

            ' Restores must run on the machine hosting the branch SQL Server, because the backup
            ' files are staged on this machine's disk.
            If Not SilaBranchOutboxHost.IsServerPc(localCs) Then

                Return Stopped(result, "failed", NotHereLine, "not-server-pc")

            End If

            token.ThrowIfCancellationRequested()

            Dim exists As Boolean
            Dim previous As VelratoBranchSeedState = Nothing

            Using localMaster = New SqlConnection(SilaBranchSeedService.MasterConnection(localCs))

                localMaster.Open()

                ' exists later decides between SilaBranchSeedService.Refresh and Seed, and whether
                ' the previous seed state is read.
                exists = SilaBranchSeedService.Scalar(localMaster, "SELECT DB_ID(@d)", "@d", localProfile.Database) IsNot Nothing

                ' The work folder is prepared while connected to local master, so its access list
                ' can include the account the local SQL Server service runs as.
                work = PrepareWorkFolder(localMaster, localProfile)

            End Using

            If exists Then

                ' Checks that an existing database can be refreshed before anything is downloaded,
                ' so a failing check costs no transfer.
                Dim check = SilaBranchSeedService.CheckRefresh(localCs, localProfile.Database, 0)

                If Not check.Ok Then

                    Return FromSeed(result, check)

                End If

                Using localBase = New SqlConnection(localCs)
                    localBase.Open()
                    ' The previous seed state supplies the registry database, the login and the
                    ' second backup path that a refresh reuses.
                    previous = VelratoBranchServerStore.TryReadState(localBase, Nothing)
                End Using

            End If

            Say(progress, "يُطلب من الشركة نسخة حديثة للفرع…")

            ' A registered device always wins over the company connection string.
            Dim files = If(Not device Is Nothing,
                PullFromCloud(device, localProfile, work, progress, token, result),
                PullFromCompany(companyCs, localProfile, work, progress, token, result))

            ' From here on the staged files are no longer needed for resume. Unless cancellation
            ' sets this back, Finally empties the work folder whether the refresh succeeds or
            ' fails.
            keepWork = False
            token.ThrowIfCancellationRequested()

            Return RefreshFromLocalFiles(result, localProfile, localCs, files, exists, previous, mailboxSnapshot:=False,
                                         noteCompanyCs:=If(device Is Nothing, companyCs, Nothing), progress:=progress)

        Catch co As OperationCanceledException

            ' A cancellation keeps the work folder so the next run resumes from the partial file
            ' or the meta.
            keepWork = True

            Return Stopped(result, "failed", CancelledLine, "cancelled")

        Catch [stop] As RemoteStop

            Return Stopped(result, [stop].Status, [stop].Line, [stop].Detail)

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException

            ' Unexpected failures are reported with FailedLine, and only the SQL error numbers go
            ' into the detail.
            Return Stopped(result, "failed", FailedLine, "BRANCH_REMOTE_FAILED " & SilaBranchSeedService.SqlNumbers(ex))

        Finally
            ' CleanWork deletes the files directly in the folder but not the folder itself.
            If Not keepWork AndAlso work.Length > 0 Then CleanWork(work)
            result.Seconds = clock.Elapsed.TotalSeconds
        End Try

    End Function

    ''' <summary>
    ''' Builds seed options from the staged files and runs Seed when the database is new, otherwise
    ''' Refresh. On success it marks the result done and records the refresh time in the local
    ''' profile store and, for the company route, at the company. files must hold at least one path:
    ''' the first is the main backup and the rest are extra stripes.
    ''' </summary>
    Friend Shared Function RefreshFromLocalFiles(result As VelratoBranchRemoteCopyResult, localProfile As SilaBranchLocalProfile, localCs As String, files As List(Of String), exists As Boolean, previous As VelratoBranchSeedState, mailboxSnapshot As Boolean, noteCompanyCs As String, progress As IProgress(Of String)) As VelratoBranchRemoteCopyResult

        Dim seedOptions As SilaBranchSeedOptions = New SilaBranchSeedOptions() With {
            .ServerConnectionString = localCs,
            .BackupPath = files(0),
            .TargetDatabase = localProfile.Database,
            .ProgramVersion = ProgramVersionProvider(),
            .SkipCheckDb = SkipCheckDb
        }

        If mailboxSnapshot Then seedOptions.MailboxSnapshot = True

        For index As Integer = 1 To files.Count - 1
            seedOptions.ExtraBackupPaths.Add(files(index))
        Next

        ' A blank or missing login in the profile becomes an empty string, so the checks below
        ' treat it as "no login given".
        Dim userLogin As String = If(localProfile.Login, String.Empty).Trim()

        If previous IsNot Nothing Then

            seedOptions.RegistryDatabase = previous.RegistryDatabase
            ' On a refresh, a login typed into the profile replaces the one from the previous seed
            ' state. No password is passed on this branch.
            seedOptions.LoginName = If(userLogin.Length > 0, userLogin, previous.LoginName)
            seedOptions.SecondBackupPath = previous.SecondBackupPath

        Else

            seedOptions.RegistryDatabase = If(LocalRegistryName Is Nothing, String.Empty, LocalRegistryName())

            ' On a first seed, login and password are set only when the profile names a login.
            If userLogin.Length > 0 Then

                seedOptions.LoginName = userLogin
                seedOptions.LoginPassword = If(localProfile.LoginPassword, String.Empty)

            End If

        End If

        ' Seed progress text goes through Say, so a failing progress sink cannot abort the
        ' restore.
        seedOptions.Progress = Sub(text) Say(progress, text)

        Dim answer As SilaBranchSeedResult = If(exists, SilaBranchSeedService.Refresh(seedOptions), SilaBranchSeedService.Seed(seedOptions))

        ' Seeded is set before the outcome is checked, so it also tells a caller which operation
        ' failed.
        result.Seeded = Not exists

        If Not answer.Ok Then

            Return FromSeed(result, answer)

        End If

        result.Status = "done"
        result.Code = SilaBranchSeedCode.Ok
        result.Line = If(exists, DoneLine, SeededLine)

        ' One timestamp is shared by the local profile store and the company table, so both record
        ' the same refresh time.
        Dim whenUtc = DateTime.UtcNow

        ' Failing to record the refresh time is only traced. The result stays "done" because the
        ' database itself was refreshed.
        Try

            VelratoBranchProfileStore.NoteRefreshed(localProfile.CompanyDatabase, whenUtc)

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("VELRATO_BRANCH_PROFILE_NOTE_FAILED " & ex.GetType().Name)
        End Try

        ' Only the company SQL route passes a connection string. A cloud pull passes Nothing and
        ' skips the company update.
        If noteCompanyCs IsNot Nothing Then

            NoteAtCompany(noteCompanyCs, localProfile.BranchID, whenUtc)

        End If

        ' Adopting the company link runs only after a first seed. Its failure is traced and does
        ' not change the result.
        If Not exists AndAlso AdoptLinkAfterSeed Then

            Try

                SilaBranchCompanyLink.TryAdopt(DatabaseCs(localCs, localProfile.Database))

            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.WriteLine("VELRATO_BRANCH_ADOPT_FAILED " & ex.GetType().Name)
            End Try

        End If

        Return result

    End Function

    ''' <summary>
    ''' Sets the status and line, but keeps any detail already on the result, so the first detail
    ''' recorded wins over later ones.
    ''' </summary>
    Private Shared Function Stopped(result As VelratoBranchRemoteCopyResult, status As String, line As String, detail As String) As VelratoBranchRemoteCopyResult

        result.Status = status
        result.Line = line

        If String.IsNullOrEmpty(result.Detail) Then

            result.Detail = detail

        End If

        Return result

    End Function

    ''' <summary>
    ''' Copies the seed service's code, message and detail onto the result. The Missing,
    ''' Incompatible and Ahead codes map to "waiting"; every other code maps to "failed".
    ''' </summary>
    Private Shared Function FromSeed(result As VelratoBranchRemoteCopyResult, answer As SilaBranchSeedResult) As VelratoBranchRemoteCopyResult

        result.Code = answer.Code
        result.Line = answer.Message
        result.Detail = answer.Detail

        Select Case answer.Code
            Case SilaBranchSeedCode.Missing, SilaBranchSeedCode.Incompatible, SilaBranchSeedCode.Ahead
                result.Status = "waiting"

            Case Else
                result.Status = "failed"

        End Select

        Return result

    End Function

    ''' <summary>
    ''' Progress reporting is optional and best-effort. A missing sink is ignored, and an exception
    ''' from the sink is swallowed.
    ''' </summary>
    Private Shared Sub Say(progress As IProgress(Of String), text As String)

        If progress Is Nothing Then Return

        Try
            progress.Report(text)
        Catch
        End Try

    End Sub

    Private Shared Function DatabaseCs(connectionString As String, database As String) As String

        Return SilaBranchSeedService.DatabaseConnection(connectionString, database)

    End Function

    ''' <summary>
    ''' Tries the profile's server with Windows authentication and a 5-second connect timeout, and
    ''' uses that connection when the current Windows identity is sysadmin. Otherwise, or when the
    ''' probe throws, it returns the profile's own connection string unchanged.
    ''' </summary>
    Public Shared Function MaintenanceConnection(profile As SilaBranchLocalProfile) As String

        Dim agent = profile.ConnectionString(15)

        Try

            Dim builder As New SqlConnectionStringBuilder(agent) With {
                .IntegratedSecurity = True,
                .UserID = String.Empty,
                .Password = String.Empty,
                .ConnectTimeout = 5}

            If IsSysadmin(builder.ConnectionString) Then

                Return builder.ConnectionString

            End If

        Catch e As Exception When Not TypeOf e Is OutOfMemoryException

            Trace.WriteLine("VELRATO_BRANCH_MAINTENANCE_PROBE " & e.GetType().Name)

        End Try

        Return agent

    End Function

    ''' <summary>
    ''' Answers False when the server cannot be reached or the command fails with a SQL or
    ''' invalid-operation error. Any other exception propagates to the caller.
    ''' </summary>
    Friend Shared Function IsSysadmin(connectionString As String) As Boolean

        Dim probe = SysadminProbe

        If probe IsNot Nothing Then

            Return probe(connectionString)

        End If

        Try

            Using server = New SqlConnection(SilaBranchSeedService.MasterConnection(connectionString))

                server.Open()

                Using command = New SqlCommand("SELECT CONVERT(int,ISNULL(IS_SRVROLEMEMBER('sysadmin'),0))", server) With {
                    .CommandTimeout = 10}

                    ' IS_SRVROLEMEMBER can return NULL, and the ISNULL in the query turns that
                    ' into 0, so the conversion always gets an integer.
                    Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1

                End Using

            End Using

        Catch e As Exception When TypeOf e Is SqlException OrElse TypeOf e Is InvalidOperationException

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Using an admin connection that must itself be sysadmin, creates a Windows login for the
    ''' LocalSystem account if it is missing and adds it to the sysadmin role if it is not already a
    ''' member. Returns False on any failure, which is only traced.
    ''' </summary>
    Public Shared Function GrantServiceIdentity(adminConnectionString As String) As Boolean

        Try

            If Not IsSysadmin(adminConnectionString) Then

                Return False

            End If

            ' Translating the well-known SID yields the account name as this machine spells it,
            ' which may be localized.
            Dim account As String = New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing).Translate(GetType(NTAccount)).Value
            ' The same account name is needed as a bracketed identifier and as a quoted literal.
            ' Doubling "]" and "'" keeps either form from ending early.
            Dim bracketed As String = "[" & account.Replace("]", "]]") & "]"
            Dim quoted As String = "N'" & account.Replace("'", "''") & "'"

            Using server = New SqlConnection(SilaBranchSeedService.MasterConnection(adminConnectionString))

                server.Open()

                ' The script checks before acting, so running it again on an already granted
                ' server does nothing.
                Using command = New SqlCommand("IF SUSER_ID(" & quoted & ") IS NULL CREATE LOGIN " & bracketed & " FROM WINDOWS; IF ISNULL(IS_SRVROLEMEMBER('sysadmin'," & quoted & "),0)=0 ALTER SERVER ROLE [sysadmin] ADD MEMBER " & bracketed & ";", server) With {
                    .CommandTimeout = 30}

                    command.ExecuteNonQuery()

                End Using

            End Using

            Return True

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException

            Trace.WriteLine("VELRATO_BRANCH_SERVICE_IDENTITY " & ex.GetType().Name)

            Return False

        End Try

    End Function

    Private Shared Function RequestFlagPath(profile As SilaBranchLocalProfile) As String

        ' Gives a stable 12-character tag for a company and local database pair, compared
        ' case-insensitively. The base64 of its SHA-256 is made filename-safe by replacing "/" and
        ' "+" and then cut to its first 12 characters.
        Dim salt As String = Convert.ToBase64String(
            SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(
            profile.CompanyDatabase.ToLowerInvariant() & "|" & profile.Database.ToLowerInvariant()))).Replace("/", "_").Replace("+", "-").Substring(0, 12)

        Return Path.Combine(VelratoBranchMachineStore.Root(), "refresh-now-" & salt & ".flag")
    End Function

    ''' <summary>
    ''' Asks a background service to refresh by writing a flag file named for this company and
    ''' database. The file holds the request time in round-trip format. Returns False when the
    ''' folder or the file cannot be written.
    ''' </summary>
    Public Shared Function RequestRefreshByService(profile As SilaBranchLocalProfile) As Boolean

        Try

            Dim flag As String = RequestFlagPath(profile)

            VelratoBranchMachineStore.EnsureSharedFolder(Path.GetDirectoryName(flag))

            File.WriteAllText(flag, DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture))

            Return True

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException

            Trace.WriteLine("VELRATO_BRANCH_REFRESH_REQUEST " & ex.GetType().Name)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reports whether a refresh was requested and consumes the request by deleting its flag. It
    ''' returns True only when the delete succeeded, so one request is taken only once.
    ''' </summary>
    Public Shared Function TakeRefreshRequest(profile As SilaBranchLocalProfile) As Boolean

        Try

            Dim flag As String = RequestFlagPath(profile)

            If Not File.Exists(flag) Then

                Return False

            End If

            File.Delete(flag)

            Return True

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException

            Return False

        End Try

    End Function

    ''' <summary>
    ''' The service counts as serving a company when its status file exists, its state equals the
    ''' exact running-state string and it was updated within ServiceFresh. A missing profile, an
    ''' unreadable file or any other error returns False.
    ''' </summary>
    Public Shared Function ServiceServes(profile As SilaBranchLocalProfile) As Boolean

        Dim probe = ServiceProbe

        If probe IsNot Nothing Then

            Return probe(profile)

        End If

        Try

            If profile Is Nothing OrElse String.IsNullOrWhiteSpace(profile.CompanyDatabase) Then

                Return False

            End If

            Dim status As VelratoServiceCompanyStatus = VelratoServicePaths.ReadJson(Of VelratoServiceCompanyStatus)(VelratoServicePaths.CompanyStatusFile(profile.CompanyDatabase))

            Return status IsNot Nothing AndAlso
                   String.Equals(status.State, "تعمل", StringComparison.Ordinal) AndAlso
                   DateTime.UtcNow - status.UpdatedUtc.ToUniversalTime() < ServiceFresh

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the work folder for this company, branch and Windows user, creating it with a
    ''' restricted access list when it is new. IO and access errors become RemoteStop with
    ''' FolderLine.
    ''' </summary>
    Friend Shared Function PrepareWorkFolder(localMaster As SqlConnection, profile As SilaBranchLocalProfile) As String

        Dim baseFolder As String = If(String.IsNullOrWhiteSpace(WorkFolderOverride), Path.Combine(VelratoBranchMachineStore.BaseFolder(), "Pull"), WorkFolderOverride)
        Dim identity As String = Environment.UserDomainName & "\" & Environment.UserName
        ' The folder name is the first 12 URL-safe base64 characters of a SHA-256 over lowercase
        ' company, branch id and Windows identity, so the same user and branch always resume in
        ' the same folder.
        Dim key As String = Convert.ToBase64String(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(profile.CompanyDatabase.ToLowerInvariant() & "|" & profile.BranchID.ToString(CultureInfo.InvariantCulture) & "|" & identity.ToLowerInvariant()))).Replace("/", "_").Replace("+", "-").Substring(0, 12)
        Dim folder As String = Path.Combine(baseFolder, key)

        Try

            ' An existing folder is reused as it is, without setting its access list again, so
            ' resume files from an earlier run stay in place.
            If Directory.Exists(folder) Then

                Return folder

            End If

            Directory.CreateDirectory(folder)

            Dim service As String = String.Empty
            Dim access As DirectorySecurity
            Dim grant As InheritanceFlags

            Try

                ' Looks up the account the local SQL Server process runs as, so that account can
                ' read and write the staged backup files. A SQL error leaves the name empty and
                ' falls back to the broader rule below.
                service = Convert.ToString(SilaBranchSeedService.Scalar(localMaster, "SELECT service_account FROM sys.dm_server_services WHERE process_id=CONVERT(int,SERVERPROPERTY('ProcessID'))"), CultureInfo.InvariantCulture)

            Catch e As SqlException

            End Try

            access = New DirectorySecurity()
            ' Protecting the folder drops inherited permissions, so only the rules added here
            ' apply to it and to everything created inside it.
            access.SetAccessRuleProtection(isProtected:=True, preserveInheritance:=False)
            grant = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
            access.AddAccessRule(New FileSystemAccessRule(identity:=WindowsIdentity.GetCurrent().User, fileSystemRights:=FileSystemRights.FullControl, inheritanceFlags:=grant, propagationFlags:=PropagationFlags.None, type:=AccessControlType.Allow))
            access.AddAccessRule(New FileSystemAccessRule(identity:=New SecurityIdentifier(WellKnownSidType.LocalSystemSid, Nothing), fileSystemRights:=FileSystemRights.FullControl, inheritanceFlags:=grant, propagationFlags:=PropagationFlags.None, type:=AccessControlType.Allow))
            access.AddAccessRule(New FileSystemAccessRule(identity:=New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing), fileSystemRights:=FileSystemRights.FullControl, inheritanceFlags:=grant, propagationFlags:=PropagationFlags.None, type:=AccessControlType.Allow))

            If Not String.IsNullOrWhiteSpace(service) Then

                access.AddAccessRule(New FileSystemAccessRule(service, FileSystemRights.Modify, grant, PropagationFlags.None, AccessControlType.Allow))

            Else
                ' Without a known service account, any authenticated user gets read access, so the
                ' server can still open the backups.
                access.AddAccessRule(New FileSystemAccessRule(identity:=New SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, Nothing), fileSystemRights:=FileSystemRights.ReadAndExecute, inheritanceFlags:=grant, propagationFlags:=PropagationFlags.None, type:=AccessControlType.Allow))

            End If

            Directory.SetAccessControl(folder, access)

            Return folder

        Catch e As Exception When TypeOf e Is IOException OrElse TypeOf e Is UnauthorizedAccessException
            Throw New RemoteStop("failed", FolderLine, "folder " & e.GetType().Name)

        End Try

    End Function

    ''' <summary>
    ''' Best-effort cleanup of files directly in the folder, including the meta files. Subfolders
    ''' are left alone, and files that cannot be deleted are skipped.
    ''' </summary>
    Private Shared Sub CleanWork(folder As String)

        Try

            If Not Directory.Exists(folder) Then
                Return
            End If

            Dim item As String

            For Each item In Directory.GetFiles(folder)

                Try
                    File.Delete(item)
                Catch e As Exception When TypeOf e Is IOException OrElse TypeOf e Is UnauthorizedAccessException
                End Try

            Next

        Catch e As Exception When TypeOf e Is IOException OrElse TypeOf e Is UnauthorizedAccessException
        End Try

    End Sub

    Private Shared Function IsAuthFailure(ex As SqlException) As Boolean

        ' The listed SQL Server error numbers are taken as a refused login for the company
        ' connection and shown to the user as RefusedLine.
        Return ex.Errors.Cast(Of SqlError)().Any(Function(e) e.Number = 18456 OrElse e.Number = 18470 OrElse e.Number = 18452 OrElse e.Number = 4060 OrElse e.Number = 18461 OrElse e.Number = 18487 OrElse e.Number = 18488)
    End Function

    Private Shared Function IsNoRight(ex As SqlException) As Boolean

        ' The listed SQL Server error numbers are taken as missing rights. Callers let these
        ' propagate instead of treating them as a damaged file.
        Return ex.Errors.Cast(Of SqlError)().Any(Function(e) e.Number = 4834 OrElse e.Number = 229 OrElse e.Number = 230 OrElse e.Number = 262 OrElse e.Number = 297 OrElse e.Number = 300 OrElse e.Number = 15247 OrElse e.Number = 916)
    End Function

    Private Shared Function IsMissingFile(ex As SqlException) As Boolean

        ' This error number is treated as "the backup file is not there", so RemoteInfo answers
        ' False instead of throwing.
        Return ex.Errors.Cast(Of SqlError)().Any(Function(e) e.Number = 4860)
    End Function

    ''' <summary>
    ''' OPENROWSET(BULK ...) takes its path only as a literal, so the path is embedded in the SQL
    ''' with single quotes doubled instead of passed as a parameter.
    ''' </summary>
    Private Shared Function Literal(text As String) As String
        Return "N'" & text.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Company SQL route. It logs in, checks rights, then either resumes a stored plan whose remote
    ''' files still match or has the server make a new backup. Every stripe is pulled into the work
    ''' folder and the remote files are deleted afterwards. Returns the local paths in stripe order.
    ''' </summary>
    Private Shared Function PullFromCompany(companyCs As String, profile As SilaBranchLocalProfile, workFolder As String, progress As IProgress(Of String), token As CancellationToken, result As VelratoBranchRemoteCopyResult) As List(Of String)

        ' The company database to back up is the Initial Catalog of the company connection string.
        ' The login itself goes to master on the same server.
        Dim source As String = New SqlConnectionStringBuilder(companyCs).InitialCatalog

        If String.IsNullOrWhiteSpace(source) Then
            Throw New RemoteStop("failed", IncompleteLine, "no company database")
        End If

        Using login As SqlConnection = New SqlConnection(SilaBranchSeedService.MasterConnection(companyCs))

            Try
                login.Open()

            Catch ex As SqlException

                ' Login errors become RefusedLine. Any other failure to open the connection
                ' becomes UnreachableLine, and the next run retries.
                If IsAuthFailure(ex) Then
                    Throw New RemoteStop("failed", RefusedLine, "company login " & SilaBranchSeedService.SqlNumbers(ex))
                End If
                Throw New RemoteStop("failed", UnreachableLine, "company unreachable " & SilaBranchSeedService.SqlNumbers(ex))

            End Try

            ' A sysadmin skips both permission checks. Anyone else needs the bulk-operations
            ' right, which reading the files back requires, and BACKUP DATABASE on the source
            ' database.
            Dim sysadmin As Boolean = Convert.ToInt32(SilaBranchSeedService.Scalar(login, "SELECT CONVERT(int,ISNULL(IS_SRVROLEMEMBER('sysadmin'),0))"), CultureInfo.InvariantCulture) = 1

            If Not sysadmin AndAlso Convert.ToInt32(SilaBranchSeedService.Scalar(login, "SELECT CONVERT(int,ISNULL(HAS_PERMS_BY_NAME(NULL,NULL,'ADMINISTER BULK OPERATIONS'),0))"), CultureInfo.InvariantCulture) <> 1 Then
                Throw New RemoteStop("no_right", NoRightLine, "no ADMINISTER BULK OPERATIONS")
            End If
            If Not sysadmin AndAlso Convert.ToInt32(SilaBranchSeedService.Scalar(login, "SELECT CONVERT(int,ISNULL(HAS_PERMS_BY_NAME(@d,'DATABASE','BACKUP DATABASE'),0))", "@d", source), CultureInfo.InvariantCulture) <> 1 Then
                Throw New RemoteStop("no_right", NoRightLine, "no BACKUP DATABASE")
            End If

            ' A stored plan is reused only if every remote stripe still has its recorded size and
            ' hash. Otherwise the work folder is cleared and a new backup is made.
            Dim plan As RemotePlan = ReadMeta(workFolder)

            If plan IsNot Nothing Then

                Dim intact As Boolean = True
                Dim searchSize As Long

                Try

                    For Each p As RemoteStripe In plan.Stripes

                        Dim searchHash As String = String.Empty

                        If Not RemoteInfo(login, p.RemotePath, searchSize, searchHash) OrElse searchSize <> p.Size OrElse Not String.Equals(searchHash, p.Hash, StringComparison.OrdinalIgnoreCase) Then
                            intact = False
                        End If
                    Next
                Catch ex As SqlException When Not IsNoRight(ex)
                    intact = False
                End Try
                If intact Then
                    result.Resumed = True
                Else
                    CleanWork(workFolder)
                    plan = Nothing
                End If
            End If
            token.ThrowIfCancellationRequested()
            If plan Is Nothing Then
                plan = MakeRemoteBackup(login, companyCs, source, profile, workFolder, progress, token)
                ' The plan is written before any byte is pulled, so a later run can find and check
                ' the same remote files.
                WriteMeta(workFolder, plan)
            End If

            Dim local As New List(Of String)

            For index As Integer = 0 To plan.Stripes.Count - 1

                Dim current As RemoteStripe = plan.Stripes(index)

                token.ThrowIfCancellationRequested()

                ' PullFile returns 0 for a stripe already complete on disk, so BytesPulled counts
                ' only what crossed the network in this run.
                result.BytesPulled += PullFile(login, current, workFolder, index, plan.Stripes.Count, progress, token)

                local.Add(current.LocalPath)

            Next

            ' Remote files are deleted only after every stripe is local. A delete that fails is
            ' traced and does not stop the pull.
            For Each p As RemoteStripe In plan.Stripes
                DeleteRemote(login, p.RemotePath)
            Next

            Return local

        End Using

    End Function

    ''' <summary>
    ''' Finds the company server's backup folder. It tries the instance registry value first, then
    ''' the default backup path, then the default data path, and stops with FailedLine if all three
    ''' are blank. A trailing backslash is removed so callers can append a file name.
    ''' </summary>
    Private Shared Function RemoteBackupFolder(m As SqlConnection) As String

        Dim folder As String = String.Empty

        Try

            Dim read As DataTable = SilaBranchSeedService.Table(m, "DECLARE @d nvarchar(4000); EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE',N'Software\Microsoft\MSSQLServer\MSSQLServer',N'BackupDirectory',@d OUTPUT; SELECT @d;")

            If read.Rows.Count = 1 AndAlso Not read.Rows(0).IsNull(0) Then

                folder = Convert.ToString(read.Rows(0)(0), CultureInfo.InvariantCulture)

            End If

        Catch e As SqlException

        End Try

        If String.IsNullOrWhiteSpace(folder) Then

            folder = SilaBranchSeedService.DefaultPath(m, "InstanceDefaultBackupPath")

        End If

        If String.IsNullOrWhiteSpace(folder) Then
            folder = SilaBranchSeedService.DefaultPath(m, "InstanceDefaultDataPath")
        End If

        If String.IsNullOrWhiteSpace(folder) Then
            Throw New RemoteStop("failed", FailedLine, "no backup folder")
        End If

        Return folder.TrimEnd("\"c)

    End Function

    ''' <summary>
    ''' Reads a remote file's length and SHA-256 through OPENROWSET and returns False when the file
    ''' is missing. If hashing fails with a non-fatal error (severity below 20) that is neither
    ''' missing rights nor a login error, only the length is read again and the hash is left empty.
    ''' </summary>
    Private Shared Function RemoteInfo(m As SqlConnection, remotePath As String, ByRef size As Long, ByRef hashHex As String) As Boolean

        size = 0
        hashHex = String.Empty

        Dim from As String = " FROM OPENROWSET(BULK " & Literal(remotePath) & ", SINGLE_BLOB) AS x"

        Try

            Using command As New SqlCommand("SELECT DATALENGTH(x.BulkColumn),HASHBYTES('SHA2_256',x.BulkColumn)" & from, m) With {.CommandTimeout = 0}

                Using reader = command.ExecuteReader()

                    If Not reader.Read() Then
                        Return False
                    End If

                    size = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                    If Not reader.IsDBNull(1) Then
                        ' The hash is turned into lowercase hex with no separators, the same form
                        ' HashOf produces, so the two can be compared directly.
                        hashHex = BitConverter.ToString(CType(reader.GetValue(1), Byte())).Replace("-", String.Empty).ToLowerInvariant()
                    End If

                    Return True
                End Using
            End Using

        Catch ex As SqlException When IsMissingFile(ex)
            Return False

        Catch ex As SqlException When Not IsNoRight(ex) AndAlso Not IsAuthFailure(ex) AndAlso ex.Class < 20
            Using command As New SqlCommand("SELECT DATALENGTH(x.BulkColumn)" & from, m) With {.CommandTimeout = 0}

                Dim value As Object = command.ExecuteScalar()

                If value Is Nothing OrElse value Is DBNull.Value Then
                    Return False
                End If

                size = Convert.ToInt64(value, CultureInfo.InvariantCulture)
                Return True
            End Using
        End Try

    End Function

    ''' <summary>
    ''' Deletes a backup file on the company server. Failure is only traced, so the file may stay
    ''' there.
    ''' </summary>
    Private Shared Sub DeleteRemote(m As SqlConnection, remotePath As String)
        Try
            SilaBranchSeedService.Exec(m, "EXEC master.dbo.xp_delete_file 0,@p;", "@p", remotePath)
        Catch ex As SqlException
            Trace.WriteLine("VELRATO_BRANCH_REMOTE_FILE_STAYS " & SilaBranchSeedService.SqlNumbers(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Copies one remote stripe into set-N.bak in the work folder, with N starting at 1, by way of
    ''' a .part file that resume extends. The file is renamed only after its hash matches, and a
    ''' mismatch earns one retry from scratch. Returns the bytes read over the network in this call.
    ''' </summary>
    Private Shared Function PullFile(m As SqlConnection, stripe As RemoteStripe, workFolder As String, index As Integer, count As Integer, progress As IProgress(Of String), token As CancellationToken) As Long

        Dim pulled As Long
        Dim final As String = Path.Combine(workFolder, "set-" & (index + 1).ToString(CultureInfo.InvariantCulture) & ".bak")
        Dim [partial] As String = final & ".part"

        stripe.LocalPath = final

        ' A finished file of the right size counts as already pulled. Its hash is not checked
        ' again here.
        If File.Exists(final) AndAlso New FileInfo(final).Length = stripe.Size Then

            Return 0L

        End If

        ' A first pass whose hash does not match deletes the .part file, so the second pass starts
        ' from byte 0. A second mismatch stops with "hash mismatch".
        For pass As Integer = 1 To 2

            Dim position As Long = 0L

            If File.Exists([partial]) Then

                position = New FileInfo([partial]).Length

                ' A .part file longer than the stripe cannot be a prefix of it, so it is discarded
                ' and the pull starts over.
                If position > stripe.Size Then

                    File.Delete([partial])
                    position = 0L

                End If

            End If

            Dim network As Boolean = True

            Using disk As New FileStream([partial], FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read)

                ' Truncating to the resume position drops any bytes written past it before an
                ' interruption.
                disk.SetLength(position)
                disk.Seek(position, SeekOrigin.Begin)

                While position < stripe.Size

                    token.ThrowIfCancellationRequested()

                    Dim want = Math.Min(ChunkBytes, stripe.Size - position)
                    Dim piece = ReadChunk(m, stripe.RemotePath, position, want, network)

                    disk.Write(piece, 0, piece.Length)
                    ' Flushing to disk after each chunk means the .part file's length after a
                    ' crash counts only bytes that were actually stored.
                    disk.Flush(flushToDisk:=True)

                    position += piece.Length
                    pulled += piece.Length

                    ' Progress for this stripe. For example, 96 MiB of 150 MiB gives 96*100 \ 150
                    ' = 64%. Max(1, Size) avoids division by zero on an empty stripe.
                    Dim percent = CInt(Math.Min(100L, position * 100L \ Math.Max(1L, stripe.Size)))

                    Say(progress, "يُنقل ملف النسخة من الشركة: " & percent.ToString(CultureInfo.InvariantCulture) &
                        "%" & If(count > 1, " (الجزء " & (index + 1).ToString(CultureInfo.InvariantCulture) & " من " &
                        count.ToString(CultureInfo.InvariantCulture) & ")", String.Empty))

                    Dim done = AfterChunk
                    If done IsNot Nothing Then done(position, stripe.Size)

                End While

            End Using

            ' An empty hash, left when the server could not hash the file, skips verification. The
            ' size alone then decides.
            If stripe.Hash.Length = 0 OrElse String.Equals(HashOf([partial]), stripe.Hash, StringComparison.OrdinalIgnoreCase) Then
                Dim kept = FilePulled
                If kept IsNot Nothing Then kept(stripe.RemotePath, [partial], stripe.Hash)
                ' Any older final file is removed first, because File.Move will not overwrite an
                ' existing file.
                If File.Exists(final) Then File.Delete(final)
                File.Move([partial], final)
                Return pulled
            End If

            File.Delete([partial])

            If pass = 2 Then
                Throw New RemoteStop("failed", FailedLine, "hash mismatch")
            End If

        Next

        Return pulled

    End Function

    ''' <summary>
    ''' Returns the file's SHA-256 as lowercase hex without separators, matching the form the server
    ''' hash and the cloud hash are compared in.
    ''' </summary>
    Private Shared Function HashOf(filePath As String) As String
        Using hasher As SHA256 = SHA256.Create()
            Using disk As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return BitConverter.ToString(hasher.ComputeHash(disk)).Replace("-", String.Empty).ToLowerInvariant()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Format: "v1", then "seed=" with the plan id in N format, then "stripes=" with the count,
    ''' then one "size|hash|remotePath" line per stripe. For example, two stripes give five lines.
    ''' </summary>
    Private Shared Sub WriteMeta(workFolder As String, plan As RemotePlan)

        Dim lines As New List(Of String) From {"v1"}
        lines.Add("seed=" & plan.SeedId.ToString("N"))
        lines.Add("stripes=" & plan.Stripes.Count.ToString(CultureInfo.InvariantCulture))

        For Each p As RemoteStripe In plan.Stripes

            lines.Add(p.Size.ToString(CultureInfo.InvariantCulture) & "|" & p.Hash & "|" & p.RemotePath)

        Next

        File.WriteAllLines(Path.Combine(workFolder, MetaFile), lines, New UTF8Encoding(False))

    End Sub

    ''' <summary>
    ''' Reads back what WriteMeta wrote. It returns Nothing for a missing file, a wrong header, a
    ''' stripe count that does not match the line count or a malformed line, so a bad meta file just
    ''' means starting a new backup.
    ''' </summary>
    Private Shared Function ReadMeta(workFolder As String) As RemotePlan

        Try

            Dim metaPath As String = Path.Combine(workFolder, MetaFile)

            If Not File.Exists(metaPath) Then
                Return Nothing
            End If

            Dim lines As String() = File.ReadAllLines(metaPath, Encoding.UTF8)

            If lines.Length < 4 OrElse lines(0) <> "v1" Then
                Return Nothing
            End If

            ' Substring(5) and Substring(8) skip the "seed=" and "stripes=" prefixes written by
            ' WriteMeta.
            Dim plan As New RemotePlan() With {.SeedId = Guid.ParseExact(lines(1).Substring(5), "N")}
            Dim many As Integer = Integer.Parse(lines(2).Substring(8), CultureInfo.InvariantCulture)

            If many < 1 OrElse lines.Length <> 3 + many Then
                Return Nothing
            End If

            For index As Integer = 0 To many - 1

                Dim part() As String = lines(3 + index).Split("|"c)

                If part.Length < 3 Then
                    Return Nothing
                End If

                ' The remote path is the last field and may itself contain "|", so everything
                ' after the second separator is joined back together.
                plan.Stripes.Add(New RemoteStripe With {
                    .Size = Long.Parse(part(0), CultureInfo.InvariantCulture),
                    .Hash = part(1),
                    .RemotePath = String.Join("|", part.Skip(2))})

            Next

            Return plan

        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Records the refresh time for this branch at the company, but only if the company's tracking
    ''' table exists. The dynamic SQL keeps the update from failing to compile on databases without
    ''' that table. SQL errors are traced, and other exceptions propagate.
    ''' </summary>
    Private Shared Sub NoteAtCompany(companyCs As String, branchId As Integer, whenUtc As DateTime)
        Try
            Using server = New SqlConnection(companyCs)
                server.Open()
                SilaBranchSeedService.Exec(server, "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblVelratoBranchLocalCopy SET LastRefreshUtc=@u WHERE BranchID=@b',N'@u datetime2,@b int',@u=@when,@b=@branch;", "@when", whenUtc, "@branch", branchId)
            End Using
        Catch ex As SqlException
            Trace.WriteLine("VELRATO_BRANCH_REGISTRY_NOTE_PENDING " & SilaBranchSeedService.SqlNumbers(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Seconds to wait before poll number attempt. For example, attempt 0 waits 2 s and attempt 4
    ''' waits 13 s. Negative attempts count as 0, and attempt 6 or above always waits 30 s, so the
    ''' first seven pauses add up to 81 s.
    ''' </summary>
    Public Shared Function CloudBackoff(attempt As Integer) As TimeSpan
        Dim table As Integer() = {2, 3, 5, 8, 13, 20, 30}
        Return TimeSpan.FromSeconds(table(Math.Min(Math.Max(attempt, 0), table.Length - 1)))
    End Function

    ''' <summary>
    ''' Runs the async cloud pull synchronously. If the device is refused and the stored token has
    ''' changed since this run loaded it, the pull is retried once with the newly loaded device. An
    ''' unchanged or missing device rethrows the refusal.
    ''' </summary>
    Private Shared Function PullFromCloud(cloud As VelratoBranchCloudDeviceData, profile As SilaBranchLocalProfile, workFolder As String, progress As IProgress(Of String), token As CancellationToken, result As VelratoBranchRemoteCopyResult) As List(Of String)
        Try
            Return Task.Run(Function() PullFromCloudAsync(cloud, workFolder, progress, token, result)).GetAwaiter().GetResult()
        Catch [stop] As RemoteStop When [stop].Detail.StartsWith("cloud device refused", StringComparison.Ordinal)
            Dim current = CloudDeviceLoader(profile.CompanyDatabase)
            If current Is Nothing OrElse String.Equals(current.Token, cloud.Token, StringComparison.Ordinal) Then Throw
            Return Task.Run(Function() PullFromCloudAsync(current, workFolder, progress, token, result)).GetAwaiter().GetResult()
        End Try
    End Function

    ''' <summary>
    ''' Reads the "Error" property from a JSON error body, matched case-insensitively. Returns an
    ''' empty string when the property is absent or the body is not a JSON object.
    ''' </summary>
    Private Shared Function CloudCode(content As String) As String

        Try
            Dim code As JToken = JObject.Parse(content).GetValue("Error", StringComparison.OrdinalIgnoreCase)

            Return If(code Is Nothing, String.Empty, Convert.ToString(code, CultureInfo.InvariantCulture))

        Catch ex As Exception When TypeOf ex Is JsonException OrElse TypeOf ex Is ArgumentException
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' The client's own timeout is switched off, because each request gets its own timeout in
    ''' CloudSendAsync and the download is not limited by one.
    ''' </summary>
    Private Shared Function NewCloudClient(address As Uri) As HttpClient

        Return New HttpClient(CloudHandlerFactory.Invoke()) With {
            .BaseAddress = address,
            .Timeout = Timeout.InfiniteTimeSpan}

    End Function

    ''' <summary>
    ''' Returns for 2xx and throws RemoteStop for everything else. A 401, or a 403 with a device
    ''' code, means the device is refused. Known error codes come next, then the remaining 403 and
    ''' 410 replies as an unavailable company, 429 and 5xx as unreachable, and anything else as
    ''' FailedLine.
    ''' </summary>
    Private Shared Sub RequireCloudOk(reply As CloudReply)
        If reply.Status >= 200 AndAlso reply.Status < 300 Then Return

        Dim code = CloudCode(reply.Content)

        If reply.Status = 401 OrElse
           (reply.Status = 403 AndAlso (code = "DEVICE_REQUIRED" OrElse code = "DEVICE_UNAVAILABLE")) Then

            Throw New RemoteStop("failed", CloudDeviceRefusedLine, "cloud device refused " & code)
        End If

        ' TOO_SOON and the busy codes give "waiting", so the caller retries later. The other codes
        ' are final "failed" states.
        Select Case code
            Case "BRANCH_COPY_PAID_ONLY"
                Throw New RemoteStop("failed", CloudPaidOnlyLine, "cloud " & code)

            Case "BRANCH_COPY_TOO_SOON"
                Throw New RemoteStop("waiting", CloudTooSoonLine, "cloud " & code)

            Case "BACKUP_ALREADY_RUNNING", "COMPANY_BUSY", "ADMINISTRATION_BUSY"
                Throw New RemoteStop("waiting", CloudBusyLine, "cloud " & code)

            Case "BRANCH_NOT_FOUND"
                Throw New RemoteStop("failed", CloudBranchLine, "cloud " & code)

            Case "CLOUD_DEVICE_PILOT_MAINTENANCE_UNSUPPORTED"
                Throw New RemoteStop("failed", CloudScopedLine, "cloud " & code)

        End Select

        If reply.Status = 403 OrElse reply.Status = 410 Then
            Throw New RemoteStop("failed", CloudCompanyLine, "cloud " & reply.Status.ToString(CultureInfo.InvariantCulture) & " " & code)

        End If

        If reply.Status = 429 OrElse reply.Status >= 500 Then

            Throw New RemoteStop("failed", UnreachableLine, "cloud " & reply.Status.ToString(CultureInfo.InvariantCulture))

        End If

        Throw New RemoteStop("failed", FailedLine, "cloud " & reply.Status.ToString(CultureInfo.InvariantCulture) & " " & code)

    End Sub

    ''' <summary>
    ''' Reads a backup-info reply and requires a non-empty request id and state. A body that cannot
    ''' be read or is incomplete stops with FailedLine.
    ''' </summary>
    Private Shared Function ParseInfo(reply As CloudReply) As VelratoPortableBackupInfo
        Dim info As VelratoPortableBackupInfo = Nothing
        Try
            info = JsonConvert.DeserializeObject(Of VelratoPortableBackupInfo)(reply.Content)
        Catch ex As JsonException
        End Try

        If info Is Nothing OrElse info.RequestId = Guid.Empty OrElse String.IsNullOrEmpty(info.State) Then Throw New RemoteStop("failed", FailedLine, "cloud answer unreadable")
        Return info
    End Function

    ''' <summary>
    ''' True only when the device's token is still accepted by the cloud. Every failure, including
    ''' an invalid service address or a timeout, returns False instead of throwing.
    ''' </summary>
    Public Shared Function CloudAnswers(cloud As VelratoBranchCloudDeviceData) As Boolean

        If cloud Is Nothing Then

            Return False

        End If

        Try
            Return Task.Run(Function() CloudAnswersAsync(cloud)).GetAwaiter().GetResult()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Revokes the company's cloud device at the cloud first and removes the local device record
    ''' only once the revocation is confirmed. No device counts as already removed. A failure to
    ''' delete the local file is traced but still returns True.
    ''' </summary>
    Public Shared Function RemoveCloudDevice(companyDatabase As String) As Boolean
        Dim cloud As VelratoBranchCloudDeviceData = CloudDeviceLoader(companyDatabase)

        If cloud Is Nothing Then
            Return True
        End If

        Dim revoked As Boolean

        Try
            revoked = Task.Run(Function() RevokeCloudDeviceAsync(cloud)).GetAwaiter().GetResult()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("VELRATO_BRANCH_CLOUD_REVOKE_PENDING " & ex.GetType().Name)
            revoked = False
        End Try

        If Not revoked Then
            Return False
        End If

        Try
            VelratoBranchCloudDevice.Remove(companyDatabase)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Trace.WriteLine("VELRATO_BRANCH_CLOUD_DEVICE_FILE_STAYS " & ex.GetType().Name)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Blocking wrapper over RegisterCloudDeviceAsync. It is the default CloudDeviceRegistrar.
    ''' </summary>
    Public Shared Function RegisterCloudDevice(companyDatabase As String, branchId As Long, token As CancellationToken) As VelratoBranchCloudDeviceData
        Return Task.Run(Function() RegisterCloudDeviceAsync(companyDatabase, branchId, token)).GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' Maps a registration failure to a user line. Known server codes get their specific line, and
    ''' any other exception gets CloudRegisterFailedLine.
    ''' </summary>
    Public Shared Function CloudRegisterLine(ex As Exception) As String
        Dim cloud = TryCast(ex, SilaCloudRequestException)
        If cloud IsNot Nothing Then
            Select Case cloud.ServerCode
                Case "BRANCH_COPY_PAID_ONLY"
                    Return CloudPaidOnlyLine
                Case "BRANCH_NOT_FOUND"
                    Return CloudBranchLine
                Case "BACKUP_COMPANY_UNAVAILABLE"
                    Return CloudCompanyLine
                Case "CLOUD_DEVICE_PILOT_MAINTENANCE_UNSUPPORTED"
                    Return CloudScopedLine
            End Select
        End If
        Return CloudRegisterFailedLine
    End Function

    ''' <summary>
    ''' Writes four lines: "cloud1", the request id in N format, the size, and the SHA-256 (empty
    ''' when unknown).
    ''' </summary>
    Private Shared Sub WriteCloudMeta(workFolder As String, requestId As Guid, size As Long, sha As String)
        File.WriteAllLines(Path.Combine(workFolder, CloudMetaFile), New String() {"cloud1", requestId.ToString("N"), size.ToString(CultureInfo.InvariantCulture), If(sha, String.Empty)}, New UTF8Encoding(False))
    End Sub

    Private Shared Sub DeleteCloudMeta(workFolder As String)
        Try
            Dim metaPath As String = Path.Combine(workFolder, CloudMetaFile)
            If File.Exists(metaPath) Then
                File.Delete(metaPath)
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing, short, wrongly headed or unparsable file, so the cloud pull
    ''' just places a new order.
    ''' </summary>
    Private Shared Function ReadCloudMeta(workFolder As String) As CloudMeta
        Try
            Dim metaPath As String = Path.Combine(workFolder, CloudMetaFile)
            If Not File.Exists(metaPath) Then
                Return Nothing
            End If

            Dim lines As String() = File.ReadAllLines(metaPath, Encoding.UTF8)
            If lines.Length < 4 OrElse lines(0) <> "cloud1" Then
                Return Nothing
            End If

            Return New CloudMeta With {
                .RequestId = Guid.ParseExact(lines(1), "N"),
                .Size = Long.Parse(lines(2), CultureInfo.InvariantCulture),
                .Sha = lines(3)}
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Best-effort token rotation. It skips when the token was rotated, or, if never rotated,
    ''' registered, less than CloudRotateEvery ago. A non-200 reply or a token not exactly 64
    ''' characters long is ignored. Errors other than cancellation are only traced.
    ''' </summary>
    Private Shared Async Function TryRotateAsync(client As HttpClient, cloud As VelratoBranchCloudDeviceData, token As CancellationToken) As Task

        Try
            If cloud.RotatedTicks > 0L AndAlso DateTime.UtcNow - New DateTime(cloud.RotatedTicks, DateTimeKind.Utc) < CloudRotateEvery Then Return
            If cloud.RegisteredTicks > 0L AndAlso cloud.RotatedTicks = 0L AndAlso DateTime.UtcNow - New DateTime(cloud.RegisteredTicks, DateTimeKind.Utc) < CloudRotateEvery Then Return
            Dim reply = Await CloudSendAsync(client, HttpMethod.Post, "v1/branch-copy-devices/self/rotate", cloud.Token, "{}", token, CloudProbeTimeout).ConfigureAwait(False)

            If reply.Status <> 200 Then
                Return
            End If

            Dim answer = JsonConvert.DeserializeObject(Of VelratoBranchCloudToken)(reply.Content)
            If answer Is Nothing OrElse answer.Token Is Nothing OrElse answer.Token.Length <> 64 Then
                Return
            End If

            ' The in-memory device takes the new token only if the store saved it, so memory and
            ' disk never disagree about which token is current.
            If VelratoBranchCloudDevice.NoteRotated(cloud.CompanyDatabase, answer.Token, DateTime.UtcNow) Then
                cloud.Token = answer.Token
                cloud.RotatedTicks = DateTime.UtcNow.Ticks
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is OperationCanceledException
            Trace.WriteLine("VELRATO_BRANCH_CLOUD_ROTATE_PENDING " & ex.GetType().Name)
        End Try
    End Function

    ''' <summary>
    ''' True when the cloud confirms deletion, or answers 403 DEVICE_UNAVAILABLE, which means the
    ''' device is already gone. An invalid address or a transport failure gives False. It is never
    ''' cancelled by the caller.
    ''' </summary>
    Private Shared Async Function RevokeCloudDeviceAsync(cloud As VelratoBranchCloudDeviceData) As Task(Of Boolean)

        Dim address As Uri

        Try

            address = SilaCloudPolicy.ServiceUri(cloud.ServiceUrl)

        Catch ex As InvalidOperationException

            Return False

        End Try

        Using client = NewCloudClient(address)

            Try

                Dim reply = Await CloudSendAsync(client, HttpMethod.Delete, "v1/branch-copy-devices/self", cloud.Token, Nothing, CancellationToken.None, CloudRequestTimeout).ConfigureAwait(False)

                If reply.Status >= 200 AndAlso reply.Status < 300 Then

                    Return True

                End If

                Return reply.Status = 403 AndAlso CloudCode(reply.Content) = "DEVICE_UNAVAILABLE"

            Catch ex As RemoteStop

                Return False

            End Try
        End Using
    End Function

    ''' <summary>
    ''' Registers this machine for the named company and branch through the signed-in cloud runtime
    ''' and saves the returned device and token locally. It throws InvalidOperationException when
    ''' the company is not in the cloud profile or the grant lacks a 64-character token.
    ''' </summary>
    Private Shared Async Function RegisterCloudDeviceAsync(companyDatabase As String, branchId As Long, token As CancellationToken) As Task(Of VelratoBranchCloudDeviceData)

        Dim company As SilaCloudCompany = SilaCloudRuntime.Profile.Companies.SingleOrDefault(
            Function(c) String.Equals(c.DatabaseName, companyDatabase, StringComparison.OrdinalIgnoreCase))

        If company Is Nothing Then Throw New InvalidOperationException("company")

        Dim grant = Await SilaCloudRuntime.RequestAsync(Of VelratoBranchCloudGrant)(HttpMethod.Post, "v1/companies/" & company.CompanyId.ToString() & "/branch-copy-devices", New With {.RequestId = Guid.NewGuid(), .BranchId = branchId, .DeviceName = Environment.MachineName}, token, Nothing, Nothing).ConfigureAwait(False)

        If grant Is Nothing OrElse String.IsNullOrWhiteSpace(grant.Token) OrElse grant.Token.Length <> 64 Then Throw New InvalidOperationException("grant")

        Dim cloud = New VelratoBranchCloudDeviceData With {
            .CompanyDatabase = companyDatabase.Trim(),
            .CompanyId = company.CompanyId,
            .BranchID = CInt(branchId),
            .ServiceUrl = SilaCloudRuntime.ServiceUrl,
            .DeviceId = grant.DeviceId,
            .Token = grant.Token,
            .RegisteredTicks = DateTime.UtcNow.Ticks}
        VelratoBranchCloudDevice.Save(cloud)

        Return cloud
    End Function

    ''' <summary>
    ''' Sends one authorised request with a bearer token and returns the status and body for every
    ''' HTTP status. The timeout is linked to the caller's token: if the timeout fires first, the
    ''' request stops with "cloud timeout", while the caller's own cancellation propagates as
    ''' OperationCanceledException. Transport errors become "cloud unreachable".
    ''' </summary>
    Private Shared Async Function CloudSendAsync(client As HttpClient, method As HttpMethod, route As String, bearer As String, json As String, token As CancellationToken, timeoutSpan As TimeSpan) As Task(Of CloudReply)

        Using timeoutSource As New CancellationTokenSource(timeoutSpan)

            Using linked = CancellationTokenSource.CreateLinkedTokenSource(token, timeoutSource.Token)

                Using request As New HttpRequestMessage(method, route)

                    request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", bearer)

                    If json IsNot Nothing Then
                        request.Content = New StringContent(json, Encoding.UTF8, "application/json")
                    End If

                    Try

                        Using response = Await client.SendAsync(request, linked.Token).ConfigureAwait(False)

                            Dim content = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)

                            Return New CloudReply With {.Status = CInt(response.StatusCode), .Content = content}

                        End Using

                    Catch ex As OperationCanceledException When Not token.IsCancellationRequested
                        Throw New RemoteStop("failed", UnreachableLine, "cloud timeout")

                    Catch ex As HttpRequestException
                        Throw New RemoteStop("failed", UnreachableLine, "cloud unreachable")

                    End Try

                End Using

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Cloud route. It resumes the recorded request while the cloud still reports it as usable,
    ''' otherwise orders a new copy. It polls with backoff until the copy is Ready, downloads it as
    ''' set-1.bak with up to two integrity rounds, and rotates the device token once the download
    ''' has succeeded. Returns the single local path.
    ''' </summary>
    Private Shared Async Function PullFromCloudAsync(cloud As VelratoBranchCloudDeviceData, workFolder As String, progress As IProgress(Of String), token As CancellationToken, result As VelratoBranchRemoteCopyResult) As Task(Of List(Of String))

        Dim address As Uri

        Try
            address = SilaCloudPolicy.ServiceUri(cloud.ServiceUrl)
        Catch ex As InvalidOperationException
            ' An unusable service address is reported as a refused device, so PullFromCloud can
            ' retry with a newly loaded device record.
            Throw New RemoteStop("failed", CloudDeviceRefusedLine, "cloud device refused address")
        End Try

        Dim target As String = Path.Combine(workFolder, "set-1.bak")

        Using client = NewCloudClient(address)

            Dim meta As CloudMeta = ReadCloudMeta(workFolder)
            Dim info As VelratoPortableBackupInfo = Nothing

            If meta IsNot Nothing Then

                ' Asks the cloud about the recorded request. A 404 or 410 means the copy is gone
                ' and a new one must be ordered.
                Dim check = Await CloudSendAsync(client, HttpMethod.Get, "v1/branch-copies/" & meta.RequestId.ToString(), cloud.Token, Nothing, token, CloudRequestTimeout).ConfigureAwait(False)
                Dim usable As Boolean

                If check.Status = 404 OrElse check.Status = 410 Then
                    usable = False
                Else
                    RequireCloudOk(check)
                    info = ParseInfo(check)
                    ' AndAlso binds tighter than OrElse, so Queued and Running are always usable,
                    ' while Ready is usable only when no hash was recorded or the hash still
                    ' matches.
                    usable = info.State = "Queued" OrElse info.State = "Running" OrElse
                             info.State = "Ready" AndAlso (meta.Sha.Length = 0 OrElse String.Equals(info.Sha256, meta.Sha, StringComparison.OrdinalIgnoreCase))
                End If

                If usable Then
                    ' Resumed is reported only when a partial download file is actually present.
                    result.Resumed = Directory.GetFiles(workFolder, "*.partial").Length > 0
                Else
                    CleanWork(workFolder)
                    meta = Nothing
                    info = Nothing
                End If

            End If

            If info Is Nothing Then

                Dim id As Guid = Guid.NewGuid()

                ' The new id is recorded before the order is sent, so a run that stops right after
                ' the cloud accepts it can look the request up by the same id.
                WriteCloudMeta(workFolder, id, 0L, String.Empty)

                Say(progress, "يُطلب من الشركة نسخة حديثة للفرع…")

                Dim order = Await CloudSendAsync(client, HttpMethod.Post, "v1/branch-copies", cloud.Token, JsonConvert.SerializeObject(New With {.RequestId = id}), token, CloudRequestTimeout).ConfigureAwait(False)

                ' A rejected order removes the meta first, so the next run does not poll an id the
                ' cloud never accepted.
                If order.Status < 200 OrElse order.Status >= 300 Then
                    DeleteCloudMeta(workFolder)
                    RequireCloudOk(order)
                End If

                info = ParseInfo(order)
                ' The meta is rewritten with the request id the cloud returned in its reply.
                WriteCloudMeta(workFolder, info.RequestId, 0L, String.Empty)

            End If

            Dim attempt As Integer = 0
            Dim waited As TimeSpan = TimeSpan.Zero

            ' Polls until Ready. Failed or Expired copies end the pull and clear the meta. A total
            ' pause reaching CloudPollDeadline ends this run as "waiting" but keeps the meta, so
            ' the next run continues polling the same request.
            Do While info.State <> "Ready"

                token.ThrowIfCancellationRequested()

                If info.State = "Failed" OrElse info.State = "Expired" Then
                    DeleteCloudMeta(workFolder)
                    Throw New RemoteStop("failed", FailedLine, "cloud copy " & info.State & " " & If(info.ErrorCode, String.Empty))
                End If

                If waited >= CloudPollDeadline Then
                    Throw New RemoteStop("waiting", CloudPreparingLine, "cloud copy still preparing")
                End If

                Say(progress, "تُجهَّز نسخة الشركة على الخادم…")

                Dim pause As TimeSpan = CloudBackoff(attempt)

                Await CloudDelay(pause, token).ConfigureAwait(False)

                waited += pause
                attempt += 1

                Dim poll = Await CloudSendAsync(client, HttpMethod.Get, "v1/branch-copies/" & info.RequestId.ToString(), cloud.Token, Nothing, token, CloudRequestTimeout).ConfigureAwait(False)

                If poll.Status = 404 OrElse poll.Status = 410 Then
                    DeleteCloudMeta(workFolder)
                    Throw New RemoteStop("failed", FailedLine, "cloud copy gone")
                End If

                RequireCloudOk(poll)
                info = ParseInfo(poll)

            Loop

            ' A Ready copy must state its size and hash, because both are needed to verify the
            ' download.
            If Not info.Size.HasValue OrElse String.IsNullOrEmpty(info.Sha256) Then
                DeleteCloudMeta(workFolder)
                Throw New RemoteStop("failed", FailedLine, "cloud copy without size")
            End If

            WriteCloudMeta(workFolder, info.RequestId, info.Size.Value, info.Sha256)

            Dim link As String = "v1/branch-copies/" & info.RequestId.ToString() & "/download"
            ' A file of the right size counts as downloaded only after its hash also matches.
            ' Otherwise it is deleted and downloaded again.
            Dim haveIt As Boolean = File.Exists(target) AndAlso New FileInfo(target).Length = info.Size.Value

            If haveIt AndAlso Not String.Equals(HashOf(target), info.Sha256, StringComparison.OrdinalIgnoreCase) Then

                File.Delete(target)

                haveIt = False

            End If

            If Not haveIt Then

                ' The first integrity failure is retried once. A second failure clears the meta
                ' and stops with "hash mismatch". Network and IO errors stop after the first
                ' attempt with InterruptedLine and keep the meta for resume.
                For round As Integer = 1 To 2

                    Dim savedPosition As Long = 0L

                    ' Measures any partial file of this request, so BytesPulled counts only the
                    ' bytes still to come. For example, a 500 MB copy with 200 MB already present
                    ' adds 300 MB.
                    Dim partFile As String = target & "." & info.RequestId.ToString("N") & ".partial"

                    If File.Exists(partFile) Then
                        savedPosition = New FileInfo(partFile).Length
                    End If

                    Dim tell As New CloudProgress(progress)

                    Try
                        Await SilaCloudRuntime.DownloadBackupFileAsync(address, cloud.Token, link, info, target, tell, token,
                            CancellationToken.None, CloudHandlerFactory.Invoke(), True).ConfigureAwait(False)
                        result.BytesPulled += Math.Max(0L, info.Size.Value - savedPosition)
                        Exit For

                    Catch ex As OperationCanceledException
                        Throw

                    Catch ie As IOException When String.Equals(ie.Message, "فشل فحص سلامة النسخة. اختر اسم حفظ جديدًا وأعد التنزيل.", StringComparison.Ordinal)

                        If round = 2 Then

                            DeleteCloudMeta(workFolder)

                            Throw New RemoteStop("failed", FailedLine, "hash mismatch")

                        End If

                    Catch e As Exception When TypeOf e Is IOException OrElse TypeOf e Is HttpRequestException OrElse TypeOf e Is InvalidDataException
                        Throw New RemoteStop("failed", InterruptedLine, "pull cloud " & e.GetType().Name)

                    End Try

                Next

            End If

            ' Runs only once the target is complete, whether it was just downloaded or was already
            ' in place with a matching hash.
            Dim pulled = FilePulled
            If pulled IsNot Nothing Then pulled("cloud:" & info.RequestId.ToString("N"), target, info.Sha256)

            ' The meta is removed once the file is verified, so a later run orders a new copy
            ' instead of resuming this one.
            DeleteCloudMeta(workFolder)

            Await TryRotateAsync(client, cloud, token).ConfigureAwait(False)

            Return New List(Of String) From {target}

        End Using

    End Function

    ''' <summary>
    ''' Checks the device against the cloud with the short probe timeout. On a 200 reply it also
    ''' tries to rotate the token, then returns True. Any other status, a transport failure or an
    ''' invalid address returns False.
    ''' </summary>
    Private Shared Async Function CloudAnswersAsync(cloud As VelratoBranchCloudDeviceData) As Task(Of Boolean)

        Dim address As Uri

        Try
            address = SilaCloudPolicy.ServiceUri(cloud.ServiceUrl)
        Catch ex As InvalidOperationException
            Return False
        End Try

        Using client = NewCloudClient(address)

            Try

                Dim reply = Await CloudSendAsync(client, HttpMethod.Get, "v1/branch-copy-devices/self", cloud.Token, Nothing, CancellationToken.None, CloudProbeTimeout).ConfigureAwait(False)

                If reply.Status <> 200 Then
                    Return False
                End If

            Catch ex As RemoteStop
                Return False
            End Try

            Await TryRotateAsync(client, cloud, CancellationToken.None).ConfigureAwait(False)

            Return True

        End Using

    End Function

End Class
