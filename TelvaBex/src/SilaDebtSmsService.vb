' Turns a chat request into a confirmed debt-claim SMS batch in three steps. TryProcessMessage
' starts the flow, and Prepare checks permissions, reads the debtors and stores the draft as JSON
' in a pending session through ShowPreview. Later callbacks and typed replies find that session
' again by its id or by the chat. ProcessCallback reads the button choice: cancel ends the
' session, edit switches it to wait for text that TryProcessPendingMessage consumes, and send
' consumes it once before Send checks permissions again and sends. Every step is Shared, and all
' state lives in SilaAiSessionStore between calls.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' The assistant's debt-claim SMS: the same job as the customer-balances screen's SMS button.
''' A request lists the customers owing a balance (the native customer-debts report), shows the
''' count, total and first message with Send / Edit text / Cancel buttons, and sends only on
''' Send, through the program's SMS sender and its SMS settings. The result comes back as a PDF.
''' </summary>
Public NotInheritable Class SilaDebtSmsService
    ''' <summary>
    ''' The private constructor means the class is never created; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Marks pending sessions that belong to this flow, and also serves as their semantic
    ''' signature. Sessions with any other route type are ignored.
    ''' </summary>
    Private Const RouteType As String = "debt_sms"
    ''' <summary>
    ''' The first segment of every button's callback data. IsCallbackAction compares against it.
    ''' </summary>
    Private Const CallbackPrefix As String = "debtsms"
    ''' <summary>
    ''' Set while the preview and its buttons are waiting for a tap.
    ''' </summary>
    Private Const PromptConfirm As String = "confirm"
    ''' <summary>
    ''' Set after Edit, so the chat's next typed text is taken as the message template.
    ''' </summary>
    Private Const PromptMessage As String = "message"

    Public Shared Function IsCallbackAction(actionName As String) As Boolean
        ' A null action is treated as "" and the value is trimmed before a case-insensitive
        ' compare, so " DebtSMS" matches.
        Return String.Equals(If(actionName, "").Trim(), CallbackPrefix, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>A debt-claim SMS request names the SMS channel and a debt or claim.</summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim text = (If(userText, "")).Trim()
        ' Both patterns must match. "ارسل sms للمديونين" passes through "sms" and "مديون", but
        ' "sms" alone returns False and leaves the text to other handlers.
        If Not Regex.IsMatch(text, "sms|اس\s*ام\s*اس|رسائل\s+نصية|رسالة\s+نصية|رسايل\s+نصية", RegexOptions.IgnoreCase) OrElse
           Not Regex.IsMatch(text, "مدين|مديون|ديون|مطالب|مستحق", RegexOptions.IgnoreCase) Then Return False
        result = Prepare(chatId, New DebtSmsDraft With {.OriginalText = text}, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Consumes a typed reply only while this chat's debt-SMS session waits for the message text;
    ''' the text becomes the template and the preview is shown again.
    ''' </summary>
    Public Shared Function TryProcessPendingMessage(chatId As Long, userText As String, logContext As SilaAiLogContext,
                                                    ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim pending As SilaPendingPlanSession = Nothing
        ' Only the chat's latest pending plan is checked. Text is consumed only when that plan is
        ' a debt-SMS session in message mode; otherwise it falls through.
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, "") OrElse pending Is Nothing OrElse
           Not String.Equals(pending.RouteType, RouteType, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(pending.LastPromptType, PromptMessage, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim draft = LoadDraft(pending)
        ' The session is removed before the checks below, so an expired draft or an empty reply
        ' also ends it, and the user has to send the request again.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        If draft Is Nothing Then
            result = SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل طلب رسائل المديونين من جديد.", "")
            Return True
        End If
        Dim template = (If(userText, "")).Trim()
        If template = "" Then
            result = SilaProcessResult.CreateFailure("لا يمكن إرسال رسالة بدون نص.", "")
            Return True
        End If
        draft.Template = template
        ' ShowPreview saves a new session under a new id, so the buttons of the earlier preview
        ' now lead to the expiry message.
        result = ShowPreview(chatId, draft)
        Return True
    End Function

    Public Shared Function ProcessCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' ShowPreview builds the data as "debtsms|<sessionId>|<action>|0". Exactly four parts are
        ' required, and the last one is never read.
        Dim parts = (If(callbackData, "")).Split("|"c)
        If parts.Length <> 4 OrElse Not IsCallbackAction(parts(0)) Then
            Return SilaProcessResult.CreateFailure("بيانات اختيار رسائل المديونين غير صالحة.", "")
        End If
        Dim sessionId = parts(1).Trim()
        Dim pending As SilaPendingPlanSession = Nothing
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, "") OrElse pending Is Nothing OrElse
           Not String.Equals(pending.RouteType, RouteType, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل طلب رسائل المديونين من جديد.", "")
        End If
        Dim draft = LoadDraft(pending)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل طلب رسائل المديونين من جديد.", "")
        End If

        ' The action is trimmed and lower-cased. An unknown action falls through to the final
        ' failure and leaves the session in place.
        Select Case parts(2).Trim().ToLowerInvariant()
            Case "cancel"
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess("تم إلغاء إرسال رسائل المديونين؛ لم يُرسل شيء.", "", 0, "debt_sms_cancelled")
            Case "edit"
                ' Edit keeps the same session and draft and only switches the prompt type, so the
                ' next typed message reaches TryProcessPendingMessage.
                pending.LastPromptType = PromptMessage
                pending.ExpectedEntityType = PromptMessage
                SilaAiSessionStore.SavePendingPlan(pending)
                Return SilaProcessResult.CreateSuccess("اكتب نص الرسالة. يمكنك استعمال {TreeName} و{TreeMelsavel} و{CurrName} و{CompanyTitle}.", "", 0, "debt_sms_edit")
            Case "send"
                ' Consumed before sending, so a second tap cannot send the batch twice.
                Dim consumed As SilaPendingPlanSession = Nothing
                If Not SilaAiSessionStore.TryConsumePendingPlan(sessionId, chatId, consumed) Then
                    Return SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل طلب رسائل المديونين من جديد.", "")
                End If
                ' Sends the draft as it was at preview time. Balances and numbers are not read
                ' again, so customers get the amounts that were shown.
                Return Send(chatId, draft, logContext)
        End Select
        Return SilaProcessResult.CreateFailure("اختيار رسائل المديونين غير صالح.", "")
    End Function

    Private Shared Function Prepare(chatId As Long, draft As DebtSmsDraft, logContext As SilaAiLogContext) As SilaProcessResult
        ' Denial returns "" when everything is allowed; any other value is the refusal text.
        Dim refusal = Denial(chatId, logContext)
        If refusal <> "" Then Return SilaProcessResult.CreateFailure(refusal, "")
        Try
            draft.Rows = ReadDebtors()
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteFailure(logContext, "debt_sms", ex)
            Return SilaProcessResult.CreateFailure("تعذر قراءة أرصدة العملاء المدينين: " & ex.Message, "")
        End Try
        ' An empty debtor list is reported as success and no session is created. This also
        ' guarantees at least one row for ShowPreview's sample.
        If draft.Rows.Count = 0 Then Return SilaProcessResult.CreateSuccess("لا يوجد عملاء مدينون لإرسال مطالبات لهم.", "", 0, "debt_sms_empty")
        ' Each new request starts from the stored or built-in template; a custom text comes only
        ' through Edit.
        draft.Template = LastTemplate()
        Return ShowPreview(chatId, draft)
    End Function

    ''' <summary>Permission and settings are checked on the request and again before sending.</summary>
    Private Shared Function Denial(chatId As Long, logContext As SilaAiLogContext) As String
        Dim session As SilaTelegramAuthSession = Nothing
        ' Checks run in order: login, SMS permission, customer-debts permission, then SMS
        ' settings. The first failure's message is returned.
        If Not SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, session, logContext) Then Return "يجب تسجيل الدخول أولاً لاستخدام البوت."
        If Not SilaAiAccess.Can(session, "settings.sms.access") Then Return "لا تملك صلاحية «إرسال الرسائل النصية». اطلبها من مدير النظام."
        If Not SilaAiAccess.Can(session, "accounting.customerdebts.access") Then Return "لا تملك صلاحية «ديون العملاء». اطلبها من مدير النظام."
        Dim failure = ""
        If Not SMS_Sender.HasValidSmsSettings(failure) Then Return failure
        Return ""
    End Function

    ''' <summary>
    ''' Customers with a positive balance from the native customer-debts report (as of today, base
    ''' currency, zero balances hidden), with the mobile number of each card.
    ''' </summary>
    Private Shared Function ReadDebtors() As List(Of VelratoSmsDebtRow)
        Dim cs = SilaSqlExecutor.GetConnectionString()
        Dim rootId, baseCurr As Long, level As Integer, currName As String
        Using c As New SqlConnection(cs)
            c.Open()
            Dim root = VelratoStoreRepository.Table(c, Nothing,
                "SELECT t.TreeID,t.TreeLevel FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1 AND t.TreeID=(SELECT TOP(1) TreeID_Customer FROM dbo.TblTreeStatic ORDER BY IDNumber)")
            If root.Rows.Count <> 1 Then Throw New InvalidOperationException("حساب العملاء غير محدد.")
            rootId = Convert.ToInt64(root.Rows(0)("TreeID"), CultureInfo.InvariantCulture)
            ' The report level is one below the root. A root at level 2 lists its level-3 child
            ' accounts.
            level = Convert.ToInt32(root.Rows(0)("TreeLevel"), CultureInfo.InvariantCulture) + 1
            Dim base = VelratoStoreRepository.Table(c, Nothing,
                "SELECT TOP(1) p.CurrID,ISNULL(cu.CurrName,N'') CurrName FROM dbo.TblProgSetting p LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=p.CurrID WHERE ISNULL(p.ProgGroupNo,0)=0 ORDER BY p.IDNumber")
            If base.Rows.Count <> 1 OrElse base.Rows(0).IsNull("CurrID") Then Throw New InvalidOperationException("عملة الشركة الأساسية غير محددة.")
            baseCurr = Convert.ToInt64(base.Rows(0)("CurrID"), CultureInfo.InvariantCulture)
            currName = Convert.ToString(base.Rows(0)("CurrName"), CultureInfo.InvariantCulture)
        End Using
        ' The level must be 1 to 10, so a root at level 10 gives 11 and is refused.
        If level < 1 OrElse level > 10 Then Throw New InvalidOperationException("مستوى حساب العملاء غير صالح.")
        ' The same level is passed as both levels, and today as both dates.
        Dim selection = New SilaAccountBalanceReportSelection(rootId, level, level, True, False, "", currName, False,
                                                              Date.Today, Date.Today, 1, False)
        Dim report = SilaScopedAccountBalance.ReadNativeAccountReport(cs, selection, baseCurr, baseCurr, 0, Nothing,
                                                                      Date.Today.AddDays(1), Nothing, Nothing)
        ' Only a report that is ready, fully complete and locally current is used. Anything else
        ' throws, and Prepare turns that into a user message.
        If report Is Nothing OrElse Not report.Ready OrElse Not report.AllComplete OrElse
           Not SilaScopedAccountBalance.IsAccountReportLocallyCurrent(report) Then
            Throw New InvalidOperationException("لم يثبت اكتمال تقرير ديون العملاء.")
        End If
        Dim rows As New List(Of VelratoSmsDebtRow)()
        Using c As New SqlConnection(cs)
            c.Open()
            For Each row As DataRow In report.Rows.Rows
                Dim balance = Convert.ToDecimal(row("TreeMelsavel"), CultureInfo.InvariantCulture)
                ' Zero and credit balances are skipped; a balance of -50 is never claimed.
                If balance <= 0D Then Continue For
                ' Each debtor costs one lookup on this second connection. Rows with unusable
                ' numbers are still kept and are counted separately in the preview.
                Dim mobile = VelratoStoreRepository.Scalar(c, Nothing, "SELECT MobileNo FROM dbo.TblTree WHERE TreeID=@id",
                                                           "@id", Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture))
                rows.Add(New VelratoSmsDebtRow With {
                    .SMS_TreeName = Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture),
                    .SMS_TreeMelsavel = balance,
                    .SMS_MobileNo = SMS_Sender.CleanSmsMobileNo(mobile),
                    .SMS_CurrName = currName})
            Next
        End Using
        Return rows
    End Function

    ''' <summary>The template last used on the balances screen, else the built-in one.</summary>
    Private Shared Function LastTemplate() As String
        Try
            ' The column is checked first, and any error falls through to the built-in template.
            If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("SMSLastMelsavelMessage") Then
                Dim saved = Convert.ToString(ProgDr("SMSLastMelsavelMessage")).Trim()
                ' A blank or "0" saved value counts as no saved template.
                If saved <> "" AndAlso saved <> "0" Then Return saved
            End If
        Catch
        End Try
        Return SMS_Sender.BuildDefaultMelsavelSmsTemplate()
    End Function

    Private Shared Function ShowPreview(chatId As Long, draft As DebtSmsDraft) As SilaProcessResult
        Dim session As New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .OriginalUserText = draft.OriginalText,
            .RouteType = RouteType,
            .ExpectedEntityType = PromptConfirm,
            .LastPromptType = PromptConfirm,
            .SemanticSignature = RouteType,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = PromptConfirm,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)}
        SilaAiSessionStore.SavePendingPlan(session)

        ' This count is for display only. Send still passes every row to the sender, which reports
        ' the invalid ones as skipped.
        Dim valid = draft.Rows.Where(Function(r) SMS_Sender.IsValidSmsMobileNo(r.SMS_MobileNo)).Count()
        Dim sb As New StringBuilder()
        sb.AppendLine("**تأكيد إرسال مطالبات الديون SMS**")
        sb.AppendLine("- عدد العملاء المدينين: " & draft.Rows.Count.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("- بأرقام صالحة: " & valid.ToString(CultureInfo.InvariantCulture))
        ' Balances are formatted with invariant N2, so 1234.5 shows as "1,234.50".
        sb.AppendLine("- إجمالي الديون: " & draft.Rows.Sum(Function(r) r.SMS_TreeMelsavel).ToString("N2", CultureInfo.InvariantCulture))
        sb.AppendLine()
        sb.AppendLine("نموذج أول رسالة:")
        ' Only the first row is rendered as a sample. Rows(0) exists because Prepare and LoadDraft
        ' both reject empty lists.
        sb.AppendLine(SMS_Sender.BuildMelsavelSmsTemplateMessage(draft.Rows(0), draft.Template))
        Dim preview = SilaProcessResult.CreateSuccess(sb.ToString().Trim(), "", draft.Rows.Count, "debt_sms_confirm")
        Dim prefix = CallbackPrefix & "|" & session.SessionId & "|"
        preview.ReplyMarkup = New InlineKeyboardMarkup({
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("إرسال", prefix & "send|0"),
                                        InlineKeyboardButton.WithCallbackData("تعديل النص", prefix & "edit|0"),
                                        InlineKeyboardButton.WithCallbackData("إلغاء", prefix & "cancel|0")}})
        Return preview
    End Function

    Private Shared Function Send(chatId As Long, draft As DebtSmsDraft, logContext As SilaAiLogContext) As SilaProcessResult
        ' Checked again because permissions or SMS settings can change while the preview waits.
        Dim refusal = Denial(chatId, logContext)
        If refusal <> "" Then Return SilaProcessResult.CreateFailure(refusal, "")
        For Each row In draft.Rows
            ' Each row's final text is built from the chosen template at send time.
            row.SMS_CustomMessage = SMS_Sender.BuildMelsavelSmsTemplateMessage(row, draft.Template)
        Next
        ' Blocks on the async sender. The returned counts feed the summary, the history entry and
        ' the PDF.
        Dim sent = SMS_Sender.SendMelsavelSMSRowsAsync(draft.Rows).GetAwaiter().GetResult()
        Dim summary = "انتهى إرسال مطالبات الديون" & vbLf &
                      "تم الإرسال: " & sent.SentCount.ToString(CultureInfo.InvariantCulture) & vbLf &
                      "أرقام غير صالحة: " & sent.SkipCount.ToString(CultureInfo.InvariantCulture) & vbLf &
                      "أخطاء إرسال: " & sent.ErrorCount.ToString(CultureInfo.InvariantCulture)
        SetUserHistory(0, 0, "سيلا AI: إرسال مطالبات ديون SMS", summary)
        Dim pdf = SilaDebtSmsResultPdfExporter.Export(sent, logContext)
        ' When no PDF is produced, the text summary is returned alone.
        If pdf Is Nothing Then Return SilaProcessResult.CreateSuccess(summary, "", sent.TotalCount, "debt_sms_sent")
        Return SilaProcessResult.CreateSuccess(summary, "", sent.TotalCount, "debt_sms_sent",
                                               pdf.DocumentPath, pdf.DocumentCaption, pdf.DocumentFileName)
    End Function

    Private Shared Function LoadDraft(pending As SilaPendingPlanSession) As DebtSmsDraft
        If pending Is Nothing OrElse String.IsNullOrWhiteSpace(pending.PendingPlanJson) Then Return Nothing
        Try
            Dim draft = JsonConvert.DeserializeObject(Of DebtSmsDraft)(pending.PendingPlanJson)
            ' A null draft, null rows or an empty list is treated the same as unreadable JSON,
            ' which callers report as an expired operation.
            Return If(draft Is Nothing OrElse draft.Rows Is Nothing OrElse draft.Rows.Count = 0, Nothing, draft)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>Kept as JSON in the pending session between the preview and the send.</summary>
    Friend NotInheritable Class DebtSmsDraft
        Public Property OriginalText As String = ""
        Public Property Template As String = ""
        ''' <summary>
        ''' Each row carries the preview-time name, balance, cleaned mobile and currency;
        ''' SMS_CustomMessage is filled only in Send.
        ''' </summary>
        Public Property Rows As New List(Of VelratoSmsDebtRow)()
    End Class
End Class
