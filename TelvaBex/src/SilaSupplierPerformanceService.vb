' Builds a per-supplier performance table from purchase orders, their linked receipts, purchase
' and return invoice lines and recorded price variances, then scores and ranks the suppliers. Load
' first checks which schema features exist, then builds a single CTE query whose optional parts
' depend on those features and on the filter. It runs the query and adds Score, Rank and
' InsufficientData columns in memory. Score turns the on-time, returns and variance percentages
' into one weighted figure, and EmptyResult supplies the same column names when the schema is not
' ready.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>
''' Query inputs: a null date leaves that side unbounded, and a zero SupplierTreeID, ItemID or
''' BranchID leaves that filter off, because Load only tests these with HasValue or &gt; 0.
''' </summary>
Public NotInheritable Class SilaSupplierPerformanceFilter
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property SupplierTreeID As Long
    Public Property ItemID As Long
    Public Property BranchID As Long
    Public Property UserNo As Long
    Public Property SheetCondition As String = String.Empty
    Public Property Today As Date = Date.Today
End Class

Public NotInheritable Class SilaSupplierPerformanceService

    ''' <summary>
    ''' Suppliers with fewer evaluated orders than this get InsufficientData = True, a null Score
    ''' and a null Rank.
    ''' </summary>
    Public Const MinimumDueOrders As Integer = 3
    Public Const InsufficientDataCaption As String = "بيانات غير كافية"

    ''' <summary>
    ''' The three weights add up to 100, but Score divides by only the weights it applied, so a
    ''' supplier with no purchases is scored on on-time delivery alone.
    ''' </summary>
    Public Const OnTimeWeight As Decimal = 50D
    Public Const ReturnsWeight As Decimal = 30D
    Public Const VarianceWeight As Decimal = 20D

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Convenience overload that opens its own connection and disposes of it once the table is
    ''' built.
    ''' </summary>
    Public Shared Function Load(connectionString As String,
                                filter As SilaSupplierPerformanceFilter) As DataTable
        ' A null filter means no dates, no ids, user 0 and today's date.
        If filter Is Nothing Then filter = New SilaSupplierPerformanceFilter()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return Load(connection, connectionString, filter)
        End Using
    End Function

    Public Shared Function Load(connection As SqlConnection,
                                connectionString As String,
                                filter As SilaSupplierPerformanceFilter) As DataTable
        SilaOrderWorkflowSql.RequireOpen(connection, Nothing)
        Dim schema = VelratoPurchaseAnalysisService.Schema(connection, connectionString)
        ' Without order states and expected dates, on-time evaluation is impossible, so the caller
        ' gets an empty table with the usual columns instead.
        If Not (schema.Ready AndAlso schema.OrderState AndAlso schema.LineExpected) Then Return EmptyResult()

        Dim booksUser As String = VelratoPurchaseAnalysisService.UserBooksSql(filter.UserNo)
        Dim sheetSql As String = VelratoPurchaseAnalysisService.SheetConditionSql(filter.SheetCondition)
        ' The upper bound is exclusive, and @to is sent as ToDate plus one day, so ToDate 10th
        ' becomes DocumentDate < 11th and the whole 10th is included.
        Dim headerSql As String = If(filter.FromDate.HasValue, " AND f.DocumentDate>=@from", "") &
                                   If(filter.ToDate.HasValue, " AND f.DocumentDate<@to", "")
        ' The branch filter is silently ignored when the header table has no branch column.
        Dim extraSql As String = If(filter.SupplierTreeID > 0, " AND f.TreeID=@supplier", "") &
                                 If(filter.BranchID > 0 AndAlso schema.HeaderBranch, " AND ISNULL(f.BranchID,0)=@branch", "")
        ' Decides whether the rec CTE reads real document links or an empty stub.
        Dim receiptsTracked As Boolean = SilaDocumentLinkService.SchemaReady(connection, Nothing)
        Dim priceSql As String = VelratoPurchaseAnalysisService.PriceSql("h")

        Dim sql As New StringBuilder()
        ' obooks holds the order books (sheet type 18), and pbooks holds the books of types 2 and
        ' 4, which pagg counts as purchases and returns respectively.
        sql.Append("WITH obooks AS (SELECT SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=18").Append(booksUser).Append(sheetSql).Append("), ")
        sql.Append("pbooks AS (SELECT SheetID,CONVERT(int,DocumentType) AS BookType FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType IN (2,4)").Append(booksUser).Append(sheetSql).Append("), ")
        ' ord keeps undeleted orders in state 1 or 2 that have a supplier; when the header has no
        ' ExpectedDate, the earliest line ExpectedDate is used.
        sql.Append("ord AS (SELECT f.DocumentType,f.FatoraID,ISNULL(f.TreeID,0) AS TreeID,CONVERT(int,ISNULL(f.OrderState,0)) AS OrderState,CONVERT(int,ISNULL(f.FulfilState,0)) AS FulfilState,")
        sql.Append("COALESCE(f.ExpectedDate,(SELECT MIN(x.ExpectedDate) FROM dbo.TblFatoraHaraka x WHERE x.DocumentType=f.DocumentType AND x.FatoraID=f.FatoraID)) AS Expected ")
        sql.Append("FROM dbo.TblFatora f JOIN obooks ob ON ob.SheetID=f.DocumentType WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.OrderState,0) IN (1,2) AND ISNULL(f.TreeID,0)<>0").Append(headerSql).Append(extraSql).Append("), ")
        If receiptsTracked Then
            ' For each order, this takes the latest receipt date and the number of distinct linked
            ' target documents (sheet type 16, link kind 1, not deleted or waiting), using a
            ' "type:id" string as the distinct key.
            sql.Append("rec AS (SELECT k.SourceDocType,k.SourceFatoraID,MAX(t.DocumentDate) AS LastReceipt,")
            sql.Append("COUNT(DISTINCT CONVERT(varchar(20),k.TargetDocType)+':'+CONVERT(varchar(20),k.TargetFatoraID)) AS Receipts ")
            sql.Append("FROM dbo.TblDocumentLink k JOIN ord o ON o.DocumentType=k.SourceDocType AND o.FatoraID=k.SourceFatoraID ")
            sql.Append("JOIN dbo.TblFatora t ON t.DocumentType=k.TargetDocType AND t.FatoraID=k.TargetFatoraID AND ISNULL(t.Del,0)<>1 AND ISNULL(t.DocumentWait,0)<>1 ")
            sql.Append("JOIN dbo.TblSheet ts ON ts.SheetID=t.DocumentType AND ts.DocumentType=16 WHERE k.Del=0 AND k.LinkKind=1 GROUP BY k.SourceDocType,k.SourceFatoraID), ")
        Else
            ' The stub has the same columns but no rows, so the LEFT JOIN gives null receipts: no
            ' order counts as on time, and receipts add nothing to Received or Partial.
            sql.Append("rec AS (SELECT CONVERT(bigint,NULL) AS SourceDocType,CONVERT(bigint,NULL) AS SourceFatoraID,CONVERT(date,NULL) AS LastReceipt,0 AS Receipts WHERE 1=0), ")
        End If
        sql.Append("oe AS (SELECT o.TreeID,")
        ' An order is evaluated only if it has an expected date and is either fully fulfilled (2)
        ' or already past due; for example, expected yesterday and unfulfilled counts as evaluated
        ' but not on time.
        sql.Append("CASE WHEN o.Expected IS NULL THEN 0 WHEN o.FulfilState=2 OR o.Expected<@today THEN 1 ELSE 0 END AS Evaluated,")
        ' A null LastReceipt makes the comparison unknown, so a fulfilled order with no tracked
        ' receipt is not on time.
        sql.Append("CASE WHEN o.Expected IS NOT NULL AND o.FulfilState=2 AND r.LastReceipt<=o.Expected THEN 1 ELSE 0 END AS OnTime,")
        ' A late fulfilled order counts days from expected to last receipt (expected 1st, received
        ' 4th gives 3). An open overdue order in state 1 counts days up to @today, and every other
        ' case stays null.
        sql.Append("CASE WHEN o.Expected IS NULL THEN NULL WHEN o.FulfilState=2 AND r.LastReceipt>o.Expected THEN DATEDIFF(day,o.Expected,r.LastReceipt) ")
        sql.Append("WHEN o.FulfilState<>2 AND o.OrderState=1 AND o.Expected<@today THEN DATEDIFF(day,o.Expected,@today) END AS DelayDays,")
        ' Received means any receipt or any fulfilment. Partial means more than one receipt or
        ' fulfilment state 1, and PartialPercent is taken over received orders.
        sql.Append("CASE WHEN ISNULL(r.Receipts,0)>0 OR o.FulfilState>0 THEN 1 ELSE 0 END AS Received,")
        sql.Append("CASE WHEN ISNULL(r.Receipts,0)>1 OR o.FulfilState=1 THEN 1 ELSE 0 END AS Partial ")
        sql.Append("FROM ord o LEFT JOIN rec r ON r.SourceDocType=o.DocumentType AND r.SourceFatoraID=o.FatoraID), ")
        sql.Append("oagg AS (SELECT TreeID,COUNT(*) AS Orders,SUM(Evaluated) AS Evaluated,SUM(OnTime) AS OnTime,")
        ' Only positive delays enter the average, so on-time and open non-overdue orders do not
        ' pull it toward zero.
        sql.Append("AVG(CASE WHEN DelayDays>0 THEN CONVERT(decimal(18,2),DelayDays) END) AS AvgDelay,SUM(Received) AS Received,SUM(Partial) AS Partial FROM oe GROUP BY TreeID), ")
        ' pl holds invoice and return lines in base quantity with their price from the shared
        ' helpers. It skips deleted or waiting documents, lines without an item, IsEntajRow lines
        ' and documents without a supplier, and uses the same date, supplier and branch filters as
        ' the orders.
        sql.Append("pl AS (SELECT ISNULL(f.TreeID,0) AS TreeID,b.BookType,h.IDNumber,").Append(SilaOrderFulfilmentService.BaseQtySql("h")).Append(" AS Qty,").Append(priceSql).Append(" AS Price ")
        sql.Append("FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.DocumentType=h.DocumentType AND f.FatoraID=h.FatoraID JOIN pbooks b ON b.SheetID=f.DocumentType ")
        sql.Append("WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 AND ISNULL(f.TreeID,0)<>0").Append(headerSql).Append(extraSql).Append("), ")
        sql.Append("pagg AS (SELECT TreeID,SUM(CASE WHEN BookType=2 THEN Qty*Price ELSE 0 END) AS Purchases,SUM(CASE WHEN BookType=4 THEN Qty*Price ELSE 0 END) AS Returns,")
        sql.Append("SUM(CASE WHEN BookType=2 THEN 1 ELSE 0 END) AS InvoiceLines FROM pl GROUP BY TreeID), ")
        If schema.Variance Then
            ' Variances attach only to purchase-book lines. VarianceValue weights kind-1
            ' differences by line quantity, and PriceLines counts distinct invoice lines that have
            ' a kind-1 variance.
            sql.Append("vagg AS (SELECT p.TreeID,COUNT(*) AS Variances,SUM(CASE WHEN v.WithinTolerance=0 THEN 1 ELSE 0 END) AS OutOfTolerance,")
            sql.Append("SUM(CASE WHEN v.VarianceKind=1 THEN v.Difference*p.Qty ELSE 0 END) AS VarianceValue,COUNT(DISTINCT CASE WHEN v.VarianceKind=1 THEN v.InvoiceLineID END) AS PriceLines ")
            sql.Append("FROM dbo.TblPurchaseVariance v JOIN pl p ON p.IDNumber=v.InvoiceLineID AND p.BookType=2 WHERE v.Del=0 GROUP BY p.TreeID), ")
        Else
            ' An empty stub with matching columns, so the outer LEFT JOIN yields zeros through
            ' ISNULL.
            sql.Append("vagg AS (SELECT CONVERT(bigint,0) AS TreeID,0 AS Variances,0 AS OutOfTolerance,CONVERT(decimal(21,6),0) AS VarianceValue,0 AS PriceLines WHERE 1=0), ")
        End If
        ' A supplier appears if it has orders or purchase/return lines, and UNION removes the
        ' duplicates.
        sql.Append("keys AS (SELECT TreeID FROM oagg UNION SELECT TreeID FROM pagg) ")
        sql.Append("SELECT k.TreeID,ISNULL(t.TreeName,N'') AS SupplierName,ISNULL(o.Orders,0) AS Orders,ISNULL(o.Evaluated,0) AS Evaluated,ISNULL(o.OnTime,0) AS OnTime,")
        ' Each percentage is null when its denominator is zero; for example, 3 on time out of 4
        ' evaluated gives 75.00.
        sql.Append("CONVERT(decimal(9,2),CASE WHEN o.Evaluated>0 THEN o.OnTime*100.0/o.Evaluated END) AS OnTimePercent,CONVERT(decimal(9,1),o.AvgDelay) AS AvgDelayDays,")
        sql.Append("CONVERT(decimal(9,2),CASE WHEN o.Received>0 THEN o.Partial*100.0/o.Received END) AS PartialPercent,")
        sql.Append("CONVERT(decimal(18,3),ISNULL(p.Purchases,0)) AS PurchaseValue,CONVERT(decimal(18,3),ISNULL(p.Returns,0)) AS ReturnsValue,")
        sql.Append("CONVERT(decimal(9,2),CASE WHEN p.Purchases>0 THEN p.Returns*100.0/p.Purchases END) AS ReturnsPercent,")
        sql.Append("ISNULL(v.Variances,0) AS Variances,ISNULL(v.OutOfTolerance,0) AS OutOfTolerance,CONVERT(decimal(18,3),ISNULL(v.VarianceValue,0)) AS VarianceValue,")
        ' The share of purchase invoice lines that carry a price variance.
        sql.Append("CONVERT(decimal(9,2),CASE WHEN p.InvoiceLines>0 THEN ISNULL(v.PriceLines,0)*100.0/p.InvoiceLines END) AS VariancePercent,")
        ' ItemID only feeds LastPrices and does not narrow the supplier rows. The subquery
        ' concatenates up to five of the supplier's newest purchase prices for the item, and STUFF
        ' strips the first three characters, which are the leading separator.
        If filter.ItemID > 0 Then
            sql.Append("ISNULL(STUFF((SELECT TOP(5) N' ، '+CONVERT(nvarchar(40),CONVERT(decimal(18,3),").Append(priceSql).Append(")) FROM dbo.TblFatoraHaraka h ")
            sql.Append("JOIN dbo.TblFatora f ON f.DocumentType=h.DocumentType AND f.FatoraID=h.FatoraID JOIN pbooks s ON s.SheetID=f.DocumentType AND s.BookType=2 ")
            sql.Append("WHERE f.TreeID=k.TreeID AND h.ItemID=@item AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(h.IsEntajRow,0)=0 ")
            sql.Append("ORDER BY f.DocumentDate DESC,h.IDNumber DESC FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,3,N''),N'') AS LastPrices ")
        Else
            sql.Append("CONVERT(nvarchar(max),N'') AS LastPrices ")
        End If
        sql.Append("FROM keys k LEFT JOIN dbo.TblTree t ON t.TreeID=k.TreeID LEFT JOIN oagg o ON o.TreeID=k.TreeID LEFT JOIN pagg p ON p.TreeID=k.TreeID LEFT JOIN vagg v ON v.TreeID=k.TreeID")

        ' Every parameter is always sent; the date parameters may be DBNull, but their clauses are
        ' absent from the SQL in that case.
        Dim table As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, sql.ToString(),
            "@from", If(filter.FromDate.HasValue, DirectCast(filter.FromDate.Value.Date, Object), DirectCast(DBNull.Value, Object)),
            "@to", If(filter.ToDate.HasValue, DirectCast(filter.ToDate.Value.Date.AddDays(1D), Object), DirectCast(DBNull.Value, Object)),
            "@today", filter.Today.Date, "@user", filter.UserNo, "@supplier", filter.SupplierTreeID,
            "@item", filter.ItemID, "@branch", filter.BranchID)
        table.TableName = "SupplierPerformance"
        table.Columns.Add("Score", GetType(Decimal))
        table.Columns.Add("Rank", GetType(Integer))
        table.Columns.Add("InsufficientData", GetType(Boolean))
        For Each row As DataRow In table.Rows
            ' Evaluated counts only due or fulfilled orders, so a supplier with many future orders
            ' can still be marked insufficient.
            Dim insufficient As Boolean = SilaOrderWorkflowSql.ToInt(row("Evaluated")) < MinimumDueOrders
            row("InsufficientData") = insufficient
            row("Score") = If(insufficient, DirectCast(DBNull.Value, Object), DirectCast(Score(row), Object))
        Next
        ' Sufficient rows come first, then higher Score, then higher PurchaseValue as the
        ' tie-break.
        Dim rows As List(Of DataRow) = table.Rows.Cast(Of DataRow)().
            OrderBy(Function(row) If(CBool(row("InsufficientData")), 1, 0)).
            ThenByDescending(Function(row) If(IsDBNull(row("Score")), -1D, CDec(row("Score")))).
            ThenByDescending(Function(row) CDec(row("PurchaseValue"))).
            ToList()
        ' Ranks run 1, 2, 3... over sufficient rows in sorted order, so equal scores still get
        ' different ranks.
        Dim rank As Integer = 0
        For Each row As DataRow In rows
            If CBool(row("InsufficientData")) Then
                row("Rank") = DBNull.Value
            Else
                rank += 1
                row("Rank") = rank
            End If
        Next
        ' Clone copies only the columns, and importing the sorted rows makes the returned table's
        ' row order follow the ranking.
        Dim ordered As DataTable = table.Clone()
        For Each row As DataRow In rows
            ordered.ImportRow(row)
        Next
        Return ordered
    End Function

    ''' <summary>
    ''' A weighted average of clamped percentages. For example, on time 80, returns 5 and variance
    ''' 10 give (50·80 + 30·95 + 20·90)/100 = 86.5. With no purchases, the result is just 80, and
    ''' with neither component it is 0.
    ''' </summary>
    Public Shared Function Score(row As DataRow) As Decimal
        Dim weightedSum As Decimal = 0D
        Dim totalWeight As Decimal = 0D
        If Not IsDBNull(row("OnTimePercent")) Then
            weightedSum += OnTimeWeight * Clamp(SilaOrderWorkflowSql.ToDec(row("OnTimePercent")))
            totalWeight += OnTimeWeight
        End If
        If SilaOrderWorkflowSql.ToDec(row("PurchaseValue")) > 0D Then
            ' A null returns or variance percentage counts as 0, which means a full component
            ' score.
            Dim returnsPercent As Decimal = If(IsDBNull(row("ReturnsPercent")), 0D, SilaOrderWorkflowSql.ToDec(row("ReturnsPercent")))
            weightedSum += ReturnsWeight * (100D - Clamp(returnsPercent))
            totalWeight += ReturnsWeight
            Dim variancePercent As Decimal = If(IsDBNull(row("VariancePercent")), 0D, SilaOrderWorkflowSql.ToDec(row("VariancePercent")))
            weightedSum += VarianceWeight * (100D - Clamp(variancePercent))
            totalWeight += VarianceWeight
        End If
        If totalWeight = 0D Then Return 0D
        ' Rounded to one decimal, with halves going away from zero.
        Return Math.Round(weightedSum / totalWeight, 1, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Keeps each percentage within 0..100; for example, returns worth more than purchases
    ''' contribute 0 rather than a negative amount.
    ''' </summary>
    Private Shared Function Clamp(value As Decimal) As Decimal
        Return Math.Max(0D, Math.Min(100D, value))
    End Function

    Public Shared Function EmptyResult() As DataTable
        ' Built with an invariant locale and the same column names and order as the query result
        ' plus the three computed columns.
        Dim table As New DataTable("SupplierPerformance") With {.Locale = CultureInfo.InvariantCulture}
        table.Columns.Add("TreeID", GetType(Long))
        table.Columns.Add("SupplierName", GetType(String))
        For Each name As String In New String() {"Orders", "Evaluated", "OnTime"}
            table.Columns.Add(name, GetType(Integer))
        Next
        For Each name As String In New String() {"OnTimePercent", "AvgDelayDays", "PartialPercent",
            "PurchaseValue", "ReturnsValue", "ReturnsPercent"}
            table.Columns.Add(name, GetType(Decimal))
        Next
        table.Columns.Add("Variances", GetType(Integer))
        table.Columns.Add("OutOfTolerance", GetType(Integer))
        table.Columns.Add("VarianceValue", GetType(Decimal))
        table.Columns.Add("VariancePercent", GetType(Decimal))
        table.Columns.Add("LastPrices", GetType(String))
        table.Columns.Add("Score", GetType(Decimal))
        table.Columns.Add("Rank", GetType(Integer))
        table.Columns.Add("InsufficientData", GetType(Boolean))
        Return table
    End Function

End Class

''' <summary>
''' A plain holder for a supplier's price for an item in one unit and currency, with a minimum
''' quantity, optional validity dates and a note; it holds no logic.
''' </summary>
Public NotInheritable Class SilaSupplierPriceEntry
    Public Property ID As Long
    Public Property SupplierTreeID As Long
    Public Property ItemID As Long
    Public Property UnitID As Long
    Public Property Price As Decimal
    Public Property CurrID As Long
    Public Property MinQty As Decimal
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property Note As String = String.Empty
End Class
