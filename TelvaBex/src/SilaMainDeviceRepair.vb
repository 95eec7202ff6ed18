''' <summary>
''' دالة «إصلاح وتشغيل» على الجهاز الرئيسي — تضم «الإصلاح التلقائي» وتزيد خطوة خدمة سيلا وسيلا ويب،
''' ثم تتحقق من التشغيل، فلا تنجح إلا والسيستم جاهز.
''' </summary>
Public NotInheritable Class SilaMainDeviceRepair
    ''' <summary>
    ''' With WaitSeconds of 10, this gives up to four waits between checks.
    ''' </summary>
    Public Const ReadyAttempts As Integer = 5

    Private Sub New()
    End Sub

    ''' <summary>يشغّل فحوصات الرئيسي بترتيب منطقي، ويتحقق من الجاهزية بتأخّر يكفي الخدمة للخروج من الانتقال.</summary>
    Public Shared Function Run(host As ISilaMainDeviceRepairHost, questions As SilaMainDeviceRepairQuestions,
                               progress As Action(Of String), token As System.Threading.CancellationToken) As VelratoWebRepairReport
        Dim report As New VelratoWebRepairReport()
        ' يعرض سطر الملخص الحالي للتقرير بعد كل خطوة
        Dim last As Action =
            Sub()
                ' Sends the report's whole summary line, not only the latest step. With no
                ' progress callback this does nothing.
                If progress IsNot Nothing Then progress(report.SummaryLine())
            End Sub
        ' Exceptions outside the filtered types propagate to the caller. For the listed types,
        ' the steps added so far stay in the returned report.
        Try
            If Not host.CompanyConnected() Then
                report.AddStep("الشركة المفتوحة", "failed", "افتح شركة أولًا ثم اضغط «إصلاح وتشغيل».")
                report.Summary = "لا توجد شركة مفتوحة."
                Return report
            End If

            ' 1) الإصلاح التلقائي للشركة، وتُضم خطواته إلى هذا التقرير
            Dim repair As VelratoWebRepairReport = host.RepairCompany(questions, progress)
            ' A Nothing repair report adds no steps, and the run still goes on to the service
            ' step.
            If repair IsNot Nothing Then report.Steps.AddRange(repair.Steps)
            last()
            ' Cancellation is checked only between steps; the service step takes no token.
            If token.IsCancellationRequested Then Return Cancelled(report)

            ' 2) خدمة سيلا: تثبيت/تحديث أو تشغيل (أو الانتقال بسؤال إلى هذا الجهاز)
            ServiceStep(host, questions, report, last)
            If token.IsCancellationRequested Then Return Cancelled(report)

            ' 3) سيلا ويب على هذا الجهاز: تشغيل ثم الرابط الموحد
            If host.WebApplicable() Then
                ' Added as done before the run so live lines have a step to show in. State and
                ' Detail are overwritten from the outcome below.
                Dim webStep = report.AddStep("سيلا ويب على هذا الجهاز", "done", "جارٍ التشغيل…")
                last()
                Dim outcome As SilaWebOneClickOutcome = host.RunWeb(
                    Sub(line)
                        webStep.Detail = line
                        last()
                    End Sub, token)
                webStep.Detail = If(outcome Is Nothing, "", outcome.Message)
                ' A missing outcome is failed with an empty detail. A cancelled run becomes
                ' skipped, so it does not affect Ok.
                If outcome Is Nothing OrElse (Not outcome.Running AndAlso Not outcome.Cancelled) Then webStep.State = "failed"
                If outcome IsNot Nothing AndAlso outcome.Cancelled Then webStep.State = "skipped"
                last()

                ' تنشيط النفق وإضافة الرابط الموحد إن وُجد
                Dim tunnelUrl As String = host.KickTunnel()
                ' In Visual Basic a Nothing string compares equal to "", so a missing link
                ' adds no step.
                If tunnelUrl <> "" Then report.AddStep("الرابط الموحد", "done", tunnelUrl)
                last()
            Else
                report.AddStep("سيلا ويب على هذا الجهاز", "skipped",
                               "غير مشغّل لهذه الشركة أو ليس هذا الجهاز الرئيسي؛ لا حاجة له الآن.")
                last()
            End If

            ' 4) التحقق من الجاهزية: انتظار سيلا ويب للاطمئنان حتى يشتغل السيستم فعلًا
            Dim readyProblem As String = AwaitReady(host, report, last, token)
            report.AddStep("فحص الجاهزية", If(readyProblem = "", "done", "failed"),
                           If(readyProblem = "", "«خدمات سيلا» تعمل" & If(host.WebApplicable(), " وسيلا ويب جاهز", "") & ".", readyProblem))
            last()

            ' Only failed steps count. Skipped steps leave Ok true, and this includes steps
            ' merged from the company repair, while one failed repair step makes it false.
            report.Ok = Not report.Steps.Any(Function(s) s.State = "failed")
            report.Summary = If(report.Ok, "انتهى «إصلاح وتشغيل» والجهاز جاهز.",
                                            "اكتمل ما أمكن؛ راجع الخطوات التي تعذّرت.")
        Catch ex As SilaWebUacDeclinedException
            ' لم يمنح المستخدم إذن المسؤول لتثبيت الخدمة
            report.Ok = False
            report.Summary = "لم يُمنح إذن المسؤول؛ ما عداه نُفذ."
            report.AddStep("إذن المسؤول", "skipped", "رُفض طلب ويندوز.")
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is ArgumentException OrElse
                                   TypeOf ex Is ComponentModel.Win32Exception OrElse
                                   TypeOf ex Is System.IO.IOException
            report.Ok = False
            report.Summary = "توقف «إصلاح وتشغيل»: " & ex.Message
        End Try
        Return report
    End Function

    Private Shared Function Cancelled(report As VelratoWebRepairReport) As VelratoWebRepairReport
        report.Ok = False
        ' Steps added before the cancellation stay in the report.
        report.Summary = "أُلغي «إصلاح وتشغيل»؛ ما اكتمل يبقى كما هو."
        Return report
    End Function

    ''' <summary>يضمن الخدمة: غير مثبّتة ← يثبّت، وإلا مضبوطة لخادم آخر ← ننقلها إلى هنا بعد السؤال
    ''' (وإلا تبقى كما هي)، وإلا يحدّثها إن كان الإصدار قديمًا، وإلا يشغّلها إن كانت متوقفة.</summary>
    Private Shared Sub ServiceStep(host As ISilaMainDeviceRepairHost, questions As SilaMainDeviceRepairQuestions,
                                   report As VelratoWebRepairReport, notify As Action)
        Dim state = host.ServiceState()
        Dim startIt As Boolean = False
        If state = VelratoServiceInstaller.ServiceState.NotInstalled Then
            ' غير مثبّتة: تثبيت
            Dim res As Integer = host.InstallService()
            ' A result of 5 is recorded as skipped, so it does not make report.Ok false. 0 is
            ' done, and any other value is failed with the installer's caption.
            report.AddStep("تثبيت «خدمات سيلا»", If(res = 5, "skipped", If(res = 0, "done", "failed")),
                           If(res = 0, "ثُبّتت وتعمل على هذا الجهاز.", VelratoServiceInstaller.ResultCaption(res)))
        Else
            ' موجودة: هل مضبوطة لخادم SQL مختلف؟ عندها نعرض النقل بسؤال الانتقال، وإلا تبقى كما هي
            Dim other As String = host.ServiceOtherServer()
            ' True when no other server is configured. Otherwise the move happens only if a
            ' MoveService callback exists and answers yes, so without questions the service
            ' stays on the other server.
            Dim moveOk As Boolean = (other = "") OrElse (questions IsNot Nothing AndAlso questions.MoveService IsNot Nothing AndAlso questions.MoveService(other))
            If other <> "" AndAlso Not moveOk Then
                report.AddStep("اتصال «خدمات سيلا»", "skipped", "الخدمة مضبوطة على خادم SQL آخر («" & other & "») ولم تُنقل؛ تبقى كما هي.")
            ElseIf host.ServiceOutdated() OrElse other <> "" Then
                Dim res As Integer = host.InstallService()
                report.AddStep("تحديث «خدمات سيلا»", If(res = 5, "skipped", If(res = 0, "done", "failed")),
                               If(res = 0, "حُدّثت وتعمل.", VelratoServiceInstaller.ResultCaption(res)))
            ElseIf state = VelratoServiceInstaller.ServiceState.Stopped Then
                ' (المضبوطة لخادم آخر تُعالج في حالة التحديث/النقل أعلاه)
                If host.StartService() = "" Then
                    report.AddStep("تشغيل «خدمات سيلا»", "done", "كانت متوقفة؛ شُغّلت.")
                Else
                    ' تعذّر التشغيل المباشر: يُعاد ضبط الخدمة وتشغيلها بإذن المسؤول
                    startIt = True
                    ' startIt is always True here, so --start-service is appended to the kept
                    ' options.
                    Dim res As Integer = host.ConfigureService(startIt)
                    report.AddStep("تشغيل «خدمات سيلا»", If(res = 5, "skipped", If(res = 0, "done", "failed")),
                                   If(res = 0, "كانت متوقفة؛ شُغّلت.", VelratoServiceInstaller.ResultCaption(res)))
                End If
            Else
                ' Any state other than Stopped ends here as done, including transitional ones.
                ' The readiness check is what waits for Running.
                report.AddStep("«خدمات سيلا»", "done", "تعمل (" & VelratoServiceInstaller.StateCaption(state) & ").")
            End If
        End If
        notify()
    End Sub

    ''' <summary>ينتظر حتى يطمئن على أن السيستم يشتغل، بتأخّر يكفي الخدمة للخروج من الانتقال.
    ''' تعود بمشكلة الجاهزية الأخيرة، وإلا فارغة عند الاكتمال.</summary>
    Private Shared Function AwaitReady(host As ISilaMainDeviceRepairHost, report As VelratoWebRepairReport,
                                       notify As Action, token As System.Threading.CancellationToken) As String
        Dim problem As String = ""
        For attempt As Integer = 1 To ReadyAttempts
            problem = ReadyProblem(host)
            If problem = "" Then Return ""      ' الخدمة تعمل والسيستم جاهز
            ' No wait follows the last attempt. With 5 attempts and 10-second waits, a service
            ' that never gets ready costs about 40 seconds of waiting plus the checks.
            If attempt = ReadyAttempts OrElse token.IsCancellationRequested Then Exit For
            Dim wait As Integer = host.WaitSeconds()
            ' WaitOne returns True when the token is cancelled during the wait. The loop then
            ' ends with the last problem, which the caller records as a failed readiness step
            ' rather than as a cancellation. A wait of zero or less runs the checks back to
            ' back.
            If wait > 0 AndAlso token.WaitHandle.WaitOne(TimeSpan.FromSeconds(wait)) Then Exit For
        Next
        Return problem
    End Function

    ''' <summary>الجاهزية الآن: "" إذا كانت «خدمات سيلا» تعمل (وسيلا ويب متشغّل إن كان مطلوبًا)،
    ''' وإلا وصف المشكلة — حالة الخدمة إذا لم تكن تعمل، أو رسالة سيلا ويب إذا كان هو المتعثر.</summary>
    Private Shared Function ReadyProblem(host As ISilaMainDeviceRepairHost) As String
        Dim state = host.ServiceState()
        If state = VelratoServiceInstaller.ServiceState.Running Then
            If Not host.WebApplicable() Then Return ""
            ' يكفي أن ننتظر اطمئنان سيلا ويب على أنه متشغّل
            Dim st As SilaWebOneClickOutcome = host.ReadWeb()
            If st IsNot Nothing AndAlso st.Running Then Return ""
            Return If(st Is Nothing, "تعذر قراءة حالة سيلا ويب.", st.Message)
        End If
        ' Every state but Running is reported by its caption, NotInstalled and Stopped
        ' included.
        Return "«خدمات سيلا» " & VelratoServiceInstaller.StateCaption(state) & " بعد."
    End Function
