' Runs the free-trial enrollment and the company promotion for the cloud runtime, keeping progress
' in a persisted binding so an interrupted call can resume. BeginTrialAsync stores the request and
' phone proof, posts the enrollment once, saves the returned device token, then polls the company
' job until it is ready. PromoteAsync either activates the device directly or posts a promotion
' and refreshes the profile. Both capture _modeGeneration before awaiting and throw
' OperationCanceledException if it changed, so results from an abandoned mode are never applied.
Imports System.Threading
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public NotInheritable Class SilaCloudRuntime

    Public Shared Async Function BeginTrialAsync(
        customer As String,
        contact As String,
        company As String,
        cancellation As CancellationToken,
        Optional verification As SilaCloudTrialVerification = Nothing,
        Optional initialPassword As String = Nothing,
        Optional setup As VelratoCloudCompanySetup = Nothing
    ) As Task
        RequireVelratoOnline()
        Initialize()
        ' Captured after Initialize so that later checks detect any mode switch made while this
        ' call is awaiting.
        Dim generation = _modeGeneration
        If Not IsOnline Then Throw New InvalidOperationException("التجربة المجانية متاحة أونلاين.")
        ' An empty TrialRequestId means no trial is in progress yet, so a new request is stored.
        ' Otherwise the stored one is resumed and the inputs here are not checked again.
        If String.IsNullOrWhiteSpace(_binding.TrialRequestId) Then
            If verification Is Nothing OrElse verification.Result Is Nothing Then
                Throw New InvalidOperationException("تحقق من رقم الواتساب أولًا.")
            End If
            If IsBound Then Throw New InvalidOperationException("الجهاز مرتبط بالفعل؛ لا يمكن إنشاء تجربة ثانية.")
            If {customer, contact, company}.Any(Function(s) String.IsNullOrWhiteSpace(s)) Then
                Throw New ArgumentException("أدخل اسمك ورقم التواصل واسم النشاط.")
            End If
            If String.IsNullOrWhiteSpace(SilaActivationRuntime.GetCurrentDeviceFingerprint()) Then
                Throw New InvalidOperationException("تعذر التحقق من هوية الجهاز.")
            End If
            ' A JSON round trip produces an independent copy. _binding is replaced only after
            ' Store.Save returns, so a failed save leaves the in-memory binding unchanged.
            Dim draft = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
            draft.TrialRequestId = verification.Context.RequestId.ToString()
            draft.EnrollmentNonce = verification.Context.RequestNonce
            draft.TrialSetup = setup
            draft.TrialInitialPassword = initialPassword
            draft.TrialCustomerName = customer.Trim()
            draft.TrialContact = contact.Trim()
            draft.TrialCompanyName = company.Trim()
            Store.Save(draft)
            _binding = draft
        End If
        If verification IsNot Nothing Then
            ' The proof must belong to the stored request and nonce. This stops a verification
            ' from another screen being attached to this trial.
            If verification.Context.RequestId.ToString() <> _binding.TrialRequestId OrElse verification.Context.RequestNonce <> _binding.EnrollmentNonce Then
                Throw New InvalidOperationException("تغير طلب التجربة؛ أعد فتح الشاشة.")
            End If
            Dim draft = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
            draft.TrialPhoneChallengeId = verification.Result.ChallengeId
            draft.TrialPhoneProof = verification.Result.Proof
            ' The contact becomes the verified phone number and replaces the typed value saved
            ' earlier.
            draft.TrialContact = verification.Result.Phone
            Store.Save(draft)
            _binding = draft
        End If

        ' When IsBound is true, the enrollment POST is skipped and a retry goes straight to
        ' polling.
        If Not IsBound Then
            Dim enrollment = Await RequestAsync(Of SilaCloudEnrollment)(HttpMethod.Post, "v1/trials",
                New With {.CustomerName = _binding.TrialCustomerName,
                .Contact = _binding.TrialContact,
                .CompanyName = _binding.TrialCompanyName,
                .Fingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint(),
                .DeviceName = Environment.MachineName,
                .RequestNonce = _binding.EnrollmentNonce,
                .RequestId = _binding.TrialRequestId,
                  .PhoneChallengeId = _binding.TrialPhoneChallengeId,
                  .PhoneProof = _binding.TrialPhoneProof,
                  .InitialPassword = If(initialPassword, _binding.TrialInitialPassword),
                  .Setup = _binding.TrialSetup}, cancellation, ServiceUrl, Nothing)
            If generation <> _modeGeneration Then Throw New OperationCanceledException()
            If enrollment Is Nothing OrElse String.IsNullOrWhiteSpace(enrollment.DeviceToken) Then
                Throw New InvalidOperationException("لم يكتمل الربط؛ أعد المحاولة لاستئناف الطلب.")
            End If
            ' The phone proof, password and draft context are cleared once a device token exists.
            ' TrialRequestId is kept because polling depends on it.
            Dim boundDraft = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(JsonConvert.SerializeObject(_binding))
            boundDraft.DeviceToken = enrollment.DeviceToken
            boundDraft.ServiceUrl = ServiceUrl
            boundDraft.TrialPhoneChallengeId = Nothing
            boundDraft.TrialPhoneProof = Nothing
            boundDraft.TrialInitialPassword = Nothing
            boundDraft.DraftTrialContext = Nothing
            Store.Save(boundDraft)
            _binding = boundDraft
        End If

        ' This makes up to 30 polls 2000 ms apart, roughly 60 seconds of waiting. A null job or
        ' any state other than Ready or NeedsReview keeps the loop going.
        For attempt = 0 To 29
            If generation <> _modeGeneration Then Throw New OperationCanceledException()
            Dim job = Await RequestAsync(Of SilaCloudJob)(HttpMethod.Get, "v1/company-jobs/" & _binding.TrialRequestId, Nothing, cancellation, Nothing, Nothing)
            If job IsNot Nothing AndAlso job.State = "Ready" Then
                Await RefreshAsync(cancellation)
                Return
            End If
            If job IsNot Nothing AndAlso job.State = "NeedsReview" Then
                Throw New InvalidOperationException("تعذر إكمال التجهيز مؤقتًا. سيُعاد فحص طلبك تلقائيًا؛ اضغط متابعة لاحقًا.")
            End If
            Await Task.Delay(2000, cancellation)
        Next

        ' The stored TrialRequestId stays in place, so calling again resumes polling for the same
        ' job.
        Throw New TimeoutException("التجهيز مستمر. اضغط متابعة لاستئناف طلبك نفسه.")
    End Function

    Public Shared Async Function PromoteAsync(companyId As Guid, code As String, password As String, cancellation As CancellationToken) As Task
        Dim generation = _modeGeneration
        ' The tenant is captured so that a refresh which switches accounts is rejected at the
        ' later check.
        Dim tenantId = Profile.TenantId
        If Not Profile.Companies.Any(Function(s) s.CompanyId = companyId) Then Throw New InvalidOperationException("الشركة غير موجودة في حسابك.")
        ' The scoped path returns straight after activation, so the checks below run only after a
        ' promotion POST.
        If UsesScopedDeviceAccess Then
            Await ActivateDeviceAsync(companyId, code, password, cancellation)
            Return
        Else
            Await RequestAsync(Of Object)(HttpMethod.Post, "v1/companies/" & companyId.ToString() & "/promote",
            New With {.ActivationCode = code.Trim(), .Password = password},
            cancellation, Nothing, Nothing)
            ' This stops if the mode changed or the binding stopped being online while the POST
            ' was pending.
            If generation <> _modeGeneration OrElse Not IsOnlineBinding Then Throw New OperationCanceledException()
            Await RefreshAsync(cancellation)
            If generation <> _modeGeneration OrElse Profile.TenantId <> tenantId Then Throw New OperationCanceledException()
        End If
        If Not Profile.Companies.Any(Function(s) s.CompanyId = companyId) Then Throw New InvalidOperationException("لم يؤكد السيرفر اعتماد الشركة بعد؛ أعد المحاولة.")
        ' At this point UsesScopedDeviceAccess was false at the branch, so the rest runs only if
        ' the refresh switched it to true.
        If Not UsesScopedDeviceAccess Then Return
        ' The Any check above guarantees at least one match. Single still throws if the profile
        ' lists the company twice.
        Dim selected = Profile.Companies.Single(Function(s) s.CompanyId = companyId).DatabaseName
        Dim shouldRebind = False
        ' VB does not allow Await inside Catch, so a 403 only sets a flag and re-activation
        ' happens afterwards. Other failures propagate unchanged.
        Try
            Await AuthorizeCompanyOpenAsync(selected, cancellation)
        Catch ex As SilaCloudRequestException When ex.StatusCode = 403
            shouldRebind = True
        End Try
        If shouldRebind Then
            Await ActivateDeviceAsync(companyId, code, password, cancellation)
        End If
    End Function
End Class
