' Turns free-text Arabic receipt and payment commands into a VelratoReceiptEntryDraft by filling
' in its cost center, currency, two account phrases and note, and it also applies follow-up edits
' to a draft that already exists. Extraction is a set of regex cascades. ExtractAccountsAndNote
' strips non-account wording through RemoveNonAccountSegments, tries its patterns in a fixed
' order, and passes every captured phrase through CleanAccountPhrase. It reads the draft's
' ReceiptKind and Amount, so those should be filled before it runs. IsDraftEditRequest decides
' whether a message is an edit, and ApplyDraftEditText then changes one field chosen by keyword.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports TelvaBex.SilaAiAssistantService

Partial Public NotInheritable Class SilaReceiptEntryService

    ''' <summary>
    ''' Produces a positive amount either from a leading numeral or from a single hundreds word
    ''' between 100 and 900. When it returns False, amount is left at 0.
    ''' </summary>
    Private Shared Function TryParseSmallArabicNumber(ByVal text As String, ByRef amount As Decimal) As Boolean
        amount = 0D
        Dim normalized = NormalizeForMatch(text)
        ' Collapses the " و " connector between number words; it needs whitespace on both sides,
        ' so a و inside a word is left alone.
        normalized = Regex.Replace(normalized, "\s+و\s+", " ")
        normalized = Regex.Replace(normalized, "\s+", " ").Trim()
        If normalized = "" Then Return False

        Dim parsedNumber As Decimal = 0D
        ' A leading number is used only when it is positive; "0" or a failed extraction falls
        ' through to the word table.
        If VelratoCanonicalTerms.TryExtractLeadingNumber(normalized, parsedNumber) AndAlso parsedNumber > 0D Then
            amount = parsedNumber
            Return True
        End If

        ' Spaces are removed before the lookup, so "خمس مية" and "خمسمية" both hit the 500 case.
        Select Case normalized.Replace(" ", "")
            Case "مئه", "مئة", "ميه", "مية" : amount = 100D
            Case "مئتين", "مائتين", "ميتين" : amount = 200D
            Case "ثلاثمئه", "ثلاثمئة", "ثلاثميه", "ثلاثمية" : amount = 300D
            Case "اربعمئه", "اربعمئة", "اربعمية", "اربعمائه" : amount = 400D
            Case "خمسمئه", "خمسمئة", "خمسميه", "خمسمية", "خمسمائه" : amount = 500D
            Case "ستمئه", "ستمئة", "ستميه", "ستمية", "ستمائه" : amount = 600D
            Case "سبعمئه", "سبعمئة", "سبعميه", "سبعمية", "سبعمائه" : amount = 700D
            Case "ثمانمئه", "ثمانمئة", "ثمانميه", "ثمانمية", "ثمانمائه" : amount = 800D
            Case "تسعمئه", "تسعمئة", "تسعميه", "تسعمية", "تسعمائه" : amount = 900D
            Case Else
                Return False
        End Select

        ' Every matching case assigns a positive value and Case Else has already returned False,
        ' so this is True whenever a case matched.
        Return amount > 0D
    End Function

    ''' <summary>
    ''' Lazily captures the text after a cost-center keyword and stops before the next from/to,
    ''' value, amount, discount or note keyword, or at the end. For example "تكلفة الفرع الرئيسي
    ''' بقيمة 50" gives "الفرع الرئيسي". When nothing matches, CostCenterText is left as it was.
    ''' </summary>
    Private Shared Sub ExtractCostCenterText(ByVal draft As VelratoReceiptEntryDraft, ByVal text As String)
        Dim costCenterMatch = Regex.Match(
            text,
            "(?:مركز\s+تكلفة|مركز\s+كلفة|تكلفة)\s+(.+?)(?=\s+(?:من|الى|إلى|بقيمة|قيمة|بمبلغ|مبلغ|خصم|بيان)\b|$)",
            RegexOptions.IgnoreCase)

        If costCenterMatch.Success Then
            draft.CostCenterText = costCenterMatch.Groups(1).Value.Trim()
        End If
    End Sub

    ''' <summary>
    ''' A dinar word anywhere in the normalized text wins and stores the fixed form "دينار".
    ''' Otherwise the single token after a currency keyword is taken, stopping at whitespace or a
    ''' comma.
    ''' </summary>
    Private Shared Sub ExtractCurrencyText(ByVal draft As VelratoReceiptEntryDraft, ByVal text As String)
        Dim normalized = NormalizeForMatch(text)
        If ContainsAny(normalized, "دينار", "بالدينار") Then
            draft.CurrencyText = "دينار"
            Return
        End If

        Dim currencyMatch = Regex.Match(text, "(?:بعملة|عملة|بال)\s+([^\s،,]+)", RegexOptions.IgnoreCase)
        If currencyMatch.Success Then draft.CurrencyText = currencyMatch.Groups(1).Value.Trim()
    End Sub

    ''' <summary>
    ''' Each pattern after the first assigns only while both accounts are still empty, so the
    ''' earliest pattern that matches wins. Some patterns run on the raw text and others on the
    ''' stripped accountText. Both account fields and Note are always written, which overwrites
    ''' earlier values even with empty strings.
    ''' </summary>
    Private Shared Sub ExtractAccountsAndNote(ByVal draft As VelratoReceiptEntryDraft, ByVal text As String, ByVal logContext As SilaAiLogContext)
        Dim accountText = RemoveNonAccountSegments(text)
        Dim firstAccount As String = ""
        Dim secondAccount As String = ""
        ' Captures "X دفع … لـ Y" as leading phrase and target. It is matched on the raw text
        ' because RemoveNonAccountSegments deletes the دفع verb, and it is applied only for the
        ' "receipt" kind.
        Dim primaryPayToPattern = "^(.+?)\s+دفع\s+.+?(?:لل|لـ|ل|إلى|الى|في)\s*(.+?)(?=\s+(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ|خصم|بيان|ملاحظة|ملاحظه)\b|$)"
        Dim payToMatch = Regex.Match(NormalizeDigits(text), primaryPayToPattern, RegexOptions.IgnoreCase)

        If draft.ReceiptKind = "receipt" AndAlso payToMatch.Success Then
            firstAccount = CleanAccountPhrase(payToMatch.Groups(1).Value)
            secondAccount = CleanAccountPhrase(payToMatch.Groups(2).Value)
        End If

        ' تنسيق "حساب اسم ... في/على/إلى/لـ/من ..."
        Dim accountNameMatch = Regex.Match(accountText, "(?:باسم|حساب)\s+(.+?)(?=\s+(?:في|على|إلى|الى|لـ|ل|من)\b|$)", RegexOptions.IgnoreCase)
        ' The second account is searched only in the text after the name match, so the preposition
        ' that ended the name starts the second account. "حساب الصندوق في المصرف" gives "الصندوق"
        ' and "المصرف".
        If firstAccount = "" AndAlso secondAccount = "" AndAlso accountNameMatch.Success Then
            firstAccount = CleanAccountPhrase(accountNameMatch.Groups(1).Value)
            Dim afterAccountName = accountText.Substring(accountNameMatch.Index + accountNameMatch.Length)
            Dim secondMatch = Regex.Match(afterAccountName, "(?:في|على|إلى|الى|لـ|ل|من)\s+(.+)$", RegexOptions.IgnoreCase)
            If secondMatch.Success Then secondAccount = CleanAccountPhrase(secondMatch.Groups(1).Value)
        End If

        ' "من A في B" gives first A and second B.
        Dim fromInMatch = Regex.Match(accountText, "(?:من)\s+(.+?)\s+(?:في|على)\s+(.+)$", RegexOptions.IgnoreCase)
        If firstAccount = "" AndAlso secondAccount = "" AndAlso fromInMatch.Success Then
            firstAccount = CleanAccountPhrase(fromInMatch.Groups(1).Value)
            secondAccount = CleanAccountPhrase(fromInMatch.Groups(2).Value)
        End If

        ' Looser fallback anchored at the start: "A في B" or "A على B".
        Dim firstCountrySecondCardMatch = Regex.Match(accountText, "^(.+?)\s+(?:في|على)\s+(.+)$", RegexOptions.IgnoreCase)
        If firstAccount = "" AndAlso secondAccount = "" AndAlso firstCountrySecondCardMatch.Success Then
            firstAccount = CleanAccountPhrase(firstCountrySecondCardMatch.Groups(1).Value)
            secondAccount = CleanAccountPhrase(firstCountrySecondCardMatch.Groups(2).Value)
        End If

        ' The lookahead stops before value, amount, discount and note keywords, so a trailing
        ' "بقيمة 100" is not absorbed into the second account.
        Dim fromToMatch = Regex.Match(
            text,
            "(?:من)\s+(.+?)\s+(?:إلى|الى|لـ|ل)\s+(.+?)(?=\s+(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ|خصم|بيان|ملاحظة|ملاحظه)\b|$)",
            RegexOptions.IgnoreCase)
        If firstAccount = "" AndAlso secondAccount = "" AndAlso fromToMatch.Success Then
            firstAccount = CleanAccountPhrase(fromToMatch.Groups(1).Value)
            secondAccount = CleanAccountPhrase(fromToMatch.Groups(2).Value)
        Else
            ' Reversed wording "إلى B من A" still puts the source A in firstAccount and B in
            ' secondAccount.
            Dim toFromMatch = Regex.Match(
                text,
                "(?:إلى|الى|لـ|ل)\s+(.+?)\s+(?:من)\s+(.+?)(?=\s+(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ|خصم|بيان|ملاحظة|ملاحظه)\b|$)",
                RegexOptions.IgnoreCase)
            If firstAccount = "" AndAlso secondAccount = "" AndAlso toFromMatch.Success Then
                secondAccount = CleanAccountPhrase(toFromMatch.Groups(1).Value)
                firstAccount = CleanAccountPhrase(toFromMatch.Groups(2).Value)
            End If
        End If

        ' Same reversed pattern, run on the stripped accountText, where verbs and voucher nouns
        ' can no longer be captured as part of a name.
        Dim fromTargetMatch = Regex.Match(
            accountText,
            "(?:إلى|الى|لـ|ل)\s+(.+?)\s+(?:من)\s+(.+?)(?=\s+(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ|خصم|بيان|ملاحظة|ملاحظه)\b|$)",
            RegexOptions.IgnoreCase)
        If firstAccount = "" AndAlso secondAccount = "" AndAlso fromTargetMatch.Success Then
            secondAccount = CleanAccountPhrase(fromTargetMatch.Groups(1).Value)
            firstAccount = CleanAccountPhrase(fromTargetMatch.Groups(2).Value)
        End If

        ' Last resort when no preposition pattern matched: the text is split around a bare number.
        If firstAccount = "" AndAlso secondAccount = "" Then
            ' Even if we can't find accounts using prepositions, we need to make sure
            ' numbers, amounts, and discounts are excluded from account names
            If draft.Amount.HasValue Then
                NormalizeDigits(draft.Amount.Value.ToString("0.###", CultureInfo.InvariantCulture))
            End If

            ' Pattern 1: "account_name number account_name"
            Dim pattern = "(.+?)\s+([0-9]+(?:[.,][0-9]+)?)\s+(.+)$"
            ' "الصندوق 500 المصرف" gives first "الصندوق" and second "المصرف".
            Dim m = Regex.Match(NormalizeDigits(accountText), pattern, RegexOptions.IgnoreCase)
            If m.Success Then
                firstAccount = CleanAccountPhrase(m.Groups(1).Value)
                secondAccount = CleanAccountPhrase(m.Groups(3).Value)
            End If
            ' Pattern 2: "account_name number من account_name" with Western or Eastern Arabic numerals
            Dim pattern2 = "(.+?)\s+[0-9٠-٩]+(?:[.,][0-9٠-٩]+)?\s+من\s+(.+)$"
            Dim m2 = Regex.Match(accountText, pattern2, RegexOptions.IgnoreCase)
            ' Runs after Pattern 1 and, for payments, replaces both of its results with the roles
            ' swapped. "المصرف 500 من الصندوق" gives first "الصندوق" and second "المصرف".
            If m2.Success AndAlso draft.ReceiptKind = "payment" Then
                secondAccount = CleanAccountPhrase(m2.Groups(1).Value)
                firstAccount = CleanAccountPhrase(m2.Groups(2).Value)
            End If
        End If

        ' The first phrase goes to CreditAccountText and the second to DebitAccountText.
        If draft.ReceiptKind = "payment" Then
            draft.CreditAccountText = firstAccount
            draft.DebitAccountText = secondAccount
        Else
            draft.CreditAccountText = firstAccount
            draft.DebitAccountText = secondAccount
        End If
        ' The note is read from the raw text because RemoveNonAccountSegments removed the note
        ' segment from accountText.
        draft.Note = ExtractNote(text)
    End Sub

    ''' <summary>
    ''' Removes, in order, command verbs, voucher nouns, voucher-kind verbs, the cost-center clause,
    ''' amount phrases, currency words, a discount with its number, and everything from a note
    ''' keyword onward, then collapses whitespace. Amount-with-number removal runs before the
    ''' generic and bare-keyword removals, so the number leaves together with its keyword. A null
    ''' input becomes "".
    ''' </summary>
    Private Shared Function RemoveNonAccountSegments(ByVal text As String) As String
        Dim result = If(text, "")
        result = Regex.Replace(result, "(^|\s)(?:أنشئ|انشئ|إنشاء|انشاء|سجل|اعمل|إدخال|ادخال|دخل|أضف|اضف|ضيف|استلم|استلام)(?=\s|$)", " ", RegexOptions.IgnoreCase)
        ' Voucher nouns have no word-boundary guard, so they are removed even when glued to the
        ' next word.
        result = Regex.Replace(result, "(?:إيصال|ايصال|سند)\s*", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(^|\s)(?:قبض|دفع|صرف|تسوية|تسويه)(?=\s|$)", " ", RegexOptions.IgnoreCase)
        ' Uses the same clause shape as ExtractCostCenterText, so the cost-center name is never
        ' read as an account.
        result = Regex.Replace(result, "(?:مركز\s+تكلفة|مركز\s+كلفة|تكلفة)\s+.+?(?=\s+(?:من|الى|إلى|بقيمة|قيمة|بمبلغ|مبلغ|خصم|بيان)\b|$)", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)\s*[0-9٠-٩]+(?:[.,][0-9٠-٩]+)?(?:\s*(?:دينار|بالدينار|د\.ل))?", " ", RegexOptions.IgnoreCase)
        ' Handles amounts written as words and removes them up to a currency, preposition,
        ' discount or note keyword.
        result = Regex.Replace(result, "(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)\s+.+?(?=\s+(?:دينار|بالدينار|د\.ل|في|من|إلى|الى|على|خصم|بيان|ملاحظة|ملاحظه)\b|$)", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)\s*", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(?:دينار|بالدينار|د\.ل)\s*", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(?:خصم|الخصم)\s*[0-9٠-٩]+(?:[.,][0-9٠-٩]+)?", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(?:بيان|ملاحظة|ملاحظه)\s+.*$", " ", RegexOptions.IgnoreCase)
        Return Regex.Replace(result, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Reduces a captured phrase to a bare account name or number, starting from
    ''' SilaTreeResolver.CleanNameTerm.
    ''' </summary>
    Private Shared Function CleanAccountPhrase(ByVal value As String) As String
        Dim result = If(value, "").Trim()
        result = SilaTreeResolver.CleanNameTerm(value)
        ' For "name - code rest" with a digit-only code, only the rest is kept: "نقدية - 12
        ' الصندوق" gives "الصندوق".
        Dim irregularDebitMatch = Regex.Match(result, "^([^0-9٠-٩]+?)\s+-\s+([0-9٠-٩]+)\s+([^0-9٠-٩].*)$")
        If irregularDebitMatch.Success Then
            result = irregularDebitMatch.Groups(3).Value.Trim()
        End If
        result = Regex.Replace(result, "^(?:من|إلى|الى|لـ|ل|في|على|باسم|حساب)\s+", "", RegexOptions.IgnoreCase)
        ' Removes these keywords anywhere in the phrase, not only at the start, and leaves a space
        ' in their place.
        result = Regex.Replace(result, "(^|\s)(?:إيصال|ايصال|سند|قبض|دفع|صرف|باسم|حساب|بقيمة|قيمه|قيمة|بمبلغ|مبلغ)(?=\s|$)", " ", RegexOptions.IgnoreCase)

        ' Remove a trailing numeric parenthesis: keep the text before it
        ' Pattern: "المشتريات (979)" -> "المشتريات"
        ' Pattern: "(979)" alone -> "979" (for Eastern Arabic numerals)
        Dim trailingParenthesisMatch = Regex.Match(result, "^(.*?)\s*[\(（]\s*([0-9٠-٩]+)\s*(?:[،,؛-][^\(\)（）]*)?[\)）]\s*$")
        ' The parenthesis may also hold a comma, semicolon or dash suffix after the digits:
        ' "المشتريات (979، فرع)" gives "المشتريات". Full-width parentheses are accepted as well.
        If trailingParenthesisMatch.Success Then
            If trailingParenthesisMatch.Groups(1).Value.Trim() = "" Then
                result = NormalizeDigits(trailingParenthesisMatch.Groups(2).Value)
            Else
                result = trailingParenthesisMatch.Groups(1).Value.Trim()
            End If
        End If

        ' Remove remaining parentheses if they don't match
        If Regex.Matches(result, "[\(（]").Count <> Regex.Matches(result, "[\)）]").Count Then
            ' Counts include full-width forms; when the counts differ, every parenthesis becomes a
            ' space.
            result = Regex.Replace(result, "[\(（\)）]", " ")
        End If

        ' Remove word numbers from account names
        ' IMPORTANT: Handle thousands FIRST (longer phrases), then hundreds (shorter phrases)
        ' This prevents "خمسمية آلاف" from being stripped to just "خمسمية" when it should be stripped entirely

        ' FIRST: Remove thousand patterns (longer, compound phrases like "مية آلف", "خمسة آلاف")
        Dim thousandOnlyPattern = "\s+" & SmallNumberThousandWordsPattern & "(?:\s+دينار)?\s*$"
        ' The pattern needs whitespace before the number words and is anchored at the end, so a
        ' phrase made only of number words, with no name before it, is kept.
        result = Regex.Replace(result, thousandOnlyPattern, "", RegexOptions.IgnoreCase)

        ' SECOND: Remove hundred patterns (shorter, single words like "مئة", "ميه")
        Dim hundredOnlyPattern = "\s+" & HundredWordsPattern & "(?:\s+دينار)?\s*$"
        ' Runs on the thousand-stripped result, so at most one trailing hundreds phrase is removed
        ' after a thousands phrase.
        result = Regex.Replace(result, hundredOnlyPattern, "", RegexOptions.IgnoreCase)

        ' A digit-only result, such as an account code, is returned in normalized digits.
        ' Otherwise the first digit run, with any value keyword before it, is cut together with
        ' everything after it: "الصندوق 500 دينار" gives "الصندوق".
        Dim digitsOnlyResult = NormalizeDigits(result).Trim()
        If Regex.IsMatch(digitsOnlyResult, "^[0-9]+$") Then
            result = digitsOnlyResult
        Else
            result = Regex.Replace(result, "\s*(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)?\s*[0-9٠-٩]+(?:[.,][0-9٠-٩]+)?.*$", "", RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "\s+", " ").Trim()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses three tiers. First, the text after an explicit note keyword. Second, the text after a
    ''' value keyword with its number. Third, the text after the first number anywhere. It returns
    ''' "" when no tier yields text.
    ''' </summary>
    Private Shared Function ExtractNote(ByVal text As String) As String
        Dim noteMatch = Regex.Match(text, "(?:بيان|ملاحظة|ملاحظه)\s+(.+)$", RegexOptions.IgnoreCase)
        If noteMatch.Success Then Return CleanReceiptNote(noteMatch.Groups(1).Value)
        Dim normalizedText = NormalizeDigits(text)
        ' "قبض بقيمة 100 دينار ايجار شهر" gives "ايجار شهر".
        Dim valueMatch = Regex.Match(normalizedText, "(?:بقيمة|قيمه|قيمة|بمبلغ|مبلغ)\s*[0-9]+(?:[.,][0-9]+)?(?:\s+(?:دينار|بالدينار|د\.ل))?\s+(.+)$", RegexOptions.IgnoreCase)
        If valueMatch.Success Then
            Dim candidate = valueMatch.Groups(1).Value.Trim()
            candidate = Regex.Replace(candidate, "^(?:خصم|الخصم)\s+[0-9]+(?:[.,][0-9]+)?\s*", "", RegexOptions.IgnoreCase).Trim()
            ' A candidate that is only a currency word is emptied, so control falls through to the
            ' bare-number tier.
            candidate = Regex.Replace(candidate, "^(?:دينار|بالدينار|د\.ل)(?:\s+ليبي)?\s*$", "", RegexOptions.IgnoreCase).Trim()
            If candidate <> "" Then Return CleanReceiptNote(candidate)
        End If
        ' The leftmost number is used. Candidates starting with from/to are rejected below because
        ' they are account clauses, not notes.
        Dim amountMatch = Regex.Match(normalizedText, "(?:[0-9]+(?:[.,][0-9]+)?)(?:\s+(?:دينار|د\.ل))?\s+(.+)$", RegexOptions.IgnoreCase)
        If amountMatch.Success Then
            Dim candidate = amountMatch.Groups(1).Value.Trim()
            candidate = Regex.Replace(candidate, "^(?:خصم|الخصم)\s+[0-9]+(?:[.,][0-9]+)?\s*", "", RegexOptions.IgnoreCase).Trim()
            candidate = Regex.Replace(candidate, "^(?:دينار|بالدينار|د\.ل)(?:\s+ليبي)?\s*$", "", RegexOptions.IgnoreCase).Trim()
            If candidate <> "" AndAlso Not Regex.IsMatch(candidate, "^(?:من|الى|إلى)\b", RegexOptions.IgnoreCase) Then Return CleanReceiptNote(candidate)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' A create request never counts as an edit. An edit needs a field keyword plus either an edit
    ''' verb or a message that starts with the field word and a space: "المبلغ 300" and "غير البيان"
    ''' both qualify.
    ''' </summary>
    Private Shared Function IsDraftEditRequest(ByVal text As String) As Boolean
        Dim normalized = NormalizeForMatch(text)
        If normalized = "" OrElse IsReceiptCreateRequest(text) Then Return False
        Dim mentionsAmountOrNote = ContainsAny(normalized, "المبلغ", "مبلغ", "القيمه", "قيمه", "البيان", "بيان", "الخصم", "خصم", "مركز")
        Dim mentionsReplace = ContainsAny(normalized, "غير", "عدل", "خلي", "اجعل", "خليه", "بدل", "صحح", "خله")
        Return mentionsAmountOrNote AndAlso (mentionsReplace OrElse Regex.IsMatch(NormalizeDigits(normalized), "^(?:ال)?(?:مبلغ|قيمه|بيان|خصم)\s"))
    End Function

    ''' <summary>
    ''' Changes one field, chosen by the first keyword group that matches in this order: amount,
    ''' discount, note, cost center, then a bare amount. A message that mentions both the amount and
    ''' the note updates only the amount.
    ''' </summary>
    Private Shared Sub ApplyDraftEditText(ByVal draft As VelratoReceiptEntryDraft, ByVal text As String, ByVal logContext As SilaAiLogContext)
        Dim normalized = NormalizeForMatch(text)
        Dim amount As Decimal = 0D
        If normalized.Contains("قيمه") OrElse normalized.Contains("قيمة") OrElse normalized.Contains("مبلغ") Then
            ' If TryExtractAmount fails, the existing Amount is kept.
            If TryExtractAmount(text, amount, Nothing) Then draft.Amount = amount
        ElseIf normalized.Contains("خصم") Then
            ' ExtractAmounts fills a throwaway draft, so only its Discount is copied and the
            ' draft's Amount is untouched.
            Dim tempDraft = New VelratoReceiptEntryDraft()
            ExtractAmounts(tempDraft, text, logContext)
            draft.Discount = tempDraft.Discount
        ElseIf normalized.Contains("بيان") OrElse normalized.Contains("ملاحظه") Then
            ' ExtractNote returns "" when it finds nothing, which clears the existing note.
            draft.Note = ExtractNote(text)
        ElseIf normalized.Contains("مركز") OrElse normalized.Contains("تكلفه") Then
            ' CostCenterId is cleared together with the text, so an id resolved for the old name
            ' does not stay attached. If the new text does not match, both stay cleared.
            draft.CostCenterText = ""
            draft.CostCenterId = 0
            ExtractCostCenterText(draft, text)
        ElseIf TryExtractAmount(text, amount, Nothing) Then
            draft.Amount = amount
        End If
    End Sub

    ''' <summary>
    ''' Commas and apostrophes become spaces and whitespace is collapsed; null becomes "".
    ''' </summary>
    Private Shared Function CleanReceiptNote(ByVal value As String) As String
        Dim result = If(value, "").Trim().Replace(",", " ").Replace("'", " ")
        Return Regex.Replace(result, "\s+", " ").Trim()
    End Function

    Private Shared Function NormalizeDigits(ByVal value As String) As String
        ' Null-safe wrapper; the regexes that run on its output match only ASCII digits.
        Return VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, ""))
    End Function

    Private Shared Function NormalizeForMatch(ByVal value As String) As String
        ' The keyword-matching form: Arabic-normalized, digit-normalized, trimmed and lowercased
        ' with the invariant culture.
        Return VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(value, ""))).Trim().ToLowerInvariant()
    End Function
End Class
