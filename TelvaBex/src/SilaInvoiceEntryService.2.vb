' Runs two Telegram conversations over invoices: approving an existing invoice, and building a new
' invoice draft from free text. Each step either settles one missing part of the draft or saves
' the draft as a pending plan session in SilaAiSessionStore and returns a need-user-pick result
' with a prompt and an optional inline keyboard. The user's next message or button press comes
' back through TryContinuePendingDraft, ProcessApprovalPick or ProcessApprovalCallback. These
' deserialize the draft, apply the answer, usually remove the old session, and re-enter
' ContinueDraft or ContinueInvoiceApproval. Those two methods fix the order in which questions are
' asked, and the chat id stored in a draft is checked against the calling chat before it is acted
' on.
Imports System.Globalization
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Compared with an entity type that has been trimmed and lower-cased, using plain equality, so
    ''' this value must stay lower-case to ever match.
    ''' </summary>
    Private Const PendingApprovalSheet As String = "invoice_approval_sheet"
    ''' <summary>
    ''' Matched case-insensitively against the callback action name; it selects the read-only review
    ''' branch of ProcessApprovalCallback.
    ''' </summary>
    Private Const PendingApprovalReview As String = "invoice_approval_review"

    ''' <summary>
    ''' Builds three one-button rows whose callback data is a short tag plus the pending session id,
    ''' so the press can be routed back to this session. Telegram caps callback data at 64 bytes, so
    ''' the session id plus the four-character prefix must fit within that.
    ''' </summary>
    Private Shared Function BuildItemCreateConfirmationKeyboard(sessionId As String, Optional logContext As SilaAiLogContext = Nothing) As InlineKeyboardMarkup
        Dim confirmData As String = "icc|" & sessionId
        Dim editData As String = "ice|" & sessionId
        Dim cancelData As String = "icx|" & sessionId
        Dim rows As List(Of InlineKeyboardButton()) = New List(Of InlineKeyboardButton()) From {
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تأكيد إنشاء الصنف", confirmData, logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تعديل البيانات", editData, logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء إنشاء الصنف", cancelData, logContext)}
        }
        Return New InlineKeyboardMarkup(rows)
    End Function

    ''' <summary>
    ''' Seeds an approval draft from the raw command text (invoice number, main form type, document
    ''' kind) and hands it to ContinueInvoiceApproval, which does all lookups.
    ''' </summary>
    Private Shared Function StartInvoiceApproval(chatId As Long, userText As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim draft As SilaInvoiceApprovalDraft
        draft = New SilaInvoiceApprovalDraft() With {
            .ChatId = chatId,
            .OriginalText = userText,
            .InvoiceNumberText = ExtractInvoiceNumberText(userText),
            .MainFormType = DetectMainFormType(userText),
            .DocumentKind = SilaBusinessRules.DetectInvoiceDocumentKind(userText),
            .CreatedAt = DateTime.Now
        }
        ' VB string equality treats Nothing as "", so a missing or empty invoice number stops
        ' here, before any sheet or database lookup.
        If draft.InvoiceNumberText = "" Then
            Return SilaProcessResult.CreateFailure("أدخل رقم الفاتورة المطلوب اعتمادها.", "")
        End If
        Return ContinueInvoiceApproval(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' Re-entrant approval step: called on the first command and again after each sheet pick. It
    ''' returns either a question, a failure, or the final confirmation prompt backed by a saved
    ''' session.
    ''' </summary>
    Private Shared Function ContinueInvoiceApproval(chatId As Long, draft As SilaInvoiceApprovalDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim resolveSheetResult As SilaProcessResult
        Dim detailsError As String = ""
        Dim session As SilaPendingPlanSession
        Dim keyboard As InlineKeyboardMarkup
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("مسودة اعتماد الفاتورة غير صالحة.", "")
        ' A non-Nothing result here is a sheet question or a failure and is returned unchanged;
        ' Nothing means the draft now has a usable sheet.
        resolveSheetResult = EnsureApprovalSheetResolved(chatId, draft, logContext)
        If resolveSheetResult IsNot Nothing Then Return resolveSheetResult
        ' Invoice details are loaded only after a sheet is settled; on failure, the text left in
        ' detailsError becomes the user-facing message.
        If Not LoadApprovalInvoiceDetails(draft, detailsError, logContext) Then Return SilaProcessResult.CreateFailure(detailsError, "")
        ' Only form types 1 and 2 may reach confirmation; the message limits approval from
        ' Telegram to sales and purchase invoices.
        If draft.MainFormType <> 1 AndAlso draft.MainFormType <> 2 Then
            Return SilaProcessResult.CreateFailure("اعتماد هذا النوع من الفواتير من Telegram غير مدعوم حالياً. المسار الآمن الحالي يعتمد فواتير المبيعات والمشتريات فقط.", "")
        End If
        ' The draft is stored in the confirm stage with no picker options. The new session id is
        ' the handle the confirmation keyboard carries.
        session = SaveApprovalSession(chatId, draft, PendingApprovalConfirm, Nothing)
        keyboard = BuildApprovalConfirmationKeyboard(session.SessionId)
        Return SilaProcessResult.CreateNeedUserPick(BuildApprovalConfirmationMessage(draft), keyboard, session)
    End Function

    ''' <summary>
    ''' Handles a choice made from an approval picker. Only the sheet entity type is accepted; the
    ''' permission check runs before the sheet is loaded, and the old session is dropped only once
    ''' the sheet has been applied.
    ''' </summary>
    Private Shared Function ProcessApprovalPick(chatId As Long, pending As SilaPendingPlanSession, entityType As String, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        Dim draft As SilaInvoiceApprovalDraft
        If pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة اختيار اعتماد الفاتورة.", "")
        draft = DeserializeApprovalDraft(pending.PendingPlanJson)
        ' A session whose JSON no longer deserializes is removed, so it does not keep catching the
        ' chat's later picks.
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة اعتماد الفاتورة.", "")
        End If
        If draft.ChatId <> chatId Then Return SilaProcessResult.CreateFailure("مسودة اعتماد الفاتورة لا تخص هذه المحادثة.", "")
        ' Normalized with Trim and ToLowerInvariant, so " Invoice_Approval_Sheet " also matches
        ' the lower-case constant.
        Dim normalizedType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        If normalizedType = PendingApprovalSheet Then
            If Not SilaPermissionService.CanUseSheetForCurrentContext(entityId, logContext) Then Return SilaProcessResult.CreateFailure("لا تملك صلاحية استخدام هذا الدفتر.", "")
            Dim sheet As SilaInvoiceSheetInfo = LoadInvoiceSheetById(entityId, logContext)
            If sheet Is Nothing Then Return SilaProcessResult.CreateFailure("دفتر الفاتورة المختار غير صالح.", "")
            ApplyApprovalSheet(draft, sheet, logContext, "picked")
        Else
            Return SilaProcessResult.CreateFailure("اختيار اعتماد الفاتورة غير معروف.", "")
        End If
        ' Failure returns above leave the session in place. Here the session is replaced:
        ' ContinueInvoiceApproval saves a fresh one for the next stage.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Return ContinueInvoiceApproval(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' Dispatches approval buttons. Review only reads the session and shows the confirmation again.
    ''' Confirm and cancel consume the session first, so a second press of either finds nothing and
    ''' gets the expired-or-used failure.
    ''' </summary>
    Private Shared Function ProcessApprovalCallback(chatId As Long, actionName As String, sessionId As String, logContext As SilaAiLogContext) As SilaProcessResult
        If String.Equals(actionName, PendingApprovalReview, StringComparison.OrdinalIgnoreCase) Then
            Dim reviewPending As SilaPendingPlanSession = Nothing
            Dim reviewError As String = ""
            ' TryGetPendingPlan does not consume, so review can be pressed repeatedly without
            ' losing the pending approval.
            If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, reviewPending, reviewError) OrElse reviewPending Is Nothing Then
                Return SilaProcessResult.CreateFailure("انتهت جلسة اعتماد الفاتورة. أرسل أمر الاعتماد مرة أخرى.", "")
            End If
            ' A session still in the sheet-pick stage cannot be reviewed; only the confirm stage
            ' has a complete draft to show.
            If Not String.Equals(reviewPending.PendingEntityType, PendingApprovalConfirm, StringComparison.OrdinalIgnoreCase) Then
                Return SilaProcessResult.CreateFailure("جلسة اعتماد الفاتورة ليست جاهزة للتأكيد.", "")
            End If
            Dim reviewDraft As SilaInvoiceApprovalDraft = DeserializeApprovalDraft(reviewPending.PendingPlanJson)
            If reviewDraft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة بيانات اعتماد الفاتورة.", "")
            Return SilaProcessResult.CreateNeedUserPick(BuildApprovalConfirmationMessage(reviewDraft), BuildApprovalConfirmationKeyboard(sessionId), reviewPending)
        End If

        ' Any action other than confirm or cancel is rejected before the session is touched, so an
        ' unknown button cannot consume it.
        If Not String.Equals(actionName, PendingApprovalConfirm, StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(actionName, "invoice_approval_cancel", StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("أمر اعتماد الفاتورة غير معروف.", "")
        End If
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorText As String = ""
        ' Consumption happens before the type, draft and chat checks below, so the session is gone
        ' even when one of those checks fails.
        If Not SilaAiSessionStore.TryConsumePendingPlan(sessionId, chatId, pending, errorText) OrElse pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت مسودة اعتماد الفاتورة أو تم استخدامها مسبقاً.", "")
        If Not String.Equals(pending.PendingEntityType, PendingApprovalConfirm, StringComparison.OrdinalIgnoreCase) Then Return SilaProcessResult.CreateFailure("مسودة اعتماد الفاتورة ليست جاهزة للتأكيد.", "")
        Dim draft As SilaInvoiceApprovalDraft = DeserializeApprovalDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة مسودة اعتماد الفاتورة.", "")
        If draft.ChatId <> chatId Then Return SilaProcessResult.CreateFailure("مسودة اعتماد الفاتورة لا تخص هذه المحادثة.", "")
        ' Cancel succeeds with a count of 0 and no attachment; the consumed session is the only
        ' thing undone.
        If String.Equals(actionName, "invoice_approval_cancel", StringComparison.OrdinalIgnoreCase) Then Return SilaProcessResult.CreateSuccess("تم إلغاء اعتماد الفاتورة.", "", 0, "invoice_approval_cancelled", "", "", "", "application/pdf")

        Dim approvalResult As VelratoInvoiceEntrySaveResult = Nothing
        ' Any exception from ApproveInvoice becomes a failure carrying its message, and none of
        ' the later steps (history, balances, PDF) run.
        Try
            approvalResult = ApproveInvoice(draft, logContext)
        Catch ex As Exception
            Return SilaProcessResult.CreateFailure(ex.Message, "")
        End Try

        ' History is written only after a successful approval and before the balance updates.
        SilaUserHistoryService.WriteInvoiceApproved(draft, approvalResult, logContext)

        ' Each update fills its summary ByRef-style. An empty summary adds no line, so the message
        ' shows only the balances that were reported.
        Dim balanceSummary As String = ""
        UpdateApprovalAccountBalancesAfterCommit(approvalResult, logContext, balanceSummary)
        Dim itemBalanceSummary As String = ""
        UpdateItemBalancesAfterApproval(approvalResult, logContext, itemBalanceSummary)

        ' Ids are formatted with the invariant culture, so they appear as plain ASCII digits
        ' whatever the server culture.
        Dim message As String = "تم اعتماد الفاتورة بنجاح." & Environment.NewLine & _
            "رقم الفاتورة: " & approvalResult.FatoraID.ToString(CultureInfo.InvariantCulture) & Environment.NewLine & _
            "رقم المستند: " & approvalResult.DocumentNo & Environment.NewLine & _
            "رقم القيد: " & approvalResult.QaidID.ToString(CultureInfo.InvariantCulture)
        If balanceSummary <> "" Then message &= Environment.NewLine & balanceSummary
        If itemBalanceSummary <> "" Then message &= Environment.NewLine & itemBalanceSummary

        Dim pdfError As String = ""
        ' The PDF is generated after the approval is saved. A PDF failure never rolls the approval
        ' back; it only changes the message and the attachment.
        Dim pdfResult As SilaPdfExportResult = GenerateInvoicePdfAfterSave(approvalResult, logContext, pdfError)
        ' The file must exist on disk as well as be reported. When it does, the result carries
        ' count 1, the file path, the caption, the file name and the PDF MIME type.
        If pdfResult IsNot Nothing AndAlso IO.File.Exists(pdfResult.DocumentPath) Then
            message &= Environment.NewLine & "جاري إرسال نسخة PDF..."
            Return SilaProcessResult.CreateSuccess(message, "", 1, "invoice_approval_saved", pdfResult.DocumentPath, message, pdfResult.DocumentFileName, "application/pdf")
        End If

        message &= Environment.NewLine & "تم اعتماد الفاتورة، لكن تعذر توليد PDF."
        If pdfError <> "" Then
            message &= Environment.NewLine & pdfError
        End If
        ' The same success kind is returned without a file path, so the caller has nothing to
        ' attach.
        Return SilaProcessResult.CreateSuccess(message, "", 1, "invoice_approval_saved", "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Routes a free-text reply to the chat's latest pending invoice draft, since plain text
    ''' carries no session id. False means the text was not for an invoice draft and result stays
    ''' Nothing; True means result holds the reply to send.
    ''' </summary>
    Private Shared Function TryContinuePendingDraft(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorText As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, errorText) OrElse pending Is Nothing Then Return False
        If Not IsInvoiceDraftPendingType(pending.PendingEntityType) Then Return False

        Dim draft As VelratoInvoiceEntryDraft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return False

        ' Select Case uses ordinary string equality, so a case matches only if its constant is
        ' already trimmed and lower-case.
        Dim pendingType As String = (If(pending.PendingEntityType, "")).Trim().ToLowerInvariant()
        Select Case pendingType
            ' The account ids are cleared so ContinueDraft resolves the account again from the new
            ' text rather than keeping the old match.
            Case PendingAccount
                draft.AccountText = CleanAccountPhrase(userText)
                draft.AccountId = 0
                draft.AccountCode = ""
                draft.AccountName = ""
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingItem, PendingItemRename
                ' Rename and plain item questions share this branch; the flag decides which
                ' pending type is saved if the question has to be asked again.
                Dim isRenamePending As Boolean = String.Equals((If(pending.PendingEntityType, "")).Trim(), PendingItemRename, StringComparison.OrdinalIgnoreCase)
                ' The stored index may be -1 or out of range (for example, after lines were
                ' deleted); it then falls back to the first unresolved line. If there is none, the
                ' text is not treated as an answer.
                Dim itemIndex As Integer = draft.MissingItemIndex
                If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then
                    itemIndex = FindFirstUnresolvedItemIndex(draft)
                End If
                If itemIndex < 0 Then Return False

                ' Deleting the unresolved line instead of naming it: the line is removed, the rest
                ' are renumbered, and the stored index is cleared so the next pass picks the next
                ' unresolved line itself.
                If IsDeletePendingItemCommand(userText) Then
                    Dim deletedItem As VelratoInvoiceEntryLineDraft = draft.Items(itemIndex)
                    draft.Items.RemoveAt(itemIndex)
                    NormalizeLineIndexes(draft)
                    draft.MissingItemIndex = -1
                    SilaAiSessionStore.RemovePendingPlan(pending.SessionId)

                    ' Deleting the last line leaves nothing to resolve, so the flow goes back to
                    ' asking for the whole item list in a new session.
                    If draft.Items.Count = 0 Then
                        Dim itemsListSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
                        result = SilaProcessResult.CreateNeedUserPick("اكتب أصناف الفاتورة، كل صنف في سطر.", Nothing, itemsListSession)
                        Return True
                    End If

                    result = ContinueDraft(chatId, draft, logContext)
                    Return True
                End If

                Dim segment As VelratoInvoiceEntryLineDraft = ParseItemSegment((userText).Trim(), logContext)
                ' No item name could be parsed from the reply, so the same question is asked again
                ' for the same line with a fresh session and action keyboard.
                If segment Is Nothing OrElse String.IsNullOrWhiteSpace(segment.ItemText) Then

                    Dim pendingTypeRequest As String = If(isRenamePending, PendingItemRename, PendingItem)
                    draft.MissingField = pendingTypeRequest
                    draft.MissingItemIndex = itemIndex
                    Dim itemSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, pendingTypeRequest, Nothing)
                    Dim itemMessage As String = BuildUnresolvedItemMessage(draft.Items(itemIndex), itemIndex, False, logContext)
                    Dim itemSuggestions As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = BuildItemActionKeyboard(itemSession.SessionId, True, logContext, itemIndex, draft.Items(itemIndex).ItemText)
                    result = SilaProcessResult.CreateNeedUserPick(itemMessage, itemSuggestions, itemSession)
                    Return True
                End If

                ' The parsed name replaces the text of the line at itemIndex; the full reply is
                ' passed too. The missing field and index are set so ContinueDraft resumes on this
                ' line.
                ApplyItemRenamePreservingValues(draft, itemIndex, segment.ItemText, userText, logContext)
                draft.MissingField = If(isRenamePending, PendingItemRename, PendingItem)
                draft.MissingItemIndex = itemIndex
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingItemCreateCategory
                Dim itemIndex As Integer = draft.MissingItemIndex
                If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then
                    itemIndex = FindFirstUnresolvedItemIndex(draft)
                End If
                If itemIndex < 0 Then Return False

                Dim categoryText As String = (If(userText, "")).Trim()
                ' An empty reply keeps the same session alive and repeats the question instead of
                ' storing an empty category.
                If categoryText = "" Then
                    SilaAiSessionStore.TouchPendingPlan(pending.SessionId, 0)
                    result = SilaProcessResult.CreateNeedUserPick("اكتب كود الفئة أو اسمها الكامل للصنف الجديد.", Nothing, pending)
                    Return True
                End If

                ' The category is stored on the line itself; StartItemCreateConfirmation then
                ' moves on to the next new-item step or the confirmation card.
                draft.Items(itemIndex).PendingNewItemCategory = categoryText
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = StartItemCreateConfirmation(chatId, draft, itemIndex, logContext, Nothing)
                Return True

            Case PendingItemCreateUnit
                Dim itemIndex As Integer = draft.MissingItemIndex
                If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then
                    itemIndex = FindFirstUnresolvedItemIndex(draft)
                End If
                If itemIndex < 0 Then Return False

                Dim unitText As String = (If(userText, "")).Trim()
                ' As with the category, an empty unit keeps the current session and asks again,
                ' showing an example unit.
                If unitText = "" Then
                    SilaAiSessionStore.TouchPendingPlan(pending.SessionId, 0)
                    result = SilaProcessResult.CreateNeedUserPick("اكتب الوحدة الافتراضية للصنف الجديد، مثال: قطعة", Nothing, pending)
                    Return True
                End If

                draft.Items(itemIndex).PendingNewItemUnitName = unitText
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = StartItemCreateConfirmation(chatId, draft, itemIndex, logContext, Nothing)
                Return True

            ' While the new-item card waits for a button, any typed text just shows the card's
            ' three buttons again on the same session.
            Case PendingItemCreateConfirm
                SilaAiSessionStore.TouchPendingPlan(pending.SessionId, 0)
                result = SilaProcessResult.CreateNeedUserPick("بطاقة الصنف الجديدة جاهزة للمراجعة. اضغط تأكيد إنشاء الصنف أو إلغاء إنشاء الصنف.", BuildItemCreateConfirmationKeyboard(pending.SessionId, logContext), pending)
                Return True

            Case PendingItemsList
                ' A new list replaces every existing line. The structured extractor runs first;
                ' the AI extractor is tried only when extraction succeeded but produced zero
                ' lines. When extraction fails, the plain text parser is used.
                draft.Items.Clear()
                Dim extraction As VelratoInvoiceItemInputExtractionResult = VelratoInvoiceItemInputExtractor.Extract(New VelratoInvoiceItemInputPayload() With {
                    .SourceType = "text",
                    .Text = userText
                }, logContext)
                If extraction IsNot Nothing AndAlso extraction.Success Then
                    ApplyExtractedItems(draft, extraction, logContext)
                    If draft.Items.Count = 0 Then
                        Dim aiItems As List(Of VelratoInvoiceExtractedItemLine) = VelratoInvoiceItemInputExtractor.TryExtractItemsWithAi(extraction.ExtractedText, logContext)
                        If aiItems IsNot Nothing AndAlso aiItems.Count > 0 Then ApplyStructuredItems(draft, aiItems, logContext)
                    End If
                Else
                    ApplyItemsText(draft, userText, logContext)
                End If
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)

                ' If still no lines are found, the list question is asked again with a worked
                ' example, in a new session.
                If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
                    Dim itemsListSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
                    result = SilaProcessResult.CreateNeedUserPick("اكتب الأصناف، كل صنف في سطر. مثال:" & Environment.NewLine & _
                                                                  "طابعة باركود كمية 2 سعر 150" & Environment.NewLine & _
                                                                  "طابعة فواتير كمية 1 سعر 200", Nothing, itemsListSession)
                    Return True
                End If

                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingStore
                ' While a store is awaited, a reply that looks like item lines is applied as
                ' items, and the store question is shown again. The earlier options are reused
                ' unless they are Nothing, in which case the store list is reloaded.
                If LooksLikeInvoiceItemsInputText(userText) Then
                    ApplyItemsText(draft, userText, logContext)
                    draft.MissingField = PendingStore
                    Dim storeOptionsAfterItems As List(Of VelratoSuggestionOption) = If(pending.Options, LoadStoreOptions(logContext))
                    Dim storeSessionAfterItems As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingStore, storeOptionsAfterItems)
                    Dim storeKeyboardAfterItems As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(storeSessionAfterItems.SessionId, PendingStore, storeOptionsAfterItems, logContext)
                    result = SilaProcessResult.CreateNeedUserPick("اختر مخزن الفاتورة:", storeKeyboardAfterItems, storeSessionAfterItems)
                    Return True
                End If
                ' Otherwise the reply is taken as the store name, with its ids cleared so
                ' EnsureStoreResolved looks it up again.
                draft.StoreText = (userText).Trim()
                draft.StoreId = 0
                draft.StoreName = ""
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingCostCenter
                draft.CostCenterText = (userText).Trim()
                draft.CostCenterId = 0
                draft.CostCenterCode = ""
                draft.CostCenterName = ""
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            ' The exchange rate is reset with the currency, so a rate from the previous currency
            ' cannot carry over.
            Case PendingCurrency
                draft.CurrencyText = (userText).Trim()
                draft.CurrID = 0
                draft.CurrName = ""
                draft.CurrSarf = 0D
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingPrice
                Dim value As Decimal = 0D
                ' Zero, negative or unparsable prices return a failure with True. The session is
                ' not removed, so the next reply is still read as a price.
                If Not TryParseDecimal(userText, value) OrElse value <= 0D Then
                    result = SilaProcessResult.CreateFailure("اكتب السعر كرقم واضح، مثل: 150", "")
                    Return True
                End If

                Dim itemIndex As Integer = draft.MissingItemIndex
                ' The fallback here is the first line missing a price, not the first unresolved
                ' item.
                If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then
                    itemIndex = FindFirstMissingPriceIndex(draft)
                End If
                If itemIndex < 0 Then Return False

                ' Math.Round to 3 places uses round-half-to-even, so 1.0005 becomes 1.000 and
                ' 1.0015 becomes 1.002.
                draft.Items(itemIndex).Price = Math.Round(value, 3)
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True

            Case PendingEdit
                ApplyDraftEditText(draft, userText)
                SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
                result = ContinueDraft(chatId, draft, logContext)
                Return True
        End Select

        ' A pending type outside the cases above is left to the caller.
        Return False
    End Function

    ''' <summary>
    ''' Builds a first draft from one message. Template fields are parsed first; each fallback
    ''' extractor runs only when the template left its field empty, so template values always win.
    ''' </summary>
    Private Shared Function BuildDraftFromText(chatId As Long, userText As String, logContext As SilaAiLogContext) As VelratoInvoiceEntryDraft
        Dim draft As VelratoInvoiceEntryDraft
        draft = New VelratoInvoiceEntryDraft() With {
            .ChatId = chatId,
            .OriginalText = userText,
            .MainFormType = DetectMainFormType(userText),
            .CreatedAt = DateTime.Now
        }
        ' A known form type decides the document kind; only form type 0 or below falls back to
        ' detecting the kind from the text.
        draft.DocumentKind = If(draft.MainFormType > 0, DocumentKindFromMainFormType(draft.MainFormType), SilaBusinessRules.DetectInvoiceDocumentKind(userText))

        ParseInvoiceTemplateFields(draft, userText, logContext)

        If String.IsNullOrWhiteSpace(draft.AccountText) Then ExtractAccountText(draft, userText)
        If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then ExtractItems(draft, userText, logContext)
        ' A discount of 0 counts as unset, so an explicit zero in the template still lets
        ' ExtractDiscount look at the text.
        If draft.Discount = 0D Then ExtractDiscount(draft, userText)
        If String.IsNullOrWhiteSpace(draft.CostCenterText) Then ExtractCostCenterText(draft, userText)
        If String.IsNullOrWhiteSpace(draft.StoreText) Then ExtractStoreText(draft, userText)
        If String.IsNullOrWhiteSpace(draft.CurrencyText) Then ExtractCurrencyText(draft, userText)
        If String.IsNullOrWhiteSpace(draft.Note) Then draft.Note = ExtractNote(userText)

        Return draft
    End Function

    ''' <summary>
    ''' Re-entered after every answer. Each Ensure step returns Nothing when its part is settled or
    ''' a result to send, and the first non-Nothing result ends the pass. Steps already settled must
    ''' therefore return Nothing quickly, as EnsureSheetResolved does when SheetId is positive.
    ''' </summary>
    Private Shared Function ContinueDraft(chatId As Long, draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Dim sheetResult As SilaProcessResult = EnsureSheetResolved(chatId, draft, logContext)
        If sheetResult IsNot Nothing Then Return sheetResult

        ' Checked after the sheet step, so a draft with no form type is first offered a sheet
        ' before this type check applies.
        If draft.MainFormType <> 1 AndAlso draft.MainFormType <> 2 Then
            Return SilaProcessResult.CreateFailure("إدخال هذا النوع من الفواتير من Telegram لم يكتمل بعد. المرحلة الحالية تدعم فاتورة مبيعات وفاتورة مشتريات فقط.", "")
        End If

        Dim accountResult As SilaProcessResult = EnsureAccountResolved(chatId, draft, logContext)
        If accountResult IsNot Nothing Then
            Return accountResult
        End If

        Dim storeResult As SilaProcessResult = EnsureStoreResolved(chatId, draft, logContext)
        If storeResult IsNot Nothing Then
            Return storeResult
        End If

        ' No lines yet: the draft is saved in the item-list stage and the user is asked for lines,
        ' with an example of quantity and price per line.
        If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
            draft.MissingField = PendingItemsList
            Dim itemsListSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("أدخل أصناف الفاتورة، كل صنف في سطر. مثال:" & Environment.NewLine & _
                                                        "طابعة باركود كمية 2 سعر 150" & Environment.NewLine & _
                                                        "طابعة فواتير كمية 1 سعر 200", Nothing, itemsListSession)
        End If

        If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لم أجد أصنافاً واضحة في الفاتورة. اكتب الأصناف بعد كلمة: فيها.", "")
        End If

        Dim itemsResult As SilaProcessResult = EnsureItemsResolved(chatId, draft, logContext)
        If itemsResult IsNot Nothing Then
            Return itemsResult
        End If

        ' A default currency is filled in before resolution, so the currency question is only
        ' needed when that default does not settle it.
        EnsureDefaultCurrency(draft, logContext)
        Dim currencyResult As SilaProcessResult = EnsureCurrencyResolved(chatId, draft, logContext)
        If currencyResult IsNot Nothing Then
            Return currencyResult
        End If

        Dim costCenterResult As SilaProcessResult = EnsureCostCenterResolved(chatId, draft, logContext)
        If costCenterResult IsNot Nothing Then
            Return costCenterResult
        End If

        Dim priceResult As SilaProcessResult = EnsurePricesResolved(chatId, draft, logContext)
        If priceResult IsNot Nothing Then
            Return priceResult
        End If

        ' Totals are computed only after every line has a price and every lookup is settled;
        ' validation then checks the finished draft.
        ComputeTotals(draft, logContext)

        Dim validationMessage As String = ""
        If Not ValidateDraft(draft, validationMessage, logContext) Then
            Return SilaProcessResult.CreateFailure(validationMessage, "")
        End If

        ' Only a fully resolved, validated draft reaches the confirm stage, and its session id is
        ' carried by the confirmation keyboard.
        Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingConfirm, Nothing)
        Dim keyboard As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = BuildConfirmationKeyboard(session.SessionId)
        Return SilaProcessResult.CreateNeedUserPick(BuildConfirmationMessage(draft, logContext), keyboard, session)
    End Function

    ''' <summary>
    ''' Settles the invoice sheet. A positive SheetId ends the step. With no form type, the user
    ''' always picks from sheets matching the document kind, or all supported sheets. With a form
    ''' type, an exact text match wins, then a single candidate is taken automatically; otherwise
    ''' the user picks.
    ''' </summary>
    Private Shared Function EnsureSheetResolved(chatId As Long, draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft.SheetId > 0 Then
            Return Nothing
        End If

        If draft.MainFormType <= 0 AndAlso String.IsNullOrWhiteSpace(draft.DocumentKind) Then
        End If

        If draft.MainFormType <= 0 Then
            Dim generalSheets As DataTable = If(Not String.IsNullOrWhiteSpace(draft.DocumentKind), LoadSheetsByDocumentKind(draft.DocumentKind, logContext), LoadSupportedInvoiceSheets(logContext))
            ' No candidate sheets is a hard failure, since nothing could be offered in a picker.
            If generalSheets.Rows.Count = 0 Then
                Return SilaProcessResult.CreateFailure("لم أجد دفاتر فواتير متاحة في TblSheet.", "")
            End If

            Dim sheetOptions As List(Of VelratoSuggestionOption) = BuildSheetOptions(generalSheets)
            draft.MissingField = PendingSheet
            Dim sheetSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingSheet, sheetOptions)
            Dim sheetKeyboard As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(sheetSession.SessionId, PendingSheet, sheetOptions, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر دفتر الفاتورة:", sheetKeyboard, sheetSession)
        End If

        Dim sheets As DataTable = LoadSheetsByMainFormType(draft.MainFormType, logContext)
        If sheets.Rows.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لم أجد دفتر فاتورة مناسباً في TblSheet.", "")
        End If

        ' The sheet is matched against the original message and the form type's name. A match is
        ' applied without asking, even when several sheets exist.
        Dim exactSheet As DataRow = PickExactSheetForText(sheets, draft.OriginalText, MainFormTypeName(draft.MainFormType))
        If exactSheet IsNot Nothing Then
            ApplySheet(draft, BuildSheetInfo(exactSheet), logContext)
            Return Nothing
        End If

        ' With exactly one sheet for the form type, it is applied without asking.
        If sheets.Rows.Count = 1 Then
            ApplySheet(draft, BuildSheetInfo(sheets.Rows(0)), logContext)
            Return Nothing
        End If

        Dim options As List(Of VelratoSuggestionOption) = BuildSheetOptions(sheets)
        draft.MissingField = PendingSheet
        Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingSheet, options)
        Dim keyboard As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingSheet, options, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر دفتر الفاتورة:", keyboard, session)
    End Function

End Class
