' Runs a multi-step chat conversation that turns a user's stock count into a saved inventory
' adjustment. A request or an attachment is parsed into a draft of item lines, and ContinueDraft
' fills in, in a fixed order, the sheet, the store, and each line's item and physical quantity,
' asking a question or showing a picker whenever one is missing. Between messages the draft lives
' as JSON in a pending-plan session whose PendingEntityType names the step being awaited;
' TryProcessMessage, TryProcessItemsInput, ProcessDraftPick and ProcessInventoryCallback each
' reload it, apply the reply and hand it back to ContinueDraft. After confirmation, SaveDraft
' rechecks balances inside one serializable transaction and writes the document, lines, optional
' Qaid entry and rebuilt balances, and a PDF report follows.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Holds only shared members; the private constructor below prevents instances.
''' </summary>
Public NotInheritable Class SilaInventoryCountService

    ''' <summary>
    ''' Only sheets whose DocumentType equals this value are loaded by LoadInventorySheets.
    ''' </summary>
    Private Const JardDocumentType As Integer = 7
    ''' <summary>
    ''' Each of these values is stored as the session's PendingEntityType to name the step the draft
    ''' waits for; all share the inventory_count_ prefix that IsInventoryCountPendingType tests.
    ''' </summary>
    Private Const PendingSheet As String = "inventory_count_sheet"
    Private Const PendingStore As String = "inventory_count_store"
    Private Const PendingItem As String = "inventory_count_item"
    Private Const PendingQuantity As String = "inventory_count_quantity"
    Private Const PendingItemsList As String = "inventory_count_items"
    Private Const PendingConfirm As String = "inventory_count_confirm"
    Private Const PendingEdit As String = "inventory_count_edit"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Entry point for a plain text message. Returns True when this service took the message, with
    ''' result set, and False to leave it to other handlers. A waiting draft is tried first so that
    ''' a bare reply such as a number is read as an answer, since intent detection alone would not
    ''' recognise it.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim pendingResult As SilaProcessResult = Nothing
        If TryContinuePendingDraft(chatId, userText, logContext, pendingResult) Then
            result = pendingResult
            Return True
        End If

        ' Reached only when no inventory draft is waiting for this chat, or when
        ' ShouldBypassPendingInventoryDraft has just dropped it.
        If Not IsInventoryCountRequest(userText) Then
            Return False
        End If

        Dim permissionMsg As String = ""
        ' Permission is checked before any draft is built; an empty message from the check falls
        ' back to a fixed refusal text, and True is still returned so no other handler acts on the
        ' request.
        If Not SilaPermissionService.AuthorizeRawMessage(chatId, userText, logContext, permissionMsg) Then
            result = SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionMsg), "لا تملك صلاحية التسويات الجردية.", permissionMsg), "")
            Return True
        End If

        ' The new draft may already carry a store text and item lines parsed from the same
        ' message, which lets ContinueDraft skip those questions.
        Dim draft = BuildDraftFromText(chatId, userText, logContext)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' True only when the chat's latest pending plan waits for an item list, an item, a store or a
    ''' quantity; the sheet, confirm and edit stages, and a failed lookup, return False.
    ''' </summary>
    Public Shared Function IsAwaitingInventoryCountItems(chatId As Long) As Boolean
        Dim pending As SilaPendingPlanSession = Nothing
        Dim dbErr As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, dbErr) OrElse pending Is Nothing Then Return False
        Dim t = (pending.PendingEntityType & "").Trim().ToLowerInvariant()
        Return String.Equals(t, PendingItemsList, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(t, PendingItem, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(t, PendingStore, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(t, PendingQuantity, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Handles file, photo or similar input sent while a draft is pending. Returns False when the
    ''' chat's latest pending plan is not an inventory draft, so the input can be routed elsewhere.
    ''' </summary>
    Public Shared Function TryProcessItemsInput(chatId As Long, payload As VelratoInvoiceItemInputPayload, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim pending As SilaPendingPlanSession = Nothing
        Dim dbErr As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, dbErr) OrElse pending Is Nothing Then Return False
        If Not IsInventoryCountPendingType(pending.PendingEntityType) Then Return False

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الجرد. ابدأ الجرد مرة أخرى.", "")
            Return True
        End If

        ' Image detection only changes the wording of the failure message below.
        Dim isImage = IsImagePayload(payload)
        Dim extracted = VelratoInvoiceItemInputExtractor.Extract(payload, logContext)
        If extracted Is Nothing OrElse Not extracted.Success Then
            ' On failed extraction the same draft is saved again at the item-list stage under its
            ' existing session id, so the user can simply resend the items.
            Dim retry = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
            Dim msg = If(extracted Is Nothing OrElse String.IsNullOrWhiteSpace(extracted.UserMessage),
                         "لم أستطع قراءة أصناف الجرد من هذه الرسالة. أرسل الأصناف والكمية الفعلية سطراً لكل صنف.",
                         extracted.UserMessage)
            If isImage Then
                msg = "لم أستطع قراءة أصناف الجرد من الصورة. أرسل صورة أوضح أو اكتب كل صنف مع كميته."
            End If
            result = SilaProcessResult.CreateNeedUserPick(msg, Nothing, retry)
            Return True
        End If

        ' Extracted items replace every earlier line rather than being appended.
        draft.Lines.Clear()
        ' Quantities coming from attachments are always kept; for other sources
        ' AddExtractedItemsToDraft decides item by item.
        AddExtractedItemsToDraft(draft, extracted, logContext, IsAttachmentPayload(payload))
        ' When no structured item produced a line, the raw extracted text is parsed with the same
        ' rules as typed text.
        If draft.Lines.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(extracted.ExtractedText) Then
            AddTextLinesToDraft(draft, extracted.ExtractedText, logContext)
        End If

        ' The old session is removed only at this point; every later branch saves a fresh one,
        ' either for a retry or through ContinueDraft.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)

        If draft.Lines.Count = 0 Then
            Dim retry = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
            result = SilaProcessResult.CreateNeedUserPick("لم أجد أصنافاً وكميات واضحة للجرد. اكتبها مثل:" & Environment.NewLine &
                                                          "حقيبة 7" & Environment.NewLine &
                                                          "Mouse 10", Nothing, retry)
            Return True
        End If

        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Handles the confirmation keyboard buttons. callbackData must split into exactly four parts,
    ''' as built by BuildConfirmationKeyboard, but only the action and the session id are read. If
    ''' no pending plan comes back for that id and chat, the user is told to start again.
    ''' </summary>
    Public Shared Function ProcessInventoryCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = (callbackData & "").Split("|"c)
        If parts.Length <> 4 Then
            Return SilaProcessResult.CreateFailure("بيانات اختيار الجرد غير صالحة.", "")
        End If

        Dim action = (parts(0) & "").Trim().ToLowerInvariant()
        Dim sessionId = (parts(1) & "").Trim()
        Dim pending As SilaPendingPlanSession = Nothing
        Dim dbErr As String = ""
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, dbErr) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت جلسة الجرد. أرسل طلب الجرد مرة أخرى.", "")
        End If

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الجرد.", "")
        End If

        Select Case action
            Case "inventory_cancel"
                ' Cancelling discards the draft; nothing is written to the database before
                ' confirmation.
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return SilaProcessResult.CreateSuccess("تم إلغاء مسودة الجرد.", "", 0, "", "", "", "", "application/pdf")

            Case "inventory_edit"
                ' Editing keeps the draft and its session id but moves it to the edit stage, so
                ' the next text message is parsed into fresh lines by TryContinuePendingDraft.
                Dim retry = SaveDraftSession(chatId, draft, PendingEdit, Nothing)
                Return SilaProcessResult.CreateNeedUserPick("اكتب الكمية أو الأصناف مرة أخرى، وسأكمل على نفس مسودة الجرد.", Nothing, retry)

            Case "inventory_confirm"
                ' Confirm is accepted only while the session is at the confirm stage; after an
                ' edit it is refused until ContinueDraft reaches confirmation again.
                If Not String.Equals(pending.PendingEntityType & "", PendingConfirm, StringComparison.OrdinalIgnoreCase) Then
                    Return SilaProcessResult.CreateFailure("الجرد لم يصل إلى مرحلة التأكيد.", "")
                End If

                Dim validateMessage = ""
                ' Validation repeats on the stored draft before saving; a failure sends the draft
                ' back to the edit stage with the reason as the prompt.
                If Not ValidateDraftForSave(draft, validateMessage) Then
                    Dim retry = SaveDraftSession(chatId, draft, PendingEdit, Nothing)
                    Return SilaProcessResult.CreateNeedUserPick(validateMessage, Nothing, retry)
                End If

                Try
                    ' SaveDraft rolls back its transaction and rethrows on any problem; the Catch
                    ' below then removes the session, so a failed save has to be restarted from
                    ' the beginning.
                    Dim saveResult = SaveDraft(draft, logContext)
                    SilaAiSessionStore.RemovePendingPlan(sessionId)
                    WriteInventoryHistory(draft, saveResult, logContext)

                    Dim pdfError As String = ""
                    ' The PDF is built after the commit from the draft lines that SaveDraft
                    ' updated with recalculated quantities and values; a PDF failure does not undo
                    ' the save.
                    Dim pdf = GenerateInventoryCountPdf(draft, saveResult, logContext, pdfError)
                    Dim msg = "تم حفظ التسوية الجردية بنجاح." & Environment.NewLine &
                              "رقم الحركة: " & saveResult.FatoraID.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                              "رقم المستند: " & saveResult.DocumentNo
                    If saveResult.QaidID > 0 Then
                        msg &= Environment.NewLine & "رقم القيد: " & saveResult.QaidID.ToString(CultureInfo.InvariantCulture)
                    End If
                    If Not String.IsNullOrWhiteSpace(saveResult.AccountBalanceWarning) Then
                        msg &= Environment.NewLine & saveResult.AccountBalanceWarning
                    End If

                    ' The file is attached only when it exists on disk; otherwise the message goes
                    ' out without a file, plus a note when generation reported an error.
                    If pdf IsNot Nothing AndAlso File.Exists(pdf.DocumentPath) Then
                        msg &= Environment.NewLine & "جاري إرسال تقرير PDF..."
                        Return SilaProcessResult.CreateSuccess(msg, "", saveResult.LineCount, "inventory_count_saved", pdf.DocumentPath, pdf.DocumentCaption, pdf.DocumentFileName, "application/pdf")
                    End If

                    If pdfError <> "" Then
                        msg &= Environment.NewLine & "تم حفظ الجرد، لكن تعذر توليد PDF."
                    End If

                    Return SilaProcessResult.CreateSuccess(msg, "", saveResult.LineCount, "inventory_count_saved", "", "", "", "application/pdf")

                Catch ex As Exception
                    SilaAiSessionStore.RemovePendingPlan(sessionId)
                    Return SilaProcessResult.CreateFailure("تعذر حفظ الجرد. لم يتم حفظ أي حركة.", ex.Message)
                End Try

            Case Else
                Return SilaProcessResult.CreateFailure("أمر الجرد غير معروف.", "")
        End Select
    End Function

    ''' <summary>
    ''' Prefix test that covers every pending type constant; null input becomes an empty string and
    ''' returns False.
    ''' </summary>
    Public Shared Function IsInventoryCountPendingType(entityType As String) As Boolean
        Return (entityType & "").Trim().ToLowerInvariant().StartsWith("inventory_count_", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Applies an option chosen from an inline picker. The step comes from the session's
    ''' PendingEntityType, not from the entityType argument, and entityId is the chosen sheet, store
    ''' or item id. At any other stage the draft is left unchanged and simply continued.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long,
                                            pending As SilaPendingPlanSession,
                                            entityType As String,
                                            entityId As Integer,
                                            logContext As SilaAiLogContext) As SilaProcessResult
        If pending Is Nothing Then
            Return SilaProcessResult.CreateFailure("انتهت جلسة الاختيار.", "")
        End If

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الجرد.", "")
        End If

        Select Case (pending.PendingEntityType & "").Trim().ToLowerInvariant()
            Case PendingSheet
                ' The sheet is looked up again in the list returned by LoadInventorySheets, so an
                ' id that list does not contain is refused.
                Dim row = LoadInventorySheetById(entityId, logContext)
                If row Is Nothing Then Return SilaProcessResult.CreateFailure("دفتر الجرد المختار غير متاح.", "")
                ApplySheet(draft, row)

            Case PendingStore
                Dim store = SilaStoreResolver.LookupById(entityId, logContext)
                If store Is Nothing Then Return SilaProcessResult.CreateFailure("المخزن المختار غير متاح.", "")
                draft.StoreId = store.Id.GetValueOrDefault()
                draft.StoreName = If(store.Name, "")
                draft.StoreText = draft.StoreName

            Case PendingItem
                ' MissingLineIndex was set by ContinueDraft when it asked about this line; it is
                ' range-checked before use.
                Dim index = draft.MissingLineIndex
                If index < 0 OrElse index >= draft.Lines.Count Then
                    Return SilaProcessResult.CreateFailure("سطر الجرد المختار غير متاح.", "")
                End If
                Dim item = SilaItemResolver.LookupById(entityId)
                If item Is Nothing Then Return SilaProcessResult.CreateFailure("الصنف المختار غير متاح.", "")
                ApplyItemToLine(draft.Lines(index), item)
                ' Book state needs both an item and a store; without a store it is loaded later by
                ' ContinueDraft.
                If draft.StoreId > 0 Then LoadItemBookState(draft.Lines(index), draft.StoreId, logContext)
        End Select

        ' The old session is removed before ContinueDraft saves the next one under the same
        ' session id.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Return ContinueDraft(chatId, draft, logContext)
    End Function

    ''' <summary>
    ''' Treats a text message as the answer to whatever step the chat's latest inventory draft waits
    ''' for. Returns False when there is no such draft, or when the draft was dropped so the text
    ''' can be handled as a new request.
    ''' </summary>
    Private Shared Function TryContinuePendingDraft(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        Dim pending As SilaPendingPlanSession = Nothing
        Dim dbErr As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, dbErr) OrElse pending Is Nothing Then Return False
        If Not IsInventoryCountPendingType(pending.PendingEntityType) Then Return False

        Dim pendingType = (pending.PendingEntityType & "").Trim().ToLowerInvariant()
        Dim text = (userText & "").Trim()
        ' The draft is removed, not kept, so a message carrying another intent ends the count
        ' conversation for good.
        If ShouldBypassPendingInventoryDraft(pendingType, text) Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return False
        End If

        Dim draft = DeserializeDraft(pending.PendingPlanJson)
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر استرجاع مسودة الجرد.", "")
            Return True
        End If

        ' A sheet can only be chosen from the picker, and the confirm stage was bypassed above;
        ' typed text at the sheet stage changes nothing, and ContinueDraft shows the picker again.
        Select Case pendingType
            Case PendingQuantity
                Dim lineIndex = draft.MissingLineIndex
                Dim qty = 0D
                ' An unreadable quantity returns the same pending session without removing or
                ' re-saving it, so the question stays open. Negative numbers parse here and are
                ' rejected later by ValidateDraftForSave.
                If Not TryParseDecimalValue(text, qty) Then
                    result = SilaProcessResult.CreateNeedUserPick("اكتب الكمية الفعلية رقماً واضحاً.", Nothing, pending)
                    Return True
                End If
                If lineIndex >= 0 AndAlso lineIndex < draft.Lines.Count Then
                    ' Book state is reloaded so that DifferenceQty reflects the new quantity;
                    ' ContinueDraft reloads it again for every line anyway.
                    draft.Lines(lineIndex).PhysicalQty = qty
                    If draft.StoreId > 0 AndAlso draft.Lines(lineIndex).ItemId > 0 Then
                        LoadItemBookState(draft.Lines(lineIndex), draft.StoreId, logContext)
                    End If
                End If

            Case PendingStore
                ' Only the text is stored; StoreId stays 0, so ContinueDraft resolves this text
                ' and shows suggestions if it still does not match.
                draft.StoreText = text

            Case PendingItem
                Dim lineIndex = draft.MissingLineIndex
                If lineIndex >= 0 AndAlso lineIndex < draft.Lines.Count Then
                    draft.Lines(lineIndex).ItemText = CleanItemText(text)
                    ' Clearing the id, name and code makes ContinueDraft resolve the new text
                    ' instead of keeping the earlier item.
                    draft.Lines(lineIndex).ItemId = 0
                    draft.Lines(lineIndex).ItemName = ""
                    draft.Lines(lineIndex).ItemNo = ""
                End If

            Case PendingItemsList, PendingEdit
                ' Both stages replace all lines with the newly typed list.
                draft.Lines.Clear()
                AddTextLinesToDraft(draft, text, logContext)
        End Select

        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Central step machine. It checks sheet, store and the presence of lines, then each line's
    ''' item and physical quantity, and at the first missing piece saves the draft with the matching
    ''' pending type and returns a question, with a picker when there are options. Book quantities
    ''' are reloaded for every line on every pass. Only a complete draft that differs from the books
    ''' and passes validation reaches the confirm stage.
    ''' </summary>
    Private Shared Function ContinueDraft(chatId As Long, draft As VelratoInventoryCountDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر تجهيز مسودة الجرد.", "")

        If draft.SessionId = "" Then draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        draft.ChatId = chatId

        If draft.SheetId <= 0 Then
            Dim sheets = LoadInventorySheets(logContext)
            ' The sheet list has already passed SilaPermissionService.FilterSheetRows, so zero
            ' rows here means there is no sheet left to offer.
            If sheets.Rows.Count = 0 Then
                Return SilaProcessResult.CreateFailure("لا يوجد دفتر تسويات جردية متاح للمستخدم الحالي.", "")
            End If
            ' A single sheet is applied without asking; ApplySheet may also fill the store and
            ' cost center from that sheet's defaults.
            If sheets.Rows.Count = 1 Then
                ApplySheet(draft, sheets.Rows(0))
            Else
                Dim options = BuildSheetOptions(sheets)
                Dim pending = SaveDraftSession(chatId, draft, PendingSheet, options)
                Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, PendingSheet, options, logContext)
                Return SilaProcessResult.CreateNeedUserPick("اختر دفتر التسويات الجردية:", keyboard, pending)
            End If
        End If

        If draft.StoreId <= 0 Then
            ' Store text given by the user takes priority over listing all stores; unmatched text
            ' shows the resolver's suggestions, or an empty list when the resolver returned
            ' nothing.
            If Not String.IsNullOrWhiteSpace(draft.StoreText) Then
                Dim resolution = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = draft.StoreText}, logContext)
                If resolution IsNot Nothing AndAlso resolution.IsResolved Then
                    draft.StoreId = resolution.ResolvedEntity.Id.GetValueOrDefault()
                    draft.StoreName = If(resolution.ResolvedEntity.Name, "")
                Else
                    Dim options = ConvertOptions(If(resolution Is Nothing, Nothing, resolution.Suggestions), PendingStore)
                    Dim pending = SaveDraftSession(chatId, draft, PendingStore, options)
                    Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, PendingStore, options, logContext)
                    Return SilaProcessResult.CreateNeedUserPick("اختر مخزن الجرد:", keyboard, pending)
                End If
            Else
                Dim stores = LoadStores(logContext)
                ' Exactly one store after filtering is taken automatically; any other count leads
                ' to a picker built from the returned rows.
                If stores.Rows.Count = 1 Then
                    draft.StoreId = SafeRowInt(stores.Rows(0), "StoreID")
                    draft.StoreName = SafeRowString(stores.Rows(0), "StoreName")
                    draft.StoreText = draft.StoreName
                Else
                    Dim options = BuildStoreOptions(stores)
                    Dim pending = SaveDraftSession(chatId, draft, PendingStore, options)
                    Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, PendingStore, options, logContext)
                    Return SilaProcessResult.CreateNeedUserPick("اختر مخزن الجرد:", keyboard, pending)
                End If
            End If
        End If

        If draft.Lines Is Nothing OrElse draft.Lines.Count = 0 Then
            Dim pending = SaveDraftSession(chatId, draft, PendingItemsList, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("أرسل الأصناف والكمية الفعلية للجرد، مثال:" & Environment.NewLine &
                                                        "حقيبة 7" & Environment.NewLine &
                                                        "Epson 3" & Environment.NewLine &
                                                        "أو أرسل صورة/PDF/Excel يحتوي الأصناف والكميات.", Nothing, pending)
        End If

        ' Lines are checked in order and the method returns at the first problem, so the user
        ' answers one line at a time; LineIndex is renumbered on every pass.
        For i = 0 To draft.Lines.Count - 1
            Dim line = draft.Lines(i)
            If line Is Nothing Then Continue For
            line.LineIndex = i

            If line.ItemId <= 0 Then
                ' ResolveLineItem leaves the resolver's suggestions in CandidateJson, which
                ' BuildItemOptions turns back into picker options.
                If Not ResolveLineItem(line, draft.StoreId, logContext) Then
                    draft.MissingLineIndex = i
                    Dim options = BuildItemOptions(line)
                    Dim pending = SaveDraftSession(chatId, draft, PendingItem, options)
                    Dim keyboard = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, PendingItem, options, logContext)
                    Return SilaProcessResult.CreateNeedUserPick("لم أجد الصنف:" & Environment.NewLine & "«" & line.ItemText & "»" & Environment.NewLine & "اكتب اسم الصنف الصحيح أو اختر من الاقتراحات.", keyboard, pending)
                End If
            End If

            If Not line.PhysicalQty.HasValue Then
                ' MissingLineIndex tells TryContinuePendingDraft which line the next typed number
                ' belongs to.
                draft.MissingLineIndex = i
                Dim pending = SaveDraftSession(chatId, draft, PendingQuantity, Nothing)
                Return SilaProcessResult.CreateNeedUserPick("أدخل الكمية الفعلية للجرد للصنف:" & Environment.NewLine & FormatItemLabel(line), Nothing, pending)
            End If

            ' Runs even for lines ResolveLineItem just loaded, so BookQty is current when
            ' confirmation is shown; SaveDraft later compares its own figure against this stored
            ' BookQty.
            LoadItemBookState(line, draft.StoreId, logContext)
        Next

        ' A count that matches the books is kept at the edit stage so the user can send new
        ' quantities; the reply is a success with no file.
        If Not HasAnyDifference(draft) Then
            SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Return SilaProcessResult.CreateSuccess("لا توجد فروقات جرد تحتاج حفظاً. الكمية الفعلية مطابقة للكمية الدفترية.", "", 0, "", "", "", "", "application/pdf")
        End If

        Dim message = ""
        If Not ValidateDraftForSave(draft, message) Then
            SaveDraftSession(chatId, draft, PendingEdit, Nothing)
            Return SilaProcessResult.CreateFailure(message, "")
        End If

        ' The confirm session uses the draft's session id, which is also embedded in each button's
        ' callback data.
        Dim confirmation = SaveDraftSession(chatId, draft, PendingConfirm, Nothing)
        Return SilaProcessResult.CreateNeedUserPick(BuildConfirmationMessage(draft), BuildConfirmationKeyboard(confirmation.SessionId, logContext), confirmation)
    End Function

    ''' <summary>
    ''' The store phrase is extracted first and then removed from the text, so its words are not
    ''' parsed as an item line; the rest becomes lines through AddTextLinesToDraft.
    ''' </summary>
    Private Shared Function BuildDraftFromText(chatId As Long, text As String, logContext As SilaAiLogContext) As VelratoInventoryCountDraft
        Dim draft As New VelratoInventoryCountDraft With {.ChatId = chatId}
        draft.OriginalText = text & ""
        draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim raw = (text & "").Trim()
        draft.StoreText = ExtractStoreText(raw)
        If draft.StoreText <> "" Then raw = RemoveStorePhrase(raw)
        AddTextLinesToDraft(draft, raw, logContext)
        Return draft
    End Function

    ''' <summary>
    ''' Copies structured items from the extractor into draft lines, using Description when ItemText
    ''' is blank and skipping items with neither. A quantity is kept when the caller trusts it, when
    ''' the source line holds any digit, or when it is not exactly 1; otherwise PhysicalQty stays
    ''' empty and ContinueDraft asks for it. For typed input, a source line "Mouse" extracted with
    ''' Quantity 1 gets no quantity, while "Mouse 1" keeps 1.
    ''' </summary>
    Private Shared Sub AddExtractedItemsToDraft(draft As VelratoInventoryCountDraft, extracted As VelratoInvoiceItemInputExtractionResult, logContext As SilaAiLogContext, trustStructuredQuantity As Boolean)
        If draft Is Nothing OrElse extracted Is Nothing OrElse extracted.StructuredItems Is Nothing Then Return

        For Each item In extracted.StructuredItems
            If item Is Nothing Then Continue For
            Dim itemText = (item.ItemText & "").Trim()
            If itemText = "" Then itemText = (item.Description & "").Trim()
            If itemText = "" Then Continue For

            Dim line As New VelratoInventoryCountLineDraft
            line.LineIndex = draft.Lines.Count
            line.RawText = If(item.SourceLine, itemText)
            line.ItemText = CleanItemText(itemText)
            line.Note = If(item.Note, "")
            If trustStructuredQuantity OrElse HasQuantityEvidence(item.SourceLine) OrElse item.Quantity <> 1D Then
                line.PhysicalQty = item.Quantity
            End If
            draft.Lines.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' Splits free text into one candidate line per row. Intent words and the store phrase are
    ''' removed from the whole body first, and Arabic semicolons and commas act as line breaks, so
    ''' "حقيبة 7، Mouse 10" gives two lines. Noise lines and lines whose item text ends up empty are
    ''' skipped.
    ''' </summary>
    Private Shared Sub AddTextLinesToDraft(draft As VelratoInventoryCountDraft, text As String, logContext As SilaAiLogContext)
        If draft Is Nothing Then Return
        Dim body = (text & "").Trim()
        If body = "" Then Return
        body = RemoveInventoryIntentWords(body)
        body = RemoveStorePhrase(body)

        Dim normalized = body.Replace("؛", Environment.NewLine).Replace("،", Environment.NewLine)
        Dim rawLines = normalized.Split(New String() {Environment.NewLine, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        For Each rawLine In rawLines
            Dim trimmed = (rawLine & "").Trim()
            If trimmed = "" Then Continue For
            If IsNoiseInventoryLine(trimmed) Then Continue For
            Dim line = ParseInventoryLine(trimmed)
            If line IsNot Nothing AndAlso line.ItemText <> "" Then
                line.LineIndex = draft.Lines.Count
                draft.Lines.Add(line)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tries four layouts in a fixed order and returns at the first match. A line with no
    ''' recognised number still returns its text as ItemText with PhysicalQty unset, so
    ''' ContinueDraft will ask for the quantity.
    ''' </summary>
    Private Shared Function ParseInventoryLine(rawLine As String) As VelratoInventoryCountLineDraft
        Dim text = VelratoCanonicalTerms.NormalizeDigitsToWestern((rawLine & "").Trim())
        ' Strips list numbering such as "1- ", "2) " or "3. ". The lookahead keeps decimals
        ' intact: "1.5 Mouse" is not stripped and later parses as quantity 1.5.
        text = Regex.Replace(text, "^\s*\d+\s*(?:\.(?!\d)|[\-\)])\s*", "").Trim()
        text = RemoveInventoryIntentWords(text)
        text = Regex.Replace(text, "\s+", " ").Trim()
        If text = "" Then Return Nothing

        Dim line As New VelratoInventoryCountLineDraft With {.RawText = rawLine}

        ' Quantity first, then a separator: "3 x Mouse" or "3*Mouse" gives quantity 3 and item
        ' Mouse.
        Dim m = Regex.Match(text, "^(?<qty>-?\d+(?:[\.,]\d+)?)\s*(?:x|X|\*|×|/)\s*(?<item>.+)$", RegexOptions.IgnoreCase)
        If m.Success Then
            line.ItemText = CleanItemText(m.Groups("item").Value)
            line.PhysicalQty = ParseDecimalInvariant(m.Groups("qty").Value)
            Return line
        End If

        ' Item followed by a quantity keyword, as in "Mouse qty 4"; the pattern ends at a word
        ' boundary, so text after the number does not stop the match.
        m = Regex.Match(text, "^(?<item>.+?)\s*(?:كمية|الكميه|الكمية|كميه|عدد|جرده|جردها|رصيده|رصيدها|qty|q)\s*(?<qty>-?\d+(?:[\.,]\d+)?)\b", RegexOptions.IgnoreCase)
        If m.Success Then
            line.ItemText = CleanItemText(m.Groups("item").Value)
            line.PhysicalQty = ParseDecimalInvariant(m.Groups("qty").Value)
            Return line
        End If

        ' Item, separator and quantity at the end: "Mouse x 10" or "Mouse/10".
        m = Regex.Match(text, "^(?<item>.+?)\s*(?:x|X|\*|×|/)\s*(?<qty>-?\d+(?:[\.,]\d+)?)$", RegexOptions.IgnoreCase)
        If m.Success Then
            line.ItemText = CleanItemText(m.Groups("item").Value)
            line.PhysicalQty = ParseDecimalInvariant(m.Groups("qty").Value)
            Return line
        End If

        ' Item followed by a number. The lazy item group leaves only the final number as quantity:
        ' "Epson L3110 2" gives item "Epson L3110" and quantity 2.
        m = Regex.Match(text, "^(?<item>.+?)\s+(?<qty>-?\d+(?:[\.,]\d+)?)$", RegexOptions.IgnoreCase)
        If m.Success Then
            line.ItemText = CleanItemText(m.Groups("item").Value)
            line.PhysicalQty = ParseDecimalInvariant(m.Groups("qty").Value)
            Return line
        End If

        line.ItemText = CleanItemText(text)
        Return line
    End Function

    ''' <summary>
    ''' Resolves ItemText to an item. On success it fills the line and, when a store is known, its
    ''' book state. On failure it keeps the suggestions as JSON on the line, so they survive the
    ''' draft's serialization into the session.
    ''' </summary>
    Private Shared Function ResolveLineItem(line As VelratoInventoryCountLineDraft, storeId As Integer, logContext As SilaAiLogContext) As Boolean
        If line Is Nothing Then Return False
        Dim resolution = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = line.ItemText}, logContext)
        If resolution IsNot Nothing AndAlso resolution.IsResolved Then
            ApplyItemToLine(line, resolution.ResolvedEntity)
            If storeId > 0 Then LoadItemBookState(line, storeId, logContext)
            Return True
        End If
        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing Then
            line.CandidateJson = JsonConvert.SerializeObject(ConvertOptions(resolution.Suggestions, PendingItem))
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies id, name and code from the resolved reference and clears any stored suggestions; the
    ''' typed ItemText is kept unless it was empty.
    ''' </summary>
    Private Shared Sub ApplyItemToLine(line As VelratoInventoryCountLineDraft, itemRef As VelratoEntityRef)
        If line Is Nothing OrElse itemRef Is Nothing Then Return
        line.ItemId = itemRef.Id.GetValueOrDefault()
        line.ItemName = If(itemRef.Name, "")
        line.ItemNo = If(itemRef.Code, "")
        line.CandidateJson = ""
        If line.ItemText = "" Then line.ItemText = line.ItemName
    End Sub

    ''' <summary>
    ''' Reads the item's cost and default unit, then derives book quantity, difference and
    ''' difference value in that unit. Nothing happens without a positive item and store id. It
    ''' opens its own connection outside any transaction.
    ''' </summary>
    Private Shared Sub LoadItemBookState(line As VelratoInventoryCountLineDraft, storeId As Integer, logContext As SilaAiLogContext)
        If line Is Nothing OrElse line.ItemId <= 0 OrElse storeId <= 0 Then Return

        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        Using con As New SqlConnection(connectionString)
            con.Open()

            ' Only the unit flagged UnitDefult=1 is joined; with no such unit UnitID reads 0 and
            ' UnitKmia 1, and a stored UnitKmia of 0 also reads as 1.
            Dim sql = "SELECT TOP 1
  i.ItemID,
  i.ItemName,
  ISNULL(i.ItemNo,N'') AS ItemNo,
  ISNULL(i.ItemCost,0) AS ItemCost,
  ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
  ISNULL(u.UnitID,0) AS UnitID,
  ISNULL(u.UnitName,N'') AS UnitName,
  ISNULL(NULLIF(u.UnitKmia,0),1) AS UnitKmia
