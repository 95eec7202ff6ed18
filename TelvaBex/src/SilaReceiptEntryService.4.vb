' Turns free Arabic chat text into receipt-entry drafts and keeps them between messages. Sheet and
' currency rows are read with parameterised SQL, and a currency term resolves either to a single
' row or to a scored list of suggestions. A draft is serialised whole to JSON inside a
' pending-plan session that expires after 15 minutes. The user confirms it through an inline
' keyboard whose callback strings carry that session id. Text classifiers decide whether a message
' creates or reads receipts and which kind it is, and the amount helpers all end in
' TryParseUserDecimal.
Imports System.Globalization
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaReceiptEntryService

#Region "Draft Models"

    ''' <summary>
    ''' Returns Nothing in two cases: no active sheet row with this id and a non-blank TblNoName, or
    ''' a permission check that rejects the sheet. The query runs before the permission check.
    ''' </summary>
    Private Shared Function LoadReceiptSheetById(sheetId As Integer, logContext As SilaAiLogContext) As SilaReceiptSheetInfo
        Dim rowPredicate = ActiveRowPredicate("TblSheet", "")
        Dim table = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 SheetID, SheetName, DocumentType, TblNoName" & Environment.NewLine &
            "FROM TblSheet" & Environment.NewLine &
            "WHERE " & rowPredicate & Environment.NewLine &
            "  AND SheetID=@sheet_id" & Environment.NewLine &
            "  AND ISNULL(TblNoName, N'') <> N''",
            {New SqlClient.SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = sheetId}},
            logContext)
        ' Zero rows covers both an unknown id and a sheet whose TblNoName is blank, because the
        ' WHERE clause filters out blank names.
        If table.Rows.Count = 0 Then Return Nothing
        If Not SilaPermissionService.CanUseSheetForCurrentContext(sheetId, logContext) Then Return Nothing
        Dim row = table.Rows(0)
        Return New SilaReceiptSheetInfo With {
            .SheetId = Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture),
            .SheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim(),
            .DocumentType = Convert.ToInt32(row("DocumentType"), CultureInfo.InvariantCulture),
            .TblNoName = Convert.ToString(row("TblNoName"), CultureInfo.InvariantCulture).Trim()
        }
    End Function

    ''' <summary>
    ''' Ranks up to 20 currencies by how well they match. Exact name or id scores 1.00, a name
    ''' prefix 0.95 and a name containing the term 0.75, with ties broken by name.
    ''' </summary>
    Private Shared Function ResolveCurrency(term As String, logContext As SilaAiLogContext) As SilaReceiptCurrencyResolution
        Dim result As New SilaReceiptCurrencyResolution()
        ' The soft-delete filter is added only when the table has a Del column. It ends in "AND"
        ' so it can be prefixed to the rest of the WHERE clause.
        Dim deletedPredicate = If(HasRuntimeColumn("TblCurrency", "Del"), "ISNULL(Del, 0) <> 1 AND ", "")
        Dim table = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20 CurrID, CurrName, ISNULL(CurrSarf, 1) AS CurrSarf," & Environment.NewLine &
            "  CAST(CASE" & Environment.NewLine &
            "    WHEN CurrName = @term OR CONVERT(NVARCHAR(100), CurrID) = @term THEN 1.00" & Environment.NewLine &
            "    WHEN CurrName LIKE @term + N'%' THEN 0.95" & Environment.NewLine &
            "    WHEN CurrName LIKE N'%' + @term + N'%' THEN 0.75" & Environment.NewLine &
            "    ELSE 0.25" & Environment.NewLine &
            "  END AS DECIMAL(10,4)) AS MatchScore" & Environment.NewLine &
            "FROM TblCurrency" & Environment.NewLine &
            "WHERE " & deletedPredicate & "(CurrName LIKE N'%' + @term + N'%' OR CONVERT(NVARCHAR(100), CurrID) = @term)" & Environment.NewLine &
            "ORDER BY MatchScore DESC, CurrName",
            {New SqlClient.SqlParameter("@term", SqlDbType.NVarChar, 200) With {.Value = term.Trim()}},
            logContext)
        ' A single row resolves directly. Zero rows leaves both ResolvedCurrency and Suggestions
        ' empty, and two or more rows become suggestions even when one scores 1.00.
        If table.Rows.Count = 1 Then
            result.ResolvedCurrency = CurrencyFromRow(table.Rows(0))
            Return result
        End If
        For Each row As DataRow In table.Rows
            result.Suggestions.Add(New VelratoSuggestionOption With {
                .EntityType = PendingCurrency,
                .EntityId = Convert.ToInt32(row("CurrID"), CultureInfo.InvariantCulture),
                .Label = Convert.ToString(row("CurrName"), CultureInfo.InvariantCulture).Trim(),
                .SecondaryLabel = Convert.ToString(row("CurrID"), CultureInfo.InvariantCulture),
                .Score = Convert.ToDecimal(row("MatchScore"), CultureInfo.InvariantCulture),
                .MatchMode = "contains"
            })
        Next
        Return result
    End Function

    Private Shared Function LoadCurrencyById(currId As Integer, logContext As SilaAiLogContext) As SilaReceiptCurrencyInfo
        ' Uses the same optional Del filter as ResolveCurrency, so a soft-deleted currency returns
        ' Nothing here too.
        Dim deletedPredicate = If(HasRuntimeColumn("TblCurrency", "Del"), "ISNULL(Del, 0) <> 1 AND ", "")
        Dim table = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 CurrID, CurrName, ISNULL(CurrSarf, 1) AS CurrSarf" & Environment.NewLine &
            "FROM TblCurrency" & Environment.NewLine &
            "WHERE " & deletedPredicate & "CurrID=@curr_id",
            {New SqlClient.SqlParameter("@curr_id", SqlDbType.Int) With {.Value = currId}},
            logContext)
        If table.Rows.Count = 0 Then Return Nothing
        Return CurrencyFromRow(table.Rows(0))
    End Function

    ''' <summary>
    ''' CurrSarf arrives already defaulted to 1 by the ISNULL in both currency queries, so a NULL
    ''' rate never reaches this conversion.
    ''' </summary>
    Private Shared Function CurrencyFromRow(row As DataRow) As SilaReceiptCurrencyInfo
        Return New SilaReceiptCurrencyInfo With {
            .CurrID = Convert.ToInt32(row("CurrID"), CultureInfo.InvariantCulture),
            .CurrName = Convert.ToString(row("CurrName"), CultureInfo.InvariantCulture).Trim(),
            .CurrSarf = Convert.ToDecimal(row("CurrSarf"), CultureInfo.InvariantCulture)
        }
    End Function

