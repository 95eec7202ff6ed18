' Keeps process-wide state for the cloud connection: a binding persisted to a file, the fetched
' profile, a time-limited device access grant and the selected company database. Most public
' getters call Initialize themselves, which loads the binding once. The profile becomes readable
' only once set, and Profile throws until then. Mode and account changes go through
' CommitConnectionMode and CommitAccount. Each saves a copied binding before swapping it in, bumps
' a generation counter, cancels the previous cancellation source and clears grant, profile and
' selection, so work begun under an older mode can be recognised. In scoped mode, connection
' strings for company databases are built only while a live grant covers that company and
' database.
Imports System.IO
Imports ZaldaTor.Core
Imports System.Net.Http
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaCloudRuntime
    ''' <summary>
    ''' Every Load and Save of the binding goes through this one store, rooted under the user's
    ''' local application data folder.
    ''' </summary>
    Private Shared ReadOnly Store As New SilaCloudBindingStore(Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
        "TelvaBex", "Cloud", "binding.dat"))
    ''' <summary>
    ''' Guards the in-flight refresh task and its generation as a pair, so concurrent RefreshAsync
    ''' calls agree on which task to share.
    ''' </summary>
    Private Shared ReadOnly RefreshGate As New Object()
    Private Shared ReadOnly SharedClientGate As New Object()
    Private Shared _initialized As Boolean
    Private Shared _selected As String = ""
    ''' <summary>
    ''' Raised on every mode or account commit; RefreshAsync keys task reuse to it and
    ''' ActivationContextVersion exposes it.
    ''' </summary>
    Private Shared _modeGeneration As Integer
    Private Shared ReadOnly ActivationInteraction As New AsyncLocal(Of ActivationCooldownInteraction)()
    ''' <summary>
    ''' Replaced and then cancelled on each commit, so tokens taken from the old source stop work
    ''' belonging to the previous mode or account.
    ''' </summary>
    Private Shared _modeCancellation As New CancellationTokenSource()
    Private Shared _deviceAccess As VelratoCloudDeviceAccess
    ''' <summary>
    ''' Incremented each time device authority is cleared.
    ''' </summary>
    Private Shared _scopeVersion As Integer
    ''' <summary>
    ''' Measures local time since the grant was stored; adding it to the grant's ServerUtc estimates
    ''' current server time without reading the local clock.
    ''' </summary>
    Private Shared ReadOnly _deviceAccessAge As New Stopwatch()
    Private Shared ReadOnly _profileAge As New Stopwatch()
    Private Shared _refreshInFlight As Task
    Private Shared _refreshInFlightGeneration As Integer
    ''' <summary>
    ''' Reused for every request to the same scheme, host and port; replaced when the authority
    ''' changes.
    ''' </summary>
    Private Shared _sharedClient As HttpClient
    Private Shared _sharedClientAddress As Uri

    Public Shared ReadOnly Property LastRefreshFailure As Exception
        Get
            Return _lastRefreshFailure
        End Get
    End Property

    ''' <summary>
    ''' Only a SilaCloudRequestException with 401 or 403 counts. Network errors, other statuses,
    ''' other exception types and Nothing all give False.
    ''' </summary>
    Public Shared Function IsConfirmedDenial(failure As Exception) As Boolean
        Dim request = TryCast(failure, SilaCloudRequestException)
        Return request IsNot Nothing AndAlso
            (request.StatusCode = 401 OrElse request.StatusCode = 403)
    End Function

    Public Shared ReadOnly Property UsesScopedDeviceAccess As Boolean
        Get
            ' IsReady is tested first because reading Profile throws when not ready.
            Return IsReady AndAlso Profile.DeviceAccessMode = "ScopedDeviceV1"
        End Get
    End Property

    ''' <summary>
    ''' Resetting the stopwatch also stops it, and HasDeviceAuthority requires it running, so a
    ''' grant is unusable until the timer is restarted.
    ''' </summary>
    Private Shared Sub ClearDeviceAuthority()
        Interlocked.Increment(_scopeVersion)
        _deviceAccess = Nothing
        _deviceAccessAge.Reset()
    End Sub

    ''' <summary>
    ''' Company, business and tenant must all match the grant, and the estimated server time must be
    ''' before AuthorityUntilUtc. Example: ServerUtc 10:00 plus 20 minutes elapsed gives 10:20,
    ''' valid against 10:30; after 30 minutes it fails. It reads Profile, so it needs the ready
    ''' state.
    ''' </summary>
    Private Shared Function HasDeviceAuthority(company As SilaCloudCompany) As Boolean
        Return company IsNot Nothing AndAlso
            _deviceAccess IsNot Nothing AndAlso
            _deviceAccess.CompanyId = company.CompanyId AndAlso
            _deviceAccess.BusinessId = company.BusinessId AndAlso
            _deviceAccess.TenantId = Profile.TenantId AndAlso
            _deviceAccessAge.IsRunning AndAlso
            _deviceAccess.ServerUtc.Add(_deviceAccessAge.Elapsed) <
                _deviceAccess.AuthorityUntilUtc
    End Function

    ''' <summary>
    ''' Blocked licenses and the four terminal lifecycles are always denied. A trial is denied from
    ''' its expiry onward (&gt;=, so the expiry instant itself is denied). A paid company is denied
    ''' only for an expired Subscription. Paid licenses of other kinds and unknown lifecycles are
    ''' allowed.
    ''' </summary>
    Private Shared Function BranchCompanyDenied(
            company As SilaCloudCompany,
            authorityUtc As Date) As Boolean
        If company.LicenseBlocked Then Return True
        Select Case company.Lifecycle
            Case "Suspended", "Deleting", "Archived", "Purged"
                Return True
            Case "TrialActive"
                Return company.TrialExpiresUtc.HasValue AndAlso
                    authorityUtc >= company.TrialExpiresUtc.Value.ToUniversalTime()
            Case "Paid"
                Return company.LicenseKind = "Subscription" AndAlso
                    company.LicenseExpiresUtc.HasValue AndAlso
                    authorityUtc >= company.LicenseExpiresUtc.Value.ToUniversalTime()
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Uses the profile's server time when it is not the default Date, otherwise local UTC. It
    ''' reports each denied company to the branch startup identity and skips Nothing entries.
    ''' </summary>
    Private Shared Sub ObserveBranchCompanyDenials(profile As SilaCloudProfile)
        If profile Is Nothing OrElse profile.Companies Is Nothing Then Return
        Dim authorityUtc = If(profile.ServerUtc <> Nothing,
            profile.ServerUtc.ToUniversalTime(), Date.UtcNow)
        For Each company As SilaCloudCompany In profile.Companies
            If company Is Nothing OrElse Not BranchCompanyDenied(company, authorityUtc) Then
                Continue For
            End If
            SilaBranchStartupIdentity.ObserveCloudDenial(
                profile.TenantId, company.DatabaseName, company.BusinessId, authorityUtc)
        Next
    End Sub

    ''' <summary>
    ''' Falls back to local UTC when TrustedCloudUtc sits at either Date extreme.
    ''' </summary>
    Private Shared Function BranchDenialUtc() As Date
        Dim observedUtc = TrustedCloudUtc
        If observedUtc <> Date.MaxValue AndAlso observedUtc <> Date.MinValue Then
            Return observedUtc
        End If
        Return Date.UtcNow
    End Function

    ''' <summary>
    ''' Returns Nothing when not ready, when the last refresh got 401/403, when no company is
    ''' selected, or when that company is denied at trusted time. In scoped mode it also needs a
    ''' live grant and returns the grant's server time; otherwise it returns the profile's server
    ''' time.
    ''' </summary>
    Friend Shared ReadOnly Property BranchGrantAuthorityUtc As Date?
        Get
            If Not IsReady OrElse IsConfirmedDenial(_lastRefreshFailure) OrElse
                    SelectedCloudCompany Is Nothing OrElse
                   BranchCompanyDenied(SelectedCloudCompany, TrustedCloudUtc) Then Return Nothing
            If UsesScopedDeviceAccess Then
                If _deviceAccess Is Nothing OrElse
                        Not HasDeviceAuthority(SelectedCloudCompany) Then Return Nothing
                Return _deviceAccess.ServerUtc.ToUniversalTime()
            End If
            Return _profile.ServerUtc.ToUniversalTime()
        End Get
    End Property

    ''' <summary>
    ''' Like HasDeviceAuthority, but the grant must list the database and must stay valid for
    ''' `remaining` more. Example: estimated 10:20 plus 15 minutes is 10:35, which is not before
    ''' 10:30, so the result is False. Company lookup is case-sensitive and the grant list is not. A
    ''' duplicated database name makes SingleOrDefault throw.
    ''' </summary>
    Private Shared Function AuthorityFreshFor(
            database As String, remaining As TimeSpan) As Boolean
        If _profile Is Nothing OrElse _profile.Companies Is Nothing Then Return False
        Dim company = _profile.Companies.SingleOrDefault(Function(x) x.DatabaseName.Equals(database, StringComparison.Ordinal))
        Return HasDeviceAuthority(company) AndAlso
            _deviceAccess.Databases IsNot Nothing AndAlso
            _deviceAccess.Databases.Contains(database, StringComparer.OrdinalIgnoreCase) AndAlso
            _deviceAccess.ServerUtc.Add(_deviceAccessAge.Elapsed).Add(remaining) <
                _deviceAccess.AuthorityUntilUtc
    End Function

    ''' <summary>
    ''' Overwrites the company's licensing fields with the grant's. LicenseExpiresUtc takes the
    ''' subscription expiry, which BranchCompanyDenied then checks.
    ''' </summary>
    Private Shared Sub ApplyDeviceAccess(company As SilaCloudCompany, access As VelratoCloudDeviceAccess)
        If company Is Nothing OrElse access Is Nothing Then Return
        company.Features = access.Features
        company.LicenseKind = access.LicenseKind
        company.LicenseId = access.LicenseId
        company.LicenseExpiresUtc = access.SubscriptionExpiresUtc
        company.BillingStartsAtUtc = access.BillingStartsAtUtc
        company.AllowEarlyActivation = access.AllowEarlyActivation
    End Sub

    ''' <summary>
    ''' Decided by policy from the system type name, application name and company database settings.
    ''' Most online members check it first.
    ''' </summary>
    Public Shared ReadOnly Property SupportsOnline As Boolean
        Get
            Return SilaCloudPolicy.SupportsOnline(
                Convert.ToString(TelvaBexModule.SystemTypeName),
                My.Settings.ApplicationName_,
                My.Settings.Company_db)
        End Get
    End Property

    Private Shared Sub RequireVelratoOnline()
        If Not SupportsOnline Then Throw New InvalidOperationException(
            "خدمة الأونلاين متاحة لنسخة alronor ERP فقط. استخدم الاتصال المحلي لنسخة الواحة.")
    End Sub

    ''' <summary>
    ''' Strips any "tcp:" prefix and whatever follows the first comma, so "tcp:host,1433" becomes
    ''' "host". For the two fixed cloud hosts it throws when online is unsupported or the registry
    ''' name contains a fixed marker. Other addresses pass unchecked.
    ''' </summary>
    Public Shared Sub ValidateServerAccess(server As String, registry As String)
        Dim address = If(server, "").Trim().Replace("tcp:", "").Split(","c)(0).Trim()
        If String.Equals(address, "203.0.113.10", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(address, "portal.cloud-host.example", StringComparison.OrdinalIgnoreCase) Then
            If Not SupportsOnline OrElse
                If(registry, "").IndexOf("Pelvatix", StringComparison.OrdinalIgnoreCase) >= 0 Then
                RequireVelratoOnlineForServer()
            End If
        End If
    End Sub

    Private Shared Sub RequireVelratoOnlineForServer()
        Throw New InvalidOperationException(
            "سيرفر alronor السحابي مخصص لنسخة alronor ERP. اختر السيرفر المحلي الخاص بنسخة الواحة.")
    End Sub

    ''' <summary>
    ''' Runs once per process. If loading fails, mode falls back to Online and the exception is kept
    ''' for RequireAccountSelection to rethrow. With no saved binding, the mode is resolved from
    ''' whether a server name is saved or ConnectionSetting.txt exists.
    ''' </summary>
    Public Shared Sub Initialize()
        If _initialized Then Return
        _initialized = True
        Try
            _binding = Store.Load()
            Dim hasSavedServer = Not String.IsNullOrWhiteSpace(My.Settings.server_name) OrElse
                File.Exists(Path.Combine(Application.StartupPath, "ConnectionSetting.txt"))
            If _binding Is Nothing Then _binding = New VelratoCloudBinding With {
                .Mode = SilaCloudPolicy.ResolveMode(Nothing, hasSavedServer)}
        Catch ex As Exception
            _binding = New VelratoCloudBinding With {.Mode = SilaConnectionMode.Online}
            _loadFailure = ex
        End Try
    End Sub

    Public Shared ReadOnly Property IsOnlineBinding As Boolean
        Get
            ' Checking support before Initialize avoids touching the binding file in builds
            ' without online support.
            If Not SupportsOnline Then Return False
            Initialize()
            Return SupportsOnline AndAlso _binding.Mode = SilaConnectionMode.Online
        End Get
    End Property

    Public Shared ReadOnly Property IsOnline As Boolean
        Get
            ' An active local copy forces offline, whatever the binding's mode.
            If VelratoConnectionSettings.LocalCopyActive Then Return False
            Return IsOnlineBinding
        End Get
    End Property

    Public Shared ReadOnly Property IsReady As Boolean
        Get
            Return IsOnlineBinding AndAlso _profile IsNot Nothing
        End Get
    End Property

    Public Shared ReadOnly Property IsBound As Boolean
        Get
            If Not SupportsOnline Then Return False
            Initialize()
            Return SupportsOnline AndAlso Not String.IsNullOrWhiteSpace(_binding.DeviceToken)
        End Get
    End Property

    Public Shared ReadOnly Property Profile As SilaCloudProfile
        Get
            If Not IsReady Then Throw New InvalidOperationException(
                "لم يتم ربط الأونلاين بعد. افتح شاشة الاتصال.")
            Return _profile
        End Get
    End Property

    Friend Shared ReadOnly Property ActivationContextVersion As Integer
        Get
            Return _modeGeneration
        End Get
    End Property

    Public Shared ReadOnly Property SelectedDatabase As String
        Get
            Return _selected
        End Get
    End Property

    ''' <summary>
    ''' A URL in the binding wins. Otherwise a ServiceUrl key is read from a JSON object of strings
    ''' beside the executable and normalised by policy. A missing file or key gives an empty string.
    ''' </summary>
    Public Shared ReadOnly Property ServiceUrl As String
        Get
            If Not SupportsOnline Then Return ""
            Initialize()
            If Not String.IsNullOrWhiteSpace(_binding.ServiceUrl) Then Return _binding.ServiceUrl
            Dim txt = Path.Combine(Application.StartupPath, "VelratoCloud.endpoint.json")
            If Not File.Exists(txt) Then Return ""
            Dim data = JsonConvert.DeserializeObject(
                Of Dictionary(Of String, String))(File.ReadAllText(txt))
            If data Is Nothing OrElse Not data.ContainsKey("ServiceUrl") Then Return ""
            Return SilaCloudPolicy.ServiceUri(data("ServiceUrl")).AbsoluteUri
        End Get
    End Property

    ''' <summary>
    ''' Redirects are disabled, and the timeout is infinite so callers' cancellation tokens bound
    ''' each request. Authority comparison ignores case.
    ''' </summary>
    Private Shared Function SharedClientFor(address As Uri) As HttpClient
        SyncLock SharedClientGate
            If _sharedClient Is Nothing OrElse _sharedClientAddress Is Nothing OrElse
                    Not String.Equals(_sharedClientAddress.GetLeftPart(UriPartial.Authority),
                    address.GetLeftPart(UriPartial.Authority), StringComparison.OrdinalIgnoreCase) Then
                Dim client As New HttpClient(New HttpClientHandler() With {.AllowAutoRedirect = False})
                client.Timeout = Timeout.InfiniteTimeSpan
                _sharedClient = client
                _sharedClientAddress = address
            End If
            Return _sharedClient
        End SyncLock
    End Function

    ''' <summary>
    ''' An unfinished refresh from the same generation is shared, and the joining caller's token is
    ''' not used for it. After a mode change, a new refresh starts even while the old one runs.
    ''' </summary>
    Public Shared Function RefreshAsync(cancellation As CancellationToken) As Task
        SyncLock RefreshGate
            If _refreshInFlight IsNot Nothing AndAlso Not _refreshInFlight.IsCompleted AndAlso
                    _refreshInFlightGeneration = _modeGeneration Then Return _refreshInFlight
            _refreshInFlightGeneration = _modeGeneration
            _refreshInFlight = RefreshCoreAsync(cancellation)
            Return _refreshInFlight
        End SyncLock
    End Function

    ''' <summary>
    ''' One row per profile company with name and database; throws through Profile when not ready.
    ''' </summary>
    Public Shared Function CompanyTable() As DataTable
        Dim result As New DataTable()
        result.Columns.Add("COMPANY", GetType(String))
        result.Columns.Add("databasename", GetType(String))
        For Each company As SilaCloudCompany In Profile.Companies
            result.Rows.Add(company.CompanyName, company.DatabaseName)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Single permit; ForgetClient waits zero time and fails fast instead of queueing.
    ''' </summary>
    Private Shared ReadOnly AccountOperation As New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' In scoped mode the registry database skips the grant check and uses profile credentials. Any
    ''' other database needs a live grant listing it, and is connected with the grant's server and
    ''' credentials, carried in a temporary profile. Either way the string passes through
    ''' ForConnection.
    ''' </summary>
    Public Shared Function ConnectionString(database As String) As String
        If UsesScopedDeviceAccess AndAlso
                Not String.Equals(database, Profile.RegistryDatabase, StringComparison.OrdinalIgnoreCase) Then
            If Not HasDeviceAuthority(Profile.Companies.SingleOrDefault(
                    Function(x) x.DatabaseName.Equals(database, StringComparison.Ordinal))) OrElse
                    Not _deviceAccess.Databases.Contains(database, StringComparer.OrdinalIgnoreCase) Then _
                    Throw New UnauthorizedAccessException(
                        "هذا الجهاز غير مفعّل لهذه الشركة أو انتهت مهلة التحقق. اضغط «التفعيل» ثم أعد فتح الشركة.")
            Return VelratoDocumentClassificationRuntime.ForConnection(SilaCloudPolicy.ConnectionString(
                New SilaCloudProfile With {
                    .TenantId = _deviceAccess.TenantId,
                    .SqlServer = _deviceAccess.SqlServer,
                    .SqlUser = _deviceAccess.SqlUser,
                    .SqlPassword = _deviceAccess.SqlPassword,
                    .RegistryDatabase = database},
                database))
        End If
        Return VelratoDocumentClassificationRuntime.ForConnection(
            SilaCloudPolicy.ConnectionString(Profile, database))
    End Function

    ''' <summary>
    ''' ConnectionString is called only so its authorization check can throw; the selection is saved
    ''' as LastDatabase only after it passes.
    ''' </summary>
    Public Shared Sub SelectCompany(database As String)
        If String.Equals(database, Profile.RegistryDatabase, StringComparison.OrdinalIgnoreCase) Then Throw New UnauthorizedAccessException("اختر قاعدة شركة.")
        ConnectionString(database)
        _selected = database
        _binding.LastDatabase = database
        Store.Save(_binding)
    End Sub

    Public Shared Sub SelectOnlineMode()
        RequireVelratoOnline()
        Initialize()
        CommitConnectionMode(SilaConnectionMode.Online)
    End Sub

    ''' <summary>
    ''' Completes synchronously. The administrator password is demanded only when a device token is
    ''' bound, and cancellation is checked once before any change.
    ''' </summary>
    Public Shared Function SelectLocalModeAsync(
            administratorPassword As String,
            cancellation As CancellationToken) As Task
        Initialize()
        cancellation.ThrowIfCancellationRequested()
        If IsBound AndAlso Not SilaCloudPolicy.IsConnectionAdministrator(administratorPassword) _
            Then Throw New UnauthorizedAccessException("كلمة المرور غير صحيحة.")
        CommitConnectionMode(SilaConnectionMode.Local)
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' The JSON round-trip copy means a failing Save leaves the current binding untouched. The new
    ''' source is installed before the old one is cancelled, so new work never picks up a cancelled
    ''' token.
    ''' </summary>
    Private Shared Sub CommitConnectionMode(mode As SilaConnectionMode)
        Dim nextBinding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(
            JsonConvert.SerializeObject(_binding))
        nextBinding.Mode = mode
        Store.Save(nextBinding)
        _binding = nextBinding
        _modeGeneration += 1
        Dim retired = _modeCancellation
        _modeCancellation = New CancellationTokenSource()
        retired.Cancel()
        retired.Dispose()
        SilaActivationRuntime.ClearLicenseCompany()
        ClearDeviceAuthority()
        _profile = Nothing
        _selected = ""
    End Sub

    Public Shared ReadOnly Property PendingCompanyName As String
        Get
            Initialize()
            Return If(_binding.PendingCompanyName, "")
        End Get
    End Property

    Public Const BackupChecksumFailedMessage As String = "فشل فحص سلامة النسخة. اختر اسم حفظ جديدًا وأعد التنزيل."

    ''' <summary>
    ''' Accepts 1 to 128 characters that are not all whitespace and contain no control characters; a
    ''' 129-character value or one containing a tab is rejected.
    ''' </summary>
    Public Shared Sub ValidateInitialPassword(password As String)
        If Not String.IsNullOrWhiteSpace(password) AndAlso password.Length <= 128 AndAlso
            Not password.Any(Function(c) Char.IsControl(c)) Then Return
        Throw New ArgumentException("أدخل كلمة مرور من 1 إلى 128 حرفًا أو رقمًا.")
    End Sub

    Friend Shared Function BeginActivationInteraction(owner As Form) As IDisposable
        Return New ActivationCooldownInteraction(owner)
    End Function

    ''' <summary>
    ''' Maps a route to its rate-limit scope after lowercasing and forcing one leading slash. Routes
    ''' with ?, #, % or \ get none. "v1/companies/{guid}/device-activation" splits into five parts
    ''' (empty, v1, companies, guid, action). Here it gives device-activation, and promote gives
    ''' enrollment. The guid must be in hyphenated D format.
    ''' </summary>
    Private Shared Function ActivationCooldownScope(route As String) As String
        If String.IsNullOrEmpty(route) Then Return ""
        Dim normalized = "/" & route.TrimStart("/"c).ToLowerInvariant()
        If normalized.IndexOfAny({"?"c, "#"c, "%"c, "\"c}) >= 0 Then Return ""
        If normalized = "/v1/enroll" OrElse normalized = "/v1/trials" _
            OrElse normalized = "/v1/trial-release" Then Return "enrollment"
        Dim parts = normalized.Split("/"c)
        Dim companyId As Guid
        If parts.Length <> 5 OrElse parts(1) <> "v1" OrElse parts(2) <> "companies" _
            OrElse Not Guid.TryParseExact(parts(3), "D", companyId) Then Return ""
        If parts(4) = "device-activation" Then Return "device-activation"
        If parts(4) = "promote" Then Return "enrollment"
        Return ""
    End Function

    ''' <summary>
    ''' True only for a 429 on a POST to a scoped route. The JSON body must carry a boolean true
    ''' OverrideEligible, a RateScope equal to the route's scope, and Error RATE_LIMITED.
    ''' Unparseable bodies give False.
    ''' </summary>
    Private Shared Function OffersActivationOverride(
            status As Integer, method As HttpMethod,
            route As String, content As String) As Boolean
        If status <> 429 OrElse method <> HttpMethod.Post OrElse ActivationCooldownScope(route) = "" _
            Then Return False
        Try
            Dim body = Newtonsoft.Json.Linq.JObject.Parse(content)
            Dim offer = body.GetValue("OverrideEligible", StringComparison.OrdinalIgnoreCase)
            Return offer IsNot Nothing AndAlso offer.Type = Newtonsoft.Json.Linq.JTokenType.Boolean AndAlso
                offer.Value(Of Boolean)() AndAlso
                Convert.ToString(body.GetValue("RateScope", StringComparison.OrdinalIgnoreCase)) = ActivationCooldownScope(route) AndAlso
                Convert.ToString(body.GetValue("Error", StringComparison.OrdinalIgnoreCase)) = "RATE_LIMITED"
        Catch ex As Newtonsoft.Json.JsonException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any status outside 200–299 becomes a SilaCloudRequestException carrying the status, message
    ''' and error code; 401 and 403 then count as confirmed denials.
    ''' </summary>
    Private Shared Sub RequireCloudReply(reply As CloudHttpReply)
        If reply.Status < 200 OrElse reply.Status >= 300 _
            Then Throw New SilaCloudRequestException(
                reply.Status, CloudRequestError(reply.Status, reply.Content), CloudErrorCode(reply.Content))
    End Sub

    ''' <summary>
    ''' Deep-copies through JSON, replaces null collections with empty ones, and moves the single
    ''' hash/nonce pair into the nonce dictionary before clearing the single fields.
    ''' </summary>
    Private Shared Function CopyBinding(value As VelratoCloudBinding) As VelratoCloudBinding
        Dim result = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(
            JsonConvert.SerializeObject(value))
        If result.SavedAccounts Is Nothing Then result.SavedAccounts = New List(Of SilaCloudSavedAccount)()
        If result.AccountEnrollmentNonces Is Nothing Then _
            result.AccountEnrollmentNonces = New Dictionary(Of String, String)()
        If Not String.IsNullOrWhiteSpace(result.AccountEnrollmentHash) AndAlso
                Not String.IsNullOrWhiteSpace(result.AccountEnrollmentNonce) Then _
            result.AccountEnrollmentNonces(result.AccountEnrollmentHash) = result.AccountEnrollmentNonce
        result.AccountEnrollmentHash = Nothing
        result.AccountEnrollmentNonce = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Unbound bindings are skipped. A missing account id becomes the uppercase hex SHA-256 of the
    ''' device token, 64 characters. The saved snapshot has accounts and nonces stripped so entries
    ''' never nest, and it replaces any entry with the same id.
    ''' </summary>
    Private Shared Sub CheckpointAccount(value As VelratoCloudBinding)
        If String.IsNullOrWhiteSpace(value.DeviceToken) Then Return
        If String.IsNullOrWhiteSpace(value.ActiveAccountId) Then
            Using sha = Security.Cryptography.SHA256.Create()
                value.ActiveAccountId = BitConverter.ToString(
                    sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(value.DeviceToken))).Replace("-", "")
            End Using
        End If
        Dim activeCopy = CopyBinding(value)
        activeCopy.SavedAccounts.Clear()
        activeCopy.AccountEnrollmentHash = Nothing
        activeCopy.AccountEnrollmentNonce = Nothing
        activeCopy.AccountEnrollmentNonces.Clear()
        value.SavedAccounts.RemoveAll(Function(x) x.AccountId = value.ActiveAccountId)
        value.SavedAccounts.Add(New SilaCloudSavedAccount With {
            .AccountId = value.ActiveAccountId,
            .TenantId = value.AccountTenantId,
            .CustomerName = If(String.IsNullOrWhiteSpace(value.AccountCustomerName), "العميل المرتبط", value.AccountCustomerName),
            .BindingJson = JsonConvert.SerializeObject(activeCopy)})
    End Sub

    ''' <summary>
    ''' The first verification fixes the tenant; later profiles must carry the same tenant or are
    ''' refused, and an empty tenant is always refused.
    ''' </summary>
    Private Shared Sub RememberVerifiedAccount(profile As SilaCloudProfile)
        If profile.TenantId = Guid.Empty Then _
            Throw New InvalidOperationException("تعذر التحقق من هوية العميل.")
        If _binding.AccountTenantId <> Guid.Empty AndAlso _binding.AccountTenantId <> profile.TenantId Then _
            Throw New UnauthorizedAccessException("هوية العميل لا تطابق الربط المحفوظ.")
        Dim nextBinding = CopyBinding(_binding)
        nextBinding.AccountTenantId = profile.TenantId
        nextBinding.AccountCustomerName = profile.CustomerName
        CheckpointAccount(nextBinding)
        Store.Save(nextBinding)
        _binding = nextBinding
    End Sub

    ''' <summary>
    ''' Works on a copy so the active account appears without being saved. Returned entries omit
    ''' BindingJson.
    ''' </summary>
    Public Shared Function SavedClients() As List(Of SilaCloudSavedAccount)
        RequireVelratoOnline()
        Initialize()
        Dim value = CopyBinding(_binding)
        CheckpointAccount(value)
        Return value.SavedAccounts.Select(Function(x) New SilaCloudSavedAccount With {
            .AccountId = x.AccountId, .TenantId = x.TenantId, .CustomerName = x.CustomerName}).ToList()
    End Function

    Friend Shared ReadOnly Property BoundTenantId As Guid
        Get
            Initialize()
            Return _binding.AccountTenantId
        End Get
    End Property

    Public Shared ReadOnly Property ActiveClientId As String
        Get
            Initialize()
            Return _binding.ActiveAccountId
        End Get
    End Property

    Public Shared ReadOnly Property LastClientDatabase As String
        Get
            Initialize()
            Return _binding.LastDatabase
        End Get
    End Property

    ''' <summary>
    ''' Account changes require online mode with no company open; a load failure from Initialize is
    ''' rethrown here.
    ''' </summary>
    Private Shared Sub RequireAccountSelection()
        RequireVelratoOnline()
        Initialize()
        If Not IsOnline OrElse Not String.IsNullOrWhiteSpace(_selected) _
            Then Throw New InvalidOperationException("أغلق جلسة الشركة من زر تبديل العميل أو الشركة أولًا.")
        If _loadFailure IsNot Nothing Then Throw _loadFailure
    End Sub

    ''' <summary>
    ''' Same save-then-swap and cancellation order as CommitConnectionMode. It also bumps the
    ''' profile request version, clears the read-only cache and installs the given profile, which
    ''' may be Nothing. It then restarts the profile age and reports any denied companies.
    ''' </summary>
    Private Shared Sub CommitAccount(nextBinding As VelratoCloudBinding, profile As SilaCloudProfile)
        Store.Save(nextBinding)
        _binding = nextBinding
        Interlocked.Increment(_modeGeneration)
        Interlocked.Increment(_profileRequestVersion)
        Dim retired = _modeCancellation
        _modeCancellation = New CancellationTokenSource()
        retired.Cancel()
        retired.Dispose()
        SilaActivationRuntime.ClearLicenseCompany()
        ClearDeviceAuthority()
        VelratoReadOnlyDataLoader.ClearSessionCache()
        _selected = ""
        _profile = profile
        _loadFailure = Nothing
        _profileAge.Restart()
        ObserveBranchCompanyDenials(profile)
    End Sub

    ''' <summary>
    ''' An unknown id does nothing, and the Finally still releases the permit. Forgetting the active
    ''' account keeps only the service URL, the remaining saved accounts and the nonces, dropping
    ''' the token and profile. Forgetting another account just saves the shortened list.
    ''' </summary>
    Public Shared Sub ForgetClient(accountId As String)
        If Not AccountOperation.Wait(0) Then _
            Throw New InvalidOperationException("انتظر اكتمال عملية الربط الحالية.")
        Try
            RequireAccountSelection()
            Dim nextBinding = CopyBinding(_binding)
            CheckpointAccount(nextBinding)
            Dim saved = nextBinding.SavedAccounts.FirstOrDefault(
                Function(x) x.AccountId = accountId)
            If saved Is Nothing Then Return
            nextBinding.SavedAccounts.Remove(saved)
            If accountId = nextBinding.ActiveAccountId Then
                nextBinding = New VelratoCloudBinding With {
                    .ServiceUrl = nextBinding.ServiceUrl,
                    .SavedAccounts = nextBinding.SavedAccounts,
                    .AccountEnrollmentNonces = nextBinding.AccountEnrollmentNonces}
                CommitAccount(nextBinding, Nothing)
            Else
                Store.Save(nextBinding)
                _binding = nextBinding
            End If
        Finally
            AccountOperation.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Drops the grant and the selection but keeps mode, binding and profile.
    ''' </summary>
    Public Shared Sub EndSelectedCompany()
        ClearDeviceAuthority()
        _selected = ""
        SilaActivationRuntime.ClearLicenseCompany()
    End Sub

    ''' <summary>
    ''' Sends the administration password in the POST body.
    ''' </summary>
    Public Shared Function AdministrationSnapshotAsync(
            password As String,
            cancellation As CancellationToken) As Task(Of SilaCloudAdministrationSnapshot)
        Return RequestAsync(Of SilaCloudAdministrationSnapshot)(HttpMethod.Post,
            "v1/administration/snapshot", New With {.AdministrationPasswordValue = password}, cancellation, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' A null or empty stored request gives Nothing.
    ''' </summary>
    Public Shared Function PendingAdministration() As SilaCloudAdministrationRequest
        Initialize()
        If String.IsNullOrEmpty(_binding.PendingAdministrationJson) Then
            Return Nothing
        End If
        Return JsonConvert.DeserializeObject(Of SilaCloudAdministrationRequest)(
            _binding.PendingAdministrationJson)
    End Function

    ''' <summary>
    ''' The job id is appended in hyphenated Guid form.
    ''' </summary>
    Public Shared Function AdministrationStatusAsync(
            request As Guid,
            cancellation As CancellationToken) As Task(Of SilaCloudAdministrationInfo)
        Return RequestAsync(Of SilaCloudAdministrationInfo)(HttpMethod.Get,
                "v1/administration/jobs/" & request.ToString(), Nothing, cancellation, Nothing, Nothing)
    End Function

End Class