End Class

''' <summary>المضيف الحقيقي في الشاشة (يلفّ العمليات ولا يعيد كتابتها).</summary>
Friend NotInheritable Class SilaMainDeviceRepairHost
    Implements ISilaMainDeviceRepairHost

    Private ReadOnly company As String
    Private ReadOnly companyName, registry As String
    Private ReadOnly oneClick As VelratoWebOneClickHost
    Private ReadOnly repo As SilaWebRepository

    Public Sub New(companyConnection As String, name As String, registryConnection As String)
        company = If(companyConnection, "")
        companyName = If(name, "")
        registry = If(registryConnection, "")
        ' repo and oneClick are created together or not at all. WebApplicable is False while
        ' repo is Nothing, and RunWeb and ReadWeb are only called after it returned True.
        If company.Length > 0 AndAlso SilaWebAvailability.IsAvailable Then
            repo = New SilaWebRepository(company, 0)
            oneClick = New VelratoWebOneClickHost(repo, companyName)
        End If
    End Sub

    Public Function CompanyConnected() As Boolean Implements ISilaMainDeviceRepairHost.CompanyConnected
        Return company.Length > 0
    End Function

    Public Function RepairCompany(questions As SilaMainDeviceRepairQuestions, progress As Action(Of String)) As VelratoWebRepairReport Implements ISilaMainDeviceRepairHost.RepairCompany
        ' With no questions, the repair runs without a SQL restart callback.
        Dim restartSql As Func(Of Integer, Boolean) = If(questions Is Nothing, Nothing, questions.RestartSql)
        Return SilaWebAutoRepair.RunAutoRepair(company, registry, companyName, restartSql, progress, True)
    End Function
    Public Function ServiceState() As VelratoServiceInstaller.ServiceState Implements ISilaMainDeviceRepairHost.ServiceState
        Return VelratoServiceInstaller.QueryState()
    End Function
    Public Function ServiceOutdated() As Boolean Implements ISilaMainDeviceRepairHost.ServiceOutdated
        Return VelratoServiceInstaller.BinariesOutdated()
    End Function
    Public Function ServiceOtherServer() As String Implements ISilaMainDeviceRepairHost.ServiceOtherServer
        Try
            ' الخادم الذي تعمل عليه الخدمة الآن، ونقارنه بخادم هذا الجهاز:
            ' لو كانت على خادم آخر نعيد اسمه لعرض الانتقال إلى هنا
            Dim cfg As VelratoServiceConnectionConfig = VelratoServiceConnectionConfig.Load()
            Dim here As String = Convert.ToString(My.Settings.server_name)
            ' "" means not on another server, so an unreadable config or a blank server name
            ' never raises the move question.
            If cfg Is Nothing OrElse String.IsNullOrWhiteSpace(here) OrElse String.IsNullOrWhiteSpace(cfg.ServerName) Then Return ""
            Return If(SameServer(cfg.ServerName, here), "", cfg.ServerName)
        Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse
                                   TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is InvalidOperationException
            Return ""
        End Try
    End Function
    ''' <summary>تطبيع اسمي خادم للمقارنة: يحذف بادئة "tcp:"، ويعامل "(local)" و"localhost" كالنقطة،
    ''' ويتجاهل كبر الأحرف.</summary>
    Friend Shared Function SameServer(a As String, b As String) As Boolean
        Return String.Equals(Normalize(a), Normalize(b), StringComparison.OrdinalIgnoreCase)
    End Function
    Private Shared Function Normalize(value As String) As String
        Dim s As String = If(value, "").Trim().ToLowerInvariant()
        If s.StartsWith("tcp:", StringComparison.Ordinal) Then s = s.Substring(4)
        ' Example: "TCP:(local)\SQLEXPRESS" becomes ".\sqlexpress" and so matches
        ' ".\SQLExpress". The replacement is by substring, anywhere in the name.
        s = s.Replace("(local)", ".").Replace("localhost", ".")
        Return s
    End Function
    Public Function InstallService() As Integer Implements ISilaMainDeviceRepairHost.InstallService
        ' تثبيت/تحديث بإذن المسؤول مع إبقاء خيارات الخدمة المحفوظة
        Dim res As Integer = VelratoServiceInstaller.RunElevated("--install-service", Nothing, KeptOptions())
        ' Only a result of 0 marks this machine as the main server. The setting is saved and
        ' the shared flag set so the running session sees it at once.
        If res = 0 Then
            ' بعد التثبيت صار هذا الجهاز هو الخادم الرئيسي: يُحفظ ذلك ويُحدَّث في الذاكرة فورًا
            My.Settings.IsMainServer = True : My.Settings.Save() : TelvaBexModule.IsMainServer = True
        End If
        Return res
    End Function
    ''' <summary>كتابة إعداد الخدمة فقط (بلا تنزيل)، مع تشغيلها إن طُلب.</summary>
    Public Function ConfigureService(startIt As Boolean) As Integer Implements ISilaMainDeviceRepairHost.ConfigureService
        ' Trim drops the leading space when no option is kept.
        Return VelratoServiceInstaller.RunElevated("--configure-service", Nothing, (KeptOptions() & If(startIt, " --start-service", "")).Trim())
    End Function
    ''' <summary>خيارات الخدمة المحفوظة في ملف الإعداد لتبقى كما هي.</summary>
    Private Shared Function KeptOptions() As String
        Try
            Dim existing As VelratoServiceConnectionConfig = VelratoServiceConnectionConfig.Load()
            ' Only the NoOffsite option is carried over. If the config cannot be read, the
            ' reinstall runs with no kept options.
            Return If(existing IsNot Nothing AndAlso existing.NoOffsite, "--no-offsite", "")
        Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse
                                   TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is InvalidOperationException
            Return ""
        End Try
    End Function
    Public Function StartService() As String Implements ISilaMainDeviceRepairHost.StartService
        Try
            Using controller As New ServiceProcess.ServiceController("SilaService")
                If controller.Status = ServiceProcess.ServiceControllerStatus.Running Then Return ""
                controller.Start()
                ' After 60 seconds WaitForStatus throws ServiceProcess.TimeoutException, whose
                ' message is returned. The caller then falls back to the elevated
                ' configure-and-start.
                controller.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, TimeSpan.FromSeconds(60))
                Return ""
            End Using
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is ComponentModel.Win32Exception OrElse
                                   TypeOf ex Is ServiceProcess.TimeoutException
            Return ex.Message
        End Try
    End Function

    Public Function WebApplicable() As Boolean Implements ISilaMainDeviceRepairHost.WebApplicable
        Try
            If repo Is Nothing OrElse Not repo.IsInstalled() OrElse
               Not CBool(repo.Settings()("Enabled")) Then Return False
            Return SilaWebMainDeviceGate.Refusal(company) = ""
        Catch ex As Exception When TypeOf ex Is Data.SqlClient.SqlException OrElse
                                   TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is InvalidCastException
            Return False
        End Try
    End Function
    Public Function RunWeb(progress As Action(Of String), token As System.Threading.CancellationToken) As SilaWebOneClickOutcome Implements ISilaMainDeviceRepairHost.RunWeb
        Return VelratoWebOneClick.Run(oneClick, "",
            Sub(o As SilaWebOneClickOutcome)
                ' Only the newest step line of each outcome is passed on. An outcome with no
                ' steps sends nothing.
                If progress IsNot Nothing AndAlso o.Steps.Count > 0 Then
                    progress(o.Steps(o.Steps.Count - 1).Line)
                End If
            End Sub, token)
    End Function
    Public Function ReadWeb() As SilaWebOneClickOutcome Implements ISilaMainDeviceRepairHost.ReadWeb
        Return VelratoWebOneClick.ReadState(oneClick)
    End Function
    ''' <summary>ينشّط النفق ويعيد الرابط الموحد ("" إن غاب).</summary>
    Public Function KickTunnel() As String Implements ISilaMainDeviceRepairHost.KickTunnel
        Return SilaWebSecureLink.KickTunnelUpkeep(company)
    End Function
    ''' <summary>مدة الانتظار بالثواني بين محاولات فحص الجاهزية.</summary>
    Public Function WaitSeconds() As Integer Implements ISilaMainDeviceRepairHost.WaitSeconds
        Return 10
    End Function
End Class

''' <summary>اشتقاق الاسم اللاتيني الظاهر في الرابط من اسم الشركة أو قاعدة بياناتها:
''' تُسقط الكلمات العامة وتُنقل الحروف العربية صوتيًا إلى اللاتينية.</summary>
Friend NotInheritable Class SilaWebSlug

    Private Const MaxLength As Integer = 30

    ' كلمات عامة تُسقَط من بداية الاسم
    Private Shared ReadOnly LeadingWords As String() = {
        "شركة", "شركه", "مؤسسة", "مؤسسه", "مجموعة", "مجموعه", "مصنع", "مصانع",
        "مكتب", "محلات", "محل", "معرض", "مركز", "company", "co", "the"}
    ' كلمات النشاط والنوع القانوني تُسقَط من نهاية الاسم
    Private Shared ReadOnly TrailingWords As String() = {
        "للتجارة", "للتجاره", "التجارية", "التجاريه", "للاستيراد", "والتصدير",
        "للتكنولوجيا", "للصناعة", "للصناعات", "للخدمات", "العامة", "العامه",
        "المحدودة", "المحدوده", "للمقاولات", "والمقاولات", "ltd", "llc", "inc", "co"}

    Private Sub New()
    End Sub

    ''' <summary>اسم الرابط الأساسي للشركة: من اسم الشركة بعد إسقاط الكلمات العامة ونقل حروفه،
    ''' وإلا من اسم قاعدة البيانات، وإلا «sila-» مع بصمة قصيرة من اسم القاعدة.</summary>
    Public Shared Function FromCompany(companyName As String, databaseName As String) As String
        ' 1) من اسم الشركة
        Dim byName As String = Clean(Transliterate(TrimWords(If(companyName, ""))))
        If IsUsable(byName) Then Return byName
        ' 2) قصير جدًا أو محجوز: يضاف «-web»
        If byName.Length >= 1 AndAlso byName.Length < 3 Then
            Dim piece As String = Clean(byName & "-web")
            If IsUsable(piece) Then Return piece
        End If
        If IsReserved(byName) Then
            Dim piece As String = Clean(byName & "-web")
            If IsUsable(piece) Then Return piece
        End If
        ' 3) من اسم قاعدة البيانات بعد حذف بادئة النظام
        Dim byDb As String = Clean(Transliterate(System.Text.RegularExpressions.Regex.Replace(If(databaseName, "").Trim(), "^(dbTelvaBex|TelvaBex|dbSila)[_\-\s]*", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)))
        If IsUsable(byDb) Then Return byDb
        If IsReserved(byDb) OrElse (byDb.Length >= 1 AndAlso byDb.Length < 3) Then
            Dim piece As String = Clean(byDb & "-web")
            If IsUsable(piece) Then Return piece
        End If
        ' 4) «sila-» مع أول ثلاثة بايتات من بصمة اسم القاعدة
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim bytes As Byte() = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(If(databaseName, "").Trim().ToUpperInvariant()))
            ' Three bytes give six hex digits, so this fallback is always 11 characters. The
            ' name is trimmed and uppercased first, so names differing only in case or edge
            ' spaces get the same value.
            Return "sila-" & BitConverter.ToString(bytes, 0, 3).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>المرشح رقم attempt: الأول هو الاسم الأساسي، وما بعده يُلحق به «-رقم» دون تجاوز الطول الأقصى.</summary>
    Public Shared Function Candidate(baseSlug As String, attempt As Integer) As String
        Dim slug As String = If(baseSlug, "")
        If attempt <= 1 Then Return slug
        Dim piece As String = "-" & attempt.ToString(Globalization.CultureInfo.InvariantCulture)
        ' Example: a 30-character base at attempt 12 keeps 27 characters before "-12". A
        ' hyphen left at the cut is trimmed so the result never holds "--".
        If slug.Length + piece.Length > MaxLength Then slug = slug.Substring(0, MaxLength - piece.Length).TrimEnd("-"c)
        Return slug & piece
    End Function

    ''' <summary>هل رمز الخطأ يعني أن الاسم محجوز لغير هذه الشركة؟</summary>
    Public Shared Function IsTakenCode(code As String) As Boolean
        Dim v As String = If(code, "").Trim().ToUpperInvariant()
        ' Codes are compared trimmed and case-insensitively. Nothing counts as "" and is not a
        ' taken code.
        Return v = "WEB_SLUG_TAKEN" OrElse v = "WEB_NAME_NOT_OWNED"
    End Function

    Public Shared Function IsUsable(slug As String) As Boolean
        Return Not String.IsNullOrEmpty(slug) AndAlso
               System.Text.RegularExpressions.Regex.IsMatch(slug, "^[a-z0-9](?:[a-z0-9-]{1,28}[a-z0-9])$") AndAlso
               Not IsReserved(slug)
    End Function

    Private Shared Function IsReserved(slug As String) As Boolean
        ' The match is exact and case-sensitive, and Nothing is compared as "".
        Return Array.IndexOf(SilaWebSecureLink.ReservedSlugs, If(slug, "")) >= 0
    End Function

    ''' <summary>يُسقط الكلمات العامة من بداية الاسم ونهايته ما بقيت كلمة غيرها.</summary>
    Private Shared Function TrimWords(text As String) As String
        ' Splits on whitespace, punctuation and symbols; the empty entries left by edge
        ' separators are dropped.
        Dim words As List(Of String) = System.Text.RegularExpressions.Regex.Split(text.Trim(), "[\s\p{P}\p{S}]+").Where(Function(w) w <> "").ToList()
        ' At least one word always remains, so a name made only of common words keeps its last
        ' word. Words match after diacritics are stripped and case is lowered. Example: "شركة
        ' النور للتجارة" becomes "النور".
        Do While words.Count > 1 AndAlso LeadingWords.Contains(StripDiacritics(words(0)).ToLowerInvariant())
            words.RemoveAt(0)
        Loop
        Do While words.Count > 1 AndAlso TrailingWords.Contains(StripDiacritics(words(words.Count - 1)).ToLowerInvariant())
            words.RemoveAt(words.Count - 1)
        Loop
        Return String.Join(" ", words)
    End Function

    Private Shared Function StripDiacritics(text As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(If(text, ""), "[\u064B-\u065F\u0670\u0640]", "")
    End Function

    ''' <summary>نقل الحروف العربية إلى اللاتينية حرفًا بحرف؛ «و» و«ي» في أول الكلمة تصيران w وy.</summary>
    Friend Shared Function Transliterate(text As String) As String
        Dim src As String = StripDiacritics(text)   ' تُحذف الحركات والتطويل
        Dim sb As New System.Text.StringBuilder
        ' بداية كلمة: أول النص أو بعد فاصل
        Dim wordStart As Boolean = True
        For Each ch As Char In src
            Dim rep As String
            Select Case ch
                Case "آ"c, "أ"c, "ا"c, "ٱ"c : rep = "a"
                Case "إ"c : rep = "i"
                Case "ب"c : rep = "b"
                Case "ت"c : rep = "t"
                Case "ث"c : rep = "th"
                Case "ج"c : rep = "j"
                Case "ح"c : rep = "h"
                Case "خ"c : rep = "kh"
                Case "د"c : rep = "d"
                Case "ذ"c : rep = "dh"
                Case "ر"c : rep = "r"
                Case "ز"c : rep = "z"
                Case "س"c : rep = "s"
                Case "ش"c : rep = "sh"
                Case "ص"c : rep = "s"
                Case "ض"c : rep = "d"
                Case "ط"c : rep = "t"
                Case "ظ"c : rep = "z"
                Case "ع"c : rep = "a"
                Case "غ"c : rep = "gh"
                Case "ف"c : rep = "f"
                Case "ق"c : rep = "q"
                Case "ك"c : rep = "k"
                Case "ل"c : rep = "l"
                Case "م"c : rep = "m"
                Case "ن"c : rep = "n"
                Case "ه"c : rep = "h"
                Case "ة"c : rep = "a"
                ' Example: "يوسف" becomes "yosf" and "وليد" becomes "wlid".
                Case "و"c : rep = If(wordStart, "w", "o")
                Case "ؤ"c : rep = "o"
                Case "ي"c : rep = If(wordStart, "y", "i")
                Case "ئ"c : rep = "i"
                Case "ى"c : rep = "a"
                Case "ء"c : rep = ""
                Case "ﻻ"c, "ﻼ"c : rep = "la"
                Case Else
                    ' الأرقام العربية والفارسية إلى أرقام لاتينية، واللاتيني يبقى بحروف صغيرة، وما عداه فاصل
                    If ch >= "٠"c AndAlso ch <= "٩"c Then
                        ' Digits map by offset from the range's zero, so "٣" becomes "3". The
                        ' next branch does the same for the Persian range.
                        rep = ChrW(AscW("0"c) + (AscW(ch) - AscW("٠"c))).ToString()
                    ElseIf ch >= "۰"c AndAlso ch <= "۹"c Then
                        rep = ChrW(AscW("0"c) + (AscW(ch) - AscW("۰"c))).ToString()
                    ElseIf (ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse (ch >= "0"c AndAlso ch <= "9"c) Then
                        rep = Char.ToLowerInvariant(ch).ToString()
                    Else
                        ' Spaces and every unmapped character become "-", and Clean later
                        ' merges runs of them.
                        rep = "-"
                    End If
            End Select
            sb.Append(rep)
            ' ما بعد الفاصل بداية كلمة جديدة
            wordStart = (rep = "-")
        Next
        Return sb.ToString()
    End Function

    Friend Shared Function Clean(text As String) As String
        ' Runs of non-alphanumerics become one hyphen and edge hyphens are dropped. The result
        ' therefore never holds "--" or starts or ends with "-".
        Dim s As String = System.Text.RegularExpressions.Regex.Replace((If(text, "")).ToLowerInvariant(), "[^a-z0-9]+", "-").Trim("-"c)
        If s.Length > MaxLength Then
            Dim cut As String = s.Substring(0, MaxLength)
            Dim dash As Integer = cut.LastIndexOf("-"c)
            ' Over 30 characters, the cut backs off to the last hyphen so no word is split,
            ' unless that hyphen sits before index 3. Example: the 33-character
            ' "abcdefghij-klmnopqrst-uvwxyz-0123" becomes "abcdefghij-klmnopqrst-uvwxyz".
            s = (If(dash >= 3, cut.Substring(0, dash), cut)).Trim("-"c)
        End If
        Return s
    End Function
End Class