#End Region

#Region "Session Helpers"

    ''' <summary>
    ''' Reuses the draft's session id when it already has one, so repeated saves of one draft keep a
    ''' stable id. The whole draft, including that id, is stored as JSON.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long, draft As VelratoReceiptEntryDraft, pendingEntityType As String, options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        ' A new id is the first 12 hex characters of a GUID in "N" format. This keeps each
        ' callback string short, well within Telegram's 64-byte callback data limit.
        If draft.SessionId = "" Then draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim session As New SilaPendingPlanSession() With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = Newtonsoft.Json.JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingEntityType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)
        }
        ' A null options list is stored as an empty list, so readers of session.Options never need
        ' to check it for null.
        session.Options = If(options, New List(Of VelratoSuggestionOption))
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Any deserialisation exception gives Nothing, so every caller has to handle a missing draft.
    ''' </summary>
    Private Shared Function DeserializeDraft(json As String) As VelratoReceiptEntryDraft
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of VelratoReceiptEntryDraft)(If(json, ""))
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function BuildConfirmationKeyboard(sessionId As String) As InlineKeyboardMarkup
        ' Each button sits on its own row. The callback data follows the pattern
        ' "action|sessionId|receipt_draft|0", so the handler can split it on "|" to get the action
        ' and the session.
        Return New InlineKeyboardMarkup(New InlineKeyboardButton()() {
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("تأكيد الحفظ", "receipt_confirm|" & sessionId & "|receipt_draft|0")},
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("تعديل البيانات", "receipt_edit|" & sessionId & "|receipt_draft|0")},
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("إلغاء", "receipt_cancel|" & sessionId & "|receipt_draft|0")}
        })
    End Function

    ''' <summary>
    ''' A missing amount is shown as 0.000. The cost centre line shows a fixed "none" word unless
    ''' CostCenterId is positive, and the title falls back to a generic receipt word when SheetName
    ''' is null.
    ''' </summary>
    Private Shared Function BuildConfirmationMessage(draft As VelratoReceiptEntryDraft) As String
        Return "سيتم إنشاء " & If(draft.SheetName, "إيصال") & ":" & Environment.NewLine &
               "الدفتر: " & draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName & Environment.NewLine &
               "الحساب الدائن: " & FormatAccount(draft.CreditAccountCode, draft.CreditAccountName) & Environment.NewLine &
               "الحساب المدين: " & FormatAccount(draft.DebitAccountCode, draft.DebitAccountName) & Environment.NewLine &
               "القيمة: " & FormatAmount(draft.Amount.GetValueOrDefault()) & " " & draft.CurrName & Environment.NewLine &
               "الخصم: " & FormatAmount(draft.Discount) & Environment.NewLine &
               "مركز التكلفة: " & If(draft.CostCenterId > 0, FormatAccount(draft.CostCenterCode, draft.CostCenterName), "بدون") & Environment.NewLine &
               "البيان: " & CleanReceiptNote(draft.Note) & Environment.NewLine & Environment.NewLine &
               "هل تريد الحفظ؟"
    End Function

    ''' <summary>
    ''' Given code "101" and name "Cash", this returns "101 - Cash". With only one part it returns
    ''' that part, and with both blank it returns an empty string.
    ''' </summary>
    Private Shared Function FormatAccount(code As String, name As String) As String
        Dim cleanCode = (If(code, "")).Trim()
        Dim cleanName = (If(name, "")).Trim()
        If cleanCode <> "" AndAlso cleanName <> "" Then Return cleanCode & " - " & cleanName
        If cleanName <> "" Then Return cleanName
        Return cleanCode
    End Function

    ''' <summary>
    ''' The format is invariant with three decimals and group separators, so 1234.5 becomes
    ''' "1,234.500".
    ''' </summary>
    Private Shared Function FormatAmount(value As Decimal) As String
        Return value.ToString("N3", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Copies each non-null option and stamps the given entity type on the copy. For sheet options
    ''' the secondary label is replaced by the entity id as text.
    ''' </summary>
    Private Shared Function ConvertOptions(options As IEnumerable(Of VelratoSuggestionOption), entityType As String) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        If options Is Nothing Then Return result
        For Each item In options
            If item Is Nothing Then Continue For
            result.Add(New VelratoSuggestionOption With {
                .EntityType = entityType,
                .EntityId = item.EntityId,
                .Label = item.Label,
                .SecondaryLabel = If(entityType = PendingSheet, item.EntityId.ToString(CultureInfo.InvariantCulture), item.SecondaryLabel),
                .Score = item.Score,
                .MatchMode = item.MatchMode,
                .Payload = item.Payload
            })
        Next
        Return result
    End Function

#End Region

    ''' <summary>
    ''' The first pass works on the raw normalised text and skips any text with report or print
    ''' words. It returns True when a payment word appears together with a receipt word or a create
    ''' verb.
    ''' </summary>
    Private Shared Function IsReceiptCreateRequest(text As String) As Boolean
        Dim raw = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If raw <> "" AndAlso
           Not VelratoCanonicalTerms.ContainsAny(raw, New String() {"حركة", "تقرير", "كشف", "اطبع", "طباعة", "طباعه"}) Then
            Dim hasPaymentWord = VelratoCanonicalTerms.ContainsAny(raw, New String() {"قبض", "دفع", "صرف"})
            Dim hasReceiptWord = VelratoCanonicalTerms.ContainsAny(raw, New String() {"ايصال", "إيصال", "اصال", "إصال", "سند"})
            Dim hasCreateVerb = VelratoCanonicalTerms.ContainsAny(raw, New String() {"انشئ", "أنشئ", "إنشاء", "انشاء", "انشا", "أنشأ", "انشي", "اعمل", "سجل", "ادخل", "إدخال"})
            If hasPaymentWord AndAlso (hasReceiptWord OrElse hasCreateVerb) Then Return True
        End If

        ' The second pass only runs when the first pass did not return True, so the
        ' journal-keyword exclusion never overrides a first-pass True.
        Dim normalized = NormalizeForMatch(text)
        If normalized = "" Then Return False
        If ContainsJournalRouteKeyword(normalized) Then Return False
        If ContainsAny(normalized, "حركه", "كشف", "تقرير", "اطبع", "طباعه", "ارسل", "هات") Then Return False
        If Not ContainsAny(normalized, "ايصال", "اصال", "سند", "قبض", "دفع", "تسويه") Then Return False
        If ContainsAny(normalized, "انشئ", "انشاء", "انشا", "سجل", "اعمل", "ادخال", "دخل", "ضيف", "اضف") Then Return True
        ' A voucher word followed later by a digit counts as a create request. "قبض 500" fails the
        ' first pass, which finds no receipt word or verb, but it matches here and returns True.
        If Regex.IsMatch(normalized, "(قبض|دفع|تسويه).*[0-9٠-٩]") Then Return True
        Return False
    End Function

    Private Shared Function IsReceiptReadOrPrintRequest(text As String) As Boolean
        Dim raw = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If raw = "" Then Return False

        ' Three keyword lists are built from code-point sequences through U. Their role is fixed
        ' by the checks below, not by their variable names.
        Dim printOrView = VelratoCanonicalTerms.ContainsAny(raw,New String() {
                                                          U("0627 0646 0634 0626"),
                                                          U("0623 0646 0634 0626"),
                                                          U("0625 0646 0634 0627 0621"),
                                                          U("0627 0646 0634 0627 0621"),
                                                          U("0627 0646 0634 0627"),
                                                          U("0623 0646 0634 0623"),
                                                          U("0625 0646 0634 0627"),
                                                          U("0627 0639 0645 0644"),
                                                          U("0627 0639 0645") & " " & U("0644"),
                                                          U("0639 0645 0644")})
        Dim readOrPreview = VelratoCanonicalTerms.ContainsAny(raw,New String() {
                                                           U("0627 0634 0648 0641"),
                                                           U("0627 0642 0648 0627 0631"),
                                                           U("0627 0642 0648 0649 0645"),
                                                           U("0643 0634 0641"),
                                                           U("0627 0637 0628 0639"),
                                                           U("0637 0628 0627 0639 0629"),
                                                           U("0637 0628 0627 0639 0647"),
                                                           U("0627 0631 0633 0644"),
                                                           U("0623 0631 0633 0644"),
                                                           U("0627 0648 0631") & " " & U("0644")})
        Dim bareReadVerb = VelratoCanonicalTerms.ContainsAny(raw,New String() {
                                                          U("0627 0642 0631"),
                                                          U("0627 0642 0631"),
                                                          U("0627 0642 0631"),
                                                          U("0627 0642 0631"),
                                                          U("0627 0642 0631")})
        ' Any printOrView word without a readOrPreview word rules the text out before the
        ' business-rule checks run.
        If printOrView AndAlso Not readOrPreview Then Return False
        If SilaBusinessRules.IsReceiptMovementReportRequestText(raw) Then Return True
        If SilaBusinessRules.IsReceiptDetailSingleRequestText(raw) OrElse SilaBusinessRules.IsReceiptDetailBatchRequestText(raw) Then
            Return True
        End If
        ' A bareReadVerb word alone is enough. Otherwise a readOrPreview word must appear together
        ' with receipt report text, and no printOrView word may be present.
        If bareReadVerb AndAlso Not printOrView Then Return True
        Return readOrPreview AndAlso SilaBusinessRules.IsReceiptReportText(raw) AndAlso Not printOrView
    End Function

    Private Shared Sub ClearPendingReceiptDraftForNewRequest(chatId As Long, cleanText As String, logContext As SilaAiLogContext)
        Dim session As SilaPendingPlanSession = Nothing
        Dim status As String = ""
        ' Only the latest pending plan for the chat is checked. It is removed only when its entity
        ' type is a receipt draft, so other pending plans survive.
        If SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, session, status) AndAlso session IsNot Nothing AndAlso IsReceiptDraftPendingType(session.PendingEntityType) Then
            SilaAiSessionStore.RemovePendingPlan(session.SessionId)
        End If
    End Sub

    Private Shared Function ContainsJournalRouteKeyword(text As String) As Boolean
        Return ContainsAny(NormalizeForMatch(text), "قيد", "قيود", "قيد مالي", "قيد محاسبي", "ترحيل قيد", "رحل قيد", "رحّل قيد", "انشئ قيد", "انشاء قيد", "اعمل قيد", "سجل قيد", "اقترح قيد", "القيد المناسب")
    End Function

    Private Shared Function DetectReceiptKind(text As String) As String
        ' The "X دفع … to the treasury" form is checked first and returns "receipt", even though
        ' it contains the pay verb that would otherwise mean "payment".
        If System.Text.RegularExpressions.Regex.IsMatch(NormalizeDigits(If(text, "")), "^\s*.+?\s+دفع\s+.+?(?:للخزينة|لخزينة|إلى\s+الخزينة|الى\s+الخزينة|في\s+الخزينة)", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then Return "receipt"

        Dim normalized = NormalizeForMatch(text)
        ' Padding with spaces lets every keyword match as a whole word, including at the start or
        ' end of the text.
        Dim spaced = " " & normalized & " "
        ' Payment words are tested before receipt words, so a text holding both "دفع" and "قبض" is
        ' classified as "payment". When nothing matches, the result is an empty string.
        If spaced.Contains(" دفع ") OrElse spaced.Contains(" صرف ") OrElse spaced.Contains(" ايصال دفع ") OrElse spaced.Contains(" اصال دفع ") OrElse spaced.Contains(" سند دفع ") Then Return "payment"
        If spaced.Contains(" قبض ") OrElse spaced.Contains(" استلام ") OrElse spaced.Contains(" ايصال قبض ") OrElse spaced.Contains(" اصال قبض ") OrElse spaced.Contains(" سند قبض ") Then Return "receipt"
        If spaced.Contains(" تسويه ") Then Return "settlement"
        Return ""
    End Function

    Private Shared Sub ExtractAmounts(draft As VelratoReceiptEntryDraft, text As String, logContext As SilaAiLogContext)
        Dim amount As Decimal
        amount = 0D
        ' Amount is assigned only on success, so a draft keeps any earlier amount when the text
        ' has none.
        If TryExtractAmount(text, amount, logContext) Then draft.Amount = amount

        Dim discount = Regex.Match(NormalizeDigits(text), "(?:خصم|الخصم)\s*([0-9]+(?:[.,][0-9]+)?)", RegexOptions.IgnoreCase)
        ' Discount is a property passed ByRef, so VB writes the result back after the call. If
        ' parsing fails, Discount is reset to 0.
        If discount.Success Then TryParseUserDecimal(discount.Groups(1).Value, draft.Discount)
    End Sub

    ''' <summary>
    ''' Tells grouping separators apart from decimal marks. "1,234.5" and "1.234,5" both give
    ''' 1234.5, "1,234" and "1.234" both give 1234, and "12,5" gives 12.5.
    ''' </summary>
    Private Shared Function TryParseUserDecimal(value As String, ByRef result As Decimal) As Boolean
        result = 0D
        Dim s = NormalizeDigits(If(value, "")).Trim()
        s = Regex.Replace(s, "\s+", "")
        If Regex.IsMatch(s, "^[0-9]{1,3}(,[0-9]{3})+(\.[0-9]+)?$") Then
            s = s.Replace(",", "")
        ElseIf Regex.IsMatch(s, "^[0-9]{1,3}(\.[0-9]{3})+(,[0-9]+)?$") Then
            s = s.Replace(".", "").Replace(",", ".")
        Else
            s = s.Replace(",", ".")
        End If
        Return Decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, result)
    End Function

    ''' <summary>
    ''' Tries three sources in order: a number after an amount keyword, Arabic number words, and
    ''' then the last bare number that is greater than zero.
    ''' </summary>
    Private Shared Function TryExtractAmount(text As String, ByRef amount As Decimal, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        amount = 0D
        Dim normalized = NormalizeDigits(text)
        Dim explicit = Regex.Match(normalized, "(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)\s*([0-9]+(?:[.,][0-9]+)?)", RegexOptions.IgnoreCase)
        If explicit.Success Then Return TryParseUserDecimal(explicit.Groups(1).Value, amount)
        If TryExtractArabicAmountWords(normalized, amount, logContext) Then Return True

        ' The lookbehinds skip numbers that follow the branch, centre or discount words. In "… 200
        ' خصم 10", the 10 is rejected and 200 is chosen.
        Dim matches = Regex.Matches(normalized, "(?<![0-9])(?<!فرع\s)(?<!مركز\s)(?<!خصم\s*[0-9.,]*)([0-9]+(?:[.,][0-9]+)?)", RegexOptions.IgnoreCase)
        ' The scan runs from the end, so the last eligible number wins. Zero values are passed
        ' over.
        For index = matches.Count - 1 To 0 Step -1
            Dim parsed As Decimal = 0D
            If TryParseUserDecimal(matches(index).Groups(1).Value, parsed) AndAlso parsed > 0 Then
                amount = parsed
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function TryExtractArabicAmountWords(text As String, ByRef amount As Decimal, logContext As SilaAiLogContext) As Boolean
        amount = 0D
        Dim normalizedText = NormalizeDigits(If(text, ""))
        If normalizedText.Trim() = "" Then Return False

        ' An amount keyword followed by words up to a currency, preposition, discount or note word
        ' is parsed first. If that parse fails, the code falls back to the tentative end-of-text
        ' pattern.
        Dim explicit = Regex.Match(normalizedText, "(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)\s+(?<words>.+?)(?=\s+(?:دينار|بالدينار|د\.ل|في|من|إلى|الى|على|خصم|بيان|ملاحظة|ملاحظه)\b|$)", RegexOptions.IgnoreCase)
        If explicit.Success AndAlso TryParseArabicAmountPhrase(explicit.Groups("words").Value, amount) Then
            Return amount > 0
        End If

        ' Only a worded amount at the very end of the text is tried, optionally followed by a
        ' currency word.
        Dim tentative = Regex.Match(normalizedText, "(?<words>" & SmallNumberThousandWordsPattern & "|" & HundredWordsPattern & ")(?:\s+(?:دينار|بالدينار|د\.ل))?\s*$", RegexOptions.IgnoreCase)
        If tentative.Success AndAlso TryParseArabicAmountPhrase(tentative.Groups("words").Value, amount) Then
            Return amount > 0
        End If

        Return False
    End Function

    Private Shared Function TryParseArabicAmountPhrase(words As String, ByRef amount As Decimal) As Boolean
        amount = 0D
        Dim phrase = NormalizeForMatch(words)
        ' Anything outside the Arabic Unicode block is blanked before matching, so stray
        ' punctuation cannot break the thousand split.
        phrase = Regex.Replace(phrase, "[^\u0600-\u06FF\s]", " ")
        phrase = Regex.Replace(phrase, "\s+", " ").Trim()
        If phrase = "" Then Return False

        ' The text before the thousand word is its multiplier, and an empty prefix means 1. For
        ' example, "خمسمية الف" gives 500 × 1000 = 500000.
        Dim thousandMatch = Regex.Match(phrase, "^(?<prefix>.*?)\s*(?:الف|الاف|آلاف|ألف)\b(?<tail>.*)$", RegexOptions.IgnoreCase)
        If thousandMatch.Success Then
            Dim thousandFactor As Decimal = 1D
            Dim prefix = thousandMatch.Groups("prefix").Value.Trim()
            ' A prefix that does not parse rejects the whole phrase. A tail that does not parse is
            ' ignored, and the thousands alone are kept.
            If prefix <> "" AndAlso Not TryParseSmallArabicNumber(prefix, thousandFactor) Then Return False
            amount = thousandFactor * 1000D
            Dim tailValue As Decimal = 0D
            Dim tail = thousandMatch.Groups("tail").Value.Trim()
            If tail <> "" AndAlso TryParseSmallArabicNumber(tail, tailValue) Then amount += tailValue
            Return amount > 0
        End If

        ' Without a thousand word, the whole phrase must be a leading number or a whole hundred
        ' from 100 to 900.
        Return TryParseSmallArabicNumber(phrase, amount)
    End Function

End Class
