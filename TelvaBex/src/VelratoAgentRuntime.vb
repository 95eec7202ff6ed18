Imports Newtonsoft.Json.Linq

''' <summary>
''' سيستم العرض/الأمان للمساعد الذكي في Telegram — النسخة التوافقية القديمة.
''' 
''' ⚠ مهجور: كل المحادثة تمر الآن عبر <see cref="VelratoQuickAgentEngine"/> →
''' <see cref="VelratoAgentProgram"/> (حلقة ‎Claude‎ الواحدة). هذه الفئة تُبقي الأدوات
''' المشتركة التي لا يزال المسار الحديث يستعملها (إرسال الرسائل، الأزرار السريعة،
''' حارس الوصول، نسخة التوقيع الترحيبية) تخدم <see cref="VelratoTelegramSupportService"/>
''' و«مرحبًا». لا تضف منطقًا جديدًا هنا — أضفه إلى أدوات المساعد أو وصاياه.
''' </summary>
Public NotInheritable Class VelratoAgentRuntime
    Private Sub New()
    End Sub

    ' ===== الإبقاء على مدة المهلة والحد الأقصى للعمليات الطويلة =====
    Private Const TurnBudgetSeconds As Integer = 90
    Private Const LlmCallTimeoutSeconds As Integer = 45

    ' ===== إبقاء آخر مسار لتفريغ =====
    Private Shared ReadOnly _insideAgent As New System.Threading.AsyncLocal(Of Boolean)()
    Public Shared ReadOnly Property IsInsideAgent As Boolean
        Get
            Return _insideAgent.Value
        End Get
    End Property
    Private Shared ReadOnly _syncRoot As New Object()
    Private Shared ReadOnly _lastTrace As New Dictionary(Of Long, String)()

    ''' <summary>
    ''' لم يعد المسار الوحيد: كل مُرسل يمر عبر VelratoQuickAgentEngine ← VelratoAgentProgram.
    ''' أبقيناها لتوافق الكود القديم (لا يفعل شيئاً).
    ''' </summary>
    Public Shared Function ShouldHandle() As Boolean
        ' Always False; callers that check it never route here.
        Return False
    End Function

    ''' <summary>
    ''' الأوامر الإدارية (/trace /users /block /approve /new /forget /mode) تُفسَّر هنا
    ''' قرب الحارس قبل محاولة ربط جلسة الوكيل. /new و /forget لإدارة الذاكرة،
    ''' /mode لشرح آلية اختيار النموذج والوضع الحالي.
    ''' </summary>
    Public Shared Function TryHandleCommand(chatId As Long, text As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim raw As String = If(text, "").Trim()
        If Not raw.StartsWith("/", StringComparison.Ordinal) Then Return False

        Dim parts As String() = raw.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim cmd As String = parts(0).ToLowerInvariant()

        ' الأوامر الإدارية (/trace /users /approve /block) تخص المجموعة 1 فقط، ويجب اكتشافها قبل استدعاء
        ' ربط جلسة الوكيل حتى لا تسحبها الجلسة القديمة إلى الحوار الطبيعي.
        Dim session As SilaTelegramAuthSession = Nothing
        ' No command is handled for a chat without an authenticated session; it falls through as
        ' ordinary text.
        If Not SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, session, logContext) Then Return False

        Select Case cmd
            Case "/new", "/جديد"
                ' بدء محادثة جديدة بلا سجلّ.
                SilaAgentConversationStore.CloseConversation(chatId, session.UserNo)
                SilaAiSessionStore.RemovePendingPlansByChat(chatId, logContext) ' لتفادي بقاء أثر دورة سابقة
                result = SilaProcessResult.CreateSuccess("بدأنا محادثة جديدة. ما الذي تريد معرفته؟", "", 0, "agent_command", "", "", "", "application/pdf")
                Return True
            Case "/forget", "/انسى"
                SilaAgentConversationStore.ForgetUser(chatId, session.UserNo)
                result = SilaProcessResult.CreateSuccess("تم حذف ذاكرة محادثاتك وتفضيلاتك المحفوظة لدى المساعد.", "", 0, "agent_command", "", "", "", "application/pdf")
                Return True
            Case "/mode", "/agent"
                result = SilaProcessResult.CreateSuccess(DescribeMode(), "", 0, "agent_command", "", "", "", "application/pdf")
                Return True
            Case "/trace"
                ' For non-admins this returns False so the text reaches the normal conversation
                ' instead of an error.
                If session.GroupNo <> 1 Then Return False
                Dim last As String = ""
                SyncLock _syncRoot
                    _lastTrace.TryGetValue(chatId, last)
                End SyncLock
                result = SilaProcessResult.CreateSuccess(If(String.IsNullOrWhiteSpace(last), "لا يوجد أثر لدورة سابقة في هذه المحادثة.", last), "", 0, "agent_command", "", "", "", "application/pdf")
                Return True
            Case "/users"
                If session.GroupNo <> 1 Then Return False
                result = SilaProcessResult.CreateSuccess(DescribeBindings(), "", 0, "agent_command", "", "", "", "application/pdf")
                Return True
            Case "/approve", "/block"
                If session.GroupNo <> 1 Then Return False
                Dim telegramUserId As Long = 0
                ' The id is parsed with the invariant culture. A missing or non-numeric id still
                ' counts as handled and returns a usage message.
                If parts.Length < 2 OrElse Not Long.TryParse(parts(1), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, telegramUserId) Then
                    result = SilaProcessResult.CreateFailure("اكتب الأمر مع رقم معرّف Telegram، مثل: " & cmd & " 123456789", "")
                    Return True
                End If
                Dim affected As Integer = SilaTelegramAccessGuard.SetBindingStatus(telegramUserId, If(cmd = "/approve", "approved", "blocked"), session.UserNo)
                ' Zero affected rows means the id has no binding row.
                result = SilaProcessResult.CreateSuccess(If(affected > 0, If(cmd = "/approve", "تم اعتماد المعرّف ", "تم إيقاف المعرّف ") & telegramUserId.ToString(Globalization.CultureInfo.InvariantCulture) & ".", "لم أجد هذا المعرّف في سجل مستخدمي البوت."), "", affected, "agent_command", "", "", "", "application/pdf")
                Return True
            Case Else
                Return False
        End Select
    End Function

#Region "Helpers expected by legacy tests"

    ''' <summary>
    ''' يتحقق مما إذا كان النص مكتوبًا بحروف لاتينية في معظمه.
    ''' </summary>
    Friend Shared Function IsMostlyLatin(text As String, Optional minimumLatin As Integer = 40) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        Dim latin As Integer = 0
        Dim arabic As Integer = 0
        For Each ch As Char In text
            If (ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) Then
                latin += 1
            ElseIf ch >= ChrW(&H600) AndAlso ch <= ChrW(&H6FF) Then
                arabic += 1
            End If
        Next
        ' Only ASCII letters and the U+0600–U+06FF block are counted. For example 50 Latin and 20
        ' Arabic letters give True, but 50 and 30 give False (50 ≤ 60).
        Return latin >= minimumLatin AndAlso latin > arabic * 2
    End Function

    ''' <summary>
    ''' يكشف الرد المنطوق (دون أثر تنفيذ حقيقي) أنه يدّعي بعرض المستند.
    ''' </summary>
    Friend Shared Function ClaimsDraft(text As String) As Boolean
        Return SilaAgentCommitments.ClaimsDraft(text)
    End Function

#End Region

#Region "Agent Runtime"

    ''' <summary>
    ''' يحوّل HTML الوارد في تفريغ البنود إلى نص عادي وهو يُبقي على أسطر كل بند
    ''' (Telegram لا يدعم العلامات البنيوية، فنحوّل &lt;br&gt; إلى فواصل أسطر).
    ''' </summary>
    Friend Shared Function PlainTextKeepingLines(text As String) As String
        ' <br> must become a newline before all tags are stripped on the next line, or the line
        ' breaks would be lost.
        Dim protectedText As String = System.Text.RegularExpressions.Regex.Replace(If(text, ""), "<br\s*/?>", ControlChars.Lf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        protectedText = System.Text.RegularExpressions.Regex.Replace(protectedText, "<[^>]+>", "")
        ' Decoding after stripping keeps encoded text such as "&lt;b&gt;" as visible characters
        ' instead of removing it as a tag.
        protectedText = Net.WebUtility.HtmlDecode(protectedText)
        Dim rows As IEnumerable(Of String) = protectedText.Replace(ControlChars.Cr, "").Split(ControlChars.Lf).Select(
        Function(line) System.Text.RegularExpressions.Regex.Replace(line, "[ \t]+", " ").Trim())
        ' Runs of three or more newlines shrink to a single blank line.
        Return System.Text.RegularExpressions.Regex.Replace(String.Join(ControlChars.Lf, rows), "\n{3,}", ControlChars.Lf & ControlChars.Lf).Trim()
    End Function
    ''' <summary>
    ''' يكشف الرد المنطوق (الصادر عن النموذج المرفق بالأدوات) عن مبلغ ملفق: كل مبلغ في الرد يجب أن يطابق مبلغًا قريبًا منه في تفريغ الأدوات.
    ''' </summary>
    Friend Shared Function HasUngroundedNumbers(answer As String, grounding As String) As Boolean
        Dim amounts As List(Of Decimal) = ExtractAmounts(answer)
        If amounts.Count = 0 Then Return False
        Dim reference As List(Of Decimal) = ExtractAmounts(grounding)

        For Each amount As Decimal In amounts
            Dim backed As Boolean = False

            For Each referenceAmount As Decimal In reference

                ' Tolerance is 0.1% with a floor of 1 from 100 upward, else 0.01. For example a
                ' reference of 5000 allows ±5, 250 allows ±1, and 40.5 allows ±0.01.
                Dim tolerance As Decimal = If(Math.Abs(referenceAmount) >= 100D, Math.Max(1D, Math.Abs(referenceAmount) * 0.001D), 0.01D)

                ' Signs are ignored, so -300 in the answer is backed by 300 in the grounding.
                If Math.Abs(Math.Abs(amount) - Math.Abs(referenceAmount)) <= tolerance Then

                    backed = True

                    Exit For

                End If

            Next

            ' One unsupported amount is enough. If the grounding has no amounts, any amount in the
            ' answer fails here.
            If Not backed Then Return True

        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns every amount-like number in the text, with Arabic-Indic digits and separators first
    ''' mapped to ASCII. An empty or null text gives an empty list, never Nothing.
    ''' </summary>
    Friend Shared Function ExtractAmounts(text As String) As List(Of Decimal)
        Dim amounts As List(Of Decimal) = New List(Of Decimal)()
        If String.IsNullOrEmpty(text) Then Return amounts
        Dim normalized As System.Text.StringBuilder = New System.Text.StringBuilder(text.Length)

        For Each ch As Char In text

            Select Case AscW(ch)

                ' U+0660–U+0669 (Arabic-Indic) and U+06F0–U+06F9 (extended) map to 0–9 by offset
                ' from their block start.
                Case &H660 To &H669

                    normalized.Append(ChrW(AscW("0"c) + AscW(ch) - &H660))

                Case &H6F0 To &H6F9

                    normalized.Append(ChrW(AscW("0"c) + AscW(ch) - &H6F0))

                ' U+066C is the Arabic thousands separator and U+066B the Arabic decimal
                ' separator.
                Case 1644

                    normalized.Append(","c)

                Case 1643

                    normalized.Append("."c)

                Case Else

                    normalized.Append(ch)

            End Select

        Next
        ' The grouped form comes first in the alternation so "1,234,567.89" matches as one value
        ' rather than as "1", "234" and "567.89".
        Dim found As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(normalized.ToString(), "\d{1,3}(?:,\d{3})+(?:\.\d+)?|\d+(?:\.\d+)?")

        For Each m As System.Text.RegularExpressions.Match In found

            Dim value As Decimal
            If Not Decimal.TryParse(m.Value.Replace(",", ""), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, value) Then Continue For
            ' Whole numbers under 100 are dropped as counts or days. For example "45" is skipped
            ' but "45.5" is kept.
            If value < 100D AndAlso Not m.Value.Contains(".") Then Continue For
            ' Whole numbers 1900–2100 without a comma are treated as years. For example "2024" is
            ' skipped but "2,024" is kept.
            If value = Decimal.Truncate(value) AndAlso value >= 1900D AndAlso value <= 2100D AndAlso Not m.Value.Contains(",") Then Continue For
            amounts.Add(value)
        Next

        Return amounts
    End Function

    ''' <summary>
    ''' يحل معطيات معاملات الأداة من JSON الناتج عن نموذج Claude. يُرجع Nothing إذا تعذر فكها.
    ''' </summary>
    Friend Shared Function ParseArguments(json As String) As Newtonsoft.Json.Linq.JObject
        Dim raw As String = If(json, "").Trim()
        ' Empty input gives an empty object, not Nothing, so a tool called with no arguments still
        ' proceeds.
        If raw = "" Then Return New Newtonsoft.Json.Linq.JObject()
        raw = System.Text.RegularExpressions.Regex.Replace(raw, "^```(json)?\s*|\s*```$", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Trim()
        Try
            Dim parsed As JToken = JToken.Parse(raw)
            If parsed.Type = JTokenType.Object Then Return CType(parsed, JObject)

            ' A JSON string whose content is itself an object is unwrapped once.
            If parsed.Type = JTokenType.String Then

                Dim nested As JToken = JToken.Parse(parsed.ToString())

                If nested.Type = JTokenType.Object Then Return CType(nested, JObject)

            End If

        Catch

        End Try

        ' Last resort: parse from the first "{" to the last "}". This discards prose around the
        ' object, and takes the lone object out of an array such as "[{...}]".
        Dim s As Integer = raw.IndexOf("{"c)
        Dim e As Integer = raw.LastIndexOf("}"c)
        If s >= 0 AndAlso e > s Then
            Try
                Return JObject.Parse(raw.Substring(s, e - s + 1))
            Catch
            End Try
        End If
        Return Nothing
    End Function

    Private Shared Function DescribeMode() As String
        ' Choose is 1-based, so RoutingMode values 0, 1 and 2 select the three labels in order.
        Dim modeName As String = Choose(VelratoAiProviderSettings.RoutingMode + 1,
                                             "تلقائي حسب صعوبة السؤال", "Sonnet دائمًا", "Opus دائمًا").ToString()
        Return "المحرك: alronor AI (Claude " & If(VelratoAiProviderSettings.ProviderName = "claude", "بمفتاح الشركة", "عبر خدمة alronor السحابية") & ")" &
            ControlChars.Lf & "اختيار النموذج: " & modeName &
            ControlChars.Lf & "الاستعلام الحر: " & If(VelratoAiProviderSettings.FreeSqlDisabled, "مغلق", "للمدير ومن تملك مجموعته الصلاحية") &
            ControlChars.Lf & "الذاكرة الدائمة: " & If(SilaAgentConversationStore.IsReady(), "جاهزة", "غير مثبتة (تحتاج تحديث قاعدة البيانات)")
    End Function

    Private Shared Function DescribeBindings() As String
        Dim dt As DataTable = SilaTelegramAccessGuard.ListBindings(False)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return "لا توجد معرّفات Telegram مسجلة بعد (أو جدول الربط غير مثبت)."

        Dim sb As New Text.StringBuilder()
        sb.AppendLine("معرّفات Telegram المسجلة (آخر 30):")

        For Each row As DataRow In dt.Rows
            sb.AppendLine("• " & SilaAgentText.FormatCell(row("TelegramUserId")) & " ← " & SilaAgentText.FormatCell(row("UserName")) & " (" & SilaAgentText.FormatCell(row("Status")) & ") آخر دخول " & SilaAgentText.FormatCell(row("LastLoginAt")))
        Next

        sb.AppendLine("للاعتماد: /approve رقم_المعرّف — للإيقاف: /block رقم_المعرّف")
        Return sb.ToString().Trim()
    End Function

    Private Shared Sub StoreTrace(chatId As Long, text As String)
        SyncLock _syncRoot
            ' Only the latest trace per chat is kept, capped at 3500 characters. It lives in
            ' memory only, under the same lock as the /trace read.
            _lastTrace(chatId) = SilaAgentText.Truncate(text, 3500)
        End SyncLock
    End Sub

    Private Shared Sub WriteEvent(name As String, details As Dictionary(Of String, Object))
        SilaAiRuntimeLogger.WriteRuntimeEvent(name, "", details)
    End Sub

    ' Generic helper — kept independent of Agent methods
    Friend Shared Async Function RunLegacyAsync(Of T)(action As Func(Of Task(Of T))) As Task(Of T)
        ' The previous value is restored rather than cleared, so a nested call does not reset
        ' IsInsideAgent for the outer one.
        Dim previous As Boolean = _insideAgent.Value
        _insideAgent.Value = True
        Try
            Return Await action().ConfigureAwait(False)
        Finally
            _insideAgent.Value = previous
        End Try
    End Function

#End Region

End Class
