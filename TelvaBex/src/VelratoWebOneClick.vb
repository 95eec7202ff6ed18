Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading

''' <summary>
''' Step engine for the one-click web session: read where the company stands, then prepare the database,
''' enable web access, bring up the local server and the secure and relay links, and say where the company stands.
''' The caller drives it through <see cref="IVelratoWebOneClickHost"/>.
''' </summary>
Public NotInheritable Class VelratoWebOneClick
    ''' <summary>Test seam for the host the session runs against.</summary>
    Friend Shared TestHost As ISilaWebOneClickHost

    ''' <summary>
    ''' Test seam for the live-server health the state read uses to spot a server that runs but cannot
    ''' reach its DB. Tests pin it; production leaves it null and the read takes the real health file.
    ''' </summary>
    Friend Shared TestServerHealth As SilaWebServerHealth

    Private Sub New()
    End Sub

    ''' <summary>Live-server health for the repair read: the pinned test value when a test set one, else the real file.</summary>
    Friend Shared Function ServerHealthNow() As SilaWebServerHealth
        ' A pinned test value wins over the real health file in both ReadState and Run.
        If TestServerHealth IsNot Nothing Then Return TestServerHealth
        Return SilaWebLocalServer.ReadHealth()
    End Function

    ''' <summary>Where this company's web session stands, without changing anything — the dialog opens with it.</summary>
    Public Shared Function ReadState(host As ISilaWebOneClickHost) As SilaWebOneClickOutcome
        Dim result As New SilaWebOneClickOutcome
        ' With neither a current contract nor web access enabled, this is a first-time company. A
        ' current contract that is merely disabled gets the "stopped" line below instead.
        If Not host.ContractCurrent() AndAlso Not host.IsEnabled() Then
            result.Message = "سيلا ويب غير مشغّل لهذه الشركة بعد. اضغط «تشغيل سيلا ويب»، ويجهّز سيلا كل شيء بنفسه."
            result.NeedsUser = True
            Return result
        End If
        If Not host.IsEnabled() Then
            result.Message = "سيلا ويب متوقف لهذه الشركة. اضغط «تشغيل سيلا ويب» لتشغيله."
            result.NeedsUser = True
            Return result
        End If
        If host.IsCloud() Then
            result.Url = host.OnlineUrl()
            ' On the cloud, "running" simply means an online URL is on file. An empty URL means
            ' not registered.
            result.Running = result.Url <> ""
            result.Secure = result.Running
            result.NeedsUser = Not result.Running
            result.Message = If(result.Running,
                "سيلا ويب يعمل على سحابة سيلا. افتح الرابط على الهاتف أو امسح الرمز.",
                "لم يُسجَّل رابط الشركة على سحابة سيلا بعد. اضغط «تشغيل سيلا ويب».")
            Return result
        End If
        ' The main device's declaration is the one authority: another device is told where to go.
        Dim refusal = host.MainDeviceRefusal()
        If refusal <> "" Then
            result.OtherDevice = True
            result.Message = MainDeviceLine(host, refusal)
            Return result
        End If
        Dim linkState = host.ServerLinkState()
        ' Ordinal prefix test on "other:". The "server" state does not carry this prefix, so it
        ' falls through to the not-current branch below and is offered a start or repair, not the
        ' other-company line.
        If linkState.StartsWith(LinkOtherPrefix, StringComparison.Ordinal) Then
            ' One company per server: a leftover install of another company on this laptop is told
            ' apart from an unprovisioned server so the user is not handed a repair that cannot work.
            result.Message = OtherCompanyLine(linkState)
            Return result
        End If
        If Not host.ServerInstalled() OrElse Not host.ServerRunning() OrElse linkState <> LinkCurrent Then
            result.NeedsUser = True
            ' Repair reinstalls, which presumes a package is on hand: a laptop without the server
            ' asks for the plain start and downloads it on the way, so it is not greeted with a repair
            ' no press could complete.
            If host.ServerInstalled() Then result.Action = "repair"
            result.Message = If(host.ServerInstalled(),
                "خادم سيلا ويب على هذا الجهاز غير جاهز لهذه الشركة. اضغط «إصلاح وتشغيل».",
                "خادم سيلا ويب غير مثبت على هذا الجهاز. اضغط «تشغيل سيلا ويب» فينزّله سيلا ويثبّته.")
            Return result
        End If
        ' The live server must actually talk to the company database: a running server whose every
        ' page answers with a database error is offered a repair.
        Dim health = ServerHealthNow()
        ' Checked only after install, running and link are all in order. A null health read is
        ' treated as no problem.
        If health IsNot Nothing AndAlso health.DbLoginFailed Then
            result.NeedsUser = True
            result.Action = "repair"
            result.Message = "خادم سيلا ويب يعمل لكنه لا يستطيع الدخول إلى قاعدة البيانات: " &
                health.ReasonText() & ". اضغط «إصلاح وتشغيل» ليصلح سيلا الحساب بنفسه."
            Return result
        End If
        Dim secure = host.SecureLink()
        result.Running = True
        Finish(host, result, secure, "")
        Return result
    End Function

    ''' <summary>Read the resulting state onto <paramref name="outcome"/>: address, secure or not, and the line a person reads.</summary>
    Private Shared Sub Finish(host As ISilaWebOneClickHost, outcome As SilaWebOneClickOutcome,
                              link As SilaWebOneClickLink, warning As String)
        ' The unified link won outright: it works inside the company and outside it alike.
        If link IsNot Nothing AndAlso link.Tunnel AndAlso link.Url <> "" Then
            outcome.Url = link.Url
            outcome.Secure = True
            outcome.Pending = ""
            outcome.Message = "رابط سيلا ويب يعمل داخل الشركة وخارجها: " & SilaWebAppUrl.ForUser(link.Url) &
                " — افتحه على الهاتف أو امسح الرمز، ثم اختر من يدخل من الويب في القائمة."
        ElseIf link IsNot Nothing AndAlso link.Usable Then
            ' One friendly URL to ask for.
            outcome.Url = link.Url
            outcome.Secure = True
            outcome.Pending = ""
            outcome.Message = "سيلا ويب يعمل. افتح الرابط على الهاتف أو امسح الرمز، ثم اختر من يدخل من الويب في القائمة."
            If link.TunnelPending Then
                ' A tunnel is registered but awaits approval: the user is told plainly there is one step left.
                outcome.NeedsUser = True
                outcome.Action = "tunnel"
                outcome.Pending = "الرابط الموحد جاهز للتفعيل؛ اضغط «إكمال الرابط الموحد» ليفتح الرابط من خارج الشركة أيضًا (إذن المسؤول مرة واحدة)."
                outcome.Message &= " " & outcome.Pending
            End If
        Else
            ' No secure name (never registered, or its certificate is not ready yet): fall back to
            ' the fixed LAN address so the server is still plainly working inside the company, but
            ' say on the very same line that it is not the secure address.
            Dim lan = host.LanUrl()
            outcome.Url = lan
            outcome.Secure = False
            ' A warning from the run takes precedence over the link's own pending note.
            Dim note = If(warning <> "", warning, If(link Is Nothing, "", link.PendingNote))
            ' With no link at all, or no host, no scheduled retry and no note, the generic "not
            ' prepared" line is used and the user is asked to press start.
            If link Is Nothing OrElse (link.Host = "" AndAlso Not link.RetryScheduled AndAlso note = "") Then
                note = "الرابط الآمن (للكاميرا وتثبيت التطبيق) لم يُجهَّز بعد؛ اضغط «تشغيل سيلا ويب» لإكماله."
                outcome.NeedsUser = True
            ElseIf link.Host <> "" AndAlso Not link.Configured Then
                outcome.NeedsUser = True
            End If
            ' Trimmed because the note may be empty or padded. The message then ends right after
            ' the LAN address.
            outcome.Pending = note.Trim()
            outcome.Message = "سيلا ويب يعمل على رابط الشبكة الداخلية " & SilaWebAppUrl.ForUser(lan) & ". " & outcome.Pending
        End If
    End Sub

    ''' <summary>Marker state: the server is provisioned for this company's database.</summary>
    Public Const LinkCurrent = "current"
    Public Const LinkMissing = "missing"
    Public Const LinkOtherServer = "server"

    ''' <summary>Marker prefix: the server is provisioned for the company named after it.</summary>
    Public Const LinkOtherPrefix = "other:"

    ''' <summary>Total machine steps, always shown.</summary>
    Public Const TotalSteps = 6

    Private Const MaxCloudSlugAttempts = 9

    ''' <summary>Run the whole session, reporting each step through <paramref name="progress"/>.</summary>
    Public Shared Function Run(host As ISilaWebOneClickHost,
                               preferredSlug As String,
                               progress As Action(Of SilaWebOneClickOutcome),
                               token As CancellationToken) As SilaWebOneClickOutcome
        Dim result As New SilaWebOneClickOutcome
        Dim tunnelTokenFile As String = ""
        ' Every notification passes the same result instance, so the listener always sees the
        ' latest state, not a snapshot.
        Dim changed As Action = Sub()
                                    If progress IsNot Nothing Then progress(result)
                                End Sub
        Dim addStep As Func(Of String, SilaWebOneClickStep) = Function(caption)
                                                                  Dim item As New SilaWebOneClickStep With {.Caption = caption}
                                                                  result.Steps.Add(item)
                                                                  changed()
                                                                  Return item
                                                              End Function
        Dim setStep As Action(Of SilaWebOneClickStep, String, String) =
            Sub(item, state, detail)
                item.State = state
                item.Detail = If(detail, "")
                changed()
            End Sub
        Dim stop_ As Func(Of SilaWebOneClickStep, String, Boolean, SilaWebOneClickOutcome) =
            Function(item, message, needsUser)
                ' Marks the current step failed, logs it to the web events and returns the shared
                ' result. Steps after it are never added.
                setStep(item, "failed", "")
                result.Running = False
                result.NeedsUser = needsUser
                result.Message = message
                VelratoWebEvents.Add(item.Caption & ": " & message)
                changed()
                Return result
            End Function
        Dim cancelled As Func(Of SilaWebOneClickOutcome) =
            Function()
                result.Cancelled = True
                result.Running = False
                result.NeedsUser = True
                ' The message names the last step added, which is the step where the run was
                ' cancelled.
                Dim where = If(result.Steps.Count = 0, "", result.Steps(result.Steps.Count - 1).Caption)
                result.Message = "أُلغي التشغيل" & If(where = "", "", " بعد خطوة «" & where & "»") & "؛ ما اكتمل يبقى كما هو. اضغط «تشغيل سيلا ويب» للمتابعة."
                VelratoWebEvents.Add(result.Message)
                changed()
                Return result
            End Function
        ' The Finally block runs on every early Return and on exceptions that IsExpected lets
        ' through. The prepared package and the tunnel token file are therefore released even when
        ' a step stops the run or the host throws.
        Try
            ' The main-device check applies only off the cloud. A cloud company is registered from
            ' whichever device runs the session.
            Dim isCloud = host.IsCloud()
            If Not isCloud Then
                ' A device that is not the main one is refused right at the front.
                Dim refusal = host.MainDeviceRefusal()
                If refusal <> "" Then
                    result.OtherDevice = True
                    Return stop_(addStep("الجهاز الرئيسي"), MainDeviceLine(host, refusal), False)
                End If
            End If
            Dim item1 = addStep("تجهيز قاعدة البيانات لسيلا ويب")
            Try
                ' A current contract is not reinstalled. Only an out-of-date or absent one
                ' triggers InstallContract.
                If host.ContractCurrent() Then
                    setStep(item1, "done", "جاهزة")
                Else
                    host.InstallContract()
                    setStep(item1, "done", "")
                End If
            Catch ex As Exception When IsExpected(ex)
                Return stop_(item1, ex.Message, True)
            End Try
            Dim item2 = addStep("تفعيل سيلا ويب لهذه الشركة")
            Try
                ' Enable is called only when needed, so a repeated press leaves an enabled company
                ' untouched.
                If Not host.IsEnabled() Then host.Enable()
                setStep(item2, "done", "")
            Catch ex As Exception When IsExpected(ex)
                Return stop_(item2, ex.Message, True)
            End Try
            ' Cancellation is checked only between steps. A step already underway completes unless
            ' it takes the token itself.
            If token.IsCancellationRequested() Then Return cancelled()
            If isCloud Then
                ' On the cloud the secure address is registered online (once) and every phone goes through it.
                Dim itemOnline = addStep("رابط الشركة على سحابة سيلا")
                Dim onlineUrl = host.OnlineUrl()
                If onlineUrl = "" Then
                    Dim reg = RegisterOnlineWithSlug(host, preferredSlug)
                    ' WEB_SLUG_ALREADY_SET means the company already holds an address, so the URL
                    ' is re-read instead of failing.
                    If reg.Ok OrElse String.Equals(reg.Code, "WEB_SLUG_ALREADY_SET", StringComparison.OrdinalIgnoreCase) Then
                        onlineUrl = host.OnlineUrl()
                    End If
                    If onlineUrl = "" Then
                        Return stop_(itemOnline,
                                     If(reg.Message = "", "تعذر تسجيل رابط الشركة على سحابة سيلا الآن. اضغط «تشغيل سيلا ويب» بعد قليل.", reg.Message),
                                     Not SilaWebSlug.IsTakenCode(reg.Code))
                    End If
                End If
                setStep(itemOnline, "done", "")
                result.Running = True
                result.Secure = True
                result.Url = onlineUrl
                result.Message = "سيلا ويب يعمل على سحابة سيلا. افتح الرابط على الهاتف أو امسح الرمز، ثم اختر من يدخل من الويب في القائمة."
                changed()
                Return result
            End If
            ' One company per server: a laptop never takes a server that serves another company.
            Dim linkState = host.ServerLinkState()
            ' This check comes before any server step, so a laptop serving another company is
            ' never downloaded to or reprovisioned.
            If linkState.StartsWith(LinkOtherPrefix, StringComparison.Ordinal) Then
                Return stop_(addStep("ربط الشركة بالخادم"), OtherCompanyLine(linkState), False)
            End If
            Dim serverStep = addStep("خادم سيلا ويب على هذا الجهاز")
            Dim installed = host.ServerInstalled()
            ' A server downloaded in this run both installs and starts under the single elevated
            ' grant below.
            Dim freshlyInstalled = False
            If installed Then
                setStep(serverStep, "done", "مثبت")
            Else
                ' Not on the machine: downloaded and prepared now; it is installed with the administrator's grant below.
                Dim got = host.PrepareServer(Sub(line)
                                                 serverStep.Detail = line
                                                 changed()
                                             End Sub, token)
                ' Checked right after the download so a cancelled download stops here. The Finally
                ' block releases anything prepared.
                If token.IsCancellationRequested() Then Return cancelled()
                If Not got.Ok Then Return stop_(serverStep, got.Message, got.NeedsUser)
                freshlyInstalled = True
                setStep(serverStep, "done", "نُزّل وتُحقق منه؛ يُثبَّت بإذن المسؤول")
            End If
            ' The secure name, prepared permanently on the machine, is what phones reach the server by.
            Dim itemTls = addStep("الرابط الآمن للهواتف")
            Dim secure = host.SecureLink()
            Dim tlsWarning As String = ""
            If secure.Host <> "" Then
                ' A host on file whose certificate ran out is renewed here.
                If secure.Expired Then
                    Dim renewFailure = host.RenewSecureLink()
                    If renewFailure <> "" Then tlsWarning = renewFailure
                    ' Read again after renewal, because the renewed status, not the stale one,
                    ' drives the later checks.
                    secure = host.SecureLink()
                End If
                setStep(itemTls, If(tlsWarning = "", "done", "warning"), If(tlsWarning = "", "مسجّل: " & secure.Host, tlsWarning))
            ElseIf secure.RetryScheduled Then
                ' Registration was tried too recently; no new call goes out now, and its pending note is shown.
                tlsWarning = secure.PendingNote
                setStep(itemTls, "warning", tlsWarning)
            Else
                Dim typed = Not String.IsNullOrWhiteSpace(preferredSlug)
                ' A typed slug is trimmed and lowercased, so " Acme " is registered as "acme".
                ' Otherwise the company's automatic slug is used, and typed tells the registrar
                ' which case applies.
                Dim reg = host.RegisterSecureLink(If(typed, preferredSlug.Trim().ToLowerInvariant(), host.AutoSlug()), typed)
                secure = host.SecureLink()
                If Not reg.Ok Then tlsWarning = reg.Message
                setStep(itemTls, If(reg.Ok, "done", "warning"), If(reg.Ok, "مسجّل: " & secure.Host, tlsWarning))
            End If
            If token.IsCancellationRequested() Then Return cancelled()
            ' One link inside the company and outside it: the relay tunnel is prepared before the
            ' administrator's grant so it can be applied in the same press.
            Dim tunnel As SilaWebOneClickTunnel = If(secure.Host <> "" AndAlso Not secure.Tunnel, host.PrepareTunnel(), Nothing)
            If tunnel IsNot Nothing Then
                ' Captured in the outer variable so the Finally block can discard the token file,
                ' even when a later step stops or cancels the run.
                tunnelTokenFile = tunnel.TokenFile
                Dim itemTunnel = addStep("الرابط الموحد داخل الشركة وخارجها")
                setStep(itemTunnel, "done", "متاح: " & tunnel.Host)
            End If
            If token.IsCancellationRequested() Then Return cancelled()
            ' The whole administrator's part, applied at once under a single grant.
            Dim plan As New VelratoWebElevatedPlan With {
                .InstallServer = freshlyInstalled,
                .StartServer = freshlyInstalled OrElse Not host.ServerRunning(),
                .ProvisionCompany = linkState <> LinkCurrent,
                .TlsHost = If(secure.Host <> "" AndAlso Not secure.Configured, secure.Host, ""),
                .TunnelHost = If(tunnel IsNot Nothing, tunnel.Host, ""),
                .TunnelTokenFile = tunnelTokenFile}
            ' An empty plan raises no elevation prompt, so a fully set-up machine finishes without
            ' asking Windows for a grant.
            If Not plan.IsEmpty Then
                Dim itemAdmin = addStep("إذن المسؤول مرة واحدة: " & plan.Captions())
                ' No cancellation check runs between the prompt and RunElevated. Once it is
                ' approved, the plan runs to its end.
                itemAdmin.Detail = "يطلب ويندوز الإذن الآن؛ هذه الخطوة لا تُلغى بعد الموافقة"
                changed()
                Dim applied = host.RunElevated(plan)
                If Not applied.Ok Then
                    ' A failure of the secure name alone is a warning; anything else stops the run.
                    If applied.Code <> "tls" Then Return stop_(itemAdmin, applied.Message, True)
                    tlsWarning = applied.Message
                    result.NeedsUser = True
                    setStep(itemAdmin, "warning", tlsWarning)
                Else
                    setStep(itemAdmin, "done", "")
                End If
                ' Read again because the elevated run may have configured the host or the tunnel
                ' that the steps below test.
                secure = host.SecureLink()
            End If
            ' The database login is settled here, after the server runs: a server that comes up yet
            ' answers every page with a database error is broken, and no press may leave it that way.
            Dim health = ServerHealthNow()
            ' A null health read counts as healthy, so the repair step is added only when the
            ' health file reports a failed DB login.
            If health IsNot Nothing AndAlso health.DbLoginFailed Then
                Dim itemLogin = addStep("إصلاح دخول الخادم إلى قاعدة البيانات")
                itemLogin.Detail = health.ReasonText()
                changed()
                ' DB is in Windows-only mode: granting it the password login needs the main
                ' device's services, so it is said plainly with the path instead of attempting a repair.
                If String.Equals(health.DbCode, "SQL_WINDOWS_ONLY_MODE", StringComparison.Ordinal) Then
                    Return stop_(itemLogin, "خادم قاعدة البيانات يقبل دخول ويندوز فقط. افتح «الجهاز الرئيسي | خدمات سيلا» واضغط «إصلاح وتشغيل» ليفعّل الدخول بكلمة مرور.", True)
                End If
                Dim repaired = host.RepairWebLogin()
                If Not repaired.Ok Then Return stop_(itemLogin, repaired.Message, True)
                Dim after = ServerHealthNow()
                ' A repair that succeeds but leaves the login still failing becomes a warning, not
                ' a stop. Its reason travels as tlsWarning, so the LAN line in Finish shows it.
                If after IsNot Nothing AndAlso after.DbLoginFailed Then
                    tlsWarning = after.ReasonText()
                    setStep(itemLogin, "warning", tlsWarning)
                Else
                    setStep(itemLogin, "done", "جُدّد الحساب وعاد الخادم يدخل قاعدة البيانات")
                End If
            End If
            ' The tunnel is settled inside a bounded wait, so its outside address takes its place
            ' whenever it has come up meanwhile.
            If plan.TunnelHost <> "" AndAlso Not token.IsCancellationRequested() Then
                Dim itemTunnel = addStep("التحقق من الرابط الموحد")
                Dim joined = host.VerifyTunnel(60, Sub(left)
                                                       result.Countdown = left
                                                       itemTunnel.Detail = "يبقى " & left.ToString(CultureInfo.InvariantCulture) & " ثانية"
                                                       changed()
                                                   End Sub, token)
                ' The countdown is reset so the dialog stops showing seconds once the wait ends,
                ' whether it joined, timed out or was cancelled.
                result.Countdown = 0
                setStep(itemTunnel, If(joined, "done", "warning"), If(joined, "", "يكمله سيلا في الخلفية"))
                secure = host.SecureLink()
            End If
            ' A configured secure link that does not answer yet gets one bounded wait; what lags is told plainly.
            If secure.Host <> "" AndAlso secure.Configured AndAlso Not secure.Usable AndAlso Not secure.Expired AndAlso Not token.IsCancellationRequested() Then
                Dim itemCheck = addStep("التحقق من الرابط الآمن")
                Dim checked = host.VerifySecureLink(30, Sub(left)
                                                            result.Countdown = left
                                                            itemCheck.Detail = "يبقى " & left.ToString(CultureInfo.InvariantCulture) & " ثانية"
                                                            changed()
                                                        End Sub, token)
                result.Countdown = 0
                secure = host.SecureLink()
                If checked.Ok Then
                    setStep(itemCheck, "done", "")
                Else
                    tlsWarning = checked.Message
                    setStep(itemCheck, "warning", "يكمله سيلا في الخلفية")
                End If
            End If
            ' Running is true even when steps ended in warnings. Finish decides whether the secure
            ' address or the LAN fallback is shown.
            result.Running = True
            Finish(host, result, secure, tlsWarning)
            VelratoWebEvents.Add(result.Message)
            changed()
            Return result
        Finally
            ' The prepared package and the tunnel's token file are released whatever the outcome.
            host.ReleasePrepared()
            SilaWebSecureLink.DiscardTunnelTokenFile(tunnelTokenFile)
        End Try
    End Function

    ''' <summary>
    ''' Register the company's cloud address from the slug the user typed, else from the automatic suggestion;
    ''' only the suggestion is retried with further candidates when the name is taken.
    ''' </summary>
    Private Shared Function RegisterOnlineWithSlug(host As ISilaWebOneClickHost, preferredSlug As String) As SilaWebOneClickAnswer
        Dim typed = Not String.IsNullOrWhiteSpace(preferredSlug)
        Dim baseSlug = If(typed, preferredSlug.Trim().ToLowerInvariant(), host.AutoSlug())
        Dim result As New SilaWebOneClickAnswer With {.Message = "تعذر اختيار اسم للرابط."}
        ' A typed slug gets exactly one try. The automatic one is tried as up to 9 candidates
        ' derived from the same base.
        Dim attempts = If(typed, 1, MaxCloudSlugAttempts)
        For i = 1 To attempts
            result = host.RegisterOnline(SilaWebSlug.Candidate(baseSlug, i))
            ' Only a "taken" answer moves on to the next candidate. Success or any other failure
            ' returns at once.
            If result.Ok OrElse Not SilaWebSlug.IsTakenCode(result.Code) Then Return result
        Next
        Return result
    End Function

    ''' <summary>The line shown when another device is the main one: the directions to it when its name is known, the refusal otherwise.</summary>
    Private Shared Function MainDeviceLine(host As ISilaWebOneClickHost, refusal As String) As String
        Dim main = host.MainDeviceName()
        If main <> "" Then
            Return "هذا الجهاز ليس الجهاز الرئيسي لهذه الشركة. شغّل سيلا ويب من الجهاز الرئيسي «" & main & "»؛ هنا تختار من يدخل من الويب فقط."
        End If
        Return refusal
    End Function

    Private Shared Function OtherCompanyLine(linkState As String) As String
        ' One company per server: rebinding to this company stays a deliberate command away.
        Return "خادم سيلا ويب على هذا الجهاز يخدم شركة أخرى («" & linkState.Substring(LinkOtherPrefix.Length) &
            "»)، والخادم الواحد يخدم شركة واحدة. لنقله إلى هذه الشركة افتح «خيارات متقدمة» واضغط «إعادة الربط»."
    End Function

    ''' <summary>Failures a step reports instead of crashing.</summary>
    Private Shared Function IsExpected(ex As Exception) As Boolean
        ' Only these exception types turn into a failed step. Any other exception propagates out
        ' of Run after the Finally cleanup.
        Return TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
               TypeOf ex Is ArgumentException OrElse TypeOf ex Is SqlClient.SqlException OrElse
               TypeOf ex Is System.IO.IOException
    End Function
End Class

''' <summary>Live host of the session: the company database through its repository and this machine's server.</summary>
Friend NotInheritable Class VelratoWebOneClickHost
    Implements ISilaWebOneClickHost

    Private ReadOnly repo As SilaWebRepository
    Private ReadOnly companyName As String
    Private ReadOnly database As String
    Private ReadOnly dataSource As String
    Private mainDevice As SilaWebMainDeviceView
    Private prepared As VelratoWebServerPrepared

    Public Sub New(repository As SilaWebRepository, company As String)
        repo = repository
        ' A null company becomes empty so later string use does not fail on it.
        companyName = If(company, "")
        ' Database and data source are parsed once from the repository's connection string. They
        ' are what the provision marker and the secure-link status are matched against.
        Dim builder As New SqlConnectionStringBuilder(repository.ConnectionString)
        database = builder.InitialCatalog
        dataSource = builder.DataSource
    End Sub

    Public Function IsCloud() As Boolean Implements ISilaWebOneClickHost.IsCloud
        Return SilaWebSecureLink.IsCloudCompany()
    End Function

    Public Function ContractCurrent() As Boolean Implements ISilaWebOneClickHost.ContractCurrent
        If Not repo.IsInstalled() Then Return False
        ' Current only when the installed contract hash matches the embedded one. When nothing is
        ' installed this returns early without reading a hash.
        Return Not SilaWebContractUpkeep.NeedsUpdate(True, repo.InstalledContractHash(), SilaWebContractUpkeep.EmbeddedHash)
    End Function

    Public Sub InstallContract() Implements ISilaWebOneClickHost.InstallContract
        repo.Install(Nothing)
    End Sub

    Public Function IsEnabled() As Boolean Implements ISilaWebOneClickHost.IsEnabled
        ' AndAlso keeps Settings from being read on a database where the web contract is not
        ' installed.
        Return repo.IsInstalled() AndAlso CBool(repo.Settings()("Enabled"))
    End Function

    Public Sub Enable() Implements ISilaWebOneClickHost.Enable
        repo.EnableWeb()
    End Sub

    Private Function MainView() As SilaWebMainDeviceView
        If mainDevice Is Nothing Then
            mainDevice = SilaWebMainDeviceGate.Read(repo.ConnectionString)
        End If
        Return mainDevice
    End Function

    Public Function MainDeviceRefusal() As String Implements ISilaWebOneClickHost.MainDeviceRefusal
        ' The cached view is cleared so every refusal check reads the gate afresh. MainDeviceName,
        ' called right after, then reuses that same read.
        mainDevice = Nothing
        Return MainView().Refusal
    End Function

    Public Function MainDeviceName() As String Implements ISilaWebOneClickHost.MainDeviceName
        Return MainView().MachineName
    End Function

    Public Function ServerInstalled() As Boolean Implements ISilaWebOneClickHost.ServerInstalled
        Return SilaWebLocalServer.Locate() IsNot Nothing
    End Function

    Public Function PrepareServer(progress As Action(Of String), token As CancellationToken) As SilaWebOneClickAnswer Implements ISilaWebOneClickHost.PrepareServer
        ' Any earlier package is released first so a second prepare does not leave the previous
        ' one undisposed.
        ReleasePrepared()
        Dim got = VelratoWebServerDownloader.Prepare(progress, token)
        ' A package is kept only when it is new. An answer that is already current carries the
        ' code "current" and leaves nothing to install.
        If got.Ok AndAlso Not got.Current Then
            prepared = got
        End If
        Return New SilaWebOneClickAnswer With {
            .Ok = got.Ok,
            .Message = got.Message,
            .NeedsUser = got.NeedsUser,
            .Code = If(got.Current, "current", "")}
    End Function

    Public Function ServerRunning() As Boolean Implements ISilaWebOneClickHost.ServerRunning
        Return SilaWebLocalServer.ReadStatus().Running
    End Function

    Public Function ServerLinkState() As String Implements ISilaWebOneClickHost.ServerLinkState
        Dim marker = SilaWebProvisionMarker.Read()
        If marker Is Nothing Then Return VelratoWebOneClick.LinkMissing
        Select Case SilaWebProvisionMarker.StateOf(marker.Database, marker.Server, database, dataSource)
            Case SilaWebProvisionMarkerState.Current
                Return VelratoWebOneClick.LinkCurrent
            Case SilaWebProvisionMarkerState.OtherDatabase
                Return VelratoWebOneClick.LinkOtherPrefix & marker.Database
            Case SilaWebProvisionMarkerState.OtherServer
                Return VelratoWebOneClick.LinkOtherServer
        End Select
        ' Any marker state not listed counts as missing, so it is provisioned like an absent
        ' marker.
        Return VelratoWebOneClick.LinkMissing
    End Function

    Public Function SecureLink() As SilaWebOneClickLink Implements ISilaWebOneClickHost.SecureLink
        Dim status = SilaWebSecureLink.Status()
        ' A status recorded for another database yields an empty link. The caller then treats the
        ' company as having no secure name. The comparison ignores case.
        If status.Database <> "" AndAlso Not String.Equals(status.Database, database, StringComparison.OrdinalIgnoreCase) Then
            Return New SilaWebOneClickLink()
        End If
        Dim link As New SilaWebOneClickLink With {
            .Host = If(status.IsSet, status.Host, ""),
            .Url = If(status.IsSet, status.PublicUrl, ""),
            .Tunnel = status.TunnelUrl <> "",
            .Configured = status.Configured,
            .Verified = status.Verified,
            .Usable = status.Valid,
            .Expired = status.Expired,
            .PendingNote = status.PendingText,
            .TunnelPending = status.TunnelPendingHost <> ""}
        ' A retry is pending only when nothing is registered yet, the pending reason is "register"
        ' and the next attempt lies in the future. The comparison is in UTC.
        link.RetryScheduled = Not status.IsSet AndAlso status.PendingReason = "register" AndAlso
            status.NextAttemptUtc.HasValue AndAlso DateTime.Compare(status.NextAttemptUtc.Value, DateTime.UtcNow) > 0
        Return link
    End Function

    Public Function RenewSecureLink() As String Implements ISilaWebOneClickHost.RenewSecureLink
        Dim renewed = SilaWebSecureLink.RenewNow(repo.ConnectionString)
        If Not renewed.Ok Then Return renewed.Message
        Return ""
    End Function

    Public Function RegisterSecureLink(slug As String, typed As Boolean) As SilaWebOneClickAnswer Implements ISilaWebOneClickHost.RegisterSecureLink
        Dim registered = SilaWebSecureLink.RegisterLan(slug, repo.ConnectionString, typed)
        Return New SilaWebOneClickAnswer With {.Ok = registered.Ok, .Message = registered.Message, .Code = registered.Code}
    End Function

    Public Function RunElevated(plan As VelratoWebElevatedPlan) As SilaWebOneClickAnswer Implements ISilaWebOneClickHost.RunElevated
        ' prepared is Nothing when the server was already installed or the download was current.
        Return VelratoWebElevatedRunner.Run(plan, prepared, repo.ConnectionString, companyName)
    End Function

    Public Function RepairWebLogin() As SilaWebOneClickAnswer Implements ISilaWebOneClickHost.RepairWebLogin
        Dim provisioned = SilaWebLocalServer.ProvisionCompany(repo.ConnectionString, companyName)
        Return New SilaWebOneClickAnswer With {.Ok = provisioned.Ok, .Message = provisioned.Message, .Code = provisioned.Code, .NeedsUser = Not provisioned.Ok}
    End Function

    Public Function PrepareTunnel() As SilaWebOneClickTunnel Implements ISilaWebOneClickHost.PrepareTunnel
        Dim ready = SilaWebSecureLink.PrepareTunnelForOneClick()
        If ready Is Nothing Then Return Nothing
        Return New SilaWebOneClickTunnel With {.Host = ready.Host, .TokenFile = ready.TokenFile}
    End Function

    Public Function VerifyTunnel(budgetSeconds As Integer, progress As Action(Of Integer), token As CancellationToken) As Boolean Implements ISilaWebOneClickHost.VerifyTunnel
        Return SilaWebSecureLink.VerifyTunnel(TimeSpan.FromSeconds(budgetSeconds), progress, token)
    End Function

    Public Function VerifySecureLink(budgetSeconds As Integer, progress As Action(Of Integer), token As CancellationToken) As SilaWebOneClickAnswer Implements ISilaWebOneClickHost.VerifySecureLink
        Dim verified = SilaWebSecureLink.VerifyPending(TimeSpan.FromSeconds(budgetSeconds), progress, token)
        ' Success also requires an empty code. An Ok answer carrying any code counts as not
        ' verified.
        Return New SilaWebOneClickAnswer With {.Ok = verified.Ok AndAlso verified.Code = "", .Message = verified.Message, .Code = verified.Code}
    End Function

    Public Function LanUrl() As String Implements ISilaWebOneClickHost.LanUrl
        Return SilaWebLocalServer.LanUrl(SilaWebLocalServer.Locate())
    End Function

    Public Function OnlineUrl() As String Implements ISilaWebOneClickHost.OnlineUrl
        Dim status = SilaWebSecureLink.Status()
        If Not status.IsSet Then Return ""
        Return status.Url
    End Function

    Public Function RegisterOnline(slug As String) As SilaWebOneClickAnswer Implements ISilaWebOneClickHost.RegisterOnline
        Dim provisioned = SilaWebSecureLink.ProvisionOnline(slug)
        Return New SilaWebOneClickAnswer With {.Ok = provisioned.Ok, .Message = provisioned.Message, .Code = provisioned.Code, .NeedsUser = Not provisioned.Ok}
    End Function

    Public Function AutoSlug() As String Implements ISilaWebOneClickHost.AutoSlug
        Return SilaWebSlug.FromCompany(companyName, database)
    End Function

    Public Sub ReleasePrepared() Implements ISilaWebOneClickHost.ReleasePrepared
        ' Nulled after Dispose so a second call, such as the one from Run's Finally, does nothing.
        If prepared IsNot Nothing Then
            prepared.Dispose()
            prepared = Nothing
        End If
    End Sub
End Class
