' Downloads over HTTPS with redirects followed by hand, so every hop's scheme and host can be
' checked before any request is sent. GetSmall and GetFile both pre-check the URL with
' IsTrustedStartUrl. They then build a fresh client with NewClient and hand it to Send, which
' walks the redirect chain and returns the final response or Nothing with a refusal status.
' GetSmall buffers a capped body in memory. GetFile streams into a partial file that can be
' resumed with a Range request. Both map network, I/O and cancellation exceptions to a status
' instead of throwing.
Option Strict On
Option Explicit On

Imports System.Net

''' <summary>النسخة الحقيقية: HttpClient يفحص الرابط والمضيف قبل كل طلب ولكل تحويلة.
''' ‏يرفض كل رابط ليس https، وكل مضيف خارج القائمة الموثوقة: قائمة لبداية السلسلة
''' وقائمة للمضيف الذي تنتهي عنده.</summary>
Friend NotInheritable Class LocalEngineRealDownloader
    Implements ILocalEngineDownloader

    ''' <summary>
    ''' Exact match after lower-casing, so a null or empty host never matches. This list gates only
    ''' the first hop of a chain.
    ''' </summary>
    Friend Shared Function IsTrustedStartHost(host As String) As Boolean
        Dim h = If(host, "").ToLowerInvariant()
        Return h = "download.microsoft.com" OrElse h = "go.microsoft.com" OrElse h = "aka.ms" OrElse
               h = "files.vendor.example" OrElse h = "www.dropbox.com" OrElse h = "dl.dropboxusercontent.com"
    End Function

    ''' <summary>
    ''' Unlike the start list, this also accepts any subdomain through the suffix test. Start-only
    ''' hosts may appear mid-chain, but a non-redirect response served by one of them is refused in
    ''' Send.
    ''' </summary>
    Friend Shared Function IsTrustedFinalHost(host As String) As Boolean
        Dim h = If(host, "").ToLowerInvariant()
        Return h = "download.microsoft.com" OrElse h = "files.vendor.example" OrElse
               h = "www.dropbox.com" OrElse h = "dl.dropboxusercontent.com" OrElse
               h.EndsWith(".dropboxusercontent.com", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' The gate both public methods run before opening any connection. It needs an absolute URL,
    ''' the https scheme and a host on the start list.
    ''' </summary>
    Friend Shared Function IsTrustedStartUrl(url As String) As Boolean
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(If(url, ""), UriKind.Absolute, parsed) Then Return False
        Return parsed.Scheme = Uri.UriSchemeHttps AndAlso IsTrustedStartHost(parsed.Host)
    End Function

    Private Shared Function NewClient() As Net.Http.HttpClient
        Try
            ' The flags are OR-ed into the process-wide ServicePointManager setting, so every
            ' caller in the process sees the change and flags enabled elsewhere are kept.
            Net.ServicePointManager.SecurityProtocol =
                Net.ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            Net.ServicePointManager.SecurityProtocol = Net.ServicePointManager.SecurityProtocol Or
                CType(12288, SecurityProtocolType) ' Tls13
        Catch ex As NotSupportedException
            ' النظام لا يدعم هذا البروتوكول: يعمل الاتصال بما تحمله مكتبة النظام.
        End Try
        ' Automatic redirects are off so that Send sees each 3xx itself and can vet the next host
        ' before contacting it.
        Dim handler As New Net.Http.HttpClientHandler With {.AllowAutoRedirect = False}
        ' An infinite client timeout leaves all time limits to the linked cancellation tokens the
        ' callers pass in. The True argument makes disposing the client also dispose the handler.
        Return New Net.Http.HttpClient(handler, True) With {.Timeout = Threading.Timeout.InfiniteTimeSpan}
    End Function

    ''' <summary>يتبع السلسلة: يتحقق من الرابط والمضيف قبل كل طلب، ويتوقف عند أول
    ''' استجابة ليست تحويلة فيتحقق من مضيفها النهائي. يُعيد Nothing عند الرفض ويُبلغ العلة.</summary>
    Private Shared Function Send(client As Net.Http.HttpClient,
                                 url As String,
                                 resumeFrom As Long,
                                 cancel As Threading.CancellationToken,
                                 ByRef refusal As LocalEngineDownloadStatus) As Net.Http.HttpResponseMessage
        ' refusal is written only on the paths that return Nothing. When a response is returned,
        ' the caller's initial value is left untouched.
        Dim current = url
        ' Hops 0 through 5 allow six requests. If the sixth response is still a redirect, the loop
        ' ends and the chain is reported as HttpError.
        For hop = 0 To 5
            Dim target As Uri = Nothing
            If Not Uri.TryCreate(current, UriKind.Absolute, target) OrElse target.Scheme <> Uri.UriSchemeHttps Then
                refusal = LocalEngineDownloadStatus.HostNotTrusted
                Return Nothing
            End If
            ' The first hop must be a start host. Later hops may be on either list, so a
            ' short-link host can still sit in the middle of a chain.
            If If(hop = 0, Not IsTrustedStartHost(target.Host),
                  Not (IsTrustedStartHost(target.Host) OrElse IsTrustedFinalHost(target.Host))) Then
                refusal = LocalEngineDownloadStatus.HostNotTrusted
                Return Nothing
            End If
            Dim request As New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Get, target)
            ' The Range header is added on every hop, so a resume offset survives redirects to the
            ' host that actually serves the file.
            If resumeFrom > 0 Then
                request.Headers.Range = New Net.Http.Headers.RangeHeaderValue(resumeFrom, Nothing)
            End If
            Dim response = client.SendAsync(request, Net.Http.HttpCompletionOption.ResponseHeadersRead, cancel) _
                .GetAwaiter().GetResult()
            Dim code As Integer = CInt(response.StatusCode)
            ' A relative Location is resolved against the URL just requested. A 3xx without
            ' Location is not followed; it falls through to the final-host check and, if allowed,
            ' is returned for the caller to treat as an error.
            If code >= 300 AndAlso code < 400 AndAlso response.Headers.Location IsNot Nothing Then
                Dim nextUrl = If(response.Headers.Location.IsAbsoluteUri,
                                 response.Headers.Location, New Uri(target, response.Headers.Location))
                response.Dispose()
                current = nextUrl.AbsoluteUri
            ElseIf Not IsTrustedFinalHost(target.Host) Then
                response.Dispose()
                refusal = LocalEngineDownloadStatus.HostNotTrusted
                Return Nothing
            Else
                Return response
            End If
        Next
        refusal = LocalEngineDownloadStatus.HttpError
        Return Nothing
    End Function

    Public Function GetSmall(url As String, maxBytes As Integer, timeoutSeconds As Integer,
                             token As Threading.CancellationToken) As LocalEngineDownloadResult _
        Implements ILocalEngineDownloader.GetSmall
        Dim result As New LocalEngineDownloadResult()
        If Not IsTrustedStartUrl(url) Then
            result.Status = LocalEngineDownloadStatus.HostNotTrusted
            Return result
        End If
        Try
            ' The per-call time budget and the caller's token are linked, so either one cancels
            ' the request and the reads.
            Using budget As New Threading.CancellationTokenSource(TimeSpan.FromSeconds(timeoutSeconds))
                Using linked = Threading.CancellationTokenSource.CreateLinkedTokenSource(budget.Token, token),
                      client = NewClient()
                    Dim refusal = LocalEngineDownloadStatus.Ok
                    Using response = Send(client, url, 0, linked.Token, refusal)
                        If response Is Nothing Then
                            result.Status = refusal
                            Return result
                        End If
                        result.HttpStatus = CInt(response.StatusCode)
                        If Not response.IsSuccessStatusCode Then
                            result.Status = LocalEngineDownloadStatus.HttpError
                            Return result
                        End If
                        Dim declared = response.Content.Headers.ContentLength
                        ' A missing Content-Length becomes -1 and passes this check. The counting
                        ' loop below enforces the cap in that case and when the declared length is
                        ' wrong.
                        If declared.GetValueOrDefault(-1) > maxBytes Then
                            result.Status = LocalEngineDownloadStatus.TooLarge
                            Return result
                        End If
                        Using input = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult(),
                              output As New IO.MemoryStream()
                            Dim buffer(8191) As Byte
                            Do
                                Dim count = input.ReadAsync(buffer, 0, buffer.Length, linked.Token) _
                                    .GetAwaiter().GetResult()
                                If count <= 0 Then Exit Do
                                output.Write(buffer, 0, count)
                                ' The cap is checked after each chunk is appended. For example,
                                ' with maxBytes 10000 and full 8192-byte reads, the first chunk
                                ' passes and the second brings the length to 16384, which returns
                                ' TooLarge without exposing any bytes.
                                If output.Length > maxBytes Then
                                    result.Status = LocalEngineDownloadStatus.TooLarge
                                    Return result
                                End If
                            Loop
                            result.Bytes = output.ToArray()
                            result.Status = LocalEngineDownloadStatus.Ok
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Http.HttpRequestException
            ' Only the caller's own token yields Cancelled. Expiry of the time budget lands here
            ' as an OperationCanceledException with the caller's token unset, so a timeout is
            ' reported as Offline.
            result.Status = If(token.IsCancellationRequested,
                LocalEngineDownloadStatus.Cancelled, LocalEngineDownloadStatus.Offline)
        Catch ex As WebException
            result.Status = If(token.IsCancellationRequested,
                LocalEngineDownloadStatus.Cancelled, LocalEngineDownloadStatus.Offline)
        Catch ex As IO.IOException
            result.Status = If(token.IsCancellationRequested,
                LocalEngineDownloadStatus.Cancelled, LocalEngineDownloadStatus.Offline)
        Catch ex As AggregateException
            result.Status = If(token.IsCancellationRequested,
                LocalEngineDownloadStatus.Cancelled, LocalEngineDownloadStatus.Offline)
        Catch ex As OperationCanceledException
            result.Status = If(token.IsCancellationRequested,
                LocalEngineDownloadStatus.Cancelled, LocalEngineDownloadStatus.Offline)
        End Try
        Return result
    End Function

    Public Function GetFile(url As String, partialPath As String, maxBytes As Long,
                            progressPercent As Action(Of Integer),
                            token As Threading.CancellationToken) As LocalEngineDownloadResult _
        Implements ILocalEngineDownloader.GetFile
        Dim result As New LocalEngineDownloadResult()
        If Not IsTrustedStartUrl(url) Then
            result.Status = LocalEngineDownloadStatus.HostNotTrusted
            Return result
        End If
        Try
            ' An existing partial file's length is the resume offset. If it already reaches
            ' maxBytes, the file is deleted and the download restarts from zero.
            Dim resumeFrom As Long = If(IO.File.Exists(partialPath), New IO.FileInfo(partialPath).Length, 0L)
            If resumeFrom >= maxBytes Then IO.File.Delete(partialPath) : resumeFrom = 0L
            ' The fixed 40-minute budget is linked with the caller's token. As in GetSmall, only
            ' the caller's token produces Cancelled.
            Using budget As New Threading.CancellationTokenSource(TimeSpan.FromMinutes(40)),
                  linked = Threading.CancellationTokenSource.CreateLinkedTokenSource(budget.Token, token),
                  client = NewClient()
                Dim refusal = LocalEngineDownloadStatus.Ok
                Using response = Send(client, url, resumeFrom, linked.Token, refusal)
                    If response Is Nothing Then
                        result.Status = refusal
                        Return result
                    End If
                    result.HttpStatus = CInt(response.StatusCode)
                    Dim resuming As Boolean = False
                    ' Appending is allowed only when the server answered 206 to a real resume. A
                    ' plain 200 means the whole file is coming, so existing stays 0 and the file
                    ' is recreated from the start.
                    If response.StatusCode = HttpStatusCode.PartialContent AndAlso resumeFrom > 0 Then
                        resuming = True
                    ElseIf response.StatusCode = HttpStatusCode.RequestedRangeNotSatisfiable Then
                        IO.File.Delete(partialPath)
                        result.Status = LocalEngineDownloadStatus.Interrupted
                        Return result
                    ElseIf Not response.IsSuccessStatusCode Then
                        result.Status = LocalEngineDownloadStatus.HttpError
                        Return result
                    End If
                    Dim existing As Long = If(resuming, resumeFrom, 0)
                    ' For a 206 response, Content-Length counts only the remaining bytes, so the
                    ' expected total adds the bytes already on disk. For example, 30,000,000 on
                    ' disk plus a declared 70,000,000 gives a total of 100,000,000, and progress
                    ' starts near 30.
                    Dim declared As Long = response.Content.Headers.ContentLength.GetValueOrDefault(-1L)
                    If declared >= 0 AndAlso existing + declared > maxBytes Then
                        result.Status = LocalEngineDownloadStatus.TooLarge
                        Return result
                    End If
                    Dim total As Long = If(declared >= 0, existing + declared, -1L)
                    Using input = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult(),
                          output As New IO.FileStream(partialPath,
                              If(resuming, IO.FileMode.Append, IO.FileMode.Create),
                              IO.FileAccess.Write, IO.FileShare.Read)
                        ' With FileShare.Read, other readers can open the partial file while it
                        ' grows, but no other writer can.
                        Dim buffer(81919) As Byte
                        Dim written As Long = existing
                        Dim lastPercent As Integer = -1
                        Do
                            Dim count = input.ReadAsync(buffer, 0, buffer.Length, linked.Token) _
                                .GetAwaiter().GetResult()
                            If count <= 0 Then Exit Do
                            ' The count is raised before writing, so a chunk that would exceed
                            ' maxBytes is never written. The stream is disposed first because the
                            ' file cannot be deleted while this handle holds it open.
                            written += count
                            If written > maxBytes Then
                                output.Dispose()
                                IO.File.Delete(partialPath)
                                result.Status = LocalEngineDownloadStatus.TooLarge
                                Return result
                            End If
                            output.Write(buffer, 0, count)
                            ' Progress is reported only when the total is known. Integer division
                            ' makes the percentage step in whole numbers, and the callback fires
                            ' once per change rather than once per chunk.
                            If progressPercent IsNot Nothing AndAlso total > 0 Then
                                Dim pct = CInt(written * 100 \ total)
                                If pct <> lastPercent Then
                                    lastPercent = pct
                                    progressPercent.Invoke(pct)
                                End If
                            End If
                        Loop
                        ' A body shorter or longer than announced is reported as Interrupted, and
                        ' the partial file is kept so the next call can resume from its length.
                        If total >= 0 AndAlso written <> total Then
                            result.Status = LocalEngineDownloadStatus.Interrupted
                            Return result
                        End If
                    End Using
                    ' Ok is set only after the file stream has been closed by its Using block, so
                    ' the file is complete on disk when this status is seen.
                    result.Status = LocalEngineDownloadStatus.Ok
                End Using
            End Using
        Catch ex As Http.HttpRequestException
            If token.IsCancellationRequested Then
                result.Status = LocalEngineDownloadStatus.Cancelled
            ElseIf IO.File.Exists(partialPath) AndAlso New IO.FileInfo(partialPath).Length > 0 Then
                result.Status = LocalEngineDownloadStatus.Interrupted
            Else
                result.Status = LocalEngineDownloadStatus.Offline
            End If
        Catch ex As WebException
            If token.IsCancellationRequested Then
                result.Status = LocalEngineDownloadStatus.Cancelled
            ElseIf IO.File.Exists(partialPath) AndAlso New IO.FileInfo(partialPath).Length > 0 Then
                result.Status = LocalEngineDownloadStatus.Interrupted
            Else
                result.Status = LocalEngineDownloadStatus.Offline
            End If
        Catch ex As IO.IOException
            If token.IsCancellationRequested Then
                result.Status = LocalEngineDownloadStatus.Cancelled
            ElseIf IO.File.Exists(partialPath) AndAlso New IO.FileInfo(partialPath).Length > 0 Then
                result.Status = LocalEngineDownloadStatus.Interrupted
            Else
                result.Status = LocalEngineDownloadStatus.Offline
            End If
        Catch ex As AggregateException
            If token.IsCancellationRequested Then
                result.Status = LocalEngineDownloadStatus.Cancelled
            ElseIf IO.File.Exists(partialPath) AndAlso New IO.FileInfo(partialPath).Length > 0 Then
                result.Status = LocalEngineDownloadStatus.Interrupted
            Else
                result.Status = LocalEngineDownloadStatus.Offline
            End If
        Catch ex As OperationCanceledException
            If token.IsCancellationRequested Then
                result.Status = LocalEngineDownloadStatus.Cancelled
            ElseIf IO.File.Exists(partialPath) AndAlso New IO.FileInfo(partialPath).Length > 0 Then
                result.Status = LocalEngineDownloadStatus.Interrupted
            Else
                result.Status = LocalEngineDownloadStatus.Offline
            End If
        End Try
        Return result
    End Function
End Class
