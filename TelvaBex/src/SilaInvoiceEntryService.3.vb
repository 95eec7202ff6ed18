' Resolves the parts of an invoice draft one at a time: the sheet (invoice book), the account,
' then each item line. When a part can't be settled automatically, a pending session is saved and
' a Telegram inline keyboard is built so the user can choose. Each Ensure method returns Nothing
' once its part is resolved, so a caller can run them in sequence and stop at the first
' non-Nothing result. Item lines are matched by loading suggested items, scoring them by exact
' code or id, coverage of important tokens and Levenshtein similarity, and applying one only when
' it clearly wins. Callback data carries the session id plus the item's id or its 1-based line
' number.
Option Strict On
Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaInvoiceEntryService

#Region "Session / Picking"

    ''' <summary>
    ''' Copies the sheet's identity, form type, sale type and skip flag onto the draft, overwriting
    ''' any earlier values, and derives DocumentKind from the main form type.
    ''' </summary>
    Private Shared Sub ApplySheet(draft As VelratoInvoiceEntryDraft, sheet As SilaInvoiceSheetInfo, logContext As SilaAiLogContext)
        draft.SheetId = sheet.SheetId
        draft.SheetName = sheet.SheetName
        draft.SheetTblNoName = sheet.TblNoName
        draft.MainFormType = sheet.MainFormType
        draft.DocumentKind = DocumentKindFromMainFormType(sheet.MainFormType)
        draft.FatoraSarType = sheet.DefaultSarType
        draft.SkipSetItemOrHesabMelsavel = sheet.SkipSetItemOrHesabMelsavel



        ' Store, currency and cost center are only defaults: they are filled when the draft has
        ' none (value <= 0) and the sheet offers a positive one. For example, a draft StoreId of 3
        ' stays 3, while 0 with a sheet default of 5 becomes 5.
        If draft.StoreId <= 0 AndAlso sheet.DefaultStoreId > 0 Then
            draft.StoreId = sheet.DefaultStoreId
        End If

        If draft.CurrID <= 0 AndAlso sheet.DefaultCurrId > 0 Then
            draft.CurrID = sheet.DefaultCurrId
        End If

        If draft.CostCenterId <= 0 AndAlso sheet.DefaultTreeCostId > 0 Then
            draft.CostCenterId = sheet.DefaultTreeCostId
        End If


    End Sub

    ''' <summary>
    ''' Returns Nothing when the draft already has a sheet or one can be chosen automatically.
    ''' Otherwise it returns a failure or a user-pick result. Candidate sheets come from the main
    ''' form type if known, else from the document kind, else from all approval sheets.
    ''' </summary>
    Private Shared Function EnsureApprovalSheetResolved(chatId As Long,
                                                       draft As SilaInvoiceApprovalDraft,
                                                       logContext As SilaAiLogContext) As SilaProcessResult
        If draft.SheetId > 0 Then Return Nothing

        Dim sheetsTable As DataTable

        If draft.MainFormType > 0 Then
            sheetsTable = LoadSheetsByMainFormType(draft.MainFormType, logContext)
        ElseIf Not String.IsNullOrWhiteSpace(draft.DocumentKind) Then
            sheetsTable = LoadSheetsByDocumentKind(draft.DocumentKind, logContext)
        Else
            sheetsTable = LoadApprovalInvoiceSheets(logContext)

        End If

        ' Ambiguous return or preliminary documents still need the user to settle the form type,
        ' so for them even a single candidate sheet is not picked silently.
        Dim documentAwaitsMainFormType As Boolean =
            String.Equals(If(draft.DocumentKind, ""), "return_ambiguous", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(If(draft.DocumentKind, ""), "preliminary_ambiguous", StringComparison.OrdinalIgnoreCase)

        ' An empty candidate list ends with a failure message and saves no session.
        If sheetsTable Is Nothing OrElse sheetsTable.Rows.Count = 0 Then
            Return SilaProcessResult.CreateFailure("لم أجد دفتر فاتورة مناسباً للاعتماد في TblSheet.", "")
        End If

        ' With a known form type, a sheet whose name matches the original text takes precedence
        ' over the single-sheet rule below.
        If draft.MainFormType > 0 Then
            Dim exactRow As DataRow = PickExactSheetForText(sheetsTable,
                                       draft.OriginalText,
                                       MainFormTypeName(draft.MainFormType))

            If exactRow IsNot Nothing Then
                Dim exactSheet As SilaInvoiceSheetInfo = BuildSheetInfo(exactRow)
                ApplyApprovalSheet(draft, exactSheet, logContext, "specific_sheet_name")
                Return Nothing
            End If
        End If

        If sheetsTable.Rows.Count = 1 AndAlso Not documentAwaitsMainFormType Then
            Dim singleSheet As SilaInvoiceSheetInfo = BuildSheetInfo(sheetsTable.Rows(0))
            ApplyApprovalSheet(draft, singleSheet, logContext, "single_document_type_sheet")
            Return Nothing
        End If

        ' Sheet options are tagged with the pending-sheet field so the picked callback can be
        ' routed back to this step.
        Dim options As List(Of VelratoSuggestionOption) =
            ConvertOptions(BuildSheetOptions(sheetsTable), PendingApprovalSheet)

        ' A null session id is turned into an empty string before saving. The keyboard below uses
        ' the id of the session returned by the save call.
        draft.SessionId = If(draft.SessionId, "")

        Dim s As SilaPendingPlanSession = SaveApprovalSession(chatId, draft, PendingApprovalSheet, options)

        Dim keyboard As InlineKeyboardMarkup =
            VelratoTelegramInlinePicker.BuildPicker(s.SessionId, PendingApprovalSheet, options, logContext)

        Return SilaProcessResult.CreateNeedUserPick("اختر دفتر الفاتورة للاعتماد:", keyboard, s)
    End Function


    ''' <summary>
    ''' Sets only the sheet id, name and main form type. Unlike ApplySheet, it fills no store,
    ''' currency or cost-center defaults. A null draft or sheet leaves the draft unchanged.
    ''' </summary>
    Private Shared Sub ApplyApprovalSheet(draft As SilaInvoiceApprovalDraft,
                                          sheet As SilaInvoiceSheetInfo,
                                          logContext As SilaAiLogContext,
                                          matchMode As String)
        If draft Is Nothing OrElse sheet Is Nothing Then Return

        draft.SheetId = sheet.SheetId
        draft.SheetName = sheet.SheetName

        draft.MainFormType = sheet.MainFormType


    End Sub
    ''' <summary>
    ''' Returns Nothing if the account is already set or resolves from AccountText. Every path that
    ''' needs the user sets MissingField to the pending-account field before saving, so the saved
    ''' session records which field is awaited.
    ''' </summary>
    Private Shared Function EnsureAccountResolved(chatId As Long,
                                                 draft As VelratoInvoiceEntryDraft,
                                                 logContext As SilaAiLogContext) As SilaProcessResult
        If draft.AccountId > 0 Then Return Nothing

        ' With no account text there is nothing to search, so the prompt is sent without a
        ' keyboard and asks for a typed account.
        If String.IsNullOrWhiteSpace(draft.AccountText) Then
            draft.MissingField = PendingAccount
            Dim s As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingAccount, Nothing)
            Return SilaProcessResult.CreateNeedUserPick("أدخل الحساب/العميل أو المورد للفاتورة.", Nothing, s)
        End If

        Dim resolution As SilaInvoiceAccountResolution =
            ResolveLeafAccount(draft.AccountText, logContext)

        ' A single resolved leaf account is applied directly and no session is saved.
        If resolution.ResolvedAccount IsNot Nothing Then
            ApplyAccount(draft, resolution.ResolvedAccount, logContext)
            Return Nothing
        End If

        ' No suggestions: the text is echoed back and the user is asked for a clearer name or an
        ' account number.
        If resolution.Suggestions Is Nothing OrElse resolution.Suggestions.Count = 0 Then
            draft.MissingField = PendingAccount
            Dim s As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingAccount, Nothing)
            Return SilaProcessResult.CreateNeedUserPick(
                "لم أجد الحساب المطلوب: " & draft.AccountText & Environment.NewLine &
                "اكتب جزءاً أوضح من اسم الحساب، أو أرسل رقم الحساب.",
                Nothing, s)
        End If

        Dim options As List(Of VelratoSuggestionOption) =
            ConvertOptions(resolution.Suggestions, PendingAccount)

        draft.MissingField = PendingAccount
        Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingAccount, options)

        Dim keyboard As InlineKeyboardMarkup =
            VelratoTelegramInlinePicker.BuildPicker(session.SessionId, PendingAccount, options, logContext)

        Return SilaProcessResult.CreateNeedUserPick("اختر الحساب:", keyboard, session)

    End Function

    ''' <summary>
    ''' Maps the account's TreeId, TreeNum and TreeName onto the draft's id, code and name. The
    ''' account must not be null.
    ''' </summary>
    Private Shared Sub ApplyAccount(draft As VelratoInvoiceEntryDraft,
                                   account As SilaInvoiceAccountInfo,
                                   logContext As SilaAiLogContext)
        draft.AccountId = account.TreeId
        draft.AccountCode = account.TreeNum
        draft.AccountName = account.TreeName



    End Sub

    ''' <summary>
    ''' Walks the lines in order and stops at the first line that can't be resolved, returning a
    ''' pick result for it. Lines before it have been resolved in place, so a later call resumes
    ''' from the first line still lacking an ItemId. Returns Nothing only when the loop finishes.
    ''' </summary>
    Private Shared Function EnsureItemsResolved(chatId As Long,
                                               draft As VelratoInvoiceEntryDraft,
                                               logContext As SilaAiLogContext) As SilaProcessResult

        For i As Integer = 0 To draft.Items.Count - 1
            Dim line As VelratoInvoiceEntryLineDraft = draft.Items(i)
            If line Is Nothing Then Continue For

            ' Renumbering happens before the resolved-line skip, so every non-null line visited
            ' gets its 1-based position. For example, the third entry gets 3.
            line.LineIndex = i + 1

            If line.ItemId > 0 Then Continue For

            Dim isAwaitedItemRename As Boolean =
                String.Equals((If(draft.MissingField, "")).Trim(), PendingItemRename, StringComparison.OrdinalIgnoreCase) AndAlso
                draft.MissingItemIndex = i

            ' An empty item text can't be searched, so only the action buttons (create, rename,
            ' delete, cancel) are offered.
            If String.IsNullOrWhiteSpace(line.ItemText) Then
                draft.MissingField = PendingItem
                draft.MissingItemIndex = i

                Dim sEmpty As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingItem, Nothing)
                Dim msgEmpty As String = BuildUnresolvedItemMessage(line, i, False, logContext)
                Dim keyboardEmpty As InlineKeyboardMarkup =
                    BuildItemActionKeyboard(sEmpty.SessionId, True, logContext, i, line.ItemText)

                Return SilaProcessResult.CreateNeedUserPick(msgEmpty, keyboardEmpty, sEmpty)
            End If

            ' The resolver gets only the line's item text.
            Dim itemResolution As SilaEntityResolutionResult = SilaItemResolver.Resolve(
                New VelratoEntityRef("item") With {.Text = line.ItemText},
                logContext
            )

            If itemResolution IsNot Nothing Then
                ' A resolved entity is reloaded by id to get its full unit and cost data. If that
                ' load returns Nothing, the code falls through to the suggestion handling below.
                If itemResolution.ResolvedEntity IsNot Nothing AndAlso itemResolution.ResolvedEntity.Id.HasValue Then
                    Dim resolvedById As SilaInvoiceItemInfo =
                        LoadItemById(itemResolution.ResolvedEntity.Id.Value, logContext)

                    If resolvedById IsNot Nothing Then
                        ApplyItem(draft, i, resolvedById, logContext)
                        Continue For
                    End If
                End If
            End If

            If itemResolution IsNot Nothing AndAlso itemResolution.Suggestions IsNot Nothing AndAlso itemResolution.Suggestions.Count > 0 Then
                ' A clear winner among the suggestions is applied without asking. Only ambiguous
                ' cases reach the picker.
                If TryAutoApplyItemMatch(draft, i, line, itemResolution.Suggestions, logContext) Then
                    Continue For
                End If

                Dim itemOptions As List(Of VelratoSuggestionOption) =
                    ConvertOptions(itemResolution.Suggestions, PendingItem)

                ' MissingItemIndex is 0-based, while the action buttons carry the 1-based line
                ' number.
                draft.MissingField = PendingItem
                draft.MissingItemIndex = i

                Dim sSelection As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingItem, itemOptions)

                Dim keyboardWithSuggestions As InlineKeyboardMarkup =
                    BuildItemResolutionKeyboard(sSelection.SessionId, itemOptions, logContext, i, line.ItemText)

                Dim msgWithSuggestions As String = BuildUnresolvedItemMessage(line, i, True, logContext)

                Return SilaProcessResult.CreateNeedUserPick(msgWithSuggestions, keyboardWithSuggestions, sSelection)
            End If

            ' Neither a resolved entity nor suggestions: treated like the empty-text case, with
            ' action buttons only.
            draft.MissingField = PendingItem
            draft.MissingItemIndex = i

            Dim sRetry As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingItem, Nothing)
            Dim msgRetry As String = BuildUnresolvedItemMessage(line, i, False, logContext)
            Dim keyboardRetry As InlineKeyboardMarkup =
                BuildItemActionKeyboard(sRetry.SessionId, True, logContext, i, line.ItemText)

            Return SilaProcessResult.CreateNeedUserPick(msgRetry, keyboardRetry, sRetry)
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the line from the item and recomputes the base quantity. Kmia = FatoraKmia × UnitKmia,
    ''' rounded to 3 decimals. The index must be in range, because no bounds check is made here.
    ''' </summary>
    Private Shared Sub ApplyItem(draft As VelratoInvoiceEntryDraft,
                                 index As Integer,
                                 item As SilaInvoiceItemInfo,
                                 logContext As SilaAiLogContext)
        Dim line As VelratoInvoiceEntryLineDraft = draft.Items(index)

        line.ItemId = item.ItemId
        line.ItemNo = item.ItemNo
        line.ItemName = item.ItemName
        line.UnitID = item.UnitID
        line.UnitName = item.UnitName
        ' A non-positive unit factor is treated as 1. For example, 2.5 invoice units with a factor
        ' of 12 give Kmia 30.000, and a factor of 0 gives 2.500.
        line.UnitKmia = If(item.UnitKmia <= 0D, 1D, item.UnitKmia)

        If line.FatoraKmia <= 0D Then
            line.FatoraKmia = 1D
        End If

        line.Kmia = Math.Round(line.FatoraKmia * line.UnitKmia, 3)
        line.ItemCost = item.ItemCost
    End Sub

    ''' <summary>
    ''' Replaces the line's text and clears its item, unit and price data, but keeps the typed
    ''' quantity. Out-of-range indexes or a null line return silently.
    ''' </summary>
    Private Shared Sub ApplyItemRenamePreservingValues(draft As VelratoInvoiceEntryDraft,
                                                       index As Integer,
                                                       newItemText As String,
                                                       replacementRawText As String,
                                                       logContext As SilaAiLogContext)
        If draft Is Nothing OrElse draft.Items Is Nothing OrElse index < 0 OrElse index >= draft.Items.Count Then Return

        Dim line As VelratoInvoiceEntryLineDraft = draft.Items(index)
        If line Is Nothing Then Return

        ' Only the first rename records the original text, so later renames keep the very first
        ' raw line.
        If String.IsNullOrWhiteSpace(line.OriginalLineText) Then
            line.OriginalLineText = If(line.RawText, "")
        End If

        line.RawText = If(replacementRawText, "").Trim()
        line.ItemText = If(newItemText, "").Trim()

        ' ItemId 0 makes EnsureItemsResolved treat this line as unresolved again on its next pass.
        line.ItemId = 0
        line.ItemNo = ""
        line.ItemName = ""

        line.UnitID = 0
        line.UnitName = ""
        ' UnitID is cleared but the unit factor is kept. With FatoraKmia 3 and UnitKmia 6, Kmia
        ' stays 18.000 until a new item is applied.
        line.UnitKmia = If(line.UnitKmia <= 0D, 1D, line.UnitKmia)

        If line.FatoraKmia <= 0D Then
            line.FatoraKmia = 1D
        End If

        line.Kmia = Math.Round(line.FatoraKmia * line.UnitKmia, 3)

        line.LocalPrice = 0D
        line.LineTotal = 0D
        line.ItemCost = 0D
        line.LineIndex = index + 1
    End Sub

#End Region

#Region "Item Matching Utilities"

    ''' <summary>
    ''' Loads up to 10 suggested items, scores them against the cleaned input, and applies one only
    ''' when a decision rule below selects it. Returns True only when a line was filled.
    ''' </summary>
    Private Shared Function TryAutoApplyItemMatch(draft As VelratoInvoiceEntryDraft,
                                                  index As Integer,
                                                  line As VelratoInvoiceEntryLineDraft,
                                                  suggestions As IEnumerable(Of VelratoSuggestionOption),
                                                  logContext As SilaAiLogContext) As Boolean
        If draft Is Nothing OrElse line Is Nothing OrElse suggestions Is Nothing Then Return False

        Dim resolvedItems As New List(Of SilaInvoiceItemInfo)
        For Each suggestion As VelratoSuggestionOption In suggestions
            ' Suggestions with no positive id, or whose item can't be loaded, are skipped and
            ' don't count toward the cap.
            If suggestion Is Nothing OrElse suggestion.EntityId <= 0 Then Continue For

            Dim found As SilaInvoiceItemInfo = LoadItemById(suggestion.EntityId, logContext)
            If found IsNot Nothing Then resolvedItems.Add(found)
            If resolvedItems.Count >= 10 Then Exit For
        Next

        If resolvedItems.Count = 0 Then Return False

        Dim cleanInputText As String = CleanInvoiceItemLookupText(line.ItemText)
        Dim inputNorm As String = NormalizeItemMatchText(cleanInputText)
        ' Input that normalizes to nothing (for example, only quantity and price labels) is never
        ' auto-matched.
        If inputNorm = "" Then Return False

        Dim bestItem As SilaInvoiceItemInfo = Nothing
        Dim bestScore As Decimal = 0D
        Dim secondScore As Decimal = 0D

        Dim exactCodeMatches As New List(Of SilaInvoiceItemInfo)
        Dim importantTokenMatches As New List(Of SilaInvoiceItemInfo)

        For Each candidate As SilaInvoiceItemInfo In resolvedItems
            Dim reason As String = ""
            Dim candidateScore As Decimal = ComputeInvoiceItemAutoMatchScore(inputNorm, cleanInputText, candidate, reason)

            If HasExactItemCodeToken(cleanInputText, candidate) Then
                exactCodeMatches.Add(candidate)
            End If

            If HasAllImportantItemTokens(inputNorm, candidate) Then
                importantTokenMatches.Add(candidate)
            End If

            ' A candidate that ties the best score lands in secondScore, so two equal top scores
            ' give a gap of 0 and block the gap rule. The first candidate with the top score stays
            ' bestItem.
            If candidateScore > bestScore Then
                secondScore = bestScore
                bestScore = candidateScore
                bestItem = candidate
            ElseIf candidateScore > secondScore Then
                secondScore = candidateScore
            End If
        Next

        Dim decisionMode As String = ""

        ' Rules in order: exactly one exact code or id match, then exactly one candidate holding
        ' all important tokens, then a lone candidate scoring at least 0.92, then a best of at
        ' least 0.92 leading the second by at least 0.04. For example, 0.95 against 0.90 applies,
        ' but 0.95 against 0.93 does not. Two exact-code matches fall through to the later rules.
        If exactCodeMatches.Count = 1 Then
            bestItem = exactCodeMatches(0)
            bestScore = 1.0D
            decisionMode = "exact_code_or_id"
        ElseIf importantTokenMatches.Count = 1 Then
            bestItem = importantTokenMatches(0)
            If bestScore < 0.94D Then bestScore = 0.94D
            decisionMode = "all_important_tokens_unique"
        ElseIf resolvedItems.Count = 1 AndAlso bestScore >= 0.92D Then
            decisionMode = "single_high_similarity"
        ElseIf bestItem IsNot Nothing AndAlso bestScore >= 0.92D AndAlso (bestScore - secondScore) >= 0.04D Then
            decisionMode = "high_similarity_gap"
        End If

        If decisionMode <> "" AndAlso bestItem IsNot Nothing Then
            ApplyItem(draft, index, bestItem, logContext)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Scores 1 for an exact normalized match on name, code or id, or for an exact code token.
    ''' Otherwise it takes the larger similarity against the name and against the code, and reason
    ''' records which one won.
    ''' </summary>
    Private Shared Function ComputeInvoiceItemAutoMatchScore(inputNorm As String,
                                                             inputText As String,
                                                             item As SilaInvoiceItemInfo,
                                                             ByRef reason As String) As Decimal
        reason = ""
        If item Is Nothing Then Return 0D

        Dim itemNameNorm As String = NormalizeItemMatchText(item.ItemName)
        Dim itemNoNorm As String = NormalizeItemMatchText(item.ItemNo)
        ' The id is compared as invariant digits, so the input "1234" scores 1 against ItemId
        ' 1234.
        Dim itemIdNorm As String = item.ItemId.ToString(Globalization.CultureInfo.InvariantCulture)

        If inputNorm <> "" AndAlso
            (inputNorm = itemNameNorm OrElse
             inputNorm = itemNoNorm OrElse
             inputNorm = itemIdNorm) Then
            reason = "exact_normalized"
            Return 1.0D
        End If

        If HasExactItemCodeToken(inputText, item) Then
            reason = "exact_code_or_id"
            Return 1.0D
        End If

        Dim nameScore As Decimal = NormalizedSimilarity(inputNorm, itemNameNorm)
        reason = "name_similarity"

        If itemNoNorm <> "" Then
            Dim codeScore As Decimal = NormalizedSimilarity(inputNorm, itemNoNorm)
            If codeScore > nameScore Then
                nameScore = codeScore
                reason = "code_similarity"
            End If
        End If

        Return nameScore
    End Function

    ''' <summary>
    ''' Compares each code-like token in the input with the item id and ItemNo, after both sides are
    ''' reduced to lowercase ASCII letters and digits. For example, the input "AB-123" matches
    ''' ItemNo "ab 123", since both reduce to "ab123".
    ''' </summary>
    Private Shared Function HasExactItemCodeToken(inputText As String, item As SilaInvoiceItemInfo) As Boolean
        If item Is Nothing Then Return False

        Dim normalizedText As String = NormalizeDigits(If(inputText, ""))
        Dim itemId As String = item.ItemId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim itemNo As String = If(item.ItemNo, "").Trim()

        ' Tokens must start with an ASCII letter or digit and may contain _ - / . +. Spaces split
        ' tokens, so the input "AB 123" becomes "AB" and "123" and doesn't match "ab123".
        For Each m As Match In Regex.Matches(normalizedText, "[A-Za-z0-9][A-Za-z0-9_\-/.+]*")
            Dim token As String = NormalizeCodeToken(m.Value)
            If token = "" Then Continue For

            If token = NormalizeCodeToken(itemId) Then Return True
            If itemNo <> "" AndAlso token = NormalizeCodeToken(itemNo) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' True when the input has at least two important tokens and all of them occur in the item
    ''' name. Extra tokens in the name don't matter. A strong code token then suffices; otherwise
    ''' three or more tokens are needed. For example, {cable, ab12} passes, while {red, cable} does
    ''' not.
    ''' </summary>
    Private Shared Function HasAllImportantItemTokens(inputNorm As String, item As SilaInvoiceItemInfo) As Boolean
        If item Is Nothing OrElse inputNorm = "" Then Return False

        Dim itemNorm As String = NormalizeItemMatchText(item.ItemName)
        If itemNorm = "" Then Return False

        Dim inputTokens As HashSet(Of String) = ImportantItemTokens(inputNorm)
        Dim itemTokens As HashSet(Of String) = ImportantItemTokens(itemNorm)

        If inputTokens.Count < 2 Then Return False

        For Each token As String In inputTokens
            If Not itemTokens.Contains(token) Then Return False
        Next

        For Each token As String In inputTokens
            If LooksLikeStrongItemCodeToken(token) Then Return True
        Next

        Return inputTokens.Count >= 3
    End Function

    ''' <summary>
    ''' Splits text into runs of letters and digits, drops tokens shorter than 2 characters and the
    ''' filler words listed, and keeps the rest in a case-insensitive set, so repeated words count
    ''' once.
    ''' </summary>
    Private Shared Function ImportantItemTokens(value As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each m As Match In Regex.Matches(NormalizeItemMatchText(value), "[\p{L}\p{N}]+")
            Dim token As String = m.Value.Trim()
            If token.Length < 2 Then Continue For

            If token = "item" OrElse token = "qty" OrElse token = "price" OrElse token = "total" Then
                Continue For
            End If

            result.Add(token)
        Next

        Return result
    End Function

    ''' <summary>
    ''' A strong code has at least 4 characters mixing an ASCII letter and a digit (for example
    ''' "ab12"), or is all digits with at least 5 characters (for example "12345"). "1234" is not
    ''' strong.
    ''' </summary>
    Private Shared Function LooksLikeStrongItemCodeToken(token As String) As Boolean
        Dim t As String = If(token, "").Trim()

        If t.Length >= 4 AndAlso Regex.IsMatch(t, "[A-Za-z]") AndAlso Regex.IsMatch(t, "[0-9]") Then
            Return True
        End If

        If t.Length >= 5 AndAlso Regex.IsMatch(t, "^[0-9]+$") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Strips quantity, price and total labels with their numbers, "x 3" style multipliers, and
    ''' Arabic quantity or price labels with any number, then collapses spaces. For example, "cable
    ''' qty: 5 price 12.5" becomes "cable".
    ''' </summary>
    Private Shared Function CleanInvoiceItemLookupText(value As String) As String
        Dim t As String = NormalizeDigits(If(value, "")).Trim()
        If t = "" Then Return ""

        t = Regex.Replace(t, "(?i)\b(qty|quantity|price|unit\s*price|total)\b\s*[:=]?\s*[0-9.,]+", " ")
        t = Regex.Replace(t, "(?i)\b[x×*]\b\s*[0-9.,]+", " ")
        t = Regex.Replace(t, "\b(?:كمية|عدد|سعر|الإجمالي|اجمالي|المجموع|الخصم|الصافي)\b\s*[:=]?\s*[0-9.,]*", " ")
        t = Regex.Replace(t, "\s+", " ").Trim()

        Return t
    End Function

    ''' <summary>
    ''' Builds on NormalizeForMatch: every run of non-letter, non-digit characters becomes one
    ''' space. For example, "AB-12/3" becomes "AB 12 3", with letter case left to NormalizeForMatch.
    ''' </summary>
    Private Shared Function NormalizeItemMatchText(value As String) As String
        Dim t As String = NormalizeForMatch(value)
        t = Regex.Replace(t, "[^\p{L}\p{N}]+", " ")
        t = Regex.Replace(t, "\s+", " ").Trim()
        Return t
    End Function

    ''' <summary>
    ''' Keeps only lowercase ASCII letters and digits, so a token made only of non-ASCII letters
    ''' reduces to "" and is ignored by the caller.
    ''' </summary>
    Private Shared Function NormalizeCodeToken(value As String) As String
        Dim t As String = NormalizeDigits(If(value, "")).Trim().ToLowerInvariant()
        t = Regex.Replace(t, "[^a-z0-9]+", "")
        Return t
    End Function

    ''' <summary>
    ''' Similarity is 1 − distance / longer length, floored at 0. For example, "cable" and "cabel"
    ''' have distance 2 and length 5, giving 0.6. Strings of 2 characters or fewer score 0 unless
    ''' they are identical.
    ''' </summary>
    Private Shared Function NormalizedSimilarity(a As String, b As String) As Decimal
        If String.IsNullOrWhiteSpace(a) OrElse String.IsNullOrWhiteSpace(b) Then Return 0D
        If a = b Then Return 1D

        If a.Length <= 2 OrElse b.Length <= 2 Then Return 0D

        Dim maxLen As Integer = Math.Max(a.Length, b.Length)
        If maxLen <= 0 Then Return 0D

        Dim distance As Integer = LevenshteinDistance(a, b)
        Dim score As Decimal = 1D - (CDec(distance) / CDec(maxLen))
        If score < 0D Then score = 0D
        Return score
    End Function

    ''' <summary>
    ''' Standard edit distance (insert, delete, substitute, each costing 1), kept in two rows of m+1
    ''' cells, so memory grows with the second string only.
    ''' </summary>
    Private Shared Function LevenshteinDistance(a As String, b As String) As Integer
        Dim s As String = If(a, "")
        Dim t As String = If(b, "")

        Dim n As Integer = s.Length
        Dim m As Integer = t.Length

        If n = 0 Then Return m
        If m = 0 Then Return n

        Dim previous(m) As Integer
        Dim current(m) As Integer

        For j As Integer = 0 To m
            previous(j) = j
        Next

        For i As Integer = 1 To n
            current(0) = i

            For j As Integer = 1 To m
                Dim cost As Integer = If(s(i - 1) = t(j - 1), 0, 1)
                current(j) = Math.Min(Math.Min(current(j - 1) + 1, previous(j) + 1), previous(j - 1) + cost)
            Next

            ' Swapping the buffers leaves the row just computed in previous. The old row is reused
            ' as current and is fully rewritten on the next pass, which is why the result is read
            ' from previous(m).
            Dim tmp() As Integer = previous
            previous = current
            current = tmp
        Next

        Return previous(m)
    End Function

    ''' <summary>
    ''' Quotes the line's item text, or a placeholder when it is blank, and asks the user to type a
    ''' correct name or choose. A choose heading is added only when suggestions will be shown.
    ''' </summary>
    Private Shared Function BuildUnresolvedItemMessage(line As VelratoInvoiceEntryLineDraft,
                                                       index As Integer,
                                                       hasSuggestions As Boolean,
                                                       Optional logContext As SilaAiLogContext = Nothing) As String
        Dim detailedItemTitle As String = If(line Is Nothing, "", If(line.ItemText, "")).Trim()
        If detailedItemTitle = "" Then detailedItemTitle = "غير محدد"

        Dim msg As String =
            "لم أجد الصنف:" & Environment.NewLine &
            "«" & detailedItemTitle & "»" & Environment.NewLine & Environment.NewLine &
            "اكتب اسم الصنف الصحيح أو اختر من الاقتراحات."

        If hasSuggestions Then
            msg &= Environment.NewLine & Environment.NewLine & "اختر الصنف:"
        End If

        Return msg
    End Function

    ''' <summary>
    ''' Shows a quantity of 1 when none is positive, and a placeholder saying the price will be set
    ''' automatically when Price has no value. The note line is added only when it is not blank.
    ''' </summary>
    Private Shared Function BuildItemLineValuesText(line As VelratoInvoiceEntryLineDraft) As String
        Dim qty As Decimal = 1D
        If line IsNot Nothing AndAlso line.FatoraKmia > 0D Then
            qty = line.FatoraKmia
        End If

        Dim price As String = "سيتم تحديده تلقائياً"
        If line IsNot Nothing AndAlso line.Price.HasValue Then
            price = FormatAmount(line.Price.Value)
        End If

        Dim note As String = If(line Is Nothing, "", If(line.Note, "")).Trim()

        Dim msg As String =
            "الكمية: " & FormatAmount(qty) & Environment.NewLine &
            "السعر: " & price

        If note <> "" Then
            msg &= Environment.NewLine & "الملاحظة: " & note
        End If

        Return msg
    End Function

    ''' <summary>
    ''' One button per suggestion with a positive id, with callback data
    ''' "pick|&lt;session&gt;|invoice_draft_item|&lt;entityId&gt;", followed by the action rows with
    ''' rename always included. Telegram caps callback data at 64 bytes, so the session id length
    ''' matters.
    ''' </summary>
    Private Shared Function BuildItemResolutionKeyboard(sessionId As String,
                                                        options As IEnumerable(Of VelratoSuggestionOption),
                                                        logContext As SilaAiLogContext,
                                                        Optional itemIndex As Integer = -1,
                                                        Optional itemText As String = "") As InlineKeyboardMarkup
        Dim rows As New List(Of InlineKeyboardButton())

        If options IsNot Nothing Then
            For Each option1 As VelratoSuggestionOption In options
                If option1 Is Nothing OrElse option1.EntityId <= 0 Then Continue For

                Dim label As String = BuildItemSuggestionLabel(option1)
                Dim data As String = "pick|" & sessionId & "|invoice_draft_item|" &
                                     option1.EntityId.ToString(Globalization.CultureInfo.InvariantCulture)

                rows.Add(New InlineKeyboardButton() {
                    InlineKeyboardButton.WithCallbackData(label, data)
                })
            Next
        End If

        rows.AddRange(BuildItemActionRows(sessionId, True, logContext, itemIndex, itemText))

        Return New InlineKeyboardMarkup(rows)
    End Function

    ''' <summary>
    ''' Offers the action rows without suggestion buttons.
    ''' </summary>
    Private Shared Function BuildItemActionKeyboard(sessionId As String,
                                                    includeRename As Boolean,
                                                    Optional logContext As SilaAiLogContext = Nothing,
                                                    Optional itemIndex As Integer = -1,
                                                    Optional itemText As String = "") As InlineKeyboardMarkup
        Return New InlineKeyboardMarkup(BuildItemActionRows(sessionId, includeRename, logContext, itemIndex, itemText))
    End Function

    ''' <summary>
    ''' Rows are, in order: create a new item card, optionally rename, delete this line, and cancel
    ''' the invoice. Each callback reads
    ''' "&lt;action&gt;|&lt;session&gt;|invoice_draft_item|&lt;n&gt;".
    ''' </summary>
    Private Shared Function BuildItemActionRows(sessionId As String,
                                                includeRename As Boolean,
                                                Optional logContext As SilaAiLogContext = Nothing,
                                                Optional itemIndex As Integer = -1,
                                                Optional itemText As String = "") As List(Of InlineKeyboardButton())
        Dim rows As New List(Of InlineKeyboardButton())

        ' n is the 1-based line number. For example, itemIndex 2 gives "3", and the default of −1
        ' gives "0".
        Dim itemNo As Integer = If(itemIndex >= 0, itemIndex + 1, 0)
        Dim itemNoText As String = itemNo.ToString(Globalization.CultureInfo.InvariantCulture)

        Dim createData As String = "invoice_item_create|" & sessionId & "|invoice_draft_item|" & itemNoText
        Dim renameData As String = "invoice_item_rename|" & sessionId & "|invoice_draft_item|" & itemNoText
        Dim deleteData As String = "invoice_item_delete|" & sessionId & "|invoice_draft_item|" & itemNoText
        Dim cancelData As String = "invoice_item_cancel|" & sessionId & "|invoice_draft_item|" & itemNoText

        rows.Add(New InlineKeyboardButton() {
            InlineKeyboardButton.WithCallbackData("فتح بطاقة صنف جديدة", createData)
        })

        If includeRename Then
            rows.Add(New InlineKeyboardButton() {
                InlineKeyboardButton.WithCallbackData("كتابة اسم صنف آخر", renameData)
            })
        End If

        rows.Add(New InlineKeyboardButton() {
            InlineKeyboardButton.WithCallbackData("حذف هذا الصنف", deleteData)
        })

        rows.Add(New InlineKeyboardButton() {
            InlineKeyboardButton.WithCallbackData("إلغاء الفاتورة", cancelData)
        })

        Return rows
    End Function

#End Region

End Class
