' Builds SQL Server query text for three reports: invoice lines joined to their headers, a
' per-invoice index of the invoices matching a plan's filters, and an account statement with a
' running balance. Each builder gets its WHERE conditions from SilaSqlFilterBuilder, gets its
' opening SELECT from SilaReportOutputPolicy.BuildSelectPrefix, and renders the conditions with
' RenderWhereClause. The statement builder applies its filters in a fixed order. Account filters
' come from a copy of the plan with its date range cleared, the date range is read separately, and
' currency filters are added last. Whether a currency filter was added decides which amount
' columns the statement sums. For readers with a clearance level, it hides classified entries
' inside a Base CTE, and a Running CTE then computes the balance and decides which rows are
' included.
Imports System.Text

Partial Public NotInheritable Class SilaSqlSelectBuilder

    ''' <summary>
    ''' Returns one row per visible line of each matching invoice, with header values repeated on
    ''' every line. Many values appear twice, once under a report alias and once under the raw
    ''' column name. The caller's conditions list is extended in place with the HideRow filter.
    ''' </summary>
    Private Shared Function BuildInvoiceDetailSql(conditions As List(Of String), plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        ' A null list is replaced here, so the HideRow condition appended near the end always has
        ' a list to go into.
        If conditions Is Nothing Then conditions = New List(Of String)

        Dim sb As New StringBuilder
        ' Each column line below ends with a comma except the last one, so the prefix must end
        ' just before the column list.
        sb.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 200))

        sb.AppendLine("  a.FatoraID AS InvoiceId,")
        sb.AppendLine("  a.FatoraID AS FatoraID,")
        sb.AppendLine("  a.IDNumber AS InvoiceAutoId,")
        sb.AppendLine("  a.QaidID AS QaidID,")
        ' Falls back to the invoice id as text when DocumentNo is NULL or empty. For example, a
        ' NULL DocumentNo with FatoraID 57 gives '57'.
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), a.DocumentNo), N''), CONVERT(NVARCHAR(100), a.FatoraID)) AS DocumentNo,")
        ' The same value appears on every row: the first ClientName TblInfo returns, with no
        ' ordering, or empty if the table has no rows.
        sb.AppendLine("  COALESCE((SELECT TOP 1 ix.ClientName FROM TblInfo ix), N'') AS CompanyName,")
        sb.AppendLine("  a.DocumentType AS DocumentTypeId,")
        sb.AppendLine("  a.DocumentType AS DocumentType,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N''), N'') AS DocumentTypeName,")
        sb.AppendLine("  CAST(a.DocumentDate AS datetime) AS DocumentDate,")
        ' Style 108 renders hh:mm:ss, and the NVARCHAR(5) target keeps only hh:mm, so 14:07:33
        ' becomes '14:07'. The next line emits the same value under a second name.
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(5), CAST(a.SaveTime AS time), 108), N''), N'') AS SaveTimeText,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(5), CAST(a.SaveTime AS time), 108), N''), N'') AS SaveTime,")
        sb.AppendLine("  a.TreeID AS TreeID,")
        sb.AppendLine("  a.StoreID AS StoreID,")
        sb.AppendLine("  a.TreeCostID AS TreeCostID,")
        sb.AppendLine("  a.FromTreeCostID AS FromTreeCostID,")
        sb.AppendLine("  a.ToTreeCostID AS ToTreeCostID,")
        sb.AppendLine("  a.CurrID AS CurrID,")
        sb.AppendLine("  a.CurrSarf AS CurrSarf,")
        sb.AppendLine("  a.FatoraType AS FatoraType,")
        ' A NULL FatoraType is treated as 0. Values 0, 1 and 2 get fixed labels, and any other
        ' value gets an empty string.
        sb.AppendLine("  CASE ISNULL(a.FatoraType, 0) WHEN 0 THEN N'خالص' WHEN 1 THEN N'غير خالص' WHEN 2 THEN N'فاتورة حجز' ELSE N'' END AS FatoraStatusText,")
        ' If TreeNum is NULL, the concatenation is NULL under default null handling, so the name
        ' falls back to TreeName alone. The TreeName column at the end uses '-' without spaces
        ' instead.
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N' - ' + t.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'') AS AccountName,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.MobileNo), N''), N'') AS AccountPhone,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), st.StoreName), N''), N'') AS StoreName,")
        sb.AppendLine("  COALESCE((SELECT TOP 1 tcx.TreeCostName FROM TblTreeCost tcx WHERE tcx.TreeCostID = a.TreeCostID), N'') AS CostCenterName,")
        sb.AppendLine("  COALESCE((SELECT TOP 1 cx.CurrName FROM TblCurrency cx WHERE cx.CurrID = a.CurrID), N'') AS CurrencyName,")
        ' Takes the first non-empty value of FatoraDetailsNote, Note and RecNote. The next block
        ' also returns each of them separately.
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.FatoraDetailsNote), N''), NULLIF(CONVERT(NVARCHAR(MAX), a.Note), N''), NULLIF(CONVERT(NVARCHAR(MAX), a.RecNote), N''), N'') AS InvoiceNote,")
        sb.AppendLine("  ISNULL(a.FatoraTotal, 0) AS HeaderTotal,")
        sb.AppendLine("  ISNULL(a.FatoraAlkhasm, 0) AS HeaderDiscount,")
        sb.AppendLine("  ISNULL(a.FatoraAlsafy, 0) AS HeaderNet,")
        ' The currency totals fall back to the base totals when NULL and are cast to
        ' DECIMAL(38,3), while the Header* and Fatora* columns keep their stored type.
        sb.AppendLine("  CAST(ISNULL(a.CurrFatoraTotal, ISNULL(a.FatoraTotal, 0)) AS DECIMAL(38,3)) AS CurrFatoraTotal,")
        sb.AppendLine("  CAST(ISNULL(a.CurrFatoraAlkhasm, ISNULL(a.FatoraAlkhasm, 0)) AS DECIMAL(38,3)) AS CurrFatoraAlkhasm,")
        sb.AppendLine("  CAST(ISNULL(a.CurrFatoraAlsafy, ISNULL(a.FatoraAlsafy, 0)) AS DECIMAL(38,3)) AS CurrFatoraAlsafy,")
        sb.AppendLine("  ISNULL(a.FatoraTotal, 0) AS FatoraTotal,")
        sb.AppendLine("  ISNULL(a.FatoraAlkhasm, 0) AS FatoraAlkhasm,")
        sb.AppendLine("  ISNULL(a.FatoraAlsafy, 0) AS FatoraAlsafy,")
        sb.AppendLine("  ISNULL(a.FatoraAlmadfo, 0) AS HeaderPaid,")
        sb.AppendLine("  ISNULL(a.FatoraAlbaqy, 0) AS HeaderRemaining,")
        sb.AppendLine("  ISNULL(a.FatoraAlmadfo, 0) AS FatoraAlmadfo,")
        sb.AppendLine("  ISNULL(a.FatoraAlbaqy, 0) AS FatoraAlbaqy,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.FatoraDetailsNote), N''), N'') AS FatoraDetailsNote,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.Note), N''), N'') AS Note,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.RecNote), N''), N'') AS RecNote,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.FatoraNote), N''), N'') AS FatoraNote,")
        sb.AppendLine("  CAST(a.EstehqaqDate AS datetime) AS EstehqaqDate,")
        sb.AppendLine("  CAST(a.DocumentDateTaslem AS datetime) AS DocumentDateTaslem,")
        sb.AppendLine("  a.GarmetraAmalID AS GarmetraAmalID,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.DocumentSing), N''), N'') AS DocumentSing,")
        sb.AppendLine("  a.SaveUser AS SaveUser,")
        sb.AppendLine("  COALESCE(CONVERT(NVARCHAR(50), a.SaveUser), N'') AS SaveUserName,")
        sb.AppendLine("  h.IDNumber AS LineNumber,")
        sb.AppendLine("  h.IDNumber AS IDNumber,")
        sb.AppendLine("  h.ItemID AS ItemId,")
        sb.AppendLine("  h.ItemID AS ItemID,")
        sb.AppendLine("  h.UnitID AS UnitID,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), h.ItemName), N''), NULLIF(CONVERT(NVARCHAR(300), it.ItemName), N''), N'') AS ItemName,")
        sb.AppendLine("  CAST(N'' AS NVARCHAR(MAX)) AS ItemAledafat,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), un.UnitName), N''), N'') AS UnitName,")
        ' Quantity prefers Kmia over FatoraKmia, while the FatoraKmia column two lines down
        ' prefers the opposite. UnitPrice and CurrSar follow the same crossed pattern with Sar and
        ' CurrSar.
        sb.AppendLine("  CAST(ISNULL(h.Kmia, ISNULL(h.FatoraKmia, 0)) AS DECIMAL(38,3)) AS Quantity,")
        sb.AppendLine("  CAST(ISNULL(h.Kmia, 0) AS DECIMAL(38,3)) AS Kmia,")
        sb.AppendLine("  CAST(ISNULL(h.FatoraKmia, ISNULL(h.Kmia, 0)) AS DECIMAL(38,3)) AS FatoraKmia,")
        sb.AppendLine("  CAST(ISNULL(h.Sar, ISNULL(h.CurrSar, 0)) AS DECIMAL(38,3)) AS UnitPrice,")
        sb.AppendLine("  CAST(ISNULL(h.Sar, 0) AS DECIMAL(38,3)) AS Sar,")
        sb.AppendLine("  CAST(ISNULL(h.CurrSar, ISNULL(h.Sar, 0)) AS DECIMAL(38,3)) AS CurrSar,")
        sb.AppendLine("  CAST(ISNULL(h.Sum, 0) AS DECIMAL(38,3)) AS LineTotal,")
        sb.AppendLine("  CAST(ISNULL(h.Sum, 0) AS DECIMAL(38,3)) AS Sum,")
        sb.AppendLine("  CAST(ISNULL(h.ItemCost, 0) AS DECIMAL(38,3)) AS ItemCost,")
        ' Prefers the line's own barcode and falls back to the item's default barcode. The
        ' identical expression is emitted again as DefultItemBarcode.
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), h.CysarexBarcode), N''), NULLIF(CONVERT(NVARCHAR(200), it.DefultItemBarcode), N''), N'') AS BarcodeValue,")

        ' Takes the first non-empty value of the line's ItemBayan, Note and RecNote, the same
        ' precedence the header note uses.
        Dim lineIndexteExpr As String = "  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), h.ItemBayan), N''), NULLIF(CONVERT(NVARCHAR(MAX), h.Note), N''), NULLIF(CONVERT(NVARCHAR(MAX), h.RecNote), N''), N'') AS LineIndexte,"
        sb.AppendLine(lineIndexteExpr)
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), h.CysarexBarcode), N''), NULLIF(CONVERT(NVARCHAR(200), it.DefultItemBarcode), N''), N'') AS DefultItemBarcode,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), h.CysarexBarcode), N''), N'') AS CysarexBarcode,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), h.ItemBayan), N''), N'') AS ItemBayan,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), h.Note), N''), N'') AS LineRawNote,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), h.RecNote), N''), N'') AS LineRawRecNote,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N'-' + t.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'') AS TreeName,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), tc.TreeCostName), N''), N'') AS TreeCostName,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), ftc.TreeCostName), N''), N'') AS FromTreeCostName,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), ttc.TreeCostName), N''), N'') AS ToTreeCostName,")
        ' This is the last column, so it has no trailing comma; any column added after it needs
        ' one. It picks the item's unit with the largest UnitKmia and is NULL when the item has no
        ' TblUnity rows.
        sb.AppendLine("  (SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID = h.ItemID ORDER BY UnitKmia DESC) AS MaxUnitName")
        sb.AppendLine("FROM TblFatora a")
        ' The join matches on both FatoraID and DocumentType, so lines of another document type
        ' with the same FatoraID are excluded. Being an inner join, headers without lines produce
        ' no rows.
        sb.AppendLine("INNER JOIN TblFatoraHaraka h ON a.FatoraID = h.FatoraID AND a.DocumentType = h.DocumentType")
        sb.AppendLine("LEFT JOIN TblSheet s ON s.SheetID = a.DocumentType")
        sb.AppendLine("LEFT JOIN TblTree t ON t.TreeID = a.TreeID")
        sb.AppendLine("LEFT JOIN TblStore st ON st.StoreID = a.StoreID")
        sb.AppendLine("LEFT JOIN TblItem it ON it.ItemID = h.ItemID")
        sb.AppendLine("LEFT JOIN TblUnity un ON un.UnitID = h.UnitID")
        ' TblTreeCost is joined three times under separate aliases for the header's three
        ' cost-centre ids. CostCenterName above uses its own correlated lookup instead.
        sb.AppendLine("LEFT JOIN TblTreeCost tc ON tc.TreeCostID = a.TreeCostID")
        sb.AppendLine("LEFT JOIN TblTreeCost ftc ON ftc.TreeCostID = a.FromTreeCostID")
        sb.AppendLine("LEFT JOIN TblTreeCost ttc ON ttc.TreeCostID = a.ToTreeCostID")
        ' This is added to the caller's list, so the list differs after return. Passing the same
        ' list twice adds the condition twice.
        conditions.Add("ISNULL(h.HideRow, 0) = 0")
        sb.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' Sorting by date, then invoice, then line id keeps each invoice's lines together and in
        ' line order.
        sb.AppendLine("ORDER BY a.DocumentDate ASC, a.FatoraID ASC, h.IDNumber ASC")

        ' Trim removes the newline left by the last AppendLine.
        Return sb.ToString.Trim
    End Function

    ''' <summary>
    ''' Lists matching invoice headers without their lines, one row per header, with the account and
    ''' document-type names joined in.
    ''' </summary>
    Public Shared Function BuildInvoiceDetailBatchIndex(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        ' The filter builder is given the aliases "a" and "s", which must match the FROM and JOIN
        ' aliases below.
        Dim conditions As List(Of String) = SilaSqlFilterBuilder.BuildInvoiceMovementWhere(plan, "a", "s", logContext)
        Dim sb As New StringBuilder
        ' The numeric argument is one more than InvoiceDetailBatchLimit, so a result longer than
        ' the limit shows that more invoices match than a batch holds.
        sb.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, SilaReportOutputPolicy.InvoiceDetailBatchLimit + 1))
        sb.AppendLine("  a.FatoraID AS InvoiceId,")
        sb.AppendLine("  a.DocumentType AS DocumentTypeId,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N''), N'') AS DocumentTypeName,")
        sb.AppendLine("  a.IDNumber AS InvoiceAutoId,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), a.DocumentNo), N''), CONVERT(NVARCHAR(100), a.FatoraID)) AS DocumentNo,")
        sb.AppendLine("  CAST(a.DocumentDate AS datetime) AS DocumentDate,")
        sb.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N' - ' + t.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'') AS AccountName,")
        ' A window count is evaluated over all rows passing WHERE before a TOP limit applies, so
        ' every row carries the full number of matches even when the result is cut.
        sb.AppendLine("  COUNT(1) OVER() AS MatchedCount")
        sb.AppendLine("FROM TblFatora a")
        sb.AppendLine("LEFT JOIN TblSheet s ON s.SheetID = a.DocumentType")
        sb.AppendLine("LEFT JOIN TblTree t ON t.TreeID = a.TreeID")
        sb.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' DocumentType is the final tie-breaker because the same FatoraID can occur under
        ' different document types.
        sb.AppendLine("ORDER BY a.DocumentDate ASC, a.FatoraID ASC, a.DocumentType ASC")
        Return sb.ToString.Trim
    End Function

    ''' <summary>
    ''' Produces a two-CTE query. Base reads ViewQaidHaraka rows for the filtered accounts with
    ''' masked document fields and chosen amounts, Running adds the balance and the IncludeInResult
    ''' flag, and the final SELECT returns the selectList columns of included rows.
    ''' </summary>
    Public Shared Function BuildAccountStatement(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim binding = RequireAccountsBinding()
        ' Filters are built from a copy with the date range cleared, so Base keeps rows outside
        ' the range. The range reaches the query only through the period Running CTE, which
        ' receives the from/to texts.
        Dim conditions As List(Of String) = SilaSqlFilterBuilder.BuildAccountsWhere(ClonePlanWithoutStatementDateRange(plan), "v", binding, logContext)
        Dim hasExplicitDateRange As Boolean = False
        Dim statementFromText As String = ""
        Dim statementToText As String = ""
        ' The date scope is read from the original plan, not from the cleared copy.
        ResolveAccountStatementDateScope(plan, binding, logContext, hasExplicitDateRange, statementFromText, statementToText)
        ' This must run after the conditions are built, because it appends currency conditions to
        ' that same list, and those conditions decide the amount columns.
        Dim amountBasis = ApplyAccountStatementAuthorityScope(plan, binding, conditions, logContext, hasExplicitDateRange, statementFromText, statementToText)
        Dim isWithItems As Boolean = IsAccountStatementWithItemsPlan(plan)
        Dim selectList As List(Of String) = BuildAccountStatementColumns(logContext, isWithItems)
        ' A level of 0 or more marks a restricted reader. The column at index 2 is replaced by a
        ' qaid number that is blank on hidden rows, and a __Hidden column is appended. This relies
        ' on BuildAccountStatementColumns putting the qaid column third.
        If SilaDocumentReaderClearance.CurrentTelegramLevel(SilaSqlExecutor.GetConnectionString) >= 0 Then
            selectList(2) = "  CASE WHEN Running.HiddenValue = 1 THEN N'' ELSE Running.SortQaidDisplay END AS [رقم القيد]"
            selectList.Add("  Running.HiddenValue AS [__Hidden]")
        End If
        ' Missing binding columns fall back to constants. The ids become 0, and the date becomes
        ' the current date, so all rows share one date for sorting and running totals.
        Dim detailIdExpr As String = If(String.IsNullOrWhiteSpace(binding.DetailIdColumn), "0", "ISNULL(v." & binding.DetailIdColumn & ", 0)")
        Dim qaidIdExpr As String = If(String.IsNullOrWhiteSpace(binding.QaidIdColumn), "0", "ISNULL(v." & binding.QaidIdColumn & ", 0)")
        Dim dateExpr As String = If(String.IsNullOrWhiteSpace(binding.DateColumn), "CAST(GETDATE() AS date)", "CAST(v." & binding.DateColumn & " AS date)")
        Dim typeExpr As String = If(String.IsNullOrWhiteSpace(binding.DocumentNameColumn),
                                    "N''",
                                    "COALESCE(NULLIF(CONVERT(NVARCHAR(200), v." & binding.DocumentNameColumn & "), N''), N'')")
        Dim documentNoExpr As String = BuildAccountStatementDocumentNoExpression(binding)
        Dim fatoraJoinClause As String = BuildAccountStatementFatoraJoinClause(binding)
        ' The description expression is told whether a Fatora join will be present, so it only
        ' references that join when it exists.
        Dim statementDescriptionExpr As String = BuildAccountStatementDescriptionExpression(binding, fatoraJoinClause <> "")
        Dim restrictedTelegramLevel As Integer = SilaDocumentReaderClearance.CurrentTelegramLevel(SilaSqlExecutor.GetConnectionString)
        Dim restrictedReader As Boolean = restrictedTelegramLevel >= 0
        Dim hiddenJoinClause As String = ""
        Dim documentIdExpr As String = BuildAccountStatementNumericValueExpression(binding.DocumentIdColumn, "v")
        Dim documentTypeIdExpr As String = BuildAccountStatementNumericValueExpression(binding.DocumentTypeColumn, "v")

        ' Masking joins TblQaidNo on the qaid column, so a binding without QaidIdColumn makes the
        ' report unavailable and throws. Each visible document field is wrapped so that hidden
        ' rows show empty text and zero ids while keeping their amounts. For example, at level 1 a
        ' classification of 2 is hidden, and a NULL classification counts as 0 and stays visible.
        If restrictedReader Then
            If String.IsNullOrWhiteSpace(binding.QaidIdColumn) Then
                Throw New InvalidOperationException("هذا التقرير غير متاح لك لأن فيه مستندات سرية.")
            End If

            hiddenJoinClause = "  LEFT JOIN TblQaidNo hq ON hq.QaidID = v." & binding.QaidIdColumn
            Dim hiddenCondition As String = "ISNULL(hq.DocumentClassification, 0) > " & restrictedTelegramLevel.ToString(System.Globalization.CultureInfo.InvariantCulture)
            typeExpr = "CASE WHEN " & hiddenCondition & " THEN N'' ELSE " & typeExpr & " END"
            documentNoExpr = "CASE WHEN " & hiddenCondition & " THEN N'' ELSE " & documentNoExpr & " END"
            statementDescriptionExpr = "CASE WHEN " & hiddenCondition & " THEN N'' ELSE " & statementDescriptionExpr & " END"
            documentIdExpr = "CASE WHEN " & hiddenCondition & " THEN 0 ELSE " & documentIdExpr & " END"
            documentTypeIdExpr = "CASE WHEN " & hiddenCondition & " THEN 0 ELSE " & documentTypeIdExpr & " END"
        End If

        Dim sb As New StringBuilder
        sb.AppendLine("WITH Base AS (")
        sb.AppendLine("  SELECT")
        ' TreeIdColumn is inserted with no fallback, unlike the other binding columns, so the
        ' binding must always supply it.
        sb.AppendLine("    CAST(v." & binding.TreeIdColumn & " AS INT) AS AccountId,")
        sb.AppendLine("    " & BuildAccountStatementNameExpression(binding, "v", "t") & " AS AccountName,")
        sb.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.TreeNum), N''), N'') AS AccountCode,")
        sb.AppendLine("    CAST(" & dateExpr & " AS date) AS DocumentDateValue,")
        sb.AppendLine("    CAST(" & qaidIdExpr & " AS INT) AS SortQaid,")
        sb.AppendLine("    CAST(" & detailIdExpr & " AS INT) AS SortLine,")
        sb.AppendLine("    " & typeExpr & " AS DocumentTypeValue,")
        sb.AppendLine("    " & documentNoExpr & " AS DocumentNoValue,")
        sb.AppendLine("    " & statementDescriptionExpr & " AS StatementDescriptionValue,")
        sb.AppendLine("    " & documentIdExpr & " AS DocumentIdValue,")
        sb.AppendLine("    " & documentTypeIdExpr & " AS DocumentTypeIdValue,")
        If restrictedReader Then
            ' HiddenValue exists only for restricted readers, so the Running CTE builders receive
            ' restrictedReader in order to carry the column through under the same condition.
            sb.AppendLine("    CAST(CASE WHEN ISNULL(hq.DocumentClassification, 0) > " & restrictedTelegramLevel.ToString(System.Globalization.CultureInfo.InvariantCulture) & " THEN 1 ELSE 0 END AS INT) AS HiddenValue,")
        End If
        ' The amount columns come from the basis chosen by the currency scope. NULL amounts become
        ' 0 and are cast to DECIMAL(38,3) before any summing.
        sb.AppendLine("    CAST(ISNULL(v." & amountBasis.DebitColumn & ", 0) AS DECIMAL(38,3)) AS DebitValue,")
        sb.AppendLine("    CAST(ISNULL(v." & amountBasis.CreditColumn & ", 0) AS DECIMAL(38,3)) AS CreditValue")
        sb.AppendLine("  FROM ViewQaidHaraka v")
        sb.AppendLine(BuildAccountsTreeJoinClause(binding))
        If fatoraJoinClause <> "" Then
            sb.AppendLine(fatoraJoinClause)
        End If
        If hiddenJoinClause <> "" Then
            sb.AppendLine(hiddenJoinClause)
        End If

        ' The rendered clause may span several lines. Each CRLF is re-indented so the clause sits
        ' inside the CTE, and an empty result adds nothing.
        Dim baseWhere As String = SilaSqlFilterBuilder.RenderWhereClause(conditions)
        If baseWhere <> "" Then
            sb.AppendLine("  " & baseWhere.Replace(vbCrLf, vbCrLf & "  "))
        End If

        sb.AppendLine("), Running AS (")
        ' The period variant is used only when both ends of the range parsed; otherwise every date
        ' is included.
        If hasExplicitDateRange Then
            AppendAccountStatementPeriodRunningCte(sb, plan, statementFromText, statementToText, restrictedReader)
        Else
            AppendAccountStatementAllDatesRunningCte(sb, restrictedReader)
        End If
        sb.AppendLine(")")
        ' The prefix comes after the CTEs close, so the prefixed SELECT is the statement that
        ' reads from Running.
        sb.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        sb.AppendLine(String.Join("," & vbCrLf, selectList.ToArray()))
        sb.AppendLine("FROM Running")
        sb.AppendLine("WHERE Running.IncludeInResult = 1")
        ' Append rather than AppendLine is used here, and TrimEnd still removes any trailing
        ' whitespace.
        sb.Append("ORDER BY RowSortGroup ASC, DocumentDateValue ASC, SortQaidNumeric ASC, SortLine ASC")

        Return sb.ToString.TrimEnd
    End Function

    ''' <summary>
    ''' True only when the measure is "account_statement_with_items", ignoring case. A null plan or
    ''' null measure gives False.
    ''' </summary>
    Private Shared Function IsAccountStatementWithItemsPlan(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso String.Equals(If(plan.Measure, ""), "account_statement_with_items", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A missing column or alias yields a constant zero. Otherwise NULL is turned into 0 and the
    ''' value is cast to INT, so masked and unmasked ids share one type.
    ''' </summary>
    Private Shared Function BuildAccountStatementNumericValueExpression(columnName As String, aliasName As String) As String
        If String.IsNullOrWhiteSpace(columnName) OrElse String.IsNullOrWhiteSpace(aliasName) Then
            Return "CAST(0 AS INT)"
        End If

        Return "CAST(ISNULL(" & aliasName & "." & columnName & ", 0) AS INT)"
    End Function

    ''' <summary>
    ''' With a null binding or null conditions, this returns a fixed Currma/Currda basis and adds no
    ''' currency filter. Otherwise the currency filters added here decide the basis.
    ''' </summary>
    Private Shared Function ApplyAccountStatementAuthorityScope(plan As SilaQueryPlan, binding As SilaAccountsViewBinding, conditions As List(Of String), logContext As SilaAiLogContext, hasExplicitDateRange As Boolean, fromDateText As String, toDateText As String) As SilaStatementAmountBasisSelection
        If binding Is Nothing OrElse conditions Is Nothing Then
            Return New SilaStatementAmountBasisSelection With {
            .DebitColumn = "Currma",
            .CreditColumn = "Currda",
            .Mode = "explicit_currency_currma_currda",
            .MatchBasis = "DocumentDate,QaidID,IDNumber,CurrID,TreeID,Currma,Currda"
        }
        End If

        Dim hasExplicitCurrencyScope As Boolean = ApplyAccountStatementCurrencyScope(plan, binding, conditions, logContext)
        Dim amountBasis As SilaStatementAmountBasisSelection = ResolveAccountStatementAmountBasis(binding, hasExplicitCurrencyScope, logContext)

        Return amountBasis
    End Function

    ''' <summary>
    ''' The outputs are reset first, so any failure leaves False and empty texts. Both From and To
    ''' must parse; a one-sided range counts as no range.
    ''' </summary>
    Private Shared Sub ResolveAccountStatementDateScope(plan As SilaQueryPlan, binding As SilaAccountsViewBinding, logContext As SilaAiLogContext, ByRef hasExplicitDateRange As Boolean, ByRef fromText As String, ByRef toText As String)
        hasExplicitDateRange = False
        fromText = ""
        toText = ""

        Dim fromDateText As String = ""
        Dim toDateText As String = ""
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso
           TryNormalizeStatementDate(plan.DateRange.From, fromDateText) AndAlso
           TryNormalizeStatementDate(plan.DateRange.To, toDateText) Then
            hasExplicitDateRange = True

            fromText = fromDateText
            toText = toDateText
        End If
    End Sub

    ''' <summary>
    ''' Scans the plan's filters for the currency_id and currency_name fields, comparing them
    ''' trimmed and ignoring case. It adds a condition on the binding's currency columns and returns
    ''' True only if at least one condition was actually added.
    ''' </summary>
    Private Shared Function ApplyAccountStatementCurrencyScope(plan As SilaQueryPlan, binding As SilaAccountsViewBinding, conditions As List(Of String), logContext As SilaAiLogContext) As Boolean
        If binding Is Nothing OrElse conditions Is Nothing Then
            Return False
        End If

        Dim appliedFilterTokens As New List(Of String)
        If plan IsNot Nothing AndAlso plan.Filters IsNot Nothing Then
            For Each item In plan.Filters
                If item Is Nothing Then Continue For

                ' If the binding lacks the matching column, or the condition builder returns
                ' empty, that filter is skipped and does not count as currency scope.
                Dim normalizedField As String = If(item.Field, "").Trim.ToLowerInvariant
                If normalizedField = "currency_id" Then
                    Dim currencyCondition As String = ""
                    If Not String.IsNullOrWhiteSpace(binding.CurrencyIdColumn) Then
                        currencyCondition = BuildStatementNumericFilterCondition("v." & binding.CurrencyIdColumn, item)
                    End If
                    If currencyCondition <> "" Then
                        conditions.Add(currencyCondition)
                        ' The tokens are used only for the count returned below. A missing
                        ' operator is shown as "=".
                        appliedFilterTokens.Add("currency_id:" & If(item.Operator, "=") & ":" & item.Value)
                    End If
                ElseIf normalizedField = "currency_name" Then
                    Dim currencyNameCondition As String = ""
                    If Not String.IsNullOrWhiteSpace(binding.CurrencyNameColumn) Then
                        currencyNameCondition = BuildStatementTextFilterCondition("v." & binding.CurrencyNameColumn, item)
                    End If
                    If currencyNameCondition <> "" Then
                        conditions.Add(currencyNameCondition)
                        appliedFilterTokens.Add("currency_name:" & If(item.Operator, "=") & ":" & item.Value)
                    End If
                End If
            Next
        End If

        Return appliedFilterTokens.Count > 0
    End Function

    ''' <summary>
    ''' With a currency filter, the binding's debit and credit columns are used. Without one, rows
    ''' of every currency are mixed, and the view must expose ma and da or this throws.
    ''' </summary>
    Private Shared Function ResolveAccountStatementAmountBasis(binding As SilaAccountsViewBinding, hasExplicitCurrencyScope As Boolean, logContext As SilaAiLogContext) As SilaStatementAmountBasisSelection
        Dim selection As New SilaStatementAmountBasisSelection
        If hasExplicitCurrencyScope Then
            selection.DebitColumn = binding.DebitColumn
            selection.CreditColumn = binding.CreditColumn
            selection.Mode = "explicit_currency_currma_currda"
            selection.MatchBasis = "DocumentDate,QaidID,IDNumber,CurrID,TreeID,Currma,Currda"
        Else
            ' The column set comes from SilaSchemaCatalog at run time. A null set fails the check
            ' below just like a missing column.
            Dim runtimeColumns As HashSet(Of String) = SilaSchemaCatalog.GetRuntimeColumns("ViewQaidHaraka")
            Dim hasBaseDebit As Boolean = runtimeColumns IsNot Nothing AndAlso runtimeColumns.Contains("ma")
            Dim hasBaseCredit As Boolean = runtimeColumns IsNot Nothing AndAlso runtimeColumns.Contains("da")
            If Not hasBaseDebit OrElse Not hasBaseCredit Then
                Throw New InvalidOperationException("ViewQaidHaraka does not expose ma/da required for all-currencies statement semantics.")
            End If

            selection.DebitColumn = "ma"
            selection.CreditColumn = "da"
            selection.Mode = "all_currencies_ma_da"
            selection.MatchBasis = "DocumentDate,QaidID,IDNumber,TreeID,ma,da"
        End If
        Return selection
    End Function

    ''' <summary>
    ''' Returns a copy of the plan whose date range has Kind "none" and empty From/To, creating the
    ''' range object if needed. A null plan gives a fresh plan.
    ''' </summary>
    Private Shared Function ClonePlanWithoutStatementDateRange(plan As SilaQueryPlan) As SilaQueryPlan
        Dim clone As SilaQueryPlan = If(plan Is Nothing, New SilaQueryPlan, plan.ClonePlan())
        If clone.DateRange Is Nothing Then
            clone.DateRange = New VelratoPlanDateRange
        End If
        clone.DateRange.Kind = "none"
        clone.DateRange.From = ""
        clone.DateRange.To = ""
        Return clone
    End Function

    ''' <summary>
    ''' Exact formats are tried first, so day/month/year text with slashes is read day first before
    ''' any culture parse can read it month first. After that, the invariant culture and then the
    ''' current culture are tried.
    ''' </summary>
    Private Shared Function TryNormalizeStatementDate(value As String, ByRef normalized As String) As Boolean
        normalized = ""

        Dim raw As String = If(value, "").Trim
        If raw = "" Then Return False

        Dim parsed As DateTime
        Dim exactFormats() As String = {"yyyy-MM-dd", "yyyy/M/d", "yyyy/MM/dd", "dd/MM/yyyy", "d/M/yyyy"}
        If DateTime.TryParseExact(raw, exactFormats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) OrElse
           DateTime.TryParse(raw, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) OrElse
           DateTime.TryParse(raw, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, parsed) Then
            ' Only the date part is kept and formatted by FormatSqlDate, so a time of day in the
            ' input is dropped.
            normalized = FormatSqlDate(parsed.Date)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Puts every row in group 1 and marks every row as included. A SortQaid of 0 is shown as empty
    ''' text, while the numeric value is kept for sorting.
    ''' </summary>
    Private Shared Sub AppendAccountStatementAllDatesRunningCte(sb As StringBuilder, Optional restrictedReader As Boolean = False)
        sb.AppendLine("  SELECT")
        sb.AppendLine("    CAST(1 AS INT) AS RowSortGroup,")
        sb.AppendLine("    CAST(1 AS INT) AS IncludeInResult,")
        sb.AppendLine("    AccountId,")
        sb.AppendLine("    AccountName,")
        sb.AppendLine("    AccountCode,")
        sb.AppendLine("    DocumentDateValue,")
        sb.AppendLine("    SortQaid AS SortQaidNumeric,")
        sb.AppendLine("    CASE WHEN SortQaid = 0 THEN N'' ELSE CONVERT(NVARCHAR(100), SortQaid) END AS SortQaidDisplay,")
        sb.AppendLine("    SortLine,")
        sb.AppendLine("    DocumentTypeValue,")
        sb.AppendLine("    DocumentNoValue,")
        sb.AppendLine("    StatementDescriptionValue,")
        sb.AppendLine("    DocumentIdValue,")
        sb.AppendLine("    DocumentTypeIdValue,")
        If restrictedReader Then
            sb.AppendLine("    HiddenValue,")
        End If
        sb.AppendLine("    DebitValue,")
        sb.AppendLine("    CreditValue,")
        ' The balance is the cumulative debit minus credit in date, qaid and line order, over all
        ' rows with no per-account partition. For example, a 100 debit followed by a 30 credit
        ' gives 100 and then 70.
        sb.AppendLine("    CAST(SUM(ISNULL(DebitValue, 0) - ISNULL(CreditValue, 0)) OVER (")
        sb.AppendLine("      ORDER BY DocumentDateValue, SortQaid, SortLine")
        sb.AppendLine("      ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW")
        sb.AppendLine("    ) AS DECIMAL(38,3)) AS RunningBalance")
        sb.AppendLine("  FROM Base")
    End Sub

End Class
