' Reads marble invoice data for printing and checks posted wage journals against expected amounts.
' ReadInvoicePrintSnapshot is the core path. It opens a serializable transaction, reads the header
' and lines, and builds the report table. AppendCutRows adds the cut wage rows, and profit figures
' are added when requested. Permissions are checked again before the commit.
' ReadInvoiceReportSource and ReadInvoiceWagesSheet wrap that snapshot and copy its tables out
' before it is disposed. JournalMatches and AccrualFingerprint are standalone checks that run
' inside a caller's connection and transaction.
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public NotInheritable Class SilaMarbleFactoryService
    ''' <summary>
    ''' Returns True only when the journal rows of qaidID exactly mirror the expected posting: one
    ''' row per worker with a nonzero amount, plus one expense row carrying the totals. Every row
    ''' must share the currency and exchange rate, and the rows must net to zero in both currency
    ''' and base. Every key of workersCurrency must also exist in workersBase, or the lookups throw
    ''' KeyNotFoundException.
    ''' </summary>
    Private Shared Function JournalMatches(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal qaidID As Long, ByVal workersCurrency As SortedDictionary(Of Long, Decimal), ByVal workersBase As SortedDictionary(Of Long, Decimal), ByVal expense As Long, ByVal currency As Long, ByVal exchangeRate As Decimal, ByVal totalCurrency As Decimal, ByVal totalBase As Decimal, Optional ByVal allowWaiting As Boolean = False) As Boolean
        ' HOLDLOCK keeps the matched key range locked until the caller's transaction ends, so rows
        ' cannot be changed or inserted between this check and the caller's next step.
        Dim rows = Query(con, tx, "SELECT TreeID,CurrID,CurrSarf,Currma,Currda,ma,da,Del,DocumentWait FROM dbo.TblQaid WITH(HOLDLOCK) WHERE QaidID=@qaid", "@qaid", qaidID)
        ' Example: workers {5: currency 10, base 15; 6: 0, 0} with totals 10/15 give 1 worker row
        ' plus 1 expense row, so 2 rows are expected. Zero totals drop the expense row.
        Dim expectedRows = workersCurrency.Keys.Where(Function(id) workersCurrency(id) <> 0D OrElse workersBase(id) <> 0D).Count + If(totalCurrency = 0D AndAlso totalBase = 0D, 0, 1)
        If rows.Rows.Count <> expectedRows Then Return False
        ' Tracks TreeIDs already matched, so a worker appearing twice fails instead of being
        ' counted twice.
        Dim seen As New HashSet(Of Long)
        Dim actualBase As Decimal = 0D, actualCurrency As Decimal = 0D
        For Each row As DataRow In rows.Rows
            Dim treeID = L(row, "TreeID")
            ' A repeated TreeID, a different currency or exchange rate, or a deleted or waiting
            ' row fails the match; a waiting row passes only when allowWaiting is set.
            If Not seen.Add(treeID) OrElse L(row, "CurrID") <> currency OrElse N(row, "CurrSarf") <> exchangeRate OrElse N(row, "Del") <> 0D OrElse (N(row, "DocumentWait") <> 0D AndAlso Not allowWaiting) Then Return False
            Dim currencyAmount As Decimal, baseAmount As Decimal
            ' The expense account takes the positive totals; if expense also appears as a worker
            ' key, this branch wins.
            If treeID = expense Then
                currencyAmount = totalCurrency : baseAmount = totalBase
            ElseIf workersCurrency.ContainsKey(treeID) Then
                ' Worker rows must hold the negated amount. A worker owed currency 10 must show
                ' Currma minus Currda equal to -10.
                currencyAmount = -workersCurrency(treeID) : baseAmount = -workersBase(treeID)
            Else
                ' A TreeID that is neither the expense nor a listed worker means the journal holds
                ' an unexpected account.
                Return False
            End If
            ' Each row's net is ma minus da, computed in both currency and base.
            Dim rowCurrency = N(row, "Currma") - N(row, "Currda"), rowBase = N(row, "ma") - N(row, "da")
            If rowCurrency <> currencyAmount OrElse rowBase <> baseAmount Then Return False
            actualBase += rowBase : actualCurrency += rowCurrency
        Next
        ' Per-row amounts can all match while the totals still differ from the workers' sum; this
        ' final zero-balance check rejects that case.
        Return actualBase = 0D AndAlso actualCurrency = 0D
    End Function

    ''' <summary>
    ''' Builds a SHA-256 hash over the header fields, the expense and book IDs, every wage row in
    ''' table order, and the cut data. The same rows in a different order give a different hash.
    ''' Numbers use the invariant culture and the date uses a fixed yyyyMMdd form, so the bytes do
    ''' not depend on the machine's culture.
    ''' </summary>
    Private Shared Function AccrualFingerprint(ByVal rows As DataTable, ByVal header As DataRow, ByVal expense As Long, ByVal book As Long, Optional ByVal cuts As DataTable = Nothing) As Byte()
        Dim text As New System.Text.StringBuilder()
        text.Append(L(header, "FatoraID")).Append("|").Append(L(header, "DocumentType")).Append("|").Append(L(header, "CurrID")).Append("|")
        text.Append(N(header, "CurrSarf").ToString(Globalization.CultureInfo.InvariantCulture)).Append("|")
        text.Append(Convert.ToDateTime(header("DocumentDate"), Globalization.CultureInfo.InvariantCulture).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)).Append("|").Append(L(header, "TreeCostID")).Append("|").Append(expense).Append("|").Append(book)
        For Each row As DataRow In rows.Rows
            ' The Guid "N" format is 32 hex digits without hyphens. Fields are joined with "|",
            ' and each row starts with ";".
            text.Append(";").Append(CType(row("OperationID"), Guid).ToString("N")).Append("|").Append(L(row, "InvoiceLineID")).Append("|").Append(L(row, "TechnicianTreeID")).Append("|")
            ' This list fixes the field order of the hashed text; reordering or adding names
            ' changes the hash for identical data.
            For Each fieldName In {"WageUnit", "WageKind", "WageRate", "WageQuantity", "NetServiceCurrency", "WageCurrency", "WageBase", "Version"}
                text.Append(N(row, fieldName).ToString(Globalization.CultureInfo.InvariantCulture)).Append("|")
            Next
        Next
        AppendCutFingerprint(text, cuts)
        Using sha = SHA256.Create()
            Return sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text.ToString()))
        End Using
    End Function
    ''' <summary>
    ''' The snapshot is disposed when this Using block ends, so a copy of its Lines table is
    ''' returned to outlive it.
    ''' </summary>
    Public Function ReadInvoiceReportSource(ByVal invoice As Long, ByVal sheet As Long, ByVal includeWages As Boolean, Optional ByVal includeSalePrices As Boolean = True) As DataTable
        Using snapshot = ReadInvoicePrintSnapshot(invoice, sheet, includeWages, includeSalePrices)
            Return snapshot.Lines.Copy()
        End Using
    End Function
    ''' <summary>
    ''' Rights are narrowed up front. Profit needs wages and sale-price rights, and costs need
    ''' profit plus cost rights. A request lacking these is quietly reduced rather than refused.
    ''' Only the wage and sale-price flags themselves throw when the right is missing.
    ''' </summary>
    Public Function ReadInvoicePrintSnapshot(ByVal invoice As Long, ByVal sheet As Long, ByVal includeWages As Boolean, Optional ByVal includeSalePrices As Boolean = True, Optional ByVal includeImplicit As Boolean = False, Optional ByVal includeProfit As Boolean = False, Optional ByVal includeCosts As Boolean = False) As VelratoMarbleInvoicePrintSnapshot
        If includeWages Then RequireWagePermission()
        If includeSalePrices AndAlso Not SilaMarbleRuntime.CanViewSalePrices() Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض أسعار الفاتورة.")
        includeProfit = includeProfit AndAlso includeWages AndAlso SilaMarbleRuntime.CanViewSalePrices()
        includeCosts = includeProfit AndAlso includeCosts AndAlso SilaInventoryReportQueryPolicy.CanViewCosts()
        Dim reportGrossBase As Decimal = 0D
        Dim reportWasteBase As Decimal = 0D
        Dim reportCostBase As Decimal = 0D
        Dim reportCommissionBase As Decimal = 0D
        Using con = OpenConnection()
            ' Serializable isolation keeps the header, lines, accruals and journal status
            ' consistent with one another for the whole read.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim header = ReadInvoice(con, tx, invoice, sheet, False)
                Dim recordData = AuthorizedMarblePrintRecord(header, invoice, sheet)
                ' The print right is checked against the header's DocumentFormType, not against
                ' the sheet parameter.
                If Not SilaPermissionEvaluator.CanExecuteDocument(CLng(N(header, "DocumentFormType")), "print", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية طباعة هذه الفاتورة.")
                Dim canReadCutWages = includeImplicit AndAlso CutWageSchemaReady(con, tx)
                Dim canReadSketches = includeImplicit AndAlso SketchSchemaReady(con, tx)
                ' When a schema part is missing, typed NULL columns with the same names are
                ' selected instead, so the code below can read them unchanged. Without
                ' includeImplicit these columns are not selected at all, and their outputs are
                ' only written inside the includeImplicit branch below.
                Dim implicitSelect = If(includeImplicit, "o.TechnicianTreeID AS WorkerTreeID,ISNULL(o.ServiceName,N'') AS OperationName," & If(canReadCutWages, "o.Category AS StoredCategory,", "CAST(NULL AS nvarchar(40)) AS StoredCategory,") & If(canReadSketches, "o.SketchMarkup AS OperationSketch,g.SketchMarkup AS GroupSketch,", "CAST(NULL AS nvarchar(max)) AS OperationSketch,CAST(NULL AS nvarchar(max)) AS GroupSketch,"), "")
                ' Hidden lines are excluded. CostBase and CommissionBase are selected only with
                ' includeCosts, which is the only case in which they are read below.
                Dim data = Query(con, tx, "SELECT h.IDNumber,h.ItemName,h.FatoraKmia,h.CurrSar,h.[Sum],ISNULL(u.UnitName,N'') AS ExistingUnitName,TRY_CONVERT(int,lineItem.ItemType) AS LineItemType,allocation.SalesBase,allocation.DiscountBase," & If(includeCosts, "allocation.CostBase,allocation.CommissionBase,", "") & "f.CurrSarf,g.GroupID,g.LengthCm,g.WidthCm,g.PieceCount,material.ItemName AS MaterialName,o.OperationID,o.SalesUnit,o.Edges,o.TechnicianName,o.WageUnit,o.WageKind,o.WageRate,o.WageQuantity,o.WageCurrency," & implicitSelect & "accrual.Posted FROM dbo.TblFatora f JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType LEFT JOIN dbo.TblUnity u ON u.UnitID=h.UnitID LEFT JOIN dbo.TblItem lineItem ON lineItem.ItemID=h.ItemID LEFT JOIN dbo.TblMarbleOperation o ON o.InvoiceLineID=h.IDNumber AND o.FatoraID=h.FatoraID AND o.DocumentType=h.DocumentType AND o.Del=0 LEFT JOIN dbo.TblMarbleGroup g ON g.GroupID=h.MarbleGroupID AND g.FatoraID=h.FatoraID AND g.DocumentType=h.DocumentType AND g.Del=0 LEFT JOIN dbo.TblFatoraHaraka material ON material.IDNumber=g.MaterialLineID AND material.FatoraID=g.FatoraID AND material.DocumentType=g.DocumentType LEFT JOIN dbo.TblMarbleAccrual accrual ON accrual.FatoraID=f.FatoraID AND accrual.DocumentType=f.DocumentType AND accrual.Del=0 " & VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("f", "h", "allocation") & " WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(h.HideRow,0)<>1 ORDER BY " & VelratoDocumentLineOrder.OrderSql(con, tx, True, "h"), "@invoice", invoice, "@sheet", sheet)
                Dim output = CreateReportTable(includeWages, includeSalePrices, includeImplicit)
                Dim lineOrder As New Dictionary(Of Long, Long)()
                For Each row As DataRow In data.Rows
                    Dim outputRow = output.NewRow() : Dim isService = Not row.IsNull("OperationID")
                    ' A non-operation line attached to a group with item type 1 counts as a
                    ' service only when wages are excluded. With includeWages it stays an ordinary
                    ' line.
                    Dim implicitService = Not isService AndAlso Not row.IsNull("GroupID") AndAlso N(row, "LineItemType") = 1D AndAlso Not includeWages
                    If implicitService Then isService = True
                    ' The rate is used as a divisor for every amount on the line, so zero or
                    ' negative values stop the print.
                    Dim rate = N(row, "CurrSarf") : If rate <= 0D Then Throw New InvalidOperationException("سعر صرف الفاتورة غير صالح للطباعة.")
                    ' Records the 1-based position this row is about to take; AppendCutRows uses
                    ' it to give each cut the order of its material line.
                    lineOrder(L(row, "IDNumber")) = output.Rows.Count + 1 : outputRow("Description") = T(row, "ItemName") : outputRow("MaterialName") = T(row, "MaterialName") : outputRow("Dimensions") = If(row.IsNull("GroupID"), "", DimensionsText(row)) : outputRow("Edges") = If(isService, VelratoMarbleMath.EdgeCodes(CType(CInt(N(row, "Edges")), SilaMarbleEdges)), "")
                    ' Category falls back from the stored category to the operation name and then
                    ' to the item name when the operation name is empty.
                    If includeImplicit Then outputRow("IsImplicit") = False : outputRow("WorkerTreeID") = If(isService AndAlso Not row.IsNull("WorkerTreeID"), row("WorkerTreeID"), DBNull.Value) : outputRow("Category") = If(isService, SilaMarbleCategories.Effective(If(row.IsNull("StoredCategory"), "", T(row, "StoredCategory")), If(T(row, "OperationName").Length > 0, T(row, "OperationName"), T(row, "ItemName"))), "") : outputRow("WorkerUnitName") = If(isService, VelratoMarbleMath.UnitName(CType(CInt(N(row, "WageUnit")), SilaMarbleUnit)), "") : outputRow("SketchMarkup") = If(Not row.IsNull("OperationID"), T(row, "OperationSketch"), "") : outputRow("PieceSketchMarkup") = If(row.IsNull("GroupID"), "", T(row, "GroupSketch"))
                    outputRow("WorkerName") = If(isService, T(row, "TechnicianName"), "")
                    outputRow("Quantity") = N(row, "FatoraKmia") : outputRow("UnitName") = If(isService AndAlso Not implicitService, VelratoMarbleMath.UnitName(CType(CInt(N(row, "SalesUnit")), SilaMarbleUnit)), T(row, "ExistingUnitName"))
                    ' Converts base money to invoice currency. Sales 300 minus discount 30 at rate
                    ' 1.5 gives a net of 180.
                    Dim net = ((N(row, "SalesBase") - N(row, "DiscountBase")) / rate)
                    If includeProfit Then
                        ' Item type 1 lines feed gross profit; all other lines count as waste,
                        ' with their costs. Commission is summed for every line.
                        If N(row, "LineItemType") = 1D Then
                            reportGrossBase += N(row, "SalesBase") - N(row, "DiscountBase")
                        Else
                            reportWasteBase += N(row, "SalesBase") - N(row, "DiscountBase")
                            If includeCosts Then reportCostBase += N(row, "CostBase")
                        End If
                        If includeCosts Then reportCommissionBase += N(row, "CommissionBase")
                    End If
                    If includeSalePrices Then
                        outputRow("UnitPrice") = N(row, "CurrSar") : outputRow("GrossAmount") = N(row, "SalesBase") / rate : outputRow("DiscountAmount") = N(row, "DiscountBase") / rate : outputRow("NetAmount") = net
                    End If
                    outputRow("IsService") = isService : outputRow("RowOrder") = CLng(output.Rows.Count + 1) : outputRow("GroupID") = If(row.IsNull("GroupID"), DBNull.Value, row("GroupID"))
                    If Not row.IsNull("GroupID") Then outputRow("LengthCm") = N(row, "LengthCm") : outputRow("WidthCm") = N(row, "WidthCm") : outputRow("PieceCount") = N(row, "PieceCount")
                    ' Keeps the low four bits of Edges. For example, 21 becomes 5. Implicit
                    ' services and non-services get 0.
                    outputRow("EdgesMask") = If(isService AndAlso Not implicitService, CInt(N(row, "Edges")) And 15, 0)
                    If includeWages Then
                        ' Kind 1 is a percentage, so the text refers to the net amount. Other
                        ' kinds show the system currency name per wage unit, with a fixed label
                        ' used when that name is blank.
                        outputRow("WorkerRateText") = If(isService, VelratoMarbleMath.RateText(CType(CInt(N(row, "WageKind")), SilaMarbleRateKind), N(row, "WageRate")) & If(N(row, "WageKind") = 1D, " من صافي المصنعية", " " & If(String.IsNullOrWhiteSpace(Convert.ToString(SysCurrName)), "عملة الأساس", Convert.ToString(SysCurrName)) & " / " & VelratoMarbleMath.UnitName(CType(CInt(N(row, "WageUnit")), SilaMarbleUnit))), "")
                        outputRow("WorkerQuantity") = If(isService, N(row, "WageQuantity"), 0D)
                        Dim amount As Decimal = 0D
                        If isService Then
                            ' Once the accrual is posted, the stored WageCurrency is shown.
                            ' Otherwise the wage is recomputed from the current net, with the sign
                            ' flipped for form type 3.
                            If B(row, "Posted") Then
                                amount = N(row, "WageCurrency")
                            Else
                                Dim rateKind = CInt(N(row, "WageKind"))
                                Dim sign = If(N(header, "DocumentFormType") = 3D, -1D, 1D)
                                amount = VelratoMarbleMath.CalculateWageAmounts(CType(rateKind, SilaMarbleRateKind), N(row, "WageRate"), N(row, "WageQuantity"), net, rate, sign).CurrencyAmount
                            End If
                        End If
                        outputRow("WorkerAmount") = amount
                    End If
                    output.Rows.Add(outputRow)
                Next
                ' canReadCutWages already requires includeImplicit, so cut rows appear only in
                ' implicit reports.
                If canReadCutWages Then AppendCutRows(con, tx, output, header, invoice, sheet, includeWages, lineOrder)
                Dim reportProfit As VelratoMarbleProfit = Nothing
                If includeProfit Then
                    Dim workerAmount As Decimal = 0D
                    For Each outputRow As DataRow In output.Rows
                        ' Sums worker amounts over all output rows, including the cut rows just
                        ' appended.
                        If output.Columns.Contains("WorkerAmount") AndAlso Not outputRow.IsNull("WorkerAmount") Then workerAmount += Convert.ToDecimal(outputRow("WorkerAmount"), Globalization.CultureInfo.InvariantCulture)
                    Next
                    Dim headerFormType = N(header, "DocumentFormType")
                    ' The accrual counts as pending when the document is waiting or its form type
                    ' is neither 1 nor 3. A pending accrual excludes costs from the profit.
                    Dim hasPendingAccrual = N(header, "DocumentWait") <> 0D OrElse (headerFormType <> 1D AndAlso headerFormType <> 3D)
                    Dim reportRate = N(header, "CurrSarf"), reportWasteCost As Decimal = 0D
                    ' Falls back to 1 so that the divisions below cannot fail on a zero rate.
                    If reportRate <= 0D Then reportRate = 1D
                    If includeCosts AndAlso Not hasPendingAccrual AndAlso SilaMarbleWaste.SchemaReady(con, tx) Then
                        ' COL_LENGTH returns NULL when InventoryCostTotal does not exist. Cost is
                        ' then item cost times the sum of KmiaPay and KmiaShra.
                        Dim costExpression = If(Scalar(con, tx, "SELECT COL_LENGTH(N'dbo.TblFatoraHaraka',N'InventoryCostTotal')") Is DBNull.Value, "ISNULL(ItemCost,0)*(ISNULL(KmiaPay,0)+ISNULL(KmiaShra,0))", "COALESCE(InventoryCostTotal,ISNULL(ItemCost,0)*(ISNULL(KmiaPay,0)+ISNULL(KmiaShra,0)))")
                        reportWasteCost = Convert.ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(" & costExpression & "),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND WasteOfIDNumber IS NOT NULL", "@invoice", invoice, "@sheet", sheet), Globalization.CultureInfo.InvariantCulture)
                        ' Negated for form type 3, matching the sign given to wage amounts on
                        ' those documents.
                        If headerFormType = 3D Then reportWasteCost = -reportWasteCost
                    End If
                    ' Every base total is divided by the header rate so that profit is expressed
                    ' in invoice currency, like workerAmount.
                    reportProfit = VelratoMarbleProfitBuilder.Build(reportGrossBase / reportRate, workerAmount, includeCosts AndAlso Not hasPendingAccrual, reportWasteBase / reportRate, reportCostBase / reportRate, reportWasteCost / reportRate, reportCommissionBase / reportRate, headerFormType = 3D, hasPendingAccrual)
                End If
                ' Permissions are checked again after the reads. If a right was revoked meanwhile,
                ' the output is disposed and no commit happens.
                AssertContext()
                If includeWages Then RequireWagePermission()
                If includeSalePrices AndAlso Not SilaMarbleRuntime.CanViewSalePrices() Then output.Dispose() : Throw New UnauthorizedAccessException("تغيرت صلاحية عرض أسعار الفاتورة.")
                Dim reportHeader = ReadMarbleReportHeaderProjection(con, tx, invoice, sheet)
                ' Counts and nets the journal rows linked through the invoice's QaidID, skipping
                ' waiting and deleted rows.
                Dim accrualStatus = Query(con, tx, "SELECT COUNT(*) AS QaidRows,ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS QaidBalance FROM dbo.TblQaid q INNER JOIN dbo.TblFatora a ON a.QaidID=q.QaidID AND a.FatoraID=q.DocumentID AND a.DocumentType=q.DocumentType WHERE a.FatoraID=@invoice AND a.DocumentType=@sheet AND q.DocumentWait<>1 AND q.Del<>1", "@invoice", invoice, "@sheet", sheet)
                ' The checks are repeated while the record returned by a second
                ' AuthorizedMarblePrintRecord call is held.
                Using AuthorizedMarblePrintRecord(recordData.Rows(0), invoice, sheet)
                    AssertContext()
                    If includeWages Then RequireWagePermission()
                    If includeSalePrices AndAlso Not SilaMarbleRuntime.CanViewSalePrices() Then Throw New UnauthorizedAccessException("تغيرت صلاحية عرض أسعار الفاتورة.")
                End Using
                ' Drops the profit if the sale-price right disappeared after the last check,
                ' without failing the print.
                If includeProfit AndAlso Not SilaMarbleRuntime.CanViewSalePrices() Then reportProfit = Nothing
                tx.Commit() : Return New VelratoMarbleInvoicePrintSnapshot(output, reportHeader, recordData, accrualStatus) With {.Profit = reportProfit}
            End Using
        End Using
    End Function

    Private Shared Sub AppendCutRows(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal output As DataTable, ByVal header As DataRow, ByVal invoice As Long, ByVal sheet As Long, ByVal includeWages As Boolean, ByVal lineOrder As Dictionary(Of Long, Long))
        ' Without the unit columns, cuts default to unit 1, no edges and no manual quantity.
        Dim unitColumn = If(CutUnitSchemaReady(con, tx), "c.WageUnit,c.Edges,c.ManualQuantity,", "CAST(1 AS int) AS WageUnit,CAST(0 AS int) AS Edges,CAST(NULL AS decimal(38,10)) AS ManualQuantity,")
        ' Only cuts whose group is live and whose material line is visible are read. Allocation is
        ' applied to the material line, and rows are ordered by MaterialLineID.
        Dim cuts = Query(con, tx, "SELECT c.GroupID,c.MaterialLineID,c.TechnicianTreeID,c.TechnicianName,c.WageKind,c.WageRate,c.WageQuantity,c.WageCurrency,material.ItemName AS MaterialName,material.Kmia AS ActualArea,g.LengthCm,g.WidthCm,g.PieceCount," & unitColumn & "allocation.SalesBase,allocation.DiscountBase,f.CurrSarf,accrual.Posted FROM dbo.TblMarbleCutWage c JOIN dbo.TblFatora f ON f.FatoraID=c.FatoraID AND f.DocumentType=c.DocumentType JOIN dbo.TblMarbleGroup g ON g.GroupID=c.GroupID AND g.FatoraID=c.FatoraID AND g.DocumentType=c.DocumentType AND g.Del=0 JOIN dbo.TblFatoraHaraka material ON material.IDNumber=c.MaterialLineID AND material.FatoraID=c.FatoraID AND material.DocumentType=c.DocumentType AND ISNULL(material.HideRow,0)<>1 LEFT JOIN dbo.TblMarbleAccrual accrual ON accrual.FatoraID=f.FatoraID AND accrual.DocumentType=f.DocumentType AND accrual.Del=0 " & VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("f", "material", "allocation") & " WHERE c.FatoraID=@invoice AND c.DocumentType=@sheet AND c.Del=0 ORDER BY c.MaterialLineID", "@invoice", invoice, "@sheet", sheet)
        For Each cut As DataRow In cuts.Rows
            Dim rate = N(cut, "CurrSarf")
            If rate <= 0D Then Throw New InvalidOperationException("سعر صرف الفاتورة غير صالح للطباعة.")
            Dim rateKind = CType(CInt(N(cut, "WageKind")), SilaMarbleRateKind), cutUnit = SilaMarbleFactoryService.UnitColumn(cut, "WageUnit"), cutEdges = EdgesColumn(cut, "Edges")
            Dim quantity As Decimal, amount As Decimal, extraQuantity As Decimal
            Dim manualQuantity = If(cut.IsNull("ManualQuantity"), CType(Nothing, Nullable(Of Decimal)), N(cut, "ManualQuantity"))
            ' Posted cuts show their stored quantity and amount; unposted cuts are recomputed from
            ' area, dimensions and the material's net sales.
            If B(cut, "Posted") Then
                quantity = N(cut, "WageQuantity") : amount = N(cut, "WageCurrency")
            Else
                Dim amountSign = If(N(header, "DocumentFormType") = 3D, -1D, 1D)
                amount = CalculateCutAmounts(rateKind, N(cut, "WageRate"), N(cut, "ActualArea"), N(cut, "SalesBase"), N(cut, "DiscountBase"), rate, amountSign, quantity, extraQuantity, cutUnit, cutEdges, manualQuantity, N(cut, "LengthCm"), N(cut, "WidthCm"), N(cut, "PieceCount")).CurrencyAmount
            End If
            ' RowOrder copies the material line's order, so a cut sorts beside its material. If
            ' that line is not in lineOrder, the cut takes its appended position instead.
            Dim outputRow = output.NewRow() : outputRow("Description") = "قص" : outputRow("MaterialName") = T(cut, "MaterialName") : outputRow("Dimensions") = DimensionsText(cut) : outputRow("Edges") = If(cutUnit = SilaMarbleUnit.LinearMeter, VelratoMarbleMath.EdgeCodes(cutEdges), "") : outputRow("WorkerName") = T(cut, "TechnicianName") : outputRow("Quantity") = quantity : outputRow("UnitName") = VelratoMarbleMath.UnitName(cutUnit) : outputRow("IsService") = True : outputRow("IsImplicit") = True : outputRow("WorkerTreeID") = L(cut, "TechnicianTreeID") : outputRow("Category") = "قص" : outputRow("WorkerUnitName") = VelratoMarbleMath.UnitName(cutUnit) : Dim cutOrder As Long : outputRow("RowOrder") = If(lineOrder.TryGetValue(L(cut, "MaterialLineID"), cutOrder), cutOrder, output.Rows.Count + 1)
            ' Edges and the edge mask apply only to cuts measured in LinearMeter.
            outputRow("GroupID") = cut("GroupID") : outputRow("LengthCm") = N(cut, "LengthCm") : outputRow("WidthCm") = N(cut, "WidthCm") : outputRow("PieceCount") = N(cut, "PieceCount") : outputRow("EdgesMask") = If(cutUnit = SilaMarbleUnit.LinearMeter, CInt(cutEdges) And 15, 0)
            ' Percent rates refer to the marble net; other kinds show the currency name per cut
            ' unit.
            If includeWages Then outputRow("WorkerRateText") = VelratoMarbleMath.RateText(rateKind, N(cut, "WageRate")) & If(rateKind = SilaMarbleRateKind.Percent, " من صافي الرخام", " " & If(String.IsNullOrWhiteSpace(Convert.ToString(SysCurrName)), "عملة الأساس", Convert.ToString(SysCurrName)) & " / " & VelratoMarbleMath.UnitName(cutUnit)) : outputRow("WorkerQuantity") = quantity : outputRow("WorkerAmount") = amount
            output.Rows.Add(outputRow)
        Next
    End Sub
    ''' <summary>
    ''' Requests the snapshot with wages and implicit rows but without sale prices. It then builds
    ''' the sheet for one technician, or for all when technicianTreeID is Nothing. The tables are
    ''' copied because the snapshot is disposed on return.
    ''' </summary>
    Public Function ReadInvoiceWagesSheet(ByVal invoice As Long, ByVal sheet As Long, ByVal technicianTreeID As Long?) As VelratoMarbleInvoicePrintSnapshot
        RequireWagePermission()
        Using snapshot = ReadInvoicePrintSnapshot(invoice, sheet, True, False, True)
            Dim output = VelratoMarbleWagesSheet.BuildTable(snapshot.Lines, technicianTreeID)
            Return New VelratoMarbleInvoicePrintSnapshot(output, snapshot.Header.Copy(), snapshot.RecordData.Copy(), snapshot.JournalWitness.Copy())
        End Using
    End Function
End Class
