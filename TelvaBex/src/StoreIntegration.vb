' Sends one signed JSON POST to a store endpoint and turns the outcome into a status, a failure
' category and a message for the user. VelratoStoreHttp.Post builds the timestamp, nonce and
' signature headers and sends once, with a 25-second limit and no automatic redirects. It records
' the status, server date, Retry-After and a cleaned store error code in a SilaStoreHttpResult,
' and maps transport exceptions to short failure codes instead. VelratoStoreConnectionTest.Run
' checks the endpoint text, key and secret, posts a fresh probe through Post, and hands the result
' to Describe. DescribeCode rebuilds a result from a stored failure code so the same Describe text
' is reused.
Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>طبقة نقل المتجر: طلب HTTPS موقّع واحد، يميّز أعطال الشبكة عن رد المتجر.</summary>
Public NotInheritable Class VelratoStoreHttp

    ''' <summary>
    ''' Process-wide flag so TLS 1.2 is OR-ed into ServicePointManager only on the first Post;
    ''' protocols that were already enabled stay enabled.
    ''' </summary>
    Private Shared tlsReady As Boolean

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps an exception to one of "tls", "dns", "timeout" or "connect"; Describe and DescribeCode
    ''' depend on these exact strings.
    ''' </summary>
    Private Shared Function ClassifyFailure(ex As Exception) As String
        ' بعض المكاتب تلف الاستثناء: نمشي على السلسلة الكاملة للتمييز.
        Dim current As Exception = ex
        ' Walks outward to inward through InnerException, and the first exception that matches
        ' decides the result; a WebException with an unlisted status falls through to its inner
        ' exception.
        While current IsNot Nothing
            If TypeOf current Is AuthenticationException Then Return "tls"
            Dim webEx = TryCast(current, WebException)
            If webEx IsNot Nothing Then
                Select Case webEx.Status
                    Case WebExceptionStatus.NameResolutionFailure : Return "dns"
                    Case WebExceptionStatus.TrustFailure, WebExceptionStatus.SecureChannelFailure : Return "tls"
                    Case WebExceptionStatus.Timeout : Return "timeout"
                End Select
            End If
            Dim socketEx = TryCast(current, SocketException)
            If socketEx IsNot Nothing Then
                ' HostNotFound or NoData means the name did not resolve; any other socket error,
                ' such as a refused connection, counts as "connect".
                If socketEx.SocketErrorCode = SocketError.HostNotFound OrElse socketEx.SocketErrorCode = SocketError.NoData Then Return "dns"
                Return "connect"
            End If
            current = current.InnerException
        End While
        ' An exception chain with no recognised type, or an empty one, falls back to "connect".
        Return "connect"
    End Function

    ''' <summary>ينفّذ طلب POST واحداً لنقطة نهاية المتجر؛ لا وصول دائري ولا إعادة محاولة هنا.</summary>
    Public Shared Async Function Post(endpoint As Uri, key As Guid, secret As String, body As Byte(),
                                      token As CancellationToken, Optional transport As HttpMessageHandler = Nothing) As Task(Of SilaStoreHttpResult)
        If Not tlsReady Then
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            tlsReady = True
        End If
        Dim result As New SilaStoreHttpResult()
        Dim stamp As Long = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        Dim timestamp As String = stamp.ToString(CultureInfo.InvariantCulture)
        ' Timestamp and nonce are made once and reused both in the headers and in the Sign input,
        ' so the store can recompute the same signature.
        Dim nonce As String = VelratoStoreProtocol.Nonce()
        Try
            Dim owned As HttpMessageHandler = transport
            If owned Is Nothing Then
                ' Redirects are turned off so a 3xx reaches the status check below and is
                ' reported, instead of being followed silently.
                owned = New HttpClientHandler() With {.AllowAutoRedirect = False}
            End If
            ' The handler is disposed only when it was created here; a handler passed in by the
            ' caller (disposeHandler False) is left open for the caller to reuse.
            Using ownedScope As IDisposable = If(transport Is Nothing, owned, Nothing)
                ' HttpClient's 25-second Timeout surfaces as an OperationCanceledException while
                ' the caller's token is still unset, and the catch below turns that into
                ' "timeout".
                Using client As New HttpClient(owned, disposeHandler:=transport Is Nothing) With {.Timeout = TimeSpan.FromSeconds(25)}
                    Using request As New HttpRequestMessage(HttpMethod.Post, endpoint)
                        request.Content = New ByteArrayContent(body)
                        request.Content.Headers.ContentType = New System.Net.Http.Headers.MediaTypeHeaderValue("application/json")
                        request.Headers.Add("X-Velrato-Key-Id", key.ToString())
                        request.Headers.Add("X-Velrato-Timestamp", timestamp)
                        request.Headers.Add("X-Velrato-Nonce", nonce)
                        request.Headers.Add("X-Velrato-Signature", VelratoStoreProtocol.Sign(secret, timestamp, nonce, body))
                        Dim response As HttpResponseMessage = Await client.SendAsync(request, token).ConfigureAwait(False)
                        Using response
                            ' Any HTTP response, even an error, leaves Failure unset except for
                            ' 3xx; Failure is set mainly when no response arrives, and then Status
                            ' stays 0.
                            result.Status = CInt(response.StatusCode)
                            If response.Headers.Date IsNot Nothing Then result.ServerDate = response.Headers.Date
                            If response.Headers.RetryAfter IsNot Nothing Then
                                If response.Headers.RetryAfter.Delta IsNot Nothing Then result.RetryAfterSeconds = response.Headers.RetryAfter.Delta.Value.TotalSeconds
                                ' A Retry-After given as a date becomes the seconds left from now,
                                ' so a date 90 s ahead gives 90.
                                If response.Headers.RetryAfter.Date IsNot Nothing Then result.RetryAfterSeconds = (response.Headers.RetryAfter.Date.Value - DateTimeOffset.UtcNow).TotalSeconds
                            End If
                            If result.Status >= 300 AndAlso result.Status < 400 Then result.Failure = "redirect"
                            ' Only error responses are read, and only short JSON-looking bodies,
                            ' so a large or HTML error page is never parsed.
                            If result.Status >= 400 AndAlso response.Content IsNot Nothing Then
                                Dim bodyText As String = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                                If bodyText IsNot Nothing AndAlso bodyText.Length < 4096 AndAlso bodyText.TrimStart().StartsWith("{") Then
                                    Try
                                        Dim code As JToken = JObject.Parse(bodyText)("code")
                                        If code IsNot Nothing AndAlso code.Type = JTokenType.String Then
                                            ' Keeps only lowercase letters, digits and
                                            ' underscores, so "timestamp_outside_window" stays as
                                            ' it is, while "Bad-Code" becomes "adode"; the result
                                            ' is then cut to 60 characters.
                                            Dim safe As String = Regex.Replace(CStr(code), "[^a-z0-9_]", "")
                                            result.StoreCode = safe.Substring(0, Math.Min(60, safe.Length))
                                        End If
                                    Catch qEx As JsonException
                                        ' رد غير معياري: يكفي الرمز العام.
                                    End Try
                                End If
                            End If
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As OperationCanceledException When Not token.IsCancellationRequested
            result.Failure = "timeout"
        Catch ex As HttpRequestException
            result.Failure = ClassifyFailure(ex)
        End Try
        Return result
    End Function
End Class

''' <summary>اختبار الاتصال اليدوي: تعريف أوضح للمتجر بموصّل المختبر.</summary>
Public NotInheritable Class VelratoStoreConnectionTest

    Public Const ProbeEventType As String = "velrato.connection.test"

    Private Sub New()
    End Sub

    ''' <summary>ظرف اختبار صالح عرضياً؛ المتجر يتحقق من توقيعه ثم يرد ولا يحفظه.</summary>
    Public Shared Function ProbeBody() As Byte()
        ' A new Guid is used on each call, so repeated tests do not reuse the same event id.
        Return VelratoStoreProtocol.Envelope(Guid.NewGuid(), ProbeEventType, 1L, New JObject(), Date.UtcNow)
    End Function

    ''' <summary>رسالة عربية طبية عملية حسب نوع فشل النقل أو الرد.</summary>
    Public Shared Function Describe(result As SilaStoreHttpResult) As String
        If result Is Nothing Then Return ""
        ' The probe is expected to be rejected as content once its signature is accepted, which is
        ' why 400 and 422 are reported as success next to 200 and 202.
        Select Case result.Status
            Case 400, 422
                Return "نجح الاتصال: المتجر تعرّف على الموصل وقَبِل التوقيع " &
                       "(الرد " & result.Status.ToString(CultureInfo.InvariantCulture) & " متوقع لرسالة الاختبار)."
            Case 200, 202
                Return "نجح الاتصال: استلم المتجر الإشعار."
            Case 401
                ' StoreCode is compared with the cleaned value from Post, so only an exact
                ' lowercase code picks the clock message.
                If result.StoreCode = "timestamp_outside_window" Then
                    Return "المتجر يعرف الموصل لكن ساعة هذا الجهاز تختلف عن المتجر بأكثر من 5 دقائق؛ اضبط الوقت والمنطقة الزمنية ثم أعد المحاولة."
                End If
                Return "المتجر رفض معرف الموصل أو مفتاح التوقيع. انسخهما من جديد من صفحة الموصل؛ المفتاح يظهر مرة واحدة فقط بعد «Generate / rotate secret»."
            Case 403
                Return "الموصل موجود لكنه غير مفعّل في المتجر؛ اطلب من مسؤول المتجر تفعيله."
            Case 404
                If result.StoreCode = "tenant_not_found" Then
                    Return "وصلنا إلى خادم المتجر لكن هذا النطاق لا يخص متجرًا نشطًا؛ تحقق من اسم النطاق في الرابط."
                End If
                Return "الرابط غير صحيح: يجب أن ينتهي بـ /api/v1/store-events/ وبالشرطة الأخيرة."
            Case 405, 415
                Return "الرابط لا يشير إلى صفحة استقبال الإشعارات؛ يجب أن ينتهي بـ /api/v1/store-events/."
            Case 409
                Return If(result.StoreCode = "event_id_conflict",
                    "المتجر رفض معرف الإشعار لأنه استُعمل بمحتوى آخر؛ أبلغ مهندس نوفيكس.",
                    "تكرار رمز الطلب؛ أعد المحاولة.")
            Case 413
                Return "المتجر رفض حجم الرسالة."
            Case 429
                Return "المتجر يحدّ عدد الطلبات (120 في الدقيقة)؛ انتظر دقيقة ثم أعد المحاولة."
        End Select
        ' Codes with no case of their own go through range checks in order: 3xx, then 5xx, then
        ' Status 0 or less (no response), where Failure picks the text.
        If result.Status >= 300 AndAlso result.Status < 400 Then
            Return "الخادم يعيد التوجيه؛ استخدم الرابط النهائي كما يظهر في صفحة الموصل (https)."
        End If
        If result.Status >= 500 Then
            Return "خادم المتجر يعمل لكنه لا يستطيع الحفظ الآن (HTTP " & result.Status.ToString(CultureInfo.InvariantCulture) &
                   ")؛ أعد المحاولة لاحقًا أو راجع مهندس المتجر."
        End If
        If result.Status <= 0 Then
            Select Case result.Failure
                Case "dns" : Return "تعذر العثور على عنوان الخادم؛ تحقق من كتابة النطاق والاتصال بالإنترنت."
                Case "tls" : Return "شهادة الأمان للمتجر غير موثوقة على هذا الجهاز؛ لا تتجاوزها، أبلغ مهندس المتجر."
                Case "timeout" : Return "انتهت مهلة الاتصال (25 ثانية)؛ المتجر بطيء أو جدار الحماية يمنع الاتصال."
                Case Else : Return "تعذر الوصول إلى الخادم؛ المتجر متوقف أو جدار الحماية يمنع الاتصال."
            End Select
        End If
        ' Reached by 1xx, 2xx other than 200/202, and unlisted 4xx codes.
        Return "رد غير متوقع من المتجر: HTTP " & result.Status.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>يصف رمز فشل الاستعلام (لوحة العمليات) بالنص ذاته المستخدم في اختبار الاتصال.</summary>
    Public Shared Function DescribeCode(code As String) As String
        If String.IsNullOrWhiteSpace(code) Then Return ""
        Dim result As New SilaStoreHttpResult()
        ' "HTTP_404" gives Status 404 and the 404 text; a code without exactly three digits does
        ' not match.
        Dim httpMatch = Regex.Match(code, "^HTTP_(\d{3})$")
        If httpMatch.Success Then
            result.Status = Integer.Parse(httpMatch.Groups(1).Value, CultureInfo.InvariantCulture)
        ElseIf code = "nonce_replayed" OrElse code = "event_id_conflict" Then
            result.Status = 409
            result.StoreCode = code
        Else
            ' Every other code leaves Status 0, so Describe uses the no-response texts; only
            ' "timeout" keeps its own message.
            result.Failure = If(code = "timeout", "timeout", "connect")
        End If
        Return Describe(result)
    End Function

    ''' <summary>
    ''' Result of Run; Result stays Nothing when input checks fail before any request is sent.
    ''' </summary>
    Public Class Outcome
        Public Property Success As Boolean
        Public Property Result As SilaStoreHttpResult
        Public Property Message As String = ""
        ''' <summary>
        ''' Local time minus the server's Date header in seconds; positive means this machine is
        ''' ahead. It stays Nothing when the server sent no Date.
        ''' </summary>
        Public Property ClockSkewSeconds As Double?
    End Class

    ''' <summary>يتحقق من النطاق والمفتاح ويرسل اختبار توقيع ويعيد نتيجة مفهومة.</summary>
    Public Shared Async Function Run(endpointText As String, key As Guid, secret As String, allowLocalHttp As Boolean,
                                     token As CancellationToken, Optional transport As HttpMessageHandler = Nothing) As Task(Of Outcome)
        Dim outcome As New Outcome()
        Dim endpoint As Uri
        Try
            ' Endpoint reports a bad URL by throwing InvalidOperationException, whose message is
            ' shown to the user as it is.
            endpoint = VelratoStoreProtocol.Endpoint(endpointText, allowLocalHttp)
        Catch ex As InvalidOperationException
            outcome.Message = ex.Message
            Return outcome
        End Try
        If key = Guid.Empty Then
            outcome.Message = "معرف الموصل غير صالح."
            Return outcome
        End If
        ' Secrets shorter than 32 characters are rejected before any network call.
        If String.IsNullOrWhiteSpace(secret) OrElse secret.Length < 32 Then
            outcome.Message = "مفتاح التوقيع غير صالح"
            Return outcome
        End If
        outcome.Result = Await VelratoStoreHttp.Post(endpoint, key, secret, ProbeBody(), token, transport).ConfigureAwait(False)
        If outcome.Result.ServerDate IsNot Nothing Then
            ' Taken right after the response, so it also includes the request's travel time.
            outcome.ClockSkewSeconds = (DateTimeOffset.UtcNow - outcome.Result.ServerDate.Value).TotalSeconds
        End If
        outcome.Success = (outcome.Result.Status = 422 OrElse outcome.Result.Status = 400 OrElse outcome.Result.Status = 200 OrElse outcome.Result.Status = 202)
        outcome.Message = Describe(outcome.Result)
        ' ساعة الموصّل مسؤولية المختبر؛ هنا نحذره قبل حافة النافذة.
        If outcome.Success AndAlso outcome.ClockSkewSeconds IsNot Nothing AndAlso Math.Abs(outcome.ClockSkewSeconds.Value) > 240 Then
            outcome.Message &= " تنبيه: ساعة هذا الجهاز تختلف عن خادم المتجر بنحو " &
                CInt(Math.Abs(outcome.ClockSkewSeconds.Value) / 60.0).ToString(CultureInfo.InvariantCulture) &
                " دقيقة؛ اضبطها قبل أن يتجاوز الفرق 5 دقائق."
        End If
        Return outcome
    End Function
End Class
