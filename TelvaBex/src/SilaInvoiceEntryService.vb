' Runs an invoice draft conversation in a chat. Telegram inline-button callbacks and list picks
' are sent to the step they belong to. At each step the draft is read back from a pending session,
' changed, and then either stored again under a new pending entity type or handed on to
' ContinueDraft. Callback data is pipe-separated text: a two-part short item-create form, or a
' four-part form whose last part may carry a 1-based line number. Final confirmation validates the
' draft, saves it, writes history, then tries to build a PDF and an approval session with its
' keyboard. Creating a new item card from an unresolved line runs as a chain of prompts (category,
' unit, confirmation), each stored as its own session, before the item is saved and put on the
' line.
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceEntryService
    ''' <summary>
    ''' Pending entity types written into each saved session; every later callback or pick checks
    ''' the session's type against these, case-insensitively, to decide which step it is answering.
    ''' </summary>
    Private Const PendingSheet As String = "invoice_draft_sheet"
    Private Const PendingAccount As String = "invoice_draft_account"
    Private Const PendingItem As String = "invoice_draft_item"
    Private Const PendingItemRename As String = "invoice_draft_item_rename"
    Private Const PendingItemsList As String = "invoice_draft_items_list"
    Private Const PendingStore As String = "invoice_draft_store"
    Private Const PendingCostCenter As String = "invoice_draft_cost_center"
    Private Const PendingCurrency As String = "invoice_draft_currency"
    Private Const PendingPrice As String = "invoice_draft_price"
    Private Const PendingItemCreateConfirm As String = "invoice_draft_item_create_confirm"
    Private Const PendingItemCreateUnit As String = "invoice_draft_item_create_unit"
    Private Const PendingItemCreateCategory As String = "invoice_draft_item_create_category"
    Private Const PendingConfirm As String = "invoice_draft_confirm"
    Private Const PendingEdit As String = "invoice_draft_edit"
    Private Const PendingApprovalConfirm As String = "invoice_approval_confirm"

    ''' <summary>
    ''' Entry point for every invoice button press; the first pipe-separated field picks the
    ''' handler, and only the confirm, save-and-approve, cancel and edit actions are handled
    ''' directly here.
    ''' </summary>
    Public Shared Function ProcessInvoiceCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' A null callback becomes an empty string, so Split yields one part and ends at the length
        ' check as invalid data rather than throwing.
        Dim parts = (If(callbackData, "")).Split("|"c)
        ' Short form "action|session" is used only for item-create actions; the short action is
        ' expanded to its full name and sent on with line number 0, so the draft's own
        ' MissingItemIndex decides the line.
        If parts.Length = 2 AndAlso IsShortInvoiceItemCreateCallbackAction(If(parts(0), "")) Then
            Dim shortAction = (If(parts(0), "")).Trim().ToLowerInvariant()
            Dim shortSessionId = (If(parts(1), "")).Trim()
            Dim actionName = ExpandShortInvoiceItemCreateAction(shortAction)
            Return ProcessPendingItemAction(chatId, actionName, shortSessionId, 0, logContext)
        End If
        ' Long form must have exactly four fields: action, session id, a third field, and a
        ' numeric value in the fourth.
        If parts.Length <> 4 Then Return SilaProcessResult.CreateFailure("بيانات تأكيد الفاتورة غير صالحة.", "")

        Dim actionText = (If(parts(0), "")).Trim().ToLowerInvariant()
        Dim sessionId = (If(parts(1), "")).Trim()
        Dim callbackValue = 0
        ' A non-numeric or empty fourth field leaves callbackValue at 0, which downstream means
        ' "no explicit line chosen".
        Integer.TryParse((If(parts(3), "")).Trim(), callbackValue)
        ' Approval and item actions are routed before the session is fetched here, because those
        ' handlers read their own sessions with their own rules.
        If actionText.StartsWith("invoice_approval_", StringComparison.OrdinalIgnoreCase) Then
            Return ProcessApprovalCallback(chatId, actionText, sessionId, logContext)
        End If
        If actionText.StartsWith("invoice_item_", StringComparison.OrdinalIgnoreCase) Then
            Return ProcessPendingItemAction(chatId, actionText, sessionId, callbackValue, logContext)
        End If
        If Not String.Equals(actionText, "invoice_confirm", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(actionText, "invoice_save_approve", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(actionText, "invoice_cancel", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(actionText, "invoice_edit", StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("أمر الفاتورة غير معروف.", "")
        End If

        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorMessage As String = ""
        ' TryConsumePendingPlan is used here, unlike TryGetPendingPlan for most item actions; both
        ' a false result and a null session are reported as an expired draft.
        If Not SilaAiSessionStore.TryConsumePendingPlan(sessionId, chatId, pending, errorMessage) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت مسودة الفاتورة. أرسل الطلب مرة أخرى.", "")
        End If
        ' Only a session saved under the confirm type can be saved, cancelled or edited, so a
        ' stale button from an earlier step is refused.
        If Not String.Equals(pending.PendingEntityType, PendingConfirm, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("مسودة الفاتورة ليست جاهزة للحفظ. أرسل الطلب مرة أخرى.", "")
        End If

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة مسودة الفاتورة. أرسل الطلب مرة أخرى.", "")
        ' Guards against a session id sent from another chat; the draft carries the chat it was
        ' built in.
        If draft.ChatId <> chatId Then Return SilaProcessResult.CreateFailure("مسودة الفاتورة لا تخص هذه المحادثة.", "")

        If actionText = "invoice_cancel" Then
            ' Cancel stores nothing again, so after this the draft can only be rebuilt from a new
            ' request.
            Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة الفاتورة.", "", 0, "invoice_entry_cancelled", "", "", "", "application/pdf")
        End If

        If actionText = "invoice_edit" Then
            ' Edit stores the draft under the edit type with no options, so the next free-text
            ' message is read as a change request such as a discount or a line price.
            draft.MissingField = PendingEdit
            Dim editSession = SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("اكتب التعديل المطلوب مثل: خصم 20، البيان ملاحظة، السعر 150 للصنف 1.", Nothing, editSession)
        End If

        ' Save-and-approve follows the same save path as confirm; it differs only in the keyboard,
        ' the message and the action tag chosen after saving.
        Dim approveAfterSave = String.Equals(actionText, "invoice_save_approve", StringComparison.OrdinalIgnoreCase)

        Dim validationMessage As String = ""
        ' ValidateDraft can set MissingField; a missing price is the only failure that reopens the
        ' conversation, and every other failure returns its message as is.
        If Not ValidateDraft(draft, validationMessage, logContext) Then
            If String.Equals(draft.MissingField, PendingPrice, StringComparison.OrdinalIgnoreCase) Then
                ' The draft is stored again under the price type so the user's next reply is read
                ' as the missing price.
                Dim priceSession = SaveDraftSession(chatId, draft, PendingPrice, Nothing)
                Dim missingPriceIndex = draft.MissingItemIndex
                ' MissingItemIndex is trusted only when it is within the item list; otherwise the
                ' first line with no price or a zero price is searched. Example: with 3 items and
                ' index 5, the search runs; if nothing is found, -1 stays and the message is built
                ' with no item.
                If missingPriceIndex < 0 OrElse missingPriceIndex >= draft.Items.Count Then
                    missingPriceIndex = FindFirstMissingOrZeroPriceIndex(draft)
                End If
                Dim missingPriceItem As VelratoInvoiceEntryLineDraft = Nothing
                If missingPriceIndex >= 0 AndAlso missingPriceIndex < draft.Items.Count Then missingPriceItem = draft.Items(missingPriceIndex)
                Return SilaProcessResult.CreateNeedUserPick(BuildMissingPriceMessage(missingPriceItem, missingPriceIndex), Nothing, priceSession)
            End If
            Return SilaProcessResult.CreateFailure(validationMessage, "")
        End If

        Dim result = SaveDraft(draft, logContext)
        ' History is written before the null check, so a failed save is recorded as well.
        SilaUserHistoryService.WriteInvoiceSaved(draft, result, logContext)
        ' A null save result ends here with a failure message.
        If result Is Nothing Then
            Return SilaProcessResult.CreateFailure("تعذر حفظ الفاتورة. أرسل الطلب مرة أخرى.", "")
            Dim pdfError = ""
            Dim savedPdf = GenerateInvoicePdfAfterSave(result, logContext, pdfError)
            Dim savedMessage = "تم حفظ الفاتورة بنجاح." & Environment.NewLine &
                               "رقم الفاتورة: " & result.FatoraID.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                               "رقم المستند: " & result.DocumentNo
            If savedPdf IsNot Nothing AndAlso IO.File.Exists(savedPdf.DocumentPath) Then
                savedMessage &= Environment.NewLine & "جاري إرسال نسخة PDF..."
                Return SilaProcessResult.CreateSuccess(savedMessage, "", 1, "invoice_entry_saved", savedPdf.DocumentPath, savedMessage, savedPdf.DocumentFileName, "application/pdf")
            End If
            savedMessage &= Environment.NewLine & "تم حفظ الفاتورة، لكن تعذر توليد PDF."
            If pdfError <> "" Then savedMessage &= Environment.NewLine & pdfError
            Return SilaProcessResult.CreateSuccess(savedMessage, "", 1, "invoice_entry_saved", "", "", "", "application/pdf")
        End If

        Dim approvalPdfError = ""
        ' PDF generation reports problems through approvalPdfError instead of stopping the flow;
        ' the saved invoice stands either way.
        Dim approvalPdf = GenerateInvoicePdfAfterSave(result, logContext, approvalPdfError)
        ' The approval draft is rebuilt from the save result. If it comes back null, no approval
        ' session or keyboard is made, and the reply goes out with no buttons.
        Dim approvalDraft = BuildApprovalDraftFromSaveResult(chatId, result, logContext)
        Dim approvalSession As SilaPendingPlanSession = Nothing
        Dim approvalKeyboard As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = Nothing
        If approvalDraft IsNot Nothing Then
            approvalSession = SaveApprovalSession(chatId, approvalDraft, PendingApprovalConfirm, Nothing)
            ' Save-and-approve gets the approval confirmation keyboard straight away; a plain save
            ' gets the post-save keyboard, from which approval can still be started.
            approvalKeyboard = If(approveAfterSave,
                                  BuildApprovalConfirmationKeyboard(approvalSession.SessionId),
                                  BuildPostSaveApprovalKeyboard(approvalSession.SessionId))
        End If

        Dim approvalMessage = "تم حفظ الفاتورة كمنتظرة." & Environment.NewLine &
                              "رقم الفاتورة: " & result.FatoraID.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                              "رقم المستند: " & result.DocumentNo
        If approveAfterSave AndAlso approvalDraft IsNot Nothing Then
            approvalMessage &= Environment.NewLine & Environment.NewLine & BuildApprovalConfirmationMessage(approvalDraft)
        End If
        ' The action tag tells callers whether the invoice is waiting for approval or only saved.
        Dim approvalAction = If(approveAfterSave, "invoice_entry_saved_waiting_approval", "invoice_entry_saved")
        ' The PDF is attached only when a result came back and its file exists on disk; the
        ' message text is also passed as the document caption.
        If approvalPdf IsNot Nothing AndAlso IO.File.Exists(approvalPdf.DocumentPath) Then
            approvalMessage &= Environment.NewLine & "جاري إرسال نسخة PDF..."
            Dim savedWithPdf = SilaProcessResult.CreateSuccess(approvalMessage, "", 1, approvalAction, approvalPdf.DocumentPath, approvalMessage, approvalPdf.DocumentFileName, "application/pdf")
            savedWithPdf.ReplyMarkup = approvalKeyboard
            Return savedWithPdf
        End If
        ' Without a usable file the reply still reports success, adding the PDF failure line and
        ' any error text that was collected.
        approvalMessage &= Environment.NewLine & "تم حفظ الفاتورة، لكن تعذر توليد PDF."
        If approvalPdfError <> "" Then approvalMessage &= Environment.NewLine & approvalPdfError
        Dim savedWithoutPdf = SilaProcessResult.CreateSuccess(approvalMessage, "", 1, approvalAction, "", "", "", "application/pdf")
        savedWithoutPdf.ReplyMarkup = approvalKeyboard
        Return savedWithoutPdf
    End Function

    ''' <summary>
    ''' Applies a user's choice from a suggestion list (sheet, account, item, store, cost center or
    ''' currency) to the stored draft, then lets ContinueDraft find the next missing piece.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long, pending As SilaPendingPlanSession, entityType As String, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        ' Approval sessions share this pick path; their type prefix sends them to
        ' ProcessApprovalPick before any invoice draft is read.
        If pending IsNot Nothing AndAlso (If(pending.PendingEntityType, "")).Trim().ToLowerInvariant().StartsWith("invoice_approval_", StringComparison.OrdinalIgnoreCase) Then
            Return ProcessApprovalPick(chatId, pending, entityType, entityId, logContext)
        End If
        If pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة الاختيار.", "")
        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        ' An unreadable draft cannot be resumed, so its session is removed at once instead of
        ' being left to expire.
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الفاتورة.", "")
        End If

        Select Case (If(entityType, "")).Trim().ToLowerInvariant()
            Case PendingSheet
                ' The sheet permission is checked before the sheet is loaded, so a forbidden id
                ' never changes the draft.
                If Not SilaPermissionService.CanUseSheetForCurrentContext(entityId, logContext) Then Return SilaProcessResult.CreateFailure("لا تملك صلاحية استخدام هذا الدفتر.", "")
                Dim sheet = LoadInvoiceSheetById(entityId, logContext)
                If sheet Is Nothing Then Return SilaProcessResult.CreateFailure("دفتر الفاتورة المختار غير صالح.", "")
                ApplySheet(draft, sheet, logContext)

            Case PendingAccount
                Dim account = LoadAccountById(entityId, logContext)
                If account Is Nothing Then Return SilaProcessResult.CreateFailure("الحساب المختار غير صالح.", "")
                ApplyAccount(draft, account, logContext)

            Case PendingItem
                Dim item = LoadItemById(entityId, logContext)
                If item Is Nothing Then Return SilaProcessResult.CreateFailure("الصنف المختار غير صالح.", "")
                ' A picked item goes to the line waiting for a choice; if that index is out of
                ' range, the first unresolved line is used instead.
                Dim itemIndex = draft.MissingItemIndex
                If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then itemIndex = FindFirstUnresolvedItemIndex(draft)
                If itemIndex < 0 Then Return SilaProcessResult.CreateFailure("لا يوجد صنف بانتظار الاختيار.", "")
                ApplyItem(draft, itemIndex, item, logContext)

            Case PendingStore
                Dim store = SilaStoreResolver.LookupById(entityId, Nothing)
                ' A store or cost center without an Id value counts as invalid, even when a lookup
                ' object came back.
                If store Is Nothing OrElse Not store.Id.HasValue Then Return SilaProcessResult.CreateFailure("المخزن المختار غير صالح.", "")
                draft.StoreId = store.Id.Value
                draft.StoreName = If(store.Name, "")

            Case PendingCostCenter
                Dim center = VelratoCostCenterResolver.LookupById(entityId, logContext)
                If center Is Nothing OrElse Not center.Id.HasValue Then Return SilaProcessResult.CreateFailure("مركز التكلفة المختار غير صالح.", "")
                draft.CostCenterId = center.Id.Value
                draft.CostCenterName = If(center.Name, "")
                draft.CostCenterCode = If(center.Code, "")

            Case PendingCurrency
                Dim currency = LoadCurrencyById(entityId, logContext)
                If currency Is Nothing Then Return SilaProcessResult.CreateFailure("العملة المختارة غير صالحة.", "")
                ApplyCurrency(draft, currency)

        End Select

        ' The old pick session is dropped only after the draft has changed; ContinueDraft then
        ' stores whatever session the next step needs.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Return ContinueDraft(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' Handles the buttons attached to one invoice line: create a new item card, confirm or edit
    ''' that creation, rename, delete, or cancel the whole draft.
    ''' </summary>
    Private Shared Function ProcessPendingItemAction(chatId As Long, actionName As String, sessionId As String, callbackValue As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        Dim pending As SilaPendingPlanSession = Nothing
        Dim errorMessage As String = ""
        ' Only the final create confirmation uses TryConsumePendingPlan; the other actions read
        ' the session with TryGetPendingPlan and remove it themselves where they move on.
        Dim foundPending As Boolean = If(String.Equals(actionName, "invoice_item_create_confirm", StringComparison.OrdinalIgnoreCase),
                                         SilaAiSessionStore.TryConsumePendingPlan(sessionId, chatId, pending, errorMessage),
                                         SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, errorMessage))
        If Not foundPending OrElse pending Is Nothing Then Return SilaProcessResult.CreateFailure("انتهت جلسة تعديل الصنف. أرسل الفاتورة مرة أخرى.", "")
        Dim pendingType = (If(pending.PendingEntityType, "")).Trim().ToLowerInvariant()
        ' The session must be one of the item-related steps, so an item button pressed on a later
        ' price or confirm session is refused.
        If Not String.Equals(pendingType, PendingItem, StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(pendingType, PendingItemRename, StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(pendingType, PendingItemCreateConfirm, StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(pendingType, PendingItemCreateUnit, StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(pendingType, PendingItemCreateCategory, StringComparison.OrdinalIgnoreCase) Then
            Return SilaProcessResult.CreateFailure("لا يوجد صنف بانتظار التعديل.", "")
        End If
        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        ' A draft from another chat is treated like an unreadable one, and its session is dropped.
        If draft Is Nothing OrElse draft.ChatId <> chatId Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الفاتورة.", "")
        End If

        Dim itemIndex = draft.MissingItemIndex
        ' A positive callback value is a 1-based line number and takes priority over
        ' MissingItemIndex. Example: value 2 with 3 items gives index 1; value 4 with 3 items is
        ' ignored.
        If callbackValue > 0 AndAlso callbackValue <= draft.Items.Count Then itemIndex = callbackValue - 1
        If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then itemIndex = FindFirstUnresolvedItemIndex(draft)
        If itemIndex < 0 Then Return SilaProcessResult.CreateFailure("لا يوجد صنف بانتظار التعديل.", "")

        Dim line = draft.Items(itemIndex)
        If line Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة الصنف المطلوب تعديله.", "")

        Select Case actionName
            Case "invoice_item_create"
                If Not String.Equals(pendingType, PendingItem, StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(pendingType, PendingItemRename, StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(pendingType, PendingItemCreateConfirm, StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(pendingType, PendingItemCreateUnit, StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(pendingType, PendingItemCreateCategory, StringComparison.OrdinalIgnoreCase) Then
                    Return SilaProcessResult.CreateFailure("لا يوجد صنف جاهز لإنشاء بطاقة جديدة.", "")
                End If
                If String.IsNullOrWhiteSpace(line.ItemText) Then Return SilaProcessResult.CreateFailure("اسم الصنف الجديد غير واضح.", "")
                ' Options from the current session are passed along so that cancelling creation
                ' later can show the same suggestions again.
                Return StartItemCreateConfirmation(chatId, draft, itemIndex, logContext, pending.Options)

            Case "invoice_item_create_confirm"
                If Not String.Equals(pendingType, PendingItemCreateConfirm, StringComparison.OrdinalIgnoreCase) Then
                    Return SilaProcessResult.CreateFailure("مسودة إنشاء الصنف ليست جاهزة للتأكيد.", "")
                End If

                ' The item card is built from the line as it stands after any earlier category and
                ' unit answers.
                Dim itemDraft = BuildNewItemDraftFromLine(draft, line, logContext)
                Dim duplicateCheck = SilaItemEntryService.CheckDuplicate(itemDraft.ItemName, logContext)
                ' If an item with the same name already exists, that item is put on the line and
                ' no new card is saved.
                If duplicateCheck IsNot Nothing AndAlso duplicateCheck.ExistingItemId > 0 Then
                    Dim existingItem = LoadItemById(duplicateCheck.ExistingItemId, logContext)
                    If existingItem IsNot Nothing Then
                        ApplyItem(draft, itemIndex, existingItem, logContext)
                        Return ContinueDraft(chatId, draft, logContext)
                    End If
                End If

                Dim itemSaveResult = SilaItemEntryService.SaveItem(itemDraft, logContext)
                ' The new item is loaded again by its id so that ApplyItem receives the same shape
                ' as an item picked from a list.
                Dim createdItem = LoadItemById(itemSaveResult.ItemID, logContext)
                If createdItem Is Nothing Then Return SilaProcessResult.CreateFailure("تم إنشاء الصنف، لكن تعذر تحميله لاستخدامه في الفاتورة.", "")
                ApplyItem(draft, itemIndex, createdItem, logContext)
                Return ContinueDraft(chatId, draft, logContext)

            Case "invoice_item_create_edit"
                draft.MissingField = PendingItemRename
                draft.MissingItemIndex = itemIndex
                ' The confirm-step session is removed and replaced by a rename session for the
                ' same line.
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Dim itemSession = SaveDraftSession(chatId, draft, PendingItemRename, Nothing)
                Return SilaProcessResult.CreateNeedUserPick("اكتب اسم الصنف الصحيح بدل «" & line.ItemText & "»", BuildItemActionKeyboard(itemSession.SessionId, False, logContext, itemIndex, line.ItemText), itemSession)

            Case "invoice_item_create_cancel"
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                draft.MissingField = PendingItem
                draft.MissingItemIndex = itemIndex
                ' The options kept on the confirm session decide the keyboard. With suggestions,
                ' the user picks again from them; with none, the create/rename/delete action
                ' keyboard is shown.
                Dim itemOptions = If(pending.Options, New List(Of VelratoSuggestionOption)())
                Dim itemSession = SaveDraftSession(chatId, draft, PendingItem, itemOptions)
                Dim itemKeyboard = If(itemOptions.Count > 0,
                                      BuildItemResolutionKeyboard(itemSession.SessionId, itemOptions, logContext, itemIndex, line.ItemText),
                                      BuildItemActionKeyboard(itemSession.SessionId, True, logContext, itemIndex, line.ItemText))
                Return SilaProcessResult.CreateNeedUserPick(BuildUnresolvedItemMessage(line, itemIndex, itemOptions.Count > 0, logContext), itemKeyboard, itemSession)

            Case "invoice_item_rename"
                draft.MissingField = PendingItemRename
                draft.MissingItemIndex = itemIndex
                Dim itemSession = SaveDraftSession(chatId, draft, PendingItemRename, Nothing)
                Dim renameMessage = "اكتب اسم الصنف الصحيح بدل «" & line.ItemText & "»" & Environment.NewLine &
                                    BuildItemLineValuesText(line)
                Dim renameKeyboard = BuildItemActionKeyboard(itemSession.SessionId, False, logContext, itemIndex, line.ItemText)
                Return SilaProcessResult.CreateNeedUserPick(renameMessage, renameKeyboard, itemSession)

            Case "invoice_item_delete"
                ' Removing a line shifts later lines down, so NormalizeLineIndexes renumbers them
                ' and the stale MissingItemIndex is cleared.
                draft.Items.RemoveAt(itemIndex)
                NormalizeLineIndexes(draft)
                draft.MissingItemIndex = -1
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                ' With no lines left, there is nothing for ContinueDraft to resolve, so the user
                ' is asked to type the item list again.
                If draft.Items.Count = 0 Then
                    Dim listSession = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
                    Return SilaProcessResult.CreateNeedUserPick("تم حذف الصنف. اكتب أصناف الفاتورة، كل صنف في سطر.", Nothing, listSession)
                End If
                Return ContinueDraft(chatId, draft, logContext)

            Case "invoice_item_cancel"
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة الفاتورة.", "", 0, "invoice_entry_cancelled", "", "", "", "application/pdf")

            Case Else
                Return SilaProcessResult.CreateFailure("أمر الصنف غير معروف.", "")
        End Select
    End Function

    ''' <summary>
    ''' Walks a new item card through its preconditions in fixed order: a non-empty name, a
    ''' category, a category that passes master validation, and a unit. The first gap found is
    ''' stored as its own session, and only when all are present is the confirm session saved.
    ''' </summary>
    Private Shared Function StartItemCreateConfirmation(chatId As Long, draft As VelratoInvoiceEntryDraft, itemIndex As Integer, logContext As SilaAiLogContext, Optional originalOptions As List(Of VelratoSuggestionOption) = Nothing) As SilaProcessResult
        If draft Is Nothing OrElse draft.Items Is Nothing Then Return SilaProcessResult.CreateFailure("مسودة الفاتورة غير صالحة.", "")
        If itemIndex < 0 OrElse itemIndex >= draft.Items.Count Then Return SilaProcessResult.CreateFailure("لا يوجد صنف جاهز لإنشاء بطاقة جديدة.", "")

        Dim line = draft.Items(itemIndex)
        If line Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة بيانات الصنف الجديد.", "")
        If String.IsNullOrWhiteSpace(line.ItemText) Then Return SilaProcessResult.CreateFailure("اسم الصنف الجديد غير واضح.", "")

        ' Line text that still carries quantity syntax is parsed again, so the card name loses the
        ' quantity. The quantity is rounded to three decimals, for example 2.5 becomes 2.500, and
        ' is copied to both quantity fields. A parsed price fills the line only when no price was
        ' set.
        If HasExplicitQuantitySyntax(line.ItemText) Then
            Dim newSegment = ParseItemSegment(line.ItemText, logContext)
            If newSegment IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(newSegment.ItemText) Then
                line.ItemText = newSegment.ItemText
                If newSegment.FatoraKmia > 0D Then
                    line.FatoraKmia = Decimal.Round(newSegment.FatoraKmia, 3)
                    line.Kmia = line.FatoraKmia
                End If
                If Not line.Price.HasValue AndAlso newSegment.Price.HasValue Then
                    line.Price = Decimal.Round(newSegment.Price.Value, 3)
                End If
            End If
        End If

        ' Category has no default, so an empty one always stops here and asks the user for a code
        ' or full name.
        If String.IsNullOrWhiteSpace(line.PendingNewItemCategory) Then
            draft.MissingField = PendingItemCreateCategory
            draft.MissingItemIndex = itemIndex
            Dim session = SaveDraftSession(chatId, draft, PendingItemCreateCategory, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("فئة الصنف الجديد مطلوبة." & Environment.NewLine &
                                                        "اكتب كود الفئة أو اسمها الكامل للصنف «" & line.ItemText & "».",
                                                        Nothing,
                                                        session)
        End If

        ' The category is checked against master data through a full item draft; a null result is
        ' treated like a failed check and asks for the category again.
        Dim masterValidation = SilaItemEntryService.ValidateCreationMasters(BuildNewItemDraftFromLine(draft, line, logContext))
        If masterValidation Is Nothing OrElse Not masterValidation.IsSuccess Then
            draft.MissingField = PendingItemCreateCategory
            draft.MissingItemIndex = itemIndex
            Dim session = SaveDraftSession(chatId, draft, PendingItemCreateCategory, Nothing)
            Return SilaProcessResult.CreateNeedUserPick((If(masterValidation Is Nothing, "تعذر التحقق من فئة الصنف.", masterValidation.UserMessage)) & Environment.NewLine &
                                                        "اكتب كود فئة فعالة أو اسماً كاملاً غير ملتبس.",
                                                        Nothing,
                                                        session)
        End If

        ' The unit falls back to the default unit name; the user is asked only when no default can
        ' be resolved either.
        If String.IsNullOrWhiteSpace(line.PendingNewItemUnitName) Then
            line.PendingNewItemUnitName = SilaItemEntryService.ResolveDefaultUnitName(logContext)
        End If

        If String.IsNullOrWhiteSpace(line.PendingNewItemUnitName) Then
            draft.MissingField = PendingItemCreateUnit
            draft.MissingItemIndex = itemIndex
            Dim unitSession = SaveDraftSession(chatId, draft, PendingItemCreateUnit, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("لم أجد وحدة افتراضية للصنف الجديد." & Environment.NewLine &
                                                        "اكتب الوحدة الافتراضية للصنف «" & line.ItemText & "» مثل: قطعة", Nothing, unitSession)
        End If

        draft.MissingField = PendingItemCreateConfirm
        draft.MissingItemIndex = itemIndex
        ' The original suggestion options are stored on the confirm session, and
        ' ProcessPendingItemAction reads them back when creation is cancelled.
        Dim createSession = SaveDraftSession(chatId, draft, PendingItemCreateConfirm, originalOptions)
        Return SilaProcessResult.CreateNeedUserPick(BuildItemCreateConfirmationMessage(BuildNewItemDraftFromLine(draft, line, logContext)),
                               BuildItemCreateConfirmationKeyboard(createSession.SessionId, logContext),
                               createSession)
    End Function

    ''' <summary>
    ''' Maps an invoice line onto an item-entry draft: name, unit (falling back to the default
    ''' unit), price, the draft's main form type (0 when the draft is null), note and barcode.
    ''' </summary>
    Private Shared Function BuildNewItemDraftFromLine(draft As VelratoInvoiceEntryDraft, line As VelratoInvoiceEntryLineDraft, logContext As SilaAiLogContext) As SilaItemEntryDraft
        Dim unitName = (If(line.PendingNewItemUnitName, "")).Trim()
        If unitName = "" Then unitName = SilaItemEntryService.ResolveDefaultUnitName(logContext)
        Dim itemDraft = SilaItemEntryService.BuildDraft(line.ItemText, unitName, line.Price, If(draft Is Nothing, 0, draft.MainFormType), line.Note)
        itemDraft.Barcode = If(line.PendingNewItemBarcode, "")
        Dim categoryText = (If(line.PendingNewItemCategory, "")).Trim()
        ' Category text beginning with "CAT-" in any case is treated as a category code, for
        ' example "cat-12". Any other text, such as "Drinks", is treated as a category name.
        If categoryText.StartsWith("CAT-", StringComparison.OrdinalIgnoreCase) Then
            itemDraft.CategoryCode = categoryText
        Else
            itemDraft.CategoryName = categoryText
        End If
        Return itemDraft
    End Function

    ''' <summary>
    ''' Builds the confirmation text shown before a new item is saved. A null draft gives blank
    ''' fields and 0.000 amounts, the category shows the code when one is set and the name
    ''' otherwise, and an empty barcode is shown as the word for none.
    ''' </summary>
    Private Shared Function BuildItemCreateConfirmationMessage(itemDraft As SilaItemEntryDraft) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("سيتم إنشاء صنف جديد:")
        sb.AppendLine()
        sb.AppendLine("الاسم:")
        sb.AppendLine(If(itemDraft Is Nothing, "", itemDraft.ItemName))
        sb.AppendLine()
        sb.AppendLine("الوحدة:")
        sb.AppendLine(If(itemDraft Is Nothing, "", itemDraft.UnitName))
        sb.AppendLine()
        sb.AppendLine("الفئة:")
        sb.AppendLine(If(itemDraft Is Nothing, "", If(itemDraft.CategoryCode <> "", itemDraft.CategoryCode, itemDraft.CategoryName)))
        sb.AppendLine()
        sb.AppendLine("السعر:")
        sb.AppendLine(If(itemDraft Is Nothing, "0.000", FormatAmount(itemDraft.ItemSar)))
        sb.AppendLine()
        sb.AppendLine("التكلفة:")
        sb.AppendLine(If(itemDraft Is Nothing, "0.000", FormatAmount(itemDraft.ItemCost)))
        sb.AppendLine()
        sb.AppendLine("الباركود:")
        Dim barcode = If(itemDraft Is Nothing, "", itemDraft.Barcode)
        sb.AppendLine(If(String.IsNullOrWhiteSpace(barcode), "بدون", barcode))
        sb.AppendLine()
        sb.AppendLine("هل تريد إنشاء الصنف واستخدامه في الفاتورة؟")
        ' TrimEnd drops the trailing line break left by the final AppendLine.
        Return sb.ToString().TrimEnd()
    End Function

End Class
