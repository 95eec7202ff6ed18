' Turns a free-text request into one of two read-only advisories: an inventory count adjustment or
' a cash-box difference. TryAnalyze classifies the normalized text, then hands the raw text to the
' matching analysis. Each analysis reads the amount as the last number in the text, extracts and
' resolves the entity name through the resolvers, and reads book figures with a guarded SELECT. It
' then computes the difference and formats an Arabic message. Any suggested entry appears as text
' only, and nothing is written.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaReconciliationAdvisorService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Inventory is checked first, so text matching both patterns goes to the inventory advisory.
    ''' When neither matches, the result is Nothing and the function returns False so other handlers
    ''' can try.
    ''' </summary>
    Public Shared Function TryAnalyze(userText As String, logContext As SilaAiLogContext, ByRef result As SilaAccountingInsightAnalysisResult) As Boolean
        result = Nothing
        Dim normalized As String = SilaAccountingInsightService.Normalize(userText)
        If LooksLikeInventoryReconciliationAdvice(normalized) Then
            result = AnalyzeInventoryCountAdvice(userText, logContext)
            Return True
        End If
        If LooksLikeCashReconciliationAdvice(normalized) Then
            result = AnalyzeCashDifferenceAdvice(userText, logContext)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Matches only when the text names a cash box, contains no create/save/execute/post verb, and
    ''' contains an analysis phrase. Requests with those verbs are left for paths that actually post
    ''' entries.
    ''' </summary>
    Private Shared Function LooksLikeCashReconciliationAdvice(normalized As String) As Boolean
        Dim low As String = If(normalized, "")
        If Not VelratoCanonicalTerms.ContainsAny(low, New String() {"خزينة", "الخزينة", "الصندوق", "الخزائن"}) Then Return False
        If VelratoCanonicalTerms.ContainsAny(low, New String() {"انشئ", "أنشئ", "إنشاء", "احفظ", "نفذ", "نفّذ", "رحل", "رحّل"}) Then Return False
        Return VelratoCanonicalTerms.ContainsAny(low, New String() {"رصيدها الفعلي", "الرصيد الفعلي", "حلل الفرق", "اقترح تسوية", "اقتراح تسوية", "عجز وفائض", "تسوية خزينة"})
    End Function

    ''' <summary>
    ''' Matches when the text contains an inventory-adjustment or count-analysis phrase and no
    ''' create/save/execute verb.
    ''' </summary>
    Private Shared Function LooksLikeInventoryReconciliationAdvice(normalized As String) As Boolean
        Dim low As String = If(normalized, "")
        If Not VelratoCanonicalTerms.ContainsAny(low, New String() {"تسوية جردية", "تسويه جرديه", "اقترح تسوية جرد", "اقتراح تسوية جرد", "تحليل جرد"}) Then Return False
        If VelratoCanonicalTerms.ContainsAny(low, New String() {"انشئ", "أنشئ", "إنشاء", "احفظ", "نفذ", "نفّذ"}) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Missing input returns a handled message with an example instead of failing. Those early
    ''' results carry no SQL preview.
    ''' </summary>
    Private Shared Function AnalyzeCashDifferenceAdvice(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim actualBalance As Decimal = 0D
        ' The last number in the text is used. In "الخزينة الرئيسية رصيدها الفعلي 1000 حلل الفرق"
        ' it is 1000.
        If Not TryExtractAmount(userText, actualBalance) Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = "أحتاج الرصيد الفعلي للخزينة حتى أحلل الفرق. مثال: الخزينة الرئيسية رصيدها الفعلي 1000 حلل الفرق."}
        End If

        Dim cashText As String = ExtractCashAccountText(userText)
        If cashText = "" Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = "أحتاج اسم الخزينة للتحليل. مثال: الخزينة الرئيسية رصيدها الفعلي 1000 حلل الفرق."}
        End If

        Dim resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = cashText}, "account", logContext)
        If resolution Is Nothing OrElse Not resolution.IsResolved Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = BuildNotResolvedMessage("الخزينة", cashText, resolution)}
        End If

        Dim cash = resolution.ResolvedEntity
        ' The book balance is the sum of ma minus da over every non-pending, non-deleted line for
        ' the account, with no date limit. ISNULL around SUM turns "no lines" into 0.
        Dim sql As String = "SELECT CAST(ISNULL(SUM(ISNULL(ma,0) - ISNULL(da,0)), 0) AS decimal(18,3)) AS BookBalance" & vbLf &
                            "FROM TblQaid WITH (NOLOCK)" & vbLf &
                            "WHERE TreeID = @tree_id" & vbCrLf &
                            "  AND ISNULL(DocumentWait, 0) <> 1" & vbCrLf &
                            "  AND " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "", "Del")
        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, New SqlParameter() {
            New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = cash.Id.Value}
        }, logContext, "cash_reconciliation_advice")

        Dim bookBalance As Decimal = 0D
        If dt.Rows.Count > 0 Then bookBalance = SilaJournalMovementAnalyzer.DecimalValue(dt.Rows(0), "BookBalance")
        ' The difference is actual minus book, rounded to three decimals. For example, book
        ' 1200.500 and actual 1000 give -200.500, a shortage (عجز). A positive result is a surplus
        ' (فائض).
        Dim difference As Decimal = Decimal.Round(actualBalance - bookBalance, 3)
        Dim kind As String = If(difference < 0D, "عجز", If(difference > 0D, "فائض", "لا يوجد فرق"))
        ' The adjustment account is looked up even when the difference is zero.
        Dim adjustmentAccount As String = ResolveAdjustmentAccountLabel(logContext)

        Dim sb As New StringBuilder()
        sb.AppendLine("تحليل فرق الخزينة")
        sb.AppendLine("الخزينة: " & cash.Code & " - " & cash.Name)
        sb.AppendLine("الرصيد الدفتري: " & bookBalance.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الرصيد الفعلي: " & actualBalance.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الفرق: " & Math.Abs(difference).ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("النوع: " & kind)
        sb.AppendLine()
        If difference = 0D Then
            sb.AppendLine("لا يوجد فرق يحتاج تسوية.")
        Else
            sb.AppendLine("القيد المقترح كنص فقط:")
            ' For a shortage, the adjustment account is debited and the cash box credited. For a
            ' surplus, the sides are reversed. Both lines carry the absolute difference.
            If difference < 0D Then
                sb.AppendLine("مدين: " & adjustmentAccount & " | " & Math.Abs(difference).ToString("0.000", CultureInfo.InvariantCulture))
                sb.AppendLine("دائن: " & cash.Name & " | " & Math.Abs(difference).ToString("0.000", CultureInfo.InvariantCulture))
            Else
                sb.AppendLine("مدين: " & cash.Name & " | " & Math.Abs(difference).ToString("0.000", CultureInfo.InvariantCulture))
                sb.AppendLine("دائن: " & adjustmentAccount & " | " & Math.Abs(difference).ToString("0.000", CultureInfo.InvariantCulture))
            End If
            sb.AppendLine()
            sb.AppendLine("للتنفيذ لاحقاً اكتب طلب إنشاء قيد تسوية واضح، وسيتم عبر مسار القيود بتأكيد مستقل.")
        End If
        sb.AppendLine("ملاحظة: لم يتم إنشاء قيد ولم يتم تعديل الرصيد.")

        Return New SilaAccountingInsightAnalysisResult() With {
            .Handled = True,
            .MessageText = sb.ToString().Trim(),
            .SqlPreview = sql,
            .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)
        }
    End Function

    ''' <summary>
    ''' For "اقترح تسوية جردية لصنف رقم 520 في المخزن الرئيسي الكمية الفعلية 7", the last number
    ''' gives a physical quantity of 7. The item text is 520, because "صنف" matches inside "لصنف".
    ''' The store text is "الرئيسي".
    ''' </summary>
    Private Shared Function AnalyzeInventoryCountAdvice(userText As String, logContext As SilaAiLogContext) As SilaAccountingInsightAnalysisResult
        Dim physicalQty As Decimal = 0D
        If Not TryExtractAmount(userText, physicalQty) Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = "أحتاج الكمية الفعلية للجرد المقترح. مثال: اقترح تسوية جردية لصنف رقم 520 في المخزن الرئيسي الكمية الفعلية 7."}
        End If

        Dim itemText As String = ExtractInventoryItemText(userText)
        If itemText = "" Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = "أحتاج الصنف للجرد المقترح. اكتب رقم الصنف أو اسمه مع الكمية الفعلية."}
        End If

        Dim itemResolution = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = itemText}, logContext)
        If itemResolution Is Nothing OrElse Not itemResolution.IsResolved Then
            Return New SilaAccountingInsightAnalysisResult() With {.Handled = True, .MessageText = BuildNotResolvedMessage("الصنف", itemText, itemResolution)}
        End If

        Dim item = itemResolution.ResolvedEntity
        ' A store that is missing or cannot be resolved leaves storeId at 0. The query then falls
        ' back to the item-wide quantity, and no store line is printed.
        Dim storeText As String = ExtractStoreText(userText)
        Dim storeId As Integer = 0
        Dim storeName As String = ""
        If storeText <> "" Then
            Dim storeResolution = SilaStoreResolver.Resolve(New VelratoEntityRef("store") With {.Text = storeText}, logContext)
            If storeResolution IsNot Nothing AndAlso storeResolution.IsResolved Then
                storeId = storeResolution.ResolvedEntity.Id.Value
                storeName = storeResolution.ResolvedEntity.Name
            End If
        End If

        Dim sql As String = ""
        Dim parameters As New List(Of SqlParameter)() From {
            New SqlParameter("@item_id", SqlDbType.Int) With {.Value = item.Id.Value}
        }

        If storeId > 0 Then
            ' The LEFT JOIN keeps the item row when the store has no stock record, so the book
            ' quantity becomes 0 instead of the query returning no row.
            sql = "SELECT
  CAST(ISNULL(si.StoreMelsavel, 0) AS decimal(18,3)) AS BookQty,
  CAST(ISNULL(i.ItemCost, 0) AS decimal(18,3)) AS UnitCost
FROM TblItem i WITH (NOLOCK)
LEFT JOIN TblStoreItem si WITH (NOLOCK) ON si.ItemID = i.ItemID AND si.StoreID = @store_id
WHERE i.ItemID = @item_id
  AND " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del")
            parameters.Add(New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId})
        Else
            sql = "SELECT
  CAST(ISNULL(i.ItemMelsavel, 0) AS decimal(18,3)) AS BookQty,
  CAST(ISNULL(i.ItemCost, 0) AS decimal(18,3)) AS UnitCost
FROM TblItem i WITH (NOLOCK)
WHERE i.ItemID = @item_id
  AND " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del")
        End If

        Dim dt As DataTable = SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_count_reconciliation_advice")
        Dim bookQty As Decimal = 0D
        Dim unitCost As Decimal = 0D
        ' No row, for example because the item is soft-deleted, leaves both the book quantity and
        ' the unit cost at 0.
        If dt.Rows.Count > 0 Then
            bookQty = SilaJournalMovementAnalyzer.DecimalValue(dt.Rows(0), "BookQty")
            unitCost = SilaJournalMovementAnalyzer.DecimalValue(dt.Rows(0), "UnitCost")
        End If

        ' diff is physical minus book. With book 10, physical 7 and cost 2.5, diff is -3, a
        ' shortage (عجز), and diffValue is 3 × 2.5 = 7.500.
        Dim diff As Decimal = Decimal.Round(physicalQty - bookQty, 3)
        Dim diffValue As Decimal = Decimal.Round(Math.Abs(diff) * unitCost, 3)
        Dim kind As String = If(diff < 0D, "عجز", If(diff > 0D, "زيادة", "لا يوجد فرق"))

        Dim sb As New StringBuilder()
        sb.AppendLine("اقتراح تسوية جردية - قراءة فقط")
        sb.AppendLine("الصنف: " & item.Id.Value.ToString(CultureInfo.InvariantCulture) & " - " & item.Name)
        If storeName <> "" Then sb.AppendLine("المخزن: " & storeName)
        sb.AppendLine("الكمية الدفترية: " & bookQty.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الكمية الفعلية: " & physicalQty.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("الفرق: " & Math.Abs(diff).ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("النوع: " & kind)
        sb.AppendLine("تكلفة الوحدة: " & unitCost.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine("قيمة الفرق: " & diffValue.ToString("0.000", CultureInfo.InvariantCulture))
        sb.AppendLine()
        If diff = 0D Then
            sb.AppendLine("لا توجد تسوية مقترحة لأن الفرق صفر.")
        Else
            sb.AppendLine("التوصية: نفذ الجرد من مسار الجرد الفعلي إذا أردت حفظ الحركة، وسيطلب البوت تأكيداً مستقلاً قبل أي حفظ.")
        End If
        sb.AppendLine("ملاحظة: لم يتم حفظ جرد ولم يتم تغيير المخزون.")

        Return New SilaAccountingInsightAnalysisResult() With {
            .Handled = True,
            .MessageText = sb.ToString().Trim(),
            .SqlPreview = sql,
            .RowsCount = If(dt Is Nothing, 0, dt.Rows.Count)
        }
    End Function

    ''' <summary>
    ''' Digits are first converted to Western form. The pattern accepts an optional sign and a
    ''' fraction separated by "." or ",". The last match is taken and any comma becomes a dot before
    ''' an invariant-culture parse. No number at all returns False.
    ''' </summary>
    Private Shared Function TryExtractAmount(userText As String, ByRef value As Decimal) As Boolean
        value = 0D
        Dim matches As MatchCollection = Regex.Matches(VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, "")), "[-+]?\d+(?:[\.,]\d+)?")
        If matches Is Nothing OrElse matches.Count = 0 Then Return False
        Return Decimal.TryParse(matches(matches.Count - 1).Value.Replace(",", "."), NumberStyles.Any, CultureInfo.InvariantCulture, value)
    End Function

    ''' <summary>
    ''' Date expressions are stripped first. If a "رصيدها/رصيده/الرصيد [الفعلي] number" phrase
    ''' exists, only the text before it is kept. Listed filler words are removed only as whole
    ''' space-delimited words. "الخزينة الرئيسية رصيدها الفعلي 1000 حلل الفرق" yields "الخزينة
    ''' الرئيسية".
    ''' </summary>
    Private Shared Function ExtractCashAccountText(userText As String) As String
        Dim text As String = SilaDateRangeResolver.StripDateExpressions(If(userText, ""))
        Dim m As Match = Regex.Match(text, "(.+?)\s+(?:رصيدها|رصيده|الرصيد)\s+(?:الفعلي\s+)?[-+]?\d", RegexOptions.IgnoreCase)
        If m.Success Then text = m.Groups(1).Value
        Dim junk() As String = {"حلل", "تحليل", "الفرق", "اقترح", "اقتراح", "تسوية", "تسويه", "عجز", "فائض", "الخزائن"}
        For Each part In junk
            text = Regex.Replace(text, "(^|\s)" & Regex.Escape(part) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next
        text = Regex.Replace(text, "\s+", " ").Trim()
        Return text.Trim(" "c, ":"c, "-"c)
    End Function

    ''' <summary>
    ''' A number right after "صنف"/"الصنف" wins and is returned as the item code. Otherwise the name
    ''' is left after removing the store clause through the end of the text, the quantity phrases
    ''' and the filler words. "اقترح تسوية جردية صنف قلم في المخزن الرئيسي الكمية الفعلية 4" yields
    ''' "قلم".
    ''' </summary>
    Private Shared Function ExtractInventoryItemText(userText As String) As String
        Dim text As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, ""))
        Dim m As Match = Regex.Match(text, "(?:صنف|الصنف)\s+(?:رقم\s+)?(\d+)", RegexOptions.IgnoreCase)
        If m.Success Then Return m.Groups(1).Value.Trim()

        text = SilaDateRangeResolver.StripDateExpressions(text)
        ' The store clause is removed through the end of the text, so a quantity written after it
        ' is dropped along with it.
        text = Regex.Replace(text, "(?:في|من)\s+(?:المخزن|مخزن)\s+.+$", " ", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "(?:الكمية|كمية|الفعلية|الفعليه)\s+[-+]?\d+(?:[\.,]\d+)?", " ", RegexOptions.IgnoreCase)
        Dim junk() As String = {"اقترح", "اقتراح", "تسوية", "تسويه", "جردية", "جرديه", "لصنف", "الصنف", "صنف", "في", "من"}
        For Each part In junk
            text = Regex.Replace(text, "(^|\s)" & Regex.Escape(part) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next
        text = Regex.Replace(text, "\s+", " ").Trim()
        Return text.Trim(" "c, ":"c, "-"c)
    End Function

    ''' <summary>
    ''' Captures the text after "في/من المخزن" up to a quantity word or the end of the text, then
    ''' strips dates and collapses spaces. It works on the raw text, so digits are not normalized
    ''' here.
    ''' </summary>
    Private Shared Function ExtractStoreText(userText As String) As String
        Dim m As Match = Regex.Match(If(userText, ""), "(?:في|من)\s+(?:المخزن|مخزن)\s+(.+?)(?:\s+(?:الكمية|كمية|الفعلية|الفعليه)\b|$)", RegexOptions.IgnoreCase)
        If Not m.Success Then Return ""
        Return Regex.Replace(SilaDateRangeResolver.StripDateExpressions(m.Groups(1).Value), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' The candidate names are tried in order, and the first one that resolves is returned as "code
    ''' - name". If none resolves, a fixed generic label is returned so the suggested entry can
    ''' still be printed.
    ''' </summary>
    Private Shared Function ResolveAdjustmentAccountLabel(logContext As SilaAiLogContext) As String
        Dim candidates() As String = {"عجز وفائض الخزينة", "فروقات نقدية", "فروقات الصندوق", "عجز الخزينة", "فائض الخزينة"}
        For Each candidate In candidates
            Dim resolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = candidate}, "account", logContext)
            If resolution IsNot Nothing AndAlso resolution.IsResolved Then
                Return resolution.ResolvedEntity.Code & " - " & resolution.ResolvedEntity.Name
            End If
        Next
        Return "حساب عجز وفائض الخزينة"
    End Function

    ''' <summary>
    ''' Quotes the unresolved text and lists up to five non-null suggestions. Null entries are
    ''' skipped and do not count toward the five. When a suggestion has no SecondaryLabel, its
    ''' entity id is shown instead.
    ''' </summary>
    Private Shared Function BuildNotResolvedMessage(entityLabel As String, entityText As String, resolution As SilaEntityResolutionResult) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("لم أستطع تحديد " & entityLabel & " للتحليل:")
        sb.AppendLine("«" & entityText & "»")
        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("اقتراحات قريبة:")
            Dim shown As Integer = 0
            For Each opt As VelratoSuggestionOption In resolution.Suggestions
                If opt IsNot Nothing Then
                    sb.AppendLine("- " & If(opt.SecondaryLabel, opt.EntityId.ToString(CultureInfo.InvariantCulture)) & " - " & opt.Label)
                    shown += 1
                    If shown >= 5 Then Exit For
                End If
            Next
        End If
        sb.AppendLine()
        sb.AppendLine("اكتب الاسم بشكل أدق.")
        Return sb.ToString().Trim()
    End Function
End Class
