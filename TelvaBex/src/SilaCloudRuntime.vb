' Keeps the device's cloud binding and the downloaded cloud profile in shared static state, and
' answers entitlement, feature and caption questions for the selected company. Every change to the
' binding follows the same pattern: a JSON round-trip copy of _binding is edited, persisted
' through Store.Save, and only then swapped into _binding, so a failed save leaves memory
' untouched. Trial enrolment runs in order: CreateTrialPhoneContext, then TrialSendAttempt, then
' RequestTrialPhoneAsync, then VerifyTrialPhoneAsync, with request ids persisted so retries after
' a restart reuse them. Administration jobs are persisted before sending by
' SubmitAdministrationAsync and are finished locally by CompleteAdministration.
Imports System.Net.Http
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaCloudRuntime
    ''' <summary>
    ''' In-memory copy of the persisted binding; the shown code replaces it only after a successful
    ''' Store.Save and never edits it in place.
    ''' </summary>
    Private Shared _binding As VelratoCloudBinding
    Private Shared _profile As SilaCloudProfile
    Private Shared _loadFailure As Exception
    ''' <summary>
    ''' Incremented atomically by CompleteAdministration, so any value captured before an
    ''' administration finished no longer compares equal afterwards.
    ''' </summary>
    Private Shared _profileRequestVersion As Integer
    ''' <summary>
    ''' Read by TrialCaption to tell a transient reconnect state apart from a confirmed denial.
    ''' </summary>
    Private Shared _lastRefreshFailure As Exception

    ''' <summary>
    ''' Applies a server-confirmed administration result locally. It is accepted only when the state
    ''' is "Completed" and its RequestId matches the persisted pending request, so a stale or
    ''' foreign reply cannot clear pending state.
    ''' </summary>
    Public Shared Sub CompleteAdministration(ByVal result As SilaCloudAdministrationInfo)
        Dim pending = PendingAdministration()
        If result Is Nothing OrElse result.State <> "Completed" _
            OrElse pending Is Nothing OrElse pending.RequestId <> result.RequestId Then
            Throw New InvalidOperationException("لم يؤكد السيرفر اكتمال العملية.")
        End If

        ' Deep copy through JSON, so edits stay off _binding until Store.Save succeeds.
        Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
        binding.PendingAdministrationJson = Nothing
        binding.TrialRequestId = Nothing
        binding.PendingCompanyRequest = Nothing
        binding.PendingCompanyName = Nothing
        binding.LastDatabase = Nothing
        ' On DeleteCustomer the device loses every credential tied to the deleted tenant; any
        ' other action keeps the binding and copies the pending company and contact details into
        ' the trial fields.
        If result.Action = "DeleteCustomer" Then
            ' لا يبقى في الجهاز تفويض لمستأجر حُذف سحابياً.
            If binding.SavedAccounts IsNot Nothing Then _
                binding.SavedAccounts.RemoveAll(Function(item) item.TenantId = binding.AccountTenantId)
            binding.ActiveAccountId = Nothing
            binding.AccountTenantId = Guid.Empty
            binding.AccountCustomerName = Nothing
            binding.DeviceToken = Nothing
            binding.EnrollmentNonce = Nothing
            binding.TrialCompanyName = Nothing
            binding.TrialCustomerName = Nothing
            binding.TrialContact = Nothing
        Else
            binding.TrialCompanyName = pending.CompanyName
            binding.TrialCustomerName = pending.CustomerName
            binding.TrialContact = pending.Contact
        End If
        Store.Save(binding)
        _binding = binding
        ' Clearing the profile and selection makes IsReady-based properties such as
        ' SelectedCloudCompany return Nothing until a new profile is loaded.
        _profile = Nothing
        _selected = ""
        _loadFailure = Nothing
        ' بعد الحذف يكون العميل المحذوف نفسه هو الجاري؛ يجب غلق
        ' قاعدته المحلية قبل مطالبة المستخدم بربط جهاز جديد.
        If result.Action <> "Rename" AndAlso OBJ.SQLconn IsNot Nothing Then _
            OBJ.SQLconn.Close()
        Interlocked.Increment(_profileRequestVersion)
        SilaActivationRuntime.ClearLicenseCompany()
    End Sub
    Public Shared Sub ClearCloudSelection()
        ClearDeviceAuthority()
        _selected = ""
    End Sub
    Private Shared Function CloudRequestError(ByVal statusCode As Integer, ByVal detail As String) As String
        VelratoActivationLog.Append("Cloud", "Request", "", 0, VelratoActivationMessages.RecognizedServerCode(detail))
        Return VelratoActivationMessages.CloudError(statusCode, detail)
    End Function
    ''' <summary>
    ''' Extracts the "error" field from a JSON body and returns it only if it is 1–80 characters of
    ''' A–Z, 0–9 or underscore. For example, {"error":"TRIAL_EXPIRED"} gives "TRIAL_EXPIRED", while
    ''' a lowercase code, a missing field or non-JSON text gives "".
    ''' </summary>
    Private Shared Function CloudErrorCode(ByVal detail As String) As String
        Try
            Dim code = Convert.ToString(JObject.Parse(detail)("error"))
            Return If(Text.RegularExpressions.Regex.IsMatch(code, "^[A-Z0-9_]{1,80}$"), code, "")
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' True while a trial enrolment request id is stored, meaning a trial has been requested but
    ''' not yet turned into a binding.
    ''' </summary>
    Public Shared ReadOnly Property PendingTrial As Boolean
        Get
            Initialize()
            Return Not String.IsNullOrEmpty(_binding.TrialRequestId)
        End Get
    End Property
    Public Shared Function TrialDetails() As String()
        Initialize()
        ' Fixed order: customer name, contact, company name.
        Return New String() {_binding.TrialCustomerName, _binding.TrialContact, _binding.TrialCompanyName}
    End Function
    ''' <summary>
    ''' Wipes every trial and draft field. It does nothing on a bound device, and it skips the disk
    ''' write when no trial or draft data is stored.
    ''' </summary>
    Public Shared Sub DiscardTrialDraft()
        Initialize()
        If IsBound Then Return
        If String.IsNullOrEmpty(_binding.TrialRequestId) AndAlso _
            _binding.DraftTrialContext Is Nothing AndAlso _
            Not _binding.DraftSendRequestId.HasValue AndAlso _
            String.IsNullOrEmpty(_binding.TrialContact) Then Return
        Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
        binding.TrialRequestId = Nothing
        binding.EnrollmentNonce = Nothing
        binding.TrialCustomerName = Nothing
        binding.TrialContact = Nothing
        binding.TrialCompanyName = Nothing
        binding.TrialPhoneChallengeId = Nothing
        binding.TrialPhoneProof = Nothing
        binding.TrialSetup = Nothing
        binding.TrialInitialPassword = Nothing
        binding.DraftTrialContext = Nothing
        binding.DraftSendRequestId = Nothing
        binding.DraftSendPhone = Nothing
        binding.DraftSendCompany = Nothing
        Store.Save(binding)
        _binding = binding
    End Sub

    Public Shared ReadOnly Property SelectedCloudCompany As SilaCloudCompany
        Get
            ' A non-null result implies IsReady, which the properties below rely on before they
            ' read _profile.
            If Not IsReady OrElse String.IsNullOrEmpty(_selected) Then Return Nothing
            ' Database names are compared case-insensitively; no match also gives Nothing.
            Return _profile.Companies.FirstOrDefault(Function(c) String.Equals(c.DatabaseName, _selected, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property
    Public Shared ReadOnly Property UsesManagedEntitlement As Boolean
        Get
            Dim company = SelectedCloudCompany
            Return company IsNot Nothing AndAlso _
                (UsesScopedDeviceAccess OrElse company.Features IsNot Nothing)
        End Get
    End Property
    ''' <summary>
    ''' Server time taken at profile download plus the stopwatch time elapsed since then, so the
    ''' local clock is not trusted. For example, a ServerUtc of 10:00 and 30 minutes elapsed give
    ''' 10:30. Without a profile it returns Date.MaxValue, which makes every "now &lt; expiry" check
    ''' below fail.
    ''' </summary>
    Public Shared ReadOnly Property TrustedCloudUtc As DateTime
        Get
            If Not IsReady OrElse Not _profileAge.IsRunning Then Return Date.MaxValue
            Return DateTime.SpecifyKind(_profile.ServerUtc, DateTimeKind.Utc).Add(_profileAge.Elapsed)
        End Get
    End Property
    ''' <summary>
    ''' Decides whether cloud entitlement is currently valid. In scoped device mode only device
    ''' authority counts. Otherwise the profile must carry a server time and still be inside
    ''' EntitlementValidUntilUtc, and the company must not be blocked.
    ''' </summary>
    Public Shared ReadOnly Property CloudEntitlementAllowed As Boolean
        Get
            Dim company = SelectedCloudCompany
            ' في الوضع المتقدّم يكون تحقّق الجهاز هو السلطة وحدها؛ وجود
            ' شركة محلّية لا يعني رفع القطع إذا كان الجهاز غير متحقق.
            If UsesScopedDeviceAccess Then Return HasDeviceAuthority(company)
            If company Is Nothing OrElse company.Features Is Nothing Then Return False
            Dim nowUtc = TrustedCloudUtc
            If _profile.ServerUtc = Date.MinValue OrElse _
                nowUtc >= _profile.EntitlementValidUntilUtc.ToUniversalTime Then Return False
            If company.LicenseBlocked Then Return False
            ' Non-subscription paid licences are always allowed here. A subscription needs a known
            ' expiry that is still in the future.
            If company.Lifecycle = "Paid" Then Return company.LicenseKind <> "Subscription" OrElse _
                (company.LicenseExpiresUtc.HasValue AndAlso nowUtc < company.LicenseExpiresUtc.Value.ToUniversalTime)
            ' Any other lifecycle, including an expired trial or one without an expiry, is denied.
            Return company.Lifecycle = "TrialActive" AndAlso company.TrialExpiresUtc.HasValue AndAlso _
                nowUtc < company.TrialExpiresUtc.Value.ToUniversalTime
        End Get
    End Property
    Public Shared ReadOnly Property EffectiveCloudFeatures As String()
        Get
            Dim company = SelectedCloudCompany
            ' With no selected company the result is an empty array, not Nothing.
            Return If(company Is Nothing, New String() {}, _
                VelratoCloudTrialFeaturePolicy.EffectiveFeatures(company.Lifecycle, company.Features))
        End Get
    End Property
    Public Shared Function IsCloudFeatureAllowed(ByVal permissionTag As String) As Boolean
        Dim company = SelectedCloudCompany
        Return company IsNot Nothing AndAlso _
            VelratoCloudTrialFeaturePolicy.IsAllowed(company.Lifecycle, CloudEntitlementAllowed, company.Features, permissionTag)
    End Function
    ''' <summary>
    ''' Builds the status text, checking in this order: unverified device, then paid licence states,
    ''' then an active trial; anything else falls through to the preparing message.
    ''' </summary>
    Public Shared Function TrialCaption(Optional ByVal company As SilaCloudCompany = Nothing) As String
        If company Is Nothing Then company = SelectedCloudCompany
        If company Is Nothing Then Return ""
        If UsesScopedDeviceAccess AndAlso Not HasDeviceAuthority(company) Then
            ' A refresh failure that is not a confirmed denial is shown as a reconnect attempt
            ' rather than as an unverified device.
            If _lastRefreshFailure IsNot Nothing AndAlso Not IsConfirmedDenial(_lastRefreshFailure) Then _
                Return "جارٍ إعادة الاتصال بخدمة سيلا للتحقق من الشركة…"
            Return "هذا الجهاز غير متحقق — اضغط «التفعيل» أو أعد فتح الشركة"
        End If
        If company.Lifecycle = "Paid" Then
            If company.LicenseBlocked Then Return "الاشتراك موقوف"
            If company.LicenseKind = "Perpetual" Then Return "تفعيل دائم"
            If company.LicenseKind = "Subscription" AndAlso company.LicenseExpiresUtc.HasValue Then
                Dim expiry = company.LicenseExpiresUtc.Value.ToUniversalTime()
                If TrustedCloudUtc >= expiry Then Return "انتهى الاشتراك — " & expiry.ToLocalTime().ToString("yyyy/MM/dd HH:mm")
                Dim caption = "اشتراك ساري"
                ' The free-period caption replaces the plain one only while trusted time is still
                ' before BillingStartsAtUtc and early activation is allowed.
                If company.AllowEarlyActivation AndAlso company.BillingStartsAtUtc.HasValue AndAlso _
                    TrustedCloudUtc < company.BillingStartsAtUtc.Value.ToUniversalTime Then _
                    caption = "فترة مجانية — بداية الاحتساب " & company.BillingStartsAtUtc.Value.ToLocalTime().ToString("yyyy/MM/dd")
                Return caption & " — الانتهاء " & expiry.ToLocalTime().ToString("yyyy/MM/dd HH:mm")
            End If
            Return "شركة مفعّلة — اضغط «تحديث الاشتراك» لتحديث بياناتها"
        End If
        If company.Lifecycle = "TrialActive" AndAlso company.TrialExpiresUtc.HasValue Then
            ' Rounds the remaining days up and clamps the result at zero. For example, 2.1 days
            ' left shows 3, and a past expiry shows 0.
            Dim days = Math.Max(0.0, Math.Ceiling((company.TrialExpiresUtc.Value.ToUniversalTime() - TrustedCloudUtc).TotalDays))
            Return "تجريبية — متبقي " & days.ToString("0") & " يوم — حذف نهائي " & _
                company.TrialExpiresUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm")
        End If
        Return "جارٍ تجهيز الشركة"
    End Function
    ''' <summary>
    ''' Normalises a typed phone number to +countrycode digits, throwing ArgumentException on any
    ''' invalid input.
    ''' </summary>
    Public Shared Function NormalizeTrialPhonePreview(ByVal value As String, ByVal countryCode As String) As String
        If String.IsNullOrWhiteSpace(value) OrElse value.Length > 80 Then _
            Throw New ArgumentException("أدخل رقم الواتساب الصحيح.")

        Dim digits As New StringBuilder()
        For Each item As Char In value
            ' Accepts decimal digits from any Unicode script and maps them to ASCII. Spaces, '-',
            ' '(' and ')' are dropped, and any other character is rejected.
            Dim digitValue = Globalization.CharUnicodeInfo.GetDecimalDigitValue(item)
            If digitValue >= 0 Then
                digits.Append(ChrW(48 + digitValue))
            ElseIf item = "+"c Then
                digits.Append(item)
            ElseIf Not Char.IsWhiteSpace(item) AndAlso item <> "-"c AndAlso item <> "("c AndAlso item <> ")"c Then
                Throw New ArgumentException("أدخل رقم الواتساب الصحيح.")
            End If
        Next
        Dim phone = digits.ToString()
        ' An international "00" prefix becomes "+".
        If phone.StartsWith("00", StringComparison.Ordinal) Then phone = "+" & phone.Substring(2)
        ' For country 218, a bare 218 followed by nine digits is already international and only
        ' needs the plus sign.
        If countryCode = "218" AndAlso System.Text.RegularExpressions.Regex.IsMatch(phone, "^218[0-9]{9}$") Then
            phone = "+" & phone
        End If
        If Not phone.StartsWith("+", StringComparison.Ordinal) Then
            If Not System.Text.RegularExpressions.Regex.IsMatch(If(countryCode, ""), "^[1-9][0-9]{0,3}$") Then _
                Throw New ArgumentException("أدخل الرقم الدولي مع + ومفتاح الدولة.")
            ' A local number gets the country code with its leading zeros removed. For example,
            ' "0912345678" with country "218" becomes "+218912345678".
            phone = "+" & countryCode & phone.TrimStart("0"c)
        End If
        ' The final shape is '+', a non-zero digit and 7–14 more digits, so a '+' kept from the
        ' middle of the input fails here.
        If Not System.Text.RegularExpressions.Regex.IsMatch(phone, "^\+[1-9][0-9]{7,14}$") Then _
            Throw New ArgumentException("أدخل رقم الواتساب الصحيح.")
        Return phone
    End Function
    ''' <summary>
    ''' Returns the identity used for phone verification. A pending trial reuses its stored request
    ''' id and nonce; otherwise an already saved draft context is returned unchanged, so retries and
    ''' restarts present the same request to the server.
    ''' </summary>
    Public Shared Function CreateTrialPhoneContext() As VelratoCloudTrialPhoneContext
        RequireVelratoOnline()
        Initialize()
        If Not IsOnline OrElse IsBound Then Throw New InvalidOperationException("التحقق متاح للتجربة الجديدة فقط.")
        If Not PendingTrial AndAlso _binding.DraftTrialContext IsNot Nothing Then _
            Return _binding.DraftTrialContext

        Dim context As New VelratoCloudTrialPhoneContext() With { _
            .RequestId = If(PendingTrial, Guid.Parse(_binding.TrialRequestId), Guid.NewGuid()), _
            .RequestNonce = If(PendingTrial, _binding.EnrollmentNonce, _
                Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")), _
            .Fingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint()}
        ' Persisting the context is what lets the early return at the top hand back the same draft
        ' on a later call.
        Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
        binding.DraftTrialContext = context
        Store.Save(binding)
        _binding = binding
        Return context
    End Function
    ''' <summary>
    ''' Returns the id for a send attempt. The stored id is reused when phone and company both match
    ''' and newAttempt is False; otherwise a new id is generated and persisted with the phone and
    ''' company it belongs to.
    ''' </summary>
    Public Shared Function TrialSendAttempt(ByVal phone As String, ByVal company As String, _
        Optional ByVal newAttempt As Boolean = False) As Guid
        Initialize()
        If Not newAttempt AndAlso _binding.DraftSendRequestId.HasValue AndAlso _
            _binding.DraftSendPhone = phone AndAlso _binding.DraftSendCompany = company Then _
            Return _binding.DraftSendRequestId.Value

        Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
        binding.DraftSendRequestId = Guid.NewGuid()
        binding.DraftSendPhone = phone
        binding.DraftSendCompany = company
        Store.Save(binding)
        _binding = binding
        Return binding.DraftSendRequestId.Value
    End Function
    Public Shared Function RequestTrialPhoneAsync(ByVal context As VelratoCloudTrialPhoneContext, _
        ByVal phone As String, ByVal country As String, ByVal cancellation As CancellationToken, _
        Optional ByVal companyName As String = Nothing, Optional ByVal sendRequestId As Guid? = Nothing) _
        As Task(Of VelratoCloudTrialPhoneChallenge)
        RequireVelratoOnline()
        ' Sends the context's fingerprint, request id and nonce so the server can tie the
        ' challenge to this enrolment.
        Return RequestAsync(Of VelratoCloudTrialPhoneChallenge)(HttpMethod.Post, "v1/trial-phone/request", _
            New With {.Phone = phone, .CountryCode = country, .CompanyName = companyName, _
                .SendRequestId = sendRequestId, .Fingerprint = context.Fingerprint, _
                .RequestId = context.RequestId, .RequestNonce = context.RequestNonce}, cancellation, ServiceUrl, Nothing)
    End Function
    Public Shared Function VerifyTrialPhoneAsync(ByVal context As VelratoCloudTrialPhoneContext, _
        ByVal challenge As Guid, ByVal code As String, ByVal cancellation As CancellationToken) _
        As Task(Of SilaCloudTrialPhoneProof)
        RequireVelratoOnline()
        ' Must use the same context as RequestTrialPhoneAsync; the challenge id comes from that
        ' call's result.
        Return RequestAsync(Of SilaCloudTrialPhoneProof)(HttpMethod.Post, "v1/trial-phone/verify", _
            New With {.ChallengeId = challenge, .Code = code, .Fingerprint = context.Fingerprint, _
                .RequestId = context.RequestId, .RequestNonce = context.RequestNonce}, cancellation, ServiceUrl, Nothing)
    End Function
    ''' <summary>
    ''' Path to a per-company file, named with the GUID as 32 hex digits, under local application
    ''' data. The folder is created on every call, including from the read-only checks below.
    ''' </summary>
    Private Shared Function BackupRequestFile(ByVal company As Guid) As String
        Dim directory = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _
            "TelvaBex", "Cloud", "Backups")
        IO.Directory.CreateDirectory(directory)
        Return IO.Path.Combine(directory, company.ToString("N") & ".json")
    End Function
    Public Shared Function PendingBackupRequest(ByVal company As Guid) As Guid
        Dim file = BackupRequestFile(company)
        If Not IO.File.Exists(file) Then Return Guid.Empty
        ' The file holds a single JSON-serialised GUID; Guid.Empty means no request is recorded.
        Return JsonConvert.DeserializeObject(Of Guid)(IO.File.ReadAllText(file))
    End Function
    Public Shared Sub ForgetBackupRequest(ByVal company As Guid)
        Dim file = BackupRequestFile(company)
        If IO.File.Exists(file) Then IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' Scoped UI context for interactive steps during activation. Creating one pushes it into
    ''' ActivationInteraction and Dispose pops it, restoring the previous instance, so instances
    ''' nest.
    ''' </summary>
    Private NotInheritable Class ActivationCooldownInteraction
        Implements IDisposable

        Private ReadOnly owner As Windows.Forms.Form
        Private ReadOnly previous As ActivationCooldownInteraction
        Private ReadOnly generation As Integer
        Private ReadOnly selected As String
        Private closed As Boolean
        Private disposed As Boolean

        Friend Sub New(ByVal window As Windows.Forms.Form)
            ' Must be constructed on the form's UI thread with a live handle, because AskPassword
            ' later shows a modal dialog owned by that form.
            If window Is Nothing OrElse window.IsDisposed OrElse Not window.IsHandleCreated OrElse window.InvokeRequired Then
                Throw New InvalidOperationException("افتح العملية من شاشة التفعيل أو ربط العميل.")
            End If
            owner = window
            ' The mode generation and selection are captured so IsCurrent turns false as soon as
            ' either changes elsewhere.
            generation = _modeGeneration
            selected = _selected
            previous = ActivationInteraction.Value
            ActivationInteraction.Value = Me
            AddHandler owner.FormClosing, AddressOf OwnerClosing
        End Sub
        Private Sub OwnerClosing(ByVal sender As Object, ByVal e As Windows.Forms.FormClosingEventArgs)
            closed = True
        End Sub
        ''' <summary>
        ''' False once disposed, once the owner starts closing, is disposed, is hidden or is reached
        ''' from another thread, or once the mode or selected company has changed since
        ''' construction.
        ''' </summary>
        Friend Function IsCurrent() As Boolean
            Return Not disposed AndAlso Not closed AndAlso Not owner.IsDisposed AndAlso Not owner.Disposing AndAlso _
            owner.IsHandleCreated AndAlso Not owner.InvokeRequired AndAlso owner.Visible AndAlso _
            generation = _modeGeneration AndAlso String.Equals(selected, _selected, StringComparison.Ordinal)
        End Function
        Friend Sub EnsureCurrent(ByVal cancellation As CancellationToken)
            cancellation.ThrowIfCancellationRequested()
            If Not IsCurrent() Then Throw New OperationCanceledException()
        End Sub
        ''' <summary>
        ''' Shows a masked password prompt of at most 256 characters owned by the form. A cancelled,
        ''' empty or stale result throws OperationCanceledException.
        ''' </summary>
        Friend Function AskPassword(ByVal cancellation As CancellationToken) As String
            EnsureCurrent(cancellation)
            Using editor As New DevExpress.XtraEditors.TextEdit() With { _
                .Name = "ActivationAdministrationPassword", .RightToLeft = RightToLeft.No}
                Dim registration As CancellationTokenRegistration
                editor.Properties.UseSystemPasswordChar = True
                editor.Properties.MaxLength = 256
                Dim args As New DevExpress.XtraEditors.XtraInputBoxArgs() With { _
                    .Owner = owner, _
                    .Caption = "تجاوز انتظار التفعيل", _
                    .Prompt = "للمسؤول فقط: أدخل كلمة مرور إدارة سيلا للسماح بمحاولة أخرى.", _
                    .Editor = editor, _
                    .DefaultResponse = ""}
                AddHandler args.Showing, _
                    Sub(sender As Object, e As DevExpress.XtraEditors.XtraMessageShowingArgs)
                        e.Buttons(DialogResult.OK).Text = "موافق"
                        e.Buttons(DialogResult.Cancel).Text = "إلغاء"
                        e.MessageBoxForm.AllowFormSkin = True
                        e.MessageBoxForm.RightToLeft = RightToLeft.Yes
                        e.MessageBoxForm.IconOptions.Image = My.Resources.OS_png
                        Dim form = e.MessageBoxForm
                        ' Registered only once the dialog exists. Cancellation closes it on its
                        ' own thread by setting DialogResult, and the InvalidOperationException is
                        ' ignored because the handle can disappear between the check and
                        ' BeginInvoke.
                        registration = cancellation.Register( _
                            Sub()
                                Try
                                    If form.IsHandleCreated AndAlso Not form.IsDisposed Then
                                        form.BeginInvoke(New Action(Sub() form.DialogResult = DialogResult.Cancel))
                                    End If
                                Catch ex As InvalidOperationException
                                End Try
                            End Sub)
                    End Sub
                Try
                    Dim response = TryCast(DevExpress.XtraEditors.XtraInputBox.Show(args), String)
                    editor.Text = ""
                    ' Checked again after the modal returns, because the form or selection may
                    ' have changed while the dialog was open.
                    EnsureCurrent(cancellation)
                    If String.IsNullOrEmpty(response) Then Throw New OperationCanceledException()
                    Return response
                Finally
                    ' If Showing never ran, registration is still default, and disposing a default
                    ' registration does nothing.
                    registration.Dispose()
                    editor.Text = ""
                End Try
            End Using
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not disposed Then
                disposed = True
                RemoveHandler owner.FormClosing, AddressOf OwnerClosing
                ' Restores the previous instance only if this one is still current, so disposing
                ' out of order does not overwrite a newer interaction.
                If ActivationInteraction.Value Is Me Then
                    ActivationInteraction.Value = previous
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Pairs an HTTP status code with the raw response body.
    ''' </summary>
    Private NotInheritable Class CloudHttpReply
        Friend Status As Integer
        Friend Content As String
    End Class

    ''' <summary>
    ''' Sends an administration job idempotently. The first call assigns a RequestId and persists
    ''' the request without the password; later calls resend the persisted request, ignoring the
    ''' caller's fields, so the server sees the same RequestId.
    ''' </summary>
    Public Shared Async Function SubmitAdministrationAsync(ByVal request As SilaCloudAdministrationRequest, _
        ByVal password As String, ByVal cancellation As CancellationToken) As Task(Of SilaCloudAdministrationInfo)
        Initialize()
        If String.IsNullOrEmpty(_binding.PendingAdministrationJson) Then
            request.RequestId = Guid.NewGuid()
            request.AdministrationPassword = Nothing
            Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
            binding.PendingAdministrationJson = JsonConvert.SerializeObject(request)
            Store.Save(binding)
            _binding = binding
        Else
            Dim initialPassword = request.InitialPassword
            request = PendingAdministration()
            ' The single exception: a pending Create that lacks an initial password takes the
            ' caller's and is persisted again.
            If request.Action = "Create" AndAlso String.IsNullOrEmpty(request.InitialPassword) AndAlso initialPassword IsNot Nothing Then
                request.InitialPassword = initialPassword
                Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
                binding.PendingAdministrationJson = JsonConvert.SerializeObject(request)
                Store.Save(binding)
                _binding = binding
            End If
        End If
        ' The password lives only on the in-memory request and is cleared in Finally whatever the
        ' outcome.
        request.AdministrationPassword = password
        Try
            Return Await RequestAsync(Of SilaCloudAdministrationInfo)(HttpMethod.Post, "v1/administration/jobs", request, cancellation, Nothing, Nothing)
        Catch ex As SilaCloudRequestException When ex.StatusCode >= 400 AndAlso ex.StatusCode < 500 AndAlso _
            ex.ServerCode <> "ADMINISTRATION_REQUEST_MISMATCH"
            Dim binding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
            binding.PendingAdministrationJson = Nothing
            Store.Save(binding)
            _binding = binding
            Throw
        Finally
            request.AdministrationPassword = Nothing
        End Try
    End Function
End Class
