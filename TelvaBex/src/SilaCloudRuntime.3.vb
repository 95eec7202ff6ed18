' Runs device activation and portable-backup calls against the cloud service. Activation keeps one
' request record per company in the binding and saves it through Store before any network call, so
' a retry with the same code reuses the same RequestId. Every binding change is made on a copy,
' saved, then swapped into _binding. After each await, activation compares the mode generation and
' throws OperationCanceledException if it moved. Backup creation saves its request id to a file so
' a repeated create reuses it; status and download then work from that id.
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

Partial Public NotInheritable Class SilaCloudRuntime
    Private Shared Async Function ActivateDeviceAsync(companyId As Guid, code As String, password As String, cancellation As CancellationToken) As Task
        Dim company = Profile.Companies.Single(Function(item) item.CompanyId = companyId)
        ' Snapshot compared after each await, so a mode switch during the call abandons it instead
        ' of writing results into the new mode.
        Dim modeGeneration = _modeGeneration
        Dim codeHash As String
        Using sha = SHA256.Create()
            ' A null code counts as empty, and trimming makes " ABC" and "ABC" hash the same.
            codeHash = Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(If(code, "").Trim())))
        End Using
        Dim binding = CopyBinding(_binding)
        If binding.DeviceActivationRequests Is Nothing Then binding.DeviceActivationRequests = New Dictionary(Of String, VelratoCloudDeviceActivationPending)
        Dim companyKey = companyId.ToString("D")
        Dim pending As VelratoCloudDeviceActivationPending = Nothing
        Dim hasPending = binding.DeviceActivationRequests.TryGetValue(companyKey, pending)
        ' A different code may replace the saved request only when the record allows a corrected
        ' code; otherwise the caller must retry with the original code.
        If hasPending AndAlso pending.CodeHash <> codeHash Then
            If Not pending.AllowsCorrectedCode Then Throw New InvalidOperationException("يوجد طلب تفعيل محفوظ لهذا الجهاز. أعد المحاولة بالكود نفسه لاسترجاع نتيجته.")
            hasPending = False
        End If
        If Not hasPending Then
            pending = New VelratoCloudDeviceActivationPending With {.RequestId = Guid.NewGuid(), .CodeHash = codeHash}
            binding.DeviceActivationRequests(companyKey) = pending
            ' Saved before posting, so if the process stops after the server accepts the request,
            ' the next attempt still finds this RequestId.
            Store.Save(binding)
            _binding = binding
        End If
        Dim path = $"v1/companies/{companyId}/device-activation"
        Dim receipt As VelratoCloudDeviceActivationReceipt = Nothing
        If hasPending Then
            ' A 404 means the server has no record of this id, so receipt stays Nothing and the
            ' same RequestId is posted below.
            Try
                receipt = Await RequestAsync(Of VelratoCloudDeviceActivationReceipt)(
                    HttpMethod.Get, path & "/" & pending.RequestId.ToString(), Nothing, cancellation)
            Catch caught As SilaCloudRequestException When caught.StatusCode = 404
            End Try
        End If
        If modeGeneration <> _modeGeneration OrElse Not UsesScopedDeviceAccess Then Throw New OperationCanceledException()
        ' Posts when nothing was recovered, or when the recovered receipt allows resending the
        ' same request.
        If receipt Is Nothing OrElse receipt.AllowsExplicitSameRequestRetry Then receipt = Await RequestAsync(Of VelratoCloudDeviceActivationReceipt)(
            HttpMethod.Post, path, New With {pending.RequestId, .ActivationCode = If(code, "").Trim(), .Password = password}, cancellation)
        If modeGeneration <> _modeGeneration OrElse Not UsesScopedDeviceAccess Then Throw New OperationCanceledException()
        ' A receipt for another company or request, with an empty device id, or granting SQL
        ' access is rejected, and the saved request is kept.
        If receipt Is Nothing OrElse receipt.CompanyId <> companyId OrElse
           receipt.RequestId <> pending.RequestId OrElse receipt.DeviceId = Guid.Empty OrElse
           receipt.GrantsSqlAccess Then Throw New InvalidOperationException("استجابة التفعيل غير مكتملة؛ الطلب محفوظ.")
        ' Copied again because _binding may have been replaced during the awaits.
        binding = CopyBinding(_binding)
        binding.DeviceActivationRequests(companyKey).State = receipt.State
        binding.DeviceActivationRequests(companyKey).ErrorCode = receipt.ErrorCode
        Store.Save(binding)
        _binding = binding
        ' Only "FreshLease" continues. "Uncertain" asks for a retry with the same code, and any
        ' other state throws with its error code.
        If receipt.State <> "FreshLease" Then
            If receipt.State = "Uncertain" Then Throw New InvalidOperationException("نتيجة التفعيل لم تتأكد. أعد المحاولة بالكود نفسه لاسترجاع الطلب المحفوظ.")
            Throw New InvalidOperationException(CloudRequestError(403, If(receipt.ErrorCode, "")))
        End If
        Await AuthorizeCompanyOpenAsync(company.DatabaseName, cancellation)
    End Function

    Public Shared Async Function CreatePortableBackupAsync(company As Guid, password As String, cancellation As CancellationToken) As Task(Of VelratoPortableBackupInfo)
        ' Guid.Empty means no saved request; the new id is written to disk before posting, so a
        ' repeated create resends it.
        Dim request = PendingBackupRequest(company)
        If request = Guid.Empty Then
            request = Guid.NewGuid()
            IO.File.WriteAllText(BackupRequestFile(company), JsonConvert.SerializeObject(request))
        End If
        Return Await RequestAsync(Of VelratoPortableBackupInfo)(
            HttpMethod.Post, $"v1/companies/{company}/backups", New With {.RequestId = request, .AdministrationPassword = password},
            cancellation)
    End Function

    Public Shared Async Function PortableBackupStatusAsync(
        request As Guid, cancellation As CancellationToken) As Task(Of VelratoPortableBackupInfo)
        Return Await RequestAsync(Of VelratoPortableBackupInfo)(HttpMethod.Get, $"v1/backups/{request}", Nothing, cancellation)
    End Function

    Public Shared Async Function DownloadPortableBackupAsync(
        info As VelratoPortableBackupInfo, destination As String,
        progress As IProgress(Of Integer), cancellation As CancellationToken) As Task
        RequireVelratoOnline()
        ' Only a Ready backup with both a size and a hash reaches the download helper.
        If info.State <> "Ready" OrElse Not info.Size.HasValue OrElse String.IsNullOrEmpty(info.Sha256) Then Throw New IO.InvalidDataException("النسخة غير جاهزة للتنزيل.")
        ' Both the caller's token and the mode cancellation token are passed, so either can stop
        ' the download.
        Await DownloadBackupFileAsync(
            SilaCloudPolicy.ServiceUri(ServiceUrl), _binding.DeviceToken, $"v1/backups/{info.RequestId}/download",
            info, destination, progress, cancellation, _modeCancellation.Token)
    End Function

End Class
