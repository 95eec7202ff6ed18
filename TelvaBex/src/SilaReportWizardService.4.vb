' Text and keyboard helpers for the report wizard. They map option keys to display labels, detect
' a report category from free text, and match terms by substring. U turns space-separated hex code
' points into a string. Category detection runs in tiers: it rejects write requests, requires a
' general report term, rejects exclusion terms, then checks category terms in a fixed order, so
' the earlier category wins. The option keyboard lays out preferred options two per row and ends
' with a cancel row.
Imports System.Globalization
Imports System.Text
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaReportWizardService

    ''' <summary>
    ''' Trims and lowercases the key; several aliases share one label. Unknown keys return fallback
    ''' as given, including Nothing.
    ''' </summary>
    Private Shared Function GetWizardOptionDisplayLabel(optionKey As String, fallback As String) As String
        Select Case (If(optionKey, "").Trim().ToLowerInvariant())
            Case "imove" : Return U("")
            Case "iprofit", "sprofit" : Return U("")
            Case "imsales", "smove" : Return U("")
            Case "impurchases", "pmove" : Return U("")
            Case "imsalesreturn" : Return U("")
            Case "impurchasereturn" : Return U("")
            Case "imtempsales" : Return U("")
            Case "imtemppurchases" : Return U("")
            Case "imopening" : Return U("")
            Case "imtransfer" : Return U("")
            Case "immanufacturing" : Return U("")
            Case "immaterialissue" : Return U("")
            Case "immaterialreceipt" : Return U("")
            Case "imsupplyorder" : Return U("")
            Case "impurchaseorder" : Return U("")
            Case "iwait", "swait" : Return U("")
            Case "idel", "sdel" : Return U("")
            Case "srecon" : Return U("")
            Case "stotal" : Return U("")
            Case "ptotal" : Return U("")
            Case "sbycust" : Return U("")
            Case "sbyitem" : Return U("")
            Case "smost", "itemsoldmost" : Return U("")
            Case "sleast", "itemsoldleast", "leastsold" : Return U("")
            Case "unsold" : Return U("")
            Case "invmove" : Return U("")
            Case "invmovegrp" : Return U("")
            Case "invvalue" : Return U("")
            Case "invbal" : Return U("")
            Case "itemmove" : Return U("")
            Case "itemlist" : Return U("")
            Case "itemgroup" : Return U("")
            Case "itemdetail" : Return U("")
            Case "itembal" : Return U("")
            Case "negstock" : Return U("")
            Case "stagnant" : Return U("")
            Case "invaccrecon" : Return U("")
            Case "rqabd" : Return U("")
            Case "rpay" : Return U("")
            Case "rmove" : Return U("")
            Case "racc" : Return U("")
            Case "jmove" : Return U("")
            Case "jmovegrp" : Return U("")
            Case "accstmt" : Return U("")
            Case "accstmtitems" : Return U("")
            Case "inactive" : Return U("")
            Case "accinsight" : Return U("")
            Case "accbal" : Return U("")
            Case "trial" : Return U("")
            Case "final" : Return U("")
            Case Else : Return fallback
        End Select
    End Function

    ''' <summary>
    ''' Returns "" for empty text, write requests, text without a general report term, or text with
    ''' any exclusion term. Otherwise it returns the first category whose terms match. Example: text
    ''' matching both sales and inventory terms yields "sales_reports" because that check comes
    ''' first.
    ''' </summary>
    Private Shared Function DetectGeneralReportCategoryPatched(text As String) As String
        Dim normalized As String = SilaIntentFrameService.NormalizeIntentText(SilaResultFormatter.NormalizeIncomingText(text, Nothing))
        If normalized = "" Then
            Return ""
        End If

        If LooksLikeWriteRequest(normalized) Then
            Return ""
        End If

        If Not ContainsAnyNormalized(normalized, {U(""), U(""), U("")}) Then
            Return ""
        End If

        If ContainsAnyNormalized(normalized, {U(""), U(""), U(""), U(""), U(""), U(""), U(""), U(""), U(""), U(""), U(""), U(""), U("")}) Then
            Return ""
        End If

        If ContainsAnyNormalized(normalized, {U(""), U("")}) Then Return "invoice_reports"
        If ContainsAnyNormalized(normalized, {U(""), U("")}) Then Return "sales_reports"
        If ContainsAnyNormalized(normalized, {U(""), U("")}) Then Return "purchases_reports"
        If ContainsAnyNormalized(normalized, {U(""), U("")}) Then Return "inventory_reports"
        If ContainsAnyNormalized(normalized, {U(""), U(""), U("")}) Then Return "item_reports"
        If ContainsAnyNormalized(normalized, {U(""), U(""), U(""), U("")}) Then Return "receipt_reports"
        If ContainsAnyNormalized(normalized, {U(""), U("")}) Then Return "journal_reports"
        If ContainsAnyNormalized(normalized, {U(""), U("")}) Then Return "account_reports"
        If ContainsAnyNormalized(normalized, {U(""), U(""), U("")}) Then Return "final_reports"

        Return ""
    End Function

    ''' <summary>
    ''' String.Concat treats Nothing parts as empty.
    ''' </summary>
    Private Shared Function JoinTextParts(ParamArray parts As String()) As String
        Return String.Concat(parts)
    End Function

    ''' <summary>
    ''' Text and each term go through the same two normalizations, so spelling variants compare
    ''' equal before a case-insensitive ordinal substring search. Terms that normalize to empty are
    ''' skipped, because IndexOf with an empty string returns 0 and would match any text.
    ''' </summary>
    Private Shared Function ContainsAnyNormalized(text As String, terms As IEnumerable(Of String)) As Boolean
        Dim normalizedText As String = SilaIntentFrameService.NormalizeIntentText(SilaResultFormatter.NormalizeIncomingText(If(text, ""), Nothing))
        If String.IsNullOrWhiteSpace(normalizedText) OrElse terms Is Nothing Then
            Return False
        End If

        For Each term In terms
            Dim normalizedTerm As String = SilaIntentFrameService.NormalizeIntentText(SilaResultFormatter.NormalizeIncomingText(If(term, ""), Nothing))
            If normalizedTerm = "" Then Continue For
            If normalizedText.IndexOf(normalizedTerm, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Raw counterpart with no normalization. Nothing text becomes empty and blank terms are
    ''' skipped, but terms itself must be a collection because there is no null check on it.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, terms As IEnumerable(Of String)) As Boolean
        Dim normalizedText As String = If(text, "")
        For Each term In terms
            If String.IsNullOrWhiteSpace(term) Then Continue For
            If normalizedText.IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Splits on spaces and tabs and parses each token as hexadecimal. Each parsed value is
    ''' appended as one character through ChrW. Tokens that fail to parse are dropped without error.
    ''' Example: "41 42" gives "AB", and "41 zz" gives "A".
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim normalized As String = If(hexText, "").Trim()
        If normalized = "" Then Return ""

        Dim parts As String() = normalized.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New StringBuilder()
        For Each part In parts
            Dim codeValue As Integer
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codeValue) Then
                builder.Append(ChrW(codeValue))
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Returns Nothing when the session or draft is missing or the category has no preferred keys,
    ''' so the caller can use its default picker. Keys that FindOption cannot resolve are skipped.
    ''' Example: five resolved options give rows of 2, 2 and 1, then the cancel row.
    ''' </summary>
    Private Shared Function TryBuildPatchedOptionSelectionResult(session As SilaPendingPlanSession,
                                                                 draft As SilaReportWizardDraft,
                                                                 logContext As SilaAiLogContext) As SilaProcessResult
        If session Is Nothing OrElse draft Is Nothing Then Return Nothing
        Dim preferredKeys As List(Of String) = GetPreferredWizardOptionKeys(draft.CategoryKey)
        If preferredKeys Is Nothing OrElse preferredKeys.Count = 0 Then Return Nothing

        Dim optionRows As New List(Of InlineKeyboardButton())()
        Dim currentRow As New List(Of InlineKeyboardButton)()

        For Each optionKey In preferredKeys
            Dim [option] As SilaReportWizardOption = FindOption(draft.CategoryKey, optionKey)
            If [option] Is Nothing Then Continue For

            currentRow.Add(VelratoTelegramInlinePicker.BuildCallbackButton(GetWizardOptionDisplayLabel([option].OptionKey, [option].Label), BuildCallback(session.SessionId, "o", [option].OptionKey), logContext))
            ' Starts a new row after every second button.
            If currentRow.Count >= 2 Then
                optionRows.Add(currentRow.ToArray())
                currentRow = New List(Of InlineKeyboardButton)()
            End If
        Next

        ' Flushes a leftover single button so an odd count is not lost.
        If currentRow.Count > 0 Then
            optionRows.Add(currentRow.ToArray())
        End If

        ' Cancel uses the same "x" action as the confirmation keyboard.
        optionRows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(U(""), BuildCallback(session.SessionId, "x", "0"), logContext)
        })

        Return SilaProcessResult.CreateNeedUserPick(BuildCleanOptionPrompt(draft.CategoryKey), New InlineKeyboardMarkup(optionRows), session)
    End Function

End Class