FROM TblItem i WITH (NOLOCK)
LEFT JOIN TblUnity u WITH (NOLOCK) ON u.ItemID=i.ItemID AND ISNULL(u.UnitDefult,0)=1
WHERE ISNULL(i.Del,0)<>1 AND i.ItemID=@item_id"
            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = line.ItemId})
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        line.ItemName = SafeReaderString(rd, "ItemName")
                        line.ItemNo = SafeReaderString(rd, "ItemNo")
                        line.BaseUnitCost = SafeReaderDecimal(rd, "ItemCost")
                        line.ItemHasSlahia = SafeReaderInt(rd, "ItemHasSlahia") = 1
                        line.UnitID = SafeReaderInt(rd, "UnitID")
                        line.UnitName = SafeReaderString(rd, "UnitName")
                        line.UnitKmia = SafeReaderDecimal(rd, "UnitKmia")
                        If line.UnitKmia <= 0D Then line.UnitKmia = 1D
                        ' UnitCost is the base cost scaled to the default unit: ItemCost 2.5 with
                        ' UnitKmia 12 gives 30.
                        line.UnitCost = Math.Round(line.BaseUnitCost * line.UnitKmia, 3)
                    End If
                End Using
            End Using

            ' The balance is in base units and is converted to the unit: 30 base units with
            ' UnitKmia 12 give BookQty 2.5.
            Dim bookQtyBase = CalculateItemStoreBalance(con, Nothing, line.ItemId, storeId)
            line.BookQty = Math.Round(bookQtyBase / If(line.UnitKmia <= 0D, 1D, line.UnitKmia), 3)
            If line.PhysicalQty.HasValue Then
                ' Continuing the example, a physical count of 2 gives DifferenceQty -0.5, the
                ' shortage label, and DifferenceValue 0.5 × 30 = 15. DifferenceValue uses the
                ' absolute quantity, so only DifferenceQty carries the direction.
                Dim diffQty = Math.Round(line.PhysicalQty.Value - line.BookQty, 3)
                line.DifferenceQty = diffQty
                If diffQty < 0D Then
                    line.DifferenceType = "عجز"
                ElseIf diffQty > 0D Then
                    line.DifferenceType = "زيادة"
                Else
                    line.DifferenceType = "لا فرق"
                End If
                line.DifferenceValue = Math.Round(Math.Abs(diffQty) * line.UnitCost, 3)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the confirmed draft in one serializable transaction: rechecks each line's balance,
    ''' allocates FatoraID and DocumentNo, inserts the TblFatora header and one TblFatoraHaraka row
    ''' per differing line, optionally the Qaid entry, then rebuilds item and store balances. Any
    ''' exception rolls everything back and is rethrown. Account balances for the Qaid are updated
    ''' only after the commit.
    ''' </summary>
    Private Shared Function SaveDraft(draft As VelratoInventoryCountDraft, logContext As SilaAiLogContext) As VelratoInventoryCountSaveResult
        Dim session As SilaTelegramAuthSession = Nothing
        ' A logged-in session with a positive UserNo is required because the user number is
        ' written into the saved header rows.
        If Not SilaPermissionService.TryGetCurrentSession(session, logContext) OrElse session Is Nothing OrElse session.UserNo <= 0 Then
            Throw New Exception("يجب تسجيل الدخول قبل حفظ الجرد.")
        End If

        Dim result As New VelratoInventoryCountSaveResult
        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        Using con As New SqlConnection(connectionString)
            con.Open()
            ' Serializable isolation, together with the UPDLOCK and HOLDLOCK read below, keeps the
            ' balances read here from being changed by other transactions before the commit.
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    For Each line In draft.Lines
                        If line Is Nothing Then Continue For
                        ' The balance is recomputed from movements inside the transaction rather
                        ' than taken from the draft.
                        Dim bookBase = CalculateItemStoreBalance(con, tx, line.ItemId, draft.StoreId)
                        Dim recordedBase As Decimal = 0D

                        Using readItem As New SqlCommand("SELECT ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND StoreID=@store_id),0)", con, tx)
                            readItem.Parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = line.ItemId})
                            readItem.Parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = draft.StoreId})
                            Dim recorded = readItem.ExecuteScalar()
                            If recorded IsNot Nothing AndAlso recorded IsNot DBNull.Value Then
                                recordedBase = Convert.ToDecimal(recorded, CultureInfo.InvariantCulture)
                            End If
                        End Using

                        ' The cached TblStoreItem.StoreMelsavel must equal the sum of movements
                        ' within 0.0001. If they disagree, the whole save is refused rather than
                        ' posting an adjustment on top of an inconsistent balance.
                        If Math.Abs(recordedBase - bookBase) > 0.0001D Then
                            Throw New Exception("رصيد الصنف " & FormatItemLabel(line) & " لا يطابق سجل الحركات.")
                        End If
                        ' The draft's BookQty was computed when the count was prepared; if
                        ' movements since then changed the balance in the chosen unit, the save is
                        ' refused and the user has to start again.
                        If Math.Abs(Math.Round(bookBase / If(line.UnitKmia <= 0D, 1D, line.UnitKmia), 3) - line.BookQty) > 0.0001D Then
                            Throw New Exception("تغير رصيد الصنف " & FormatItemLabel(line) & " بعد إعداد الجرد. أعد إنشاء الطلب.")
                        End If

                        ' Line figures are recalculated from the in-transaction balance;
                        ' DifferenceQty takes the opposite sign of the calculator's
                        ' DifferenceBaseQuantity, divided by its UnitFactor.
                        Dim calc = VelratoInventoryCountCalculator.Calculate(bookBase, line.PhysicalQty.GetValueOrDefault(), line.UnitKmia, line.BaseUnitCost)
                        line.BookQty = Math.Round(bookBase / calc.UnitFactor, 3)
                        line.DifferenceQty = Math.Round(-calc.DifferenceBaseQuantity / calc.UnitFactor, 3)
                        line.DifferenceType = calc.StatusName
                        line.UnitCost = calc.SelectedUnitCost
                        line.DifferenceValue = calc.AdjustmentValue
                    Next

                    ' The numbering table name comes from the sheet's TblNoName and must pass both
                    ' the name pattern and IsSafeFatoraNoTable before it is placed into SQL.
                    Dim fatoraNoTable = SafeSqlTableName(draft.SheetTblNoName)
                    If Not IsSafeFatoraNoTable(fatoraNoTable, con, tx) Then
                        Throw New Exception("جدول أرقام الجرد غير صالح.")
                    End If

                    ' Inserting a row into the numbering table returns the new FatoraID through
                    ' its output column; the header and every line reuse this id.
                    result.FatoraID = CInt(InsertRow(con, tx, fatoraNoTable, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"SaveUser", session.UserNo}
                    }, "FatoraID"))

                    result.DocumentType = draft.SheetId
                    result.DocumentNo = GetNextDocumentNo(con, tx, draft.SheetId, result.FatoraID)
                    If result.DocumentNo = "" Then result.DocumentNo = result.FatoraID.ToString(CultureInfo.InvariantCulture)

                    Dim currId = GetDefaultCurrencyId()
                    ' The header total adds shortage and surplus values, both positive, so a
                    ' shortage of 15 and a surplus of 10 give 25.
                    Dim totalDiffValue = TotalDifferenceValue(draft)
                    Dim now = DateTime.Now
                    ' QaidID starts at 0 and is set by InsertInventoryQaid once the entry exists;
                    ' any key the target table lacks is dropped by InsertRow.
                    Dim master = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"FatoraID", result.FatoraID},
                        {"QaidID", 0},
                        {"DocumentType", draft.SheetId},
                        {"DocumentNo", result.DocumentNo},
                        {"DocumentDate", now.Date},
                        {"TreeID", 0},
                        {"TreeCostID", draft.CostCenterId},
                        {"CurrFatoraTotal", totalDiffValue},
                        {"CurrFatoraAlkhasm", 0D},
                        {"CurrFatoraAlsafy", totalDiffValue},
                        {"FatoraTotal", totalDiffValue},
                        {"FatoraAlkhasm", 0D},
                        {"FatoraAlsafy", totalDiffValue},
                        {"DocumentWait", 0},
                        {"StoreID", draft.StoreId},
                        {"FromStoreID", 0},
                        {"ToStoreID", 0},
                        {"SaveUser", session.UserNo},
                        {"SaveDate", now.Date},
                        {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"CurrID", currId},
                        {"CurrSarf", 1D},
                        {"ShippingComID", 0},
                        {"GarmetraAmalID", 0},
                        {"TreeID_Mandob", 0},
                        {"MandobSarNisba", 0D},
                        {"FatoraSarType", 0},
                        {"FatoraType", 0},
                        {"FatoraNote", "جرد مخزون عبر Telegram"},
                        {"Del", 0}
                    }
                    InsertRow(con, tx, "TblFatora", master, "")

                    For Each line In draft.Lines
                        ' Lines whose difference is within 0.0001 of zero are not written and do
                        ' not count toward LineCount or the totals.
                        If line Is Nothing OrElse Math.Abs(line.DifferenceQty) <= 0.0001D Then Continue For
                        InsertInventoryLine(con, tx, draft, result, line, currId)
                        result.LineCount += 1
                        If line.DifferenceQty < 0D Then
                            result.TotalShortageValue += line.DifferenceValue
                        ElseIf line.DifferenceQty > 0D Then
                            result.TotalSurplusValue += line.DifferenceValue
                        End If
                    Next

                    ' Even when a Qaid is required, a zero total value produces only a warning
                    ' instead of an entry.
                    If ShouldCreateInventoryQaid(con, tx, draft, logContext) Then
                        If TotalDifferenceValue(draft) <= 0D Then
                            result.AccountBalanceWarning = "لم يتم إنشاء قيد مالي للجرد لأن قيمة فرق الجرد صفر."
                        Else
                            result.QaidID = InsertInventoryQaid(con, tx, draft, result, session.UserNo, now, currId, logContext)
                        End If
                    End If

                    ' Each distinct item in the draft has its balances rebuilt, including items
                    ' whose count matched the books; this runs after the new lines are inserted so
                    ' the sums include them.
                    For Each itemId In DistinctItemIds(draft)
                        UpdateItemBalances(con, tx, itemId, draft.StoreId, logContext)
                    Next

                    tx.Commit()
                Catch
                    ' A failed rollback is ignored so that the original exception is the one
                    ' rethrown.
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        ' Runs after the connection is closed; its failure only becomes a warning on the result
        ' and never undoes the save.
        UpdateInventoryQaidBalanceAfterCommit(result, draft, logContext)

        Return result
    End Function

    ''' <summary>
    ''' Writes one movement row. A surplus goes into KmiaShra and a shortage into KmiaPay, both in
    ''' base units, which is what CalculateItemStoreBalance sums. Example: a book balance of 30 base
    ''' units counted as 2 units of 12 gives DifferenceQty -0.5, diffBase 6 in KmiaPay, and a new
    ''' balance of 30 - 6 = 24, equal to the count.
    ''' </summary>
    Private Shared Sub InsertInventoryLine(con As SqlConnection, tx As SqlTransaction, draft As VelratoInventoryCountDraft, saveResult As VelratoInventoryCountSaveResult, line As VelratoInventoryCountLineDraft, currId As Integer)
        Dim unitKmia = If(line.UnitKmia <= 0D, 1D, line.UnitKmia)
        ' KmiaJard stores the full counted quantity in base units, while Kmia and FatoraKmia hold
        ' only the absolute difference, in base and in chosen units.
        Dim physicalBase = Math.Round(line.PhysicalQty.GetValueOrDefault() * unitKmia, 3)
        Dim diffBase = Math.Round(Math.Abs(line.DifferenceQty) * unitKmia, 3)
        Dim isIncrease = line.DifferenceQty > 0D
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", saveResult.FatoraID},
            {"DocumentType", draft.SheetId},
            {"TreeCostID", draft.CostCenterId},
            {"ItemID", line.ItemId},
            {"ItemName", If(line.ItemName, line.ItemText)},
            {"UnitID", line.UnitID},
            {"UnitKmia", unitKmia},
            {"FatoraKmia", Math.Abs(line.DifferenceQty)},
            {"Kmia", diffBase},
            {"KmiaJard", physicalBase},
            {"KmiaShra", If(isIncrease, diffBase, 0D)},
            {"KmiaPay", If(isIncrease, 0D, diffBase)},
            {"CurrSar", line.UnitCost},
            {"Sar", line.UnitCost},
            {"Sum", line.DifferenceValue},
            {"ItemCost", line.BaseUnitCost},
            {"Note", line.DifferenceType},
            {"RecNote", If(line.Note, "")},
            {"CurrID", currId},
            {"CurrSarf", 1D},
            {"StoreID", draft.StoreId},
            {"HideRow", 0},
            {"IsEntajRow", 0},
            {"JardCalcVersion", 2},
            {"JardSourceLineID", 0}
        }
        InsertRow(con, tx, "TblFatoraHaraka", values, "")
    End Sub

    ''' <summary>
    ''' An entry is made only when the sheet does not set StopFatoraQaid and the program setting
    ''' TreeJardType equals 1; an unreadable setting falls back to 0, which means no entry.
    ''' </summary>
    Private Shared Function ShouldCreateInventoryQaid(con As SqlConnection, tx As SqlTransaction, draft As VelratoInventoryCountDraft, logContext As SilaAiLogContext) As Boolean
        If draft Is Nothing Then Return False
        If draft.StopFatoraQaid Then Return False
        Dim jardType = LoadProgramSettingInt(con, tx, "TreeJardType", 0)
        If jardType <> 1 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Builds the entry header in TblQaidNo and two rows per valued line, then links the header to
    ''' the TblFatora row. Both accounts must resolve to positive ids, otherwise it throws and the
    ''' whole save rolls back.
    ''' </summary>
    Private Shared Function InsertInventoryQaid(con As SqlConnection, tx As SqlTransaction, draft As VelratoInventoryCountDraft, saveResult As VelratoInventoryCountSaveResult, userId As Integer, nowValue As DateTime, currId As Integer, logContext As SilaAiLogContext) As Integer
        Dim adjustmentAccountId = ResolveAdjustmentAccountId(con, tx, draft)
        If adjustmentAccountId <= 0 Then
            Throw New Exception("حساب عجز وفائض المخزون غير مضبوط في إعدادات الدفتر أو دليل الحسابات.")
        End If

        Dim storeAccountId = LoadStoreTreeId(con, tx, draft.StoreId)
        If storeAccountId <= 0 Then
            Throw New Exception("حساب المخزن غير مضبوط في بطاقة المخزن.")
        End If

        ' Existing entry rows for this document id and type are deleted first, so no earlier entry
        ' stays attached to the document.
        ExecuteNonQuery(con, tx, "DELETE FROM TblQaid WHERE DocumentID=@document_id AND DocumentType=@document_type",
                        New SqlParameter("@document_id", SqlDbType.Int) With {.Value = saveResult.FatoraID},
                        New SqlParameter("@document_type", SqlDbType.Int) With {.Value = draft.SheetId})
        ExecuteNonQuery(con, tx, "DELETE FROM TblQaidNo WHERE DocumentID=@document_id AND DocumentType=@document_type",
                        New SqlParameter("@document_id", SqlDbType.Int) With {.Value = saveResult.FatoraID},
                        New SqlParameter("@document_type", SqlDbType.Int) With {.Value = draft.SheetId})

        Dim sheetName = If(String.IsNullOrWhiteSpace(draft.SheetName), "تسوية جردية", draft.SheetName)
        Dim qaidNote = sheetName & " رقم: " & saveResult.FatoraID.ToString(CultureInfo.InvariantCulture)
        Dim qaidHead = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentNo", saveResult.DocumentNo & ""},
            {"DocumentType", draft.SheetId},
            {"DocumentID", saveResult.FatoraID},
            {"DocumentDate", nowValue.Date},
            {"QaidDate", nowValue.Date},
            {"QaidNote", qaidNote},
            {"SaveDate", nowValue.Date},
            {"SaveTime", nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
            {"SaveUser", userId},
            {"DocumentWait", 0},
            {"Del", 0},
            {"QaidDon", 0}
        }
        Dim qaidId = CInt(InsertRow(con, tx, "TblQaidNo", qaidHead, "QaidID"))
        Dim totalMa = 0D
        Dim totalDa = 0D

        For Each line In draft.Lines
            ' Lines with no quantity difference or no positive value add no rows.
            If line Is Nothing OrElse Math.Abs(line.DifferenceQty) <= 0.0001D OrElse line.DifferenceValue <= 0D Then Continue For

            Dim lineNote = line.DifferenceType
            If Not String.IsNullOrWhiteSpace(line.ItemName) Then
                lineNote &= " - " & line.ItemName
            End If

            ' For a shortage the adjustment account gets the amount in ma and the store account in
            ' da; a surplus swaps the two accounts. With a shortage of 15 and a surplus of 10,
            ' both totals come to 25.
            If line.DifferenceQty < 0D Then
                InsertInventoryQaidRow(con, tx, qaidId, draft.SheetId, saveResult.FatoraID, adjustmentAccountId, draft.CostCenterId, line.DifferenceValue, 0D, currId, lineNote)
                InsertInventoryQaidRow(con, tx, qaidId, draft.SheetId, saveResult.FatoraID, storeAccountId, draft.CostCenterId, 0D, line.DifferenceValue, currId, lineNote)
                totalMa += line.DifferenceValue
                totalDa += line.DifferenceValue
            ElseIf line.DifferenceQty > 0D Then
                InsertInventoryQaidRow(con, tx, qaidId, draft.SheetId, saveResult.FatoraID, storeAccountId, draft.CostCenterId, line.DifferenceValue, 0D, currId, lineNote)
                InsertInventoryQaidRow(con, tx, qaidId, draft.SheetId, saveResult.FatoraID, adjustmentAccountId, draft.CostCenterId, 0D, line.DifferenceValue, currId, lineNote)
                totalMa += line.DifferenceValue
                totalDa += line.DifferenceValue
            End If
        Next

        ' The totals must agree within 0.01 and be positive before the header is linked; otherwise
        ' the save is aborted.
        If Math.Abs(totalMa - totalDa) > 0.01D OrElse totalMa <= 0D Then
            Throw New Exception("قيد الجرد غير متوازن، تم إلغاء الحفظ.")
        End If

        ExecuteNonQuery(con, tx, "UPDATE TblFatora SET QaidID=@qaid_id WHERE FatoraID=@fatora_id AND DocumentType=@document_type",
                        New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId},
                        New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = saveResult.FatoraID},
                        New SqlParameter("@document_type", SqlDbType.Int) With {.Value = draft.SheetId})

        Return qaidId
    End Function

    ''' <summary>
    ''' Writes one entry row; with CurrSarf fixed at 1, the same amounts go into the Curr columns
    ''' and into ma and da.
    ''' </summary>
    Private Shared Sub InsertInventoryQaidRow(con As SqlConnection, tx As SqlTransaction, qaidId As Integer, documentType As Integer, documentId As Integer, treeId As Integer, treeCostId As Integer, ma As Decimal, da As Decimal, currId As Integer, note As String)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId},
            {"DocumentType", documentType},
            {"DocumentID", documentId},
            {"TreeID", treeId},
            {"TreeCostID", treeCostId},
            {"GarmetraAmalID", 0},
            {"GarmetraAmalHarakaType", 0},
            {"Currma", ma},
            {"Currda", da},
            {"ma", ma},
            {"da", da},
            {"DocumentWait", 0},
            {"Note", note},
            {"RecNote", note},
            {"CurrID", currId},
            {"CurrSarf", 1D},
            {"Del", 0}
        }
        InsertRow(con, tx, "TblQaid", values, "")
    End Sub

    ''' <summary>
    ''' Updates account balances for the committed entry. It is skipped when no entry was created or
    ''' when the sheet or program sets SkipSetItemOrHesabMelsavel; a failure replaces any earlier
    ''' warning text on the result.
    ''' </summary>
    Private Shared Sub UpdateInventoryQaidBalanceAfterCommit(saveResult As VelratoInventoryCountSaveResult, draft As VelratoInventoryCountDraft, logContext As SilaAiLogContext)
        If saveResult Is Nothing OrElse saveResult.QaidID <= 0 Then Return
        If draft IsNot Nothing AndAlso draft.SkipSetItemOrHesabMelsavel Then Return

        Try
            TelvaBexModule.SetTreeMelsavelByQaidSync(saveResult.QaidID)
        Catch ex As Exception
            saveResult.AccountBalanceWarning = "تم حفظ الجرد والقيد، لكن تعذر تحديث أرصدة الحسابات."
        End Try
    End Sub

    ''' <summary>
    ''' ItemMelsavel is written only where that column exists, and it holds the total across all
    ''' stores. The TblStoreItem row is deleted and reinserted, so this works whether or not the row
    ''' already existed.
    ''' </summary>
    Private Shared Sub UpdateItemBalances(con As SqlConnection, tx As SqlTransaction, itemId As Integer, storeId As Integer, logContext As SilaAiLogContext)
        If itemId <= 0 OrElse storeId <= 0 Then Return

        ' A store id of 0 makes CalculateItemStoreBalance sum across all stores.
        Dim totalBalance = CalculateItemStoreBalance(con, tx, itemId, 0)
        If HasColumn(con, tx, "TblItem", "ItemMelsavel") Then
            Using cmd As New SqlCommand("UPDATE TblItem SET ItemMelsavel=@melsavel WHERE ItemID=@item_id", con, tx)
                cmd.Parameters.Add(New SqlParameter("@melsavel", SqlDbType.Decimal) With {.Value = totalBalance})
                cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId})
                cmd.ExecuteNonQuery()
            End Using
        End If

        ' The store row is rebuilt from movements, which keeps StoreMelsavel in line with the
        ' movement sum that SaveDraft compares against before saving.
        Dim storeBalance = CalculateItemStoreBalance(con, tx, itemId, storeId)
        Using cmd As New SqlCommand("DELETE FROM TblStoreItem WHERE ItemID=@item_id AND StoreID=@store_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId})
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
            cmd.ExecuteNonQuery()
        End Using

        InsertRow(con, tx, "TblStoreItem", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ItemID", itemId},
            {"StoreID", storeId},
            {"StoreMelsavel", storeBalance}
        }, "")
    End Sub

    ''' <summary>
    ''' Sums KmiaShra minus KmiaPay over an item's movements, in base units. Movements are left out
    ''' when their header is waiting or deleted, when their sheet sets StopFatoraHaraka, or when the
    ''' sheet's DocumentType is in the listed set. A storeId of 0 or less drops the store filter; no
    ''' rows give 0.
    ''' </summary>
    Private Shared Function CalculateItemStoreBalance(con As SqlConnection, tx As SqlTransaction, itemId As Integer, storeId As Integer) As Decimal
        Dim sql = "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0) - ISNULL(h.KmiaPay,0)),0)
