' Takes a receipt draft collected over a Telegram chat, fills in its debit and credit accounts,
' cost center and currency, checks it, and saves it as a receipt and a journal entry. Each Ensure
' method returns Nothing once its field is settled. Otherwise it sets draft.MissingField, saves a
' pending session (with picker options when there are any) and returns a NeedUserPick result, so
' the caller stops and waits for the user. ValidateDraft checks the finished draft again,
' including the side rules on the actual accounts, and SaveDraft writes the receipt, entry header
' and entry lines in one transaction. Balance updates and PDF generation then work from the IDs in
' the save result, and the PDF step uses the captured connection string to refuse reading from a
' different database.
Imports System.Data

Partial Public NotInheritable Class SilaReceiptEntryService

    ''' <summary>
    ''' Resolves one side of the receipt. The side is "credit" when it matches case-insensitively,
    ''' and any other value is treated as debit. Three paths are tried in order: a preset account ID
    ''' from a button, an empty account text (which falls back to a default cashbox or a plain
    ''' prompt), and free text resolved through ResolveLeafAccount. It returns Nothing when the side
    ''' ends up with an account ID, and a NeedUserPick result otherwise.
    ''' </summary>
    Private Shared Function EnsureAccountResolved(chatId As Long,
                                                   draft As VelratoReceiptEntryDraft,
                                                   side As String,
                                                   logContext As SilaAiLogContext) As SilaProcessResult
        Dim isCredit As Boolean = String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase)
        Dim accountId As Integer = If(isCredit, draft.CreditAccountId, draft.DebitAccountId)
        ' An ID that is already set returns at once, with no rule check here; ValidateDraft is
        ' where such IDs are checked against the side rules again.
        If accountId > 0 Then Return Nothing

        ' الضابط حاضر من أول لحظة: زر الحساب القادم عبر الواجهة لا يعني تجاوز الرقابة.
        Dim rule As SilaReceiptSideRule = LoadSideRule(draft, side, logContext)

        ' The pending key names the field that the saved session and the picker buttons refer to,
        ' so a later pick fills this same side.
        Dim missingKey As String = If(isCredit, PendingCreditAccount, PendingDebitAccount)
        Dim presetAccountId As Integer = If(isCredit, draft.PresetCreditAccountId, draft.PresetDebitAccountId)

        If presetAccountId > 0 Then
            ' وصل حساب من الواجهة التي عرضت الاقتراحات المسموحة؛ تكرار الفحص للدفاع في العمق.
            If isCredit Then
                ' The preset is cleared before it is checked, so each preset ID is used only once.
                ' After a refusal, the next call takes the text path and does not retry the same
                ' ID.
                draft.PresetCreditAccountId = 0
            Else
                draft.PresetDebitAccountId = 0
            End If

            Dim account As SilaReceiptAccountInfo = LoadAccountById(presetAccountId, logContext)
            Dim refusal As String
            Dim pickerOptions As New List(Of VelratoSuggestionOption)
            If account Is Nothing Then
                ' The preset ID no longer loads as an account, so the refusal text comes from
                ' DescribeUnavailableAccount and no picker options are built here.
                refusal = DescribeUnavailableAccount(presetAccountId, logContext)
            ElseIf Not account.IsLeaf Then
                ' الحساب الرئيسي ليس حساباً تحليلياً؛ يُرفض مباشرة مع عرض الفروع التحليلية تحته.
                refusal = "«" & account.TreeName & "» حساب رئيسي، اختر حساباً تحليلياً تحته."
                pickerOptions = BuildAccountOptions(LoadChildAccounts(account.TreeId, logContext), missingKey)
            Else
                ' A leaf account is judged by the same side rule as typed accounts. RuleRefusal
                ' returns an empty string when the account is allowed.
                refusal = RuleRefusal(account, rule, draft, side, logContext)
            End If

            ' An empty refusal means the account is accepted. The side text is replaced with the
            ' account's tree name, so the stored text matches the chosen account.
            If refusal = "" Then
                ApplyAccount(draft, side, account, logContext)
                If isCredit Then
                    draft.CreditAccountText = account.TreeName
                Else
                    draft.DebitAccountText = account.TreeName
                End If
                Return Nothing
            End If

            ' When no child options were built (an unavailable account, a rule refusal, or a
            ' parent account with no children) and the rule is restricted, the rule's allowed
            ' accounts are offered instead.
            If pickerOptions.Count = 0 AndAlso rule.Restricted Then
                pickerOptions = BuildAccountOptions(LoadRuleAccounts(rule, logContext), missingKey)
            End If

            ' The refused account's text is cleared so the text path does not resolve the same
            ' name again on the next pass.
            If isCredit Then
                draft.CreditAccountText = ""
            Else
                draft.DebitAccountText = ""
            End If
            draft.MissingField = missingKey
            Dim presetSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, missingKey, pickerOptions)
            Dim presetMarkup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = Nothing
            ' Inline buttons are built only when there are options. Without them the user gets the
            ' side prompt followed by the refusal reason on a new line.
            If pickerOptions.Count > 0 Then
                presetMarkup = VelratoTelegramInlinePicker.BuildPicker(presetSession.SessionId, missingKey, pickerOptions, logContext)
            End If
            Return SilaProcessResult.CreateNeedUserPick(GetReceiptAccountPrompt(draft.ReceiptKind, side) & Environment.NewLine & refusal, presetMarkup, presetSession)
        End If

        Dim accountText As String = If(isCredit, draft.CreditAccountText, draft.DebitAccountText)
        If String.IsNullOrWhiteSpace(accountText) Then
            ' An empty account text is not asked about at once: DefaultCashbox may pick an account
            ' from the rule, the draft and the side. When it does, the side is filled with no user
            ' prompt.
            Dim defaultCashbox As SilaReceiptAccountInfo = Me_DefaultCashbox(rule, draft, side, logContext)
            If defaultCashbox IsNot Nothing Then
                ApplyAccount(draft, side, defaultCashbox, logContext)
                If isCredit Then
                    draft.CreditAccountText = defaultCashbox.TreeName
                Else
                    draft.DebitAccountText = defaultCashbox.TreeName
                End If
                Return Nothing
            End If
            ' With no default available, the user is asked for the account with no suggestions,
            ' and the session is saved with no options.
            draft.MissingField = If(isCredit, PendingCreditAccount, PendingDebitAccount)
            Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, draft.MissingField, Nothing)
            Dim prompt As String = GetReceiptAccountPrompt(draft.ReceiptKind, side)
            LogReceiptAccountPrompt(side, draft, prompt, 0, logContext)
            Return SilaProcessResult.CreateNeedUserPick(prompt, Nothing, session)
        End If

        ' The cleaned phrase replaces the text only when it is non-empty and differs ignoring
        ' case. A phrase that cleans down to nothing keeps its raw text for resolution.
        Dim cleanedAccount As String = CleanAccountPhrase(accountText)
        If cleanedAccount <> "" AndAlso Not String.Equals(cleanedAccount, accountText, StringComparison.OrdinalIgnoreCase) Then
            If isCredit Then
                draft.CreditAccountText = cleanedAccount
            Else
                draft.DebitAccountText = cleanedAccount
            End If
            accountText = cleanedAccount
        End If

        ' ResolveLeafAccount also gets the rule, draft and side. A Nothing result is treated as an
        ' empty resolution, which falls through to the prompt below.
        Dim resolution As SilaReceiptAccountResolution = ResolveLeafAccount(accountText, If(isCredit, PendingCreditAccount, PendingDebitAccount), logContext, rule, draft, side)
        If resolution Is Nothing Then resolution = New SilaReceiptAccountResolution()

        ' Unlike the preset path, a resolved text account keeps the user's text and does not
        ' overwrite it with the tree name.
        If resolution.ResolvedAccount IsNot Nothing Then
            ApplyAccount(draft, side, resolution.ResolvedAccount, logContext)
            Return Nothing
        End If

        Dim selectedMissingField As String = If(isCredit, PendingCreditAccount, PendingDebitAccount)
        draft.MissingField = selectedMissingField

        ' A null suggestion list becomes an empty one, so the count checks below work on every
        ' path.
        Dim suggestions As List(Of VelratoSuggestionOption) = If(resolution.Suggestions, New List(Of VelratoSuggestionOption))
        Dim suggestionSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, selectedMissingField, suggestions)
        Dim accountMarkup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = Nothing

        If suggestions.Count > 0 Then
            accountMarkup = VelratoTelegramInlinePicker.BuildPicker(suggestionSession.SessionId, selectedMissingField, suggestions, logContext)
        End If

        Dim accountPrompt As String = BuildAccountSidePrompt(draft, side, resolution.Message, logContext)
        LogReceiptAccountPrompt(side, draft, accountPrompt, suggestions.Count, logContext)

        ' With no buttons to offer, the user is asked to type the correct account name. It is
        ' added on a new line only when the prompt is not blank.
        If suggestions.Count = 0 Then
            If accountPrompt.Trim() <> "" Then accountPrompt &= Environment.NewLine
            accountPrompt &= "اكتب اسم الحساب الصحيح."
        End If

        Return SilaProcessResult.CreateNeedUserPick(accountPrompt, accountMarkup, suggestionSession)
    End Function

    ''' <summary>
    ''' Forwards directly to DefaultCashbox with the same arguments.
    ''' </summary>
    Private Shared Function Me_DefaultCashbox(rule As SilaReceiptSideRule,
                                              draft As VelratoReceiptEntryDraft,
                                              side As String,
                                              logContext As SilaAiLogContext) As SilaReceiptAccountInfo
        Return DefaultCashbox(rule, draft, side, logContext)
    End Function

    ''' <summary>
    ''' Writes the account's TreeId, TreeNum and TreeName into the ID, code and name fields of one
    ''' side. It uses the same case-insensitive "credit" test as the callers, so any other side
    ''' value fills the debit fields.
    ''' </summary>
    Private Shared Sub ApplyAccount(draft As VelratoReceiptEntryDraft,
                                     side As String,
                                     account As SilaReceiptAccountInfo,
                                     logContext As SilaAiLogContext)
        If String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase) Then
            draft.CreditAccountId = account.TreeId
            draft.CreditAccountCode = account.TreeNum
            draft.CreditAccountName = account.TreeName
        Else
            draft.DebitAccountId = account.TreeId
            draft.DebitAccountCode = account.TreeNum
            draft.DebitAccountName = account.TreeName
        End If

        LogAccountSideSelectionApplied(side, account, logContext)
    End Sub

    ''' <summary>
    ''' Builds the side prompt, then adds the trimmed detail message on a new line. A null draft
    ''' uses an empty receipt kind. A null or blank detail adds nothing, so a detail of "  no match
    ''' " yields the prompt, a new line, then "no match".
    ''' </summary>
    Private Shared Function BuildAccountSidePrompt(draft As VelratoReceiptEntryDraft,
                                                    side As String,
                                                    detailMessage As String,
                                                    logContext As SilaAiLogContext) As String
        Dim prompt As String = GetReceiptAccountPrompt(If(draft Is Nothing, "", draft.ReceiptKind), side)
        Dim detail As String = If(detailMessage, "").Trim()
        If detail <> "" Then prompt &= Environment.NewLine & detail

        Return prompt
    End Function

    ''' <summary>
    ''' Gives the order in which the two sides are resolved: payment receipts start with debit, and
    ''' every other receipt starts with credit.
    ''' </summary>
    Private Shared Function GetReceiptAccountResolutionOrder(draft As VelratoReceiptEntryDraft) As List(Of String)
        Dim result As New List(Of String)()

        If IsPaymentReceipt(draft) Then
            result.Add("debit")
            result.Add("credit")
        Else
            result.Add("credit")
            result.Add("debit")
        End If

        Return result
    End Function

    ''' <summary>
    ''' A draft counts as a payment receipt when ReceiptKind, trimmed, equals "payment" ignoring
    ''' case, or when FormTypeNumber is 9. A null draft is not a payment, so it gets the
    ''' credit-first order.
    ''' </summary>
    Private Shared Function IsPaymentReceipt(draft As VelratoReceiptEntryDraft) As Boolean
        If draft Is Nothing Then Return False
        If String.Equals(If(draft.ReceiptKind, "").Trim(), "payment", StringComparison.OrdinalIgnoreCase) Then Return True
        Return draft.FormTypeNumber = 9
    End Function

    ''' <summary>
    ''' The wording depends only on the side. "credit" asks for the creditor or payer account, and
    ''' any other value asks for the debtor or recipient account.
    ''' </summary>
    Private Shared Function GetReceiptAccountPrompt(documentKind As String,
                                                    accountSide As String) As String
        If String.Equals(accountSide, "credit", StringComparison.OrdinalIgnoreCase) Then
            Return "أدخل الحساب الدائن / الدافع"
        End If

        Return "أدخل الحساب المدين / المستلم"
    End Function

    Private Shared Sub LogReceiptAccountPrompt(side As String,
                                               draft As VelratoReceiptEntryDraft,
                                               prompt As String,
                                               suggestionCount As Integer,
                                               logContext As SilaAiLogContext)
        If String.Equals(side, "credit", StringComparison.OrdinalIgnoreCase) Then
            Exit Sub
        End If
    End Sub

    Private Shared Sub LogAccountSideSelectionApplied(side As String,
                                                      account As SilaReceiptAccountInfo,
                                                      logContext As SilaAiLogContext)
    End Sub

    ''' <summary>
    ''' Settles the cost center. When an ID is set or no text was given, the only question left is
    ''' whether a cost center is required. Otherwise the typed text is resolved, offered as a pick,
    ''' or reported as not found.
    ''' </summary>
    Private Shared Function EnsureCostCenterResolved(chatId As Long,
                                                     draft As VelratoReceiptEntryDraft,
                                                     logContext As SilaAiLogContext) As SilaProcessResult
        If draft.CostCenterId > 0 OrElse String.IsNullOrWhiteSpace(draft.CostCenterText) Then
            ' With no ID and no text, a required cost center becomes a pending field with no
            ' suggestions; when it is not required, an ID of 0 is left as is.
            If draft.CostCenterId = 0 AndAlso IsCostCenterRequired() Then
                draft.MissingField = PendingCostCenter
                Dim requiredCostSession As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingCostCenter, Nothing)
                Return SilaProcessResult.CreateNeedUserPick("مركز التكلفة مطلوب. أدخل مركز التكلفة.", Nothing, requiredCostSession)
            End If

            Return Nothing
        End If

        ' A resolved entity without an ID value counts as unresolved, so it falls through to the
        ' suggestions check.
        Dim result As SilaEntityResolutionResult = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = draft.CostCenterText}, logContext)
        If result IsNot Nothing AndAlso result.ResolvedEntity IsNot Nothing Then
            If result.ResolvedEntity.Id.HasValue Then
                draft.CostCenterId = result.ResolvedEntity.Id.Value
                ' A null name or code from the resolver is stored as an empty string.
                draft.CostCenterName = If(result.ResolvedEntity.Name, "")
                draft.CostCenterCode = If(result.ResolvedEntity.Code, "")
                Return Nothing
            End If
        End If

        If result IsNot Nothing AndAlso result.Suggestions IsNot Nothing AndAlso result.Suggestions.Count > 0 Then
            ' The resolver's suggestions are converted by ConvertOptions into picker options keyed
            ' to the cost center field.
            Dim costCenterSuggestions As List(Of VelratoSuggestionOption) = ConvertOptions(result.Suggestions, PendingCostCenter)
            draft.MissingField = PendingCostCenter
            Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingCostCenter, costCenterSuggestions)
            Dim markup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingCostCenter, costCenterSuggestions, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر مركز التكلفة.", markup, session)
        End If

        ' No match and no suggestions gives a failure, not a pick. No session is saved, and the
        ' draft's cost center text is left unchanged.
        Return SilaProcessResult.CreateFailure("لم أجد مركز تكلفة مطابقاً لـ """ & draft.CostCenterText & """.", "")
    End Function

    ''' <summary>
    ''' Fills in the system currency only when no currency ID is set and the currency text is empty
    ''' or is an alias that IsDefaultCurrencyAlias accepts. Any other text is left for
    ''' EnsureCurrencyResolved to look up.
    ''' </summary>
    Private Shared Sub EnsureDefaultCurrency(draft As VelratoReceiptEntryDraft,
                                             logContext As SilaAiLogContext)
        If draft.CurrID > 0 Then Exit Sub

        If Not String.IsNullOrWhiteSpace(draft.CurrencyText) Then
            If Not IsDefaultCurrencyAlias(draft.CurrencyText) Then
                Exit Sub
            End If
        End If

        ' The ID falls back to 1 when the catalog returns no value or a non-positive one, or
        ' throws; exceptions from the lookup are ignored.
        Dim currencyId As Integer = 1
        Try
            Dim systemCurrency As Long? = SilaSchemaCatalog.GetSystemCurrencyId()
            If systemCurrency.HasValue AndAlso systemCurrency.Value > 0 Then currencyId = CInt(systemCurrency.Value)
        Catch
        End Try

        Dim currency As SilaReceiptCurrencyInfo = LoadCurrencyById(currencyId, logContext)
        draft.CurrID = currencyId
        ' The default currency is always given an exchange rate of 1, so local amounts equal
        ' currency amounts in SaveDraft.
        draft.CurrSarf = 1D
        draft.CurrName = If(currency Is Nothing, "", currency.CurrName)

        ' The name falls back in this order: the loaded currency name, then the typed text
        ' trimmed, then a fixed currency name. For example, a currency that fails to load with a
        ' text of "  " ends up with the fixed name.
        If draft.CurrName = "" Then
            draft.CurrName = If(draft.CurrencyText, "").Trim()
            If draft.CurrName = "" Then draft.CurrName = "دينار"
        End If
    End Sub

    ''' <summary>
    ''' Settles the currency. An empty text goes to the system default. Otherwise ResolveCurrency
    ''' either picks one currency, offers suggestions, or neither, which yields a failure with no
    ''' saved session.
    ''' </summary>
    Private Shared Function EnsureCurrencyResolved(chatId As Long,
                                                   draft As VelratoReceiptEntryDraft,
                                                   logContext As SilaAiLogContext) As SilaProcessResult
        If draft.CurrID > 0 Then Return Nothing

        If String.IsNullOrWhiteSpace(draft.CurrencyText) Then
            EnsureDefaultCurrency(draft, logContext)
            Return Nothing
        End If

        Dim resolution As SilaReceiptCurrencyResolution = ResolveCurrency(draft.CurrencyText, logContext)
        If resolution.ResolvedCurrency IsNot Nothing Then
            ApplyCurrency(draft, resolution.ResolvedCurrency, logContext)
            Return Nothing
        End If

        ' The resolution's suggestions are passed straight to the session and the picker, without
        ' conversion.
        If resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            draft.MissingField = PendingCurrency
            Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingCurrency, resolution.Suggestions)
            Dim markup As Telegram.Bot.Types.ReplyMarkups.InlineKeyboardMarkup = VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingCurrency, resolution.Suggestions, logContext)
            Return SilaProcessResult.CreateNeedUserPick("اختر العملة.", markup, session)
        End If

        Return SilaProcessResult.CreateFailure("لم أجد العملة المطلوبة. اكتب اسم العملة بشكل أوضح.", "")
    End Function

    ''' <summary>
    ''' Copies the resolved currency into the draft. A rate that is not positive is replaced by 1,
    ''' so that, for example, a stored rate of 0 does not turn every local amount in SaveDraft into
    ''' zero.
    ''' </summary>
    Private Shared Sub ApplyCurrency(draft As VelratoReceiptEntryDraft,
                                     currency As SilaReceiptCurrencyInfo,
                                     logContext As SilaAiLogContext)
        draft.CurrID = currency.CurrID
        draft.CurrName = currency.CurrName
        draft.CurrSarf = If(currency.CurrSarf > 0, currency.CurrSarf, 1D)
    End Sub

    ''' <summary>
    ''' Checks the draft in a fixed order: the cheap field checks first, then the database lookups
    ''' of both accounts. The first failure puts its message in the ByRef message and returns False,
    ''' and full success clears the message. It can also change the draft by setting a non-positive
    ''' CurrSarf to 1.
    ''' </summary>
    Private Shared Function ValidateDraft(draft As VelratoReceiptEntryDraft,
                                          ByRef message As String,
                                          logContext As SilaAiLogContext) As Boolean
        If draft Is Nothing Then
            message = "مسودة الإيصال غير صالحة."
            Return False
        End If

        ' A receipt book must be identified by its sheet ID, form type and numbering-table name
        ' before anything else is checked.
        If draft.SheetId <= 0 OrElse draft.FormTypeNumber <= 0 OrElse draft.SheetTblNoName = "" Then
            message = "لم يتم تحديد دفتر الإيصال."
            Return ValidationFailed(message, logContext)
        End If

        ' The numbering table must pass IsSafeReceiptNoTable; SaveDraft runs the same check again
        ' inside its transaction.
        If Not IsSafeReceiptNoTable(draft.SheetTblNoName) Then
            message = "جدول أرقام الإيصال غير صالح للحفظ من Telegram."
            Return ValidationFailed(message, logContext)
        End If

        If draft.CreditAccountId <= 0 OrElse draft.DebitAccountId <= 0 Then
            message = "يجب تحديد الحساب الدائن والحساب المدين."
            Return ValidationFailed(message, logContext)
        End If

        ' The same account on both sides is refused even when both IDs are otherwise valid.
        If draft.CreditAccountId = draft.DebitAccountId Then
            message = "لا يمكن اختيار نفس الحساب في طرفي الإيصال."
            Return ValidationFailed(message, logContext)
        End If

        ' An amount must be present. A zero amount passes only when the discount is positive:
        ' Amount 0 with Discount 5 passes, Amount 0 with Discount 0 fails, and a missing Amount
        ' fails whatever the discount.
        If Not draft.Amount.HasValue OrElse (draft.Amount.Value <= 0 AndAlso draft.Discount <= 0) Then
            message = "قيمة الإيصال مطلوبة."
            Return ValidationFailed(message, logContext)
        End If

        If draft.CurrID <= 0 Then
            message = "لم يتم تحديد العملة."
            Return ValidationFailed(message, logContext)
        End If

        If draft.CurrSarf <= 0 Then draft.CurrSarf = 1D
        If IsCostCenterRequired() AndAlso draft.CostCenterId <= 0 Then
            message = "مركز التكلفة مطلوب قبل حفظ الإيصال."
            Return ValidationFailed(message, logContext)
        End If

        ' Both accounts are loaded again from the database, so an account removed or changed since
        ' it was picked fails here.
        Dim debitAccount As SilaReceiptAccountInfo = LoadAccountById(draft.DebitAccountId, logContext)
        Dim creditAccount As SilaReceiptAccountInfo = LoadAccountById(draft.CreditAccountId, logContext)
        If debitAccount Is Nothing OrElse creditAccount Is Nothing Then
            message = "تعذر التحقق من الحسابات."
            Return ValidationFailed(message, logContext)
        End If

        If Not debitAccount.IsLeaf OrElse Not creditAccount.IsLeaf Then
            message = "يجب اختيار حسابات تحليلية فقط."
            Return ValidationFailed(message, logContext)
        End If

        ' إعادة فحص الضوابط على الحسابات الفعلية بعد كل تعديل لاحق (المحادثة، الأزرار، أو إعادة كتابة الحساب).
        For Each accountPair As Tuple(Of String, SilaReceiptAccountInfo) In New Tuple(Of String, SilaReceiptAccountInfo)() {Tuple.Create("debit", debitAccount), Tuple.Create("credit", creditAccount)}
            ' Each side's own rule is loaded and applied through the same RuleRefusal used during
            ' resolution. Debit is checked first, so its refusal is the one reported when both
            ' sides fail.
            Dim refusal As String = RuleRefusal(accountPair.Item2, LoadSideRule(draft, accountPair.Item1, logContext), draft, accountPair.Item1, logContext)
            If refusal <> "" Then
                message = refusal
                Return ValidationFailed(message, logContext)
            End If
        Next

        ' When the account nature is enforced, the debit account must allow a debit nature (IsMa)
        ' and the credit account must allow a credit nature (IsDa).
        If ShouldEnforceAccountNature() Then
            If Not debitAccount.IsMa Then
                message = "الحساب المدين لا يسمح بطبيعة مدينة."
                Return ValidationFailed(message, logContext)
            End If

            If Not creditAccount.IsDa Then
                message = "الحساب الدائن لا يسمح بطبيعة دائنة."
                Return ValidationFailed(message, logContext)
            End If
        End If

        ' A discount is refused up front for form types that CanSaveDiscountForFormType rejects,
        ' in line with InsertQaidRows, which throws when no discount accounts are set for a form
        ' type.
        If draft.Discount > 0 AndAlso Not CanSaveDiscountForFormType(draft.FormTypeNumber) Then
            message = "لا يمكن حفظ الخصم لهذا الدفتر من Telegram قبل ضبط حسابات الخصم في النظام."
            Return ValidationFailed(message, logContext)
        End If

        message = ""
        Return True
    End Function

    ''' <summary>
    ''' Always returns False, so each check can end with a single Return ValidationFailed(...).
    ''' </summary>
    Private Shared Function ValidationFailed(message As String,
                                             logContext As SilaAiLogContext) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Saves the receipt in one SQL transaction: a numbering row, which issues the EsalID, then the
    ''' TblEsal row, the TblQaidNo header, a back-link from the receipt to the header, and the
    ''' TblQaid lines. It throws on any failure after rolling back, and returns the IDs only after
    ''' the commit.
    ''' </summary>
    Private Shared Function SaveDraft(draft As VelratoReceiptEntryDraft,
                                      logContext As SilaAiLogContext) As VelratoReceiptEntrySaveResult
        Dim connectionString As String = SilaSqlExecutor.GetConnectionString()
        ' A missing connection string throws rather than returning a failure result.
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")

        ' The connection string is kept as CapturedPrintSource so GenerateReceiptPdfAfterSave can
        ' detect that the active database has changed since the save.
        Dim result As New VelratoReceiptEntrySaveResult With {.CapturedPrintSource = connectionString}
        Dim saveUser As Integer = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("receipt_entry", saveUser, logContext)
        ' Amounts are rounded to 3 decimals, and each local amount is the rounded amount times the
        ' rate, rounded again. Decimal.Round rounds halves to even: 10.1234 at rate 1.5 gives
        ' 10.123, then 15.1845, then 15.184.
        Dim currencyAmount As Decimal = Decimal.Round(draft.Amount.GetValueOrDefault(), 3)
        Dim discountAmount As Decimal = Decimal.Round(draft.Discount, 3)
        Dim dinarAmount As Decimal = Decimal.Round(currencyAmount * draft.CurrSarf, 3)
        Dim dinarDiscount As Decimal = Decimal.Round(discountAmount * draft.CurrSarf, 3)
        ' One timestamp supplies every date and time field, so the receipt and its entry carry the
        ' same values.
        Dim nowDate As DateTime = DateTime.Now
        Dim note As String = CleanReceiptNote(draft.Note)

        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            Using tx As SqlClient.SqlTransaction = con.BeginTransaction()
                Try
                    ' The table name is cleaned and checked again inside the transaction,
                    ' independently of ValidateDraft.
                    Dim sheetTable As String = SafeSqlTableName(draft.SheetTblNoName)
                    If Not IsSafeReceiptNoTable(sheetTable) Then Throw New Exception("جدول أرقام الإيصال غير صالح.")

                    Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    values("SaveUser") = saveUser
                    ' Inserting a row with only SaveUser into the numbering table produces the new
                    ' EsalID that keys every row that follows.
                    result.EsalID = CInt(InsertRow(con, tx, sheetTable, values, "EsalID"))
                    ' A blank next document number falls back to the EsalID as invariant text.
                    Dim no As String = GetNextDocumentNo(con, tx, draft.SheetId, result.EsalID)
                    If no = "" Then no = result.EsalID.ToString(Globalization.CultureInfo.InvariantCulture)
                    result.DocumentNo = no
                    result.DocumentType = draft.SheetId

                    ' QaidID starts at 0 because the entry header does not exist yet; it is filled
                    ' in by the UPDATE after the header insert.
                    Dim esalValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"EsalID", result.EsalID},
                        {"QaidID", 0},
                        {"DocumentNo", no},
                        {"DocumentType", draft.SheetId},
                        {"FatoraID", 0},
                        {"FatoraType", 0},
                        {"FatoraMasrofID", 0},
                        {"ItemID", 0},
                        {"DocumentDate", nowDate.Date},
                        {"SaveDate", nowDate.Date},
                        {"SaveTime", nowDate.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)},
                        {"SaveUser", saveUser},
                        {"Del", 0},
                        {"DocumentWait", 0},
                        {"TreeID_ma", draft.DebitAccountId},
                        {"TreeID_da", draft.CreditAccountId},
                        {"TreeCostID", draft.CostCenterId},
                        {"TreeCostID_ma", draft.CostCenterId},
                        {"TreeCostID_da", draft.CostCenterId},
                        {"GarmetraAmalID", 0},
                        {"CurrID", draft.CurrID},
                        {"CurrSarf", draft.CurrSarf},
                        {"CurrEsalAlQema", currencyAmount},
                        {"CurrEsalAlkhasm", discountAmount},
                        {"EsalAlQema", dinarAmount},
                        {"EsalAlkhasm", dinarDiscount},
                        {"EsalNote", note}
                    }
                    InsertRow(con, tx, "TblEsal", esalValues, "")

                    ' The entry header points back to the receipt through DocumentID and
                    ' DocumentType, and its note is the sheet name followed by the EsalID.
                    Dim qaidValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"DocumentNo", no},
                        {"DocumentType", draft.SheetId},
                        {"DocumentID", result.EsalID},
                        {"DocumentDate", nowDate.Date},
                        {"QaidDate", nowDate.Date},
                        {"QaidNote", draft.SheetName & " رقم: " & result.EsalID.ToString(Globalization.CultureInfo.InvariantCulture)},
                        {"SaveDate", nowDate.Date},
                        {"SaveTime", nowDate.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)},
                        {"SaveUser", saveUser},
                        {"DocumentWait", 0},
                        {"Del", 0},
                        {"QaidDon", 0}
                    }
                    result.QaidID = CInt(InsertRow(con, tx, "TblQaidNo", qaidValues, "QaidID"))
                    ' Links the receipt to its entry header. It matches on both EsalID and
                    ' DocumentType, so only this book's receipt row is changed.
                    ExecuteNonQuery(con, tx,
                        "UPDATE TblEsal SET QaidID=@qaid_id WHERE EsalID=@esal_id AND DocumentType=@document_type",
                        New SqlClient.SqlParameter() {
                            New SqlClient.SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = result.QaidID},
                            New SqlClient.SqlParameter("@esal_id", SqlDbType.Int) With {.Value = result.EsalID},
                            New SqlClient.SqlParameter("@document_type", SqlDbType.Int) With {.Value = draft.SheetId}})

                    InsertQaidRows(con, tx, draft, result.QaidID, result.EsalID, currencyAmount, discountAmount, dinarAmount, dinarDiscount, note)
                    ' The commit runs only after all rows, including the discount lines, are
                    ' written, so a missing discount account rolls back the whole receipt.
                    tx.Commit()
                Catch
                    ' A failing rollback is ignored, so the bare Throw rethrows the original
                    ' exception with its stack.
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Updates the account balances for the committed entry, outside the save transaction. A
    ''' failure leaves the saved receipt in place and returns False with a message saying the
    ''' balances were not updated. A missing result or a non-positive QaidID returns False with an
    ''' empty message.
    ''' </summary>
    Private Shared Function UpdateAccountBalancesAfterCommit(saveResult As VelratoReceiptEntrySaveResult,
                                                             logContext As SilaAiLogContext,
                                                             ByRef failureMessage As String) As Boolean
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.QaidID <= 0 Then Return False

        Try
            TelvaBexModule.SetTreeMelsavelByQaidSync(CLng(saveResult.QaidID))
            Return True
        Catch ex As Exception
            failureMessage = "تم حفظ الإيصال والقيد، لكن تعذر تحديث أرصدة الحسابات."
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the receipt PDF from the saved EsalID and DocumentType. It returns Nothing with a
    ''' failure message when the IDs are incomplete, no detail rows are found, no file is produced,
    ''' or anything throws.
    ''' </summary>
    Private Shared Function GenerateReceiptPdfAfterSave(saveResult As VelratoReceiptEntrySaveResult,
                                                         logContext As SilaAiLogContext,
                                                         ByRef failureMessage As String) As SilaPdfExportResult
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.EsalID <= 0 OrElse saveResult.DocumentType <= 0 Then
            failureMessage = "بيانات الإيصال المحفوظ غير مكتملة لتوليد PDF."
            Return Nothing
        End If

        ' The PDF offer is registered before generation is attempted, so it is recorded even when
        ' generation later fails.
        SilaAgentCommitments.OfferDocumentPdf("receipt", saveResult.DocumentType, saveResult.EsalID, "")

        Try
            ' A save result with no captured source falls back to the current connection string,
            ' which then matches the runtime check below.
            Dim printSource As String = saveResult.CapturedPrintSource
            If String.IsNullOrWhiteSpace(printSource) Then
                printSource = SilaSqlExecutor.GetConnectionString()
            End If

            ' Both strings are normalised through SqlConnectionStringBuilder before an ordinal
            ' comparison, so only real differences count. A mismatch throws, and the catch turns
            ' it into the failure message "ReportCompanyChanged".
            Dim currentConnection As New SqlClient.SqlConnectionStringBuilder(printSource)
            Dim runtimeConnection As New SqlClient.SqlConnectionStringBuilder(SilaSqlExecutor.GetConnectionString())
            If Not String.Equals(currentConnection.ConnectionString, runtimeConnection.ConnectionString, StringComparison.Ordinal) Then
                Throw New InvalidOperationException("ReportCompanyChanged")
            End If

            ' The detail query runs inside the captured-read scope for the source that was saved
            ' to.
            Using SilaSqlExecutor.BeginCapturedReportRead(printSource)
                Dim plan As New SilaQueryPlan With {.Measure = "receipt_detail", .QueryShape = "single_lookup", .Action = "print"}
                Dim detailTable As DataTable = SilaSqlExecutor.Execute(SilaSqlSelectBuilder.BuildReceiptDetailForHeader(saveResult.EsalID, saveResult.DocumentType, logContext), logContext)
                If detailTable Is Nothing OrElse detailTable.Rows.Count = 0 Then
                    failureMessage = "لم أجد بيانات الإيصال بعد الحفظ لتوليد PDF."
                    Return Nothing
                End If

                Dim exportResult As SilaPdfExportResult = SilaReceiptDetailPdfExporter.Export(detailTable, plan, logContext)
                ' An export counts as successful only when the reported file exists on disk; only
                ' then is the PDF recorded against the receipt.
                If exportResult IsNot Nothing AndAlso System.IO.File.Exists(exportResult.DocumentPath) Then
                    SilaAgentCommitments.RecordLegacyDocumentPdf(exportResult.DocumentPath, "receipt", saveResult.DocumentType, saveResult.EsalID)
                    Return exportResult
                End If
                failureMessage = "تعذر توليد ملف PDF للإيصال."
                Return Nothing
            End Using
        Catch ex As Exception
            ' Any exception's message becomes the failure message, and no PDF result is returned.
            failureMessage = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the balanced journal lines. The debit account gets the local amount in ma and the
    ''' currency amount in Currma, and the credit account gets the same figures in da and Currda.
    ''' Per-side cost centers fall back to the draft's shared cost center when they have no value.
    ''' </summary>
    Private Shared Sub InsertQaidRows(con As SqlClient.SqlConnection,
                                      tx As SqlClient.SqlTransaction,
                                      draft As VelratoReceiptEntryDraft,
                                      qaidId As Integer,
                                      esalId As Integer,
                                      amount As Decimal,
                                      discount As Decimal,
                                      localAmount As Decimal,
                                      localDiscount As Decimal,
                                      note As String)
        Dim debitCostCenter As Integer = If(draft.DebitCostCenterId.HasValue, draft.DebitCostCenterId.Value, draft.CostCenterId)
        Dim creditCostCenter As Integer = If(draft.CreditCostCenterId.HasValue, draft.CreditCostCenterId.Value, draft.CostCenterId)

        InsertQaidRow(con, tx, qaidId, draft.SheetId, esalId, draft.DebitAccountId, debitCostCenter, localAmount, 0D, amount, 0D, draft.CurrID, draft.CurrSarf, note)
        InsertQaidRow(con, tx, qaidId, draft.SheetId, esalId, draft.CreditAccountId, creditCostCenter, 0D, localAmount, 0D, amount, draft.CurrID, draft.CurrSarf, note)

        If discount > 0 Then
            Dim discountDebit As Integer = 0
            Dim discountCredit As Integer = 0
            ' Form types 8 and 12 debit the runtime account TreeID_AlKhasmAlMasmoh and credit the
            ' receipt's credit account. Form type 9 debits the receipt's debit account and credits
            ' TreeID_AlKhasmAlMoktasab. For example, a discount of 5 at rate 1 on form 9 adds ma 5
            ' on the debit account and da 5 on TreeID_AlKhasmAlMoktasab.
            If draft.FormTypeNumber = 8 OrElse draft.FormTypeNumber = 12 Then
                discountDebit = GetRuntimeTreeDrValue("TreeID_AlKhasmAlMasmoh")
                discountCredit = draft.CreditAccountId
            ElseIf draft.FormTypeNumber = 9 Then
                discountDebit = draft.DebitAccountId
                discountCredit = GetRuntimeTreeDrValue("TreeID_AlKhasmAlMoktasab")
            End If
            ' Any other form type, or a runtime account that is not set, leaves an ID at zero. The
            ' exception then rolls back the whole save in SaveDraft.
            If discountDebit <= 0 OrElse discountCredit <= 0 Then Throw New Exception("حساب الخصم غير مضبوط في إعدادات النظام.")
            Dim discountNote As String = "خصم من [ " & draft.SheetName & " ] رقم: " & esalId.ToString(Globalization.CultureInfo.InvariantCulture)
            InsertQaidRow(con, tx, qaidId, draft.SheetId, esalId, discountDebit, debitCostCenter, localDiscount, 0D, discount, 0D, draft.CurrID, draft.CurrSarf, discountNote)
            InsertQaidRow(con, tx, qaidId, draft.SheetId, esalId, discountCredit, creditCostCenter, 0D, localDiscount, 0D, discount, draft.CurrID, draft.CurrSarf, discountNote)
        End If
    End Sub

    ''' <summary>
    ''' Inserts one TblQaid line with the local and currency amounts for one side. The same note is
    ''' written to both Note and RecNote.
    ''' </summary>
    Private Shared Sub InsertQaidRow(con As SqlClient.SqlConnection,
                                     tx As SqlClient.SqlTransaction,
                                     qaidId As Integer,
                                     documentType As Integer,
                                     documentId As Integer,
                                     treeId As Integer,
                                     treeCostId As Integer,
                                     ma As Decimal,
                                     da As Decimal,
                                     currMa As Decimal,
                                     currDa As Decimal,
                                     currId As Integer,
                                     currSarf As Decimal,
                                     note As String)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId},
            {"DocumentType", documentType},
            {"DocumentID", documentId},
            {"TreeID", treeId},
            {"TreeCostID", treeCostId},
            {"GarmetraAmalID", 0},
            {"GarmetraAmalHarakaType", 0},
            {"ma", ma},
            {"da", da},
            {"Currma", currMa},
            {"Currda", currDa},
            {"CurrID", currId},
            {"CurrSarf", currSarf},
            {"DocumentWait", 0},
            {"Note", note},
            {"RecNote", note},
            {"Del", 0}
        }
        InsertRow(con, tx, "TblQaid", values, "")
    End Sub

End Class
