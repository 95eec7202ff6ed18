' Answers inventory questions typed in chat with read-only SQL analyses, and drives a short
' item-picking dialogue when a named item cannot be matched. Analyze routes normalized text by
' keyword to one of several report builders, and the first matching group wins. The item path runs
' through TryAnalyzeSpecificItemRequest, BuildItemPendingResult and then either
' TryResumePendingItemAnalysis (typed reply) or ProcessPendingItemPick (button pick), all ending
' in AnalyzeItemMovementResolved. State between turns is a pending plan session in
' SilaAiSessionStore, tagged with PendingItemAnalysis and carrying a JSON
' SilaInventoryAnalysisItemPendingState. Every movement query shares the filters from
' BuildInventoryMovementConditions and the matching date parameters from BuildDateParameters.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Public NotInheritable Class VelratoInventoryMovementAnalyzer
    ''' <summary>
    ''' Tag written into PendingEntityType by BuildPendingSession; the resume and pick paths only
    ''' take over a pending session that carries it.
    ''' </summary>
    Private Const PendingItemAnalysis As String = "inventory_analysis_item_pending"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A Nothing type becomes an empty string, and surrounding spaces and letter case are ignored,
    ''' so " Inventory_Analysis_Item_Pending " still matches the tag.
    ''' </summary>
    Public Shared Function IsInventoryAnalysisPendingType(pendingEntityType As String) As Boolean
        Return String.Equals((If(pendingEntityType, "")).Trim(), PendingItemAnalysis, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returning False means the text is not an item analysis request and result stays Nothing, so
    ''' other handlers can try it. Once the request is recognised, the function always returns True
    ''' with result set: a failure message, a pending pick prompt, or the finished analysis.
    ''' </summary>
    Public Shared Function TryAnalyzeSpecificItemRequest(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        ' The normalized text is used only for recognition; extraction below works on the raw
        ' userText.
        If Not LooksLikeSpecificItemAnalysis(SilaAccountingInsightService.Normalize(userText)) Then Return False

        ' Recognition already required non-empty item text from normalized input, but the raw text
        ' is extracted again and can still come out empty. In that case the user gets an example
        ' request instead of an item lookup.
        Dim itemText As String = ExtractItemText(userText)
        If itemText = "" Then
            result = SilaProcessResult.CreateFailure("أحتاج تحديد الصنف للتحليل. مثال: حلل حركة الصنف طابعة في المخزن الرئيسي شهر 4.", "")
            Return True
        End If

        ' An unresolved or absent resolution does not end the flow. It saves a pending session so
        ' that the user's next message or button pick can finish the same request.
        Dim resolution As SilaEntityResolutionResult = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = itemText}, logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            result = BuildItemPendingResult(chatId, userText, itemText, resolution, logContext)
            Return True
        End If

        ' userText is passed whole so the resolved analysis can pull the store clause and date
        ' range out of it again.
        Dim analysis As SilaAccountingInsightAnalysisResult = AnalyzeItemMovementResolved(userText, itemText, resolution.ResolvedEntity, logContext)
        result = AnalysisToProcessResult(analysis)
        Return True
    End Function

    ''' <summary>
    ''' Continues an item analysis that is waiting for the user to name the item. It returns False
    ''' when the chat's latest pending plan is missing, belongs to another flow, or the user has
    ''' clearly moved on; in that last case the pending plan is also dropped.
    ''' </summary>
    Public Shared Function TryResumePendingItemAnalysis(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingKey As String = ""
        ' Only the most recent pending plan for the chat is considered, so an older inventory pick
        ' behind a newer plan of another type is not resumed here.
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, pendingKey) OrElse pending Is Nothing Then Return False
        If Not IsInventoryAnalysisPendingType(pending.PendingEntityType) Then Return False

        ' The access refusal is checked before the pending plan is consumed, so a refused reader
        ' leaves the session in place.
        Dim accessRefusal As SilaProcessResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If accessRefusal IsNot Nothing Then
            result = accessRefusal
            Return True
        End If

        ' A clear new request drops the pending pick and returns False so the message is routed
        ' fresh instead of being read as an item name.
        If LooksLikeClearNewIntent(userText) Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return False
        End If

        ' The reply is usually just an item name, which the extraction rules leave intact. If the
        ' rules strip everything, the whole trimmed reply is tried as the item text.
        Dim itemText As String = ExtractItemText(userText)
        If itemText = "" Then itemText = (If(userText, "")).Trim()

        ' The old session is removed before resolving. If resolution fails again,
        ' BuildItemPendingResult saves a new session with a new id, so only one pending pick
        ' exists per attempt.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        ' The original request is recovered in order: state.OriginalText, then pending.UserText
        ' when the state's text is Nothing. A blank result falls back to this reply. When the JSON
        ' is missing or unreadable, state is Nothing and originalText starts as an empty string,
        ' so the reply is used.
        Dim state As SilaInventoryAnalysisItemPendingState = LoadPendingState(pending)
        Dim originalText As String = If(state Is Nothing, "", state.OriginalText)
        If originalText Is Nothing Then originalText = pending.UserText
        If String.IsNullOrWhiteSpace(originalText) Then originalText = If(userText, "")

        ' Item text comes from the new reply, while the store and date range come from
        ' originalText. A reply such as an item number therefore keeps the first message's store
        ' and period.
        Dim resolution As SilaEntityResolutionResult = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = itemText}, logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            result = BuildItemPendingResult(chatId, originalText, itemText, resolution, logContext)
            Return True
        End If

        Dim analysis As SilaAccountingInsightAnalysisResult = AnalyzeItemMovementResolved(originalText, itemText, resolution.ResolvedEntity, logContext)
        result = AnalysisToProcessResult(analysis)
        Return True
    End Function

    ''' <summary>
    ''' Handles a button pick from the item list. entityId is looked up directly, so no name
    ''' matching happens here.
    ''' </summary>
    Public Shared Function ProcessPendingItemPick(chatId As Long, pending As SilaPendingPlanSession, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        ' A missing session or one from another flow is answered as an expired pick instead of
        ' being analysed.
        If pending Is Nothing OrElse Not IsInventoryAnalysisPendingType(pending.PendingEntityType) Then
            Return SilaProcessResult.CreateFailure("انتهت صلاحية اختيار الصنف. أرسل طلب التحليل مرة أخرى.", "")
        End If

        Dim accessRefusal As SilaProcessResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If accessRefusal IsNot Nothing Then Return accessRefusal

        ' The session is consumed before the lookup, so a vanished item ends the dialogue and the
        ' user must send the name again.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        Dim item As VelratoEntityRef = SilaItemResolver.LookupById(entityId)
        If item Is Nothing Then Return SilaProcessResult.CreateFailure("الصنف المحدد لم يعد متاحاً. اكتب اسم الصنف أو رقمه مرة أخرى.", "")

        ' Same recovery order for the original request as in TryResumePendingItemAnalysis, except
        ' that a blank value falls back to pending.UserText, because there is no typed reply here.
        Dim state As SilaInventoryAnalysisItemPendingState = LoadPendingState(pending)
        Dim originalText As String = If(state Is Nothing, "", state.OriginalText)
        If originalText Is Nothing Then originalText = pending.UserText
        If String.IsNullOrWhiteSpace(originalText) Then originalText = pending.UserText

        ' The picked item's name is passed as itemText, and it appears only in the not-resolved
        ' message if the item has no positive id.
        Return AnalysisToProcessResult(AnalyzeItemMovementResolved(originalText, If(item.Name, ""), item, logContext))
    End Function

    ''' <summary>
    ''' Routes by keyword in a fixed order where the first hit wins. Phrases overlap, so moving a
    ''' check changes routing. For example, the movements-without-store phrases are tested before
    ''' the stored balance check, whose phrase list includes a generic store balance term.
    ''' </summary>
    Public Shared Function Analyze(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim normalized As String = SilaAccountingInsightService.Normalize(userText)

        ' Specific item requests are tested first, so a question about one item's negative balance
        ' is not swallowed by the negative-items list below.
        If LooksLikeSpecificItemAnalysis(normalized) Then
            Return AnalyzeItemMovement(userText, logContext)
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, "رصيدها بالسالب", "رصيد بالسالب", "اصناف سالبة", "أصناف سالبة", "رصيد سالب") Then
            Return AnalyzeNegativeStock(userText, logContext)
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, "بدون تكلفة", "تكلفة صفر", "تكلفة صفرية", "حركة بدون تكلفة") Then
            Return AnalyzeZeroCostMovements(userText, logContext)
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, "بدون مخزن", "حركة بدون مخزن", "حركات مخزون بدون مخزن") Then
            Return AnalyzeMovementsWithoutStore(userText, logContext)
        End If
        If VelratoCanonicalTerms.ContainsAny(normalized, "اختلاف بين رصيد", "فرق بين رصيد", "رصيد الصنف ورصيد المخزن", "رصيد المخزن") Then
            Return AnalyzeStoredBalanceDifferences(userText, logContext)
        End If
        ' Generic item movement phrases that failed the stricter specific-item test still reach
        ' the item path, which then reports a missing or unresolved item.
        If VelratoCanonicalTerms.ContainsAny(normalized, "حركة صنف", "تحليل صنف") Then
            Return AnalyzeItemMovement(userText, logContext)
        End If
        ' When no keyword group matches, the answer is a totals summary for the resolved period.
        Return AnalyzeInventorySummary(userText, logContext)
    End Function

    ''' <summary>
    ''' Lists items whose stored ItemMelsavel is below zero, most negative first. It has no date
    ''' filter and no parameters, and it reads TblItem only, without any movement rows.
    ''' </summary>
    Private Shared Function AnalyzeNegativeStock(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim sql As String = "SELECT TOP 50" & vbLf &
            "  i.ItemID," & vbCrLf &
            "  i.ItemName," & vbCrLf &
            "  " & SilaItemMasterQueryHelper.CategoryNameExpression("i") & " AS ItemCategory," & vbLf &
            "  CAST(ISNULL(i.ItemMelsavel, 0) AS decimal(18,3)) AS ItemMelsavel" & vbCrLf &
            "FROM TblItem i WITH (NOLOCK)" & vbCrLf &
            "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del") & vbCrLf &
            "  AND ISNULL(i.ItemMelsavel, 0) < 0" & vbCrLf &
            "ORDER BY i.ItemMelsavel ASC, i.ItemName"

        ' The empty parameter array is needed because the query has no placeholders. The string
        ' after the parameters labels the query for the read-only guard.
        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, New SqlParameter() {}, logContext, "inventory_negative_stock")
        ' The lambda formats each row for the numbered list. Only the first 10 of up to 50 rows
        ' are shown; see BuildInventoryRowsMessage.
        Return BuildInventoryRowsMessage(dt, sql, "تحليل الأصناف ذات الرصيد السالب", "الفلاتر: رصيد الصنف أقل من صفر", "لا توجد أصناف رصيدها سالب حالياً.",
            Function(row) ValueText(row, "ItemID") & " - " & ValueText(row, "ItemName") & " | الرصيد " & Money(row, "ItemMelsavel") & " | الفئة " & ValueText(row, "ItemCategory"),
            "عالية", "راجع حركات هذه الأصناف أو نفذ جرد/تسوية من المسار المخصص بعد التأكد.")
    End Function

    ''' <summary>
    ''' Groups movement lines whose line cost or item card cost is zero (NULL counts as zero) by
    ''' item, with the items that have the most such lines first.
    ''' </summary>
    Private Shared Function AnalyzeZeroCostMovements(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range As VelratoPlanDateRange = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim conditions As List(Of String) = BuildInventoryMovementConditions(range, logContext)
        ' The OR flags a line when either cost is zero, so an item with a zero card cost shows
        ' every movement, even lines that carry a cost.
        conditions.Add("(ISNULL(h.ItemCost, 0) = 0 OR ISNULL(i.ItemCost, 0) = 0)")
        conditions.Add(SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del"))
        Dim parameters As List(Of SqlParameter) = BuildDateParameters(range)
        ' The signed quantity expression refers to the aliases s and h, so it is only valid inside
        ' a query that joins TblSheet as s and TblFatoraHaraka as h. ABS in the SELECT makes
        ' MovementQty a volume: lines of +3 and -2 add up to 5.
        Dim signedQty As String = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        ' ItemMelsavel is constant within an item group. MAX only satisfies GROUP BY.
        Dim sql As String = "SELECT TOP 50" & vbCrLf &
            "  i.ItemID," & vbCrLf &
            "  i.ItemName," & vbCrLf &
            "  COUNT(*) AS MovementLines," & vbCrLf &
            "  CAST(SUM(ABS(" & signedQty & ")) AS decimal(18,3)) AS MovementQty," & vbCrLf &
            "  CAST(MAX(ISNULL(i.ItemMelsavel, 0)) AS decimal(18,3)) AS ItemMelsavel," & vbCrLf &
            "  MAX(CONVERT(date, f.DocumentDate)) AS LastMovementDate" & vbCrLf &
            "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf &
            "WHERE " & String.Join(" AND ", conditions.ToArray()) & vbCrLf &
            "GROUP BY i.ItemID, i.ItemName" & vbCrLf &
            "ORDER BY MovementLines DESC, i.ItemName"

        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_zero_cost_movements")
        Return BuildInventoryRowsMessage(dt, sql, "تحليل حركات المخزون بدون تكلفة", "الفترة: " & SilaAccountingInsightService.FormatDateRange(range), "لا توجد حركات مخزون بتكلفة صفر ضمن الفلاتر المحددة.",
            Function(row) ValueText(row, "ItemID") & " - " & ValueText(row, "ItemName") & " | عدد الحركات " & ValueText(row, "MovementLines") & " | الكمية " & Money(row, "MovementQty") & " | آخر حركة " & ValueText(row, "LastMovementDate"),
            "متوسطة", "التكلفة الصفرية قد تؤثر على الربح وقيمة المخزون؛ راجع بطاقة الصنف أو الفواتير.")
    End Function

    ''' <summary>
    ''' Lists individual movement lines rather than grouping them, newest document first, so the
    ''' user can find each document to correct.
    ''' </summary>
    Private Shared Function AnalyzeMovementsWithoutStore(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range As VelratoPlanDateRange = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim conditions As List(Of String) = BuildInventoryMovementConditions(range, logContext)
        ' A NULL StoreID and a StoreID of 0 are both treated as having no store.
        conditions.Add("ISNULL(h.StoreID, 0) = 0")
        conditions.Add(SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del"))
        Dim parameters As List(Of SqlParameter) = BuildDateParameters(range)
        ' QuantityBase is the raw ISNULL(h.Kmia, 0) without the sign logic, so it shows the line's
        ' own quantity whatever the document direction.
        Dim sql As String = "SELECT TOP 50" & vbCrLf &
            "  f.FatoraID," & vbCrLf &
            "  CONVERT(NVARCHAR(100), f.DocumentNo) AS DocumentNo," & vbCrLf &
            "  CONVERT(date, f.DocumentDate) AS DocumentDate," & vbCrLf &
            "  ISNULL(s.SheetName, N'') AS SheetName," & vbCrLf &
            "  i.ItemID," & vbCrLf &
            "  i.ItemName," & vbCrLf &
            "  CAST(ISNULL(h.Kmia, 0) AS decimal(18,3)) AS QuantityBase" & vbCrLf &
            "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf &
            "WHERE " & String.Join(" AND ", conditions.ToArray()) & vbCrLf &
            "ORDER BY f.DocumentDate DESC, f.FatoraID DESC"

        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_movements_without_store")
        Return BuildInventoryRowsMessage(dt, sql, "تحليل حركات المخزون بدون مخزن", "الفترة: " & SilaAccountingInsightService.FormatDateRange(range), "لا توجد حركات مخزون بدون مخزن ضمن الفلاتر المحددة.",
            Function(row) ValueText(row, "DocumentDate") & " | " & ValueText(row, "SheetName") & " رقم " & ValueText(row, "DocumentNo") & " | " & ValueText(row, "ItemID") & " - " & ValueText(row, "ItemName"),
            "عالية", "وجود حركة بدون مخزن قد يسبب فروقات في أرصدة المخازن.")
    End Function

    ''' <summary>
    ''' Compares the stored ItemMelsavel with the signed sum of all movements. No range is passed, so
    ''' there is no date condition and no parameters. The LEFT JOIN gives items with no movement a
    ''' calculated 0, so any nonzero stored balance is listed. Example: stored 10 and calculated 7.5
    ''' give a difference of 2.5.
    ''' </summary>
    Private Shared Function AnalyzeStoredBalanceDifferences(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        ' Passing Nothing as the range drops only the date filter. The permission,
        ' waiting-document, hidden-row and excluded-type filters still apply to the calculated
        ' side, while the stored ItemMelsavel is unfiltered.
        Dim signedQty As String = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        ' The 0.001 threshold matches the three-decimal casts, so differences that exist only in
        ' rounding below that scale are not listed.
        Dim sql As String =
            "WITH MovementBalance AS (" & vbCrLf &
            "    SELECT h.ItemID, CAST(SUM(" & signedQty & ") AS decimal(18,3)) AS CalculatedQty" & vbCrLf &
            "    FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "    JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "    JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "    WHERE " & String.Join(" AND ", BuildInventoryMovementConditions(Nothing, logContext).ToArray()) & vbCrLf &
            "    GROUP BY h.ItemID" & vbCrLf &
            ")" & vbCrLf &
            "SELECT TOP 50" & vbCrLf &
            "  i.ItemID," & vbCrLf &
            "  i.ItemName," & vbCrLf &
            "  CAST(ISNULL(i.ItemMelsavel, 0) AS decimal(18,3)) AS StoredQty," & vbCrLf &
            "  CAST(ISNULL(m.CalculatedQty, 0) AS decimal(18,3)) AS CalculatedQty," & vbCrLf &
            "  CAST(ISNULL(i.ItemMelsavel, 0) - ISNULL(m.CalculatedQty, 0) AS decimal(18,3)) AS DifferenceQty" & vbCrLf &
            "FROM TblItem i WITH (NOLOCK)" & vbCrLf &
            "LEFT JOIN MovementBalance m ON m.ItemID = i.ItemID" & vbCrLf &
            "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del") & vbCrLf &
            "  AND ABS(ISNULL(i.ItemMelsavel, 0) - ISNULL(m.CalculatedQty, 0)) > 0.001" & vbCrLf &
            "ORDER BY ABS(ISNULL(i.ItemMelsavel, 0) - ISNULL(m.CalculatedQty, 0)) DESC, i.ItemName"

        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, New SqlParameter() {}, logContext, "inventory_stored_balance_differences")
        Return BuildInventoryRowsMessage(dt, sql, "تحليل فروقات رصيد الصنف بين الرصيد المخزن والحركة المحسوبة", "الفترة: كل الحركات المتاحة", "لا توجد فروقات ظاهرة بين ItemMelsavel والحركة المحسوبة.",
            Function(row) ValueText(row, "ItemID") & " - " & ValueText(row, "ItemName") & " | المخزن " & Money(row, "StoredQty") & " | المحسوب " & Money(row, "CalculatedQty") & " | الفرق " & Money(row, "DifferenceQty"),
            "عالية", "هذه فروقات تحليلية تحتاج مراجعة قبل أي تسوية فعلية.")
    End Function

    ''' <summary>
    ''' Unlike TryAnalyzeSpecificItemRequest, an unresolved item here produces a text message with
    ''' up to five suggestions and saves no pending session, because the result type carries no
    ''' picker.
    ''' </summary>
    Private Shared Function AnalyzeItemMovement(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim itemText As String = ExtractItemText(userText)
        If itemText = "" Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = "أحتاج تحديد الصنف للتحليل. مثال: حلل حركة صنف طابعة في المخزن الرئيسي شهر 4."}
        End If

        Dim resolution As SilaEntityResolutionResult = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = itemText}, logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = BuildItemNotResolvedMessage(itemText, resolution)}
        End If

        Return AnalyzeItemMovementResolved(userText, itemText, resolution.ResolvedEntity, logContext)
    End Function

    ''' <summary>
    ''' Builds a two-part report: movement totals for the item under the request's date and store
    ''' filters, and the item card snapshot without filters. It then adds a negative balance
    ''' diagnosis when asked for or when either figure is negative.
    ''' </summary>
    Private Shared Function AnalyzeItemMovementResolved(userText As String, itemText As String, item As VelratoEntityRef, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        ' A missing, null or non-positive id cannot be used as @item_id, so the user gets the
        ' not-resolved message without a query being run.
        If item Is Nothing OrElse Not item.Id.HasValue OrElse item.Id.Value <= 0 Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = BuildItemNotResolvedMessage(itemText, Nothing)}
        End If

        ' The store filter is optional. Store text that does not resolve is dropped and the totals
        ' then cover all stores; the report shows a store line only when one was resolved.
        Dim storeText As String = ExtractStoreText(userText)
        Dim storeId As Integer = 0
        Dim storeName As String = ""
        If storeText <> "" Then
            Dim storeResolution As SilaEntityResolutionResult = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = storeText}, logContext)
            If storeResolution IsNot Nothing AndAlso storeResolution.IsResolved Then
                storeId = storeResolution.ResolvedEntity.Id.Value
                storeName = storeResolution.ResolvedEntity.Name
            End If
        End If

        ' BuildInventoryMovementConditions and BuildDateParameters read the same range and both
        ' test that From and To are non-empty, so the date placeholders and their parameters are
        ' always added together.
        Dim range As VelratoPlanDateRange = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim conditions As List(Of String) = BuildInventoryMovementConditions(range, logContext)
        conditions.Add("h.ItemID = @item_id")
        ' The date parameters are created first and the item and store parameters are appended.
        ' Each placeholder named in the conditions has exactly one matching parameter.
        Dim parameters As List(Of SqlParameter) = BuildDateParameters(range)
        parameters.Add(New SqlParameter("@item_id", SqlDbType.Int) With {.Value = item.Id.Value})
        If storeId > 0 Then
            conditions.Add("h.StoreID = @store_id")
            parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
        End If

        ' The aggregate has no GROUP BY, so it returns one row even when nothing matches: COUNT(*)
        ' is 0 and the sums and MAX are NULL. DecimalValue turns those NULLs into 0.
        Dim signedQty As String = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        Dim sql As String =
            "SELECT" & vbCrLf &
            "  CAST(SUM(CASE WHEN " & signedQty & " > 0 THEN " & signedQty & " ELSE 0 END) AS decimal(18,3)) AS IncomingQty," & vbCrLf &
            "  CAST(SUM(CASE WHEN " & signedQty & " < 0 THEN ABS(" & signedQty & ") ELSE 0 END) AS decimal(18,3)) AS OutgoingQty," & vbCrLf &
            "  CAST(SUM(" & signedQty & ") AS decimal(18,3)) AS NetQty," & vbCrLf &
            "  COUNT(*) AS MovementLines," & vbCrLf &
            "  MAX(CONVERT(date, f.DocumentDate)) AS LastMovementDate" & vbCrLf &
            "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "WHERE " & String.Join(" AND ", conditions.ToArray())

        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_item_movement_analysis")
        ' The row check protects against an empty result table, although the ungrouped aggregate
        ' normally yields one row.
        Dim row As DataRow = If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        ' The card snapshot ignores the date and store filters and only checks soft delete and id.
        ' A deleted item gives no row, so the category and cost lines are omitted and the stored
        ' balance reads as 0.
        Dim balanceSqlText As String =
            "SELECT TOP 1" & vbCrLf &
            "  i.ItemID," & vbCrLf &
            "  i.ItemName," & vbCrLf &
            "  CAST(ISNULL(i.ItemMelsavel, 0) AS decimal(18,3)) AS StoredItemMelsavel," & vbCrLf &
            "  CAST(ISNULL(i.ItemCost, 0) AS decimal(18,3)) AS ItemCost," & vbCrLf &
            "  " & SilaItemMasterQueryHelper.CategoryNameExpression("i") & " AS ItemCategory" & vbLf &
            "FROM TblItem i WITH (NOLOCK)" & vbCrLf &
            "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del") & vbCrLf &
            "  AND i.ItemID = @item_id"
        Dim balanceDt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(balanceSqlText, New SqlParameter() {New SqlParameter("@item_id", SqlDbType.Int) With {.Value = item.Id.Value}}, logContext, "inventory_item_balance_snapshot")
        Dim balanceRow As DataRow = If(balanceDt.Rows.Count > 0, balanceDt.Rows(0), Nothing)

        ' Incoming and outgoing are built from the sign of each line. For lines of +5, -3 and -4,
        ' incoming is 5, outgoing is 7 and net is -2.
        Dim incoming As Decimal = DecimalValue(row, "IncomingQty")
        Dim outgoing As Decimal = DecimalValue(row, "OutgoingQty")
        Dim net As Decimal = DecimalValue(row, "NetQty")
        Dim lines As Integer = 0
        ' MovementLines is parsed from its text form. If parsing fails, lines stays 0 and the
        ' no-movement notice is shown.
        If row IsNot Nothing Then Integer.TryParse(ValueText(row, "MovementLines"), lines)
        Dim storedBalance As Decimal = DecimalValue(balanceRow, "StoredItemMelsavel")
        ' Net is filtered by period and store but the stored balance is not, so a difference can
        ' come from the filters alone. For example, a stored -3 with a filtered net of 2 gives -5,
        ' which is reported because its absolute value exceeds 0.001.
        Dim balanceDifference As Decimal = storedBalance - net
        ' The raw userText is searched here, not the normalized form used by the routing checks.
        Dim asksNegativeReason As Boolean = VelratoCanonicalTerms.ContainsAny(userText, "الرصيد السالب", "رصيد سالب", "بالسالب", "سبب الرصيد")

        Dim sb As New StringBuilder()
        sb.AppendLine("تحليل حركة الصنف")
        sb.AppendLine("الصنف: " & item.Id.Value.ToString(CultureInfo.InvariantCulture) & " - " & item.Name)
        If storeName <> "" Then sb.AppendLine("المخزن: " & storeName)
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        If balanceRow IsNot Nothing Then
            sb.AppendLine("الفئة: " & ValueText(balanceRow, "ItemCategory"))
            sb.AppendLine("تكلفة الوحدة: " & Money(balanceRow, "ItemCost"))
        End If
        sb.AppendLine()
        sb.AppendLine("الرصيد المحفوظ في بطاقة الصنف: " & storedBalance.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الوارد المحسوب من الحركة: " & incoming.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الصادر المحسوب من الحركة: " & outgoing.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الصافي المحسوب من الحركة: " & net.ToString("0.000", CultureInfo.InvariantCulture))
        ' The difference line is hidden within 0.001 of zero, the smallest step the three-decimal
        ' figures can show.
        If Math.Abs(balanceDifference) > 0.001D Then
            sb.AppendLine("فرق الرصيد المحفوظ عن الحركة المحسوبة: " & balanceDifference.ToString("0.000", CultureInfo.InvariantCulture))
        End If
        sb.AppendLine("عدد الحركات: " & lines.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("آخر حركة: " & If(row Is Nothing, "", ValueText(row, "LastMovementDate")))
        sb.AppendLine()

        ' Zero matching lines suggests the wrong item was picked. When the user asked about a
        ' negative balance but neither figure is negative, the report says so outright.
        If lines <= 0 Then
            sb.AppendLine("لا توجد حركة مطابقة لهذا الصنف ضمن الفلاتر الحالية.")
            If asksNegativeReason AndAlso storedBalance >= 0D AndAlso net >= 0D Then
                sb.AppendLine("لا يظهر رصيد سالب للصنف المختار حسب البيانات الحالية، وربما الصنف المختار ليس المقصود.")
            End If
            sb.AppendLine("التوصية: تأكد أنك اخترت الصنف الصحيح، أو أرسل اسم صنف آخر لاختيار نتيجة مختلفة.")
            sb.AppendLine()
        End If

        ' The diagnosis runs when it is asked for or when either figure is negative. For stored
        ' -4, net 1, incoming 5 and outgoing 4, it prints the negative card line, the "computed
        ' not negative" line and the difference line, but not the outgoing-exceeds-incoming line.
        If asksNegativeReason OrElse storedBalance < 0D OrElse net < 0D Then
            sb.AppendLine("تشخيص الرصيد السالب:")
            If storedBalance < 0D Then sb.AppendLine("- بطاقة الصنف حالياً سالبة حسب ItemMelsavel.")
            If net < 0D Then
                sb.AppendLine("- الحركة المحسوبة أيضاً سالبة، أي أن الصادر أكبر من الوارد ضمن البيانات المقروءة.")
            ElseIf storedBalance < 0D AndAlso net >= 0D Then
                sb.AppendLine("- الحركة المحسوبة ليست سالبة، وهذا يشير إلى فرق بين الرصيد المحفوظ والحركة ويحتاج ترصيد/مراجعة.")
            End If
            If outgoing > incoming Then sb.AppendLine("- إجمالي الصادر أكبر من إجمالي الوارد.")
            If incoming = 0D AndAlso outgoing > 0D Then sb.AppendLine("- لا توجد حركة وارد مقابلة للحركات الصادرة ضمن الفترة/النطاق المحدد.")
            If Math.Abs(balanceDifference) > 0.001D Then sb.AppendLine("- يوجد فرق بين ItemMelsavel والحركة المحسوبة، راجع آخر ترصيد للصنف أو حركات الجرد.")
            sb.AppendLine()
        End If

        sb.AppendLine("التوصية: راجع آخر فواتير الصرف/البيع والجرد لهذا الصنف. إذا الرصيد المحفوظ لا يطابق الحركة، نفذ ترصيد الصنف أو جرداً من مسار الجرد بعد التأكيد.")
        sb.AppendLine("ملاحظة: هذا تحليل قراءة فقط.")
        ' RowsCount is the aggregate's row count, normally 1, not the number of movement lines.
        Return New SilaAccountingInsightAnalysisResult() With {
            .Handled = True,
            .MessageText = sb.ToString().Trim(),
            .SqlPreview = sql,
            .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)
        }
    End Function

    ''' <summary>
    ''' A request counts as item-specific only when it contains an item word and an analysis, review
    ''' or negative balance word, and the extraction rules leave a non-empty item name. A bare
    ''' "analyse item movement" therefore fails this test.
    ''' </summary>
    Friend Shared Function LooksLikeSpecificItemAnalysis(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If text = "" Then Return False
        If Not VelratoCanonicalTerms.ContainsAny(text, "صنف", "الصنف", "منتج", "المادة") Then Return False
        If Not VelratoCanonicalTerms.ContainsAny(text, "حلل", "تحليل", "حركة", "راجع", "الرصيد السالب", "رصيد سالب", "سبب الرصيد") Then Return False
        ' This runs ExtractItemText on the already normalized text, so the same input is extracted
        ' again later from the raw text and may give a different result.
        Return ExtractItemText(text) <> ""
    End Function

    ''' <summary>
    ''' Gives totals across all items for the period, with no item or store filter.
    ''' </summary>
    Private Shared Function AnalyzeInventorySummary(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim range As VelratoPlanDateRange = SilaAccountingInsightService.ResolveDateRange(userText, logContext)
        Dim conditions As List(Of String) = BuildInventoryMovementConditions(range, logContext)
        Dim parameters As List(Of SqlParameter) = BuildDateParameters(range)
        Dim signedQty As String = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        ' COUNT(DISTINCT h.ItemID) counts the items that moved, while COUNT(*) counts the movement
        ' lines. Ten lines spread over three items give 10 and 3.
        Dim sql As String = "SELECT" & vbCrLf &
            "  COUNT(*) AS MovementLines," & vbCrLf &
            "  COUNT(DISTINCT h.ItemID) AS ItemCount," & vbCrLf &
            "  CAST(SUM(CASE WHEN " & signedQty & " > 0 THEN " & signedQty & " ELSE 0 END) AS decimal(18,3)) AS IncomingQty," & vbCrLf &
            "  CAST(SUM(CASE WHEN " & signedQty & " < 0 THEN ABS(" & signedQty & ") ELSE 0 END) AS decimal(18,3)) AS OutgoingQty," & vbCrLf &
            "  CAST(SUM(" & signedQty & ") AS decimal(18,3)) AS NetQty" & vbCrLf &
            "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "WHERE " & String.Join(" AND ", conditions.ToArray())

        ' The row fallbacks below print zeros if the table has no row, in the same formats as the
        ' populated values.
        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_summary")
        Dim row As DataRow = If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        Dim sb As New StringBuilder()
        sb.AppendLine("تحليل حركة المخزون")
        sb.AppendLine("الفترة: " & SilaAccountingInsightService.FormatDateRange(range))
        sb.AppendLine()
        sb.AppendLine("عدد الحركات: " & If(row Is Nothing, "0", ValueText(row, "MovementLines")))
        sb.AppendLine("عدد الأصناف المتحركة: " & If(row Is Nothing, "0", ValueText(row, "ItemCount")))
        sb.AppendLine("إجمالي الوارد: " & If(row Is Nothing, "0.000", Money(row, "IncomingQty")))
        sb.AppendLine("إجمالي الصادر: " & If(row Is Nothing, "0.000", Money(row, "OutgoingQty")))
        sb.AppendLine("الصافي: " & If(row Is Nothing, "0.000", Money(row, "NetQty")))
        sb.AppendLine()
        sb.AppendLine("التوصية: للمخاطر التفصيلية اطلب: أصناف رصيدها بالسالب، حركات بدون تكلفة، أو حركات مخزون بدون مخزن.")
        sb.AppendLine("ملاحظة: هذا تحليل قراءة فقط.")
        Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = sb.ToString().Trim(), .SqlPreview = sql, .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)}
    End Function

    ''' <summary>
    ''' Shared WHERE fragments for every movement query. They refer to the aliases f, s and h, so
    ''' each caller must join TblFatora f, TblSheet s and TblFatoraHaraka h. The caller joins them
    ''' with AND and may append its own conditions.
    ''' </summary>
    Friend Shared Function BuildInventoryMovementConditions(range As VelratoPlanDateRange, logContext As SilaAiLogContext) As List(Of String)
        ' The base filters drop soft-deleted documents, documents with DocumentWait = 1, sheets
        ' with StopFatoraHaraka = 1, hidden lines and the excluded document types. NULL flags
        ' count as 0 and therefore pass.
        Dim conditions As New List(Of String) From {
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblFatora", "f", "Del"),
            "ISNULL(f.DocumentWait, 0) <> 1",
            "ISNULL(s.StopFatoraHaraka, 0) <> 1",
            "ISNULL(h.HideRow, 0) = 0",
            "s.DocumentType NOT IN (" & VelratoInventoryMovementSemantics.GetExcludedDocumentTypesSqlList() & ")"
        }

        ' An empty permission condition adds no restriction, so the sheets visible depend entirely
        ' on what the permission service returns.
        Dim sheetCondition As String = SilaPermissionService.BuildCurrentSheetPermissionCondition("f.DocumentType", logContext, "inventory_insight")
        If sheetCondition <> "" Then conditions.Add(sheetCondition)
        ' The date condition is added only when both bounds are non-empty; a half-open range means
        ' no date filter at all. Converting DocumentDate to date makes the To day inclusive for
        ' documents stamped later in that day.
        If range IsNot Nothing AndAlso range.From <> "" AndAlso range.To <> "" Then conditions.Add("CONVERT(date, f.DocumentDate) BETWEEN @from_date AND @to_date")
        Return conditions
    End Function

    ''' <summary>
    ''' Mirrors the date test in BuildInventoryMovementConditions; the two must stay in step or the
    ''' query will reference an undeclared parameter. A Nothing or half-empty range gives an empty
    ''' list, to which callers append further parameters.
    ''' </summary>
    Friend Shared Function BuildDateParameters(range As VelratoPlanDateRange) As List(Of SqlParameter)
        Dim parameters As New List(Of SqlParameter)()
        If range IsNot Nothing AndAlso range.From <> "" AndAlso range.To <> "" Then
            parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.From)})
            parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = DateTime.Parse(range.To)})
        End If
        Return parameters
    End Function

    ''' <summary>
    ''' Formats a list result the same way for each caller: title, filter line, up to 10 numbered
    ''' rows, then risk level and recommendation. With no rows, the risk level is always low,
    ''' whatever riskLevel was passed.
    ''' </summary>
    Private Shared Function BuildInventoryRowsMessage(dt As DataTable, sql As String, title As String, filterLine As String, emptyText As String, rowFormatter As Func(Of DataRow, String), riskLevel As String, recommendation As String) As SilaAccountingInsightAnalysisResult
        Dim sb As New StringBuilder()
        sb.AppendLine(title)
        sb.AppendLine(filterLine)
        sb.AppendLine()

        ' A Nothing table is treated the same as an empty one, so callers need no separate check.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            sb.AppendLine(emptyText)
            sb.AppendLine()
            sb.AppendLine("درجة الخطورة: منخفضة")
        Else
            sb.AppendLine("النتائج:")
            ' idx is incremented after each row is printed and the loop stops once it passes 10,
            ' so exactly 10 rows are shown. The query's TOP 50 can return more, which triggers the
            ' hidden-rows note.
            Dim idx As Integer = 1
            For Each row As DataRow In dt.Rows
                sb.AppendLine(idx.ToString(CultureInfo.InvariantCulture) & ". " & rowFormatter(row))
                idx += 1
                If idx > 10 Then Exit For
            Next
            ' RowsCount in the result still reports the full table count (up to 50), not the 10
            ' rows shown.
            If dt.Rows.Count > 10 Then sb.AppendLine("... وتم إخفاء باقي النتائج من الرسالة المختصرة.")
            sb.AppendLine()
            sb.AppendLine("درجة الخطورة: " & riskLevel)
        End If

        sb.AppendLine("التوصية: " & recommendation)
        sb.AppendLine("ملاحظة: هذا تحليل قراءة فقط، ولم يتم تغيير أي رصيد.")
        Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = sb.ToString().Trim(), .SqlPreview = sql, .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)}
    End Function

    ''' <summary>
    ''' Turns a request into a bare item name by removing, in order: dates, the trailing store
    ''' clause, trailing negative balance clauses, leading verbs and item words, then any leftover
    ''' keyword standing alone. The order matters because the leading patterns are anchored at ^ and
    ''' only match after earlier steps have shortened the text.
    ''' </summary>
    Private Shared Function ExtractItemText(userText As String) As String
        ' Dates are stripped first so that words like a month number do not stay in the item name.
        Dim text As String = SilaDateRangeResolver.StripDateExpressions(If(userText, ""))
        ' The store clause runs to the end of the text, so anything typed after the store name is
        ' dropped too. ExtractStoreText reads the same clause from the original text.
        text = Regex.Replace(text, "(?:^|\s)(?:في|من)\s+(?:المخزن|مخزن)\s+.+$", " ", RegexOptions.IgnoreCase)
        ' Cuts everything from a request for the cause of a negative balance to the end, so "item
        ' X and find out why it is negative" keeps only the part before it.
        text = Regex.Replace(text, "\s*(?:و)?(?:معرفة|معرفه|اعرف|عرفني|سبب|اسباب|أسباب)\s+(?:سبب\s+)?(?:الرصيد\s+)?(?:السالب|بالسالب).*$", " ", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "\s*(?:و)?(?:الرصيد\s+السالب|رصيد\s+سالب|بالسالب).*$", " ", RegexOptions.IgnoreCase)
        ' A leading analyse or review verb, an optional movement word and an optional item word
        ' are replaced with a space. The trim at the end removes that space.
        text = Regex.Replace(text, "^(?:حلل|تحليل|راجع|مراجعة)\s+(?:حركة\s+)?(?:الصنف|صنف|المادة|منتج)?\s*", " ", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "^حركة\s+(?:الصنف|صنف|المادة|منتج)\s*", " ", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "^(?:معرفة|معرفه|اعرف|عرفني)?\s*(?:سبب\s+)?(?:الرصيد\s+)?(?:السالب|بالسالب)\s+(?:للصنف|لصنف|الصنف|صنف)?\s*", " ", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "^(?:للصنف|لصنف|الصنف|صنف)\s*", " ", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "\s+(?:ومعرفة|معرفة|معرفه|وسبب|سبب)\s+.*$", " ", RegexOptions.IgnoreCase)
        ' Each listed word is removed only as a whole word. The pattern consumes the space on both
        ' sides, so two neighbouring keywords may need the later trims to collapse the gaps, and a
        ' keyword inside a longer item name is kept.
        For Each word As String In New String() {"حلل", "تحليل", "راجع", "مراجعة", "حركة", "صنف", "الصنف", "معرفة", "معرفه", "سبب", "اسباب", "أسباب", "الرصيد", "رصيد", "السالب", "بالسالب"}
            text = Regex.Replace(text, "(^|\s)" & Regex.Escape(word) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next
        ' Spaces are collapsed, and stray colons or dashes at either end are trimmed. For input
        ' reduced to ": printer -", the result is "printer".
        text = Regex.Replace(text, "\s+", " ").Trim()
        Return text.Trim(" "c, ":"c, "-"c)
    End Function

    ''' <summary>
    ''' Saves a pending session in every case, so a later typed reply can resume through
    ''' TryResumePendingItemAnalysis even when no options were found. A picker is attached only when
    ''' there is at least one option.
    ''' </summary>
    Private Shared Function BuildItemPendingResult(chatId As Long, originalText As String, itemText As String, resolution As SilaEntityResolutionResult, logContext As SilaAiLogContext) As SilaProcessResult
        ' The resolver's own suggestions are preferred. The database fallback runs only when
        ' normalization leaves none, for example when every suggestion has a non-positive id.
        Dim options As List(Of VelratoSuggestionOption) = NormalizeItemSuggestionOptions(If(resolution Is Nothing, Nothing, resolution.Suggestions))
        If options.Count = 0 Then options = BuildFallbackItemSuggestions(itemText, logContext)

        Dim pending As SilaPendingPlanSession = BuildPendingSession(chatId, originalText, itemText, options)
        Dim reply As Object = Nothing
        Dim msg As String = ""

        ' The picker is tied to pending.SessionId, so a button press can be matched back to this
        ' session for ProcessPendingItemPick.
        If options.Count > 0 Then
            reply = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, "item", options, logContext)
            msg = "لم أجد الصنف بدقة:" & Environment.NewLine &
                  "«" & itemText & "»" & Environment.NewLine & Environment.NewLine &
                  "اختر الصنف من القائمة أو اكتب اسم صنف آخر." & Environment.NewLine & Environment.NewLine &
                  "اختر الصنف:"
        Else
            msg = "لم أجد الصنف:" & Environment.NewLine &
                  "«" & itemText & "»" & Environment.NewLine & Environment.NewLine &
                  "اكتب اسم صنف آخر أو رقم الصنف."
        End If

        ' The session is saved after the picker is built but before the result is returned.
        SilaAiSessionStore.SavePendingPlan(pending)
        Return SilaProcessResult.CreateNeedUserPick(msg, reply, pending)
    End Function

    ''' <summary>
    ''' The JSON state keeps the original request, the item text and the store text. The store text
    ''' is extracted here from originalText, so a resumed analysis can re-read the store and period.
    ''' </summary>
    Private Shared Function BuildPendingSession(chatId As Long, originalText As String, itemText As String, options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        Dim state As New SilaInventoryAnalysisItemPendingState() With {
            .OriginalText = If(originalText, ""),
            .AnalysisKind = "item_movement",
            .ItemText = If(itemText, ""),
            .StoreText = ExtractStoreText(originalText)
        }

        ' SessionId keeps the first 12 of the 32 hex digits of a new GUID in "N" format. ExpiresAt
        ' is 15 minutes after creation, in local time.
        Return New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
            .ChatId = chatId,
            .UserText = If(originalText, ""),
            .OriginalUserText = If(originalText, ""),
            .RouteType = "inventory:item_movement_analysis",
            .ExpectedEntityType = "item",
            .LastPromptType = "item_pick",
            .SemanticSignature = "item_movement:" & itemText,
            .PendingEntityType = PendingItemAnalysis,
            .PendingPlanJson = JsonConvert.SerializeObject(state),
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15),
            .Options = If(options, New List(Of VelratoSuggestionOption)())
        }
    End Function

    ''' <summary>
    ''' A missing or unreadable JSON state returns Nothing instead of throwing, and callers then
    ''' fall back to the session's UserText.
    ''' </summary>
    Private Shared Function LoadPendingState(pending As SilaPendingPlanSession) As SilaInventoryAnalysisItemPendingState
        If pending Is Nothing OrElse String.IsNullOrWhiteSpace(pending.PendingPlanJson) Then Return Nothing
        Try
            Return JsonConvert.DeserializeObject(Of SilaInventoryAnalysisItemPendingState)(pending.PendingPlanJson)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies up to 10 usable suggestions, skipping null entries and those with an id of zero or
    ''' less. Each copy is forced to EntityType "item" and shows the id as its secondary label.
    ''' </summary>
    Private Shared Function NormalizeItemSuggestionOptions(source As IEnumerable(Of VelratoSuggestionOption)) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        If source Is Nothing Then Return result
        For Each option1 As VelratoSuggestionOption In source
            If option1 Is Nothing OrElse option1.EntityId <= 0 Then Continue For
            result.Add(New VelratoSuggestionOption() With {
                .EntityType = "item",
                .EntityId = option1.EntityId,
                .Label = If(option1.Label, ""),
                .SecondaryLabel = option1.EntityId.ToString(CultureInfo.InvariantCulture),
                .Score = option1.Score,
                .Payload = option1.Payload,
                .MatchMode = option1.MatchMode
            })
            ' The check runs after the add, so the list stops at exactly 10 entries; skipped
            ' entries do not count toward the limit.
            If result.Count >= 10 Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Database search used when the resolver offers nothing. It matches the trimmed text as a
    ''' substring of the item name, full name, item number or default barcode, and returns at most
    ''' 10 items. A blank term returns an empty list without a query.
    ''' </summary>
    Private Shared Function BuildFallbackItemSuggestions(itemText As String, logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        Dim term As String = (If(itemText, "")).Trim()
        If term = "" Then Return result

        ' The ordering puts an exact name match first, then names starting with the term, then
        ' other matches, each group sorted by name. A search for "desk" lists "desk" before "desk
        ' lamp" before "big desk".
        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(
            "SELECT TOP 10" & vbCrLf &
            "  i.ItemID," & vbCrLf &
            "  i.ItemName" & vbCrLf &
            "FROM TblItem i WITH (NOLOCK)" & vbCrLf &
            "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del") & vbCrLf &
            "  AND (" & vbCrLf &
            "       i.ItemName LIKE N'%' + @term + N'%'" & vbCrLf &
            "       OR ISNULL(i.ItemFullName, N'') LIKE N'%' + @term + N'%'" & vbCrLf &
            "       OR ISNULL(i.ItemNo, N'') LIKE N'%' + @term + N'%'" & vbCrLf &
            "       OR ISNULL(i.DefultItemBarcode, N'') LIKE N'%' + @term + N'%'" & vbCrLf &
            "  )" & vbCrLf &
            "ORDER BY" & vbCrLf &
            "  CASE WHEN i.ItemName = @term THEN 0 WHEN i.ItemName LIKE @term + N'%' THEN 1 ELSE 2 END," & vbCrLf &
            "  i.ItemName",
            New SqlParameter() {New SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = term}},
            logContext,
            "inventory_analysis_item_suggestions")

        ' Each fallback option gets the same 0.5 score and the "fallback_contains" match mode, so
        ' the list order comes from the SQL ORDER BY.
        If dt Is Nothing Then Return result
        For Each row As DataRow In dt.Rows
            result.Add(New VelratoSuggestionOption() With {
                .EntityType = "item",
                .EntityId = Convert.ToInt32(row("ItemID")),
                .Label = Convert.ToString(row("ItemName")).Trim(),
                .SecondaryLabel = Convert.ToString(row("ItemID")).Trim(),
                .Score = 0.5D,
                .MatchMode = "fallback_contains"
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Decides whether a message sent while a pick is pending is a new request rather than an item
    ''' name. It returns True for requests about negative items in general, general inventory
    ''' analysis, or other document and report topics.
    ''' </summary>
    Private Shared Function LooksLikeClearNewIntent(userText As String) As Boolean
        Dim text As String = SilaAccountingInsightService.Normalize(userText)
        If text = "" Then Return False
        ' A specific item request is not treated as new, so it stays in the pending flow and its
        ' extracted item name is resolved.
        If LooksLikeSpecificItemAnalysis(text) Then Return False
        ' Both a plural items word and a negative balance phrase are needed, so that a single
        ' item's negative balance question does not cancel the pick.
        If VelratoCanonicalTerms.ContainsAny(text, "اصناف", "أصناف") AndAlso
           VelratoCanonicalTerms.ContainsAny(text, "بالسالب", "رصيد سالب", "رصيدها بالسالب") Then
            Return True
        End If
        If VelratoCanonicalTerms.ContainsAny(text, "تحليل المخزون", "حلل المخزون", "حلل حركة المخزون", "راجع المخزون") Then
            Return True
        End If
        ' The broad topic list means an item whose name contains one of these words, typed as a
        ' bare reply, cancels the pending pick instead of resolving it.
        Return VelratoCanonicalTerms.ContainsAny(text, "فاتورة", "فواتير", "ايصال", "إيصال", "قيد", "قيود", "جرد",
                                               "كشف حساب", "ميزان المراجعة", "حساب المتاجرة", "الأرباح والخسائر",
                                               "الارباح والخسائر", "الميزانية", "حركة المخزون", "تقرير",
                                               "تقرير فواتير", "حركة فواتير")
    End Function

    ''' <summary>
    ''' Wraps an analysis result as a success for the chat layer. A Nothing or unhandled result
    ''' becomes a generic failure.
    ''' </summary>
    Private Shared Function AnalysisToProcessResult(analysis As SilaAccountingInsightAnalysisResult) As SilaProcessResult
        If analysis Is Nothing OrElse Not analysis.Handled Then
            Return SilaProcessResult.CreateFailure("لا أملك بيانات كافية للتحليل.", "")
        End If
        ' RowsCount is clamped at 0, text values default to empty strings, and the result is
        ' tagged "accounting_insight" with a PDF content type.
        Return SilaProcessResult.CreateSuccess(If(analysis.MessageText, ""), If(analysis.SqlPreview, ""), Math.Max(0, analysis.RowsCount), "accounting_insight", "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Returns 0 for a Nothing row, a blank or missing column, or a database NULL. This lets the
    ''' ungrouped aggregates with no matching lines produce zeros.
    ''' </summary>
    Private Shared Function DecimalValue(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then Return 0D
        If row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0D
        If row.IsNull(columnName) Then Return 0D
        Dim value As Decimal = 0D
        ' The value is formatted and parsed with the invariant culture so the decimal separator
        ' does not depend on server settings. If parsing fails, value keeps its 0.
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Reads the store name as everything after "in/from store" up to the end, with dates stripped
    ''' and spaces collapsed. It returns an empty string when there is no store clause, and callers
    ''' then skip the store filter.
    ''' </summary>
    Private Shared Function ExtractStoreText(userText As String) As String
        ' The pattern is not anchored at the start, so the clause is found anywhere in the text.
        ' The greedy (.+)$ takes all trailing words, which is why dates are stripped afterwards.
        Dim match As Match = Regex.Match(If(userText, ""), "(?:في|من)\s+(?:المخزن|مخزن)\s+(.+)$", RegexOptions.IgnoreCase)
        If Not match.Success Then Return ""
        Return Regex.Replace(SilaDateRangeResolver.StripDateExpressions(match.Groups(1).Value), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Message used when no picker can be attached. It lists at most 5 suggestions as id and label,
    ''' skipping null entries, and ends by asking for a more precise name or number.
    ''' </summary>
    Private Shared Function BuildItemNotResolvedMessage(itemText As String, resolution As SilaEntityResolutionResult) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("لم أستطع تحديد الصنف للتحليل:")
        sb.AppendLine("«" & itemText & "»")

        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("اقتراحات قريبة:")
            Dim i As Integer = 0
            For Each option1 As VelratoSuggestionOption In resolution.Suggestions
                If option1 Is Nothing Then Continue For
                sb.AppendLine("- " & option1.EntityId.ToString(CultureInfo.InvariantCulture) & " - " & option1.Label)
                i += 1
                ' The counter only rises for printed entries, so null suggestions do not use up
                ' any of the 5 slots.
                If i >= 5 Then Exit For
            Next
        End If

        sb.AppendLine()
        sb.AppendLine("اكتب اسم الصنف أو رقمه بشكل أدق.")
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Delegates so that this class formats values the same way as SilaJournalMovementAnalyzer.
    ''' </summary>
    Private Shared Function ValueText(row As DataRow, columnName As String) As String
        Return SilaJournalMovementAnalyzer.ValueText(row, columnName)
    End Function

    Private Shared Function Money(row As DataRow, columnName As String) As String
        Return SilaJournalMovementAnalyzer.Money(row, columnName)
    End Function
End Class
