''' <summary>
''' Shared helpers only; the private constructor blocks instances. Each chain walk below visits at
''' most eight links (depth 0 to 7), so a deeper cause is never seen.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppFailureDiagnostics

    Private Sub New()
    End Sub

    ''' <summary>
    ''' English reference code in, fixed Arabic out. No server wording ever reaches the
    ''' client. Only the refusals the user can act on get dedicated copy; everything else
    ''' collapses to the one neutral fallback.
    ''' </summary>
    Friend Shared Function SeatRefusalUserMessage(denialCode As String) As String
        ' A null code is treated as empty and falls to the Case Else copy.
        Select Case If(denialCode, String.Empty)
            Case "RESOURCE_NOT_ACTIVE"
                Return "رقم واتساب المتصل غير مسجّل في اشتراكك، ومقاعد واتساب فيه مستعملة لأرقام أخرى. تواصل مع alronor لنقل المقعد إلى هذا الرقم."
            Case "IDENTITY", "RESOURCE_IDENTITY_REQUIRED"
                Return "تم الربط، وجارٍ التحقق من رقم واتساب. انتظر قليلًا."
            Case "STALE_CONTEXT", "RESET_PENDING", "SELECT_COMPANY_FIRST"
                Return "تعذر تأكيد اشتراك واتساب الآن. ستُعاد المحاولة تلقائيًا."
            Case Else
                Return "خدمة واتساب غير مفعّلة لهذا النشاط في اشتراكك بعد. تواصل مع alronor لتفعيلها."
        End Select
    End Function

    ''' <summary>
    ''' Render a runtime refusal (or the caller-identity-unavailable channel) the same way.
    ''' Walks the bounded exception chain; a bare seat-required signal surfaces as the
    ''' seat-required copy since that is the real remedy, otherwise a neutral retry line.
    ''' </summary>
    Friend Shared Function SeatRefusalUserMessage(exception As Exception) As String
        Dim seatRequired As Boolean = False
        Dim current As Exception = exception
        For depth As Integer = 0 To 7
            If current Is Nothing Then Exit For
            Dim refusal = TryCast(current, VelratoWhatsAppSeatRefusedException)
            ' The first seat refusal found wins, even over a seat-required signal seen on an outer
            ' link.
            If refusal IsNot Nothing Then Return SeatRefusalUserMessage(refusal.DenialCode)
            ' The match is ordinal and exact, so a message with extra text or different case does
            ' not count.
            If TypeOf current Is InvalidOperationException AndAlso
               String.Equals(current.Message, "WA_RESOURCE_SEAT_REQUIRED", StringComparison.Ordinal) Then
                seatRequired = True
            End If
            current = current.InnerException
        Next
        ' An empty code reaches the Case Else copy, which is the seat-required wording.
        If seatRequired Then Return SeatRefusalUserMessage(String.Empty)
        Return "تعذر التحقق من رقم واتساب المتصل الآن. ستُعاد المحاولة تلقائيًا."
    End Function

    ''' <summary>
    ''' Which seat-integrity refusal (if any) an exception represents, as a small
    ''' allow-listed code for advisory reporting; Nothing for a missing or cancelled
    ''' operation and for retryable client races.
    ''' </summary>
    Friend Shared Function SeatRefusalDiagnosticCode(exception As Exception) As String
        If exception Is Nothing Then Return Nothing
        ' Only the outermost exception is checked for cancellation; a wrapped cancellation is
        ' walked like any other link.
        If TypeOf exception Is OperationCanceledException Then Return Nothing
        Dim current As Exception = exception
        Dim seatRequired As Boolean = False
        For depth As Integer = 0 To 7
            If current Is Nothing Then Exit For
            Dim refusal = TryCast(current, VelratoWhatsAppSeatRefusedException)
            If refusal IsNot Nothing Then
                Select Case If(refusal.DenialCode, String.Empty)
                    Case "STALE_CONTEXT", "RESET_PENDING", "SELECT_COMPANY_FIRST"
                        ' Retryable client races, never reported.
                        Return Nothing
                    ' An empty or null denial code maps to SEAT_REQUIRED. The retryable codes
                    ' above have already returned Nothing.
                    Case ""
                        Return "SEAT_REQUIRED"
                End Select
                Dim code As String = refusal.DenialCode
                ' A code over 60 characters, or one with anything but upper-case letters, digits
                ' and underscore, collapses to SEAT_REFUSED. \z also rejects a trailing newline,
                ' so only a short token reaches the report tag.
                If code.Length > 60 OrElse Not System.Text.RegularExpressions.Regex.IsMatch(code, "\A[A-Z0-9_]+\z") Then
                    Return "SEAT_REFUSED"
                End If
                Return code
            End If
            If TypeOf current Is InvalidOperationException AndAlso
               String.Equals(current.Message, "WA_RESOURCE_SEAT_REQUIRED", StringComparison.Ordinal) Then
                seatRequired = True
            End If
            current = current.InnerException
        Next
        If seatRequired Then Return "SEAT_REQUIRED"
        ' No refusal and no seat-required signal within eight links gives IDENTITY_UNAVAILABLE,
        ' even for an unrelated exception.
        Return "IDENTITY_UNAVAILABLE"
    End Function

    ''' <summary>
    ''' Single wiring point for the out-of-band reporting channel.
    ''' </summary>
    Friend Shared Property SeatRefusalReporter As Action(Of String)

    Private Shared ReadOnly SeatRefusalReportLock As New Object()
    ''' <summary>
    ''' Ordinal keys: one entry per distinct code, holding the time of its last report.
    ''' </summary>
    Private Shared ReadOnly SeatRefusalReportedAt As Dictionary(Of String, DateTime) =
        New Dictionary(Of String, DateTime)(StringComparer.Ordinal)

    ''' <summary>
    ''' Report a seat refusal at most once per allow-listed code per 24h. A failure while
    ''' reporting is swallowed always, so this can never reach the caller's result.
    ''' </summary>
    Friend Shared Function TryReportSeatRefusal(
            exception As Exception,
            nowUtc As DateTime,
            report As Action(Of String)) As Boolean
        Try
            Dim code As String = SeatRefusalDiagnosticCode(exception)
            ' Nothing is recorded when there is no code or no reporter, so a later call with a
            ' reporter still reports.
            If code Is Nothing OrElse report Is Nothing Then Return False
            SyncLock SeatRefusalReportLock
                Dim lastReported As DateTime
                ' Suppressed only when nowUtc is 0 to under 24h after the stored time. Example:
                ' reported at 10:00; 09:59 next day is suppressed, 10:00 next day reports. A
                ' nowUtc earlier than the stored time also reports.
                If SeatRefusalReportedAt.TryGetValue(code, lastReported) AndAlso
                   nowUtc >= lastReported AndAlso (nowUtc - lastReported) < TimeSpan.FromHours(24) Then
                    Return False
                End If
                ' The time is stored before report runs, so a throwing reporter still silences
                ' that code for 24h.
                SeatRefusalReportedAt(code) = nowUtc
            End SyncLock
            ' Tagged so it is findable in the diagnostic log.
            report("WHATSAPP_SEAT_" & code)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Clears the reported-once memory.</summary>
    Friend Shared Sub ResetSeatRefusalReports()
        SyncLock SeatRefusalReportLock
            SeatRefusalReportedAt.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Convert a low-level exception into a redacted provider failure. Never echoes a key,
    ''' request body, header, response content, or stack. Only the HTTP status code is used
    ''' from the transport, and only as classification data.
    ''' </summary>
    Friend Shared Function FromException(exception As Exception, fallbackCode As String, fallbackMessage As String) As VelratoWhatsAppProviderException
        Dim code As String = fallbackCode
        Dim message As String = fallbackMessage
        Dim httpStatus As Integer? = Nothing
        Dim exceptionType As String = "Exception"

        Dim current As Exception = exception
        For depth As Integer = 0 To 7
            If current Is Nothing Then Exit For
            Dim alreadyClassified = TryCast(current, VelratoWhatsAppProviderException)
            ' An already-classified link is returned as is, dropping whatever outer links set.
            If alreadyClassified IsNot Nothing Then Return alreadyClassified

            ' Ends as the type name of the deepest link visited.
            exceptionType = current.GetType().Name
            Dim web = TryCast(current, Net.WebException)
            If web IsNot Nothing Then
                Dim webResponse = TryCast(web.Response, Net.HttpWebResponse)
                ' A real response status replaces one parsed from message text on an outer link.
                If webResponse IsNot Nothing Then httpStatus = CInt(webResponse.StatusCode)
                code = "WA_SEND_NETWORK_ERROR"
                message = "تعذر الاتصال بمزود واتساب أثناء الإرسال؛ تحقق من اتصال الإنترنت."
                ' These statuses, and any status not listed, keep the generic network code. A
                ' deeper recognised exception overwrites code and message, so the innermost match
                ' decides.
                Select Case web.Status
                    Case Net.WebExceptionStatus.ServerProtocolViolation,
                         Net.WebExceptionStatus.KeepAliveFailure,
                         Net.WebExceptionStatus.Pending
                        Exit Select
                    Case Net.WebExceptionStatus.NameResolutionFailure,
                         Net.WebExceptionStatus.ProxyNameResolutionFailure
                        code = "WA_SEND_DNS_ERROR"
                        message = "تعذر الوصول إلى عنوان مزود واتساب؛ تحقق من DNS والوكيل في جهاز الإرسال."
                    Case Net.WebExceptionStatus.TrustFailure,
                         Net.WebExceptionStatus.SecureChannelFailure
                        code = "WA_SEND_TLS_ERROR"
                        message = "تعذر إنشاء اتصال آمن بمزود واتساب؛ تحقق من شهادة الاتصال وإعدادات الجهاز."
                    Case Net.WebExceptionStatus.Timeout
                        code = "WA_SEND_TIMEOUT"
                        message = "انتهت مهلة الإرسال؛ لا يمكن تأكيد قبول الرسالة."
                End Select
            ElseIf TypeOf current Is TimeoutException OrElse TypeOf current Is OperationCanceledException Then
                code = "WA_SEND_TIMEOUT"
                message = "انتهت مهلة الإرسال أو انقطع انتظاره؛ لا يمكن تأكيد قبول الرسالة."
            ElseIf TypeOf current Is Security.Authentication.AuthenticationException Then
                code = "WA_SEND_TLS_ERROR"
                message = "تعذر إنشاء اتصال آمن بمزود واتساب؛ تحقق من شهادة الاتصال وإعدادات الجهاز."
            ElseIf current.GetType().FullName = "System.Net.Http.HttpRequestException" Then
                code = "WA_SEND_NETWORK_ERROR"
                message = "تعذر إكمال طلب الإرسال إلى مزود واتساب."
            ElseIf current.GetType().Namespace = "Newtonsoft.Json" Then
                code = "WA_SEND_RESPONSE_INVALID"
                message = "تعذر قراءة استجابة مزود واتساب؛ راجع توافق مكتبة الإرسال مع المزود."
            ElseIf TypeOf current Is BadImageFormatException Then
                code = "WA_VENDOR_RUNTIME_ARCHITECTURE"
                message = "تعذر تحميل مكوّن واتساب بسبب اختلاف معمارية التشغيل."
            ElseIf TypeOf current Is IO.FileNotFoundException OrElse
                   TypeOf current Is IO.FileLoadException OrElse
                   TypeOf current Is TypeInitializationException Then
                code = "WA_VENDOR_RUNTIME_UNAVAILABLE"
                message = "تعذر تحميل أحد مكونات واتساب؛ تحقق من اكتمال مكتبات نسخة البرنامج."
            ElseIf TypeOf current Is InvalidOperationException Then
                ' A client-side semantic guard above the transport. A message that is a
                ' bounded internal "WA_..." code is adopted as the failure code.
                If System.Text.RegularExpressions.Regex.IsMatch(
                       If(current.Message, ""), "\AWA_[A-Z0-9_]{1,72}\z") Then
                    code = current.Message
                End If
            End If

            ' Takes a 4xx/5xx after "HTTP", "HTTP/1.1", "status" or "status code", with optional
            ' ':' or '='. Example: "Response status code: 429" gives 429. A parsed status never
            ' replaces one already found.
            Dim statusMatch = System.Text.RegularExpressions.Regex.Match(
                If(current.Message, ""),
                "(?i)(?:\bHTTP(?:/\d(?:\.\d)?)?\s*[:=]?\s*|\bstatus(?:\s+code)?\s*[:=]?\s*)([45]\d{2})\b")
            If statusMatch.Success AndAlso Not httpStatus.HasValue Then
                httpStatus = Integer.Parse(statusMatch.Groups(1).Value,
                                            System.Globalization.CultureInfo.InvariantCulture)
            End If

            current = current.InnerException
        Next

        ' Any status overrides every code chosen above; a timeout wrapping a 503 becomes
        ' WA_SEND_HTTP_503.
        If httpStatus.HasValue Then
            code = "WA_SEND_HTTP_" & httpStatus.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Select Case httpStatus.Value
                Case 401
                    message = "رفض مزود واتساب بيانات اعتماد طلب الإرسال (HTTP 401)."
                Case 403
                    message = "رفض مزود واتساب صلاحية طلب الإرسال (HTTP 403)."
                Case 404
                    message = "لم يجد مزود واتساب المورد المطلوب للإرسال (HTTP 404)."
                Case 422
                    message = "رفض مزود واتساب بيانات طلب الإرسال؛ يلزم مراجعة المستلم والمرفق وإعدادات الجلسة (HTTP 422)."
                Case 429
                    message = "أبلغ مزود واتساب عن تجاوز حد الطلبات (HTTP 429)."
                Case Else
                    message = "تعذر إكمال الإرسال؛ أعاد مزود واتساب HTTP " & httpStatus.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) & "."
            End Select
        End If

        ' Keeps only ASCII letters, digits and underscore, capped at 60, so TechnicalStatus
        ' accepts the detail.
        Dim safeType As String = System.Text.RegularExpressions.Regex.Replace(exceptionType, "[^A-Za-z0-9_]", "")
        If safeType.Length > 60 Then safeType = safeType.Substring(0, 60)

        Return New VelratoWhatsAppProviderException(
            code,
            message,
            httpStatus,
            Nothing,
            "Exception=" & safeType)
    End Function

    ''' <summary>
    ''' Session management (create / delete / list) is an administrative REST path. This maps
    ''' a provider failure of that path to a user-actionable WA_SESSION_* code and Arabic
    ''' message, writing them into <paramref name="code"/>/<paramref name="message"/> only
    ''' when a row-specific enum exists; the CALLER keeps the generic message otherwise, so
    ''' this mapper never invents a catch-all. It reports nothing. Returns the HTTP status,
    ''' or nothing when none could be determined. At most one provider verdict is chosen.
    ''' </summary>
    Friend Shared Function ClassifySessionFailure(exception As Exception,
                                                  ByRef code As String,
                                                  ByRef message As String) As Integer?
        Dim httpStatus As Integer? = Nothing
        Dim text As New System.Text.StringBuilder()

        Dim current As Exception = exception
        For depth As Integer = 0 To 7
            If current Is Nothing Then Exit For

            Dim classified = TryCast(current, VelratoWhatsAppProviderException)
            If classified IsNot Nothing Then
                ' The first status found in walk order wins, whether from a classified link or
                ' from message text.
                If classified.HttpStatusCode.HasValue AndAlso Not httpStatus.HasValue Then
                    httpStatus = classified.HttpStatusCode
                End If
            End If

            ' Keep only bounded exception messages.
            Dim line As String = If(current.Message, String.Empty)
            ' Each message is capped at 2048 characters. Appending stops once the text reaches
            ' 8192, though the last append may overshoot by up to 2049.
            If line.Length > 2048 Then line = line.Substring(0, 2048)
            If text.Length < 8192 Then text.Append(" ").Append(line)

            If Not httpStatus.HasValue Then
                Dim statusMatch = System.Text.RegularExpressions.Regex.Match(
                    line,
                    "(?i)(?:\bHTTP(?:/\d(?:\.\d)?)?\s*[:=]?\s*|\bstatus(?:\s+code)?\s*[:=]?\s*)([45]\d{2})\b")
                If statusMatch.Success Then
                    httpStatus = Integer.Parse(statusMatch.Groups(1).Value,
                                               System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If

            current = current.InnerException
        Next

        ' Without a status, code and message are left exactly as passed.
        If Not httpStatus.HasValue Then Return Nothing

        Dim statusText As String = text.ToString()
        Const Options As System.Text.RegularExpressions.RegexOptions =
            System.Text.RegularExpressions.RegexOptions.IgnoreCase Or
            System.Text.RegularExpressions.RegexOptions.CultureInvariant

        ' Status classes win over the text patterns; only statuses not listed here reach the text
        ' checks.
        Select Case httpStatus.Value
            Case 404
                code = "WA_SESSION_NOT_FOUND"
                message = "هذه الجلسة لم تعد موجودة في حساب واتساب. أزل ربطها من هذا الجهاز، ثم اربط جلسة موجودة أو أنشئ جلسة جديدة."
            Case 401, 403
                code = "WA_CREDENTIAL_REJECTED"
                message = "رفض مزوّد واتساب اعتماد alronor. تواصل مع alronor."
            Case 429
                code = "WA_RATE_LIMITED"
                message = "طلبات كثيرة على خدمة واتساب الآن. انتظر دقيقة ثم أعد المحاولة."
            Case 408
                code = "WA_PROVIDER_TRANSIENT"
                message = "خدمة واتساب غير متاحة مؤقتًا. أعد المحاولة بعد قليل."
            Case Is >= 500
                code = "WA_PROVIDER_TRANSIENT"
                message = "خدمة واتساب غير متاحة مؤقتًا. أعد المحاولة بعد قليل."
            Case Else
                ' Patterns run in order over the whole chain text, with the words up to 80
                ' characters apart in either order. Example: "Maximum number of sessions reached"
                ' is a plan limit. Plan limit wins over a duplicate-phone match.
                If System.Text.RegularExpressions.Regex.IsMatch(statusText, "\b(maximum|max|limit|quota)\b.{0,80}\b(session|sessions)\b|\b(session|sessions)\b.{0,80}\b(maximum|max|limit|quota)\b", Options) Then
                    code = "WA_SESSION_PLAN_LIMIT"
                    message = "بلغ حساب واتساب الحد المسموح لعدد الجلسات. تواصل مع alronor."
                ElseIf System.Text.RegularExpressions.Regex.IsMatch(statusText, "\b(phone_number|phone|session)\b.{0,80}\b(already|duplicate|taken|exists)\b|\b(already|duplicate)\b.{0,80}\b(phone_number|phone|session)\b", Options) Then
                    code = "WA_SESSION_PHONE_ALREADY_LINKED"
                    message = "يوجد بالفعل جلسة واتساب لهذا الرقم. انسخ مفتاحها من موقع واتساب والصقه في «ربط جلسة موجودة»."
                ElseIf System.Text.RegularExpressions.Regex.IsMatch(statusText, "\b(name|phone_number|phone)\b.{0,80}\b(required|missing|invalid|format)\b|\b(required|missing|invalid)\b.{0,80}\b(name|phone_number|phone)\b", Options) Then
                    code = "WA_SESSION_FIELD_INVALID"
                    message = "اسم الجلسة أو رقم الهاتف غير صالح. راجعهما ثم أعد المحاولة."
                End If
        End Select

        Return httpStatus
    End Function

    ''' <summary>
    ''' A session refusal code a caller may surface as its current concrete Arabic copy; any
    ''' other code is not a known refusal and must never be adopted.
    ''' </summary>
    Friend Shared Function IsKnownSessionRefusal(code As String) As Boolean
        ' Null counts as empty and returns False. The list includes codes this class never
        ' produces; adding one lets callers surface it.
        Select Case If(code, String.Empty)
            Case "WA_SESSION_NOT_FOUND",
                 "WA_CREDENTIAL_REJECTED",
                 "WA_RATE_LIMITED",
                 "WA_PROVIDER_TRANSIENT",
                 "WA_SESSION_PLAN_LIMIT",
                 "WA_SESSION_PHONE_ALREADY_LINKED",
                 "WA_SESSION_FIELD_INVALID",
                 "WA_SESSION_RESTART_REQUIRES_CONNECTED",
                 "WA_SESSION_ALREADY_EXISTS",
                 "WA_SESSION_LINK_REFERENCE_INVALID",
                 "WA_SESSION_LINK_NOT_FOUND",
                 "WA_SESSION_LINK_KEY_REQUIRED",
                 "WA_SESSION_LINK_BOUND_ELSEWHERE",
                 "WA_SESSION_CREDENTIAL_UNAVAILABLE",
                 "WA_BROKER_UNREACHABLE",
                 "WA_BROKER_UNAUTHORIZED",
                 "WA_BROKER_NOT_CONFIGURED",
                 "WA_BROKER_NOT_AVAILABLE",
                 "WA_SESSION_OWNED_ELSEWHERE",
                 "WA_SESSION_LINK_PHONE_MISMATCH"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Build a bounded operator status from an already-redacted classified failure.
    ''' Keeps only the HTTP status and the redacted type token from the diagnostic detail.
    ''' </summary>
    Friend Shared Function TechnicalStatus(failure As VelratoWhatsAppProviderException) As String
        ' failure must not be Nothing. GetValueOrDefault is reached only when a value exists.
        Dim status As String = If(failure.HttpStatusCode.HasValue,
            "HTTP " & failure.HttpStatusCode.GetValueOrDefault().ToString(System.Globalization.CultureInfo.InvariantCulture),
            "")
        ' Only a detail that is exactly the token FromException builds is kept. Anything else is
        ' dropped, and the result may be empty.
        Dim typeMatch = System.Text.RegularExpressions.Regex.Match(
            If(failure.DiagnosticDetail, ""), "\AException=[A-Za-z0-9_]{1,60}\z")
        If typeMatch.Success Then
            status &= If(status.Length > 0, "; ", "") & typeMatch.Value
        End If
        Return status
    End Function

End Class
