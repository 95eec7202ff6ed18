' Completes invoice drafts entered through a Telegram chat, then saves them as pending invoices
' and later approves them in the database. The Ensure…Resolved functions fill in currency, store,
' cost center and line prices. Each returns Nothing when the draft can move on. Otherwise it
' returns either a failure or a pick request, after saving a pending session that records
' MissingField and the offered options. ComputeTotals derives line quantities and amounts, and
' ValidateDraft checks them. SaveDraft then writes the number row, the TblFatora header and the
' lines in one transaction with DocumentWait set to 1. ApproveInvoice later clears DocumentWait
' and rebuilds the invoice's qaid rows in its own transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Builds the picker text as "code - name", using EntityId when SecondaryLabel is blank and
    ''' collapsing runs of whitespace in Label. For example, SecondaryLabel " A12 " and Label "Red
    ''' pen" give "A12 - Red pen". An empty Label leaves just the code.
    ''' </summary>
    Private Shared Function BuildItemSuggestionLabel(optionItem As VelratoSuggestionOption) As String
        Dim codeLabel As String = If(optionItem.SecondaryLabel, "").Trim()
        If codeLabel = "" Then codeLabel = optionItem.EntityId.ToString(CultureInfo.InvariantCulture)
        Dim itemName As String = Regex.Replace(If(optionItem.Label, "").Trim(), "\s+", " ")
        Dim label As String = If(itemName = "", codeLabel, codeLabel & " - " & itemName)
        ' Caps the label at 52 characters: 51 characters, with trailing spaces trimmed, followed
        ' by a one-character ellipsis.
        If label.Length > 52 Then label = label.Substring(0, 51).TrimEnd() & "…"
        Return label
    End Function
    Private Shared Sub NormalizeLineIndexes(draft As VelratoInvoiceEntryDraft)
        If draft Is Nothing OrElse draft.Items Is Nothing Then Return
        For i As Integer = 0 To draft.Items.Count - 1
            If draft.Items(i) Is Nothing Then Continue For
            draft.Items(i).LineIndex = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Acts only when the currency text is blank or a default alias. Other text is left untouched
    ''' for EnsureCurrencyResolved to resolve. Once it acts, CurrSarf is always set to 1, even if a
    ''' different positive value was already present.
    ''' </summary>
    Private Shared Sub EnsureDefaultCurrency(draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext)
        If draft.CurrID > 0 AndAlso draft.CurrSarf > 0 Then Return
        If String.IsNullOrWhiteSpace(draft.CurrencyText) OrElse IsDefaultCurrencyAlias(draft.CurrencyText) Then
            ' Starts from the draft's own CurrID, or 1 if it is not positive. The system currency
            ' overrides this when it is positive. Any exception from the lookup, including a CInt
            ' overflow on a very large id, is swallowed and leaves the earlier choice in place.
            Dim currId As Integer = If(draft.CurrID > 0, draft.CurrID, 1)
            Try
                Dim systemCurrId As Long? = SilaSchemaCatalog.GetSystemCurrencyId()
                If systemCurrId.HasValue AndAlso systemCurrId.Value > 0 Then currId = CInt(systemCurrId.Value)
            Catch
            End Try

            Dim currency As SilaInvoiceCurrencyInfo = LoadCurrencyById(currId, logContext)
            draft.CurrID = currId
            draft.CurrSarf = 1D
            ' A missing currency row gives the fixed fallback name. A loaded row whose CurrName is
            ' Nothing also gets it on the next line, because VB's string = treats Nothing as equal
            ' to "".
            draft.CurrName = If(currency Is Nothing, "دينار", currency.CurrName)
            If draft.CurrName = "" Then draft.CurrName = "دينار"
        End If
    End Sub
    ''' <summary>
    ''' Skips work when CurrID and CurrSarf are already positive. A resolved currency is applied
    ''' directly. Suggestions lead to a picker tied to a newly saved session. No match at all
    ''' returns a failure asking for a clearer currency name.
    ''' </summary>
    Private Shared Function EnsureCurrencyResolved(chatId As Long, draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft.CurrID > 0 AndAlso draft.CurrSarf > 0 Then Return Nothing
        Dim resolution As SilaInvoiceCurrencyResolution = ResolveCurrency(draft.CurrencyText, logContext)
        If resolution.ResolvedCurrency IsNot Nothing Then
            ApplyCurrency(draft, resolution.ResolvedCurrency)
            Return Nothing
        End If

        If resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            ' Sets MissingField before SaveDraftSession, so the stored draft shows which field the
            ' pending pick answers. The picker is keyed by the new session's SessionId.
            Dim currencyOptions As List(Of VelratoSuggestionOption) = ConvertOptions(resolution.Suggestions, PendingCurrency)
            draft.MissingField = PendingCurrency
            Dim currencyPendingSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingCurrency, currencyOptions)
            Dim currencyMarkup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(currencyPendingSession.SessionId, PendingCurrency, currencyOptions, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر العملة:", currencyMarkup, currencyPendingSession)
        End If

        Return SilaProcessResult.CreateFailure("لم أجد العملة المطلوبة. اكتب اسم العملة بشكل أوضح.", "")
    End Function

    ''' <summary>
    ''' A non-positive CurrSarf becomes 1. This way the local amounts in ComputeTotals and
    ''' SaveDraft, which are multiplied by CurrSarf, are never zeroed or negated, and
    ''' ValidateDraft's CurrSarf check passes.
    ''' </summary>
    Private Shared Sub ApplyCurrency(draft As VelratoInvoiceEntryDraft, currency As SilaInvoiceCurrencyInfo)
        draft.CurrID = currency.CurrID
        draft.CurrName = currency.CurrName
        draft.CurrSarf = If(currency.CurrSarf <= 0D, 1D, currency.CurrSarf)
    End Sub

    ''' <summary>
    ''' Tries, in order: an existing StoreId, filling a blank name by id lookup; then StoreText
    ''' resolution; then StoreText suggestions; then the full store list. Text that neither resolves
    ''' nor yields suggestions does not fail here. It falls through to the store list.
    ''' </summary>
    Private Shared Function EnsureStoreResolved(chatId As Long, draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft.StoreId > 0 Then
            If draft.StoreName = "" Then
                Dim resolvedStore As VelratoEntityRef = SilaStoreResolver.LookupById(draft.StoreId, Nothing)
                If resolvedStore IsNot Nothing Then draft.StoreName = If(resolvedStore.Name, "")
            End If
            Return Nothing
        End If

        If Not String.IsNullOrWhiteSpace(draft.StoreText) Then
            Dim resolution As SilaEntityResolutionResult = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = draft.StoreText}, logContext)
            If resolution IsNot Nothing AndAlso resolution.ResolvedEntity IsNot Nothing AndAlso resolution.ResolvedEntity.Id.HasValue Then
                draft.StoreId = resolution.ResolvedEntity.Id.Value
                draft.StoreName = If(resolution.ResolvedEntity.Name, "")
                Return Nothing
            End If
            If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
                Dim storeOptions As List(Of VelratoSuggestionOption) = ConvertOptions(resolution.Suggestions, PendingStore)
                draft.MissingField = PendingStore
                Dim storePendingSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingStore, storeOptions)
                Dim storeMarkup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(storePendingSession.SessionId, PendingStore, storeOptions, logContext)
                Return SilaProcessResult.CreateNeedUserPick("اختر مخزن الفاتورة:", storeMarkup, storePendingSession)
            End If
        End If

        ' With exactly one store, that store is chosen silently. With none, LoadDefaultStore is
        ' the last resort before failing. With two or more, the user picks from the whole list.
        Dim stores As List(Of VelratoSuggestionOption) = LoadStoreOptions(logContext)
        If stores.Count = 1 Then
            draft.StoreId = stores(0).EntityId
            draft.StoreName = If(stores(0).Label, "")
            Return Nothing
        ElseIf stores.Count = 0 Then
            Dim defaultStore As VelratoEntityRef = LoadDefaultStore(logContext)
            If defaultStore IsNot Nothing AndAlso defaultStore.Id.HasValue Then
                draft.StoreId = defaultStore.Id.Value
                draft.StoreName = If(defaultStore.Name, "")
                Return Nothing
            End If
            Return SilaProcessResult.CreateFailure("لم أجد مخازن متاحة لاختيار مخزن الفاتورة.", "")
        End If

        ' Reached only when there are at least two stores and nothing more specific matched.
        draft.MissingField = PendingStore
        Dim pendingSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingStore, stores)
        Dim markup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(pendingSession.SessionId, PendingStore, stores, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر مخزن الفاتورة:", markup, pendingSession)
    End Function

    ''' <summary>
    ''' The cost center is optional unless IsCostCenterRequired says otherwise. An existing id, or
    ''' blank text, returns Nothing unless the id is 0 and the field is required. Text with no id is
    ''' resolved by name, and the resolved id, name and code are copied together.
    ''' </summary>
    Private Shared Function EnsureCostCenterResolved(chatId As Long, draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        If draft.CostCenterId > 0 OrElse String.IsNullOrWhiteSpace(draft.CostCenterText) Then
            If draft.CostCenterId = 0 AndAlso IsCostCenterRequired() Then
                draft.MissingField = PendingCostCenter
                ' Passes no options and no keyboard, so the user is asked to type the cost center
                ' rather than choose from a list.
                Dim ccPendingSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingCostCenter, Nothing)
                Return SilaProcessResult.CreateNeedUserPick("مركز التكلفة مطلوب. أدخل مركز التكلفة.", Nothing, ccPendingSession)
            End If
            Return Nothing
        End If

        Dim resolution As SilaEntityResolutionResult = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = draft.CostCenterText}, logContext)
        If resolution IsNot Nothing AndAlso resolution.ResolvedEntity IsNot Nothing AndAlso resolution.ResolvedEntity.Id.HasValue Then
            draft.CostCenterId = resolution.ResolvedEntity.Id.Value
            draft.CostCenterName = If(resolution.ResolvedEntity.Name, "")
            draft.CostCenterCode = If(resolution.ResolvedEntity.Code, "")
            Return Nothing
        End If

        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            Dim options As List(Of VelratoSuggestionOption) = ConvertOptions(resolution.Suggestions, PendingCostCenter)
            draft.MissingField = PendingCostCenter
            Dim ccS As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingCostCenter, options)
            Dim ccM As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(ccS.SessionId, PendingCostCenter, options, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر مركز التكلفة:", ccM, ccS)
        End If

        ' The user's own CostCenterText is quoted back in the failure message so they can see what
        ' failed to match.
        Return SilaProcessResult.CreateFailure("لم أجد مركز تكلفة مطابقاً لـ """ & draft.CostCenterText & """.", "")
    End Function

    ''' <summary>
    ''' Walks lines in list order and stops at the first line whose price is neither positive nor
    ''' inferable. That line's zero-based index is stored in MissingItemIndex. Each call asks for at
    ''' most one price. Lines priced earlier are skipped, so calling it again continues from where
    ''' it stopped.
    ''' </summary>
    Private Shared Function EnsurePricesResolved(chatId As Long, draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As SilaProcessResult
        ' ── أول صنف يحتاج سعراً ولم يُزوَّد به – نسأل المستخدم ────────
        For i As Integer = 0 To draft.Items.Count - 1
            Dim line As VelratoInvoiceEntryLineDraft = draft.Items(i)
            If line Is Nothing Then Continue For
            If line.Price.HasValue AndAlso line.Price.Value > 0D Then Continue For

            Dim priceProvenance As String = ""
            ' An inferred price is rounded to 3 decimals and accepted even if it is zero.
            ' ValidateDraft's positive-price check then reports such a line.
            Dim inferredPrice As Decimal? = InferPrice(draft, line, logContext, priceProvenance)
            If inferredPrice.HasValue Then
                line.Price = Decimal.Round(inferredPrice.Value, 3)
                Continue For
            End If

            draft.MissingField = PendingPrice
            draft.MissingItemIndex = i
            Dim prcS As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingPrice, Nothing)
            Dim itemLabel As String = BuildMissingPriceMessage(line, i)
            Return SilaProcessResult.CreateNeedUserPick(itemLabel, Nothing, prcS)
        Next
        Return Nothing

    End Function

    Private Shared Function BuildMissingPriceMessage(line As VelratoInvoiceEntryLineDraft, itemIndex As Integer) As String
        Dim itemLabel As String = ""
        If line IsNot Nothing Then
            itemLabel = (If(line.ItemName, "")).Trim()
            If itemLabel = "" Then itemLabel = (If(line.ItemText, "")).Trim()
        End If
        If itemLabel = "" Then itemLabel = "السطر رقم " & (itemIndex + 1).ToString(CultureInfo.InvariantCulture)
        Return "الصنف «" & itemLabel & "» يحتاج سعراً." & Environment.NewLine & "اكتب السعر للمتابعة."
    End Function

    ''' <summary>
    ''' Writes derived values back onto each line. A non-positive UnitKmia or FatoraKmia is set to
    ''' 1. A missing price counts as 0 but line.Price itself is not changed. Example: FatoraKmia 2,
    ''' UnitKmia 12, price 5.5 and CurrSarf 1500 give Kmia 24, LocalPrice 8250 and LineTotal 11. For
    ''' MainFormType 2, ItemCost is 8250 / 12 = 687.5.
    ''' </summary>
    Private Shared Sub ComputeTotals(draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext)
        For Each line As VelratoInvoiceEntryLineDraft In draft.Items
            If line Is Nothing Then Continue For
            Dim price As Decimal = Decimal.Round(line.Price.GetValueOrDefault(), 3)
            If line.UnitKmia <= 0D Then line.UnitKmia = 1D
            If line.FatoraKmia <= 0D Then line.FatoraKmia = 1D
            line.Kmia = Decimal.Round(line.FatoraKmia * line.UnitKmia, 3)
            line.LocalPrice = Decimal.Round(price * draft.CurrSarf, 3)
            ' LineTotal stays in the invoice currency and is not multiplied by CurrSarf, unlike
            ' LocalPrice and ItemCost.
            line.LineTotal = Decimal.Round(price * line.FatoraKmia, 3)
            If draft.MainFormType = 2 Then
                ' UnitKmia is at least 1 here because of the coercion above, so this division
                ' cannot be by zero.
                line.ItemCost = Decimal.Round((price * draft.CurrSarf) / line.UnitKmia, 3)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns at the first failed check and puts its text in message, checking the header fields
    ''' before the lines. Price failures also set MissingField and MissingItemIndex, so the caller
    ''' can ask for that line's price just as EnsurePricesResolved does.
    ''' </summary>
    Private Shared Function ValidateDraft(draft As VelratoInvoiceEntryDraft, ByRef message As String, logContext As SilaAiLogContext) As Boolean
        If draft Is Nothing Then
            message = "مسودة الفاتورة غير صالحة."
            Return False
        End If
        If draft.MainFormType <> 1 AndAlso draft.MainFormType <> 2 Then
            message = "المرحلة الحالية تدعم فاتورة مبيعات وفاتورة مشتريات فقط."
            Return ValidationFailed(message, logContext)
        End If
        If draft.SheetId <= 0 OrElse draft.SheetTblNoName = "" Then
            message = "لم يتم تحديد دفتر الفاتورة."
            Return ValidationFailed(message, logContext)
        End If
        ' Checks the table name without a connection or transaction. SaveDraft repeats the check
        ' on the escaped name inside its transaction.
        If Not IsSafeInvoiceNoTable(draft.SheetTblNoName, Nothing, Nothing) Then
            message = "جدول أرقام الفاتورة غير صالح للحفظ من Telegram."
            Return ValidationFailed(message, logContext)
        End If
        If draft.AccountId <= 0 Then
            message = "لم يتم تحديد الحساب."
            Return ValidationFailed(message, logContext)
        End If
        If Not IsLeafAccount(draft.AccountId) Then
            message = "هذا الحساب رئيسي، اختر حساباً تحليلياً."
            Return ValidationFailed(message, logContext)
        End If
        If draft.StoreId <= 0 Then
            message = "لم يتم تحديد المخزن."
            Return ValidationFailed(message, logContext)
        End If
        If draft.CurrID <= 0 OrElse draft.CurrSarf <= 0D Then
            message = "لم يتم تحديد العملة أو سعر الصرف."
            Return ValidationFailed(message, logContext)
        End If
        If draft.Items Is Nothing OrElse draft.Items.Count = 0 Then
            message = "لا توجد أصناف في الفاتورة."
            Return ValidationFailed(message, logContext)
        End If

        For i As Integer = 0 To draft.Items.Count - 1
            Dim line As VelratoInvoiceEntryLineDraft = draft.Items(i)
            ' A null line, or one with ItemId 0 or less, is reported by its 1-based position,
            ' since there may be no name to show.
            If line Is Nothing OrElse line.ItemId <= 0 Then
                message = "يوجد صنف غير محلول في السطر رقم " & (i + 1).ToString(CultureInfo.InvariantCulture) & "."
                Return ValidationFailed(message, logContext)
            End If
            If line.UnitID <= 0 OrElse line.UnitKmia <= 0D Then
                message = "لا توجد وحدة افتراضية للصنف: " & line.ItemName
                Return ValidationFailed(message, logContext)
            End If
            ' Kmia is the value ComputeTotals derives. On a draft that ComputeTotals has
            ' processed, these quantities are at least 1.
            If line.FatoraKmia <= 0D OrElse line.Kmia <= 0D Then
                message = "كمية الصنف يجب أن تكون أكبر من صفر: " & line.ItemName
                Return ValidationFailed(message, logContext)
            End If
            ' Every line that passes this point has a positive price. So the total check below
            ' only stops a draft whose lines are all priced when ComputeTotal still comes to 0 or
            ' less.
            If line.Price.HasValue AndAlso line.Price.Value > 0D Then Continue For
            draft.MissingField = PendingPrice
            draft.MissingItemIndex = i
            message = "السعر غير محدد للصنف: " & line.ItemName
            Return ValidationFailed(message, logContext)
        Next

        ' If a zero or missing price is found at this stage, it is reported with the same wording
        ' and MissingItemIndex as EnsurePricesResolved uses. Otherwise a generic zero-total
        ' message is returned.
        If ComputeTotal(draft) <= 0D Then
            Dim firstMissingPriceIndex As Integer = FindFirstMissingOrZeroPriceIndex(draft)
            If firstMissingPriceIndex >= 0 Then
                draft.MissingField = PendingPrice
                draft.MissingItemIndex = firstMissingPriceIndex
                message = BuildMissingPriceMessage(draft.Items(firstMissingPriceIndex), firstMissingPriceIndex)
                Return ValidationFailed(message, logContext)
            End If
            message = "إجمالي الفاتورة صفر. لا يمكن الحفظ."
            Return ValidationFailed(message, logContext)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Always returns False, so each check can end with a single Return ValidationFailed(...).
    ''' </summary>
    Private Shared Function ValidationFailed(message As String, logContext As SilaAiLogContext) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Throws before opening anything if there is no connection string. The discount is floored at
    ''' 0 and the net at 0. Each local figure is CurrSarf times its invoice-currency figure, rounded
    ''' separately. Example: total 100, discount 120 and CurrSarf 1.5 give net 0, local total 150,
    ''' local discount 180 and local net 0.
    ''' </summary>
    Private Shared Function SaveDraft(draft As VelratoInvoiceEntryDraft, logContext As SilaAiLogContext) As VelratoInvoiceEntrySaveResult
        Dim connectionString As String = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")
        End If

        Dim result As New VelratoInvoiceEntrySaveResult()
        ' The connection string is kept on the result as CapturedPrintSource.
        result.CapturedPrintSource = connectionString
        Dim userId As Integer = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("invoice_entry", userId, logContext)
        Dim now As Date = Date.Now
        Dim invoiceTotal As Decimal = Decimal.Round(ComputeTotal(draft), 3)
        Dim invoiceDiscount As Decimal = Decimal.Round(Math.Max(0D, draft.Discount), 3)
        Dim invoiceNet As Decimal = Decimal.Round(Math.Max(0D, invoiceTotal - invoiceDiscount), 3)
        Dim localTotal As Decimal = Decimal.Round(invoiceTotal * draft.CurrSarf, 3)
        Dim localDiscount As Decimal = Decimal.Round(invoiceDiscount * draft.CurrSarf, 3)
        Dim localNet As Decimal = Decimal.Round(invoiceNet * draft.CurrSarf, 3)

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    ' The escaped table name is rechecked on the open connection inside the
                    ' transaction before any row is written.
                    Dim invoiceTable As String = SafeSqlTableName(draft.SheetTblNoName)
                    If Not IsSafeInvoiceNoTable(invoiceTable, connection, transaction) Then
                        Throw New Exception("جدول أرقام الفاتورة غير صالح.")
                    End If

                    ' The first insert goes into the numbering table, with only SaveUser set. The
                    ' value InsertRow returns for FatoraID becomes the invoice id, which the
                    ' header and every line use.
                    result.FatoraID = CInt(InsertRow(connection, transaction, invoiceTable, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"SaveUser", userId}
                    }, "FatoraID"))
                    result.DocumentType = draft.SheetId

                    ' If no document number is produced, the FatoraID text is used instead, so
                    ' DocumentNo is never empty.
                    Dim documentNo As String = GetNextDocumentNo(connection, transaction, draft.SheetId, result.FatoraID)
                    If documentNo = "" Then documentNo = result.FatoraID.ToString(CultureInfo.InvariantCulture)
                    result.DocumentNo = documentNo

                    ' The header is stored as pending, with DocumentWait 1 and FatoraBusy 1. Paid
                    ' and remaining amounts are 0 and QaidID is 0. ApproveInvoice later fills in
                    ' the remaining amounts. Both DocumentDate and SaveDate take only the date
                    ' part of now, and SaveTime is formatted with the invariant culture.
                    Dim invoiceValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"FatoraID", result.FatoraID},
                        {"QaidID", 0},
                        {"DocumentType", draft.SheetId},
                        {"DocumentNo", documentNo},
                        {"DocumentDate", now.Date},
                        {"TreeID", draft.AccountId},
                        {"TreeCostID", draft.CostCenterId},
                        {"FromTreeCostID", 0},
                        {"ToTreeCostID", 0},
                        {"FatoraSarType", draft.FatoraSarType},
                        {"FatoraType", 0},
                        {"FatoraNote", CleanNote(draft.Note)},
                        {"FatoraTotal", localTotal},
                        {"FatoraAlkhasm", localDiscount},
                        {"FatoraAlsafy", localNet},
                        {"FatoraAlmadfo", 0},
                        {"FatoraAlbaqy", 0},
                        {"CurrFatoraTotal", invoiceTotal},
                        {"CurrFatoraAlkhasm", invoiceDiscount},
                        {"CurrFatoraAlsafy", invoiceNet},
                        {"CurrFatoraAlmadfo", 0},
                        {"CurrFatoraAlbaqy", 0},
                        {"CurrID", draft.CurrID},
                        {"CurrSarf", draft.CurrSarf},
                        {"DocumentWait", 1},
                        {"StoreID", draft.StoreId},
                        {"FromStoreID", 0},
                        {"ToStoreID", 0},
                        {"ShippingComID", 0},
                        {"GarmetraAmalID", 0},
                        {"TreeID_Mandob", 0},
                        {"MandobSarNisba", ""},
                        {"SaveUser", userId},
                        {"SaveDate", now.Date},
                        {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"FatoraBusy", 1},
                        {"Del", 0},
                        {"FatoraAlmadfoCard", 0},
                        {"CurrFatoraAlmadfoCard", 0},
                        {"TreeID_Card", 0}
                    }
                    InsertRow(connection, transaction, "TblFatora", invoiceValues, "")

                    ' Lines are inserted in list order, all sharing the same now timestamp and
                    ' result.
                    For Each line As VelratoInvoiceEntryLineDraft In draft.Items
                        InsertInvoiceLine(connection, transaction, draft, result, line, now)
                    Next

                    ' Commit happens only after the number row, header and every line are written.
                    ' Any exception rolls all of them back.
                    transaction.Commit()
                Catch ex As Exception
                    ' A failure during Rollback is swallowed so that Throw rethrows the original
                    ' exception.
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Works only on an invoice that is waiting: DocumentWait 0 means it is already approved and
    ''' any other value is refused. Only MainFormType 1 and 2 are handled. The update, the qaid
    ''' rebuild and, for type 1, the SilaMarbleWaste sync all run in one transaction.
    ''' </summary>
    Private Shared Function ApproveInvoice(draft As SilaInvoiceApprovalDraft, logContext As SilaAiLogContext) As VelratoInvoiceEntrySaveResult
        If draft Is Nothing Then Throw New Exception("مسودة اعتماد الفاتورة غير صالحة.")

        Dim connectionString As String = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")

        Dim result As New VelratoInvoiceEntrySaveResult()
        result.CapturedPrintSource = connectionString
        Dim userId As Integer = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("invoice_approval", userId, logContext)
        Dim now As DateTime = DateTime.Now

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            Using transaction As SqlTransaction = connection.BeginTransaction()
                Try
                    ' The approval context is loaded through the same connection and transaction,
                    ' so the status checks below see the same transaction's view of the row.
                    Dim invoice As SilaInvoiceApprovalContext = LoadApprovalContextForUpdate(connection, transaction, draft)
                    If invoice Is Nothing Then
                        Throw New Exception("لم أجد الفاتورة المنتظرة المطلوب اعتمادها.")
                    End If

                    If invoice.DocumentWait = 0 Then
                        Throw New Exception("الفاتورة معتمدة مسبقاً.")
                    ElseIf invoice.DocumentWait <> 1 Then
                        Throw New Exception("الفاتورة ليست في حالة انتظار ولا يمكن اعتمادها من Telegram.")
                    End If

                    If invoice.MainFormType <> 1 AndAlso invoice.MainFormType <> 2 Then
                        Throw New Exception("اعتماد هذا النوع من الفواتير من Telegram غير مدعوم حالياً.")
                    End If

                    result.FatoraID = invoice.FatoraID
                    result.DocumentNo = invoice.DocumentNo
                    result.DocumentType = invoice.SheetId

                    ' The WHERE clause also requires DocumentWait 1 and Del not 1, so an invoice
                    ' already approved or deleted is not changed. Remaining amounts are set to the
                    ' net: invoice.Net in the invoice currency, and invoice.Net times CurrSarf
                    ' rounded to 3 decimals in local terms. Paid amounts are reset to 0.
                    ExecuteNonQuery(connection, transaction, "UPDATE TblFatora
SET DocumentWait = 0,
    CurrFatoraAlmadfo = 0,
    CurrFatoraAlmadfoCard = 0,
    CurrFatoraAlbaqy = @curr_net,
    FatoraAlmadfo = 0,
    FatoraAlmadfoCard = 0,
    FatoraAlbaqy = @local_net,
    Del = 0
WHERE FatoraID = @fatora_id
  AND DocumentType = @document_type
  AND ISNULL(Del, 0) <> 1
  AND ISNULL(DocumentWait, 0) = 1",
        New SqlParameter("@curr_net", SqlDbType.Decimal) With {.Value = invoice.Net},
        New SqlParameter("@local_net", SqlDbType.Decimal) With {.Value = Decimal.Round(invoice.Net * invoice.CurrSarf, 3)},
        New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = invoice.FatoraID},
        New SqlParameter("@document_type", SqlDbType.Int) With {.Value = invoice.SheetId})

                    ' Gets or creates the qaid number and clears this invoice's existing qaid
                    ' rows. It then builds and validates the new lines before inserting them.
                    ' Validation runs before the first insert, so lines that fail it never reach
                    ' the table. Each inserted row takes the invoice's TreeCostID, CurrID and
                    ' CurrSarf.
                    If ShouldCreateInvoiceQaid(invoice) Then
                        result.QaidID = EnsureApprovalQaidNo(connection, transaction, invoice, userId, now)
                        DeleteInvoiceQaidRows(connection, transaction, invoice.FatoraID, invoice.SheetId, result.QaidID, False)

                        Dim qaidLines As List(Of SilaInvoiceQaidLine) = BuildApprovalQaidLines(invoice)
                        ValidateQaidLines(qaidLines)
                        For Each qaidLine As SilaInvoiceQaidLine In qaidLines
                            InsertInvoiceQaidRow(connection, transaction, result.QaidID, invoice.SheetId, invoice.FatoraID, qaidLine.TreeID, invoice.TreeCostID, qaidLine.Ma, qaidLine.Da, qaidLine.CurrMa, qaidLine.CurrDa, invoice.CurrID, invoice.CurrSarf, qaidLine.Note)
                        Next
                    Else
                        ' When no qaid is wanted, the invoice's rows are removed and
                        ' TblFatora.QaidID is reset to 0, so the header does not point at a qaid.
                        DeleteInvoiceQaidRows(connection, transaction, invoice.FatoraID, invoice.SheetId, invoice.QaidID, True)
                        ExecuteNonQuery(connection, transaction, "UPDATE TblFatora SET QaidID=0 WHERE FatoraID=@fatora_id AND DocumentType=@document_type", New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = invoice.FatoraID}, New SqlParameter("@document_type", SqlDbType.Int) With {.Value = invoice.SheetId})
                        result.QaidID = 0
                    End If

                    ' SilaMarbleWaste.SynchronizeWithin runs inside the same transaction, only for
                    ' MainFormType 1, so its changes commit or roll back together with the
                    ' approval.
                    If invoice.MainFormType = 1 Then
                        SilaMarbleWaste.SynchronizeWithin(connection, transaction, invoice.FatoraID, invoice.SheetId, userId)
                    End If

                    transaction.Commit()
                Catch ex As Exception
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        Return result
    End Function

End Class
