' Handles device enrollment with the cloud service, profile refresh, and company creation, all as
' shared members sharing _binding, _profile, _selected and _deviceAccess. Each method reads
' _modeGeneration before awaiting and throws OperationCanceledException if it has changed
' afterwards, so a response from a superseded mode is never applied. Enrollment and company
' creation both save a request identifier to Store before sending, so a retried call sends the
' same identifier. A successful enrollment or a Ready company job then calls RefreshAsync.
Imports System.IO
Imports System.Net.Http
Imports System.Threading
Imports Newtonsoft.Json
Partial Public NotInheritable Class SilaCloudRuntime
    ''' <summary>
    ''' Refuses an already bound device. It normalizes the code and resolves the service address
    ''' before anything is sent.
    ''' </summary>
    Public Shared Async Function EnrollAsync(url As String, code As String, cancellation As CancellationToken) As Task
        RequireVelratoOnline()
        Initialize()
        Dim generation = _modeGeneration
        If IsBound Then Throw New InvalidOperationException("الجهاز مرتبط بالفعل. إلغاء الربط أو تغييره يتم بواسطة المهندس.")
        code = SilaCloudPolicy.NormalizeEnrollmentCode(code)
        Dim serviceUrl = SilaCloudPolicy.ServiceUri(url).AbsoluteUri
        ' The nonce is created once and saved before the request. A failed or interrupted
        ' enrollment therefore retries with the same nonce, which is two 32-character GUID strings
        ' joined into 64 characters.
        If String.IsNullOrWhiteSpace(_binding.EnrollmentNonce) Then
            _binding.EnrollmentNonce = Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
            Store.Save(_binding)
        End If
        Dim result = Await RequestAsync(Of SilaCloudEnrollment)(HttpMethod.Post, "v1/enroll", New With {.Code = code.Trim(), .DeviceName = Environment.MachineName, .RequestNonce = _binding.EnrollmentNonce, .Fingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint()}, cancellation, serviceUrl, Nothing)
        cancellation.ThrowIfCancellationRequested()
        If generation <> _modeGeneration Then Throw New OperationCanceledException()
        If result Is Nothing OrElse String.IsNullOrWhiteSpace(result.DeviceToken) Then Throw New InvalidDataException("استجابة ربط غير مكتملة.")
        ' The new binding copies only the mode, address, token, saved accounts and account nonces.
        ' Every other field of the old binding, including EnrollmentNonce, is left at its default.
        Dim binding = New VelratoCloudBinding With {
            .Mode = SilaConnectionMode.Online,
            .ServiceUrl = serviceUrl,
            .DeviceToken = result.DeviceToken,
            .SavedAccounts = _binding.SavedAccounts,
            .AccountEnrollmentNonces = _binding.AccountEnrollmentNonces
        }
        ' The binding is saved to the store before it replaces the in-memory one, so a failed save
        ' leaves the old binding active.
        Store.Save(binding)
        _binding = binding
        ' Clearing the cached profile and load failure makes the following refresh start clean
        ' instead of rethrowing an old failure.
        _profile = Nothing : _loadFailure = Nothing
        Await RefreshAsync(cancellation)
    End Function
    Public Shared Async Function CompanyCreationRequiresAdministrationAsync(cancellation As CancellationToken) As Task(Of Boolean)
        Dim generation = _modeGeneration
        Try
            Dim result = Await RequestAsync(Of SilaCloudCompanyCreationPolicy)(HttpMethod.Get, "v1/company-creation", Nothing, cancellation, Nothing, Nothing)
            If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
            If result Is Nothing Then Throw New InvalidDataException("تعذر التحقق من الأنشطة الحالية.")
            Return result.RequiresAdministration
        Catch ex As SilaCloudRequestException When ex.StatusCode = 404 OrElse (ex.StatusCode = 403 AndAlso ex.ServerCode = "DEVICE_UNAVAILABLE")
            ' A 404, or a 403 with DEVICE_UNAVAILABLE, is read as "administration required" rather
            ' than an error. The generation and binding are still checked first.
            If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
            Return True
        End Try
    End Function
    Private Shared Async Function RefreshCoreAsync(cancellation As CancellationToken) As Task
        RequireVelratoOnline() : Initialize()
        Dim generation = _modeGeneration
        ' Each refresh takes a new version number. Any call that finishes after a newer one has
        ' started sees a mismatch and discards its profile.
        Dim requestVersion = Interlocked.Increment(_profileRequestVersion)
        If _loadFailure IsNot Nothing Then Throw _loadFailure
        If String.IsNullOrWhiteSpace(_binding.DeviceToken) Then Throw New InvalidOperationException("ابدأ تجربتك المجانية من شاشة البداية لفتح شركتك.")
        Dim profile As SilaCloudProfile
        Try
            profile = Await RequestAsync(Of SilaCloudProfile)(HttpMethod.Get, "v1/profile", Nothing, cancellation, Nothing, Nothing)
        Catch ex As Exception
            ' Cancellations are not recorded as refresh failures. Other exceptions are kept in
            ' _lastRefreshFailure before being rethrown.
            If TypeOf ex IsNot OperationCanceledException Then _lastRefreshFailure = ex
            ' A confirmed denial is reported only when this request is still the latest for the
            ' current mode, so a stale denial cannot override newer state.
            If IsConfirmedDenial(ex) AndAlso generation = _modeGeneration AndAlso requestVersion = Volatile.Read(_profileRequestVersion) Then
                SilaBranchStartupIdentity.ObserveCloudDenial(BoundTenantId, Nothing, Guid.Empty, BranchDenialUtc())
            End If
            Throw
        End Try
        SilaCloudPolicy.ConnectionString(profile, If(profile Is Nothing, "", profile.RegistryDatabase))
        cancellation.ThrowIfCancellationRequested() : If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
        ' A superseded request returns quietly; the newer one applies its own profile.
        If requestVersion <> Volatile.Read(_profileRequestVersion) Then Return
        RememberVerifiedAccount(profile)
        ObserveBranchCompanyDenials(profile)
        ' In ScopedDeviceV1 mode, device access is applied to the selected company only when that
        ' company's entry carries device authority.
        If String.Equals(profile.DeviceAccessMode, "ScopedDeviceV1", StringComparison.Ordinal) AndAlso profile.Companies IsNot Nothing AndAlso _deviceAccess IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_selected) Then
            Dim active = profile.Companies.SingleOrDefault(Function(c) String.Equals(c.DatabaseName, _selected, StringComparison.OrdinalIgnoreCase))
            If HasDeviceAuthority(active) Then ApplyDeviceAccess(active, _deviceAccess)
        End If
        _profile = profile : _profileAge.Restart()
        If UsesScopedDeviceAccess AndAlso Not String.IsNullOrWhiteSpace(_selected) Then
            ' A scoped profile reveals another company's metadata, but only the fresh
            ' selected-company grant can turn that metadata into an active account.
            If AuthorityFreshFor(_selected, TimeSpan.FromMinutes(20)) Then
                Dim active = profile.Companies.SingleOrDefault(Function(c) String.Equals(c.DatabaseName, _selected, StringComparison.OrdinalIgnoreCase))
                ApplyDeviceAccess(active, _deviceAccess) : _lastRefreshFailure = Nothing : Return
            End If
            ' When the selected company's authority is not fresh within 20 minutes, it is
            ' re-authorized instead of reapplied.
            Await AuthorizeCompanyOpenAsync(_selected, cancellation) : Return
        End If
        _lastRefreshFailure = Nothing
        ' Profiles without scoped access drop any device authority held from earlier.
        ClearDeviceAuthority()
    End Function
    Public Shared Async Function CreateCompanyAsync(name As String, cancellation As CancellationToken, Optional initialPassword As String = Nothing) As Task(Of SilaCloudJob)
        Dim generation = _modeGeneration
        If Not IsOnlineBinding Then Throw New OperationCanceledException()
        If String.IsNullOrWhiteSpace(name) OrElse name.Trim().Length > 200 Then Throw New ArgumentException("أدخل اسم شركة لا يتجاوز 200 حرف.")
        ' The request id and trimmed name are saved before posting. A repeat call with the same
        ' name, such as " Acme " after "Acme", reuses the id, while a different name is rejected
        ' until the pending request is resolved.
        If String.IsNullOrWhiteSpace(_binding.PendingCompanyRequest) Then
            _binding.PendingCompanyRequest = Guid.NewGuid().ToString()
            _binding.PendingCompanyName = name.Trim()
            Store.Save(_binding)
        ElseIf _binding.PendingCompanyName <> name.Trim() Then
            Throw New InvalidOperationException("يوجد طلب إنشاء سابق للشركة: " & _binding.PendingCompanyName & ". تحقق من نتيجته أولًا.")
        End If
        Dim job As SilaCloudJob
        Try
            job = Await RequestAsync(Of SilaCloudJob)(HttpMethod.Post, "v1/companies", New With {.RequestId = _binding.PendingCompanyRequest, .CompanyName = _binding.PendingCompanyName, .InitialPassword = initialPassword}, cancellation, Nothing, Nothing)
        Catch ex As SilaCloudRequestException When ex.ServerCode = "COMPANY_ADMINISTRATION_REQUIRED"
            If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
            ' The JSON round trip makes a separate copy of the binding. The pending request is
            ' cleared on that copy, which is saved before it replaces _binding.
            Dim retired = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
            retired.PendingCompanyRequest = Nothing : retired.PendingCompanyName = Nothing
            Store.Save(retired) : _binding = retired : Throw
        End Try
        If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
        ' There are at most 20 polls two seconds apart, about 40 seconds of waiting. If the job is
        ' still unfinished, it is returned as is and the pending id stays saved for a later call.
        Dim remainingPolls = 20
        While job IsNot Nothing AndAlso job.State <> "Ready" AndAlso job.State <> "NeedsReview" AndAlso remainingPolls > 0
            Await Task.Delay(2000, cancellation)
            If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
            job = Await RequestAsync(Of SilaCloudJob)(HttpMethod.Get, "v1/company-jobs/" & _binding.PendingCompanyRequest, Nothing, cancellation, Nothing, Nothing)
            remainingPolls -= 1
        End While
        If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
        ' Only Ready clears the pending request. NeedsReview, an unfinished state, or a null job
        ' leaves it in place.
        If job IsNot Nothing AndAlso job.State = "Ready" Then
            _binding.PendingCompanyRequest = Nothing : _binding.PendingCompanyName = Nothing : Store.Save(_binding)
            Await RefreshAsync(cancellation)
        End If
        Return job
    End Function
End Class
