' Builds a collection campaign for overdue customer accounts and exposes it as a confirm-required
' agent tool. Prepare reads the accounts through Overdue, applies any remove/add edits, and pins a
' message and statement for each recipient that has a phone. It then saves the result as a pending
' draft and returns a review card with send and cancel buttons. A later button press reaches
' HandleAction through IsAction, which loads the same draft. The draft is only queued to WhatsApp
' if it belongs to the same chat, user and web session, and every recipient with a phone carries a
' financial_request_id.
Imports System.Globalization
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>وكيل تحصيل: استحقاق العملاء المتأخرين + تخصيص رسالة قصيرة واتساب لكل عميل
''' برصيده وعمر استحقاقه، مع قائمة مراجعة قبل الإرسال ثم إدراج العناصر في طابور واتساب الجاهز.
''' مبني على المسارات السارية: كشف أرصدة الحسابات (الاستحقاق الحقيقي عند حساب واحد) وواتساب الجاهز
''' (قالب ووثيقة مولّدة، لا مسار إرسال جديد). الاستحقاق هو رصيد الأعمار الموجب؛ وقد يختلف عن رصيد الكشف.</summary>
Public NotInheritable Class SilaAiCollection
    ''' <summary>
    ''' Prefix of every callback string built in Prepare; IsAction and HandleAction both depend on
    ''' it, so changing it here changes both sides together.
    ''' </summary>
    Friend Const ActionPrefix As String = "silaai_collect:"
    ''' <summary>
    ''' Hard cap on recipients when "add" grows a campaign; a new campaign is already capped by the
    ''' clamped limit of at most 50.
    ''' </summary>
    Private Const MaxRecipients As Integer = 50

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the tool definition: a JSON schema for the model, availability rules, and a handler
    ''' that runs Prepare synchronously and wraps the result in a completed Task.
    ''' </summary>
    Public Shared Function Tool() As SilaAgentTool
        Dim schema = SilaAgentText.ObjectSchema({
            SilaAgentText.Prop("days", "integer",
                "عمر قيود الحساب بالأيام في تقرير الاستحقاق الأصلي (افتراضيًا 30)، وليس تاريخ استحقاق الفاتورة.", Nothing),
            SilaAgentText.Prop("min_amount", "number",
                "أقل مبلغ متأخر يُذكَّر به (اختياري).", Nothing),
            SilaAgentText.Prop("limit", "integer",
                "أقصى عدد عملاء (حتى 50، افتراضيًا 20).", Nothing),
            SilaAgentText.Prop("message", "string",
                "نص الرسالة إن أملاه المستخدم؛ يمكن أن يحوي {الاسم} و{المبلغ} و{الأيام}. فارغ = نص سيلا المهذب.", Nothing),
            SilaAgentText.Prop("replace_draft_id", "string",
                "لتعديل حملة معروضة: معرّفها (draft_id). تُعاد الحملة بعد الحذف والإضافة.", Nothing)})
        ' The "remove" and "add" arrays of integer account ids are added straight into the
        ' "properties" object that ObjectSchema produced, so that result must contain "properties"
        ' as a JObject.
        CType(schema("properties"), JObject).Add("remove", New JObject(
            New JProperty("type", "array"),
            New JProperty("items", New JObject(New JProperty("type", "integer"))),
            New JProperty("description", "حسابات تُحذف من الحملة (account_id من البطاقة أو find_account).")))
        CType(schema("properties"), JObject).Add("add", New JObject(
            New JProperty("type", "array"),
            New JProperty("items", New JObject(New JProperty("type", "integer"))),
            New JProperty("description", "حسابات عملاء تُضاف (find_account).")))
        Dim agentTool As New SilaAgentTool With {
            .Name = "collection_campaign",
            .Description = "قائمة مراجعة تحصيل من الاستحقاق الأصلي للحسابات، وليست إجمالي فواتير متأخرة. إن قال المستخدم «أزل فلان» أو «أضف فلان» فأعد النداء بـ replace_draft_id مع remove/add (حسم الاسم بـ find_account). تُحفظ قيمة الاستحقاق وكشف الحساب من قراءة أصلية واحدة قبل عرض زر إرسال الدفعة؛ لا تقل «أرسلت» قبل تنفيذ الزر.",
            .Schema = schema,
            .Kind = SilaAgentToolKind.ConfirmRequired
        }
        ' All four checks must pass for the tool to be offered: the WhatsApp form, WhatsApp
        ' settings, account movement and customer debts permissions.
        agentTool.IsAvailable = Function(ctx) FormAccess("الواتساب", False) AndAlso
                                          SilaAiAccess.CanListed(ctx.Session, "settings.whatsapp.access") AndAlso
                                          SilaAiAccess.CanListed(ctx.Session, "accounting.accountmovement.access") AndAlso
                                          SilaAiAccess.CanListed(ctx.Session, "accounting.customerdebts.access")
        ' Any exception thrown inside Prepare escapes from this lambda before a Task exists,
        ' rather than being stored in a faulted Task.
        agentTool.Handler = Function(ctx, args) Task.FromResult(Prepare(ctx, args))
        Return agentTool
    End Function

    ''' <summary>
    ''' Builds a new draft or edits an existing one, pins per-recipient messages, saves the draft,
    ''' then renders the review card; nothing is sent here.
    ''' </summary>
    Private Shared Function Prepare(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Age is clamped to 0..3650 days, e.g. 5000 becomes 3650 and -3 becomes 0.
        Dim days = CInt(Math.Max(0L, Math.Min(3650L, SilaAgentText.Int(args, "days", 30))))
        Dim minAmount = Math.Max(0D, SilaAiTools.DecimalArg(args, "min_amount"))
        ' The limit is clamped to 1..50, e.g. 0 becomes 1 and 80 becomes 50.
        Dim limit = CInt(Math.Max(1L, Math.Min(50L, SilaAgentText.Int(args, "limit", 20))))
        ' A user-dictated message is trimmed and cut to 600 characters; an empty result later
        ' selects DefaultTemplate.
        Dim message = SilaAgentText.Truncate(SilaAgentText.Str(args, "message").Trim(), 600)
        Dim replaceId As Guid
        Dim replaced As SilaAiPendingDraftStore.Entry = Nothing
        ' An unparseable replace_draft_id is simply ignored and a fresh campaign is built; a
        ' parseable id that no longer resolves to a collection draft for this chat and user fails
        ' the call.
        If Guid.TryParse(SilaAgentText.Str(args, "replace_draft_id"), replaceId) Then
            replaced = SilaAiPendingDraftStore.TryGet(replaceId, ctx.ChatId, ctx.Session.UserNo, False)
            If replaced Is Nothing OrElse replaced.Batch.Value(Of String)("kind") <> "collection" Then
                Return SilaAgentToolResult.Fail("الحملة السابقة انتهت أو أُرسلت؛ جهّز حملة جديدة.")
            End If
        End If
        Dim list As New List(Of JObject)
        Dim notes As New List(Of String)
        If replaced IsNot Nothing Then
            ' Recipients are deep-cloned so remove/add edits cannot change the stored draft's JSON
            ' before the new draft is saved.
            list.AddRange(CType(replaced.Batch("recipients"), JArray).OfType(Of JObject).
                          Select(Function(r) CType(r.DeepClone(), JObject)))
            ' When editing, the stored age wins over any "days" argument, so added accounts are
            ' read with the same age window as the existing ones.
            days = replaced.Batch.Value(Of Integer)("days")
            ' An empty new message keeps the stored one, so editing the list alone does not reset
            ' the text.
            If message = "" Then message = If(replaced.Batch.Value(Of String)("message"), "")
        Else
            list.AddRange(Overdue(ctx, days, minAmount, limit, Nothing))
        End If
        ' Each id removes at most the first matching recipient; ids not in the list are ignored
        ' silently.
        Dim remove = TryCast(args("remove"), JArray)
        If remove IsNot Nothing Then
            For Each t In remove
                Dim id = t.Value(Of Long)()
                Dim hit = list.FirstOrDefault(Function(r) r.Value(Of Long)("account_id") = id)
                If hit IsNot Nothing Then
                    list.Remove(hit)
                    notes.Add("أزلتُ «" & hit.Value(Of String)("name") & "»")
                End If
            Next
        End If
        ' Additions run after removals, so removing and adding the same id in one call re-reads
        ' that account fresh.
        Dim add = TryCast(args("add"), JArray)
        If add IsNot Nothing Then
            For Each t In add
                Dim id = t.Value(Of Long)()
                ' Already-listed accounts are skipped rather than duplicated.
                If list.Any(Function(r) r.Value(Of Long)("account_id") = id) Then Continue For
                ' Once 50 recipients are reached, the remaining ids are dropped without a note.
                If list.Count >= MaxRecipients Then Exit For
                ' Each added account is read alone with no minimum amount, so any positive amount
                ' qualifies regardless of the min_amount argument.
                Dim one = Overdue(ctx, days, 0D, 1, id)
                ' One unqualified addition fails the whole call before anything is saved, leaving
                ' any earlier draft unchanged.
                If one.Count = 0 Then Return SilaAgentToolResult.Fail("لا استحقاق متحقق لهذا الحساب ضمن عمر القيود المحدد؛ لم تضف قيمة بديلة.")
                list.Add(one(0))
                notes.Add("أضفتُ «" & one(0).Value(Of String)("name") & "»")
            Next
        End If
        ' An empty list can come from an empty report or from removing every recipient; no draft
        ' is saved in either case.
        If list.Count = 0 Then
            Return SilaAgentToolResult.Text("NO_ROWS: لا عملاء متأخرين أكثر من " & days.ToString(CultureInfo.InvariantCulture) &
                " يومًا حسب تقرير الاستحقاق الأصلي. لم تُجهَّز حملة.", 0)
        End If
        ' PrepareCollectionFinancialMessage and the draft's WebSessionId both need a web session;
        ' HandleAction later refuses a draft whose session differs from the current one.
        If VelratoAiEngine.TurnWebSession = Guid.Empty Then Return SilaAgentToolResult.Fail("يلزم سياق ويب موثق لتجهيز الإرسال.")
        ' Only rows with a phone are materialized; rows without a phone keep the plain fields from
        ' Overdue.
        For index = 0 To list.Count - 1
            If list(index).Value(Of String)("phone") <> "" Then
                Try
                    ' The returned object replaces the row, and later steps read
                    ' financial_request_id and message_text from it.
                    list(index) = SilaWebRequests.PrepareCollectionFinancialMessage(
                        ctx.ConnectionString, VelratoAiEngine.TurnWebSession, ctx.Session.UserNo,
                        list(index).Value(Of Long)("account_id"), days, If(message = "", DefaultTemplate(), message))
                Catch ex As Exception
                    VelratoFailureDiagnostics.Capture(ex, "AiCollection.Materialize", "", Nothing)
                    ' Failing before Save means the previous draft, if any, stays the active one.
                    Return SilaAgentToolResult.Fail("تعذر تثبيت الاستحقاق وكشف الحساب للحملة من قراءة أصلية كاملة؛ لم يُرسل شيء ولم تُستبدل الحملة السابقة.")
                End Try
            End If
        Next
        Dim batch = New JObject From {
            {"v", 1}, {"kind", "collection"}, {"days", days}, {"message", message},
            {"recipients", New JArray(list)}}
        Dim entry = New SilaAiPendingDraftStore.Entry With {
            .DraftId = Guid.NewGuid(), .ChatId = ctx.ChatId, .UserNo = ctx.Session.UserNo,
            .WebSessionId = VelratoAiEngine.TurnWebSession, .Batch = batch}
        entry.Summary = "حملة تحصيل " & list.Count.ToString(CultureInfo.InvariantCulture) & " عميل"
        ' Passing the old DraftId lets the store swap the edited draft in for the previous one;
        ' Guid.Empty marks a brand-new campaign.
        SilaAiPendingDraftStore.Save(entry, If(replaced Is Nothing, Guid.Empty, replaced.DraftId))
        ' Decides whether a send button is shown at all.
        Dim withPhone = list.Where(Function(r) r.Value(Of String)("phone") <> "").Count()
        ' Groups thousands and drops trailing zeros, e.g. 1234.50 becomes "1,234.5" and 1000
        ' becomes "1,000".
        Dim fmt = Function(v As Decimal) v.ToString("#,##0.############################", CultureInfo.InvariantCulture)
        Dim body As New StringBuilder()
        If notes.Count > 0 Then body.AppendLine(String.Join("، ", notes) & ".")
        body.AppendLine("**مراجعة استحقاق الحسابات (" & list.Count.ToString(CultureInfo.InvariantCulture) &
                        " حساب، حد عمر القيود " & days.ToString(CultureInfo.InvariantCulture) & " يومًا)**")
        Dim n = 0
        For Each r In list
            n += 1
            body.AppendLine(n.ToString(CultureInfo.InvariantCulture) & ") «" & r.Value(Of String)("name") &
                            "» — " & fmt(r.Value(Of Decimal)("amount")) &
                            If(r.Value(Of Integer)("days") > 0, " — عمر القيود المختار " & r.Value(Of Integer)("days").ToString(CultureInfo.InvariantCulture) & " يومًا", "") &
                            If(r.Value(Of String)("phone") = "", " — ⚠ بلا رقم واتساب (لن يُرسل له)", ""))
        Next
        body.AppendLine()
        ' The preview shows the first recipient's pinned text when present; otherwise it renders
        ' the template locally for that row with no company line.
        body.AppendLine("النص: " & If(list(0).Value(Of String)("message_text"), Render(If(message = "", DefaultTemplate(), message), list(0), "")))
        body.AppendLine("المبلغ هو الاستحقاق الأصلي بالعملة الأساسية لعمر القيود المحدد؛ وقد يختلف عن رصيد الكشف. جرى تثبيت الاستحقاق والكشف من قراءة واحدة للحسابات المزودة برقم واتساب. راجع القائمة ثم أرسل الدفعة.")
        Dim eid = entry.DraftId.ToString("N")
        Dim rows As New List(Of InlineKeyboardButton())
        ' Callback data is prefix + action + ":" + a 32-hex-digit id, e.g. "silaai_collect:send:"
        ' plus the id, 52 characters in total, within Telegram's 64-byte callback limit.
        If withPhone > 0 Then rows.Add({InlineKeyboardButton.WithCallbackData("إرسال الدفعة", "silaai_collect:send:" & eid)})
        rows.Add({InlineKeyboardButton.WithCallbackData("إلغاء", "silaai_collect:cancel:" & eid)})
        Dim ui = SilaProcessResult.CreateSuccess(body.ToString().Trim(), "", list.Count, "silaai_collection_draft", "", "", "", "application/pdf")
        ui.ReplyMarkup = New InlineKeyboardMarkup(rows.ToArray())
        ' StopLoop ends the agent turn on the review card; TextForModel gives the draft id and
        ' account ids so a follow-up edit can call again with replace_draft_id and remove/add.
        Return New SilaAgentToolResult With {
            .Succeeded = True, .StopLoop = True, .UserFacing = ui, .RowCount = list.Count,
            .TextForModel = "draft_id=" & eid & vbLf &
                "[عُرضت حملة تحصيل " & list.Count.ToString(CultureInfo.InvariantCulture) & " حساب للمراجعة؛ جهزت كشوف الحساب للمستلمين ذوي الأرقام، ولم يُرسل شيء قبل زر إرسال الدفعة. للحذف أو الإضافة أعد النداء بـ replace_draft_id=" & eid & " مع remove/add. الحسابات: " & String.Join("، ", list.Select(Function(r) r.Value(Of String)("name") & "=" & r.Value(Of Long)("account_id").ToString(CultureInfo.InvariantCulture))) & "]"}
    End Function

    ''' <summary>
    ''' Reads customer accounts with a positive aged amount from the scoped balance report,
    ''' optionally for a single account. Each account becomes a recipient row with its card phone.
    ''' The call throws instead of returning partial data when the context, report or scope is not
    ''' sound.
    ''' </summary>
    Friend Shared Function Overdue(ctx As SilaAgentToolContext, days As Integer, minAmount As Decimal,
                               limit As Integer, onlyAccount As Long?) As List(Of JObject)
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse VelratoAiEngine.TurnWebSession = Guid.Empty Then
            Throw New InvalidOperationException("يلزم سياق حسابات ويب موثق لقراءة الاستحقاق الأصلي.")
        End If
        Dim connection = ctx.ConnectionString
        Dim debtors As Long
        Using sql As New SqlConnection(connection)
            sql.Open()
            ' The first TblTreeStatic row by IDNumber supplies the customer root account passed to
            ' the report; a missing or NULL value stops the read.
            Dim value = VelratoStoreRepository.Scalar(sql, Nothing, "SELECT TOP(1) TreeID_Customer FROM dbo.TblTreeStatic ORDER BY IDNumber")
            If value Is Nothing OrElse IsDBNull(value) Then Throw New InvalidOperationException("حساب العملاء الرئيسي غير مضبوط.")
            debtors = Convert.ToInt64(value, CultureInfo.InvariantCulture)
        End Using
        ' The report window runs from today minus the given days to today, e.g. days=30 reads the
        ' last 30 days.
        Dim selection = New SilaAccountBalanceReportSelection(
            0, 0, 0, True, False, "", "العملة الأساسية", True,
            Date.Today.AddDays(-days), Date.Today, 1, False)
        Dim report = SilaScopedAccountBalance.ReadWebAccountReport(
            connection, VelratoAiEngine.TurnWebSession, ctx.Session.UserNo, selection, "accounting.customerdebts", debtors, Nothing, Nothing)
        ' An incomplete or unready report throws, so callers never see a partial list.
        If Not report.Ready OrElse Not report.AllComplete Then
            Throw New InvalidOperationException("تعذر تثبيت الاستحقاق من تقرير أرصدة الحسابات الأصلي.")
        End If
        ' Keeps rows whose MelsavelMa is positive and at least minAmount; with minAmount 0 any
        ' positive amount passes.
        Dim owed = From row In report.Rows.AsEnumerable()
                   Where Convert.ToDecimal(row("MelsavelMa"), CultureInfo.InvariantCulture) > 0D AndAlso
                         Convert.ToDecimal(row("MelsavelMa"), CultureInfo.InvariantCulture) >= minAmount
        ' The single-account filter is applied before sorting, so limit 1 returns that account or
        ' nothing.
        If onlyAccount.HasValue Then owed = owed.Where(Function(row) Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture) = onlyAccount.Value)
        ' Sorted largest first and clamped to 1..500 rows; Prepare's own clamp keeps it at 50 or
        ' fewer.
        Dim rows = owed.OrderByDescending(Function(row) Convert.ToDecimal(row("MelsavelMa"), CultureInfo.InvariantCulture)).Take(Math.Max(1, Math.Min(500, limit))).ToList()
        Dim result As New List(Of JObject)()
        Using sql As New SqlConnection(connection)
            sql.Open()
            For Each row As DataRow In rows
                Dim accountId = Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture)
                Dim card = VelratoStoreRepository.Table(sql, Nothing, "SELECT ContCode,MobileNo FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", accountId)
                ' Requires exactly one non-deleted card per account; zero or several rows abort
                ' the whole list.
                If card.Rows.Count <> 1 Then Throw New InvalidOperationException("تغيرت بطاقة الحساب أثناء تجهيز القائمة.")
                ' population_count re-enumerates the filtered query before Take, so it counts all
                ' qualifying accounts, not just the returned ones.
                result.Add(New JObject From {
                    {"account_id", accountId},
                    {"name", Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture)},
                    {"amount", Convert.ToDecimal(row("MelsavelMa"), CultureInfo.InvariantCulture)},
                    {"current_balance", Convert.ToDecimal(row("TreeMelsavel"), CultureInfo.InvariantCulture)},
                    {"days", days},
                    {"from", Date.Today.AddDays(-days).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)},
                    {"phone", Phone(Convert.ToString(card.Rows(0)("ContCode"), CultureInfo.InvariantCulture), Convert.ToString(card.Rows(0)("MobileNo"), CultureInfo.InvariantCulture))},
                    {"basis", "native_account_aging"},
                    {"scope", report.ScopeLabel},
                    {"population_count", owed.Count()}})
            Next
        End Using
        ' Checked after the card reads, so a scope change during the loop discards the whole
        ' result.
        If Not SilaScopedAccountBalance.IsAccountReportCurrent(report) Then
            Throw New InvalidOperationException("تغير نطاق الحسابات أثناء القراءة.")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads one account's positive amount with a zero-day window; returns Nothing when the account
    ''' does not qualify.
    ''' </summary>
    Private Shared Function Account(ctx As SilaAgentToolContext, accountId As Long) As JObject
        Return Overdue(ctx, 0, 0D, 1, accountId).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing phone or any normalization failure; empty means "do
    ''' not send" throughout this class.
    ''' </summary>
    Private Shared Function Phone(country As String, mobile As String) As String
        If VelratoWhatsAppE164.IsMissingAccountPhone(country, mobile) Then Return ""
        Try
            Return VelratoWhatsAppE164.Normalize(SilaWhatsAppCenterPresenter.NormalizePhone(country, mobile))
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function DefaultTemplate() As String
        Return "السيد {الاسم}، نذكّركم بلطف بمبلغ {المبلغ} وفق تقرير استحقاق الحساب لعمر قيود {الأيام} يومًا. مرفق كشف حسابكم، ونسعد بتواصلكم."
    End Function

    ''' <summary>
    ''' Fills the three Arabic placeholders from the row, using the same amount format as the review
    ''' card, e.g. 1500.25 becomes "1,500.25".
    ''' </summary>
    Friend Shared Function Render(template As String, row As JObject, Optional company As String = "") As String
        Dim text = template.Replace("{الاسم}", row.Value(Of String)("name")).
            Replace("{المبلغ}", row.Value(Of Decimal)("amount").ToString("#,##0.############################", CultureInfo.InvariantCulture)).
            Replace("{الأيام}", row.Value(Of Integer)("days").ToString(CultureInfo.InvariantCulture))
        ' A company line is appended only when given and not already present in the text.
        Return If(company = "" OrElse text.Contains(company), text, text & vbLf & company)
    End Function

    Friend Shared Function IsAction(data As String) As Boolean
        Return (If(data, "")).StartsWith(ActionPrefix, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Handles send and cancel button presses for a stored collection draft, validating the button,
    ''' draft, permissions and session before queuing anything.
    ''' </summary>
    Friend Shared Function HandleAction(chatId As Long, session As SilaTelegramAuthSession, data As String) As SilaProcessResult
        ' After the prefix, "send:<id>" splits into exactly two parts; any other shape is
        ' rejected.
        Dim payload = data.Substring(ActionPrefix.Length).Split(":"c)
        Dim draftId As Guid
        If payload.Length <> 2 OrElse Not Guid.TryParse(payload(1), draftId) Then
            Return SilaProcessResult.CreateFailure("زر غير صالح.", "")
        End If
        ' Lookup is bound to the pressing chat and user, so a button forwarded to another chat or
        ' user cannot resolve the draft.
        Dim entry = SilaAiPendingDraftStore.TryGet(draftId, chatId, session.UserNo, False)
        If entry Is Nothing OrElse entry.Batch.Value(Of String)("kind") <> "collection" Then
            Return SilaProcessResult.CreateFailure("انتهت هذه الحملة أو أُرسلت. اطلبها من جديد إن لزم.", "")
        End If
        ' Cancel updates the draft status without any permission or session check.
        If payload(0) = "cancel" Then
            SilaAiPendingDraftStore.Update(entry, "cancelled", Nothing)
            Return SilaProcessResult.CreateSuccess("ألغيتُ الحملة؛ لم يُرسل شيء.", "", 0, "silaai_collection_cancelled", "", "", "", "application/pdf")
        End If
        If payload(0) <> "send" Then Return SilaProcessResult.CreateFailure("إجراء غير معروف.", "")
        ' Permissions are re-checked at press time because they may have changed since the card
        ' was shown.
        Dim denial = SilaAiDocumentSender.ChannelDenial(session, "whatsapp")
        If denial = "" AndAlso Not SilaAiAccess.Can(session, "accounting.accountmovement.access") Then denial = "لا تملك صلاحية «كشف حساب»."
        If denial <> "" Then Return SilaProcessResult.CreateFailure(denial, "")
        ' The draft's session must match the current web session, because the pinned statements
        ' were prepared under it.
        If entry.WebSessionId = Guid.Empty OrElse entry.WebSessionId <> VelratoAiEngine.TurnWebSession Then
            Return SilaProcessResult.CreateFailure("تغيرت جلسة الحملة؛ جهزها من جديد.", "")
        End If
        Dim connection = SilaSqlExecutor.GetConnectionString()
        ' Refuses the whole batch if any phone recipient lacks a pinned financial_request_id.
        If Not CollectionDeliveryReconciled(entry) Then
            Return SilaProcessResult.CreateFailure("لم يُرسل شيء: يجب تثبيت مبلغ الاستحقاق وكشف الحساب من قراءة أصلية واحدة قبل إرسال حملة التحصيل. القائمة الحالية قابلة للمراجعة فقط.", "")
        End If
        Dim queued = 0
        Dim detail As New StringBuilder()
        ' Rows without a phone are reported and skipped, and they never count toward the queued
        ' total.
        For Each row As JObject In CType(entry.Batch("recipients"), JArray).OfType(Of JObject)()
            Dim name = row.Value(Of String)("name")
            If row.Value(Of String)("phone") = "" Then
                detail.AppendLine("- «" & name & "»: لم يُرسل (بلا رقم واتساب في بطاقته).")
                Continue For
            End If
            Try
                ' Queues the already pinned message and statement by its request id; nothing is
                ' recomputed at this point.
                SilaWebRequests.EnqueueCollectionFinancialMessage(
                    connection, entry.WebSessionId, session.UserNo, row.Value(Of Long)("account_id"),
                    Guid.Parse(row.Value(Of String)("financial_request_id")))
                queued += 1
                detail.AppendLine("- «" & name & "»: أُضيف إلى طابور واتساب.")
            Catch ex As InvalidOperationException When ex.Message.StartsWith("SILA_WHATSAPP_D", StringComparison.Ordinal) OrElse
                                                        ex.Message.StartsWith("WA_", StringComparison.Ordinal)
                ' WhatsApp configuration errors stop the loop, since later recipients would fail
                ' the same way; other errors skip only that recipient.
                detail.AppendLine("- «" & name & "»: واتساب غير مهيأ على الجهاز الرئيسي؛ توقف تجهيز بقية الدفعة.")
                Exit For
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "AiCollection.Enqueue", "", Nothing)
                detail.AppendLine("- «" & name & "»: تعذر الإرسال؛ لم تتغير الرسالة والكشف المحفوظان.")
            End Try
        Next
        ' Status becomes "saved" only when every phone recipient was queued; e.g. 3 phones with 2
        ' queued stays "pending" with sent=2.
        SilaAiPendingDraftStore.Update(entry, If(queued = CType(entry.Batch("recipients"), JArray).OfType(Of JObject)().Count(Function(row) row.Value(Of String)("phone") <> ""), "saved", "pending"),
                                       New JObject From {{"sent", queued}})
        ' Zero queued is reported as a failure, with the per-recipient detail lines.
        If queued = 0 Then Return SilaProcessResult.CreateFailure("لم يُرسل شيء:" & vbLf & detail.ToString().Trim(), "")
        Return SilaProcessResult.CreateSuccess("أُضيفت " & queued.ToString(CultureInfo.InvariantCulture) &
                                               " رسالة تذكير مع كشوف الحساب إلى طابور واتساب. يتابع «مركز الواتساب» التسليم." & vbLf & detail.ToString().Trim(), "",
                                               queued, "silaai_collection_sent", "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' True only for a non-empty recipient list where every row with a phone holds a non-empty
    ''' financial_request_id.
    ''' </summary>
    Private Shared Function CollectionDeliveryReconciled(entry As SilaAiPendingDraftStore.Entry) As Boolean
        If entry Is Nothing OrElse entry.WebSessionId = Guid.Empty Then Return False
        Dim recipients = TryCast(entry.Batch("recipients"), JArray)
        If recipients Is Nothing OrElse recipients.Count = 0 Then Return False
        For Each row As JObject In recipients.OfType(Of JObject)()
            If row.Value(Of String)("phone") = "" Then Continue For
            Dim id As Guid
            ' A single missing or empty id fails the whole batch rather than just that row.
            If Not Guid.TryParse(row.Value(Of String)("financial_request_id"), id) OrElse id = Guid.Empty Then Return False
        Next
        Return True
    End Function
End Class
