' Wraps the cloud account service. Its methods send JSON requests to it, get an activation
' cooldown override token after the administrator password is entered, switch to a saved client
' account and enroll a new one. SendCloudJsonAsync sends raw requests under a fixed timeout. The
' two account methods run one at a time under AccountOperation. They work from a copied binding
' and abort if `_modeGeneration` changes while they await the network. Each one ends with
' CheckpointAccount and then CommitAccount on the new binding.
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaCloudRuntime

    Private Shared Async Function SendCloudJsonAsync(client As HttpClient, address As Uri, method As HttpMethod,
                                                     route As String, json As String, bearer As String,
                                                     cancellation As CancellationToken, Optional proof As String = Nothing) As Task(Of CloudHttpReply)
        ' The 20-second limit covers the send and the body read. It is combined with the caller's
        ' token, so either one can end the request.
        Using timeout As New CancellationTokenSource(TimeSpan.FromSeconds(20))
            Using linked = CancellationTokenSource.CreateLinkedTokenSource(cancellation, timeout.Token)
                Using request As New HttpRequestMessage(method, New Uri(address, route))
                    request.Headers.Add("X-Sila-Product", "Sila")
                    If Not String.IsNullOrWhiteSpace(bearer) Then _
                        request.Headers.Authorization = New Headers.AuthenticationHeaderValue("Bearer", bearer)
                    ' The override header is only added when a proof token is passed. Requests
                    ' that follow a cooldown override approval carry it.
                    If proof IsNot Nothing Then
                        request.Headers.Add("X-Sila-Activation-Override-Token", proof)
                    End If
                    If json IsNot Nothing Then
                        request.Content = New StringContent(json, Encoding.UTF8, "application/json")
                    End If
                    Using reply = Await client.SendAsync(request, linked.Token)
                        Dim raw = Await reply.Content.ReadAsStringAsync()
                        ' A timeout or cancellation that fires during the body read becomes an
                        ' OperationCanceledException here instead of returning a partial result.
                        linked.Token.ThrowIfCancellationRequested()
                        Return New CloudHttpReply With {.Status = CInt(reply.StatusCode), .Content = raw}
                    End Using
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Gets a one-off override token for a single request, described by `route` and `json`.
    ''' EnsureCurrent is checked before the request, between its steps and after the reply, so a
    ''' stale interaction stops the flow. The token is only returned after its format is checked.
    ''' </summary>
    Private Shared Async Function ActivationOverrideTokenAsync(client As HttpClient, address As Uri,
                                                               route As String, json As String, bearer As String,
                                                               interaction As ActivationCooldownInteraction,
                                                               cancellation As CancellationToken) As Task(Of String)
        Dim password As String = Nothing
        Dim body As String = Nothing
        interaction.EnsureCurrent(cancellation)
        password = interaction.AskPassword(cancellation)
        Try
            Dim challenge As String
            Using sha = SHA256.Create()
                ' The request body is hashed as uppercase hex SHA-256 of its UTF-8 bytes. This
                ' binds the approval to this exact payload. A null body is hashed as empty text.
                challenge = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(If(json, "")))).Replace("-", "")
            End Using
            body = JsonConvert.SerializeObject(New With {
                .Operation = "/" & route.TrimStart("/"c),
                .Product = "Sila",
                .PayloadHash = challenge,
                .AdministrationPassword = password})
            interaction.EnsureCurrent(cancellation)
            Dim safety = Await SendCloudJsonAsync(client, address, HttpMethod.Post,
                                                  "v1/activation/cooldown-override", body, bearer, cancellation)
            interaction.EnsureCurrent(cancellation)
            RequireCloudReply(safety)
            ' If "OverrideToken" is missing, Convert.ToString of Nothing yields an empty string.
            ' The length check below then rejects it instead of throwing a null error.
            Dim issued = Convert.ToString(JObject.Parse(safety.Content).GetValue("OverrideToken", StringComparison.OrdinalIgnoreCase))
            ' Accepts exactly 64 characters, all hex digits in either case. This matches the
            ' length of a hex SHA-256 value.
            If issued.Length <> 64 OrElse Not issued.All(Function(c) (c >= "0"c AndAlso c <= "9"c) OrElse
                                                         (c >= "A"c AndAlso c <= "F"c) OrElse (c >= "a"c AndAlso c <= "f"c)) Then
                Throw New InvalidOperationException("لم تكتمل الموافقة على المحاولة. أعد المحاولة لاحقًا.")
            End If
            Return issued
        Finally
            password = Nothing
            body = Nothing
        End Try
    End Function
    Public Shared Async Function SwitchClientAsync(accountId As String, cancellation As CancellationToken) As Task
        Dim expected = accountId
        ' Holding AccountOperation for the whole method keeps account switches and enrollments
        ' from interleaving their reads and writes of `_binding`.
        Await AccountOperation.WaitAsync(cancellation)
        Try
            RequireAccountSelection()
            ' The generation is captured before any await. If a mode change happens meanwhile, the
            ' mismatch check later throws OperationCanceledException instead of committing.
            Dim generation = _modeGeneration
            Dim checkpoint As VelratoCloudBinding = CopyBinding(_binding)
            CheckpointAccount(checkpoint)
            Dim saved = checkpoint.SavedAccounts.FirstOrDefault(Function(entry) entry.AccountId = expected)
            If saved Is Nothing Then Throw New InvalidOperationException("العميل غير موجود على هذا الجهاز.")
            Dim parked As VelratoCloudBinding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(saved.BindingJson)
            ' The profile is fetched with the parked account's own service URL and device token,
            ' not with the active binding's.
            Dim profile = Await RequestAsync(Of SilaCloudProfile)(HttpMethod.Get, "v1/profile", Nothing, cancellation,
                                                                  parked.ServiceUrl, parked.DeviceToken)
            SilaCloudPolicy.ConnectionString(profile, If(profile Is Nothing, "", profile.RegistryDatabase))

            If profile.TenantId = Guid.Empty Then Throw New UnauthorizedAccessException("تعذر التحقق من هوية العميل.")
            ' An empty saved TenantId means no identity was recorded, so any non-empty tenant is
            ' accepted. Otherwise the tenant must match exactly.
            If saved.TenantId <> Guid.Empty AndAlso profile.TenantId <> saved.TenantId Then _
                Throw New UnauthorizedAccessException("هوية العميل لا تطابق الربط المحفوظ.")
            cancellation.ThrowIfCancellationRequested()
            If generation <> _modeGeneration Then Throw New OperationCanceledException()
            parked.Mode = SilaConnectionMode.Online
            parked.AccountTenantId = profile.TenantId
            parked.AccountCustomerName = profile.CustomerName
            ' The saved-account list and enrollment nonces come from the current checkpoint. The
            ' parked JSON's possibly older copies are not used, so switching does not roll them
            ' back.
            parked.SavedAccounts = checkpoint.SavedAccounts

            parked.AccountEnrollmentNonces = checkpoint.AccountEnrollmentNonces

            CheckpointAccount(parked)
            CommitAccount(parked, profile)
        Finally
            AccountOperation.Release()
        End Try
    End Function
    Public Shared Async Function AddClientAsync(code As String, cancellation As CancellationToken) As Task
        Await AccountOperation.WaitAsync(cancellation)
        Try
            Dim profile As SilaCloudProfile = Nothing
            RequireAccountSelection()
            Dim generation = _modeGeneration
            ' A blank code after normalization is rejected before any hashing or network call.
            Dim normalized = SilaCloudPolicy.NormalizeEnrollmentCode(code)
            If String.IsNullOrWhiteSpace(normalized) Then Throw New ArgumentException("أدخل رمز ربط العميل الصادر من سيلا.")
            Dim service = SilaCloudPolicy.ServiceUri(ServiceUrl).AbsoluteUri
            Dim nonceKey As String
            Using sha = SHA256.Create()
                ' The nonce key depends on both the service and the code. The same code sent to a
                ' different service gets its own nonce.
                nonceKey = Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(service & "|" & normalized)))
            End Using
            Dim checkpoint As VelratoCloudBinding = CopyBinding(_binding)
            CheckpointAccount(checkpoint)
            ' A nonce is created once per key, as two 32-character GUIDs giving 64 hex characters.
            ' It is saved and made current before the enroll call, so a retry after a lost or
            ' incomplete reply sends the same RequestNonce.
            If Not checkpoint.AccountEnrollmentNonces.ContainsKey(nonceKey) Then
                checkpoint.AccountEnrollmentNonces(nonceKey) = Guid.NewGuid().ToString("N") & Guid.NewGuid().ToString("N")
            End If
            Store.Save(checkpoint)
            _binding = checkpoint
            Dim enrollment = Await RequestAsync(Of SilaCloudEnrollment)(HttpMethod.Post, "v1/enroll",
                                                                        New With {
                                                                            .Code = normalized,
                                                                            .DeviceName = Environment.MachineName,
                                                                            .RequestNonce = checkpoint.AccountEnrollmentNonces(nonceKey),
                                                                            .Fingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint()},
                                                                        cancellation, service, Nothing)
            If enrollment Is Nothing OrElse String.IsNullOrWhiteSpace(enrollment.DeviceToken) Then
                Throw New InvalidOperationException("استجابة الربط غير مكتملة. أعد المحاولة بالرمز نفسه.")
            End If
            profile = Await RequestAsync(Of SilaCloudProfile)(HttpMethod.Get, "v1/profile", Nothing, cancellation,
                                                              service, enrollment.DeviceToken)
            SilaCloudPolicy.ConnectionString(profile, If(profile Is Nothing, "", profile.RegistryDatabase))
            If profile.TenantId = Guid.Empty Then Throw New UnauthorizedAccessException("تعذر التحقق من هوية العميل.")
            cancellation.ThrowIfCancellationRequested()
            If generation <> _modeGeneration Then Throw New OperationCanceledException()
            ' Matching is by tenant, not by account ID. Re-enrolling a known tenant reuses its
            ' AccountId instead of adding a second entry.
            Dim existing = checkpoint.SavedAccounts.FirstOrDefault(Function(entry) entry.TenantId = profile.TenantId)
            Dim binding As New VelratoCloudBinding With {
                .ServiceUrl = service,
                .DeviceToken = enrollment.DeviceToken,
                .AccountTenantId = profile.TenantId,
                .AccountCustomerName = profile.CustomerName,
                .ActiveAccountId = If(existing IsNot Nothing, existing.AccountId, Guid.NewGuid().ToString("N")),
                .SavedAccounts = checkpoint.SavedAccounts,
                .AccountEnrollmentNonces = New Dictionary(Of String, String)(checkpoint.AccountEnrollmentNonces)}
            binding.AccountEnrollmentNonces.Remove(nonceKey)
            If existing IsNot Nothing Then
                Dim previous As VelratoCloudBinding = JsonConvert.DeserializeObject(Of VelratoCloudBinding)(existing.BindingJson)
                binding.LastDatabase = previous.LastDatabase
                ' Pending device activation requests only carry over when the device token is
                ' unchanged. If a new token would orphan existing requests, enrollment stops so
                ' the earlier binding can be reopened first.
                If previous.DeviceToken = binding.DeviceToken Then
                    binding.DeviceActivationRequests = previous.DeviceActivationRequests
                ElseIf previous.DeviceActivationRequests IsNot Nothing AndAlso previous.DeviceActivationRequests.Count > 0 Then
                    Throw New InvalidOperationException("للعميل طلب تفعيل جهاز محفوظ. افتح الربط السابق لاسترجاعه قبل استبدال ربط الجهاز.")
                End If
            End If
            CheckpointAccount(binding)
            CommitAccount(binding, profile)
        Finally
            AccountOperation.Release()
        End Try
    End Function
End Class