FROM TblFatoraHaraka h
INNER JOIN TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN TblSheet s ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id
  AND ISNULL(f.DocumentWait,0)<>1
  AND ISNULL(f.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"
        If storeId > 0 Then sql &= " AND h.StoreID=@store_id"
        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId})
            If storeId > 0 Then cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
            Dim value = cmd.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Builds a table report of the lines that have a difference and exports it. It never throws:
    ''' any failure returns Nothing with failureMessage set, and an export without an existing
    ''' output file also counts as failure.
    ''' </summary>
    Private Shared Function GenerateInventoryCountPdf(draft As VelratoInventoryCountDraft, saveResult As VelratoInventoryCountSaveResult, logContext As SilaAiLogContext, ByRef failureMessage As String) As SilaPdfExportResult
        failureMessage = ""
        Try
            Dim report As New SilaGenericTableReport
            report.Title = "تقرير التسوية الجردية"
            report.Subtitle = "رقم الحركة: " & saveResult.FatoraID.ToString(CultureInfo.InvariantCulture) &
                              " - رقم المستند: " & saveResult.DocumentNo &
                              If(saveResult.QaidID > 0, " - رقم القيد: " & saveResult.QaidID.ToString(CultureInfo.InvariantCulture), "") &
                              " - المخزن: " & FormatCodeName(draft.StoreId.ToString(CultureInfo.InvariantCulture), draft.StoreName)
            report.Caption = "تقرير التسوية الجردية"
            report.FileName = "inventory_count_" & saveResult.FatoraID.ToString(CultureInfo.InvariantCulture) & ".pdf"

            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Item", .Caption = "الصنف", .Alignment = "near", .Width = 220})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Store", .Caption = "المخزن", .Alignment = "near", .Width = 130})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "BookQty", .Caption = "الكمية الدفترية", .Alignment = "center", .Width = 100})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "PhysicalQty", .Caption = "الكمية الفعلية", .Alignment = "center", .Width = 100})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Diff", .Caption = "الفرق", .Alignment = "center", .Width = 90})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Type", .Caption = "النوع", .Alignment = "center", .Width = 80})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "UnitCost", .Caption = "تكلفة الوحدة", .Alignment = "center", .Width = 100})
            report.Columns.Add(New SilaGenericTableColumn() With {.FieldName = "Value", .Caption = "قيمة الفرق", .Alignment = "center", .Width = 100})

            For Each line In draft.Lines
                If line Is Nothing OrElse Math.Abs(line.DifferenceQty) <= 0.0001D Then Continue For
                Dim row As New SilaGenericTableRow
                row.Cells.Add(FormatItemLabel(line))
                row.Cells.Add(FormatCodeName(draft.StoreId.ToString(CultureInfo.InvariantCulture), draft.StoreName))
                row.Cells.Add(FormatQty(line.BookQty))
                row.Cells.Add(FormatQty(line.PhysicalQty.GetValueOrDefault()))
                row.Cells.Add(FormatQty(line.DifferenceQty))
                row.Cells.Add(line.DifferenceType)
                row.Cells.Add(FormatMoney(line.UnitCost))
                row.Cells.Add(FormatMoney(line.DifferenceValue))
                report.Rows.Add(row)
            Next

            report.FooterTitle = "ملخص الجرد"
            ' Footer totals come from the save result, which counts only the lines actually
            ' written.
            report.FooterItems.Add(New SilaReportFooterItem() With {.Caption = "إجمالي العجز", .ValueText = FormatMoney(saveResult.TotalShortageValue), .Highlight = True})
            report.FooterItems.Add(New SilaReportFooterItem() With {.Caption = "إجمالي الزيادة", .ValueText = FormatMoney(saveResult.TotalSurplusValue), .Highlight = True})
            report.SourceRowCount = report.Rows.Count

            Dim pdf = SilaPdfResultExporter.Export(report, logContext)
            If pdf Is Nothing OrElse String.IsNullOrWhiteSpace(pdf.DocumentPath) OrElse Not File.Exists(pdf.DocumentPath) Then
                failureMessage = "تعذر توليد ملف PDF للجرد."
                Return Nothing
            End If
            Return pdf
        Catch ex As Exception
            failureMessage = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists only lines with a difference, numbered from 1 after skipping the rest; the totals are
    ''' computed from the draft's own values.
    ''' </summary>
    Private Shared Function BuildConfirmationMessage(draft As VelratoInventoryCountDraft) As String
        Dim sb As New StringBuilder
        sb.AppendLine("سيتم حفظ التسوية الجردية:")
        sb.AppendLine()
        sb.AppendLine("الدفتر:")
        sb.AppendLine(FormatCodeName(draft.SheetId.ToString(CultureInfo.InvariantCulture), draft.SheetName))
        sb.AppendLine()
        sb.AppendLine("المخزن:")
        sb.AppendLine(FormatCodeName(draft.StoreId.ToString(CultureInfo.InvariantCulture), draft.StoreName))
        sb.AppendLine()
        sb.AppendLine("الأصناف:")
        Dim n = 1
        For Each line In draft.Lines
            If line Is Nothing OrElse Math.Abs(line.DifferenceQty) <= 0.0001D Then Continue For
            sb.AppendLine(n.ToString(CultureInfo.InvariantCulture) & ") " & FormatItemLabel(line))
            sb.AppendLine("   الكمية الدفترية: " & FormatQty(line.BookQty))
            sb.AppendLine("   الكمية الفعلية: " & FormatQty(line.PhysicalQty.GetValueOrDefault()))
            sb.AppendLine("   الفرق: " & FormatQty(line.DifferenceQty) & " - " & line.DifferenceType)
            sb.AppendLine("   تكلفة الوحدة: " & FormatMoney(line.UnitCost))
            sb.AppendLine("   قيمة الفرق: " & FormatMoney(line.DifferenceValue))
            sb.AppendLine()
            n += 1
        Next
        sb.AppendLine("الملخص:")
        sb.AppendLine("إجمالي العجز: " & FormatMoney(TotalShortageValue(draft)))
        sb.AppendLine("إجمالي الزيادة: " & FormatMoney(TotalSurplusValue(draft)))
        sb.AppendLine()
        sb.AppendLine("هل تريد حفظ الجرد؟")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Each button's data has four pipe-separated parts, which ProcessInventoryCallback requires;
    ''' the third and fourth parts are fixed and are not read there.
    ''' </summary>
    Private Shared Function BuildConfirmationKeyboard(sessionId As String, logContext As SilaAiLogContext) As InlineKeyboardMarkup
        Return New InlineKeyboardMarkup(New InlineKeyboardButton()() {
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تأكيد الحفظ", "inventory_confirm|" & sessionId & "|inventory_count_confirm|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("تعديل الكمية", "inventory_edit|" & sessionId & "|inventory_count_confirm|0", logContext)},
            New InlineKeyboardButton() {VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "inventory_cancel|" & sessionId & "|inventory_count_confirm|0", logContext)}})
    End Function

    ''' <summary>
    ''' Checks run in order and the first failure sets message and returns False. Each non-null line
    ''' needs a resolved item, a non-negative quantity, a positive unit factor and base cost, and no
    ''' Slahia flag. At least one line must differ from the books.
    ''' </summary>
    Private Shared Function ValidateDraftForSave(draft As VelratoInventoryCountDraft, ByRef message As String) As Boolean
        message = ""
        If draft Is Nothing Then
            message = "مسودة الجرد غير متاحة."
            Return False
        End If
        If draft.SheetId <= 0 Then
            message = "اختر دفتر التسويات الجردية أولاً."
            Return False
        End If
        If draft.StoreId <= 0 Then
            message = "اختر مخزن الجرد أولاً."
            Return False
        End If
        ' The cost center rule applies only when the program row asks for it.
        If IsCostCenterRequired() AndAlso draft.CostCenterId <= 0 Then
            message = "مركز التكلفة مطلوب في إعدادات النظام. حدده قبل حفظ الجرد."
            Return False
        End If
        If draft.Lines Is Nothing OrElse draft.Lines.Count = 0 Then
            message = "أدخل أصناف الجرد أولاً."
            Return False
        End If

        For Each line In draft.Lines
            If line Is Nothing Then Continue For
            If line.ItemId <= 0 Then
                message = "يوجد صنف غير محلول في الجرد: " & line.ItemText
                Return False
            End If
            If Not line.PhysicalQty.HasValue Then
                message = "يوجد صنف بلا كمية فعلية: " & FormatItemLabel(line)
                Return False
            End If
            If line.PhysicalQty.Value < 0D Then
                message = "الكمية الفعلية لا يمكن أن تكون سالبة: " & FormatItemLabel(line)
                Return False
            End If
            If line.UnitKmia <= 0D Then
                message = "معامل الوحدة غير صالح: " & FormatItemLabel(line)
                Return False
            End If
            If line.BaseUnitCost <= 0D Then
                message = "تكلفة الوحدة الأساسية صفر أو غير صالحة: " & FormatItemLabel(line)
                Return False
            End If
            If line.ItemHasSlahia Then
                message = "الصنف مربوط بالصلاحية ولا يمكن جرده عبر Telegram دون تحديد تاريخ الصلاحية: " & FormatItemLabel(line)
                Return False
            End If
        Next

        If Not HasAnyDifference(draft) Then
            message = "لا توجد فروقات جرد تحتاج حفظاً."
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Recognises a new count request: after normalisation the text must contain the count root,
    ''' must not match any term in HasExplicitNonInventoryCountIntent, and must contain at least one
    ''' inventory context word.
    ''' </summary>
    Private Shared Function IsInventoryCountRequest(text As String) As Boolean
        Dim t = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If t = "" Then Return False
        If Not t.Contains("جرد") Then Return False
        If HasExplicitNonInventoryCountIntent(t) Then Return False

        Dim hasInventoryContext = VelratoCanonicalTerms.ContainsAny(t, {
            "صنف", "اصناف", "أصناف", "مخزون", "المخزون", "مخزن", "المخزن", "كمية", "الكميه", "الكمية"
        })
        Dim hasCashContext = VelratoCanonicalTerms.ContainsAny(t, {
            "خزينة", "الخزينة", "الخزائن", "الصندوق"
        })
        Return hasInventoryContext AndAlso (Not hasCashContext OrElse hasInventoryContext)
    End Function

    ''' <summary>
    ''' Decides whether a text message abandons the pending draft. Empty text never does. Any text
    ''' at the confirm stage does, so that stage can only be answered with the buttons.
    ''' </summary>
    Private Shared Function ShouldBypassPendingInventoryDraft(pendingType As String, text As String) As Boolean
        Dim t = (text & "").Trim()
        If t = "" Then Return False

        If HasExplicitNonInventoryCountIntent(VelratoCanonicalTerms.NormalizeArabic(t).ToLowerInvariant()) Then
            Return True
        End If

        If String.Equals(pendingType & "", PendingConfirm, StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A hit in any of these term lists marks the text as a different request; the result both
    ''' blocks a new count and drops a pending one.
    ''' </summary>
    Private Shared Function HasExplicitNonInventoryCountIntent(normalizedText As String) As Boolean
        Dim t = If(normalizedText, "")
        If t = "" Then Return False
        If VelratoCanonicalTerms.ContainsAny(t, {"قيد", "قيود", "قيد مالي", "قيد محاسبي"}) Then Return True
        If VelratoCanonicalTerms.ContainsAny(t, {"ايصال", "إيصال", "سند قبض", "سند دفع"}) Then Return True
        If VelratoCanonicalTerms.ContainsAny(t, {"فاتورة", "فواتير"}) Then Return True
        If VelratoCanonicalTerms.ContainsAny(t, {"حركة", "تقرير", "كشف", "اطبع", "طباعة", "طباعه"}) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' SourceType decides first; otherwise the extension of FileName, or of LocalFilePath when
    ''' FileName has none, is matched against a fixed image list.
    ''' </summary>
    Private Shared Function IsImagePayload(payload As VelratoInvoiceItemInputPayload) As Boolean
        If payload Is Nothing Then Return False
        Dim st = (payload.SourceType & "").Trim().ToLowerInvariant()
        If st = "photo" OrElse st = "image" Then Return True
        Dim ext = Path.GetExtension(If(payload.FileName, "")).ToLowerInvariant()
        If ext = "" Then ext = Path.GetExtension(If(payload.LocalFilePath, "")).ToLowerInvariant()
        Return ext = ".jpg" OrElse ext = ".jpeg" OrElse ext = ".png" OrElse ext = ".bmp" OrElse ext = ".webp"
    End Function

    ''' <summary>
    ''' Audio source types are rejected before the LocalFilePath test, so a voice message with a
    ''' local file is not treated as an attachment and its quantities are not automatically trusted.
    ''' </summary>
    Private Shared Function IsAttachmentPayload(payload As VelratoInvoiceItemInputPayload) As Boolean
        If payload Is Nothing Then Return False
        Dim st = (payload.SourceType & "").Trim().ToLowerInvariant()
        If st = "voice" OrElse st = "audio" OrElse st = "document_audio" Then Return False
        If st = "photo" OrElse st = "image" OrElse st = "document" Then Return True
        If (payload.LocalFilePath & "").Trim() <> "" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Loads sheets of the inventory document type with the columns ApplySheet reads, then passes
    ''' them through SilaPermissionService.FilterSheetRows.
    ''' </summary>
    Private Shared Function LoadInventorySheets(logContext As SilaAiLogContext) As DataTable
        Dim dt As New DataTable
        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim sql = "SELECT
  SheetID,
  SheetName,
  TblNoName,
  DocumentType,
  ISNULL(StopFatoraQaid,0) AS StopFatoraQaid,
  ISNULL(TreeID_AjezFaiedStore,0) AS TreeID_AjezFaiedStore,
  ISNULL(FatoraStoreID,0) AS FatoraStoreID,
  ISNULL(FatoraTreeCostID,0) AS FatoraTreeCostID,
  ISNULL(SkipSetItemOrHesabMelsavel,0) AS SkipSetItemOrHesabMelsavel
FROM TblSheet WITH (NOLOCK)
WHERE ISNULL(Del,0)<>1 AND DocumentType=@document_type
ORDER BY SheetName, SheetID"
            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = JardDocumentType})
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        dt = SilaPermissionService.FilterSheetRows(dt, logContext)
        Return dt
    End Function

    ''' <summary>
    ''' Searches the filtered list, so it returns Nothing both for an unknown id and for a sheet the
    ''' filter removed.
    ''' </summary>
    Private Shared Function LoadInventorySheetById(sheetId As Integer, logContext As SilaAiLogContext) As DataRow
        Dim dt = LoadInventorySheets(logContext)
        For Each dr As DataRow In dt.Rows
            If SafeRowInt(dr, "SheetID") = sheetId Then Return dr
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The store list also goes through a permission filter; its row count decides whether
    ''' ContinueDraft picks a store automatically.
    ''' </summary>
    Private Shared Function LoadStores(logContext As SilaAiLogContext) As DataTable
        Return SilaPermissionService.FilterStoreRows(SilaSqlExecutor.ExecuteLookup("SELECT StoreID, StoreName FROM TblStore WITH (NOLOCK) ORDER BY StoreName", Nothing, logContext), logContext)
    End Function

    ''' <summary>
    ''' Copies the sheet's settings into the draft. SkipSetItemOrHesabMelsavel is set when either
    ''' the sheet or the program setting asks for it. The sheet's default store and cost center fill
    ''' only fields the draft does not already have, so a store named by the user wins.
    ''' </summary>
    Private Shared Sub ApplySheet(draft As VelratoInventoryCountDraft, row As DataRow)
        draft.SheetId = SafeRowInt(row, "SheetID")
        draft.SheetName = SafeRowString(row, "SheetName")
        draft.SheetTblNoName = SafeRowString(row, "TblNoName")
        draft.StopFatoraQaid = SafeRowInt(row, "StopFatoraQaid") = 1
        draft.AdjustmentAccountId = SafeRowInt(row, "TreeID_AjezFaiedStore")
        draft.SkipSetItemOrHesabMelsavel = SafeRowInt(row, "SkipSetItemOrHesabMelsavel") = 1 OrElse IsProgramSkipSetItemOrHesabMelsavel()
        If draft.StoreId <= 0 AndAlso SafeRowInt(row, "FatoraStoreID") > 0 Then
            draft.StoreId = SafeRowInt(row, "FatoraStoreID")
            Dim store = SilaStoreResolver.LookupById(draft.StoreId, Nothing)
            If store IsNot Nothing Then
                draft.StoreName = If(store.Name, "")
                draft.StoreText = draft.StoreName
            End If
        End If
        If draft.CostCenterId <= 0 AndAlso SafeRowInt(row, "FatoraTreeCostID") > 0 Then
            draft.CostCenterId = SafeRowInt(row, "FatoraTreeCostID")
        End If
    End Sub

    ''' <summary>
    ''' The sheet id doubles as the secondary label; BuildStoreOptions below follows the same shape
    ''' for stores.
    ''' </summary>
    Private Shared Function BuildSheetOptions(dt As DataTable) As List(Of VelratoSuggestionOption)
        Dim list As New List(Of VelratoSuggestionOption)
        If dt Is Nothing Then Return list
        For Each dr As DataRow In dt.Rows
            list.Add(New VelratoSuggestionOption() With {
                .EntityType = PendingSheet,
                .EntityId = SafeRowInt(dr, "SheetID"),
                .Label = SafeRowString(dr, "SheetName"),
                .SecondaryLabel = SafeRowInt(dr, "SheetID").ToString(CultureInfo.InvariantCulture)
            })
        Next
        Return list
    End Function

    Private Shared Function BuildStoreOptions(dt As DataTable) As List(Of VelratoSuggestionOption)
        Dim list As New List(Of VelratoSuggestionOption)
        If dt Is Nothing Then Return list
        For Each dr As DataRow In dt.Rows
            list.Add(New VelratoSuggestionOption() With {
                .EntityType = PendingStore,
                .EntityId = SafeRowInt(dr, "StoreID"),
                .Label = SafeRowString(dr, "StoreName"),
                .SecondaryLabel = SafeRowInt(dr, "StoreID").ToString(CultureInfo.InvariantCulture)
            })
        Next
        Return list
    End Function

    ''' <summary>
    ''' Reads back the suggestions ResolveLineItem stored on the line; empty or unreadable JSON
    ''' gives an empty list rather than an error.
    ''' </summary>
    Private Shared Function BuildItemOptions(line As VelratoInventoryCountLineDraft) As List(Of VelratoSuggestionOption)
        If line Is Nothing OrElse String.IsNullOrWhiteSpace(line.CandidateJson) Then
            Return New List(Of VelratoSuggestionOption)
        End If
        Try
            Return ConvertOptions(JsonConvert.DeserializeObject(Of List(Of VelratoSuggestionOption))(line.CandidateJson), PendingItem)
        Catch
            Return New List(Of VelratoSuggestionOption)
        End Try
    End Function

    ''' <summary>
    ''' Copies options while dropping nulls and non-positive ids, and retags each one with
    ''' targetEntityType so a choice is routed back to the stage that asked.
    ''' </summary>
    Private Shared Function ConvertOptions(options As IEnumerable(Of VelratoSuggestionOption), targetEntityType As String) As List(Of VelratoSuggestionOption)
        Dim list As New List(Of VelratoSuggestionOption)
        If options Is Nothing Then Return list
        For Each opt In options
            If opt Is Nothing OrElse opt.EntityId <= 0 Then Continue For
            list.Add(New VelratoSuggestionOption() With {
                .EntityType = targetEntityType,
                .EntityId = opt.EntityId,
                .Label = opt.Label,
                .SecondaryLabel = opt.SecondaryLabel,
                .Score = opt.Score,
                .Payload = opt.Payload,
                .MatchMode = opt.MatchMode
            })
        Next
        Return list
    End Function

    ''' <summary>
    ''' Stores the whole draft as JSON in a pending session with ExpiresAt 15 minutes after this
    ''' save, keeping the draft's session id so callbacks and later replies find it. The pending
    ''' type records the step awaited; a missing options list is stored as empty.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long, draft As VelratoInventoryCountDraft, pendingEntityType As String, options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        If draft.SessionId = "" Then draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        draft.ChatId = chatId
        Dim session As New SilaPendingPlanSession() With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingEntityType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)
        }
        session.Options = If(options, New List(Of VelratoSuggestionOption)())
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Returns Nothing for blank or malformed JSON; callers then remove the session and report
    ''' failure.
    ''' </summary>
    Private Shared Function DeserializeDraft(json As String) As VelratoInventoryCountDraft
        If String.IsNullOrWhiteSpace(json) Then Return Nothing
        Try
            Return JsonConvert.DeserializeObject(Of VelratoInventoryCountDraft)(json)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Generic parameterised insert. Only dictionary keys that exist as columns in the table are
    ''' written, so one dictionary fits tables that lack some columns; if none remain it throws.
    ''' Null values become DBNull. When outputColumn exists its inserted value is returned,
    ''' otherwise Nothing.
    ''' </summary>
    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As IDictionary(Of String, Object), outputColumn As String) As Object
        Dim columns = LoadColumns(con, tx, tableName)
        Dim names As New List(Of String)
        Dim paramNames As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        Dim idx = 0
        For Each pair In values
            If Not columns.Contains(pair.Key) Then Continue For
            Dim paramName = "@p" & idx.ToString(CultureInfo.InvariantCulture)
            names.Add("[" & pair.Key.Replace("]", "]]") & "]")
            paramNames.Add(paramName)
            parameters.Add(New SqlParameter(paramName, If(pair.Value Is Nothing, DBNull.Value, pair.Value)))
            idx += 1
        Next
        If names.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName & ".")

        Dim hasOutput = Not String.IsNullOrWhiteSpace(outputColumn) AndAlso columns.Contains(outputColumn)
        ' OUTPUT INTO a table variable followed by a SELECT is used because SQL Server rejects a
        ' plain OUTPUT clause on a table with enabled triggers.
        Dim sql = If(hasOutput, "DECLARE @silaInsertedIds TABLE([ID] bigint); ", "") &
                  "INSERT INTO [" & SafeSqlTableName(tableName) & "] (" & String.Join(",", names.ToArray()) & ") "
        If hasOutput Then
            sql &= "OUTPUT INSERTED.[" & outputColumn.Replace("]", "]]") & "] INTO @silaInsertedIds([ID]) "
        End If
        sql &= "VALUES (" & String.Join(",", paramNames.ToArray()) & ");"
        If hasOutput Then sql &= " SELECT [ID] FROM @silaInsertedIds;"

        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.AddRange(parameters.ToArray())
            If hasOutput Then Return cmd.ExecuteScalar()
            cmd.ExecuteNonQuery()
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Reads column names for the table name from INFORMATION_SCHEMA into a case-insensitive set;
    ''' an empty result is treated as a missing table and throws.
    ''' </summary>
    Private Shared Function LoadColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim safeName = SafeSqlTableName(tableName)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = safeName})
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    result.Add(Convert.ToString(reader("COLUMN_NAME"), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        If result.Count = 0 Then Throw New Exception("الجدول غير موجود أو لا يمكن قراءة حقوله: " & safeName)
        Return result
    End Function

    Private Shared Function HasColumn(con As SqlConnection, tx As SqlTransaction, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name AND COLUMN_NAME=@column_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = SafeSqlTableName(tableName)})
            cmd.Parameters.Add(New SqlParameter("@column_name", SqlDbType.NVarChar, 128) With {.Value = columnName})
            Dim value = cmd.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End Using
    End Function

    Private Shared Sub ExecuteNonQuery(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter)
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing AndAlso parameters.Length > 0 Then cmd.Parameters.AddRange(parameters)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Reads an integer program setting from the in-memory ProgDr row, then from the first
    ''' TblProgSetting row by IDNumber, then returns defaultValue; conversion or query errors fall
    ''' through to the next source. The name is checked against a letters, digits and underscore
    ''' pattern because it is placed into the SQL text.
    ''' </summary>
    Private Shared Function LoadProgramSettingInt(con As SqlConnection, tx As SqlTransaction, columnName As String, defaultValue As Integer) As Integer
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(ProgDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try
        If Not Regex.IsMatch(If(columnName, ""), "^[A-Za-z0-9_]+$") Then Return defaultValue
        Try
            Using cmd As New SqlCommand("SELECT TOP 1 [" & columnName.Replace("]", "]]") & "] FROM TblProgSetting ORDER BY IDNumber", con, tx)
                Dim value = cmd.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                    Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
                End If
            End Using
        Catch
        End Try
        Return defaultValue
    End Function

    ''' <summary>
    ''' Looks for the adjustment account in the sheet's own setting, then in the TreeDr row, then in
    ''' the first TblTreeStatic row. Returns 0 when the first two are not positive and the query
    ''' yields nothing or fails, which InsertInventoryQaid turns into an error.
    ''' </summary>
    Private Shared Function ResolveAdjustmentAccountId(con As SqlConnection, tx As SqlTransaction, draft As VelratoInventoryCountDraft) As Integer
        If draft IsNot Nothing AndAlso draft.AdjustmentAccountId > 0 Then Return draft.AdjustmentAccountId
        Dim globalValue = GetRuntimeTreeStaticValue("TreeID_AjezFaiedStore")
        If globalValue > 0 Then Return globalValue

        Try
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(TreeID_AjezFaiedStore,0) FROM TblTreeStatic", con, tx)
                Dim value = cmd.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                    Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
                End If
            End Using
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Reads the store's account from TblStore; gives 0 when the store id is not positive, the
    ''' store is missing or the value is null.
    ''' </summary>
    Private Shared Function LoadStoreTreeId(con As SqlConnection, tx As SqlTransaction, storeId As Integer) As Integer
        If storeId <= 0 Then Return 0
        Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(StoreTreeID,0) FROM TblStore WHERE StoreID=@store_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
            Dim value = cmd.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Returns 0 when TreeDr is unavailable, lacks the column or holds a value that cannot convert.
    ''' </summary>
    Private Shared Function GetRuntimeTreeStaticValue(columnName As String) As Integer
        Try
            If TreeDr IsNot Nothing AndAlso TreeDr.Table IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TreeDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Falls back to currency id 1 when no positive system currency is found or the lookup throws.
    ''' </summary>
    Private Shared Function GetDefaultCurrencyId() As Integer
        Try
            Dim currencyId = SilaSchemaCatalog.GetSystemCurrencyId()
            If currencyId.HasValue AndAlso currencyId.Value > 0 Then Return CInt(currencyId.Value)
        Catch
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Same two-source order as LoadProgramSettingInt, but run outside any transaction through
    ''' SilaSqlExecutor; any failure means False.
    ''' </summary>
    Private Shared Function IsProgramSkipSetItemOrHesabMelsavel() As Boolean
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("SkipSetItemOrHesabMelsavel") Then
                Return Convert.ToInt32(ProgDr("SkipSetItemOrHesabMelsavel"), CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try

        Try
            Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 ISNULL(SkipSetItemOrHesabMelsavel,0) AS SkipSetItemOrHesabMelsavel FROM TblProgSetting ORDER BY IDNumber", New SqlParameter() {}, Nothing)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then Return SafeRowInt(dt.Rows(0), "SkipSetItemOrHesabMelsavel") = 1
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Consults only the in-memory ProgDr row; without that row or column the cost center is not
    ''' required.
    ''' </summary>
    Private Shared Function IsCostCenterRequired() As Boolean
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("EnterTreeCost") Then
                Return Convert.ToInt32(ProgDr("EnterTreeCost"), CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses the number from VelratoDocumentNumbering.TryAllocate when it returns one. Otherwise it
    ''' increments the latest DocumentNo of this document type after LastSkippingMarked has
    ''' processed it, and finally falls back to the FatoraID text.
    ''' </summary>
    Private Shared Function GetNextDocumentNo(con As SqlConnection, tx As SqlTransaction, documentType As Integer, fallbackId As Integer) As String
        Dim allocated = VelratoDocumentNumbering.TryAllocate(con, tx, documentType, Nothing)
        If allocated IsNot Nothing Then Return allocated

        Using cmd As New SqlCommand("SELECT TOP(1) DocumentNo FROM TblFatora WHERE DocumentType=@document_type ORDER BY FatoraID DESC", con, tx)
            cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType})
            Dim value = Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture)
            value = VelratoDocumentNumbering.LastSkippingMarked(con, tx, documentType, value, 0)
            Dim nextSerial = GetNextSerial(value)
            If nextSerial <> "" Then Return nextSerial
        End Using

        Return fallbackId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Increments the last run of digits while keeping its width and the surrounding text:
    ''' "INV-0099" becomes "INV-0100", "A12B" becomes "A13B" and "9" becomes "10". Returns empty
    ''' when there is no digit or the run does not fit a Long.
    ''' </summary>
    Private Shared Function GetNextSerial(serial As String) As String
        Dim text = (serial & "").Trim()
        If text = "" Then Return ""
        Dim match = Regex.Match(text, "(\d+)(?!.*\d)")
        If Not match.Success Then Return ""
        Dim numberText = match.Value
        Dim numberValue As Long = 0
        If Not Long.TryParse(numberText, numberValue) Then Return ""
        Dim nextNumberText = (numberValue + 1).ToString(New String("0"c, numberText.Length), CultureInfo.InvariantCulture)
        Return text.Substring(0, match.Index) & nextNumberText & text.Substring(match.Index + match.Length)
    End Function

    ''' <summary>
    ''' Throws unless the trimmed name is only letters, digits and underscores; callers place the
    ''' result directly into SQL text.
    ''' </summary>
    Private Shared Function SafeSqlTableName(tableName As String) As String
        Dim safeName = (tableName & "").Trim()
        If Not Regex.IsMatch(safeName, "^[A-Za-z0-9_]+$") Then
            Throw New Exception("اسم الجدول غير آمن.")
        End If
        Return safeName
    End Function

    ''' <summary>
    ''' Accepts a numbering table only when its name passes SafeSqlTableName, starts with TblFatora,
    ''' contains No anywhere and exists as a table; any exception gives False.
    ''' </summary>
    Private Shared Function IsSafeFatoraNoTable(tableName As String, con As SqlConnection, tx As SqlTransaction) As Boolean
        Try
            Dim safeName = SafeSqlTableName(tableName)
            If Not safeName.StartsWith("TblFatora", StringComparison.OrdinalIgnoreCase) Then Return False
            If safeName.IndexOf("No", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            Using cmd As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=@table_name", con, tx)
                cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = safeName})
                Dim value = cmd.ExecuteScalar()
                Return value IsNot Nothing AndAlso value IsNot DBNull.Value
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one history record for the saved document with its sheet, store, written line count
    ''' and document number.
    ''' </summary>
    Private Shared Sub WriteInventoryHistory(draft As VelratoInventoryCountDraft, saveResult As VelratoInventoryCountSaveResult, logContext As SilaAiLogContext)
        Dim text = "جرد مخزون عبر الذكاء الاصطناعي سيلا من Telegram: الدفتر [" & draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName &
                   "] المخزن [" & FormatCodeName(draft.StoreId.ToString(CultureInfo.InvariantCulture), draft.StoreName) &
                   "] عدد الأصناف [" & saveResult.LineCount.ToString(CultureInfo.InvariantCulture) &
                   "] رقم المستند [" & saveResult.DocumentNo & "]"
        SilaUserHistoryService.WriteTelegramHistory(saveResult.DocumentType, saveResult.FatoraID, "جرد مخزون Telegram AI", text, logContext)
    End Sub

    ''' <summary>
    ''' Keeps first-seen order and skips null lines and unresolved ids.
    ''' </summary>
    Private Shared Function DistinctItemIds(draft As VelratoInventoryCountDraft) As List(Of Integer)
        Dim ids As New List(Of Integer)
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return ids
        For Each line In draft.Lines
            If line IsNot Nothing AndAlso line.ItemId > 0 AndAlso Not ids.Contains(line.ItemId) Then ids.Add(line.ItemId)
        Next
        Return ids
    End Function

    ''' <summary>
    ''' Shortage and surplus values are both positive, so this is the total size of the adjustment,
    ''' not a net figure.
    ''' </summary>
    Private Shared Function TotalDifferenceValue(draft As VelratoInventoryCountDraft) As Decimal
        Return TotalShortageValue(draft) + TotalSurplusValue(draft)
    End Function

    ''' <summary>
    ''' Sums values of lines with a negative difference, rounded to three decimals; null lines are
    ''' skipped, and TotalSurplusValue mirrors it for positive differences.
    ''' </summary>
    Private Shared Function TotalShortageValue(draft As VelratoInventoryCountDraft) As Decimal
        Dim total As Decimal = 0D
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return total
        For Each line In draft.Lines
            If line IsNot Nothing AndAlso line.DifferenceQty < 0D Then total += line.DifferenceValue
        Next
        Return Math.Round(total, 3)
    End Function

    Private Shared Function TotalSurplusValue(draft As VelratoInventoryCountDraft) As Decimal
        Dim total As Decimal = 0D
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return total
        For Each line In draft.Lines
            If line IsNot Nothing AndAlso line.DifferenceQty > 0D Then total += line.DifferenceValue
        Next
        Return Math.Round(total, 3)
    End Function

    ''' <summary>
    ''' Uses the same 0.0001 tolerance as SaveDraft and the reports when deciding whether a line
    ''' differs.
    ''' </summary>
    Private Shared Function HasAnyDifference(draft As VelratoInventoryCountDraft) As Boolean
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return False
        For Each line In draft.Lines
            If line IsNot Nothing AndAlso Math.Abs(line.DifferenceQty) > 0.0001D Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Captures the text after a store phrase up to a line break or comma, then cuts a trailing
    ''' quantity keyword and everything after it: "في المخزن B1 الكمية 5" gives "B1".
    ''' </summary>
    Private Shared Function ExtractStoreText(text As String) As String
        Dim m = Regex.Match(If(text, ""), "(?:في|من)\s+(?:المخزن|مخزن)\s+(?<store>[^\r\n،,]+)", RegexOptions.IgnoreCase)
        If Not m.Success Then Return ""
        Return Regex.Replace(m.Groups("store").Value.Trim(), "\s+(?:الكمية|كميه|كمية|الكميه|عدد|جرده|جردها)\b.*$", "", RegexOptions.IgnoreCase).Trim()
    End Function

    ''' <summary>
    ''' Replaces the store phrase with a space, stopping lazily before a quantity keyword, a line
    ''' break, a comma or the end, so "في المخزن B1 الكمية 5" becomes "الكمية 5".
    ''' </summary>
    Private Shared Function RemoveStorePhrase(text As String) As String
        Dim t = If(text, "")
        t = Regex.Replace(t, "(?:في|من)\s+(?:المخزن|مخزن)\s+.*?(?=(?:\s+(?:الكمية|كمية|الكميه|كميه|عدد|جرده|جردها)\b)|[\r\n،,]|$)", " ", RegexOptions.IgnoreCase)
        Return Regex.Replace(t, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Removes count, item and image words as whole words, then collapses repeated whitespace.
    ''' </summary>
    Private Shared Function RemoveInventoryIntentWords(text As String) As String
        Dim t = If(text, "")
        t = Regex.Replace(t, "\b(?:جرد|اجرد|أجرد|الجرد|جردت|الصنف|صنف|الاصناف|الأصناف|اصناف|أصناف|التاليه|التالية|التالي|الصوره|الصورة|صوره|صورة)\b", " ", RegexOptions.IgnoreCase)
        Return Regex.Replace(t, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Strips a leading label word, a trailing quantity keyword with its number and anything after
    ''' it, and a trailing separator with a number: "صنف Mouse x 5" gives "Mouse".
    ''' </summary>
    Private Shared Function CleanItemText(text As String) As String
        Dim t = (text & "").Trim()
        t = Regex.Replace(t, "^\s*(?:رقم|الصنف|صنف)\s+", "", RegexOptions.IgnoreCase)
        t = Regex.Replace(t, "\s*(?:كمية|الكميه|الكمية|كميه|عدد|جرده|جردها|رصيده|رصيدها|qty|q)\s*-?\d+(?:[\.,]\d+)?\b.*$", "", RegexOptions.IgnoreCase)
        t = Regex.Replace(t, "\s*(?:x|X|\*|×|/)\s*-?\d+(?:[\.,]\d+)?\s*$", "", RegexOptions.IgnoreCase)
        Return Regex.Replace(t, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Skips lines that are empty, a bare preposition, a totals line, or that mention an image or
    ''' attachment.
    ''' </summary>
    Private Shared Function IsNoiseInventoryLine(text As String) As Boolean
        Dim t = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If t = "" Then Return True
        If t = "في" OrElse t = "من" OrElse t = "الى" OrElse t = "إلى" Then Return True
        If t.Contains("اجمالي") OrElse t.Contains("المجموع") OrElse t.Contains("الصافي") Then Return True
        If VelratoCanonicalTerms.ContainsAny(t, {"الصوره", "الصورة", "صوره", "صورة", "التاليه", "التالية", "التالي", "المرفق", "مرفق"}) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' After digit normalisation, any digit in the source line counts as evidence; the keyword
    ''' pattern is one case of that.
    ''' </summary>
    Private Shared Function HasQuantityEvidence(text As String) As Boolean
        Dim t = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(text, ""))
        If t = "" Then Return False
        If Regex.IsMatch(t, "(?:كمية|الكميه|الكمية|كميه|عدد|جرده|جردها|qty|q|x|X|\*|×|/)\s*-?\d", RegexOptions.IgnoreCase) Then Return True
        If Regex.IsMatch(t, "\d") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Takes the first number found in the text, so "about 12 boxes" gives 12; with no digit run it
    ''' falls back to TryExtractLeadingNumber.
    ''' </summary>
    Private Shared Function TryParseDecimalValue(text As String, ByRef value As Decimal) As Boolean
        value = 0D
        Dim t = VelratoCanonicalTerms.NormalizeDigitsToWestern((text & "").Trim())
        Dim m = Regex.Match(t, "-?\d+(?:[\.,]\d+)?")
        If m.Success Then
            value = ParseDecimalInvariant(m.Value)
            Return True
        End If
        Return VelratoCanonicalTerms.TryExtractLeadingNumber(t, value)
    End Function

    ''' <summary>
    ''' A comma is read as the decimal point, so "2,5" gives 2.5 and "1,234" gives 1.234; text that
    ''' still fails to parse yields 0.
    ''' </summary>
    Private Shared Function ParseDecimalInvariant(text As String) As Decimal
        Dim result As Decimal = 0D
        Decimal.TryParse(VelratoCanonicalTerms.NormalizeDigitsToWestern((text & "").Trim()).Replace(",", "."), NumberStyles.Any, CultureInfo.InvariantCulture, result)
        Return result
    End Function

    ''' <summary>
    ''' Uses ItemNo, then the item id, as the code, and ItemName, then the typed ItemText, as the
    ''' name.
    ''' </summary>
    Private Shared Function FormatItemLabel(line As VelratoInventoryCountLineDraft) As String
        If line Is Nothing Then Return ""
        Dim code = (line.ItemNo & "").Trim()
        If code = "" AndAlso line.ItemId > 0 Then code = line.ItemId.ToString(CultureInfo.InvariantCulture)
        Dim name = (line.ItemName & "").Trim()
        If name = "" Then name = (line.ItemText & "").Trim()
        Return FormatCodeName(code, name)
    End Function

    ''' <summary>
    ''' Joins as "code - name", or returns whichever part is not empty.
    ''' </summary>
    Private Shared Function FormatCodeName(code As String, name As String) As String
        Dim c = (code & "").Trim()
        Dim n = (name & "").Trim()
        If c <> "" AndAlso n <> "" Then Return c & " - " & n
        If n <> "" Then Return n
        Return c
    End Function

    ''' <summary>
    ''' Three decimals with grouping: 1234.5 becomes "1,234.500"; FormatMoney uses the same format.
    ''' </summary>
    Private Shared Function FormatQty(value As Decimal) As String
        Return value.ToString("#,##0.000", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FormatMoney(value As Decimal) As String
        Return value.ToString("#,##0.000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns 0 for a null row, a missing column or DBNull; other conversion errors still throw.
    ''' </summary>
    Private Shared Function SafeRowInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return 0
        Return Convert.ToInt32(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function SafeRowString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Any failure, including an unknown column name, returns 0; the decimal and string readers
    ''' below follow the same rule with 0 and an empty string.
    ''' </summary>
    Private Shared Function SafeReaderInt(reader As SqlDataReader, columnName As String) As Integer
        Try
            Dim ordinal = reader.GetOrdinal(columnName)
            If reader.IsDBNull(ordinal) Then Return 0
            Return Convert.ToInt32(reader.GetValue(ordinal), CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function SafeReaderDecimal(reader As SqlDataReader, columnName As String) As Decimal
        Try
            Dim ordinal = reader.GetOrdinal(columnName)
            If reader.IsDBNull(ordinal) Then Return 0D
            Return Convert.ToDecimal(reader.GetValue(ordinal), CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    Private Shared Function SafeReaderString(reader As SqlDataReader, columnName As String) As String
        Try
            Dim ordinal = reader.GetOrdinal(columnName)
            If reader.IsDBNull(ordinal) Then Return ""
            Return Convert.ToString(reader.GetValue(ordinal), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function
End Class
