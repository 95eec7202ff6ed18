' Decides which report studio features a session may use and keeps the local credential for the
' admin AI mode. Capture gathers facts about the session, product, desktop or web host, actor,
' workspace shell, AI permission, licence, admin credential and, optionally, quota into a plain
' inputs object. Decide turns those facts into capability flags plus a reason code and text.
' Evaluate chains the two. SilaAiAdminCredential stores a gateway url and token encrypted for the
' current Windows user, caches whether they are present for 60 seconds, and feeds Capture through
' IsConfigured and request routing through ResolveRoute.
Option Strict Off

Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds plain facts only, so Decide can run and be tested without a live context.
''' </summary>
Public NotInheritable Class SilaReportStudioAccessInputs
    Public Property SessionValid As Boolean
    Public Property IsSilaProduct As Boolean
    Public Property IsWeb As Boolean
    ''' <summary>
    ''' Capture sets this to -1 when there is no context. Decide treats 0 specially: on desktop,
    ''' actor 0 can use admin mode without the administrator flag.
    ''' </summary>
    Public Property Actor As Long
    Public Property WorkspaceShellActive As Boolean
    Public Property AiPermission As Boolean
    Public Property AiLicence As Boolean
    ''' <summary>
    ''' When QuotaKnown is False, Decide does not let quota block generation, whatever
    ''' QuotaAvailable holds.
    ''' </summary>
    Public Property QuotaKnown As Boolean
    Public Property QuotaAvailable As Boolean
    Public Property QuotaReason As String
    Public Property AdminCredentialPresent As Boolean
    Public Property CompanyAdministrator As Boolean
End Class

Public NotInheritable Class SilaReportStudioCapabilities
    Public Property CanOpen As Boolean
    Public Property CanRunSaved As Boolean
    Public Property CanEditManual As Boolean
    Public Property CanGenerateAi As Boolean
    Public Property AiMode As String
    Public Property ReasonCode As String
    Public Property ReasonText As String

    ''' <summary>
    ''' Null strings are written as empty strings. "analyze" is always True, and CanEditManual is
    ''' written under the key "design".
    ''' </summary>
    Public Function ToJson() As JObject
        Return New JObject(
            New JProperty("open", CanOpen),
            New JProperty("run_saved", CanRunSaved),
            New JProperty("design", CanEditManual),
            New JProperty("generate", CanGenerateAi),
            New JProperty("analyze", True),
            New JProperty("ai_mode", If(AiMode, "")),
            New JProperty("ai_reason_code", If(ReasonCode, "")),
            New JProperty("ai_reason", If(ReasonText, "")))
    End Function
End Class

Public NotInheritable Class SilaReportStudioAccess
    ''' <summary>
    ''' If this delegate is unset, WorkspaceShellActive is always False, which turns off both
    ''' desktop admin branches in Decide.
    ''' </summary>
    Friend Shared WorkspaceShellProbe As Func(Of Boolean)
    ''' <summary>
    ''' Runs last in Capture, and its return value replaces the captured inputs entirely.
    ''' </summary>
    Friend Shared TestInputsOverride As Func(Of VelratoReportStudioContext, SilaReportStudioAccessInputs, SilaReportStudioAccessInputs)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Session and product failures return with every Can flag False. After those checks, open, run
    ''' and manual edit are always True and only generation varies. Example: desktop, Actor 5,
    ''' administrator, shell active and credential present give admin mode; desktop, Actor 0, shell
    ''' active, no credential but licensed give licensed mode.
    ''' </summary>
    Public Shared Function Decide(inputs As SilaReportStudioAccessInputs) As SilaReportStudioCapabilities
        Dim result As New SilaReportStudioCapabilities With {.AiMode = "none"}

        If inputs Is Nothing OrElse Not inputs.SessionValid Then
            result.ReasonCode = "session"
            result.ReasonText = "تغيرت الجلسة أو الشركة أو الصلاحيات؛ أعد فتح التقرير."
            Return result
        End If

        If Not inputs.IsSilaProduct Then
            result.ReasonCode = "product"
            result.ReasonText = "استوديو التقارير متاح في نظام سيلا."
            Return result
        End If

        result.CanOpen = True
        result.CanRunSaved = True
        result.CanEditManual = True

        ' Permission and licence are both required. Quota blocks only when it is known and
        ' unavailable.
        Dim licensedReady As Boolean = inputs.AiPermission AndAlso inputs.AiLicence AndAlso
                                       (Not inputs.QuotaKnown OrElse inputs.QuotaAvailable)

        ' An administrator with a nonzero actor but no credential falls through to the licensed or
        ' reason branches below, not to admin_not_configured.
        If Not inputs.IsWeb AndAlso inputs.CompanyAdministrator AndAlso inputs.Actor <> 0 AndAlso
           inputs.WorkspaceShellActive AndAlso inputs.AdminCredentialPresent Then
            result.CanGenerateAi = True
            result.AiMode = "admin"
            result.ReasonCode = "admin"
            result.ReasonText = "وضع الإدارة: الإنشاء بالذكاء على حساب سيلا."
        ElseIf Not inputs.IsWeb AndAlso inputs.Actor = 0 AndAlso inputs.WorkspaceShellActive Then
            If inputs.AdminCredentialPresent Then
                result.CanGenerateAi = True
                result.AiMode = "admin"
                result.ReasonCode = "admin"
                result.ReasonText = "وضع الإدارة: الإنشاء بالذكاء على حساب سيلا."
            ElseIf licensedReady Then
                result.CanGenerateAi = True
                result.AiMode = "licensed"
            Else
                result.ReasonCode = "admin_not_configured"
                result.ReasonText = "الإنشاء بالذكاء يحتاج اشتراك سيلا AI أو تهيئة وضع الإدارة على هذا الجهاز."
            End If
        ElseIf licensedReady Then
            result.CanGenerateAi = True
            result.AiMode = "licensed"
        ElseIf Not inputs.AiLicence Then
            result.ReasonCode = "no_licence"
            result.ReasonText = "الإنشاء بالذكاء متاح مع اشتراك سيلا AI. التقارير المحفوظة والتعديل اليدوي متاحة."
        ElseIf Not inputs.AiPermission Then
            result.ReasonCode = "no_ai_permission"
            result.ReasonText = "الإنشاء بالذكاء غير مفعّل لهذا المستخدم. التقارير المحفوظة متاحة."
        Else
            result.ReasonCode = "quota"
            ' The quota service's own message is preferred, and the fixed text is used only when
            ' that message is blank.
            result.ReasonText = If(String.IsNullOrWhiteSpace(inputs.QuotaReason),
                                   "انتهت حصة سيلا AI لهذه الفترة. التقارير المحفوظة والتعديل اليدوي متاحة.",
                                   inputs.QuotaReason)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The comparison ignores case. A blank value on either side, or any exception while reading
    ''' them, yields False.
    ''' </summary>
    Friend Shared Function IsSilaProduct() As Boolean
        Try
            Dim systemType As String = Convert.ToString(TelvaBexModule.SystemTypeName)
            Dim silaType As String = Convert.ToString(TelvaBexModule.VelratoName)
            Return Not String.IsNullOrWhiteSpace(systemType) AndAlso
                   Not String.IsNullOrWhiteSpace(silaType) AndAlso
                   String.Equals(systemType, silaType, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The licence is checked inside a company service scope. Any exception is treated as no
    ''' licence.
    ''' </summary>
    Friend Shared Function CompanyHasAiLicence() As Boolean
        Try
            Using SilaExecutionUserContext.BeginCompanyServiceScope()
                Return VelratoModuleAccessService.HasVelratoAiLicence()
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A null context makes SessionValid False, so Decide stops at the session check. Product,
    ''' licence and credential lookups still run in that case.
    ''' </summary>
    Friend Shared Function Capture(context As VelratoReportStudioContext, includeQuota As Boolean) As SilaReportStudioAccessInputs
        Dim inputs As New SilaReportStudioAccessInputs With {
            .SessionValid = context IsNot Nothing AndAlso context.CaptureValid AndAlso context.StillValid(),
            .IsSilaProduct = IsSilaProduct(),
            .IsWeb = context IsNot Nothing AndAlso context.IsWeb,
            .Actor = If(context Is Nothing, -1, context.Actor),
            .WorkspaceShellActive = context IsNot Nothing AndAlso
                                    Not context.IsWeb AndAlso
                                    VelratoWorkspaceAuthorizationService.CurrentUserNumber() = context.Actor AndAlso
                                    WorkspaceShellProbe IsNot Nothing AndAlso
                                    WorkspaceShellProbe(),
            .AiPermission = context IsNot Nothing AndAlso context.ReportAllowed("BarSilaAi"),
            .AiLicence = CompanyHasAiLicence(),
            .AdminCredentialPresent = SilaAiAdminCredential.IsConfigured(),
            .CompanyAdministrator = context IsNot Nothing AndAlso
                                    Not context.IsWeb AndAlso
                                    SilaReportStudioRepository.IsAdministrator(context)
        }

        ' Quota only decides generation availability; it must not degrade non-AI work.
        Dim licensedReady As Boolean = Not inputs.IsWeb AndAlso (inputs.Actor = 0 OrElse inputs.CompanyAdministrator) AndAlso
                                       inputs.WorkspaceShellActive AndAlso inputs.AdminCredentialPresent
        ' The local computed above is True exactly when one of Decide's admin branches would
        ' apply. Admin mode ignores quota, so the quota service is not called then. The service is
        ' also skipped without includeQuota, permission, licence or a context.
        If includeQuota AndAlso Not licensedReady AndAlso inputs.AiPermission AndAlso inputs.AiLicence AndAlso context IsNot Nothing Then
            Try
                Using SilaReportStudioService.EnterActor(context)
                    ' Quota is evaluated under the context actor's identity through EnterActor.
                    Dim decision As VelratoAiQuotaDecision = SilaAiQuotaService.EvaluateExecution("", New SilaAiLogContext With {.Source = "report-studio"}, "")
                    If decision IsNot Nothing Then
                        inputs.QuotaKnown = True
                        ' Quota is available only when execution is allowed and the decision is
                        ' neither blocked nor AI-disabled. MessageText becomes the quota reason
                        ' Decide shows.
                        inputs.QuotaAvailable = decision.CanExecute AndAlso Not decision.IsBlocked AndAlso Not decision.IsAiDisabled
                        inputs.QuotaReason = decision.MessageText
                    End If
                End Using
            Catch
                ' A failed lookup leaves quota unknown, so Decide does not deny licensed
                ' generation because of it.
                inputs.QuotaKnown = False
                inputs.QuotaAvailable = False
                inputs.QuotaReason = Nothing
            End Try
        End If

        If TestInputsOverride IsNot Nothing Then
            inputs = TestInputsOverride(context, inputs)
        End If

        Return inputs
    End Function

    ''' <summary>
    ''' By default quota is not queried, so licensed generation can be reported available even when
    ''' quota is exhausted, unless the caller passes True.
    ''' </summary>
    Friend Shared Function Evaluate(context As VelratoReportStudioContext,
                                    Optional includeQuota As Boolean = False) As SilaReportStudioCapabilities
        Return Decide(Capture(context, includeQuota))
    End Function
End Class

Friend NotInheritable Class SilaAiAdminCredential
    Public Const UsageClientId As String = "sila-admin-studio"

    ''' <summary>
    ''' This same entropy must be passed to both Protect and Unprotect. Changing it makes existing
    ''' files fail to decrypt, so IsConfigured returns False.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = System.Text.Encoding.UTF8.GetBytes("SilaStudioAdmin.v1")
    Private Shared ReadOnly TokenPattern As New Regex("^[0-9A-Fa-f]{64}$")
    Private Shared cachedDecision As Boolean
    ''' <summary>
    ''' Starts at Date.MinValue, so the first IsConfigured call reads the file.
    ''' </summary>
    Private Shared cachedUntilUtc As Date
    ''' <summary>
    ''' When set, IsConfigured returns True and ResolveRoute returns this route without touching the
    ''' file.
    ''' </summary>
    Friend Shared TestRoute As SilaAiClaudeClient.Route

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The LOCALAPPDATA environment variable is preferred, with the system special folder as the
    ''' fallback.
    ''' </summary>
    Private Shared ReadOnly Property CredentialPath As String
        Get
            Dim root As String = Environment.GetEnvironmentVariable("LOCALAPPDATA")
            If String.IsNullOrWhiteSpace(root) Then
                root = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            End If
            Return IO.Path.Combine(root, "TelvaBex", "studio-admin.credential")
        End Get
    End Property

    ''' <summary>
    ''' Both success and failure are cached for 60 seconds, so a file written or deleted by another
    ''' process can go unnoticed for up to a minute.
    ''' </summary>
    Friend Shared Function IsConfigured() As Boolean
        If TestRoute IsNot Nothing Then Return True
        If cachedUntilUtc > Date.UtcNow Then Return cachedDecision
        Dim result As Boolean = False
        Try
            result = Read() IsNot Nothing
        Catch
            result = False
        End Try
        cachedDecision = result
        cachedUntilUtc = Date.UtcNow.AddSeconds(60)
        Return result
    End Function

    ''' <summary>
    ''' The file is read on every call, without the cache. A trailing slash on the stored url is
    ''' trimmed before the path is appended, so no double slash appears. Read has already validated
    ''' url and token.
    ''' </summary>
    Friend Shared Function ResolveRoute() As SilaAiClaudeClient.Route
        If TestRoute IsNot Nothing Then Return TestRoute
        Dim value As JObject = Nothing
        Try
            value = Read()
        Catch
            Return Nothing
        End Try
        If value Is Nothing Then Return Nothing
        Return New SilaAiClaudeClient.Route With {
            .Url = CStr(value("url")).TrimEnd("/"c) & "/v1/web/gateway/llm/messages",
            .Bearer = CStr(value("token")),
            .IsAdministrative = True}
    End Function

    ''' <summary>
    ''' Both values are validated before anything is written. Invalid input throws ArgumentException
    ''' and leaves any existing file unchanged.
    ''' </summary>
    Friend Shared Sub Save(url As String, token As String)
        Dim gatewayUrl As String = Convert.ToString(url, Globalization.CultureInfo.InvariantCulture).Trim()
        Dim secret As String = Convert.ToString(token, Globalization.CultureInfo.InvariantCulture).Trim()
        If Not SilaAiClaudeClient.GatewayUrlAllowed(gatewayUrl) Then
            Throw New ArgumentException("رابط بوابة سيلا غير صالح.")
        End If
        If Not TokenPattern.IsMatch(secret) Then
            Throw New ArgumentException("رمز وضع الإدارة غير صالح.")
        End If
        Dim payload As String = New JObject(New JProperty("url", gatewayUrl), New JProperty("token", secret)).ToString(Formatting.None)
        Dim path As String = CredentialPath
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        ' CurrentUser scope means only the same Windows user can decrypt the file. Any existing
        ' file is overwritten.
        IO.File.WriteAllBytes(path, ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(payload), Entropy, DataProtectionScope.CurrentUser))
        ' The cache is updated directly, so IsConfigured reports the new credential at once
        ' instead of after the cache expires.
        cachedDecision = True
        cachedUntilUtc = Date.UtcNow.AddSeconds(60)
    End Sub

    ''' <summary>
    ''' A missing file is not an error. If the delete fails, the cache is expired so the next
    ''' IsConfigured re-reads the file, and the exception is passed on.
    ''' </summary>
    Friend Shared Sub Remove()
        Try
            Dim path As String = CredentialPath
            If IO.File.Exists(path) Then IO.File.Delete(path)
        Catch
            cachedUntilUtc = Date.MinValue
            Throw
        End Try
        cachedDecision = False
        ' The cache is set to False only after the delete succeeded.
        cachedUntilUtc = Date.UtcNow.AddSeconds(60)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing or its fields fail validation. Decryption or JSON
    ''' errors throw, and every caller catches them. The returned object carries only url and token.
    ''' </summary>
    Private Shared Function Read() As JObject
        Dim path As String = CredentialPath
        If Not IO.File.Exists(path) Then Return Nothing
        Dim bytes As Byte() = ProtectedData.Unprotect(IO.File.ReadAllBytes(path), Entropy, DataProtectionScope.CurrentUser)
        Dim value As JObject = JObject.Parse(System.Text.Encoding.UTF8.GetString(bytes))
        Dim url As String = Convert.ToString(value.Value(Of String)("url"), Globalization.CultureInfo.InvariantCulture)
        Dim token As String = Convert.ToString(value.Value(Of String)("token"), Globalization.CultureInfo.InvariantCulture)
        If Not TokenPattern.IsMatch(token) OrElse Not SilaAiClaudeClient.GatewayUrlAllowed(url) Then Return Nothing
        Return New JObject(New JProperty("url", url), New JProperty("token", token))
    End Function
End Class
