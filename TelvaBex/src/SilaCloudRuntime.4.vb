' Provides three shared cloud operations: a resumable backup download, device access authorization
' for opening a company, and a general JSON request to the cloud service. The download appends
' HTTP range responses to a side file, then checks the file's length and SHA-256 before moving it
' into place. The authorization calls RequestAsync and keeps its result only if no newer
' authorization or mode change happened during the call. It tracks that through the shared
' _modeGeneration and _scopeVersion counters and then publishes the result in _deviceAccess.
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Threading

Partial Public NotInheritable Class SilaCloudRuntime
    ''' <summary>
    ''' Streams the backup into a side file in one or more passes and places it at destination only
    ''' after the length and hash match info; an interrupted run leaves the side file so a later
    ''' call can resume from its length.
    ''' </summary>
    Public Shared Async Function DownloadBackupFileAsync(
        address As Uri,
        bearer As String,
        route As String,
        info As VelratoPortableBackupInfo,
        destination As String,
        progress As IProgress(Of Integer),
        cancellation As CancellationToken,
        modeToken As CancellationToken,
        Optional handler As HttpMessageHandler = Nothing,
        Optional discardOnMismatch As Boolean = False) As Task
        ' A download needs a Ready backup with a known size and hash, because the size ends the
        ' loop and the hash both guards resumes and checks the result.
        If info.State <> "Ready" OrElse info.Size Is Nothing OrElse String.IsNullOrEmpty(info.Sha256) Then
            Throw New InvalidDataException("النسخة غير جاهزة للتنزيل.")
        End If
        ' The side file name includes the request id formatted with N, so partial data from
        ' different backup requests saved to the same destination is never mixed.
        Dim partialPath As String = $"{destination}.{info.RequestId:N}.partial"
        ' Resume point: if an earlier attempt left 40,000 bytes, this pass asks for the range
        ' starting at byte 40000.
        Dim offset As Long = If(File.Exists(partialPath), New FileInfo(partialPath).Length, 0L)
        ' A partial file longer than the expected size cannot be a prefix of this backup, so
        ' resuming is refused.
        If offset > info.Size.Value Then
            Throw New InvalidDataException("حجم الملف الجزئي غير صحيح. اختر اسم حفظ جديدًا.")
        End If
        ' Either the caller's token or the mode token stops the transfer and the later checks.
        Using combined As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellation, modeToken)
            ' The default handler does not follow redirects, and with disposeHandler set a
            ' supplied handler is disposed with the client; the infinite timeout leaves stopping
            ' to the tokens.
            Using client As New HttpClient(If(handler, New HttpClientHandler With {.AllowAutoRedirect = False}),
                                           disposeHandler:=True) With {
                .BaseAddress = address,
                .Timeout = Timeout.InfiniteTimeSpan}
                ' Each pass sends one request; if a stream ends early, the next pass asks again
                ' from the new offset.
                While offset < info.Size.Value
                    Using request As New HttpRequestMessage(HttpMethod.Get, route)
                        request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", bearer)
                        If offset > 0 Then request.Headers.Range = New RangeHeaderValue(offset, Nothing)
                        ' If-Range with the hash as entity tag lets the server send just the range
                        ' while the content is unchanged, or the whole body otherwise.
                        request.Headers.IfRange = New RangeConditionHeaderValue(
                            New EntityTagHeaderValue($"""{info.Sha256}"""))
                        Using response As HttpResponseMessage =
                                Await client.SendAsync(request, HttpCompletionOption.ResponseHeadersRead,
                                                       combined.Token)
                            If Not response.IsSuccessStatusCode Then
                                Throw New IOException("تعذر تنزيل النسخة. تحقق من الاتصال وصلاحية طلب النسخ ثم أعد المحاولة.")
                            End If
                            ' A non-206 success to a range request carries the full body, so
                            ' writing restarts at zero and the side file is truncated below.
                            If offset > 0 AndAlso response.StatusCode <> HttpStatusCode.PartialContent Then
                                offset = 0
                            End If
                            ' A partial reply must start exactly at offset, or appended bytes
                            ' would land at the wrong position.
                            If response.StatusCode = HttpStatusCode.PartialContent AndAlso
                               (response.Content.Headers.ContentRange Is Nothing OrElse
                                response.Content.Headers.ContentRange.From <> offset) Then
                                Throw New IOException("استجابة استئناف غير صحيحة.")
                            End If
                            Using responseStream As Stream = Await response.Content.ReadAsStreamAsync()
                                ' Offset 0 truncates or creates the file; any other offset appends
                                ' to the bytes already kept.
                                Using output As New FileStream(
                                    partialPath,
                                    If(offset = 0, FileMode.Create, FileMode.Append),
                                    FileAccess.Write,
                                    FileShare.None,
                                    bufferSize:=65536,
                                    useAsync:=True)
                                    Dim buffer(65535) As Byte
                                    Do
                                        Dim read As Integer = Await responseStream.ReadAsync(
                                            buffer, 0, buffer.Length, combined.Token)
                                        If read = 0 Then Exit Do
                                        Await output.WriteAsync(buffer, 0, read, combined.Token)
                                        offset += read
                                        ' Receiving more bytes than the recorded size means the
                                        ' stream is not this backup.
                                        If offset > info.Size.Value Then
                                            Throw New IOException("حجم التنزيل لا يطابق النسخة.")
                                        End If
                                        If progress IsNot Nothing Then
                                            ' Percent from bytes written, e.g. 50,000 of 200,000
                                            ' reports 25; Math.Max keeps the divisor at least 1
                                            ' and Math.Min caps the value at 100.
                                            progress.Report(CInt(Math.Min(
                                                100L, offset * 100L \ Math.Max(1L, info.Size.Value))))
                                        End If
                                    Loop
                                End Using
                            End Using
                        End Using
                    End Using
                End While
                combined.Token.ThrowIfCancellationRequested()
                ' The length check re-reads the file on disk; a short file is kept so a retry
                ' resumes it.
                If New FileInfo(partialPath).Length <> info.Size.Value Then
                    Throw New IOException("لم يكتمل التنزيل. أعد المحاولة لاستئنافه.")
                End If
                ' Hashing runs on the thread pool; the result is hex without dashes and is
                ' compared case-insensitively.
                Dim actualHash As String = Await Task.Run(
                    Function() As String
                        Using input As New FileStream(
                            partialPath,
                            FileMode.Open,
                            FileAccess.Read,
                            FileShare.Read,
                            bufferSize:=65536,
                            options:=FileOptions.SequentialScan),
                              hash As SHA256 = SHA256.Create()
                            Return BitConverter.ToString(
                                hash.ComputeHash(input)).Replace("-", String.Empty)
                        End Using
                    End Function, combined.Token)
                If Not String.Equals(actualHash, info.Sha256, StringComparison.OrdinalIgnoreCase) Then
                    ' On mismatch the side file is removed only when discardOnMismatch is set.
                    If discardOnMismatch Then File.Delete(partialPath)
                    Throw New IOException(BackupChecksumFailedMessage)
                End If
                combined.Token.ThrowIfCancellationRequested()
                ' File.Replace overwrites an existing destination with no backup copy; otherwise
                ' the side file is just moved.
                If File.Exists(destination) Then
                    File.Replace(partialPath, destination, Nothing)
                Else
                    File.Move(partialPath, destination)
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Opens a company directly when scoped device access is off; otherwise it fetches a device
    ''' access grant for the matching company and applies it only if the grant is still current and
    ''' passes every check.
    ''' </summary>
    Public Shared Async Function AuthorizeCompanyOpenAsync(database As String, cancellation As CancellationToken) As Task
        Dim generation As Integer
        Dim version As Integer
        Dim scopedTenant As Guid
        Dim sintonizedCompany As SilaCloudCompany = Nothing
        If Not UsesScopedDeviceAccess Then
            ConnectionString(database)
            Return
        End If
        ' SingleOrDefault throws if more than one profile company matches the database.
        sintonizedCompany = Profile.Companies.SingleOrDefault(Function(c) CloudSilaConsecutive.SameConnectionTarget(c.DatabaseName, database))
        If sintonizedCompany Is Nothing Then
            Throw New UnauthorizedAccessException("الشركة غير متاحة لهذا الحساب.")
        End If
        generation = _modeGeneration
        ' Each call bumps the shared scope version, so a later call makes this one's result stale.
        version = Interlocked.Increment(_scopeVersion)
        scopedTenant = Profile.TenantId
        Dim requestWatch As Stopwatch = Stopwatch.StartNew()
        Dim access As VelratoCloudDeviceAccess
        Try
            access = Await RequestAsync(Of VelratoCloudDeviceAccess)(
                HttpMethod.Post,
                $"v1/companies/{sintonizedCompany.CompanyId}/device-access",
                Nothing,
                cancellation,
                Nothing,
                Nothing)
        Catch ex As Exception
            ' Cancellation is not recorded as a refresh failure.
            If Not TypeOf ex Is OperationCanceledException Then
                _lastRefreshFailure = ex
            End If
            ' Stored access is cleared only on a confirmed denial and only if no newer
            ' authorization began; the denial is reported only if the mode generation is unchanged
            ' too.
            If IsConfirmedDenial(ex) AndAlso version = Volatile.Read(_scopeVersion) Then
                _deviceAccess = Nothing
                _deviceAccessAge.Reset()
                If generation = _modeGeneration Then
                    SilaBranchStartupIdentity.ObserveCloudDenial(
                        scopedTenant, database, sintonizedCompany.BusinessId, BranchDenialUtc())
                End If
            End If
            Throw
        End Try
        cancellation.ThrowIfCancellationRequested()
        ' A result that arrives after a mode change, a newer call, leaving scoped access or a
        ' tenant switch is dropped as a cancellation.
        If generation <> _modeGeneration OrElse version <> Volatile.Read(_scopeVersion) OrElse
           Not UsesScopedDeviceAccess OrElse scopedTenant <> Profile.TenantId Then
            Throw New OperationCanceledException()
        End If
        ' The grant must match this company, business and tenant and list this database. Its
        ' authority must outlast server time plus the round trip and end within 30 minutes, e.g.
        ' server 10:00 with a 2 s request rejects 10:00:01 and 10:31.
        If access Is Nothing OrElse access.CompanyId <> sintonizedCompany.CompanyId OrElse
           access.BusinessId <> sintonizedCompany.BusinessId OrElse
           access.TenantId <> scopedTenant OrElse access.ScopeId = Guid.Empty OrElse
           access.DeviceId = Guid.Empty OrElse access.Features Is Nothing OrElse
           access.Databases Is Nothing OrElse Not access.Databases.Contains(database, StringComparer.OrdinalIgnoreCase) OrElse
           access.ServerUtc = Nothing OrElse
           access.AuthorityUntilUtc <= access.ServerUtc.Add(requestWatch.Elapsed) OrElse
           access.AuthorityUntilUtc > access.ServerUtc.AddMinutes(30) OrElse
           String.IsNullOrWhiteSpace(access.SqlUser) OrElse
           String.IsNullOrWhiteSpace(access.SqlPassword) OrElse
           String.IsNullOrWhiteSpace(access.SqlServer) Then
            Throw New UnauthorizedAccessException("لم تؤكد خدمة سيلا صلاحية هذا الجهاز لهذه الشركة.")
        End If
        _deviceAccess = access
        _lastRefreshFailure = Nothing
        _deviceAccessAge.Restart()
        ' The stored expiry is shortened by the request time to stay conservative, e.g. 10:20:00
        ' after 3 s becomes 10:19:57.
        _deviceAccess.AuthorityUntilUtc = access.AuthorityUntilUtc.Subtract(requestWatch.Elapsed)
        ApplyDeviceAccess(sintonizedCompany, access)
    End Function


    ''' <summary>
    ''' Sends one JSON request to the cloud service and returns the deserialized reply, retrying
    ''' once with an activation override authorization when the reply offers one.
    ''' </summary>
    Public Shared Async Function RequestAsync(Of T)(
           method As HttpMethod,
           route As String,
           body As Object,
           cancellation As CancellationToken,
           Optional enrollmentUrl As String = Nothing,
           Optional accountToken As String = Nothing) As Task(Of T)
        RequireVelratoOnline()
        ' An enrollment URL takes the place of the configured service URL.
        Dim address As Uri = SilaCloudPolicy.ServiceUri(If(enrollmentUrl, ServiceUrl))
        Dim client As HttpClient = SharedClientFor(address)
        Dim json As String = If(body Is Nothing, Nothing, JsonConvert.SerializeObject(body))
        Dim token As String = accountToken
        ' The bound device token is used only when no account token is given and the call is not
        ' an enrollment.
        If String.IsNullOrWhiteSpace(token) AndAlso enrollmentUrl Is Nothing AndAlso _binding IsNot Nothing Then
            token = _binding.DeviceToken
        End If
        ' The activation interaction is read once so the check and the retry use the same
        ' instance.
        Dim activation As ActivationCooldownInteraction = ActivationInteraction.Value
        Using combined As CancellationTokenSource =
                CancellationTokenSource.CreateLinkedTokenSource(cancellation, _modeCancellation.Token)
            Dim reply As CloudHttpReply = Await SendCloudJsonAsync(
                client, address, method, route, json, token, combined.Token, Nothing)
            ' The override path runs only for a current activation and a reply that offers it, and
            ' it resends the same method, route, body and token.
            If activation IsNot Nothing AndAlso activation.IsCurrent() AndAlso
               OffersActivationOverride(reply.Status, method, route, reply.Content) Then
                Dim activationAuthorization As String = Nothing
                Try
                    activationAuthorization =
                        Await ActivationOverrideTokenAsync(client, address, route, json, token, activation, combined.Token)
                    ' The activation must still be current after the override token is obtained,
                    ' before the request is resent.
                    activation.EnsureCurrent(combined.Token)
                    reply = Await SendCloudJsonAsync(
                        client, address, method, route, json, token, combined.Token, activationAuthorization)
                Finally
                    activationAuthorization = Nothing
                End Try
            End If
            ' Cancellation is checked before the reply is validated, and only a reply accepted by
            ' RequireCloudReply is deserialized into T.
            combined.Token.ThrowIfCancellationRequested()
            RequireCloudReply(reply)
            Return JsonConvert.DeserializeObject(Of T)(reply.Content)
        End Using
    End Function
End Class
