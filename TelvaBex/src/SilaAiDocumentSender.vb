' Sends an invoice, receipt or account statement to the account holder over WhatsApp (as a
' rendered PDF placed in an outbox queue) or SMS (as plain text), on behalf of an AI agent tool.
' Prepare checks the arguments and channel permission, resolves the document and the recipient
' phone, and saves a Pending record in the pending-draft store under its token. Then it either
' queues at once, for an explicit WhatsApp request, or returns a confirmation card whose buttons
' carry that token. HandleAction reloads the record by token, checks permission again and calls
' SendSms or SendWhatsApp. The queue-side callbacks VerifyQueuedSource and CanDispatchSource
' re-read the same stored record inside their transactions to confirm that the queued job still
' matches it.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' إرسال المستندات إلى أصحابها عبر الواتساب أو SMS. لا يخترع ولا يخمّن: يحسم المستند
''' والمستلم، ويتحقق من صلاحيات الإرسال والقناة وتهيئة SMS والرقم.
''' الواتساب ملف PDF بتصميم سيلا لقالب المستند يُضاف إلى طابور الإرسال، وSMS نص الرسالة:
''' فلا كشف حساب عبر الـSMS (مسار سيلا نفسه).
''' </summary>
Public NotInheritable Class SilaAiDocumentSender

    ''' <summary>
    ''' Callback data that offers a ready document, in the form prefix + "invoice|bookId|docId" or
    ''' "receipt|bookId|docId", as HandleAction parses it.
    ''' </summary>
    Friend Const OfferPrefix As String = "silaai_send_doc:"
    ''' <summary>
    ''' Followed by the Pending token, a 32-hex-digit Guid in "N" form, so HandleAction can read it
    ''' back with Guid.TryParse.
    ''' </summary>
    Friend Const ActionPrefix As String = "silaai_send:"
    ''' <summary>
    ''' Same token layout as ActionPrefix; HandleAction tells the two apart only by which prefix the
    ''' data starts with.
    ''' </summary>
    Friend Const CancelPrefix As String = "silaai_send_cancel:"
    ''' <summary>
    ''' Lifetime of a send request, counted from Pending.CreatedUtc; Cleanup, PendingSection and
    ''' HandleAction all apply it.
    ''' </summary>
    Private Const PendingMinutes As Integer = 20
    ''' <summary>
    ''' In-memory map from token to Pending with ordinal keys; Prepare fills it, and CompletePending
    ''' or Cleanup empties it. HandleAction loads requests from the draft store, not from this map.
    ''' </summary>
    Private Shared ReadOnly _pending As New ConcurrentDictionary(Of String, Pending)(StringComparer.Ordinal)

    ''' <summary>
    ''' Private constructor: the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the agent tool definition; the handler wraps the synchronous Prepare in an
    ''' already-completed task.
    ''' </summary>
    Public Shared Function Tool() As SilaAgentTool
        ' Only document and channel are required; the other properties steer ResolveDocument,
        ' ResolveStatement and the phone-resume flow in Prepare.
        Dim schema = SilaAgentText.ObjectSchema({
            SilaAgentText.Prop("document", "string", "ما يُرسل.", {"invoice", "receipt", "statement"}),
            SilaAgentText.Prop("channel", "string", "القناة.", {"whatsapp", "sms"}),
            SilaAgentText.Prop("document_no", "string", "رقم الفاتورة أو الإيصال كما يظهر للمستخدم (اختياري مع latest).", Nothing),
            SilaAgentText.Prop("book_id", "integer", "رقم الدفتر إن عُرف (يحسم تكرار الرقم في أكثر من دفتر).", Nothing),
            SilaAgentText.Prop("latest", "boolean", "true = مستند واحد محدد في دورة المحادثة الحالية. إن تعددت المستندات اطلب تحديد الدفتر والمستند.", Nothing),
            SilaAgentText.Prop("document_id", "integer", "الرقم الداخلي حين تعيد الأداة AMBIGUOUS ويختار المستخدم أحد المستندات.", Nothing),
            SilaAgentText.Prop("document_date", "string", "تاريخ المستند yyyy-MM-dd إن ذكره المستخدم (يحسم تكرار الرقم).", Nothing),
            SilaAgentText.Prop("account_id", "integer", "حساب المستلم من find_account. للكشف إلزامي؛ للفاتورة والإيصال فارغ = صاحب المستند.", Nothing),
            SilaAgentText.Prop("from", "string", "الكشف: من تاريخ yyyy-MM-dd.", Nothing),
            SilaAgentText.Prop("to", "string", "الكشف: إلى تاريخ yyyy-MM-dd.", Nothing),
            SilaAgentText.Prop("send_id", "string", "معرّف الإرسال المحفوظ الذي تعيده NO_PHONE؛ أعده عند إدخال الرقم لتبقى هوية المستند والمستلم نفسها.", Nothing),
            SilaAgentText.Prop("phone", "string", "رقم يذكره المستخدم صراحة حين تقول الأداة إن البطاقة بلا رقم. لا تخترع رقمًا ولا تأخذه من مكان آخر.", Nothing),
            SilaAgentText.Prop("message", "string", "نص قصير يرافق المستند (اختياري؛ فارغ = نص سيلا المعتاد).", Nothing)},
            {"document", "channel"})

        ' ConfirmRequired marks this tool as needing confirmation; the explicit-intent shortcut in
        ' Prepare then decides whether a card is actually shown.
        Return New SilaAgentTool With {
            .Name = "send_document",
            .Description = "يرسل فاتورة أو إيصالًا أو كشف حساب من سيلا إلى صاحب الحساب عبر واتساب (ملف PDF بتصميم سيلا) أو SMS (نص). يحسم المستند والمستلم ويتحقق من الصلاحيات والقناة والرقم. طلب واتساب الصريح يُضاف للطابور مباشرة؛ الاقتراح يعرض بطاقة بزر إرسال. إن أعادت NO_PHONE فاطلب الرقم ثم أعد النداء بـ phone وsend_id نفسه؛ يُحفظ الرقم الناقص فقط إن كانت صلاحية تعديل البطاقة متاحة. اذكر حالة الطابور كما تعيدها الأداة؛ لا تدّع التسليم قبل تأكيده.",
            .Schema = schema,
            .Kind = SilaAgentToolKind.ConfirmRequired,
            .Handler = Function(ctx, args) Task.FromResult(Prepare(ctx, args))}
    End Function

    ''' <summary>
    ''' المرحلة الأولى: تحسم المستند والمستلم. طلب واتساب صريح في رسالة المستخدم الحالية
    ''' (لا اقتراح ولا نفي) يُضاف إلى الطابور مباشرة؛ وغير ذلك تُعرض بطاقة تأكيد بزر «إرسال».
    ''' </summary>
    Friend Shared Function Prepare(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Both values are lowercased before the checks below, so the model's arguments may differ
        ' in letter case.
        Dim family = SilaAgentText.Str(args, "document").ToLowerInvariant()
        Dim channel = SilaAgentText.Str(args, "channel").ToLowerInvariant()

        If family <> "invoice" AndAlso family <> "receipt" AndAlso family <> "statement" Then
            Return SilaAgentToolResult.Fail("document يجب أن يكون invoice أو receipt أو statement.")
        End If
        If channel <> "whatsapp" AndAlso channel <> "sms" Then
            Return SilaAgentToolResult.Fail("channel يجب أن يكون whatsapp أو sms.")
        End If
        ' A statement exists only as a PDF file, so the statement-over-SMS pair is refused before
        ' any database work.
        If family = "statement" AndAlso channel = "sms" Then
            Return SilaAgentToolResult.Fail("كشف الحساب ملف، فيُرسل عبر واتساب فقط (كما في سيلا). اعرض على المستخدم واتساب.")
        End If

        ' ChannelDenial returns an empty string when the channel is allowed; any other text is the
        ' refusal shown to the model.
        Dim denied = ChannelDenial(ctx.Session, channel)
        If denied <> "" Then Return SilaAgentToolResult.Fail(denied)

        Dim existing As Pending = Nothing
        Dim sendId As Guid
        ' A send_id resumes a saved request. LoadPending accepts it only for the same chat and
        ' user, and the family and channel must also match. Otherwise the call fails instead of
        ' silently starting a different send.
        If Guid.TryParse(SilaAgentText.Str(args, "send_id"), sendId) Then
            existing = LoadPending(sendId, ctx.ChatId, ctx.Session.UserNo)
            If existing Is Nothing OrElse existing.Family <> family OrElse existing.Channel <> channel Then
                Return SilaAgentToolResult.Fail("انتهى طلب الإرسال أو لا يطابق هذا المستند؛ اطلب الإرسال من جديد.")
            End If
        End If

        ' On resume, document_no, account_id, message and similar arguments are ignored; the saved
        ' record fixes the document and recipient.
        Dim p As Pending
        If existing IsNot Nothing Then
            p = existing
        Else
            ' Fresh request: the message is cut to 600 characters, and explicit intent is taken
            ' from the user's current text only.
            p = New Pending With {
                .ChatId = ctx.ChatId,
                .UserNo = ctx.Session.UserNo,
                .Channel = channel,
                .Family = family,
                .Message = SilaAgentText.Truncate(SilaAgentText.Str(args, "message"), 600),
                .WebSessionId = VelratoAiEngine.TurnWebSession,
                .ExplicitSend = HasExplicitSendIntent(ctx.UserText)
            }

            ' Each resolver either fills SheetId, DocumentId, AccountId and Title on p, or returns
            ' refusal text, which ends the call.
            Dim denial As String = ""
            If family = "statement" Then
                denial = ResolveStatement(ctx, args, p)
            Else
                denial = ResolveDocument(ctx, args, p)
            End If
            If denial <> "" Then Return SilaAgentToolResult.Fail(denial)
            Dim requestId As Guid
            ' With a Guid request id, the token comes from that id plus SourceIdentity and the
            ' channel. A retry of the same request that resolves to the same document and channel
            ' therefore gets the same token. Without one, a random Guid is used.
            p.Token = If(ctx.LogContext IsNot Nothing AndAlso Guid.TryParse(ctx.LogContext.RequestId, requestId),
                SilaAiWebDocumentRunner.StableEffectId(requestId, "send:" + SourceIdentity(p) + ":" + channel).ToString("N"),
                Guid.NewGuid().ToString("N"))
            ' If a record already exists under this token, the stored copy replaces the fresh one,
            ' keeping flags such as SmsAttempted and the original CreatedUtc.
            Dim persisted = LoadPending(Guid.Parse(p.Token), ctx.ChatId, ctx.Session.UserNo)
            If persisted IsNot Nothing Then p = persisted
        End If

        ' This runs after resolution and also for resumed requests, so a current message such as
        ' "لا ترسل" or "إلغاء" stops the send even mid-flow.
        If Regex.IsMatch(If(ctx.UserText, ""), "لا\s*(ترسل|تبعث)|إلغاء|الغاء", RegexOptions.IgnoreCase) Then
            Return SilaAgentToolResult.Fail("لم يُرسل شيء؛ طلب الإلغاء لا يجيز الإرسال.")
        End If

        ' يُربط الإرسال بالدورة الحالية لا بجلسة قديمة.
        If SilaAssistantGateway.IsWebTurn Then p.WebSessionId = VelratoAiEngine.TurnWebSession

        ' The recipient card is re-read on every call, so a resumed request sees the card's
        ' current name and phone.
        Dim acct = AccountRow(p.AccountId)
        If acct Is Nothing Then Return SilaAgentToolResult.Fail("حساب المستلم غير موجود أو محذوف.")
        p.AccountName = Convert.ToString(acct("TreeName"), CultureInfo.InvariantCulture).Trim()

        Dim cc = Convert.ToString(acct("ContCode"), CultureInfo.InvariantCulture)
        Dim mob = Convert.ToString(acct("MobileNo"), CultureInfo.InvariantCulture)
        ' PhoneDigits turns Unicode digits into ASCII digits and keeps every other character, so
        ' the typed value may still hold "+", spaces or dashes.
        Dim typed = PhoneDigits(SilaAgentText.Str(args, "phone"))

        ' Two paths follow: a card without a phone uses the number the user typed, while a card
        ' with a phone always uses the card's number.
        Dim missing = VelratoWhatsAppE164.IsMissingAccountPhone(cc, mob)
        ' SavePhone is reset on every call and set again only once a typed number is accepted
        ' below.
        p.PhoneWasMissing = missing
        p.SavePhone = False
        Dim note = ""
        Dim savePhoneWasDenied = False
        If missing Then
            ' رقم الحساب ناقص: نطلب الرقم ونحفظه، أو نرسل إليه لهذه المرة فقط
            ' إن لم تتوفر صلاحية تعديل البطاقة.
            If typed <> "" AndAlso Not PhoneWasProvided(ctx.UserText, typed) Then
                Return SilaAgentToolResult.Fail("لم أجد الرقم المذكور في رسالة المستخدم. اطلب منه كتابة رقم المستلم؛ لا تستخدم رقمًا مستنتجًا.")
            End If

            ' No number yet: the request is saved as waiting and the loop stops. The model text
            ' carries "NO_PHONE send_id=<token>" so that the next call resumes this same record.
            If typed = "" Then
                p.WaitingForPhone = True
                RememberPending(p)
                CanSavePhone(ctx.Session)
                Return New SilaAgentToolResult With {
                    .Succeeded = True, .StopLoop = True,
                    .TextForModel = "NO_PHONE send_id=" & p.Token & "; resume send_document with the same document/channel and the user's phone.",
                    .UserFacing = SilaProcessResult.CreateSuccess(
                        "ما رقم " & If(channel = "sms", "الهاتف", "واتساب") &
                        " لـ«" & p.AccountName & "»؟ " &
                        If(p.ExplicitSend, "سأكمل طلب الإرسال بعد إدخال الرقم. ", "") &
                        If(CanSavePhone(ctx.Session), "سأحفظه في بطاقة الحساب إن بقيت صلاحية التعديل متاحة.", "سيُستخدم لهذا الإرسال فقط؛ صلاحية تعديل البطاقة غير متاحة."),
                        , 0, "silaai_send_phone", , , , "application/pdf")}
            End If

            ' Whether the number will be written to the card is decided here from the edit
            ' permission; a denial becomes a note for the model and a line on the card.
            p.SavePhone = CanSavePhone(ctx.Session)
            savePhoneWasDenied = Not p.SavePhone
            Try
                ' A typed number is normalised with "218" as its default country code; any
                ' exception from normalisation means the number is invalid and the call fails.
                p.RecipientE164 = VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone("218", typed))
            Catch
                Return SilaAgentToolResult.Fail("الرقم «" & SilaAgentText.Truncate(typed, 30) & "» غير صالح. اطلب من المستخدم رقمًا صحيحًا (مثل 0912345678 أو +218912345678).")
            End Try
            If savePhoneWasDenied Then
                note = Chr(10) & "[للنموذج: لا تملك صلاحية حفظ الرقم في بطاقة الحساب؛ سيُرسل إلى الرقم الذي ذكره المستخدم لهذا الإرسال فقط ولن يُحفظ في البطاقة. قل ذلك للمستخدم بوضوح.]"
            End If
        Else
            Try
                ' The card's ContCode and MobileNo are normalised together; a throw here means the
                ' stored card number cannot be used.
                p.RecipientE164 = VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(cc, mob))
            Catch
                Return SilaAgentToolResult.Fail("رقم الهاتف في بطاقة «" & p.AccountName & "» غير صالح. صحّحه من بطاقة الحساب ثم أعد الطلب.")
            End Try
            ' A typed number that differs from the card's number is ignored. Only a note tells the
            ' model that the card number was used.
            If typed <> "" AndAlso Not SamePhone(typed, p.RecipientE164) Then
                note = Chr(10) & "[للنموذج: للبطاقة رقم مسجل، فاستُعمل رقم البطاقة لا الرقم المذكور؛ سيلا لا يرسل إلى رقم غير رقم صاحب الحساب. لتغييره يُعدَّل في بطاقة الحساب.]"
            End If
        End If

        ' SMS: الرسالة لأرقام ليبية فقط؛ غير الليبي بلا رسائل عبر SMS.
        If channel = "sms" AndAlso Not SMS_Sender.IsValidSmsMobileNo(SMS_Sender.CleanSmsMobileNo(p.RecipientE164)) Then
            ' SMS goes only to numbers that pass IsValidSmsMobileNo once cleaned. Other numbers
            ' are pointed to WhatsApp.
            Return SilaAgentToolResult.Fail("رسائل SMS في سيلا للأرقام الليبية فقط (218 9x). استعمل واتساب لهذا الرقم.")
        End If

        ' For WhatsApp, an outbox row already present for this token and source is reported with
        ' its status instead of being queued again; SMS always gets Nothing here.
        Dim existingSend = ExistingWhatsAppResult(p)
        If existingSend IsNot Nothing Then
            Return AsToolResult(existingSend)
        End If
        ' At most three outbox rows per account within a rolling 24 hours, counted across every
        ' document family and both source kinds by RecentSends.
        If RecentSends(p) >= 3 Then
            Return SilaAgentToolResult.Fail("أُرسلت لهذا الحساب ثلاث رسائل خلال 24 ساعة؛ أعد المحاولة لاحقًا (حد سيلا للحساب الواحد).")
        End If

        ' The default text is built only when the user gave none; it needs AccountName and Title,
        ' which are both set by now.
        If p.Message = "" Then p.Message = DefaultMessage(p)
        ' WaitingForPhone is cleared and the record saved before the token enters the memory map.
        ' Cleanup runs first so expired entries are dropped on each successful prepare.
        p.WaitingForPhone = False
        RememberPending(p)
        Cleanup()
        _pending(p.Token) = p

        ' Immediate queuing applies only to WhatsApp, with explicit intent recorded when the
        ' request was created or present in the current message. SMS always goes through the
        ' confirmation button.
        If p.Channel = "whatsapp" AndAlso (p.ExplicitSend OrElse HasExplicitSendIntent(ctx.UserText)) Then
            Return AsToolResult(HandleAction(ctx.ChatId, ctx.Session, ActionPrefix & p.Token, ctx.LogContext))
        End If

        ' The phone shown is wrapped by ShownPhone so it keeps its left-to-right order inside
        ' Arabic lines.
        Dim shown = ShownPhone(p.RecipientE164)
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("**تأكيد الإرسال**")
        sb.AppendLine("- المستند: " & p.Title)
        sb.AppendLine("- إلى: «" & p.AccountName & "» على " & shown)
        sb.AppendLine("- عبر: " & If(channel = "whatsapp", "واتساب (ملف PDF بتصميم سيلا)", "رسالة SMS نصية"))
        If p.SavePhone Then sb.AppendLine("- سيُحفظ الرقم " & shown & " في بطاقة الحساب.")
        If savePhoneWasDenied Then sb.AppendLine("- لن يُحفظ الرقم " & shown & " في بطاقة الحساب (لا تملك صلاحية التعديل)؛ يُستعمل لهذا الإرسال فقط.")
        sb.AppendLine()
        sb.AppendLine("النص: " & p.Message)
        ' Card text is trimmed so the blank separator line does not leave trailing whitespace.
        Dim confirm = SilaProcessResult.CreateSuccess(sb.ToString().Trim(), , 1, "silaai_send_confirm", , , , "application/pdf")
        ' Both buttons carry only the token; HandleAction reloads everything else from the store
        ' when one is pressed.
        confirm.ReplyMarkup = New InlineKeyboardMarkup({
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("إرسال", ActionPrefix & p.Token),
                                        InlineKeyboardButton.WithCallbackData("إلغاء", CancelPrefix & p.Token)}})
        ' StopLoop ends the agent turn on the card, and any phone note is appended only to the
        ' model-facing text.
        Return New SilaAgentToolResult With {
            .Succeeded = True, .StopLoop = True, .UserFacing = confirm, .RowCount = 1,
            .TextForModel = "[عُرضت بطاقة تأكيد الإرسال على المستخدم بزر «إرسال»؛ لم يُرسل شيء بعد.]" & note}
    End Function

    ''' <summary>
    ''' Returns an empty string when the channel is allowed. WhatsApp needs both the licensed form
    ''' and the user permission. SMS needs the permission, a loaded ProgDr and valid SMS settings;
    ''' the settings error text is not passed on.
    ''' </summary>
    Friend Shared Function ChannelDenial(session As SilaTelegramAuthSession, channel As String) As String
        If channel = "whatsapp" Then
            If Not GlobalVariables.FormAccess("الواتساب", False) Then Return "ترخيص الشركة لا يشمل «الواتساب»، فلا يمكن الإرسال عبره. اقترح SMS إن كانت متاحة."
            If Not SilaAiAccess.Can(session, "settings.whatsapp.access") Then Return "لا تملك صلاحية «الواتساب» في سيلا. اطلبها من مدير النظام."
            Return ""
        End If
        If Not SilaAiAccess.Can(session, "settings.sms.access") Then Return "لا تملك صلاحية «إرسال الرسائل النصية» في سيلا. اطلبها من مدير النظام."
        Dim err = ""
        If TelvaBexModule.ProgDr Is Nothing OrElse Not SMS_Sender.HasValidSmsSettings(err) Then Return "خدمة SMS غير مهيأة في «إعدادات النظام» ← «الرسائل SMS»."
        Return ""
    End Function

    ''' <summary>
    ''' Evaluates the card-edit permission in its own short serializable transaction. A missing
    ''' session, a non-positive user or any exception yields False.
    ''' </summary>
    Private Shared Function CanSavePhone(session As SilaTelegramAuthSession) As Boolean
        If session Is Nothing OrElse session.UserNo <= 0 Then Return False
        Try
            Dim connectionString = SilaSqlExecutor.GetConnectionString()
            Using c As New SqlConnection(connectionString)
                c.Open()
                ' The isolation level must be Serializable, because CanSavePhoneWithinSource
                ' refuses any other level.
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    Dim allowed = CanSavePhoneWithinSource(c, tx, session.UserNo, connectionString)
                    tx.Commit()
                    Return allowed
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that checks against the default connection string.
    ''' </summary>
    Private Shared Function CanSavePhoneWithin(c As SqlConnection, tx As SqlTransaction, actor As Long) As Boolean
        Return CanSavePhoneWithinSource(c, tx, actor, SilaSqlExecutor.GetConnectionString())
    End Function

    ''' <summary>
    ''' Evaluates the legacy ChEditHaraka permission inside the caller's transaction. Every guard
    ''' below must hold, and any failure returns False rather than throwing a permission error.
    ''' </summary>
    Friend Shared Function CanSavePhoneWithinSource(c As SqlConnection, tx As SqlTransaction, actor As Long, source As String) As Boolean
        ' The transaction must belong to this connection and be Serializable, and the actor must
        ' be positive.
        If actor <= 0 OrElse c Is Nothing OrElse tx Is Nothing OrElse Not ReferenceEquals(tx.Connection, c) OrElse tx.IsolationLevel <> IsolationLevel.Serializable Then Return False
        ' The open connection must point at the same server and database as the source string,
        ' compared without regard to case, so a snapshot for one database is never applied to
        ' another.
        Dim expected As New SqlConnectionStringBuilder(source)
        If Not String.Equals(c.DataSource, expected.DataSource, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(c.Database, expected.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        ' The policy generation is read inside this transaction, so the permission snapshot is
        ' tied to the generation current at this moment.
        Dim generation = SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(c, tx, actor)
        Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(actor, source, generation)
        ' The snapshot must be for this actor, fully loaded with its store available, and bound to
        ' the same native source as read in this transaction.
        If snapshot Is Nothing OrElse snapshot.UserNo <> actor OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse
           snapshot.NativeSourceBinding <> SilaPermissionPriorPolicyStore.ReadSourceBinding(c, tx) Then Return False
        Dim userRows = VelratoStoreRepository.Table(c, tx,
            "SELECT g.*,u.UserNo FROM dbo.TblUser u JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u",
            "@u", actor).Rows
        ' Exactly one user-with-group row is required; zero or duplicate rows deny.
        If userRows.Count <> 1 Then Return False
        Return SilaPermissionEvaluator.EvaluateLegacyPermissionFor(
            SilaPermissionSubject.ForUser(actor, userRows(0), snapshot), "ChEditHaraka", False).ExecuteAllowed
    End Function


    ''' <summary>
    ''' Finds one invoice or receipt. Invoices take their party from TreeID. Receipts take TreeID_da
    ''' for form type 8, TreeID_ma for form type 9, and otherwise 0, which the account check below
    ''' then rejects.
    ''' </summary>
    Private Shared Function ResolveDocument(ctx As SilaAgentToolContext, args As JObject, p As Pending) As String
        Dim isInvoice = p.Family = "invoice"
        Dim tbl = If(isInvoice, "dbo.TblFatora", "dbo.TblEsal")
        Dim idCol = If(isInvoice, "FatoraID", "EsalID")
        Dim amt = If(isInvoice, "FatoraAlsafy", "EsalAlQema")
        Dim partyExpr = If(isInvoice, "d.TreeID", "CASE s.DocumentType WHEN 8 THEN d.TreeID_da WHEN 9 THEN d.TreeID_ma ELSE 0 END")

        ' Deleted rows are excluded; every later condition is appended with AND and a parameter.
        Dim conditions As New Text.StringBuilder("ISNULL(d.Del,0)<>1")
        Dim params As New List(Of SqlParameter)
        Dim bookId = SilaAgentText.Int(args, "book_id", 0)
        ' book_id filters DocumentType, the column that joins to TblSheet.SheetID.
        If bookId > 0 Then
            conditions.Append(" AND d.DocumentType=@b")
            params.Add(New SqlParameter("@b", SqlDbType.Int) With {.Value = CInt(bookId)})
        End If
        Dim no = SilaAgentText.Str(args, "document_no")
        ' Newest internal id first, so when duplicates exist the ambiguity list is ordered newest
        ' to oldest.
        Dim order = "d." & idCol & " DESC"
        Dim docId = SilaAgentText.Int(args, "document_id", 0)
        ' document_id narrows to one internal id and may be combined with document_no, book_id and
        ' date.
        If docId > 0 Then
            conditions.Append(" AND d." & idCol & "=@id")
            params.Add(New SqlParameter("@id", SqlDbType.BigInt) With {.Value = docId})
        End If
        Dim docDate As Date
        ' A date that does not parse as yyyy-MM-dd is dropped silently rather than rejected.
        If Date.TryParseExact(SilaAgentText.Str(args, "document_date"), "yyyy-MM-dd",
                              CultureInfo.InvariantCulture, DateTimeStyles.None, docDate) Then
            conditions.Append(" AND d.DocumentDate=@dd")
            params.Add(New SqlParameter("@dd", SqlDbType.[Date]) With {.Value = docDate})
        End If

        ' Three ways to pick the document: a document number, latest=true tied to this turn's PDF
        ' requests, or document_id alone. Anything else asks the user to be specific.
        If no <> "" Then
            conditions.Append(" AND CONVERT(nvarchar(50),d.DocumentNo)=@n")
            params.Add(New SqlParameter("@n", SqlDbType.NVarChar, 50) With {.Value = no})
        ElseIf SilaAgentText.Bool(args, "latest", False) AndAlso docId <= 0 Then
            Dim commitments = SilaAgentCommitments.Current
            Dim requestedPdfs = If(commitments Is Nothing, New List(Of SilaAgentCommitments.PdfRequest)(),
                commitments.PdfRequests.Where(Function(x) x.Kind = p.Family AndAlso
                    x.SheetId > 0 AndAlso x.DocumentId > 0).ToList())
            If requestedPdfs.Count <> 1 Then Return "حدد المستند والدفتر المراد إرساله؛ لا أختار آخر مستند في قاعدة البيانات بدلًا عنك."
            ' An explicit book that contradicts the book of that single request is refused rather
            ' than overridden.
            If bookId > 0 AndAlso bookId <> requestedPdfs(0).SheetId Then Return "الدفتر لا يطابق المستند المحدد في المحادثة."
            conditions.Append(" AND d.DocumentType=@sourceBook AND d." & idCol & "=@sourceId")
            params.Add(New SqlParameter("@sourceBook", SqlDbType.BigInt) With {.Value = requestedPdfs(0).SheetId})
            params.Add(New SqlParameter("@sourceId", SqlDbType.BigInt) With {.Value = requestedPdfs(0).DocumentId})
        ElseIf docId <= 0 Then
            Return "حدد رقم المستند والدفتر، أو latest=true لمستند واحد محدد في الدورة الحالية."
        End If


        ' Only these form types are accepted: 1 to 4 for invoices, 8 and 9 for receipts.
        If isInvoice Then
            conditions.Append(" AND s.DocumentType IN (1,2,3,4)")
        Else
            conditions.Append(" AND s.DocumentType IN (8,9)")
        End If
        ' A restricted level of zero or more means clearance applies; only then is DocLevel
        ' selected, and the filter below reads it.
        Dim restrictedLevel = SilaDocumentReaderClearance.RestrictedLevel(ctx.ConnectionString, ctx.Session.UserNo)

        ' TOP (5) is taken before the clearance and sheet filters run in memory. For example, five
        ' rows fetched with two above clearance leave three, which are reported as ambiguous.
        Dim rows = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP (5) d." & idCol & " AS DocId, d.DocumentType AS SheetId, d.DocumentNo, d.DocumentDate, " &
            "ISNULL(d.DocumentWait,0) AS Wait, CONVERT(decimal(18,3),ISNULL(d." & amt & ",0)) AS Amount, " &
            partyExpr & " AS PartyId, s.SheetName, s.DocumentType AS FormType" &
            If(restrictedLevel >= 0, ", ISNULL(d.DocumentClassification,0) AS DocLevel ", " ") &
            "FROM " & tbl & " d JOIN dbo.TblSheet s ON s.SheetID=d.DocumentType " &
            "WHERE " & conditions.ToString() & " ORDER BY " & order,
            params.ToArray(), ctx.LogContext).Rows.Cast(Of DataRow)().Where(Function(r)
                ' مستند فوق مستوى قارئ الحساب يُعامل كأنه غير موجود.
                If restrictedLevel >= 0 AndAlso Convert.ToInt32(r("DocLevel"), CultureInfo.InvariantCulture) > restrictedLevel Then Return False
                ' Each surviving row's sheet must also be usable in the current permission
                ' context.
                Return SilaPermissionService.CanUseSheetForCurrentContext(CInt(r("SheetId")), ctx.LogContext)
            End Function).ToList()

        ' Hidden and missing documents give the same not-found text.
        If rows.Count = 0 Then Return "لم أجد " & If(isInvoice, "فاتورة", "إيصالًا") & " بهذا الرقم في دفاترك المتاحة لك."
        ' Each ambiguous row is listed with sheet, date, amount and internal id, so the model can
        ' ask the user and call again with document_id.
        If rows.Count > 1 Then
            Return "AMBIGUOUS: يوجد أكثر من مستند بالرقم " & no & ":" & Chr(10) &
                   String.Join(Chr(10), rows.Select(Function(r) "- «" & Convert.ToString(r("SheetName"), CultureInfo.InvariantCulture).Trim() & "» بتاريخ " &
                        Convert.ToDateTime(r("DocumentDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                        " بقيمة " & Convert.ToDecimal(r("Amount"), CultureInfo.InvariantCulture).ToString("#,##0.###", CultureInfo.InvariantCulture) &
                        " (document_id " & Convert.ToString(r("DocId"), CultureInfo.InvariantCulture) & ")")) &
                   Chr(10) & "اسأل المستخدم أيها يقصد بالتاريخ والقيمة (ask_choice)، ثم أعد النداء بـ document_id المختار."
        End If

        Dim row = rows(0)
        ' The print permission key depends on the form type; an empty key means no print check is
        ' made.
        Dim formType = Convert.ToInt64(row("FormType"), CultureInfo.InvariantCulture)
        Dim printPerm = If(isInvoice, SilaPermissionCatalog.DocumentPermissionKey(formType, "Print"), SilaPermissionCatalog.ReceiptPermissionKey(formType, "Print"))
        If printPerm <> "" AndAlso Not SilaAiAccess.Can(ctx.Session, printPerm) Then
            Return "لا تملك صلاحية «طباعة» هذا المستند، فلا يمكن إرساله."
        End If

        p.SheetId = Convert.ToInt64(row("SheetId"), CultureInfo.InvariantCulture)
        p.DocumentId = Convert.ToInt64(row("DocId"), CultureInfo.InvariantCulture)
        Dim accountId = SilaAgentText.Int(args, "account_id", 0)
        ' An explicit account_id overrides the document's own party, which allows sending a cash
        ' document to a chosen account.
        p.AccountId = If(accountId > 0, accountId, Convert.ToInt64(row("PartyId"), CultureInfo.InvariantCulture))
        ' A zero party, or an account under the treasury or bank roots, cannot be the recipient,
        ' so the model is asked to resolve an account.
        If p.AccountId <= 0 OrElse IsCashOrBank(p.AccountId) Then
            Return "هذا المستند بلا حساب عميل أو مورد (نقدي). اسأل المستخدم لمن يُرسل، واحسم الحساب بـ find_account ثم أعد النداء بـ account_id."
        End If
        ' Amounts use "#,##0.###", so 1234.5 prints as "1,234.5" and 1000 as "1,000".
        p.Title = "«" & Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim() & "» رقم " &
                  Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture) & " بتاريخ " &
                  Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
                  " بقيمة " & Convert.ToDecimal(row("Amount"), CultureInfo.InvariantCulture).ToString("#,##0.###", CultureInfo.InvariantCulture)
        Return ""
    End Function

    ''' <summary>
    ''' Statements need the account-movement permission and an explicit account. SheetId and
    ''' DocumentId stay 0, so SourceIdentity tells statements apart by date range.
    ''' </summary>
    Private Shared Function ResolveStatement(ctx As SilaAgentToolContext, args As JObject, p As Pending) As String
        If Not SilaAiAccess.Can(ctx.Session, "accounting.accountmovement.access") Then
            Return "لا تملك صلاحية «كشف حساب»، فلا يمكن إرسال كشف."
        End If
        p.AccountId = SilaAgentText.Int(args, "account_id", 0)
        If p.AccountId <= 0 Then Return "حدد حساب الكشف (account_id من find_account)."

        Dim f As Date, t As Date
        ' Missing or malformed dates default to January 1 of the current year through today.
        If Not Date.TryParseExact(SilaAgentText.Str(args, "from"), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, f) Then
            f = New Date(Date.Today.Year, 1, 1)
        End If
        If Not Date.TryParseExact(SilaAgentText.Str(args, "to"), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, t) Then
            t = Date.Today
        End If
        ' The range must not run backwards, and it may span at most 366 days, so a difference of
        ' 367 days is refused.
        If t < f OrElse (t - f).TotalDays > 366 Then Return "فترة الكشف غير صالحة (حتى سنة واحدة)."
        p.FromDate = f : p.ToDate = t
        p.Title = "كشف حساب من " & f.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & t.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return ""
    End Function

    ''' <summary>
    ''' Returns the single non-deleted account row with nulls turned into empty strings, or Nothing
    ''' when there is no such row.
    ''' </summary>
    Private Shared Function AccountRow(accountId As Long) As DataRow
        Dim dt = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP (1) ISNULL(TreeName,N'') TreeName, ISNULL(ContCode,N'') ContCode, ISNULL(MobileNo,N'') MobileNo " &
            "FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(Del,0)<>1",
            New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = accountId}}, Nothing)
        If dt.Rows.Count <> 1 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' A recursive CTE walks from the account up through its parents, capped at 20 levels. It is
    ''' True when the account or any ancestor is a treasury or bank root in TblTreeStatic. Any SQL
    ''' error, including running past that cap, yields False.
    ''' </summary>
    Private Shared Function IsCashOrBank(accountId As Long) As Boolean
        Try
            Dim dt = SilaSqlExecutor.ExecuteLookup(
                "WITH up AS (SELECT TreeID, TreeParentID FROM dbo.TblTree WHERE TreeID=@a UNION ALL " &
                "SELECT t.TreeID, t.TreeParentID FROM dbo.TblTree t JOIN up ON t.TreeID=up.TreeParentID) " &
                "SELECT COUNT(*) AS N FROM up JOIN dbo.TblTreeStatic s ON up.TreeID IN (s.TreeID_Khazena, s.TreeID_Bank) OPTION (MAXRECURSION 20)",
                New SqlParameter() {New SqlParameter("@a", SqlDbType.BigInt) With {.Value = accountId}}, Nothing)
            Return dt.Rows.Count = 1 AndAlso Convert.ToInt32(dt.Rows(0)("N"), CultureInfo.InvariantCulture) > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts outbox rows from either AI source kind for this account in the last day. The prefix
    ''' "account:12:%" matches every family for account 12 but not account 123, thanks to the
    ''' trailing colon. A missing table or any error counts as 0.
    ''' </summary>
    Private Shared Function RecentSends(p As Pending) As Integer
        Try
            Dim dt = SilaSqlExecutor.ExecuteLookup(
                "IF OBJECT_ID(N'dbo.TblWhatsAppOutbox',N'U') IS NULL SELECT 0 AS N ELSE SELECT COUNT(*) AS N FROM dbo.TblWhatsAppOutbox " &
                "WHERE SourceKind IN(N'SilaAi.Document',N'SilaAi.WebDocument') AND SourceId LIKE @s AND CreatedAtUtc>DATEADD(day,-1,SYSUTCDATETIME())",
                {New SqlParameter("@s", SqlDbType.NVarChar, 200) With {.Value = "account:" & p.AccountId.ToString(CultureInfo.InvariantCulture) & ":%"}}, Nothing)
            Return If(dt.Rows.Count = 1, Convert.ToInt32(dt.Rows(0)("N"), CultureInfo.InvariantCulture), 0)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Builds "السيد &lt;name&gt;، مرفق &lt;title&gt;." without guillemets. SMS drops the word
    ''' "مرفق", and the company title from TblInfo is added on a new line when it can be read.
    ''' </summary>
    Private Shared Function DefaultMessage(p As Pending) As String
        Dim company = ""
        Try
            ' The cached lookup may fail; the message is then sent without the company line.
            company = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("TblInfo.Titel", "SELECT Titel FROM TblInfo", 30), CultureInfo.InvariantCulture).Trim()
        Catch
        End Try
        Dim body = "السيد " & p.AccountName & "، " &
                   If(p.Channel = "whatsapp", "مرفق ", "") & p.Title.Replace("«", "").Replace("»", "") & "."
        Return If(company <> "", body & Chr(10) & company, body)
    End Function

    ''' <summary>
    ''' Normalises the typed number with the "218" default and compares it by ordinal with the given
    ''' E.164 string; a number that cannot be normalised is never considered the same.
    ''' </summary>
    Private Shared Function SamePhone(typed As String, e164 As String) As Boolean
        Try
            Return String.Equals(VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone("218", PhoneDigits(typed))), e164, StringComparison.Ordinal)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function ShownPhone(e164 As String) As String
        ' FSI…PDI: يبقى الرقم سليم الاتجاه داخل سطر عربي.
        Return ChrW(&H2066) & e164 & ChrW(&H2069)
    End Function

    ''' <summary>قصد الإرسال الصريح في رسالة المستخدم الحالية — غير النفي والاقتراح.</summary>
    Friend Shared Function HasExplicitSendIntent(text As String) As Boolean
        ' Negation and suggestion patterns are tested first and win. For example, "هل أرسل
        ' الفاتورة؟" holds "أرسل" yet returns False. A null text counts as an empty string.
        Dim t = If(text, "")
        If Regex.IsMatch(t, "لا\s*(ترسل|تبعث)|لا\s*(أريد|اريد)\s*إرسال|هل\s*أرسل|اقترح|اقتراح", RegexOptions.IgnoreCase) Then Return False
        Return Regex.IsMatch(t, "أرسل|ارسل|أبعث|ابعث|send|(?:أريد|اريد|يرجى|رجاء).*إرسال", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Requests bound to a web session get their own source kind; RecentSends counts both kinds
    ''' together.
    ''' </summary>
    Private Shared Function SourceKind(p As Pending) As String
        Return If(p.WebSessionId <> Guid.Empty, "SilaAi.WebDocument", "SilaAi.Document")
    End Function

    ''' <summary>
    ''' Char.IsDigit also matches Arabic-Indic digits, so "٠٩١" becomes "091"; non-digits are copied
    ''' unchanged.
    ''' </summary>
    Private Shared Function PhoneDigits(value As String) As String
        Dim sb As New Text.StringBuilder()
        For Each ch In If(value, "")
            If Char.IsDigit(ch) Then
                sb.Append(CInt(Char.GetNumericValue(ch)).ToString(CultureInfo.InvariantCulture))
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Searches the user's text, with digits made ASCII, for phone-like runs. Each run has an
    ''' optional "+" or "00", then 8 to 22 characters of digits, spaces, brackets or hyphens that
    ''' start and end with a digit, and no digit on either side. Each run is normalised with the
    ''' "218" default and compared with SamePhone.
    ''' </summary>
    Friend Shared Function PhoneWasProvided(original As String, typed As String) As Boolean
        If String.IsNullOrWhiteSpace(original) OrElse String.IsNullOrWhiteSpace(typed) Then Return False
        For Each match As Match In Regex.Matches(PhoneDigits(original), "(?<![0-9])(?:\+|00)?[0-9][0-9 ()-]{6,20}[0-9](?![0-9])")
            Try
                ' Runs that NormalizePhone rejects with ArgumentException are skipped and the scan
                ' moves on.
                If SamePhone(typed, SilaWhatsAppCenterPresenter.NormalizePhone("218", match.Value)) Then Return True
            Catch ex As ArgumentException
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' For account 12, sheet 3, invoice 45 this gives "account:12:invoice:3:45"; statements add
    ''' ":yyyyMMdd:yyyyMMdd" after "0:0". The same string sets the token, the outbox SourceId, the
    ''' RecentSends prefix and the ReadSendAuthority match.
    ''' </summary>
    Private Shared Function SourceIdentity(p As Pending) As String
        Return "account:" & p.AccountId.ToString(CultureInfo.InvariantCulture) & ":" & p.Family & ":" &
               p.SheetId.ToString(CultureInfo.InvariantCulture) & ":" & p.DocumentId.ToString(CultureInfo.InvariantCulture) &
               If(p.Family = "statement", ":" & p.FromDate.ToString("yyyyMMdd") & ":" & p.ToDate.ToString("yyyyMMdd"), "")
    End Function

    ''' <summary>
    ''' Builds a prompt section that lists this chat's and user's unexpired saved send requests, so
    ''' a bare phone reply can be tied back to its send_id; it returns an empty string when there
    ''' are none.
    ''' </summary>
    Friend Shared Function PendingSection(chat As Long, actor As Long) As String
        Dim rows = SilaAiPendingDraftStore.ListPending(chat, actor, "send_document")
        Dim items As New List(Of String)
        For Each entry In rows
            Dim p = entry.Batch("send").ToObject(Of Pending)()
            ' Records older than the lifetime are skipped here even if the store still holds them.
            If p Is Nothing OrElse (DateTime.UtcNow - p.CreatedUtc).TotalMinutes > PendingMinutes Then Continue For
            items.Add("- send_id=" & p.Token & "; document=" & p.Family & "; channel=" & p.Channel & "; " & p.Title & "; recipient=" & p.AccountName & "; waiting_for_phone=" & p.WaitingForPhone.ToString())
        Next
        If items.Count = 0 Then Return ""
        Return "## طلبات إرسال محفوظة: عند جواب المستخدم برقم، استعمل send_document مع send_id نفسه؛ لا تختر مستندًا آخر." & Chr(10) & String.Join(Chr(10), items)
    End Function

    ''' <summary>
    ''' Returns the stored request only if its purpose is send_document and its chat, user and token
    ''' all match the caller; any mismatch returns Nothing rather than throwing.
    ''' </summary>
    Private Shared Function LoadPending(id As Guid, chat As Long, actor As Long) As Pending
        Dim entry = SilaAiPendingDraftStore.TryGet(id, chat, actor, True)
        If entry Is Nothing OrElse entry.Batch.Value(Of String)("purpose") <> "send_document" Then Return Nothing
        Dim payload = TryCast(entry.Batch("send"), JObject)
        If payload Is Nothing Then Return Nothing
        Dim p = payload.ToObject(Of Pending)()
        Return If(p IsNot Nothing AndAlso p.ChatId = chat AndAlso p.UserNo = actor AndAlso p.Token = id.ToString("N"),
            p, Nothing)
    End Function

    ''' <summary>
    ''' Creates the store entry on first save. Later saves replace the batch only while the entry is
    ''' pending or partial and set its state back to pending, so saved or cancelled entries are
    ''' never revived.
    ''' </summary>
    Private Shared Sub RememberPending(p As Pending)
        Dim entry = SilaAiPendingDraftStore.TryGet(Guid.Parse(p.Token), p.ChatId, p.UserNo, True)
        Dim batch As New JObject From {{"purpose", "send_document"}, {"send", JObject.FromObject(p)}}
        If entry Is Nothing Then
            entry = New SilaAiPendingDraftStore.Entry With {
                .DraftId = Guid.Parse(p.Token), .ChatId = p.ChatId, .UserNo = p.UserNo,
                .WebSessionId = p.WebSessionId, .Batch = batch, .Summary = "إرسال " & p.Title}
            SilaAiPendingDraftStore.Save(entry)
        ElseIf entry.State = "pending" OrElse entry.State = "partial" Then
            entry.Batch = batch
            SilaAiPendingDraftStore.Update(entry, "pending", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sets the final store state and drops the token from the memory map; a missing store entry
    ''' still leaves the map cleaned.
    ''' </summary>
    Private Shared Sub CompletePending(p As Pending, state As String)
        Dim entry = SilaAiPendingDraftStore.TryGet(Guid.Parse(p.Token), p.ChatId, p.UserNo, True)
        If entry IsNot Nothing Then SilaAiPendingDraftStore.Update(entry, state, Nothing)
        Dim removed As Pending = Nothing
        _pending.TryRemove(p.Token, removed)
    End Sub

    ''' <summary>
    ''' Inside the caller's transaction, loads the undeleted draft for this actor in pending,
    ''' partial or saved state. The purpose, user, token, WhatsApp channel and SourceIdentity must
    ''' all match the queued request. The stored authority must belong to the same actor and web
    ''' session. Any mismatch throws WEB_PERMISSION_DENIED.
    ''' </summary>
    Private Shared Function ReadSendAuthority(c As SqlConnection, tx As SqlTransaction, request As Guid,
                                              actor As Long, source As String) As SilaAiArtifactAuthority.Snapshot
        Dim rows = VelratoStoreRepository.Table(c, tx,
            "SELECT BatchJson FROM dbo.SilaAiPendingDraft WHERE DraftID=@id AND UserNo=@u AND Del=0 " &
            "AND State IN('pending','partial','saved')", "@id", request, "@u", actor).Rows
        If rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED")
        Dim batch = JObject.Parse(CStr(rows(0)(0)))
        If batch.Value(Of String)("purpose") <> "send_document" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED")
        Dim p = batch("send").ToObject(Of Pending)()
        If p Is Nothing OrElse p.UserNo <> actor OrElse p.Token <> request.ToString("N") OrElse
           p.Channel <> "whatsapp" OrElse SourceIdentity(p) <> source Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED")
        Dim authority = SilaAiArtifactAuthority.FromMetadata(c.ConnectionString, p.Authority)
        If authority.UserNo <> actor OrElse authority.SessionId <> p.WebSessionId Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED")
        End If
        Return authority
    End Function

    ''' <summary>
    ''' Enqueue guard run by the queue repository inside its transaction: it requires a user id and
    ''' verifies the stored authority.
    ''' </summary>
    Friend Shared Sub VerifyQueuedSource(c As SqlConnection, tx As SqlTransaction, request As SilaWhatsAppEnqueueRequest)
        If Not request.UserId.HasValue Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED")
        SilaAiArtifactAuthority.VerifyWithin(ReadSendAuthority(c, tx, request.RequestId, request.UserId.Value, request.SourceId), c, tx)
        Dim p = JObject.Parse(CStr(VelratoStoreRepository.Scalar(c, tx,
            "SELECT BatchJson FROM dbo.SilaAiPendingDraft WHERE DraftID=@id AND UserNo=@u AND Del=0",
            "@id", request.RequestId, "@u", request.UserId.Value)))("send").ToObject(Of Pending)()
        ' UPDLOCK and HOLDLOCK keep the account row fixed until the queue transaction ends.
        Dim account = VelratoStoreRepository.Table(c, tx,
            "SELECT ContCode,MobileNo FROM dbo.TblTree WITH(UPDLOCK,HOLDLOCK) WHERE TreeID=@id AND ISNULL(Del,0)=0",
            "@id", p.AccountId).Rows
        If account.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE")
        Dim countryCode = Convert.ToString(account(0)("ContCode"), CultureInfo.InvariantCulture)
        Dim mobile = Convert.ToString(account(0)("MobileNo"), CultureInfo.InvariantCulture)
        ' If the card has a phone by now, it must equal the queued recipient, or the enqueue fails
        ' with WEB_REQUEST_CONFLICT. A card still missing its phone lets the typed number through.
        If Not VelratoWhatsAppE164.IsMissingAccountPhone(countryCode, mobile) AndAlso
           VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(countryCode, mobile)) <> p.RecipientE164 Then
            Throw New SilaWebRejection("WEB_REQUEST_CONFLICT")
        End If
    End Sub

    ''' <summary>
    ''' Runs the same authority check in a serializable transaction on the caller's open connection;
    ''' any exception means the job may not be dispatched.
    ''' </summary>
    Friend Shared Function CanDispatchSource(c As SqlConnection, request As Guid, actor As Long, source As String) As Boolean
        Try
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                Dim authority = ReadSendAuthority(c, tx, request, actor, source)
                SilaAiArtifactAuthority.VerifyWithin(authority, c, tx)
                tx.Commit()
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up an outbox row by token, user, source kind and source identity, and turns its status
    ''' into a message. Statuses not listed fall to the generic "already in the queue" text.
    ''' </summary>
    Private Shared Function ExistingWhatsAppResult(p As Pending) As SilaProcessResult
        If p.Channel <> "whatsapp" Then Return Nothing
        Using c As New SqlConnection(SilaSqlExecutor.GetConnectionString())
            c.Open()
            Dim rows = VelratoStoreRepository.Table(c, Nothing,
                "IF OBJECT_ID(N'dbo.TblWhatsAppOutbox',N'U') IS NOT NULL SELECT JobStatus FROM dbo.TblWhatsAppOutbox " &
                "WHERE RequestId=@id AND CreatedByUser=@u AND SourceKind=@kind AND SourceId=@source",
                    "@id", Guid.Parse(p.Token), "@u", p.UserNo, "@kind", SourceKind(p), "@source", SourceIdentity(p)).Rows
            If rows.Count = 0 Then Return Nothing
            Dim status = CType(Convert.ToInt32(rows(0)(0), CultureInfo.InvariantCulture), VelratoWhatsAppJobStatus)
            Dim text As String
            Select Case status
                Case VelratoWhatsAppJobStatus.Accepted
                    text = "قبلت خدمة واتساب الرسالة؛ تابع حالة التسليم من المركز."
                Case VelratoWhatsAppJobStatus.Failed
                    text = "فشل الإرسال السابق؛ راجع السبب وإعادة المحاولة من مركز واتساب."
                Case VelratoWhatsAppJobStatus.Cancelled
                    text = "أُلغي طلب الإرسال السابق."
                Case VelratoWhatsAppJobStatus.UnknownOutcome
                    text = "نتيجة الإرسال السابق غير مؤكدة؛ لم يُنشأ إرسال مكرر."
                Case Else
                    text = "الرسالة موجودة في طابور واتساب؛ لم يُنشأ إرسال مكرر."
            End Select
            Return SilaProcessResult.CreateSuccess(text, ,
                1, "silaai_send_existing", , , , "application/pdf")
        End Using
    End Function

    ''' <summary>
    ''' Wraps a user-facing result for the agent: the loop stops, and the model gets the message as
    ''' plain text with its line breaks kept.
    ''' </summary>
    Private Shared Function AsToolResult(result As SilaProcessResult) As SilaAgentToolResult
        Return New SilaAgentToolResult With {
            .Succeeded = result.Succeeded,
            .UserFacing = result,
            .StopLoop = True,
            .TextForModel = VelratoAgentRuntime.PlainTextKeepingLines(If(result.MessageText, "")),
            .RowCount = If(result.Succeeded, 1, 0)}
    End Function

    ''' <summary>
    ''' Twelve random bytes from the cryptographic generator, written as 24 lowercase hex
    ''' characters.
    ''' </summary>
    Private Shared Function NewToken() As String
        Dim bytes = New Byte(11) {}
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return String.Concat(bytes.Select(Function(b) b.ToString("x2", CultureInfo.InvariantCulture)))
    End Function

    Private Shared Sub Cleanup()
        ' Expired keys are copied to a list first, so the dictionary is not changed while it is
        ' being enumerated.
        For Each key In _pending.Where(Function(x) (DateTime.UtcNow - x.Value.CreatedUtc).TotalMinutes > PendingMinutes).Select(Function(x) x.Key).ToList()
            Dim removed As Pending = Nothing
            _pending.TryRemove(key, removed)
        Next
    End Sub

    ''' <summary>
    ''' Null-safe test of whether callback data belongs to this sender: send, cancel or offer.
    ''' </summary>
    Friend Shared Function IsSendAction(data As String) As Boolean
        Dim d = If(data, "")
        Return d.StartsWith(ActionPrefix, StringComparison.Ordinal) OrElse
               d.StartsWith(CancelPrefix, StringComparison.Ordinal) OrElse
               d.StartsWith(OfferPrefix, StringComparison.Ordinal)
    End Function

    Friend Shared Function HandleAction(chatId As Long, session As SilaTelegramAuthSession, data As String,
                                        logContext As SilaAiLogContext) As SilaProcessResult
        ' Offer data must split into exactly three parts on "|": invoice or receipt, then positive
        ' book and document ids; anything else fails.
        If data.StartsWith(OfferPrefix, StringComparison.Ordinal) Then
            Dim parts = data.Substring(OfferPrefix.Length).Split("|"c)
            Dim bookId As Long, docId As Long
            If parts.Length <> 3 OrElse (parts(0) <> "invoice" AndAlso parts(0) <> "receipt") OrElse
               Not Long.TryParse(parts(1), bookId) OrElse Not Long.TryParse(parts(2), docId) OrElse
               bookId <= 0 OrElse docId <= 0 Then
                Return SilaProcessResult.CreateFailure("مستند الإرسال غير صالح.", "")
            End If
            ' The fixed user text contains "أرسل" and no negation, so ExplicitSend is true and
            ' Prepare queues at once unless a phone is missing or another check stops it.
            Dim prepared = Prepare(New SilaAgentToolContext With {.ChatId = chatId, .Session = session, .LogContext = logContext, .UserText = "أرسل المستند عبر واتساب"},
                New JObject From {{"document", parts(0)}, {"channel", "whatsapp"}, {"book_id", bookId}, {"document_id", docId}})
            ' Prepare's own user-facing result is preferred; otherwise its model text is wrapped
            ' as a success or a failure.
            Return If(prepared.UserFacing, If(prepared.Succeeded, SilaProcessResult.CreateSuccess(prepared.TextForModel, ,
                prepared.RowCount, "silaai_send_prepare", , , , "application/pdf"), SilaProcessResult.CreateFailure(prepared.TextForModel, "")))
        End If

        Dim cancel = data.StartsWith(CancelPrefix, StringComparison.Ordinal)
        Dim id As Guid
        ' The token follows whichever prefix matched; a token that is not a valid Guid is refused.
        If Not Guid.TryParse(data.Substring(If(cancel, CancelPrefix.Length, ActionPrefix.Length)), id) Then Return SilaProcessResult.CreateFailure("زر إرسال غير صالح.", "")
        ' The request is reloaded from the store for this chat and user, and its expiry counts
        ' from the first creation time.
        Dim p = LoadPending(id, chatId, session.UserNo)
        If p Is Nothing OrElse (DateTime.UtcNow - p.CreatedUtc).TotalMinutes > PendingMinutes Then
            Return SilaProcessResult.CreateFailure("انتهت صلاحية طلب الإرسال؛ لم يُرسل شيء جديد.", "")
        End If
        ' Cancelling marks the store entry cancelled, so RememberPending will no longer update it.
        If cancel Then
            CompletePending(p, "cancelled")
            Return SilaProcessResult.CreateSuccess("ألغيتُ الإرسال؛ لم يُرسل شيء جديد.", "", 0, "silaai_send_cancelled", , , , "application/pdf")
        End If
        ' A request still waiting for a phone cannot be sent from a stale button.
        If p.WaitingForPhone OrElse String.IsNullOrWhiteSpace(p.RecipientE164) Then Return SilaProcessResult.CreateFailure("رقم المستلم لم يكتمل بعد.", "")

        ' ربط الطلب بالدورة الحالية، ثم إعادة فحص صلاحية القناة.
        If SilaAssistantGateway.IsWebTurn Then p.WebSessionId = VelratoAiEngine.TurnWebSession

        ' Channel permission and licensing are checked again at click time, since they may have
        ' changed since the card was shown.
        Dim denied = ChannelDenial(session, p.Channel)
        If denied <> "" Then Return SilaProcessResult.CreateFailure(denied, "")

        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        Try
            If p.Channel = "sms" Then
                ' SMS has no outbox de-duplication. The attempt flag is therefore saved before
                ' sending, and any later click is refused. A failed send keeps the flag, because
                ' only success completes the request.
                If p.SmsAttempted Then
                    Return SilaProcessResult.CreateFailure("سبق تنفيذ محاولة SMS لهذا الطلب؛ راجع سجل الرسائل قبل إنشاء إرسال جديد.", "")
                End If
                p.SmsAttempted = True
                RememberPending(p)
                Dim result = SendSms(connectionString, p, session, logContext)
                If result.Succeeded Then CompletePending(p, "saved")
                Return result
            Else
                ' A WhatsApp click first reports any queued job for this token, so repeated clicks
                ' do not enqueue twice.
                Dim existing = ExistingWhatsAppResult(p)
                If existing IsNot Nothing Then Return existing
                Dim result = SendWhatsApp(connectionString, p, session, logContext)
                If result.Succeeded Then CompletePending(p, "saved")
                Return result
            End If
        Catch rejection As SilaWebRejection
            Return SilaProcessResult.CreateFailure(RejectionText(rejection.Code), "")
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteFailure(logContext, "silaai_send", ex)
            Return SilaProcessResult.CreateFailure("تعذر الإرسال الآن: " & SilaAgentText.Truncate(ex.Message, 160), "")
        End Try
    End Function

    ''' <summary>يُنشئ PDF المستند كما يرسله سيلا عادةً، ويضعه في طابور واتساب فقط
    ''' بعد تعيين رقم مستلم معيّن، فلا يمكن تحويل إرسال الحساب إلى رقم آخر.</summary>
    Private Shared Function SendWhatsApp(connectionString As String, p As Pending, session As SilaTelegramAuthSession,
                                         logContext As SilaAiLogContext) As SilaProcessResult
        ' Authority is captured only for web-session requests, and it is saved on the record for
        ' ReadSendAuthority to check later.
        Dim authoritySnapshot = If(p.WebSessionId = Guid.Empty, Nothing,
            SilaAiArtifactAuthority.Capture(connectionString, p.UserNo, p.WebSessionId))
        Dim bytes = If(p.Family = "statement",
            SilaWebPrints.RenderStatementForMessage(connectionString, p.UserNo, p.AccountId, p.FromDate, p.ToDate, p.WebSessionId),
            SilaWebPrints.RenderDocumentForMessage(connectionString, p.UserNo, p.Family, p.SheetId, p.DocumentId, p.WebSessionId))
        ' A null or empty render stops before anything is queued.
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return SilaProcessResult.CreateFailure("تعذر تجهيز ملف PDF للمستند، فلم يُرسل شيء.", "")
        Dim hash As String
        ' A lowercase hex SHA-256 of the PDF, 64 characters, sent with the attachment.
        Using sha = SHA256.Create()
            hash = String.Concat(sha.ComputeHash(bytes).Select(Function(b) b.ToString("x2", CultureInfo.InvariantCulture)))
        End Using
        Dim file = SafeName(p.Title) & ".pdf"
        Dim attachment As New SilaWhatsAppOutboxAttachment With {.AttachmentKind = "Document", .SafeFileName = file,
            .MimeType = "application/pdf", .SizeBytes = bytes.Length, .ActualSizeBytes = bytes.Length, .Sha256 = hash, .TemporaryBytes = bytes}
        Dim actor = p.UserNo
        ' The permission callback ignores the permission name. It allows only this actor, and only
        ' while ChannelDenial still allows WhatsApp.
        Dim policy = New SilaWhatsAppRuntimeAuthorizationPolicy(Function(title) GlobalVariables.FormAccess(title, False),
            Function(userId, permission) userId.HasValue AndAlso userId.Value = actor AndAlso ChannelDenial(session, "whatsapp") = "")
        ' Saving the phone inside the queue transaction is allowed only for this actor and only if
        ' ChEditHaraka still holds there.
        Dim repository = New SilaWhatsAppQueueRepository(connectionString, policy) With {
            .AccountPhoneSaveWithinAllowed = Function(c, tx, u) u = actor AndAlso CanSavePhoneWithinSource(c, tx, u, connectionString)}
        repository.AiSourceEnqueueGuard = AddressOf VerifyQueuedSource
        ' The record, with its authority, must be saved before Enqueue, because VerifyQueuedSource
        ' re-reads it from the draft store inside the queue transaction.
        If authoritySnapshot IsNot Nothing Then p.Authority = SilaAiArtifactAuthority.ToMetadata(authoritySnapshot)
        RememberPending(p)
        Dim job As SilaWhatsAppOutboxJob
        Try
            ' RequestId is the token, which ties the outbox row to the draft. The account is named
            ' for a phone save only when SavePhone was granted.
            job = repository.Enqueue(New SilaWhatsAppEnqueueRequest With {
                .RequestId = Guid.Parse(p.Token), .RecipientE164 = p.RecipientE164, .Text = p.Message,
                .MessageKind = SilaWhatsAppCenterPresenter.MessageKindForAttachment(attachment), .SourceKind = SourceKind(p),
                .SourceId = SourceIdentity(p), .CreatingDeviceFingerprint = VelratoWhatsAppRuntimeComposition.CurrentDeviceFingerprint(), .UserId = p.UserNo,
                .AccountPhoneToSaveId = If(p.SavePhone, p.AccountId, CType(Nothing, Long?)),
                .Attachment = attachment})
        Catch ex As InvalidOperationException When ex.Message = "SILA_WHATSAPP_REQUEST_ID_CONFLICT"
            ' On a request-id conflict the existing job's status is reported; if no matching row
            ' is found, the exception is rethrown and HandleAction turns it into a generic
            ' failure.
            Dim existing = ExistingWhatsAppResult(p)
            If existing IsNot Nothing Then Return existing
            Throw
        Catch ex As InvalidOperationException When ex.Message.StartsWith("SILA_WHATSAPP_D", StringComparison.Ordinal) OrElse
                                                     ex.Message.StartsWith("WA_", StringComparison.Ordinal)
            ' Exception messages with these prefixes are reported as an unlinked WhatsApp device.
            Return SilaProcessResult.CreateFailure("واتساب غير مهيأ على الجهاز الرئيسي (اربط جهاز واتساب من «مركز الواتساب»)، فلم يُرسل شيء.", "")
        Catch ex As InvalidOperationException When ex.Message = "SILA_WHATSAPP_ENQUEUE_UNAUTHORIZED"
            Return SilaProcessResult.CreateFailure("لا تملك صلاحية الإرسال عبر واتساب أو ترخيصه، فلم يُرسل شيء.", "")
        End Try
        ' The note says whether the queue saved the phone. A missing phone that was not saved is
        ' stated explicitly; a card phone adds nothing.
        Dim note = If(job.AccountPhoneWasSaved, Chr(10) & "حُفظ الرقم في بطاقة «" & p.AccountName & "».",
            If(p.PhoneWasMissing, Chr(10) & "لم يُحفظ الرقم في بطاقة الحساب؛ استُعمل لهذا الإرسال فقط.", ""))
        Return SilaProcessResult.CreateSuccess("أُضيف " & p.Title & " إلى طابور واتساب ليُرسل إلى «" & p.AccountName & "» على " & ShownPhone(p.RecipientE164) & ". يتابع «مركز الواتساب» حالة التسليم." & note, ,
            1, "silaai_send_whatsapp", , , , "application/pdf")
    End Function

    Private Shared Function SendSms(connectionString As String, p As Pending, session As SilaTelegramAuthSession,
                                    logContext As SilaAiLogContext) As SilaProcessResult
        ' The E.164 recipient is converted into the SMS sender's mobile format.
        Dim phone = SMS_Sender.CleanSmsMobileNo(p.RecipientE164)
        ' Blocks on the async sender with a single row carrying the custom message; success
        ' requires exactly one sent message.
        Dim sendResult = SMS_Sender.SendMelsavelSMSRowsAsync(New VelratoSmsDebtRow() {New VelratoSmsDebtRow With {.SMS_TreeName = p.AccountName, .SMS_MobileNo = phone, .SMS_CurrName = "", .SMS_CustomMessage = p.Message}}).GetAwaiter().GetResult()
        If sendResult Is Nothing OrElse sendResult.SentCount <> 1 Then
            ' The failure reason comes from the first log row's note when there is one.
            Dim reason = If(sendResult IsNot Nothing AndAlso sendResult.LogRows.Count > 0, If(sendResult.LogRows(0).Note, ""), "")
            Return SilaProcessResult.CreateFailure("لم تُرسل رسالة SMS" &
                   If(reason = "", ".", ": " & reason), "")
        End If
        Dim extra = ""
        ' The phone is saved only after a successful send, and only if the edit permission still
        ' holds at that moment.
        If p.SavePhone Then _
            extra = If(CanSavePhone(session) AndAlso SaveMissingPhone(connectionString, p), Chr(10) & "حُفظ الرقم في بطاقة «" & p.AccountName & "».", Chr(10) & "لم يُحفظ الرقم في البطاقة (صلاحية التعديل).")
        ' The send is written to the user history with the title and the recipient's name.
        SetUserHistory(0, 0, "سيلا AI: إرسال SMS", p.Title & " إلى " & p.AccountName)
        Return SilaProcessResult.CreateSuccess("أُرسلت رسالة SMS إلى «" & p.AccountName & "» على " & ShownPhone(p.RecipientE164) & " (" & p.Title & ")." & extra, , 1, "silaai_send_sms", , , , "application/pdf")
    End Function

    ''' <summary>
    ''' Splits the E.164 number back into country code and mobile. It updates the card only while
    ''' the mobile is still one of the empty or prefix-only placeholders, and returns True only when
    ''' exactly one row changed.
    ''' </summary>
    Private Shared Function SaveMissingPhone(connectionString As String, p As Pending) As Boolean
        Dim cc = "", mob = ""
        VelratoWhatsAppE164.ToAccountFields(p.RecipientE164, cc, mob)
        ' Edit date and time use the server's local clock and are stored as separate columns.
        Dim editDate = DateTime.Now
        Using c As New SqlConnection(connectionString)
            c.Open()
            Using cmd As New SqlCommand("UPDATE dbo.TblTree SET ContCode=@Country,MobileNo=@Mobile,EditUser=@User,EditDate=@Date,EditTime=@Time WHERE TreeID=@Account AND ISNULL(Del,0)<>1 AND (LTRIM(RTRIM(ISNULL(MobileNo,N''))) IN (N'',N'0',N'+',N'218',N'+218',N'00218'))", c)
                ' يحدّث الرقم المعلوم أنه ناقص فقط: لا يستبدل رقمًا آخر لو تغير بعد معاينة التأكيد.
                cmd.Parameters.Add("@Account", SqlDbType.BigInt).Value = p.AccountId
                cmd.Parameters.Add("@Country", SqlDbType.NVarChar, 10).Value = cc
                cmd.Parameters.Add("@Mobile", SqlDbType.NVarChar, 20).Value = mob
                cmd.Parameters.Add("@User", SqlDbType.BigInt).Value = p.UserNo
                cmd.Parameters.Add("@Date", SqlDbType.Date).Value = editDate.Date
                cmd.Parameters.Add("@Time", SqlDbType.Time).Value = editDate.TimeOfDay
                Return cmd.ExecuteNonQuery() = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Maps rejection codes to user texts; unknown codes are shown inside the generic message.
    ''' </summary>
    Private Shared Function RejectionText(code As String) As String
        Select Case code
            Case "WEB_PERMISSION_DENIED" : Return "لا تملك صلاحية طباعة هذا المستند، فلم يُرسل شيء."
            Case "WEB_PRINT_NOT_FOUND" : Return "المستند غير موجود، فلم يُرسل شيء."
            Case "WEB_USER_NOT_ENABLED" : Return "حسابك غير مفعّل على سيلا ويب، فلم يُرسل شيء."
            Case Else : Return "تعذر تجهيز المستند (" & code & ")، فلم يُرسل شيء."
        End Select
    End Function

    ''' <summary>
    ''' Removes guillemets, replaces characters that are invalid in file names with "_", trims
    ''' spaces and trailing dots, cuts to 80 characters, and falls back to a fixed name when nothing
    ''' is left.
    ''' </summary>
    Private Shared Function SafeName(title As String) As String
        Dim name = (If(title, "")).Replace("«", "").Replace("»", "")
        For Each bad In IO.Path.GetInvalidFileNameChars()
            name = name.Replace(bad, "_"c)
        Next
        name = name.Trim().TrimEnd("."c)
        If name.Length > 80 Then name = name.Substring(0, 80)
        Return If(name <> "", name, "Sila")
    End Function

    ''' <summary>
    ''' Clears only the in-memory map; draft-store entries are not touched.
    ''' </summary>
    Friend Shared Sub ResetForTests()
        _pending.Clear()
    End Sub

    ''' <summary>
    ''' Send request state, stored as JSON under "send" in the draft batch and read back with
    ''' ToObject, so every property must survive that round trip.
    ''' </summary>
    Friend NotInheritable Class Pending
        ''' <summary>
        ''' 32-hex-digit Guid that is at once the draft id, the button payload and the outbox
        ''' RequestId.
        ''' </summary>
        Public Property Token As String = ""
        ''' <summary>
        ''' Authority metadata saved just before enqueue; ReadSendAuthority checks its user and
        ''' session.
        ''' </summary>
        Public Property Authority As JObject
        ''' <summary>
        ''' Guid.Empty outside web turns, which selects the non-web source kind.
        ''' </summary>
        Public Property WebSessionId As Guid
        Public Property ExplicitSend As Boolean
        ''' <summary>
        ''' Set once an SMS attempt starts; it blocks any further SMS attempt for this token.
        ''' </summary>
        Public Property SmsAttempted As Boolean
        ''' <summary>
        ''' True while the request waits for the user's phone number; HandleAction refuses to send
        ''' in that state.
        ''' </summary>
        Public Property WaitingForPhone As Boolean
        Public Property ChatId As Long
        Public Property UserNo As Long
        Public Property Channel As String = ""
        Public Property Family As String = ""
        ''' <summary>
        ''' Zero for statements.
        ''' </summary>
        Public Property SheetId As Long
        Public Property DocumentId As Long
        Public Property AccountId As Long
        Public Property AccountName As String = ""
        ''' <summary>
        ''' Used only for statements; they also enter SourceIdentity.
        ''' </summary>
        Public Property FromDate As Date
        Public Property ToDate As Date
        ''' <summary>
        ''' Recipient in normalised E.164 form; for SMS it is converted again before sending.
        ''' </summary>
        Public Property RecipientE164 As String = ""
        ''' <summary>
        ''' Tells SendWhatsApp whether to add the "not saved" note when the queue did not save the
        ''' number.
        ''' </summary>
        Public Property PhoneWasMissing As Boolean
        Public Property SavePhone As Boolean
        Public Property Title As String = ""
        Public Property Message As String = ""
        ''' <summary>
        ''' Set when the object is constructed, but deserialisation restores the stored value, so
        ''' expiry always counts from the first creation.
        ''' </summary>
        Public Property CreatedUtc As DateTime = DateTime.UtcNow
    End Class
End Class
