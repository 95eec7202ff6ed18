Imports System.Net
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Testable deliverable-protocol rules.
''' </summary>
Public NotInheritable Class VelratoStoreProtocol
    Public Const EventsPath As String = "/api/v1/store-events/"
    Private Shared ReadOnly loopbackCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Public Shared Function Sign(secret As String, timestamp As String, nonce As String, body As Byte()) As String
        ' The signed bytes are the timestamp, LF, the nonce, LF, then the body. The receiver must
        ' rebuild exactly this sequence, so separators and order cannot change.
        Dim metadata = Encoding.UTF8.GetBytes(timestamp & ChrW(10) & nonce & ChrW(10))
        Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes(secret))
            ' The output is "sha256=" followed by 64 lowercase hex digits.
            Return "sha256=" & BitConverter.ToString(hmac.ComputeHash(metadata.Concat(body).ToArray())).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    Public Shared Function Nonce() As String
        ' 24 bytes encode to exactly 32 Base64 characters with no padding, and the alphabet is
        ' then made URL-safe.
        Dim bytes(23) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return Convert.ToBase64String(bytes).TrimEnd("="c).Replace("+", "-").Replace("/", "_")
    End Function

    Public Shared Function Envelope(id As Guid, eventType As String, revision As Long, data As JObject, at As Date) As Byte()
        If revision <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(revision))
        ' This builds compact JSON with the time in UTC to the millisecond. Sign hashes raw bytes,
        ' so reserializing this body would change its signature.
        Dim payload = New JObject() From {{"version", "1"}, {"event_id", id.ToString()}, {"event_type", eventType}, {"occurred_at", at.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)}, {"entity_version", revision}, {"data", data}}
        Return Encoding.UTF8.GetBytes(payload.ToString(Formatting.None))
    End Function

    ''' <summary>
    ''' 200 and 202 are delivered and 401 and 403 pause. Status 0, 429, 5xx and a replayed nonce
    ''' stay pending, and everything else fails. The code match is case-sensitive.
    ''' </summary>
    Public Shared Function DeliveryAction(status As Integer, code As String) As String
        If status = 200 OrElse status = 202 Then
            Return "delivered"
        ElseIf status = 401 OrElse status = 403 Then
            Return "paused"
        ElseIf status = 0 OrElse status = 429 OrElse status >= 500 OrElse (status = 409 AndAlso code = "nonce_replayed") Then
            Return "pending"
        Else
            Return "failed"
        End If
    End Function

    Public Shared Function RetrySeconds(attempt As Integer) As Integer
        Dim delays = {5, 30, 120, 600, 1200, 2400, 3600}
        ' Attempt 1 waits 5 s and attempt 3 waits 120 s. Attempt 7 and later stay at 3600 s, and
        ' attempts below 1 get 5 s.
        Return delays(Math.Min(delays.Length - 1, Math.Max(0, attempt - 1)))
    End Function

    ''' <summary>
    ''' Returns a canonical store events endpoint.  Certificate validation remains mandatory for every
    ''' remote URL; only a loopback host may use plain HTTP for a local sandbox connector.
    ''' </summary>
    Public Shared Function Endpoint(value As String, Optional allowLocalHttp As Boolean = False) As Uri
        Dim parsed As Uri = Nothing
        ' The path must equal EventsPath exactly, case included.
        If Not Uri.TryCreate(NormalizeEndpoint(value), UriKind.Absolute, parsed) OrElse parsed.UserInfo <> "" OrElse parsed.Query <> "" OrElse parsed.Fragment <> "" OrElse parsed.AbsolutePath <> EventsPath Then
            Throw New InvalidOperationException("أدخل رابط HTTPS الكامل المنتهي بـ /api/v1/store-events/")
        End If
        ' يُقبل اسم مع نقطة دالة على خادم ويب، أو loopback محلي.
        ' أي شيء آخر لا نقطة فيه ولا loopback غالبًا خطأ.
        If Not parsed.Host.Contains(".") AndAlso Not parsed.IsLoopback AndAlso Not parsed.Host.EndsWith("localhost", StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("اكتب نطاق المتجر كاملًا، مثل mystore.example؛ يكمل سيلا الباقي وحده.")
        If parsed.Scheme = "https" Then Return parsed
        ' Plain HTTP needs both the caller's opt-in and a host that IsLoopbackHost confirms.
        If parsed.Scheme = "http" AndAlso allowLocalHttp AndAlso IsLoopbackHost(parsed) Then Return parsed
        Throw New InvalidOperationException(If(parsed.Scheme = "http", "الرابط يجب أن يبدأ بـ https://؛ يُسمح بـ http فقط لمتجر تجريبي على هذا الجهاز", "أدخل رابط HTTPS الكامل المنتهي بـ /api/v1/store-events/"))
    End Function

    ''' <summary>
    ''' Accepts the exact events endpoint, the endpoint without trailing slash, or a store host supplied
    ''' by the user.  A partially supplied path is normalized to the deliverable protocol path.
    ''' </summary>
    Public Shared Function NormalizeEndpoint(value As String) As String
        ' This strips quotes, angle brackets and guillemets that come along with pasted links.
        Dim candidate = (If(value, "")).Trim().Trim(""""c, "'"c, "<"c, ">"c, "«"c, "»"c, " "c).Trim
        If candidate = "" Then Return ""

        ' يشيل مسافات داخلية ناتجة عن النسخ العرضي.
        ' المسافات لا تظهر بصريًا داخل حقل السطر الواحد، فلن يلاحظها المستخدم ولن يستطيع الاتصال.
        candidate = Regex.Replace(candidate, "\s+", "")

        If Not Regex.IsMatch(candidate, "^[a-zA-Z][a-zA-Z0-9+.\-]*://") Then
            Dim hostName = candidate.Split("/"c, "?"c, "#"c)(0).Split(":"c)(0).ToLowerInvariant()
            candidate = If(hostName = "localhost" OrElse hostName = "127.0.0.1" OrElse hostName.EndsWith(".localhost", StringComparison.Ordinal), "http://", "https://") & candidate
        End If

        Dim parsed As Uri = Nothing
        ' Unparseable input is returned unchanged, so the parse in Endpoint rejects it.
        If Not Uri.TryCreate(candidate, UriKind.Absolute, parsed) OrElse (parsed.Scheme <> "https" AndAlso parsed.Scheme <> "http") OrElse parsed.Host = "" Then Return candidate

        Dim path = parsed.AbsolutePath
        ' Any other path becomes EventsPath. A longer path under it is kept here and later
        ' rejected by Endpoint.
        If Not path.StartsWith(EventsPath.TrimEnd("/"c), StringComparison.OrdinalIgnoreCase) Then path = EventsPath
        If path.Equals(EventsPath.TrimEnd("/"c), StringComparison.OrdinalIgnoreCase) Then path = EventsPath
        If path.Equals(EventsPath, StringComparison.OrdinalIgnoreCase) Then path = EventsPath
        Dim hostCanonical = parsed.Host.ToLowerInvariant().TrimEnd("."c)
        Dim portPart = If(parsed.IsDefaultPort, "", ":" & parsed.Port.ToString(Globalization.CultureInfo.InvariantCulture))
        Return $"{parsed.Scheme}://{hostCanonical}{portPart}{path}"
    End Function

    ''' <summary>
    ''' Validates only the host-like shape.  This deliberately does not enforce the deliverable store path.
    ''' </summary>
    Public Shared Function LooksLikeStoreHost(value As String) As Boolean
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(NormalizeEndpoint(value), UriKind.Absolute, parsed) Then Return False
        Return parsed.Host.Contains(".") OrElse parsed.IsLoopback OrElse parsed.Host.EndsWith("localhost", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Detects local-development URLs; Uri.IsLoopback alone misses .localhost names.
    ''' </summary>
    Public Shared Function IsLoopbackHost(uri As Uri) As Boolean
        If uri.IsLoopback Then Return True
        Dim host = uri.DnsSafeHost
        If host.EndsWith(".localhost", StringComparison.OrdinalIgnoreCase) Then Return True
        Dim isLoopback As Boolean
        ' Entries are never removed, so a result holds for the life of the process, including
        ' false after a timeout.
        SyncLock loopbackCache
            If loopbackCache.TryGetValue(host, isLoopback) Then Return isLoopback
        End SyncLock

        isLoopback = False
        Try
            Dim lookup = Dns.GetHostAddressesAsync(host)
            If lookup.Wait(2000) AndAlso lookup.Result.Length > 0 Then
                ' This waits up to 2 s. The host counts as loopback only when every resolved
                ' address is loopback.
                isLoopback = lookup.Result.All(Function(a) IPAddress.IsLoopback(a))
            End If
        Catch ex As Exception
            isLoopback = False
        End Try

        SyncLock loopbackCache
            loopbackCache(host) = isLoopback
        End SyncLock
        Return isLoopback
    End Function

    ''' <summary>
    ''' 위 용량에서 threshold 위 잔량만 unitFactor 단위로 내림 계산.
    ''' </summary>
    Public Shared Function Available(balance As Decimal?, threshold As Decimal, unitFactor As Decimal) As Decimal
        If threshold < 0D OrElse unitFactor <= 0D Then Throw New ArgumentOutOfRangeException()
        If Not balance.HasValue Then Return 0D
        ' The result keeps three decimals, truncated and floored at zero: balance 10.5, threshold
        ' 2 and factor 3 give 2.833. A null balance gives 0.
        Return Math.Max(0D, Decimal.Truncate((balance.Value - threshold) / unitFactor * 1000D) / 1000D)
    End Function
End Class
