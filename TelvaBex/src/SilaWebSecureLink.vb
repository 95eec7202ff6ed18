' Registers the secure HTTPS name for the open company and keeps it working. Cloud companies read
' or register their name through SilaCloudRuntime. On the main machine, RegisterLan registers the
' name with the service, and IssueCertificate makes a new RSA key and CSR locally, posts only the
' CSR and writes the returned PEM files. The configure script or the elevated runner then points
' the local server at the name, and VerifyPending checks DNS and health. Progress lives in a JSON
' state file beside the PEM files, which steps reload before deciding and save after acting.
' StartDailyRenewal runs UpkeepOnce hourly to retry, renew and tend the unified tunnel, which
' keeps its own state file.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The secure company link: the desktop asks the authority to register a name for the company
''' under its own activation, then generates the private key and CSR locally, sends only the CSR
''' to the service, configures local HTTPS for the name, and renews the certificate before it
''' expires. The authority signs; it never holds the customer's private key.
''' </summary>
Friend NotInheritable Class SilaWebSecureLink
    ''' <summary>
    ''' Three to thirty characters: a lowercase letter or digit at each end, with one to
    ''' twenty-eight letters, digits or hyphens between them, so "ab" and "-ab" fail while "a-b"
    ''' passes.
    ''' </summary>
    Public Const SlugPattern As String = "^[a-z0-9](?:[a-z0-9-]{1,28}[a-z0-9])$"
    Public Const OnlineDomain As String = "online.link-service.example"
    Public Const LanDomain As String = "lan.link-service.example"
    ''' <summary>
    ''' State file name inside TlsFolder; the tunnel keeps a separate file in the same folder.
    ''' </summary>
    Public Const StateFileName As String = "secure-link.json"
    ''' <summary>
    ''' Line the configure script must print on a line of its own when it runs directly elevated;
    ''' RunConfigure matches it with surrounding whitespace allowed.
    ''' </summary>
    Public Const ReadyLine As String = "SILA_WEB_TLS_READY"
    ''' <summary>
    ''' Script paths are relative to the install folder returned by SilaWebLocalServer.Locate.
    ''' </summary>
    Public Const ConfigureScript As String = "tools\Configure-SilaWebTls.ps1"
    Public Const ReloadScript As String = "tools\Reload-SilaWebTls.ps1"
    ''' <summary>
    ''' Default HttpClient timeout; name registration and certificate calls pass the 200-second
    ''' CertificateTimeoutSeconds instead.
    ''' </summary>
    Public Const HttpTimeoutSeconds As Integer = 20
    Public Const CertificateTimeoutSeconds As Integer = 200
    Public Const VerifyBudgetSeconds As Integer = 30
    ''' <summary>
    ''' Verification budget for background passes, shorter than the 30 and 60 seconds the
    ''' interactive paths pass.
    ''' </summary>
    Public Const BackgroundVerifySeconds As Integer = 25
    ''' <summary>
    ''' Values stored in LinkState.PendingReason: register means no host yet, dns means the name
    ''' does not resolve to the private address, tls means the name resolves but the secure link is
    ''' not yet confirmed.
    ''' </summary>
    Public Const PendingRegister As String = "register"
    Public Const PendingDns As String = "dns"
    Public Const PendingTls As String = "tls"
    ''' <summary>
    ''' RenewIfDue renews when fewer than 30 days remain and tries at most once per RetryAfterHours
    ''' since the last attempt, successful or not.
    ''' </summary>
    Private Const RenewBeforeDays As Integer = 30
    Private Const RetryAfterHours As Integer = 6
    ''' <summary>
    ''' Lifetime of the cached session in SessionToken; after 170 minutes the cached token is no
    ''' longer reused and a new session is opened.
    ''' </summary>
    Private Const SessionMinutes As Integer = 170
    ''' <summary>
    ''' Both script waits are in milliseconds: two minutes for configure, one minute for reload.
    ''' </summary>
    Private Const ConfigureWaitMilliseconds As Integer = 120000
    Private Const ReloadWaitMilliseconds As Integer = 60000
    ''' <summary>
    ''' RSA modulus size for each freshly generated certificate key.
    ''' </summary>
    Private Const KeyBits As Integer = 3072

    ''' <summary>
    ''' Test hooks: when set, they replace the TLS folder, the whole Status result, the
    ''' cloud-company check and the HTTP handler, in that order.
    ''' </summary>
    Friend Shared TlsFolderOverride As String
    Friend Shared TestStatus As SilaWebSecureLinkStatus
    Friend Shared TestCloudCompany As Boolean?
    Friend Shared TestHandler As HttpMessageHandler
    ''' <summary>
    ''' Gate serialises starting and stopping the upkeep loop; _busy is 0 or 1 and is flipped with
    ''' Interlocked so that only one Renew runs at a time.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()
    Private Shared _cancellation As CancellationTokenSource
    Private Shared _running As Task
    Private Shared _busy As Integer
    'آخر نتيجة لصيانة الرابط الآمن والنفق الموحد
    Friend Shared UpkeepState As String = "لم تعمل بعد"

    ''' <summary>
    ''' Dates are written and read as UTC so comparisons with DateTime.UtcNow hold in any time zone;
    ''' indentation keeps the state files readable.
    ''' </summary>
    Private Shared ReadOnly JsonSettings As New JsonSerializerSettings() With {
        .DateTimeZoneHandling = DateTimeZoneHandling.Utc,
        .Formatting = Formatting.Indented
    }

    ''' <summary>
    ''' Only shared members exist; the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Trims and lowercases before checking, so " AlNoor " becomes "alnoor", and null is treated as
    ''' empty. It throws ArgumentException for an empty, badly shaped or reserved name; callers turn
    ''' that into a user message through IsExpected and Friendly.
    ''' </summary>
    Public Shared Function NormalizeSlug(input As String) As String
        Dim raw = If(input, "").Trim().ToLowerInvariant()
        If raw = "" Then Throw New ArgumentException("اكتب اسم الرابط: حروف لاتينية صغيرة وأرقام وشرطة، من 3 إلى 30 رمزًا، مثل alnoor.")
        If Not Regex.IsMatch(raw, SlugPattern) Then Throw New ArgumentException("اسم الرابط غير صالح. استعمل حروفًا لاتينية صغيرة وأرقامًا وشرطة في الوسط فقط، من 3 إلى 30 رمزًا، مثل alnoor.")
        If Array.IndexOf(ReservedSlugs, raw) >= 0 Then Throw New ArgumentException("هذا الاسم محجوز. اختر اسمًا آخر لشركتك، مثل alnoor.")
        Return raw
    End Function

    ''' <summary>
    ''' Names refused even when the pattern matches; SuggestSlug applies the same list to
    ''' suggestions from the service.
    ''' </summary>
    Public Shared ReadOnly ReservedSlugs As String() = {"www", "api", "admin", "online", "lan", "store", "mail", "ns", "sila", "test", "health"}

    ''' <summary>True when the open company lives on the authority (cloud) rather than on this device.</summary>
    Public Shared Function IsCloudCompany() As Boolean
        ' Lookup failures from the cloud runtime count as a local company.
        If TestCloudCompany.HasValue Then Return TestCloudCompany.Value
        Try
            Return SilaCloudRuntime.IsReady AndAlso Not String.IsNullOrWhiteSpace(SilaCloudRuntime.SelectedDatabase)
        Catch ex As InvalidOperationException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    Public Shared Function Status() As SilaWebSecureLinkStatus
        ' A cloud company's status is fetched live and may throw InvalidOperationException; a
        ' local company's status comes only from the state file and makes no network call.
        If TestStatus IsNot Nothing Then Return TestStatus
        'شركة سحابة: رابطها هو اسم سيلا ويب على سحابة سيلا (online) — ليس على هذا الجهاز
        If IsCloudCompany() Then Return OnlineStatus()
        Return FromState(LoadState())
    End Function

    ''' <summary>The secure https link for the QR code, or an empty string when there is none.</summary>
    Public Shared Function SecureUrl() As String
        Dim current = Status()
        If Not current.Valid Then Return ""
        Return current.Url
    End Function

    ''' <summary>اسم سيلا ويب على سحابة سيلا (online) لشركة السحابة: يقرأ الحالة من الخادم حيًا.</summary>
    Private Shared Function OnlineStatus() As SilaWebSecureLinkStatus
        ' Throws before any request when the open company is not a cloud company or cannot be
        ' matched to the profile.
        Dim company = CurrentCloudCompany()
        Try
            ' Blocks on the async request; a missing reply or an empty host is treated the same as
            ' no registered name.
            Dim record = SilaCloudRuntime.RequestAsync(Of OnlineName)(HttpMethod.Get, "v1/companies/" & company.CompanyId.ToString() & "/web", Nothing, CancellationToken.None, Nothing, Nothing).GetAwaiter().GetResult()
            If record Is Nothing OrElse String.IsNullOrWhiteSpace(record.Host) Then Return New SilaWebSecureLinkStatus() With {.Kind = "Online"}
            Return New SilaWebSecureLinkStatus() With {
                .Kind = "Online",
                .Slug = If(record.Slug, ""),
                .Host = record.Host,
                .Url = If(String.IsNullOrWhiteSpace(record.Url), "https://" & record.Host & "/", record.Url)
            }
        Catch ex As SilaCloudRequestException When ex.StatusCode = 404
            'لا اسم مسجل بعد: البطاقة تعرض «سجّل اسمك»
            Return New SilaWebSecureLinkStatus() With {.Kind = "Online"}
        Catch ex As SilaCloudRequestException
            ' Other service errors are rethrown with Describe text in button mode (automatic
            ' False), so the message tells the user to press the button again.
            Throw New InvalidOperationException(Describe(ex.ServerCode, ex.StatusCode, ex.Message, False))
        Catch ex As Net.Http.HttpRequestException
            ' Network failures, cancellations and web errors all map to the same connection
            ' message.
            Throw New InvalidOperationException("تعذر الاتصال بخادم سيلا لقراءة حالة الرابط. تحقق من الإنترنت ثم اضغط «تحديث».")
        Catch ex As OperationCanceledException
            Throw New InvalidOperationException("تعذر الاتصال بخادم سيلا لقراءة حالة الرابط. تحقق من الإنترنت ثم اضغط «تحديث».")
        Catch ex As WebException
            Throw New InvalidOperationException("تعذر الاتصال بخادم سيلا لقراءة حالة الرابط. تحقق من الإنترنت ثم اضغط «تحديث».")
        End Try
    End Function

    ''' <summary>
    ''' Unlike OnlineStatus, this returns failures as an unsuccessful result instead of throwing
    ''' them; service errors carry their server code so callers can branch on it.
    ''' </summary>
    Public Shared Function ProvisionOnline(slug As String) As SilaWebProvisionResult
        Try
            Dim name = NormalizeSlug(slug)
            Dim company = CurrentCloudCompany()
            Dim record = SilaCloudRuntime.RequestAsync(Of OnlineName)(HttpMethod.Post, "v1/companies/" & company.CompanyId.ToString() & "/web", New With {.Slug = name}, CancellationToken.None, Nothing, Nothing).GetAwaiter().GetResult()
            ' Here a reply without a host is an error, whereas in OnlineStatus it means no name is
            ' registered.
            If record Is Nothing OrElse String.IsNullOrWhiteSpace(record.Host) Then Throw New InvalidOperationException("لم يُرجع خادم سيلا رابط الشركة. اضغط «تشغيل سيلا ويب» بعد دقيقة.")
            Dim link = If(String.IsNullOrWhiteSpace(record.Url), "https://" & record.Host & "/", record.Url)
            Return New SilaWebProvisionResult(True, "فُعّل سيلا ويب لهذه الشركة على سحابة سيلا. افتح الرابط على الهاتف أو امسح الرمز: " & link)
        Catch ex As SilaCloudRequestException
            Return New SilaWebProvisionResult(False, Describe(ex.ServerCode, ex.StatusCode, ex.Message, False), ex.ServerCode)
        Catch ex As Exception When IsExpected(ex)
            Return New SilaWebProvisionResult(False, Friendly(ex, False))
        End Try
    End Function

    Private Shared Function CurrentCloudCompany() As SilaCloudCompany
        If Not IsCloudCompany() Then Throw New InvalidOperationException("هذه الشركة ليست على سحابة سيلا؛ رابطها من خادم سيلا ويب على الجهاز الرئيسي.")
        Dim database = SilaCloudRuntime.SelectedDatabase
        ' Matches the profile company by database name, ignoring case; a company with an empty
        ' Guid counts as not found.
        Dim company = SilaCloudRuntime.Profile.Companies.FirstOrDefault(Function(c) String.Equals(c.DatabaseName, database, StringComparison.OrdinalIgnoreCase))
        If company Is Nothing OrElse company.CompanyId = Guid.Empty Then Throw New InvalidOperationException("تعذر معرفة الشركة السحابية الحالية. أغلق الشركة وافتحها من جديد.")
        Return company
    End Function

    ''' <summary>
    ''' Registers the LAN name for this company and issues its certificate, then records everything
    ''' on disk. A name already used by another company is reported as-is; other failures are kept
    ''' pending and retried.
    ''' </summary>
    Public Shared Function RegisterLan(slug As String, connectionString As String, typed As Boolean) As SilaWebProvisionResult
        ' The raw lowercase input is kept apart from the normalised name, so the error messages
        ' and the pending retry can still use it when normalisation throws.
        Dim requested = If(slug, "").Trim().ToLowerInvariant()
        Dim databaseName = ""
        Try
            Dim name = NormalizeSlug(requested)

            ' The main-device refusal is checked first, before any database lookup or network
            ' call.
            Dim refusal = SilaWebMainDeviceGate.Refusal(connectionString)
            If refusal <> "" Then Return New SilaWebProvisionResult(False, refusal)
            ' The company is identified by its database (InitialCatalog); this value is sent to
            ' the service and stored so that BelongsTo can tell companies apart.
            databaseName = New Data.SqlClient.SqlConnectionStringBuilder(connectionString).InitialCatalog
            If String.IsNullOrWhiteSpace(databaseName) Then Return New SilaWebProvisionResult(False, "تعذر معرفة قاعدة بيانات الشركة.")

            Dim privateIp = SilaWebLocalServer.LanIP()
            ' A missing or non-private IPv4 address is a retryable failure:
            ' WEB_PRIVATE_IP_REQUIRED maps to a one-hour retry for automatic registrations.
            If Not IsPrivateIp(privateIp) Then Return WaitAndReport(name, typed, databaseName, Describe("WEB_PRIVATE_IP_REQUIRED", 0, "", automatic:=True), "WEB_PRIVATE_IP_REQUIRED", 0)

            ' LicensedContext throws InvalidOperationException when activation or support is
            ' missing; that is caught below as a plain failure with no retry.
            Dim context = LicensedContext()
            Dim current = LoadState()

            Dim host As String, notAfter As DateTime?
            Using http = NewClient(context.ServiceUrl, CertificateTimeoutSeconds)
                ' Automatic registration first asks the service for a free variant; a typed name
                ' is sent as it is, so the user gets the taken-name answer instead of a silent
                ' change.
                If Not typed Then name = SuggestSlug(http, context, name)
                ' Registers the name together with this machine's private address and the
                ' database; the service's Host reply is preferred over a locally built host.
                host = Value(PostWithSession(http, context, "v1/web/lan/names", New With {.Slug = name, .PrivateIp = privateIp, .DatabaseName = databaseName}), "Host")
                ' With no host in the reply, the host is built from the name and the LAN suffix.
                If host = "" Then host = name & ".lan.link-service.example"
                ' Certificate issuing reuses the same client and session; if it fails, the saved
                ' state is left unchanged because SaveState has not run yet.
                notAfter = IssueCertificate(http, context, name, host)
            End Using

            ' alreadyBound means the saved state already holds this host and the server was
            ' already configured for it, so only the new certificate needs loading and
            ' ConfiguredHost can stay.
            Dim alreadyBound = current IsNot Nothing AndAlso String.Equals(current.Host, host, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(EffectiveConfiguredHost(current), host, StringComparison.OrdinalIgnoreCase)
            ' The state is replaced whole, which clears RequestedSlug, NextAttemptUtc and the
            ' renewal history. Verified stays False and PendingReason stays tls until
            ' VerifyPending confirms the link. An empty ConfiguredHost makes the configure step
            ' run again.
            SaveState(New LinkState() With {.Slug = name, .Host = host, .PrivateIp = privateIp, .IssuedUtc = DateTime.UtcNow, .NotAfterUtc = notAfter, .Database = databaseName, .Verified = False, .ConfiguredHost = If(alreadyBound, host, ""), .PendingReason = PendingTls})
            ' The result of Reload is ignored here; if the reload fails, the server keeps the old
            ' certificate until it restarts.
            If alreadyBound Then Reload()
            VelratoWebEvents.Add("سُجّل اسم الرابط الآمن «" & host & "» وصدرت شهادته.")
            Return New SilaWebProvisionResult(True, "سُجّل اسم الرابط الآمن وصدرت شهادته: " & host)
        Catch ex As SilaCloudRequestException
            ' A taken name is final: it is reported with the typed text and never kept pending.
            If SilaWebSlug.IsTakenCode(ex.ServerCode) Then
                Dim taken = "الاسم «" & requested & "» مستخدم لشركة أخرى؛ اكتب اسمًا آخر في «خيارات متقدمة» ← «اسم الرابط» ثم اضغط «تغيير الاسم»."
                VelratoWebEvents.Add(taken)
                Return New SilaWebProvisionResult(False, taken, ex.ServerCode)
            End If
            Dim text = Describe(ex.ServerCode, ex.StatusCode, ex.Message, automatic:=True)
            ' Other service errors go through WaitAndReport, which schedules a retry only when
            ' RetryAfter allows one.
            Return WaitAndReport(requested, typed, databaseName, text, ex.ServerCode, ex.StatusCode)
        Catch ex As Exception When IsExpected(ex)
            ' Only connection-type failures are retried, under the code NETWORK; invalid names,
            ' missing activation, missing certificates and file or key errors fail at once with no
            ' retry.
            If TypeOf ex Is Net.Http.HttpRequestException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is WebException Then
                Return WaitAndReport(requested, typed, databaseName, Friendly(ex, automatic:=True), "NETWORK", 0)
            End If
            Return New SilaWebProvisionResult(False, Friendly(ex, automatic:=True))
        End Try
    End Function

    ''' <summary>
    ''' Registration could not finish right now: when the failure is worth retrying and the name was
    ''' not typed by the user, the name is kept pending together with the time of the next attempt.
    ''' The message is recorded and returned.
    ''' </summary>
    Private Shared Function WaitAndReport(requested As String, typed As Boolean, database As String, message As String, code As String, status As Integer) As SilaWebProvisionResult
        ' For example, code NETWORK gives one hour, so an untyped name is saved as pending with
        ' NextAttemptUtc one hour from now; a typed name or a Nothing retry is only reported.
        Dim retry = RetryAfter(code, status)
        If retry.HasValue AndAlso Not typed AndAlso requested <> "" Then
            Try
                Dim state = If(LoadState(), New LinkState())
                ' When a host already exists, the working link is kept and only the error and the
                ' next attempt are recorded, so a failed rename does not wipe the current link.
                If String.IsNullOrWhiteSpace(state.Host) Then
                    state.RequestedSlug = requested
                    state.PendingReason = PendingRegister
                    state.Database = database
                End If
                state.PendingError = message
                state.NextAttemptUtc = DateTime.UtcNow.Add(retry.Value)
                SaveState(state)
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End If
        ' The message is logged even when nothing could be saved.
        VelratoWebEvents.Add(message)
        ' NETWORK is an internal code and is returned as an empty code.
        Return New SilaWebProvisionResult(False, message, If(code = "NETWORK", "", code))
    End Function

    ''' <summary>How soon the back-office retries on its own after a failure; no retry for a taken or invalid name, nor for a rejected activation.</summary>
    Friend Shared Function RetryAfter(code As String, status As Integer) As TimeSpan?
        ' Status 429 is checked before any code, so a rate-limited reply always waits 15 minutes,
        ' whatever the server code says.
        Dim reason = If(code, "").Trim().ToUpperInvariant()
        If status = 429 Then Return TimeSpan.FromMinutes(15)
        Select Case reason
            Case "WEB_SLUG_TAKEN", "WEB_NAME_NOT_OWNED", "WEB_SLUG_INVALID", "WEB_SLUG_ALREADY_SET", "OFFSITE_ACTIVATION_REJECTED"
                Return Nothing
            Case "WEB_CERT_RATE_LIMIT"
                ' A certificate rate limit waits a full day.
                Return TimeSpan.FromHours(24)
            Case "NETWORK", "WEB_ACME_FAILED", "WEB_PRIVATE_IP_REQUIRED", "WEB_CSR_MISMATCH", "OFFSITE_SESSION_REQUIRED", "OFFSITE_SESSION_EXPIRED"
                Return TimeSpan.FromHours(1)
            Case Else
                ' Unknown codes retry hourly only for status 500 and above or status 0, the status
                ' the local paths pass for non-HTTP failures; for example, status 400 with an
                ' unknown code gives Nothing.
                Return If(status >= 500 OrElse status = 0, TimeSpan.FromHours(1), CType(Nothing, TimeSpan?))
        End Select
    End Function

    ''' <summary>Asks the service for a free name near the given one; keeps the given one when the suggestion is unusable or the service has none.</summary>
    Private Shared Function SuggestSlug(http As HttpClient, context As LinkContext, baseSlug As String) As String
        Try
            ' The suggestion is lowercased and checked against the same pattern and reserved list;
            ' any other answer, including an empty one, falls back to the given name.
            Dim suggested = Value(PostWithSession(http, context, "v1/web/lan/names/suggest", New With {.Slug = baseSlug}), "Slug").Trim().ToLowerInvariant()
            If Regex.IsMatch(suggested, SlugPattern) AndAlso Array.IndexOf(ReservedSlugs, suggested) < 0 Then Return suggested
            Return baseSlug
        Catch ex As SilaCloudRequestException When ex.StatusCode = 404
            Return baseSlug
        End Try
    End Function

    ''' <summary>
    ''' One-click setup after the user typed a name: register, then wire the machine, so the name
    ''' goes live without a second round-trip.
    ''' </summary>
    Public Shared Function ProvisionLan(slug As String, connectionString As String) As SilaWebProvisionResult
        ' typed:=True means a failed registration is reported without being saved as pending.
        Dim result = RegisterLan(slug, connectionString, typed:=True)

        'ضبط الخادم والنفق بعد تسجيل الاسم
        Dim linked = LoadState()
        ' renamed is true whenever the state now has a host, which includes a host kept from
        ' before a failed registration.
        Dim renamed = linked IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(linked.Host)
        ' A tunnel token file is prepared only when a host exists; PrepareTunnelForRename gives
        ' Nothing for cloud companies and on expected errors.
        Dim tunnel = If(renamed, PrepareTunnelForRename(connectionString), Nothing)
        ' TLS is wired only when registration succeeded and the server is not yet configured for
        ' the current host.
        Dim tlsHost = If(renamed AndAlso result.Ok AndAlso Not String.Equals(EffectiveConfiguredHost(linked), linked.Host, StringComparison.OrdinalIgnoreCase), linked.Host, "")
        Dim wired As SilaWebOneClickAnswer = Nothing
        Try
            ' Both pieces of work go into one plan; TlsHost or TunnelHost is empty when that part
            ' is not needed, and nothing runs when both are empty.
            If tlsHost <> "" OrElse tunnel IsNot Nothing Then wired = VelratoWebElevatedRunner.Run(New VelratoWebElevatedPlan() With {.TlsHost = tlsHost, .TunnelHost = If(tunnel IsNot Nothing, tunnel.Host, ""), .TunnelTokenFile = If(tunnel IsNot Nothing, tunnel.TokenFile, "")}, Nothing, connectionString, "")
        Finally
            ' The token file is deleted whatever the runner did, including when it throws.
            If tunnel IsNot Nothing Then DiscardTunnelTokenFile(tunnel.TokenFile)
        End Try
        ' A failed registration is returned only after the tunnel file has been cleaned up.
        If Not result.Ok Then Return result
        ' Wiring failures with code tls, uac or an empty code stop here with the runner's message;
        ' other codes fall through to verification.
        If wired IsNot Nothing AndAlso Not wired.Ok AndAlso (wired.Code = PendingTls OrElse wired.Code = "uac" OrElse wired.Code = "") Then Return New SilaWebProvisionResult(False, wired.Message)
        ' VerifyPending can report Ok with a non-empty code when DNS or TLS is not ready; that
        ' result is returned as it is.
        Dim verify = VerifyPending(TimeSpan.FromSeconds(30), Nothing, Threading.CancellationToken.None)
        ' The tunnel is checked only when one was prepared and the runner succeeded; its outcome
        ' is saved in the tunnel state but does not change the result returned.
        If tunnel IsNot Nothing AndAlso wired IsNot Nothing AndAlso wired.Ok Then VerifyTunnel(TimeSpan.FromSeconds(60), Nothing, Threading.CancellationToken.None)
        Return verify
    End Function

    ''' <summary>
    ''' Configures local HTTPS for the registered name with the server's configure script, elevated
    ''' when needed, and records it once done.
    ''' </summary>
    Friend Shared Function ConfigureHere() As SilaWebProvisionResult
        Try
            Dim state = LoadState()
            If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return New SilaWebProvisionResult(False, "لا يوجد رابط آمن مسجل بعد. اضغط «تشغيل سيلا ويب».")
            ' An already configured host returns success with an empty message, so callers can
            ' pass over the step quietly.
            If String.Equals(EffectiveConfiguredHost(state), state.Host, StringComparison.OrdinalIgnoreCase) Then Return New SilaWebProvisionResult(True, "")
            Dim install = SilaWebLocalServer.Locate()
            If install Is Nothing Then Return New SilaWebProvisionResult(False, "خادم سيلا ويب غير مثبت على هذا الجهاز. اضغط «تشغيل سيلا ويب» فينزّله سيلا ويثبّته.")
            Dim script = Path.Combine(install.InstallDir, ConfigureScript)
            ' The configure script comes from the installed server; an install without it cannot
            ' serve the secure link.
            If Not File.Exists(script) Then Return New SilaWebProvisionResult(False, "هذا الإصدار من خادم سيلا ويب لا يدعم الرابط الآمن. اضغط «خادم سيلا ويب» في «الجهاز الرئيسي | خدمات سيلا» لتحديثه.")
            Dim result = RunConfigure(script, state.Host)
            ' ConfiguredHost is recorded only on success, so the next upkeep pass tries again
            ' after a failure.
            If result.Ok Then MarkConfigured(state.Host)
            Return result
        Catch ex As Exception When IsExpected(ex)
            Return New SilaWebProvisionResult(False, Friendly(ex, automatic:=True))
        End Try
    End Function

    ''' <summary>Records that the local server now serves the registered name.</summary>
    Friend Shared Sub MarkConfigured(host As String)
        Dim state = LoadState()
        ' The host must still match the saved state; if the name changed meanwhile, nothing is
        ' recorded.
        If state IsNot Nothing AndAlso String.Equals(state.Host, host, StringComparison.OrdinalIgnoreCase) Then
            state.ConfiguredHost = host
            SaveState(state)
        End If
    End Sub

    ''' <summary>
    ''' Checks, within the budget, that the name resolves to this machine's private address and that
    ''' the secure link answers; records the outcome so the status never runs ahead of the truth.
    ''' </summary>
    Public Shared Function VerifyPending(budget As TimeSpan, progress As Action(Of Integer), token As Threading.CancellationToken) As SilaWebProvisionResult
        Dim state = LoadState()
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return New SilaWebProvisionResult(False, "لا يوجد رابط آمن مسجل بعد.")
        Dim host = state.Host
        Dim link = "https://" & host & "/"
        ' One deadline covers both checks, so time spent waiting for DNS shortens the health wait.
        Dim deadline = DateTime.UtcNow.Add(budget)
        ' DNS must return the stored private address; a router that drops private answers makes
        ' this fail, which leads to WEB_DNS_REBIND.
        Dim configured = WaitFor(Function() DnsAnswersPrivate(host, state.PrivateIp), deadline, progress, token)
        ' healthy implies configured: the health check is skipped when DNS never answered.
        Dim healthy = configured AndAlso WaitFor(Function() IsHealthy(link), deadline, progress, token)
        Try
            ' The state is read again after the wait, so changes made meanwhile are not
            ' overwritten and a rename shows up as a failure without saving.
            state = LoadState()
            If state Is Nothing OrElse Not String.Equals(state.Host, host, StringComparison.OrdinalIgnoreCase) Then Return New SilaWebProvisionResult(False, "تغيّر الرابط الآمن أثناء التحقق.")
            If healthy Then
                state.Verified = True
                state.PendingReason = ""
                state.PendingError = ""
                state.NextAttemptUtc = Nothing
                SaveState(state)
                VelratoWebEvents.Add("الرابط الآمن يعمل: " & link)
                Return New SilaWebProvisionResult(True, "فُعّل الرابط الآمن: " & link & " — افتح الرابط على الهاتف أو امسح الرمز.")
            End If
            ' An unconfirmed link still returns Ok=True with a code; callers that need a working
            ' link check for an empty Code, as UpkeepOnce and FinishInBackground do.
            Dim code = If(configured, "WEB_TLS_NOT_READY", "WEB_DNS_REBIND")
            Dim reason = Describe(code, 0, "", automatic:=True)
            state.Verified = False
            state.PendingReason = If(configured, PendingTls, PendingDns)
            state.PendingError = reason
            ' A failed check is retried by UpkeepOnce one hour later.
            state.NextAttemptUtc = DateTime.UtcNow.AddHours(1)
            SaveState(state)
            VelratoWebEvents.Add(reason)
            Return New SilaWebProvisionResult(True, reason, code)
        Catch ex As Exception When IsExpected(ex) And (TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException)
            Return New SilaWebProvisionResult(healthy, If(healthy, "فُعّل الرابط الآمن: " & link, Describe("WEB_TLS_NOT_READY", 0, "", automatic:=True)), If(healthy, "", "WEB_TLS_NOT_READY"))
        End Try
    End Function

    ''' <summary>
    ''' Polls check until it passes, the deadline passes or the token is cancelled. Each round
    ''' reports the remaining whole seconds, rounded up, and sleeps at most two seconds: with 4.2 s
    ''' left it reports 5 and waits 2 s; with 0.5 s left it reports 1 and waits 1 s. WaitOne returns
    ''' true on cancellation, which ends the loop with False. The check runs at least once, even
    ''' with a zero budget.
    ''' </summary>
    Private Shared Function WaitFor(check As Func(Of Boolean), deadline As DateTime, progress As Action(Of Integer), token As Threading.CancellationToken) As Boolean
        Dim remaining As Integer
        Do
            If check() Then Return True
            remaining = CInt(Math.Ceiling((deadline - DateTime.UtcNow).TotalSeconds))
            If remaining <= 0 OrElse token.IsCancellationRequested Then Return False
            If progress IsNot Nothing Then progress(remaining)
        Loop While Not token.WaitHandle.WaitOne(TimeSpan.FromMilliseconds(Math.Min(2000, remaining * 1000)))
        Return False
    End Function

    ''' <summary>Manual renewal from the «خيارات متقدمة» section. Works only on the main machine that owns the device.</summary>
    Public Shared Function RenewNow(companyConnectionString As String) As SilaWebProvisionResult
        If IsCloudCompany() Then Return New SilaWebProvisionResult(False, "الشركة على سحابة سيلا؛ شهادتها على الخادم وتُجدَّد هناك.")
        Dim refusal = SilaWebMainDeviceGate.Refusal(companyConnectionString)
        If refusal <> "" Then Return New SilaWebProvisionResult(False, refusal)
        Dim state = LoadState()
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return New SilaWebProvisionResult(False, "لا يوجد رابط آمن بعد. اضغط «تشغيل سيلا ويب».")
        ' A state with no database belongs to any company, as BelongsTo accepts it.
        If Not BelongsTo(state, companyConnectionString) Then Return New SilaWebProvisionResult(False, "الرابط الآمن على هذا الجهاز لشركة أخرى؛ جدّده من تلك الشركة.")
        ' Unlike RenewIfDue, this ignores the retry interval and the expiry window and always
        ' issues a new certificate.
        Return Renew(state, renewCertificate:=True)
    End Function

    ''' <summary>
    ''' Renews the certificate when it is near expiry, or re-addresses the name when the machine got a
    ''' new private address; at most one attempt every few hours, and only on the main machine.
    ''' </summary>
    Public Shared Function RenewIfDue(companyConnectionString As String) As Boolean
        ' Every exception is swallowed and reported as False, so the hourly loop never fails on
        ' renewal.
        Try
            If IsCloudCompany() Then Return False
            Dim state = LoadState()
            If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return False
            If Not BelongsTo(state, companyConnectionString) Then Return False
            If SilaWebMainDeviceGate.Refusal(companyConnectionString) <> "" Then Return False
            Dim now = DateTime.UtcNow
            ' Throttle: any attempt in the last six hours, successful or failed, blocks another
            ' one; Renew stamps the attempt time before doing anything else.
            If state.LastRenewalAttemptUtc IsNot Nothing AndAlso now - state.LastRenewalAttemptUtc.Value < TimeSpan.FromHours(RetryAfterHours) Then Return False
            ' Due when the expiry is unknown or fewer than 30 days away; for example, NotAfterUtc
            ' 20 days ahead is due and 45 days ahead is not.
            Dim certificateDue = state.NotAfterUtc Is Nothing OrElse state.NotAfterUtc.Value - now < TimeSpan.FromDays(RenewBeforeDays)
            ' Without a due certificate, a changed private address alone triggers Renew, which
            ' then only re-addresses the name.
            If Not certificateDue AndAlso Not IpChanged(state) Then Return False
            ' Only the Ok flag is used; on failure, Renew has already logged the message.
            Return Renew(state, certificateDue).Ok
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One pass of the quiet upkeep: registers a pending name again when its wait is over, finishes
    ''' the server setup, retries the name's confirmation, renews the certificate and looks after the
    ''' unified tunnel. Returns what was done or found, or an empty string. Runs only on the main
    ''' machine that owns the device.
    ''' </summary>
    Friend Shared Function UpkeepOnce(companyConnectionString As String, nowUtc As DateTime) As String
        Dim issue = ""
        Try
            If IsCloudCompany() Then Return ""
            Dim state = LoadState()
            ' No state file means nothing was ever requested, so the pass does nothing, the tunnel
            ' included.
            If state Is Nothing Then Return ""
            ' State belonging to another company is left alone.
            If Not BelongsTo(state, companyConnectionString) Then Return ""
            ' The main-device gate is checked on each pass, so a machine that stops being the main
            ' device stops all upkeep, the tunnel included.
            If SilaWebMainDeviceGate.Refusal(companyConnectionString) <> "" Then Return ""
            ' retryDue is true when no next attempt is scheduled or its time has come; nowUtc is
            ' supplied by the caller.
            Dim retryDue = state.NextAttemptUtc Is Nothing OrElse nowUtc >= state.NextAttemptUtc.Value
            If String.IsNullOrWhiteSpace(state.Host) Then
                ' Only a name left pending by WaitAndReport is retried, and typed:=False lets
                ' another failure reschedule itself.
                If retryDue AndAlso state.PendingReason = PendingRegister AndAlso Not String.IsNullOrWhiteSpace(state.RequestedSlug) Then
                    Dim result = RegisterLan(state.RequestedSlug, companyConnectionString, typed:=False)
                    issue = If(result.Ok, "أعاد سيلا تسجيل الرابط الآمن تلقائيًا.", "تعذر تسجيل الرابط الآمن تلقائيًا: " & result.Message)
                    ' After an automatic registration succeeds, the server setup and verification
                    ' are attempted in the same pass.
                    If result.Ok Then issue = issue & " " & FinishInBackground()
                End If
            ElseIf Not String.Equals(EffectiveConfiguredHost(state), state.Host, StringComparison.OrdinalIgnoreCase) Then
                'الخادم لم يُضبط للاسم بعد: يكمله بنفسه إن كان بصلاحية المسؤول، وإلا يطلب الخطوة من المستخدم
                issue = FinishInBackground()
            ElseIf Not EffectiveVerified(state) Then
                ' Verification runs only when its next attempt is due, which is hourly after a
                ' failure; a quiet failure leaves issue empty.
                If retryDue Then
                    Dim result = VerifyPending(TimeSpan.FromSeconds(BackgroundVerifySeconds), Nothing, Threading.CancellationToken.None)
                    issue = If(result.Ok AndAlso result.Code = "", "تحقق سيلا من الرابط الآمن: يعمل.", "")
                End If
            End If
            ' Renewal and tunnel upkeep run on every pass that gets this far, whichever branch ran
            ' above.
            If RenewIfDue(companyConnectionString) Then issue = (issue & " جُدّدت شهادة الرابط الآمن تلقائيًا.").Trim()
            Dim tunnelIssue = UpkeepTunnel(companyConnectionString, nowUtc)
            If tunnelIssue <> "" Then issue = (issue & " " & tunnelIssue).Trim()
        Catch ex As Exception
            ' Any exception ends the pass, with the exception type name as the issue.
            issue = "تعذرت صيانة الرابط الآمن: " & ex.GetType().Name
        End Try
        ' Only a non-empty result replaces UpkeepState and reaches the event log, so a quiet pass
        ' keeps the last message.
        If issue <> "" Then
            UpkeepState = issue
            VelratoWebEvents.Add(issue)
            'في وضع التشغيل من دون واجهة نسجّل أيضًا في سجل الشركة
            Try
                ' Headless runs also write to the company's own log, keyed by database name;
                ' logging failures are ignored.
                If SilaHeadlessCompanyHost.IsHeadless Then
                    Dim dbName = New Data.SqlClient.SqlConnectionStringBuilder(companyConnectionString).InitialCatalog
                    If dbName <> "" Then VelratoServicePaths.WriteLog("company-" & VelratoServicePaths.CompanyKey(dbName), "SILA_WEB_LINK_UPKEEP " & issue)
                End If
            Catch
            End Try
        End If
        Return issue
    End Function

    Private Shared Function FinishInBackground() As String
        ' Without admin rights nothing is run, since ConfigureHere would need an elevated start;
        ' the user is asked to do the step instead.
        If Not SilaWebLocalServer.IsElevated() Then Return "بقي إعداد الرابط على الخادم: اضغط «تشغيل سيلا ويب» ووافق على طلب ويندوز."
        Dim wired = ConfigureHere()
        If Not wired.Ok Then Return wired.Message
        Dim verify = VerifyPending(TimeSpan.FromSeconds(BackgroundVerifySeconds), Nothing, Threading.CancellationToken.None)
        ' An empty code means the link was verified; otherwise the DNS or TLS message is returned.
        Return If(verify.Code = "", "الرابط الآمن يعمل.", verify.Message)
    End Function

    Private Shared Function BelongsTo(state As LinkState, companyConnectionString As String) As Boolean
        ' A state with no database belongs to every company. Otherwise the database names must
        ' match, ignoring case, and a connection string that cannot be parsed belongs to none.
        If String.IsNullOrWhiteSpace(state.Database) Then Return True
        Try
            Return String.Equals(state.Database, New Data.SqlClient.SqlConnectionStringBuilder(If(companyConnectionString, "")).InitialCatalog, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is Collections.Generic.KeyNotFoundException
            Return False
        End Try
    End Function

    Private Shared Function IpChanged(state As LinkState) As Boolean
        Dim current = SilaWebLocalServer.LanIP()
        ' A missing or non-private current address never counts as a change, so a machine off the
        ' network does not re-address its name.
        Return IsPrivateIp(current) AndAlso Not String.Equals(current, state.PrivateIp, StringComparison.Ordinal)
    End Function

    ''' <summary>Re-addresses the name when the machine's private address changed and/or issues a fresh certificate, then reloads the local server. One renewal runs at a time.</summary>
    Private Shared Function Renew(state As LinkState, renewCertificate As Boolean) As SilaWebProvisionResult
        ' A second caller during a renewal gets a failure message at once, and nothing is changed.
        If Interlocked.Exchange(_busy, 1) = 1 Then Return New SilaWebProvisionResult(False, "التجديد يعمل الآن في الخلفية.")
        Try
            ' The attempt time is stamped before any call and is saved both on success and by
            ' Failed, so the six-hour throttle also applies after errors.
            state.LastRenewalAttemptUtc = DateTime.UtcNow
            Dim context = LicensedContext()
            Dim message As String
            Using http = NewClient(context.ServiceUrl, CertificateTimeoutSeconds)
                If IpChanged(state) Then
                    Dim privateIp = SilaWebLocalServer.LanIP()
                    ' The name is registered again with the new private address; DatabaseName is
                    ' sent empty here.
                    PostWithSession(http, context, "v1/web/lan/names", New With {.Slug = state.Slug, .PrivateIp = privateIp, .DatabaseName = ""})
                    state.PrivateIp = privateIp
                End If
                If renewCertificate Then
                    ' A fresh key and certificate replace the PEM files; IssuedUtc and NotAfterUtc
                    ' are updated only when issuing succeeds.
                    state.NotAfterUtc = IssueCertificate(http, context, state.Slug, state.Host)
                    state.IssuedUtc = DateTime.UtcNow
                End If
            End Using
            state.LastRenewalError = ""
            ' The state is saved before reloading, so the new expiry is recorded even if the
            ' server does not pick up the certificate.
            SaveState(state)
            ' A failed reload still counts as success: the certificate is on disk and takes effect
            ' after a server restart.
            If renewCertificate AndAlso Not Reload() Then Return New SilaWebProvisionResult(True, "جُدّدت الشهادة، وستعمل الجديدة بعد إعادة تشغيل الخادم («إيقاف الخادم» ثم «تشغيل الخادم» في «خيارات متقدمة»).")
            If Not renewCertificate Then Return New SilaWebProvisionResult(True, "حُدّث عنوان الجهاز في الرابط الآمن.")
            ' The expiry is shown as a local date formatted yyyy/MM/dd with invariant digits; an
            ' unknown expiry adds nothing.
            message = If(state.NotAfterUtc Is Nothing, "", " الرابط الآمن يعمل حتى " & state.NotAfterUtc.Value.ToLocalTime().ToString("yyyy/MM/dd", CultureInfo.InvariantCulture) & ".")
            Return New SilaWebProvisionResult(True, "جُدّدت الشهادة." & message)
        Catch ex As SilaCloudRequestException
            Return Failed(state, Describe(ex.ServerCode, ex.StatusCode, ex.Message, automatic:=True))
        Catch ex As Exception When IsExpected(ex)
            Return Failed(state, Friendly(ex, automatic:=True))
        Finally
            ' The busy flag is cleared on every path, including exceptions not caught here.
            Interlocked.Exchange(_busy, 0)
        End Try
    End Function

    Private Shared Function Failed(state As LinkState, message As String) As SilaWebProvisionResult
        ' The error is kept in the state for the status card; a failure to save it is ignored.
        state.LastRenewalError = message
        Try
            SaveState(state)
        Catch ex As IOException

        Catch ex As UnauthorizedAccessException

        End Try
        VelratoWebEvents.Add("تعذر تجديد شهادة الرابط الآمن: " & message)
        Return New SilaWebProvisionResult(False, message)
    End Function

    ''' <summary>Starts the background upkeep: a first pass three minutes after start, then one every hour until stopped.</summary>
    Public Shared Sub StartDailyRenewal(companyConnectionString As String)
        SyncLock Gate
            ' A loop that is still running is left alone, so repeated calls do not start a second
            ' one.
            If _running IsNot Nothing AndAlso Not _running.IsCompleted Then Return
            _cancellation = New CancellationTokenSource()
            Dim token = _cancellation.Token
            _running = Task.Run(Async Function()
                                    Try
                                        ' The first pass waits three minutes; a stop during that
                                        ' wait ends the task before any pass runs.
                                        Await Task.Delay(TimeSpan.FromMinutes(3), token).ConfigureAwait(False)
                                    Catch ex As OperationCanceledException
                                        Return
                                    End Try
                                    While Not token.IsCancellationRequested
                                        Try
                                            ' The connection string captured at start is used for
                                            ' every pass until the loop stops.
                                            UpkeepOnce(companyConnectionString, DateTime.UtcNow)
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            ' The hourly waits can be cancelled, so
                                            ' StopDailyRenewal ends the loop after any pass in
                                            ' progress.
                                            Await Task.Delay(TimeSpan.FromHours(1), token).ConfigureAwait(False)
                                        Catch ex As OperationCanceledException
                                            Exit While
                                        End Try
                                    End While
                                End Function)
        End SyncLock
    End Sub

    Public Shared Sub StopDailyRenewal()
        SyncLock Gate
            ' Cancelling and clearing _running lets StartDailyRenewal start a new loop at once,
            ' while the old loop exits after any pass in progress.
            If _cancellation IsNot Nothing Then _cancellation.Cancel()
            _running = Nothing
        End SyncLock
    End Sub

    Private Shared Function IssueCertificate(http As HttpClient, context As LinkContext, slug As String, host As String) As DateTime?
        ' A new RSA key is made for each certificate, so every renewal also replaces the private
        ' key.
        Using rsa As New RSACryptoServiceProvider(KeyBits)
            Dim csr = BuildCsr(rsa, host)
            ' Only the PEM request leaves the machine; the key pair stays in this object until it
            ' is written to key.pem.
            Dim result = PostWithSession(http, context, "v1/web/lan/certificates", New With {.Slug = slug, .CsrPem = csr})
            Dim certificate = Value(result, "CertificatePem").Trim()
            Dim chain = Value(result, "ChainPem").Trim()
            ' The reply must begin with a PEM certificate header; otherwise this throws before any
            ' file is written, leaving the old key and certificate in place.
            If Not certificate.StartsWith("-----BEGIN CERTIFICATE-----", StringComparison.Ordinal) Then Throw New InvalidOperationException("لم يُرجع خادم سيلا الشهادة الآن؛ يعيد سيلا المحاولة تلقائيًا.")
            ' An expiry that is missing or cannot be parsed becomes Nothing, which RenewIfDue
            ' treats as due.
            Dim notAfter = ParseUtc(Value(result, "NotAfterUtc"))
            Dim folder = TlsFolder()
            Directory.CreateDirectory(folder)
            ' The key is exported with its private parameters and stored as PKCS#8 PEM.
            WriteText(Path.Combine(folder, "key.pem"), Pem("PRIVATE KEY", Pkcs8(rsa.ExportParameters(True))))
            WriteText(Path.Combine(folder, "cert.pem"), certificate & vbLf)
            WriteText(Path.Combine(folder, "chain.pem"), chain & vbLf)
            ' fullchain.pem holds the certificate followed by the chain, each ending with a line
            ' feed.
            WriteText(Path.Combine(folder, "fullchain.pem"), certificate & vbLf & chain & vbLf)
            Return notAfter
        End Using
    End Function

    ''' <summary>Builds the certificate signing request locally; the private key never leaves this machine.</summary>
    Private Shared Function BuildCsr(rsa As RSA, host As String) As String
        ' The subject CN and the single DNS subject alternative name are both the host; the
        ' request is signed with SHA-256 and PKCS#1 v1.5 padding.
        Dim request As New CertificateRequest("CN=" & host, rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
        Dim names As New SubjectAlternativeNameBuilder()
        names.AddDnsName(host)
        ' Build(False) marks the extension as non-critical.
        request.CertificateExtensions.Add(names.Build(False))
        Return Pem("CERTIFICATE REQUEST", request.CreateSigningRequest())
    End Function

    ''' <summary>
    ''' Splits the Base64 body into 64-character lines between BEGIN and END labels, each line
    ''' ending in LF; for example, 100 Base64 characters give lines of 64 and 36.
    ''' </summary>
    Private Shared Function Pem(label As String, der As Byte()) As String
        Dim builder As New StringBuilder()
        builder.Append("-----BEGIN ").Append(label).Append("-----").Append(vbLf)
        Dim base = Convert.ToBase64String(der)
        For index = 0 To base.Length - 1 Step 64
            builder.Append(base.Substring(index, Math.Min(64, base.Length - index))).Append(vbLf)
        Next
        builder.Append("-----END ").Append(label).Append("-----").Append(vbLf)
        Return builder.ToString()
    End Function

    ''' <summary>PKCS#8 private key (PrivateKeyInfo), the format OpenSSL and NGINX read directly.</summary>
    Private Shared Function Pkcs8(p As RSAParameters) As Byte()
        ' RSAPrivateKey sequence: version 0 (a single zero byte), then modulus, public exponent,
        ' private exponent, the two primes, both CRT exponents and the coefficient, each as a
        ' positive DER integer.
        Dim rsaPrivateKey = DerSequence(DerInteger(New Byte(0) {}), DerInteger(p.Modulus), DerInteger(p.Exponent), DerInteger(p.D), DerInteger(p.P), DerInteger(p.Q), DerInteger(p.DP), DerInteger(p.DQ), DerInteger(p.InverseQ))
        ' Algorithm identifier: an object identifier (tag 6) built from the fixed bytes, followed
        ' by an empty NULL (tag 5).
        Dim algorithm = DerSequence(DerTag(6, New Byte() {&H2A, &H86, &H48, &H86, &HF7, &HD, &H1, &H1, &H1}), DerTag(5, New Byte() {}))
        ' PrivateKeyInfo wraps version 0, the algorithm and the RSA key, the key inside an OCTET
        ' STRING (tag 4).
        Return DerSequence(DerInteger(New Byte(0) {}), algorithm, DerTag(4, rsaPrivateKey))
    End Function

    ''' <summary>
    ''' Turns an unsigned big-endian value into a DER INTEGER. Leading zeros are stripped but at
    ''' least one byte is kept, and a zero byte is put back in front when the top bit is set, so the
    ''' number stays positive. For example, {00, 00, 81} gives 02 02 00 81, and {00} gives 02 01 00.
    ''' </summary>
    Private Shared Function DerInteger(value As Byte()) As Byte()
        Dim offset As Integer = 0
        While offset < value.Length - 1 AndAlso value(offset) = 0
            offset += 1
        End While
        Dim body As Byte()
        If (value(offset) And &H80) <> 0 Then
            ' New Byte(n) has n+1 elements, so body is one byte longer than the copied bytes and
            ' keeps a leading zero.
            body = New Byte(value.Length - offset) {}
            Array.Copy(value, offset, body, 1, value.Length - offset)
        Else
            body = New Byte(value.Length - offset - 1) {}
            Array.Copy(value, offset, body, 0, value.Length - offset)
        End If
        Return DerTag(2, body)
    End Function

    ''' <summary>
    ''' Concatenates parts that are already encoded and wraps them in tag 48 (0x30, SEQUENCE).
    ''' </summary>
    Private Shared Function DerSequence(ParamArray parts As Byte()()) As Byte()
        Using stream As New MemoryStream()
            For Each part In parts
                stream.Write(part, 0, part.Length)
            Next
            Return DerTag(48, stream.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Writes tag, length and body. A length under 128 takes one byte; a longer one takes 0x80 plus
    ''' the count of length bytes, followed by the big-endian length. For example, a 300-byte body
    ''' gives Int32 bytes 2C 01 00 00, reversed to 00 00 01 2C; the two leading zeros are skipped,
    ''' giving 82 01 2C.
    ''' </summary>
    Private Shared Function DerTag(tag As Byte, body As Byte()) As Byte()
        Using stream As New MemoryStream()
            stream.WriteByte(tag)
            If body.Length < 128 Then
                stream.WriteByte(CByte(body.Length))
            Else
                Dim lengthBytes = BitConverter.GetBytes(body.Length)
                ' BitConverter uses the machine's byte order, little-endian on Windows, so
                ' reversing gives big-endian.
                Array.Reverse(lengthBytes)
                Dim skip As Integer = 0
                While lengthBytes(skip) = 0
                    skip += 1
                End While
                stream.WriteByte(CByte(&H80 Or (lengthBytes.Length - skip)))
                stream.Write(lengthBytes, skip, lengthBytes.Length - skip)
            End If
            stream.Write(body, 0, body.Length)
            Return stream.ToArray()
        End Using
    End Function

    Private Shared Sub WriteText(filePath As String, text As String)
        ' Writes UTF-8 without a byte-order mark, so PEM and JSON files start with their first
        ' real character; the file is overwritten whole.
        File.WriteAllText(filePath, text, New UTF8Encoding(False))
    End Sub

    Friend Shared Function TlsFolder() As String
        ' The path is CommonApplicationData\SilaWeb\tls, with the PendingTls constant doubling as
        ' the folder name; both state files and the PEM files live here.
        If Not String.IsNullOrEmpty(TlsFolderOverride) Then Return TlsFolderOverride
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SilaWeb", PendingTls)
    End Function

    ''' <summary>
    ''' A null configuredHost, as read from a file written without it, means the host counts as
    ''' configured; an empty string means not configured, which RegisterLan writes to force the
    ''' configure step.
    ''' </summary>
    Private Shared Function EffectiveConfiguredHost(state As LinkState) As String
        Return If(state.ConfiguredHost, If(state.Host, ""))
    End Function

    ''' <summary>
    ''' A missing verified flag counts as verified; RegisterLan and VerifyPending write an explicit
    ''' value.
    ''' </summary>
    Private Shared Function EffectiveVerified(state As LinkState) As Boolean
        Return If(state.Verified, True)
    End Function

    Private Shared Function LoadState() As LinkState
        Try
            Dim stateFile = Path.Combine(TlsFolder(), StateFileName)
            ' A missing, unreadable or corrupt file gives Nothing, so callers treat it as no link
            ' at all.
            If Not File.Exists(stateFile) Then Return Nothing
            Return JsonConvert.DeserializeObject(Of LinkState)(File.ReadAllText(stateFile), JsonSettings)
        Catch ex As IOException
            Return Nothing
        Catch ex As UnauthorizedAccessException
            Return Nothing
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike LoadState, write errors propagate to the caller.
    ''' </summary>
    Private Shared Sub SaveState(state As LinkState)
        Dim folder = TlsFolder()
        Directory.CreateDirectory(folder)
        WriteText(Path.Combine(folder, StateFileName), JsonConvert.SerializeObject(state, JsonSettings))
    End Sub

    Private Shared Function FromState(state As LinkState) As SilaWebSecureLinkStatus
        ' No state gives an empty LAN status.
        If state Is Nothing Then Return New SilaWebSecureLinkStatus() With {.Kind = "Lan"}
        'اسم مطلوب لم يُسجّل وتصدر شهادته بعد
        If String.IsNullOrWhiteSpace(state.Host) Then Return New SilaWebSecureLinkStatus() With {.Kind = "Lan", .Database = If(state.Database, ""), .PendingReason = If(state.PendingReason, ""), .PendingError = If(state.PendingError, ""), .NextAttemptUtc = state.NextAttemptUtc, .RequestedSlug = If(state.RequestedSlug, "")}
        ' Tunnel fields are filled only for the Lan kind, and a missing kind counts as Lan;
        ' Verified and ConfiguredHost use the same defaults as the checks elsewhere in this class.
        Return New SilaWebSecureLinkStatus() With {
            .Kind = If(String.IsNullOrWhiteSpace(state.Kind), "Lan", state.Kind),
            .Slug = If(state.Slug, ""),
            .Host = state.Host,
            .Url = "https://" & state.Host & "/",
            .TunnelUrl = If(String.Equals(If(state.Kind, "Lan"), "Lan", StringComparison.OrdinalIgnoreCase), TunnelUrlFor(If(state.Database, "")), ""),
            .TunnelPendingHost = If(String.Equals(If(state.Kind, "Lan"), "Lan", StringComparison.OrdinalIgnoreCase), TunnelPendingHostFor(If(state.Database, "")), ""),
            .PrivateIp = If(state.PrivateIp, ""),
            .IssuedUtc = state.IssuedUtc,
            .NotAfterUtc = state.NotAfterUtc,
            .LastRenewalAttemptUtc = state.LastRenewalAttemptUtc,
            .LastRenewalError = If(state.LastRenewalError, ""),
            .Database = If(state.Database, ""),
            .Verified = EffectiveVerified(state),
            .ConfiguredHost = EffectiveConfiguredHost(state),
            .PendingReason = If(state.PendingReason, ""),
            .PendingError = If(state.PendingError, ""),
            .NextAttemptUtc = state.NextAttemptUtc,
            .RequestedSlug = If(state.RequestedSlug, "")
        }
    End Function

    ''' <summary>
    ''' Builds the identity sent to the service. It throws InvalidOperationException when online
    ''' features are unsupported, there is no activation code, the code starts with CLOUD-, the
    ''' fingerprint is empty or no service address is set.
    ''' </summary>
    Private Shared Function LicensedContext() As LinkContext
        If Not SilaCloudRuntime.SupportsOnline Then Throw New InvalidOperationException("الرابط الآمن غير متاح لهذا الإصدار.")
        Dim code = If(GlobalVariables.ActivationKeyCode, "").Trim()
        If code = "" OrElse code.StartsWith("CLOUD-", StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("هذا الجهاز غير مفعّل بكود سيلا. فعّل البرنامج من شاشة التفعيل.")
        Dim fingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint()
        If String.IsNullOrWhiteSpace(fingerprint) Then Throw New InvalidOperationException("تعذر قراءة بصمة الجهاز.")
        'البصمة المعتمدة للجهاز إن وُجدت، وإلا بصمته نفسها
        Dim scopedFingerprint = SilaDeviceIdentity.AcceptedOr(fingerprint.Trim())
        Dim serviceUrl = SilaCloudRuntime.ServiceUrl
        If String.IsNullOrWhiteSpace(serviceUrl) Then Throw New InvalidOperationException("عنوان خادم سيلا غير مضبوط.")
        ' Both the accepted fingerprint and the device's own fingerprint are sent; the session
        ' cache key in SessionToken uses the accepted one.
        Return New LinkContext() With {.ActivationCode = code, .Fingerprint = scopedFingerprint.Trim(), .LegacyFingerprint = fingerprint.Trim(), .DeviceName = Environment.MachineName, .ServiceUrl = serviceUrl}
    End Function

    ''' <summary>
    ''' The handler made here turns off redirects and proxies; a test handler is used as it is.
    ''' </summary>
    Private Shared Function NewClient(serviceUrl As String, Optional timeoutSeconds As Integer = HttpTimeoutSeconds) As HttpClient
        Dim handler As HttpMessageHandler = TestHandler
        If handler Is Nothing Then handler = New HttpClientHandler() With {.AllowAutoRedirect = False, .UseProxy = False}
        ' disposeHandler is True only for the handler made here, so a test handler outlives the
        ' client.
        Dim client As New HttpClient(handler, TestHandler Is Nothing) With {
            .BaseAddress = SilaCloudPolicy.ServiceUri(serviceUrl),
            .Timeout = TimeSpan.FromSeconds(timeoutSeconds)
        }
        client.DefaultRequestHeaders.Add("X-Sila-Product", "Sila")
        Return client
    End Function

    ''' <summary>
    ''' Clears the cached session so the next SessionToken call opens a new one; PostWithSession
    ''' calls this when the server rejects the token.
    ''' </summary>
    Friend Shared Sub ForgetSession()
        SyncLock SessionGate
            _sessionKey = ""
            _sessionToken = ""
            _sessionUntilUtc = DateTime.MinValue
        End SyncLock
    End Sub

    ''' <summary>
    ''' Session cache shared by all callers: the key combines service address, activation code and
    ''' fingerprint, and the token is reused until _sessionUntilUtc.
    ''' </summary>
    Private Shared ReadOnly SessionGate As New Object()
    Private Shared _sessionKey As String = ""
    Private Shared _sessionToken As String = ""
    Private Shared _sessionUntilUtc As DateTime = DateTime.MinValue

    Private Shared Function SessionToken(http As HttpClient, context As LinkContext) As String
        ' Any change of service address, activation code or fingerprint misses the cache and opens
        ' a new session.
        Dim key = context.ServiceUrl & "|" & context.ActivationCode & "|" & context.Fingerprint
        SyncLock SessionGate
            ' The lock is released before the network call, so two callers can each open a
            ' session; the last one stored is kept.
            If _sessionKey = key AndAlso _sessionToken <> "" AndAlso DateTime.UtcNow < _sessionUntilUtc Then Return _sessionToken
        End SyncLock
        ' Sessions are opened on the offsite-backup sessions route, with no bearer token.
        Dim response = PostJson(http, "v1/offsite-backups/sessions", New With {.ActivationCode = context.ActivationCode, .DeviceFingerprint = context.Fingerprint, .LegacyDeviceFingerprint = context.LegacyFingerprint, .DeviceName = context.DeviceName}, Nothing)
        Dim token = Value(response, "sessionToken")
        ' An empty sessionToken is an error; Value matches the property name in any casing.
        If token = "" Then Throw New InvalidOperationException("خادم سيلا لم يفتح جلسة لهذا الجهاز الآن؛ يعيد سيلا المحاولة تلقائيًا.")
        SyncLock SessionGate
            _sessionKey = key
            _sessionToken = token
            _sessionUntilUtc = DateTime.UtcNow.AddMinutes(SessionMinutes)
        End SyncLock
        Return token
    End Function

    ''' <summary>
    ''' Case-insensitive match for the two server codes that mean the session is missing or expired.
    ''' </summary>
    Private Shared Function IsSessionCode(code As String) As Boolean
        Dim value = If(code, "").Trim().ToUpperInvariant()
        Return value = "OFFSITE_SESSION_EXPIRED" OrElse value = "OFFSITE_SESSION_REQUIRED"
    End Function

    ''' <summary>A session that ran out in the middle of a request is renewed once and the request repeated.</summary>
    Private Shared Function PostWithSession(http As HttpClient, context As LinkContext, route As String, body As Object) As JObject
        ' On a session code, or a bare 401 with no server code, the cache is cleared and the
        ' request is repeated once with a fresh session; a second failure propagates.
        Dim token = SessionToken(http, context)
        Try
            Return PostJson(http, route, body, token)
        Catch ex As SilaCloudRequestException When IsSessionCode(ex.ServerCode) OrElse (ex.StatusCode = 401 AndAlso String.IsNullOrEmpty(ex.ServerCode))
            ForgetSession()
            Return PostJson(http, route, body, SessionToken(http, context))
        End Try
    End Function

    Private Shared Function PostJson(http As HttpClient, route As String, body As Object, sessionToken As String) As JObject
        ' The body is serialised with default Json.NET settings; the bearer header is added only
        ' when a token is given, which the session request itself leaves out.
        Using request As New HttpRequestMessage(HttpMethod.Post, route)
            request.Content = New StringContent(JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json")
            If sessionToken IsNot Nothing Then request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", sessionToken)
            Using response = http.SendAsync(request).GetAwaiter().GetResult()
                Dim text = response.Content.ReadAsStringAsync().GetAwaiter().GetResult()
                Dim statusCode = CInt(response.StatusCode)
                ' Any non-2xx status becomes a SilaCloudRequestException carrying the status, the
                ' server code from the body and the Describe text.
                If Not response.IsSuccessStatusCode Then
                    Dim code As String = ServerCode(text)
                    Throw New SilaCloudRequestException(statusCode, Describe(code, statusCode, "", True), code)
                End If
                Try
                    ' A success body that is not a JSON object is reported as an unreadable reply
                    ' rather than as a JsonException.
                    Return JObject.Parse(text)
                Catch ex As JsonException
                    Throw New InvalidOperationException("استجابة خادم سيلا غير مفهومة الآن؛ يعيد سيلا المحاولة تلقائيًا.")
                End Try
            End Using
        End Using
    End Function

    Private Shared Function ServerCode(text As String) As String
        ' Extracts the value of an error or Error field made of 1 to 80 uppercase letters, digits
        ' and underscores; for example, {"error": "WEB_SLUG_TAKEN"} gives WEB_SLUG_TAKEN, while a
        ' lowercase value gives an empty code.
        Dim match = Regex.Match(If(text, ""), """[Ee]rror""\s*:\s*""([A-Z0-9_]{1,80})""")
        Return If(match.Success, match.Groups(1).Value, "")
    End Function

    ''' <summary>
    ''' Case-insensitive property lookup; a missing property or JSON null gives an empty string, and
    ''' any other token gives its ToString text.
    ''' </summary>
    Private Shared Function Value(obj As JObject, name As String) As String
        If obj Is Nothing Then Return ""
        Dim token = obj.GetValue(name, StringComparison.OrdinalIgnoreCase)
        Return If(token Is Nothing OrElse token.Type = JTokenType.Null, "", token.ToString())
    End Function

    Private Shared Function ParseUtc(text As String) As DateTime?
        Dim parsed As DateTime
        ' Text without a zone is taken as UTC and the result is converted to UTC; text that cannot
        ' be parsed gives Nothing.
        Return If(DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, parsed), CType(parsed, DateTime?), Nothing)
    End Function

    ''' <summary>A calm sentence for every known service code; automatic=True tells the user the back-office takes the next step on its own, False hands it to the button again.</summary>
    Friend Shared Function Describe(code As String, status As Integer, fallback As String, Optional automatic As Boolean = True) As String
        Dim nextStep = If(automatic, "يعيد سيلا المحاولة تلقائيًا", "اضغط «تشغيل سيلا ويب» بعد قليل")
        ' Known codes win over the status: WEB_SLUG_TAKEN with status 409 still gives the
        ' taken-name text. Otherwise, 429, 401/403 and 5xx have fixed texts, then the fallback is
        ' used, then a generic network sentence.
        Select Case If(code, "").Trim().ToUpperInvariant()
            Case "WEB_SLUG_INVALID" : Return "اسم الرابط غير صالح. استعمل حروفًا لاتينية صغيرة وأرقامًا وشرطة في الوسط فقط، من 3 إلى 30 رمزًا."
            Case "WEB_SLUG_TAKEN" : Return "هذا الاسم مستخدم لشركة أخرى؛ اكتب اسمًا آخر في «خيارات متقدمة» ← «اسم الرابط» ثم اضغط «تغيير الاسم»."
            Case "WEB_SLUG_ALREADY_SET" : Return "لهذه الشركة رابط باسم آخر من قبل. تغيير الاسم يتم عبر دعم سيلا."
            Case "WEB_CONTRACT_NOT_INSTALLED" : Return "قاعدة البيانات غير مجهزة لسيلا ويب بعد. اضغط «تشغيل سيلا ويب» ليجهزها سيلا."
            Case "WEB_NOT_PROVISIONED" : Return "لم يُفعّل سيلا ويب لهذه الشركة بعد. اضغط «تشغيل سيلا ويب»."
            Case "WEB_PRIVATE_IP_REQUIRED" : Return "لم يُعثر على عنوان شبكة داخلية لهذا الجهاز. صِل الجهاز الرئيسي بشبكة الشركة؛ " & nextStep & "."
            Case "WEB_NAME_NOT_OWNED" : Return "هذا الاسم مسجّل لعميل آخر؛ اكتب اسمًا آخر في «خيارات متقدمة» ← «اسم الرابط» ثم اضغط «تغيير الاسم»."
            Case "WEB_CSR_MISMATCH" : Return "تعذر إصدار الشهادة لهذا الاسم الآن؛ " & nextStep & "، وإن تكرر فتواصل مع دعم سيلا."
            Case "WEB_CERT_RATE_LIMIT" : Return "جهة الإصدار حدّت عدد الشهادات لهذا الاسم اليوم. رابط الشبكة الداخلية يعمل الآن، ويعيد سيلا المحاولة تلقائيًا بعد يوم."
            Case "WEB_ACME_FAILED" : Return "تعذر إصدار الشهادة من جهة الإصدار الآن؛ " & nextStep & " بعد ساعة."
            Case "WEB_REGISTRATION_FAILED" : Return "تعذر تسجيل الشركة في سيلا ويب على الخادم الآن؛ " & nextStep & "، وإن تكرر فتواصل مع دعم سيلا."
            Case "WEB_TUNNEL_UNAVAILABLE" : Return "خدمة الرابط الموحد غير مفعلة على سحابة سيلا بعد؛ رابط الشبكة الداخلية يعمل الآن، ويعيد سيلا المحاولة تلقائيًا."
            Case "WEB_DNS_REBIND" : Return DnsWarningText()
            Case "WEB_TLS_NOT_READY" : Return "صدرت الشهادة وأُعدّ الخادم، لكن الرابط الآمن لم يستجب بعد. رابط الشبكة الداخلية (http) يعمل الآن، ويتحقق سيلا من الرابط الآمن تلقائيًا كل ساعة."
            Case "DEVICE_REQUIRED", "DEVICE_UNAVAILABLE" : Return "هذا الجهاز غير مرتبط بحساب سيلا السحابي. افتح شاشة الاتصال واربطه من جديد."
            Case "OFFSITE_SESSION_REQUIRED", "OFFSITE_SESSION_EXPIRED" : Return "انتهت جلسة هذا الجهاز مع خادم سيلا؛ يفتح سيلا جلسة جديدة تلقائيًا."
            Case "OFFSITE_ACTIVATION_REJECTED" : Return "خادم سيلا لم يقبل كود التفعيل أو بصمة هذا الجهاز. تواصل مع دعم سيلا وأعطهم رمز الدعم: OFFSITE_ACTIVATION_REJECTED."
        End Select
        If status = 429 Then Return "خادم سيلا يحدّ عدد الطلبات من هذا الجهاز لمدة ربع ساعة. " & If(automatic, "سيعيد سيلا المحاولة تلقائيًا؛ لا حاجة لأي ضغطة.", "اضغط «تشغيل سيلا ويب» بعد ربع ساعة.")
        ' 401 and 403 show a support code built from the status and the sanitised server code.
        If status = 401 OrElse status = 403 Then Return "رفض خادم سيلا الطلب (رمز الدعم: " & SupportCode(code, status) & "). تواصل مع دعم سيلا بهذا الرمز."
        If status >= 500 Then Return "خدمة سيلا غير متاحة الآن؛ " & If(automatic, "يعيد سيلا المحاولة تلقائيًا كل ساعة.", "اضغط «تشغيل سيلا ويب» بعد قليل.")
        ' PostJson passes an empty fallback, so its unknown 4xx replies end in the generic
        ' sentence.
        If Not String.IsNullOrWhiteSpace(fallback) Then Return fallback
        Return "تعذر تنفيذ الطلب على خادم سيلا (الإنترنت)؛ " & nextStep & "."
    End Function

    ''' <summary>
    ''' For example, status 403 with code "web-x!" is uppercased to "WEB-X!", stripped to "WEBX" and
    ''' returned as "403-WEBX"; with no code it is just "403".
    ''' </summary>
    Private Shared Function SupportCode(serverCodeText As String, status As Integer) As String
        Dim code = Regex.Replace(If(serverCodeText, "").ToUpperInvariant(), "[^A-Z0-9_]", "")
        Return status.ToString(CultureInfo.InvariantCulture) & If(code.Length > 0, "-" & code, "")
    End Function

    ''' <summary>
    ''' The exception types the catch filters in this class treat as ordinary failures; any other
    ''' type propagates.
    ''' </summary>
    Private Shared Function IsExpected(ex As Exception) As Boolean
        Return TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is Net.Http.HttpRequestException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is System.Security.Cryptography.CryptographicException OrElse TypeOf ex Is ComponentModel.Win32Exception
    End Function

    Private Shared Function Friendly(ex As Exception, Optional automatic As Boolean = True) As String
        ' ArgumentException and service errors already carry user-facing text.
        If TypeOf ex Is ArgumentException OrElse TypeOf ex Is SilaCloudRequestException Then Return ex.Message
        If TypeOf ex Is Net.Http.HttpRequestException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is WebException Then
            ' The innermost exception is logged with its type and message and decides the cause:
            ' an authentication exception or SSL/TLS in its message points to certificate trust,
            ' OperationCanceledException to a timeout, and anything else to reachability.
            Dim root = ex
            While root.InnerException IsNot Nothing
                root = root.InnerException
            End While
            VelratoWebEvents.Add("تفصيل الاتصال بخادم سيلا: " & root.GetType().Name & " — " & root.Message)
            Dim cause = If(TypeOf root Is System.Security.Authentication.AuthenticationException OrElse root.Message.IndexOf("SSL", StringComparison.OrdinalIgnoreCase) >= 0 OrElse root.Message.IndexOf("TLS", StringComparison.OrdinalIgnoreCase) >= 0, "رفض ويندوز شهادة خادم سيلا على هذا الجهاز", If(TypeOf ex Is OperationCanceledException, "انتهت مهلة انتظار رد خادم سيلا", "تعذر الوصول إلى خادم سيلا من هذا الجهاز"))
            Return cause & " (" & root.GetType().Name & ")؛ التفصيل في «آخر الأحداث»، و" & If(automatic, "يعيد سيلا المحاولة تلقائيًا كل ساعة.", "اضغط «تشغيل سيلا ويب» بعد قليل.")
        End If
        ' All file errors map to the certificate-folder message.
        If TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException Then Return "تعذر الكتابة في مجلد الشهادات (ProgramData\SilaWeb\tls). اضغط «خادم سيلا ويب» في «الجهاز الرئيسي | خدمات سيلا» ليعيد تثبيته."
        If TypeOf ex Is System.Security.Cryptography.CryptographicException Then Return "تعذر إنشاء مفتاح الشهادة على هذا الجهاز."
        If TypeOf ex Is InvalidOperationException Then Return ex.Message
        Return "تعذر إكمال العملية (" & ex.GetType().Name & ")."
    End Function

    ''' <summary>Runs the server's configure script for the host: directly when already elevated, otherwise through an elevated start.</summary>
    Private Shared Function RunConfigure(script As String, host As String) As SilaWebProvisionResult
        ' The script and host are quoted through SilaWebLocalServer.Quote, and the execution
        ' policy is bypassed for this one run only.
        Dim arguments = "-NoProfile -ExecutionPolicy Bypass -File " & SilaWebLocalServer.Quote(script) & " -Host " & SilaWebLocalServer.Quote(host)
        ' When already elevated, the script runs hidden with its output captured, and success
        ' needs both exit code 0 and the ready line.
        If SilaWebLocalServer.IsElevated() Then
            Using proc = Process.Start(New ProcessStartInfo(SilaWebLocalServer.PowerShellPath(), arguments) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Encoding.UTF8, .StandardErrorEncoding = Encoding.UTF8})
                Dim output = proc.StandardOutput.ReadToEndAsync()
                ' Standard error is drained asynchronously so a full pipe cannot block the script;
                ' its text is not used.
                proc.StandardError.ReadToEndAsync()
                ' On timeout this returns before ExitCode is read, since the process has not
                ' exited.
                If Not proc.WaitForExit(ConfigureWaitMilliseconds) Then Return ConfigureTimedOut()
                ' The second WaitForExit, with no timeout, lets the redirected output finish
                ' reading before output.Result is used.
                proc.WaitForExit()
                Dim ready = Regex.IsMatch(output.Result, "^\s*" & ReadyLine & "\s*$", RegexOptions.Multiline)
                Return FinishConfigure(proc.ExitCode = 0 AndAlso ready)
            End Using
        End If
        ' Otherwise the script is started elevated, where its output cannot be read, so the exit
        ' code alone decides.
        Using proc = SilaWebLocalServer.StartElevated(SilaWebLocalServer.ElevatedStartInfo(SilaWebLocalServer.PowerShellPath(), arguments))
            If Not proc.WaitForExit(ConfigureWaitMilliseconds) Then Return ConfigureTimedOut()
            Return FinishConfigure(proc.ExitCode = 0)
        End Using
    End Function

    Private Shared Function FinishConfigure(ok As Boolean) As SilaWebProvisionResult
        If ok Then Return New SilaWebProvisionResult(True, "")
        Return New SilaWebProvisionResult(False, "صدرت الشهادة لكن لم يكتمل إعداد الرابط الآمن على الخادم. تأكد أن الخادم يعمل ثم اضغط «تشغيل سيلا ويب»، أو راجع سجلات الخادم في ProgramData\SilaWeb\logs.")
    End Function

    Private Shared Function ConfigureTimedOut() As SilaWebProvisionResult
        Return New SilaWebProvisionResult(False, "استغرق إعداد الرابط الآمن أكثر من دقيقتين. يتحقق سيلا من الرابط تلقائيًا؛ وإن لم يعمل فاضغط «تشغيل سيلا ويب».")
    End Function

    ''' <summary>
    ''' Runs the server's reload script without elevation and reports whether it exited with 0
    ''' within one minute; a missing install or script, a timeout or a start failure gives False.
    ''' </summary>
    Private Shared Function Reload() As Boolean
        Try
            Dim install = SilaWebLocalServer.Locate()
            If install Is Nothing Then Return False
            Dim script = Path.Combine(install.InstallDir, ReloadScript)
            If Not File.Exists(script) Then Return False
            Using proc = Process.Start(New ProcessStartInfo(SilaWebLocalServer.PowerShellPath(), "-NoProfile -ExecutionPolicy Bypass -File " & SilaWebLocalServer.Quote(script)) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True, .RedirectStandardError = True})
                proc.StandardOutput.ReadToEndAsync()
                proc.StandardError.ReadToEndAsync()
                If Not proc.WaitForExit(ReloadWaitMilliseconds) Then Return False
                proc.WaitForExit()
                Return proc.ExitCode = 0
            End Using
        Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IOException
            Return False
        End Try
    End Function

    Private Shared Function DnsAnswersPrivate(host As String, privateIp As String) As Boolean
        Try
            ' Compares the text of each resolved address with the stored private IP; resolution
            ' failures count as no answer.
            Return Net.Dns.GetHostAddresses(host).Any(Function(address) address.ToString() = privateIp)
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>Warning shown when the router's rebind protection keeps the name from resolving to the private address.</summary>
    Friend Shared Function DnsWarningText() As String
        Return "الراوتر يمنع أسماء الشبكة الداخلية، فقد لا يفتح الرابط الآمن على الهواتف داخل الشركة. رابط الشبكة الداخلية (http) يعمل الآن ورمزه ظاهر. الحل الدائم: فعّل في إعدادات الراوتر السماح بالإجابات الخاصة (Rebind protection) للنطاق link-service.example، ويتحقق سيلا تلقائيًا كل ساعة."
    End Function

    Public Shared Function IsHealthy(url As String) As Boolean
        Try
            Dim request = CType(WebRequest.Create(url.TrimEnd("/"c) & "/api/v1/health/"), HttpWebRequest)
            request.Method = "GET"
            request.Timeout = 20000
            request.ReadWriteTimeout = 20000
            request.AllowAutoRedirect = False
            request.Proxy = Nothing
            Using response = CType(request.GetResponse(), HttpWebResponse)
                If response.StatusCode = Net.HttpStatusCode.OK Then
                    Using reader As New IO.StreamReader(response.GetResponseStream(), Encoding.UTF8)
                        Dim buffer As Char() = New Char(4095) {}
                        Dim count As Integer = reader.ReadBlock(buffer, 0, buffer.Length)
                        If Regex.IsMatch(New String(buffer, 0, count), """ok""\s*:\s*true") Then Return True
                    End Using
                End If
            End Using
        Catch ex As WebException
            ' Closing the error response releases its connection.
            If ex.Response IsNot Nothing Then ex.Response.Close()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is NotSupportedException
        End Try
        Return False
    End Function

    Private Shared Function IsPrivateIp(text As String) As Boolean
        Dim address As IPAddress = Nothing
        ' Only IPv4 addresses that SilaWebLocalServer.IsPrivate accepts count; null, or text that
        ' is not an address, gives False.
        Return IPAddress.TryParse(If(text, ""), address) AndAlso address.AddressFamily = AddressFamily.InterNetwork AndAlso SilaWebLocalServer.IsPrivate(address)
    End Function

    ''' <summary>
    ''' On-disk shape of secure-link.json. ConfiguredHost has no default, so a file without it reads
    ''' back as null and the host counts as configured; Verified is nullable for the same kind of
    ''' default.
    ''' </summary>
    Private NotInheritable Class LinkState
        <JsonProperty("kind")> Public Property Kind As String = "Lan"
        <JsonProperty("slug")> Public Property Slug As String = ""
        <JsonProperty("host")> Public Property Host As String = ""
        <JsonProperty("privateIp")> Public Property PrivateIp As String = ""
        <JsonProperty("notAfterUtc")> Public Property NotAfterUtc As DateTime?
        <JsonProperty("issuedUtc")> Public Property IssuedUtc As DateTime?
        <JsonProperty("lastRenewalAttemptUtc")> Public Property LastRenewalAttemptUtc As DateTime?
        <JsonProperty("lastRenewalError")> Public Property LastRenewalError As String = ""
        <JsonProperty("database")> Public Property Database As String = ""
        <JsonProperty("verified")> Public Property Verified As Boolean?
        <JsonProperty("configuredHost")> Public Property ConfiguredHost As String
        <JsonProperty("pendingReason")> Public Property PendingReason As String = ""
        <JsonProperty("pendingError")> Public Property PendingError As String = ""
        <JsonProperty("nextAttemptUtc")> Public Property NextAttemptUtc As DateTime?
        <JsonProperty("requestedSlug")> Public Property RequestedSlug As String = ""
    End Class

    ''' <summary>
    ''' Per-call identity for the service, built fresh each time by LicensedContext.
    ''' </summary>
    Private NotInheritable Class LinkContext
        Public Property ActivationCode As String
        Public Property Fingerprint As String
        ''' <summary>بصمة هذا الجهاز نفسه، تُرسل مع البصمة المعتمدة.</summary>
        Public Property LegacyFingerprint As String
        Public Property DeviceName As String
        Public Property ServiceUrl As String
    End Class

    ''' <summary>
    ''' Shape of the reply from the cloud company web route.
    ''' </summary>
    Private NotInheritable Class OnlineName
        Public Property Kind As String
        Public Property Slug As String
        Public Property Host As String
        Public Property Url As String
    End Class

    ''' <summary>The unified tunnel name and the temporary file holding its token, ready for the configure step.</summary>
    Friend NotInheritable Class SilaWebTunnelPrepared
        Public Property Host As String = ""
        Public Property Url As String = ""
        Public Property TokenFile As String = ""
    End Class

    ''' <summary>
    ''' On-disk shape of tunnel.json. Unlike LinkState, a missing or null ConfiguredHost is read as
    ''' empty, which means not configured.
    ''' </summary>
    Private NotInheritable Class TunnelState
        <JsonProperty("slug")> Public Property Slug As String = ""
        <JsonProperty("host")> Public Property Host As String = ""
        <JsonProperty("tunnelId")> Public Property TunnelId As String = ""
        <JsonProperty("database")> Public Property Database As String = ""
        <JsonProperty("configuredHost")> Public Property ConfiguredHost As String = ""
        <JsonProperty("lastAttemptUtc")> Public Property LastAttemptUtc As DateTime?
        <JsonProperty("lastCheckUtc")> Public Property LastCheckUtc As DateTime?
        ''' <summary>
        ''' Healthy stays null until VerifyTunnel has run, and RequestTunnel resets it to null when
        ''' the host changes.
        ''' </summary>
        <JsonProperty("healthy")> Public Property Healthy As Boolean?
        <JsonProperty("lastError")> Public Property LastError As String = ""
    End Class

#Region "Tunnel: سيلا ويب الموحد — اسم واحد داخل الشركة وخارجها، والنفق في خادم سيلا"
    'النفق الموحد: اسم الشركة يصل عبر Cloudflare إلى خادم سيلا ويب على الجهاز الرئيسي، فيعمل الرابط نفسه داخل الشركة وخارجها.
    'يضبطه سكربت Configure-SilaWebTunnel.ps1 بصلاحية المسؤول، ثم تتابعه الصيانة الهادئة
    Public Const TunnelStateFileName As String = "tunnel.json"
    Public Const TunnelConfigureScript As String = "tools\Configure-SilaWebTunnel.ps1"
    ''' <summary>
    ''' Ready line the tunnel script prints when it runs directly elevated.
    ''' </summary>
    Public Const TunnelReadyLine As String = "SILA_WEB_TUNNEL_READY"
    ''' <summary>
    ''' Timeout for the tunnel request; TunnelRetryHours spaces out background attempts while no
    ''' tunnel host is known.
    ''' </summary>
    Public Const TunnelTimeoutSeconds As Integer = 45
    Public Const TunnelVerifySeconds As Integer = 60
    Private Const TunnelRetryHours As Integer = 24
    Private Const TunnelConfigureWaitMilliseconds As Integer = 120000

    'يطلب من خادم سيلا اسم الرابط الموحد ورمزه
    Private Shared Function RequestTunnel(connectionString As String) As SilaWebTunnelPrepared
        Dim state = LoadState()
        ' Needs a registered slug and host; an empty connection string skips the main-device and
        ' company checks.
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Slug) OrElse String.IsNullOrWhiteSpace(state.Host) Then Return Nothing
        If Not String.IsNullOrWhiteSpace(connectionString) AndAlso SilaWebMainDeviceGate.Refusal(connectionString) <> "" Then Return Nothing
        If Not String.IsNullOrWhiteSpace(connectionString) AndAlso Not BelongsTo(state, connectionString) Then Return Nothing
        Dim tunnel = If(LoadTunnel(), New TunnelState())
        ' previousHost shows whether the service handed out a different host.
        Dim previousHost = If(tunnel.Host, "")
        Try
            Dim context = LicensedContext()
            Using http = NewClient(context.ServiceUrl, TunnelTimeoutSeconds)
                Dim result = PostWithSession(http, context, "v1/web/lan/tunnels", New With {.Slug = state.Slug})
                Dim host As String = Value(result, "Host").Trim()
                Dim url As String = Value(result, "Url").Trim()
                Dim token As String = Value(result, "Token").Trim()
                ' A reply without a host or a token is treated as unavailable through the catch
                ' below.
                If host = "" OrElse token = "" Then Throw New InvalidOperationException("no tunnel")
                tunnel.Slug = state.Slug
                tunnel.Host = host
                tunnel.TunnelId = Value(result, "TunnelId").Trim()
                tunnel.Database = If(state.Database, "")
                ' A new host, or a configured host that differs from it, clears configuration and
                ' health so the configure step and the check run again; the single-line If applies
                ' all three assignments.
                If Not String.Equals(previousHost, host, StringComparison.OrdinalIgnoreCase) OrElse (EffectiveTunnelConfiguredHost(tunnel) <> "" AndAlso Not String.Equals(EffectiveTunnelConfiguredHost(tunnel), host, StringComparison.OrdinalIgnoreCase)) Then tunnel.ConfiguredHost = "" : tunnel.Healthy = Nothing : tunnel.LastCheckUtc = Nothing
                ' The attempt time is stamped on success too, which throttles the next background
                ' request.
                tunnel.LastAttemptUtc = DateTime.UtcNow
                tunnel.LastError = ""
                ' The state is saved before the token file is written, so a write failure still
                ' leaves the new host recorded.
                SaveTunnel(tunnel)
                ' The token goes to a uniquely named temp file through WritePrivateFile and is
                ' never stored in tunnel.json.
                Dim tokenFile = Path.Combine(Path.GetTempPath(), "silaweb-tunnel-" & Guid.NewGuid().ToString("N") & ".tmp")
                SilaWebLocalServer.WritePrivateFile(tokenFile, token)
                Return New SilaWebTunnelPrepared() With {.Host = host, .Url = If(url = "", "https://" & host & "/", url), .TokenFile = tokenFile}
            End Using
        Catch ex As SilaCloudRequestException
            ' Service errors keep their described text as LastError; other failures record the
            ' WEB_TUNNEL_UNAVAILABLE text.
            Return TunnelAttemptFailed(tunnel, Describe(ex.ServerCode, ex.StatusCode, "", automatic:=True))
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is Net.Http.HttpRequestException OrElse TypeOf ex Is TaskCanceledException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return TunnelAttemptFailed(tunnel, Describe("WEB_TUNNEL_UNAVAILABLE", 0, "", automatic:=True))
        End Try
    End Function

    Private Shared Function TunnelAttemptFailed(tunnel As TunnelState, message As String) As SilaWebTunnelPrepared
        ' Stamping LastAttemptUtc here throttles retries: one hour in KickTunnelUpkeep, and 24
        ' hours in UpkeepTunnel when no host is known.
        tunnel.LastAttemptUtc = DateTime.UtcNow
        tunnel.LastError = message
        Try
            SaveTunnel(tunnel)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Friend Shared Function PrepareTunnelForOneClick() As SilaWebTunnelPrepared
        Try
            ' Passes an empty connection string, so the main-device and company checks are
            ' skipped; any exception gives Nothing.
            Return RequestTunnel("")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'يجهّز النفق عند تسجيل الاسم أو تغييره
    Friend Shared Function PrepareTunnelForRename(connectionString As String) As SilaWebTunnelPrepared
        Try
            If IsCloudCompany() Then Return Nothing
            Return RequestTunnel(connectionString)
        Catch ex As Exception When IsExpected(ex)
            Return Nothing
        End Try
    End Function

    'اسم الرابط الموحد الذي جُهّز ولم يُضبط على الخادم بعد
    Friend Shared Function TunnelPendingHostFor(database As String) As String
        ' Returns the prepared host that is not yet configured, when it belongs to this database
        ' or the state has no database; otherwise returns empty.
        Dim state = LoadTunnel()
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return ""
        If Not String.IsNullOrWhiteSpace(state.Database) AndAlso Not String.Equals(state.Database, If(database, ""), StringComparison.OrdinalIgnoreCase) Then Return ""
        If String.Equals(EffectiveTunnelConfiguredHost(state), state.Host, StringComparison.OrdinalIgnoreCase) Then Return ""
        Return state.Host
    End Function

    'يحرّك النفق الموحد إن لم يعمل بعد: بصلاحية المسؤول يضبطه ويتحقق منه، ومن دونها يجهّزه ويطلب الخطوة من المستخدم. يُرجع خبرًا واحدًا أو نصًا فارغًا
    Friend Shared Function KickTunnelUpkeep(companyConnectionString As String) As String
        Dim notice As String = ""
        Try
            If IsCloudCompany() Then Return ""
            Dim state = LoadState()
            If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return ""
            If Not BelongsTo(state, companyConnectionString) Then Return ""
            If SilaWebMainDeviceGate.Refusal(companyConnectionString) <> "" Then Return ""
            ' A tunnel already configured and checked as working for this database needs nothing.
            If TunnelUrlFor(If(state.Database, "")) <> "" Then Return ""
            Dim tunnel = LoadTunnel()
            ' tunnelHealthy only means that a host is recorded; health is not checked here.
            Dim tunnelHealthy = tunnel IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(tunnel.Host)
            Dim elevated = SilaWebLocalServer.IsElevated()
            If tunnelHealthy AndAlso String.Equals(EffectiveTunnelConfiguredHost(tunnel), tunnel.Host, StringComparison.OrdinalIgnoreCase) Then
                ' Configured but not yet shown as working: only an elevated process checks it
                ' again.
                If elevated Then VerifyTunnel(TimeSpan.FromSeconds(25), Nothing, Threading.CancellationToken.None)
                Return ""
            End If
            If Not elevated Then
                ' Without elevation, a prepared but unconfigured host is left for the user, and a
                ' new request waits an hour after the last attempt.
                If tunnelHealthy Then Return ""
                If tunnel IsNot Nothing AndAlso tunnel.LastAttemptUtc IsNot Nothing AndAlso DateTime.UtcNow - tunnel.LastAttemptUtc.Value < TimeSpan.FromHours(1) Then Return ""
                Dim setup = RequestTunnel(companyConnectionString)
                If setup Is Nothing Then Return ""
                ' The token file cannot be used without elevation, so it is deleted at once and
                ' the user finishes the step later.
                DiscardTunnelTokenFile(setup.TokenFile)
                notice = "الرابط الموحد جاهز للتفعيل (" & setup.Host & "): اضغط «إكمال الرابط الموحد» ووافق على طلب ويندوز مرة واحدة."
            Else
                Dim setup = RequestTunnel(companyConnectionString)
                If setup Is Nothing Then Return ""
                ' ConfigureTunnelNow deletes the token file itself; verification follows only on
                ' success.
                Dim done = ConfigureTunnelNow(setup)
                If done.Ok Then VerifyTunnel(TimeSpan.FromSeconds(25), Nothing, Threading.CancellationToken.None)
                notice = done.Message
            End If
        Catch ex As Exception When IsExpected(ex)
            ' Expected errors stay silent; only a non-empty notice is logged.
            Return ""
        End Try
        If notice <> "" Then VelratoWebEvents.Add(notice)
        Return notice
    End Function

    ''' <summary>
    ''' Without elevation, preparing the tunnel counts as success and the token file is discarded;
    ''' with elevation, the script runs now and no verification follows.
    ''' </summary>
    Friend Shared Function ProvisionTunnel(connectionString As String) As SilaWebProvisionResult
        Try
            Dim prepared = RequestTunnel(connectionString)
            If prepared Is Nothing Then Return New SilaWebProvisionResult(False, Describe("WEB_TUNNEL_UNAVAILABLE", 0, "", automatic:=True))
            If Not SilaWebLocalServer.IsElevated() Then
                DiscardTunnelTokenFile(prepared.TokenFile)
                VelratoWebEvents.Add("جهّز سيلا رابط الشركة الموحد داخلها وخارجها: " & prepared.Host & "؛ يُكمل بزر «الرابط الموحد» في «خيارات متقدمة».")
                Return New SilaWebProvisionResult(True, "جهّز سيلا الرابط الموحد داخل الشركة وخارجها (" & prepared.Host & ")؛ يُكمل بزر «الرابط الموحد» في «خيارات متقدمة».")
            End If
            Return ConfigureTunnelNow(prepared)
        Catch ex As Exception When IsExpected(ex)
            Return New SilaWebProvisionResult(False, Friendly(ex, automatic:=True))
        End Try
    End Function

    'زر «الرابط الموحد» في «خيارات متقدمة»
    Friend Shared Function ProvisionTunnelManual(connectionString As String) As SilaWebProvisionResult
        Try
            If IsCloudCompany() Then Return New SilaWebProvisionResult(False, "الشركة على سحابة سيلا؛ رابطها من خادم سيلا ويب لا من هذا الجهاز.")
            Dim state = LoadState()
            If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return New SilaWebProvisionResult(False, "لا يوجد رابط آمن مسجل باسم هذه الشركة بعد؛ اضغط «تشغيل سيلا ويب» أولًا.")
            If Not BelongsTo(state, connectionString) Then Return New SilaWebProvisionResult(False, "الرابط الآمن على هذا الجهاز لشركة أخرى؛ فعّل الرابط الموحد من تلك الشركة.")
            Dim refusal = SilaWebMainDeviceGate.Refusal(connectionString)
            If refusal <> "" Then Return New SilaWebProvisionResult(False, refusal)
            ' A tunnel already working for this database is reported without contacting the
            ' service.
            Dim live = TunnelUrlFor(If(state.Database, ""))
            If live <> "" Then Return New SilaWebProvisionResult(True, "رابط سيلا ويب يعمل داخل الشركة وخارجها: " & live)
            Dim prepared = RequestTunnel(connectionString)
            If prepared Is Nothing Then
                Dim tunnelState = LoadTunnel()
                ' When one exists, the last saved error explains a failed request better than the
                ' generic text.
                Dim detail = If(tunnelState IsNot Nothing AndAlso tunnelState.LastError <> "", tunnelState.LastError, Describe("WEB_TUNNEL_UNAVAILABLE", 0, "", automatic:=True))
                Return New SilaWebProvisionResult(False, detail, "WEB_TUNNEL_UNAVAILABLE")
            End If
            Dim done = ConfigureTunnelNow(prepared)
            If Not done.Ok Then Return done
            ' One minute of checks through the public route; a tunnel that is configured but not
            ' answering is still reported as success, with a waiting message.
            Dim ready = VerifyTunnel(TimeSpan.FromSeconds(60), Nothing, Threading.CancellationToken.None)
            If ready Then Return New SilaWebProvisionResult(True, "رابط سيلا ويب يعمل داخل الشركة وخارجها: " & SilaWebAppUrl.ForUser(prepared.Url))
            Return New SilaWebProvisionResult(True, "فُعّل الرابط الموحد على الخادم (" & SilaWebAppUrl.ForUser(prepared.Url) & ") ولم يستجب عبر الإنترنت بعد؛ يتحقق سيلا من صحته خلال دقيقة ثم كل ساعة، وإن لم يعمل فاضغط «الرابط الموحد» من جديد.")
        Catch ex As Exception When IsExpected(ex)
            Return New SilaWebProvisionResult(False, Friendly(ex, automatic:=True))
        End Try
    End Function

    ''' <summary>
    ''' Locates the install, runs the tunnel script and records the host on success. The token file
    ''' is deleted in Finally on every path, so the script must read it during its run.
    ''' </summary>
    Private Shared Function ConfigureTunnelNow(prepared As SilaWebTunnelPrepared) As SilaWebProvisionResult
        Try
            Dim install = SilaWebLocalServer.Locate()
            If install Is Nothing Then Return New SilaWebProvisionResult(False, "خادم سيلا ويب غير مثبت على هذا الجهاز.")
            Dim script = Path.Combine(install.InstallDir, TunnelConfigureScript)
            If Not File.Exists(script) Then Return New SilaWebProvisionResult(False, "هذا الإصدار من خادم سيلا ويب لا يدعم الرابط الموحد؛ حدّثه بضغط «تشغيل سيلا ويب».")
            If RunTunnelConfigure(script, prepared) Then
                MarkTunnelConfigured(prepared.Host)
                Return New SilaWebProvisionResult(True, "فُعّل رابط سيلا ويب الموحد داخل الشركة وخارجها: " & SilaWebAppUrl.ForUser(prepared.Url))
            End If
            Return New SilaWebProvisionResult(False, "لم يكتمل تفعيل الرابط الموحد على الخادم. راجع سجلات الخادم في ProgramData\SilaWeb\logs ثم اضغط «الرابط الموحد» من جديد.")
        Finally
            DiscardTunnelTokenFile(prepared.TokenFile)
        End Try
    End Function

    ''' <summary>
    ''' Same two paths as RunConfigure: direct runs need exit 0 plus the ready line, elevated starts
    ''' need only exit 0, and both wait up to two minutes.
    ''' </summary>
    Private Shared Function RunTunnelConfigure(script As String, prepared As SilaWebTunnelPrepared) As Boolean
        Dim arguments = "-NoProfile -ExecutionPolicy Bypass -File " & SilaWebLocalServer.Quote(script) & " -Host " & SilaWebLocalServer.Quote(prepared.Host) & " -TokenFile " & SilaWebLocalServer.Quote(prepared.TokenFile)
        If SilaWebLocalServer.IsElevated() Then
            Using proc = Process.Start(New ProcessStartInfo(SilaWebLocalServer.PowerShellPath(), arguments) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Encoding.UTF8, .StandardErrorEncoding = Encoding.UTF8})
                Dim output = proc.StandardOutput.ReadToEndAsync()
                proc.StandardError.ReadToEndAsync()
                If Not proc.WaitForExit(ConfigureWaitMilliseconds) Then Return False
                proc.WaitForExit()
                Return proc.ExitCode = 0 AndAlso Regex.IsMatch(output.Result, "^\s*" & TunnelReadyLine & "\s*$", RegexOptions.Multiline)
            End Using
        End If
        Using proc = SilaWebLocalServer.StartElevated(SilaWebLocalServer.ElevatedStartInfo(SilaWebLocalServer.PowerShellPath(), arguments))
            If Not proc.WaitForExit(ConfigureWaitMilliseconds) Then Return False
            Return proc.ExitCode = 0
        End Using
    End Function

    Friend Shared Sub MarkTunnelConfigured(host As String)
        Dim state = LoadTunnel()
        ' Records the configured host only if it still matches the saved tunnel host, and clears
        ' the last error; save failures are ignored.
        If state Is Nothing OrElse Not String.Equals(state.Host, host, StringComparison.OrdinalIgnoreCase) Then Return
        state.ConfiguredHost = host
        state.LastError = ""
        Try
            SaveTunnel(state)
        Catch ex As Exception
        End Try
    End Sub

    Friend Shared Sub DiscardTunnelTokenFile(tokenFile As String)
        ' Empty or blank paths are ignored.
        If Not String.IsNullOrWhiteSpace(tokenFile) Then SilaWebLocalServer.DeletePrivateFile(tokenFile)
    End Sub

    'يتحقق من الرابط الموحد من الإنترنت عبر Cloudflare؛ نجاحه يعني أنه يعمل داخل الشركة وخارجها
    Friend Shared Function VerifyTunnel(budget As TimeSpan, progress As Action(Of Integer), token As Threading.CancellationToken) As Boolean
        Dim state = LoadTunnel()
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return False
        ' Polls the public health check until it passes or the budget ends.
        Dim alive = WaitFor(Function() IsHealthyThroughCloudflare(state.Host), DateTime.UtcNow.Add(budget), progress, token)
        Try
            ' The latest file is read again before writing, falling back to the copy read earlier,
            ' so changes made during the wait survive.
            state = If(LoadTunnel(), state)
            state.Healthy = alive
            state.LastCheckUtc = DateTime.UtcNow
            ' LastError is cleared only on success; a failed check keeps the previous error.
            If alive Then state.LastError = ""
            SaveTunnel(state)
        Catch ex As Exception
        End Try
        If alive Then VelratoWebEvents.Add("الرابط الموحد يعمل داخل الشركة وخارجها: https://" & state.Host & "/")
        Return alive
    End Function

    Private Shared Function IsHealthyThroughCloudflare(host As String) As Boolean
        Try
            ' Every resolved address must be public: a loopback or private IPv4 answer fails the
            ' check, so a name answering with a local address does not count as reachable from the
            ' internet.
            Dim addresses = Net.Dns.GetHostAddresses(host)
            If addresses.Length = 0 Then Return False
            For Each address In addresses
                If IPAddress.IsLoopback(address) OrElse IsPrivateIp(address.ToString()) Then Return False
            Next
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ArgumentException
            Return False
        End Try
        Try
            Dim request = CType(WebRequest.Create("https://" & host & "/api/v1/health/"), HttpWebRequest)
            request.Method = "GET"
            request.Timeout = 20000
            request.ReadWriteTimeout = 20000
            request.AllowAutoRedirect = False
            request.Proxy = Nothing
            Using response = CType(request.GetResponse(), HttpWebResponse)
                ' Besides status 200, the response must carry a non-empty CF-RAY header and the
                ' same "ok": true body that IsHealthy looks for.
                If response.StatusCode = Net.HttpStatusCode.OK AndAlso Not String.IsNullOrEmpty(response.Headers("CF-RAY")) Then
                    Using reader As New IO.StreamReader(response.GetResponseStream(), Encoding.UTF8)
                        Dim buffer As Char() = New Char(4095) {}
                        Dim count As Integer = reader.ReadBlock(buffer, 0, buffer.Length)
                        If Regex.IsMatch(New String(buffer, 0, count), """ok""\s*:\s*true") Then Return True
                    End Using
                End If
            End Using
        Catch ex As WebException
            If ex.Response IsNot Nothing Then ex.Response.Close()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is NotSupportedException
        End Try
        Return False
    End Function

    Friend Shared Function UpkeepTunnel(companyConnectionString As String, nowUtc As DateTime) As String
        Dim issue = ""
        Try
            If IsCloudCompany() Then Return ""
            Dim state = LoadState()
            If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return ""
            If Not BelongsTo(state, companyConnectionString) Then Return ""
            If SilaWebMainDeviceGate.Refusal(companyConnectionString) <> "" Then Return ""
            Dim tunnel = LoadTunnel()
            ' With no saved attempt the retry is due; otherwise 24 hours must have passed. This
            ' gates only the branch with no tunnel host.
            Dim retryDue = If(tunnel Is Nothing OrElse tunnel.LastAttemptUtc Is Nothing, True, nowUtc - tunnel.LastAttemptUtc.Value >= TimeSpan.FromHours(TunnelRetryHours))
            If tunnel IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(tunnel.Host) Then
                ' A configured tunnel is checked again on every pass, elevated or not.
                If String.Equals(EffectiveTunnelConfiguredHost(tunnel), tunnel.Host, StringComparison.OrdinalIgnoreCase) Then
                    VerifyTunnel(TimeSpan.FromSeconds(BackgroundVerifySeconds), Nothing, Threading.CancellationToken.None)
                ElseIf Not SilaWebLocalServer.IsElevated() Then
                    Return ""
                Else
                    ' A prepared but unconfigured tunnel is requested again only in an elevated
                    ' process, which gets a fresh token file for the script.
                    Dim pending = RequestTunnel(companyConnectionString)
                    If pending Is Nothing Then Return ""
                    If ConfigureTunnelNow(pending).Ok Then issue = "فُعّل رابط سيلا ويب الموحد داخل الشركة وخارجها: " & pending.Host
                End If
            ElseIf retryDue Then
                Dim pending = RequestTunnel(companyConnectionString)
                If pending Is Nothing Then Return ""
                issue = "جهّز سيلا رابط الشركة الموحد داخلها وخارجها: " & pending.Host
                ' The issue starts as "prepared" and is completed with the outcome of configuring,
                ' or with a pointer to the manual button.
                If SilaWebLocalServer.IsElevated() Then
                    Dim done = ConfigureTunnelNow(pending)
                    issue &= If(done.Ok, " ويعمل.", "؛ يُكمل بزر «الرابط الموحد» في «خيارات متقدمة».")
                Else
                    DiscardTunnelTokenFile(pending.TokenFile)
                    issue &= "؛ يُكمل بزر «الرابط الموحد» في «خيارات متقدمة»."
                End If
            End If
        Catch ex As Exception
            ' Any failure makes the pass silent.
            Return ""
        End Try
        Return issue
    End Function

    'رابط النفق الموحد لبطاقة «الحالة» بعد أن ثبت أنه يعمل
    Friend Shared Function TunnelUrlFor(database As String) As String
        Dim state = LoadTunnel()
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Host) Then Return ""
        ' The URL is shown only when the tunnel is configured for its host, checked as healthy,
        ' and belongs to this database or to none.
        If Not String.Equals(EffectiveTunnelConfiguredHost(state), state.Host, StringComparison.OrdinalIgnoreCase) Then Return ""
        If state.Healthy Is Nothing OrElse Not state.Healthy.Value Then Return ""
        If Not String.IsNullOrWhiteSpace(state.Database) AndAlso Not String.Equals(state.Database, If(database, ""), StringComparison.OrdinalIgnoreCase) Then Return ""
        Return "https://" & state.Host & "/"
    End Function

    Private Shared Function EffectiveTunnelConfiguredHost(state As TunnelState) As String
        Return If(state.ConfiguredHost, "")
    End Function

    ''' <summary>
    ''' Same folder and error handling as LoadState: a missing, unreadable or corrupt file gives
    ''' Nothing.
    ''' </summary>
    Private Shared Function LoadTunnel() As TunnelState
        Try
            Dim tunnelFile = Path.Combine(TlsFolder(), TunnelStateFileName)
            If Not File.Exists(tunnelFile) Then Return Nothing
            Return JsonConvert.DeserializeObject(Of TunnelState)(File.ReadAllText(tunnelFile), JsonSettings)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is JsonException
            Return Nothing
        End Try
    End Function

    Private Shared Sub SaveTunnel(state As TunnelState)
        Dim folder = TlsFolder()
        Directory.CreateDirectory(folder)
        WriteText(Path.Combine(folder, TunnelStateFileName), JsonConvert.SerializeObject(state, JsonSettings))
    End Sub

#End Region
End Class
