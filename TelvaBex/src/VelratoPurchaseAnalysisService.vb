''' <summary>
''' Builds a purchase-analysis table grouped by one chosen dimension (item, category, month, branch,
''' cost centre, project, or by default the header TreeID) from invoice lines, with quantities,
''' values, returns, expenses, invoice and order counts, and price variances. Schema probes once per
''' connection string which tables and optional columns exist and caches the flags. The SQL-fragment
''' helpers read those flags, so queries only reference columns that are present. Analyze chains
''' common table expressions through lines, price history, per-line calculations, grouping and order
''' counts, then merges grouped purchases with orders by dimension key. EmptyResult and
''' ResultColumns give the same column names and order as Analyze's final SELECT.
''' </summary>
Public NotInheritable Class VelratoPurchaseAnalysisService

    ''' <summary>
    ''' One Boolean per column of SchemaSql, filled by Schema in the same order; a flag left False
    ''' makes the fragment builders emit a constant or skip a filter instead of touching a missing
    ''' object.
    ''' </summary>
    Friend NotInheritable Class AnalysisSchema

        Public Property Ready As Boolean
        Public Property HeaderBranch As Boolean
        Public Property HeaderProject As Boolean
        Public Property LineProject As Boolean
        Public Property LineExpense As Boolean
        Public Property Category As Boolean
        Public Property Branches As Boolean
        Public Property Projects As Boolean
        Public Property Variance As Boolean
        Public Property OrderState As Boolean
        Public Property LineExpected As Boolean

    End Class
    ''' <summary>
    ''' Same names and order as the final SELECT in Analyze and the columns built by EmptyResult, so
    ''' callers can rely on one layout whichever path produced the table.
    ''' </summary>
    Public Shared ReadOnly ResultColumns() As String = {"DimKey", "DimName", "Qty", "Value", "AvgPrice", "ReturnsValue", "Expenses", "ActualCost", "InvoiceCount", "OrderCount", "VsLastValue", "VsLastPercent", "VsOrderValue", "VsOrderPercent", "VsCostValue", "VsCostPercent", "ValueShare"}

    ''' <summary>
    ''' Single-row probe using OBJECT_ID and COL_LENGTH. Ready needs all three core tables; Category
    ''' needs both the item column and the category table; LineExpected needs ExpectedDate on both
    ''' header and line tables.
    ''' </summary>
    Private Const SchemaSql As String =
        "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatora',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFatoraHaraka',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblSheet',N'U') IS NOT NULL THEN 1 ELSE 0 END AS Ready," &
        "CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'BranchID') IS NULL THEN 0 ELSE 1 END AS HeaderBranch," &
        "CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'ProjectID') IS NULL THEN 0 ELSE 1 END AS HeaderProject," &
        "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'ProjectID') IS NULL THEN 0 ELSE 1 END AS LineProject," &
        "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'ExpenseAllocated') IS NULL THEN 0 ELSE 1 END AS LineExpense," &
        "CASE WHEN COL_LENGTH(N'dbo.TblItem',N'ItemCategoryID') IS NULL OR OBJECT_ID(N'dbo.TblItemCategory',N'U') IS NULL THEN 0 ELSE 1 END AS Category," &
        "CASE WHEN OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL THEN 0 ELSE 1 END AS Branches," &
        "CASE WHEN OBJECT_ID(N'dbo.TblProject',N'U') IS NULL THEN 0 ELSE 1 END AS Projects," &
        "CASE WHEN OBJECT_ID(N'dbo.TblPurchaseVariance',N'U') IS NULL THEN 0 ELSE 1 END AS Variance," &
        "CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'OrderState') IS NULL THEN 0 ELSE 1 END AS OrderState," &
        "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'ExpectedDate') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'ExpectedDate') IS NULL THEN 0 ELSE 1 END AS LineExpected"

    ''' <summary>
    ''' Guards SchemaCache only; the probe query itself runs outside the lock.
    ''' </summary>
    Private Shared ReadOnly SchemaGate As New Object
    ''' <summary>
    ''' Keyed by the connection string with ordinal comparison, so strings differing only in case or
    ''' spacing are probed and cached separately; a Nothing string is stored under the empty key.
    ''' </summary>
    Private Shared ReadOnly SchemaCache As New Dictionary(Of String, AnalysisSchema)(StringComparer.Ordinal)

    ''' <summary>
    ''' No instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a fixed Arabic caption per dimension; any value not matched falls to the Else
    ''' caption, which pairs with the Else branches of DimensionKeySql and DimensionNameSql that
    ''' group by f.TreeID.
    ''' </summary>
    Public Shared Function DimensionCaption(ByVal dimension As VelratoPurchaseAnalysisDimension) As String
        Select Case dimension
            Case VelratoPurchaseAnalysisDimension.Item : Return "الصنف"
            Case VelratoPurchaseAnalysisDimension.Category : Return "الفئة"
            Case VelratoPurchaseAnalysisDimension.Month : Return "الشهر"
            Case VelratoPurchaseAnalysisDimension.Branch : Return "الفرع"
            Case VelratoPurchaseAnalysisDimension.CostCenter : Return "مركز التكلفة"
            Case VelratoPurchaseAnalysisDimension.Project : Return "المشروع"
            Case Else : Return "المورد"
        End Select
    End Function

    ''' <summary>
    ''' Returns cached flags when usable, otherwise runs SchemaSql on the caller's open connection
    ''' and stores the new result, replacing any earlier entry for the key.
    ''' </summary>
    Friend Shared Function Schema(ByVal connection As Data.SqlClient.SqlConnection, ByVal connectionString As String) As AnalysisSchema
        Dim key As String = If(connectionString, String.Empty)
        SyncLock SchemaGate
            Dim cached As AnalysisSchema = Nothing
            ' A cached entry is reused only when both Ready and Variance are True, so a database
            ' lacking the core tables or TblPurchaseVariance is probed again on each call and
            ' picks up those objects once they exist.
            If SchemaCache.TryGetValue(key, cached) AndAlso cached.Ready AndAlso cached.Variance Then Return cached
        End SyncLock
        Dim shape As New AnalysisSchema
        Using command As Data.SqlClient.SqlCommand = SilaOrderWorkflowSql.NewCommand(connection, Nothing, SchemaSql)
            Using reader As Data.SqlClient.SqlDataReader = command.ExecuteReader
                ' If the probe returns no row every flag stays False, and Analyze then returns
                ' EmptyResult.
                If reader.Read Then
                    shape.Ready = Convert.ToInt32(reader("Ready"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.HeaderBranch = Convert.ToInt32(reader("HeaderBranch"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.HeaderProject = Convert.ToInt32(reader("HeaderProject"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.LineProject = Convert.ToInt32(reader("LineProject"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.LineExpense = Convert.ToInt32(reader("LineExpense"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.Category = Convert.ToInt32(reader("Category"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.Branches = Convert.ToInt32(reader("Branches"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.Projects = Convert.ToInt32(reader("Projects"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.Variance = Convert.ToInt32(reader("Variance"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.OrderState = Convert.ToInt32(reader("OrderState"), Globalization.CultureInfo.InvariantCulture) = 1
                    shape.LineExpected = Convert.ToInt32(reader("LineExpected"), Globalization.CultureInfo.InvariantCulture) = 1
                End If
            End Using
        End Using
        ' Because the probe ran unlocked, concurrent callers may each probe; whichever stores last
        ' wins, and the flags are identical for the same database.
        SyncLock SchemaGate
            SchemaCache(key) = shape
        End SyncLock
        Return shape
    End Function

    ''' <summary>
    ''' Drops every cached entry, so the next Schema call for any connection string re-probes the
    ''' database.
    ''' </summary>
    Public Shared Sub InvalidateSchema()
        SyncLock SchemaGate
            SchemaCache.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Unit price as line amount over line quantity, with a zero or NULL quantity treated as 1.
    ''' Example: Sar 120 and UnitKmia 4 give 30; Sar 120 and UnitKmia 0 give 120.
    ''' </summary>
    Friend Shared Function PriceSql(ByVal lineAlias As String) As String
        Return "CONVERT(decimal(21,6),ISNULL(" & lineAlias & ".Sar,0)/ISNULL(NULLIF(" & lineAlias & ".UnitKmia,0),1))"
    End Function

    Friend Shared Function UserBooksSql(ByVal userNo As Long) As String
        If userNo = 0 Then Return String.Empty
        Return " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))"
    End Function

    ''' <summary>
    ''' Appends the caller's condition verbatim after one space, so the text must carry its own
    ''' leading connector such as AND; blank input adds nothing.
    ''' </summary>
    Friend Shared Function SheetConditionSql(ByVal condition As String) As String
        If String.IsNullOrWhiteSpace(condition) Then Return String.Empty
        Return " " & condition.Trim
    End Function

    ''' <summary>
    ''' Every key is cast to nvarchar(40) so keys from grp and ord can be unioned and joined.
    ''' Missing ids become '0', which DimensionNameSql turns into its fallback caption; when an
    ''' optional column is absent the constant N'0' puts all rows in one group.
    ''' </summary>
    Private Shared Function DimensionKeySql(ByVal dimension As VelratoPurchaseAnalysisDimension, ByVal shape As AnalysisSchema) As String
        Select Case dimension
            Case VelratoPurchaseAnalysisDimension.Item : Return "CONVERT(nvarchar(40),h.ItemID)"
            Case VelratoPurchaseAnalysisDimension.Category : Return If(shape.Category, "CONVERT(nvarchar(40),ISNULL(i.ItemCategoryID,0))", "N'0'")
            ' Style 120 truncated to seven characters yields a year-month key such as 2023-07
            ' (zero-padded month), which also sorts chronologically as text.
            Case VelratoPurchaseAnalysisDimension.Month : Return "CONVERT(nvarchar(40),CONVERT(char(7),f.DocumentDate,120))"
            Case VelratoPurchaseAnalysisDimension.Branch : Return If(shape.HeaderBranch, "CONVERT(nvarchar(40),ISNULL(f.BranchID,0))", "N'0'")
            ' The line's cost centre wins over the header's, with zero counting as unset. Example:
            ' h.TreeCostID 0 and f.TreeCostID 7 give key '7'; both 0 or NULL give '0'.
            Case VelratoPurchaseAnalysisDimension.CostCenter : Return "CONVERT(nvarchar(40),COALESCE(NULLIF(h.TreeCostID,0),NULLIF(f.TreeCostID,0),0))"
            Case VelratoPurchaseAnalysisDimension.Project : Return "CONVERT(nvarchar(40)," & ProjectSql(shape) & ")"
            Case Else : Return "CONVERT(nvarchar(40),ISNULL(f.TreeID,0))"
        End Select
    End Function

    ''' <summary>
    ''' The line project is used only when the header column also exists; with only the line column
    ''' present the expression is the literal 0. LineFilters reuses this so project filtering and
    ''' grouping agree.
    ''' </summary>
    Private Shared Function ProjectSql(ByVal shape As AnalysisSchema) As String
        If shape.LineProject AndAlso shape.HeaderProject Then Return "COALESCE(NULLIF(h.ProjectID,0),NULLIF(f.ProjectID,0),0)"
        If shape.HeaderProject Then Return "ISNULL(f.ProjectID,0)"
        Return "0"
    End Function

    ''' <summary>
    ''' Names are looked up after grouping, against g.DimKey in the final SELECT; the
    ''' DimKey&lt;&gt;N'0' checks make the '0' group always show the fallback caption rather than a
    ''' row whose id is 0.
    ''' </summary>
    Private Shared Function DimensionNameSql(ByVal dimension As VelratoPurchaseAnalysisDimension, ByVal shape As AnalysisSchema) As String
        Select Case dimension
            Case VelratoPurchaseAnalysisDimension.Item : Return "ISNULL((SELECT TOP(1) x.ItemName FROM dbo.TblItem x WHERE x.ItemID=TRY_CONVERT(bigint,g.DimKey)),N'')"
            Case VelratoPurchaseAnalysisDimension.Category : Return If(shape.Category, "ISNULL((SELECT TOP(1) x.CategoryName FROM dbo.TblItemCategory x WHERE x.CategoryID=TRY_CONVERT(bigint,g.DimKey) AND g.DimKey<>N'0'),N'بدون فئة')", "N'بدون فئة'")
            ' The month key is already readable, so it is its own name.
            Case VelratoPurchaseAnalysisDimension.Month : Return "g.DimKey"
            Case VelratoPurchaseAnalysisDimension.Branch : Return If(shape.Branches, "ISNULL((SELECT TOP(1) x.BranchName FROM dbo.TblBranch x WHERE x.BranchID=TRY_CONVERT(bigint,g.DimKey) AND g.DimKey<>N'0'),N'بدون فرع')", "N'بدون فرع'")
            Case VelratoPurchaseAnalysisDimension.CostCenter : Return "ISNULL((SELECT TOP(1) x.TreeCostName FROM dbo.TblTreeCost x WHERE x.TreeCostID=TRY_CONVERT(bigint,g.DimKey) AND g.DimKey<>N'0'),N'بدون مركز تكلفة')"
            Case VelratoPurchaseAnalysisDimension.Project : Return If(shape.Projects, "ISNULL((SELECT TOP(1) x.ProjectName FROM dbo.TblProject x WHERE x.ProjectID=TRY_CONVERT(bigint,g.DimKey) AND g.DimKey<>N'0'),N'بدون مشروع')", "N'بدون مشروع'")
            Case Else : Return "ISNULL((SELECT TOP(1) x.TreeName FROM dbo.TblTree x WHERE x.TreeID=TRY_CONVERT(bigint,g.DimKey) AND g.DimKey<>N'0'),N'بدون مورد')"
        End Select
    End Function

    ''' <summary>
    ''' Base conditions exclude deleted headers, lines with no item and rows flagged IsEntajRow. The
    ''' result is shared by the lines and ord CTEs, so purchases and order counts are filtered
    ''' alike; category, branch and project filters are dropped silently when the schema lacks their
    ''' columns.
    ''' </summary>
    Private Shared Function LineFilters(ByVal filter As VelratoPurchaseAnalysisFilter, ByVal shape As AnalysisSchema) As String
        Dim sql As New Text.StringBuilder()
        sql.Append(" AND ISNULL(f.Del,0)<>1 AND ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0")
        If filter.SupplierTreeID > 0 Then sql.Append(" AND f.TreeID=@supplier")
        If filter.ItemID > 0 Then sql.Append(" AND h.ItemID=@item")
        ' References alias i, which itemJoin supplies in both CTEs that use these filters.
        If filter.CategoryID > 0 AndAlso shape.Category Then sql.Append(" AND i.ItemCategoryID=@category")
        If filter.BranchID > 0 AndAlso shape.HeaderBranch Then sql.Append(" AND ISNULL(f.BranchID,0)=@branch")
        If filter.ProjectID > 0 AndAlso shape.HeaderProject Then sql.Append(" AND " & ProjectSql(shape) & "=@project")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Opens its own connection for the call and substitutes a default filter when none is given.
    ''' </summary>
    Public Shared Function Analyze(ByVal connectionString As String, ByVal filter As VelratoPurchaseAnalysisFilter) As DataTable
        If filter Is Nothing Then filter = New VelratoPurchaseAnalysisFilter()
        Using connection As New Data.SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return Analyze(connection, connectionString, filter)
        End Using
    End Function

    ''' <summary>
    ''' Requires an open connection and a non-null filter; the connection string only keys the
    ''' schema cache.
    ''' </summary>
    Public Shared Function Analyze(ByVal connection As Data.SqlClient.SqlConnection, ByVal connectionString As String, ByVal filter As VelratoPurchaseAnalysisFilter) As DataTable
        SilaOrderWorkflowSql.RequireOpen(connection, Nothing)
        Dim shape As AnalysisSchema = Schema(connection, connectionString)
        ' Without the core tables the caller gets the same columns with no rows instead of a SQL
        ' error.
        If Not shape.Ready Then Return EmptyResult()
        Dim dimensionKey As String = DimensionKeySql(filter.Dimension, shape)
        Dim filters As String = LineFilters(filter, shape)
        ' ToDate is bound as the following day's midnight and compared with <, so the whole ToDate
        ' day is included whatever its time part.
        Dim dateFilterSql As String = If(filter.FromDate.HasValue, " AND f.DocumentDate>=@from", "") & If(filter.ToDate.HasValue, " AND f.DocumentDate<@to", "")
        ' Book type 4 is included only when IncludeReturns is set; BookType carries through to
        ' calc, where type 4 lines are negated.
        Dim booksSql As String = "SELECT SheetID,CONVERT(int,DocumentType) AS BookType FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType IN (" & If(filter.IncludeReturns, "2,4", "2") & ")" & UserBooksSql(filter.UserNo) & SheetConditionSql(filter.SheetCondition)
        ' Order books (type 18) feed only the ord CTE, under the same user and sheet restrictions
        ' as purchase books.
        Dim orderBooksSql As String = "SELECT SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=18" & UserBooksSql(filter.UserNo) & SheetConditionSql(filter.SheetCondition)
        Dim expenseSql As String = If(shape.LineExpense, "CONVERT(decimal(21,6),ISNULL(h.ExpenseAllocated,0))", "CONVERT(decimal(21,6),0)")
        Dim itemJoin As String = " LEFT JOIN dbo.TblItem i ON i.ItemID=h.ItemID"
        ' When the variance table is missing, a one-row derived table joined on 1=0 still supplies
        ' pv columns, all NULL, so calc's text stays the same and every VsOrder is NULL. Otherwise
        ' only non-deleted kind-1 rows are summed per invoice line and matched to type-2 lines.
        Dim varianceJoin As String = If(shape.Variance,
            "LEFT JOIN (SELECT InvoiceLineID,SUM(Difference) AS Diff,MAX(OrderedPrice) AS OrderedPrice FROM dbo.TblPurchaseVariance WHERE Del=0 AND VarianceKind=1 GROUP BY InvoiceLineID) pv ON pv.InvoiceLineID=l.IDNumber AND l.BookType=2 ",
            "LEFT JOIN (SELECT CONVERT(bigint,NULL) AS InvoiceLineID,CONVERT(decimal(21,6),NULL) AS Diff,CONVERT(decimal(21,6),NULL) AS OrderedPrice) pv ON 1=0 ")
        ' Used only in ord, which excludes waiting documents and, when the column exists,
        ' OrderState 3.
        Dim orderWait As String = " AND ISNULL(f.DocumentWait,0)<>1" & If(shape.OrderState, " AND ISNULL(f.OrderState,0)<>3", "")
        Dim sql As New Text.StringBuilder()
        ' Pipeline: books, lines, hist, prev, calc and grp for purchases; ord for orders; keys and
        ' g merge both; the final SELECT formats and names.
        sql.Append("WITH books AS (").Append(booksSql).Append("), ")
        sql.Append("lines AS (SELECT h.IDNumber,h.DocumentType,h.FatoraID,b.BookType,h.ItemID,f.DocumentDate,").Append(dimensionKey).Append(" AS DimKey,")
        sql.Append(SilaOrderFulfilmentService.BaseQtySql("h")).Append(" AS Qty,").Append(PriceSql("h")).Append(" AS Price,")
        sql.Append("CONVERT(decimal(21,6),ISNULL(i.ItemCost,0)) AS ItemCost,").Append(expenseSql).Append(" AS Expense ")
        ' Headers link to books through f.DocumentType matching SheetID, so the header's document
        ' type is a sheet id here.
        sql.Append("FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.DocumentType=h.DocumentType AND f.FatoraID=h.FatoraID JOIN books b ON b.SheetID=f.DocumentType")
        sql.Append(itemJoin).Append(" WHERE ISNULL(f.DocumentWait,0)<>1").Append(filters).Append(dateFilterSql).Append("), ")
        ' Price history covers all type-2 sheets, ignoring the user, sheet, supplier and FromDate
        ' filters, so the first line in range still finds an earlier price; it is limited to items
        ' present in lines and to positive amounts.
        sql.Append("hist AS (SELECT h.IDNumber,h.ItemID,f.DocumentDate,").Append(PriceSql("h")).Append(" AS Price FROM dbo.TblFatoraHaraka h ")
        sql.Append("JOIN dbo.TblFatora f ON f.DocumentType=h.DocumentType AND f.FatoraID=h.FatoraID JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType AND s.DocumentType=2 ")
        sql.Append("WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(h.IsEntajRow,0)=0 AND ISNULL(h.Sar,0)>0").Append(If(filter.ToDate.HasValue, " AND f.DocumentDate<@to", "")).Append(" AND h.ItemID IN (SELECT DISTINCT ItemID FROM lines WHERE BookType=2)), ")
        ' LAG per item ordered by date then IDNumber gives each history line the price of the
        ' item's preceding purchase line; the first purchase of an item gets NULL.
        sql.Append("prev AS (SELECT IDNumber,LAG(Price) OVER (PARTITION BY ItemID ORDER BY DocumentDate,IDNumber) AS PrevPrice FROM hist), ")
        sql.Append("calc AS (SELECT l.DimKey,l.DocumentType,l.FatoraID,l.BookType,")
        ' Type 4 lines reduce quantity and value and add to ReturnsValue. Example: a type-4 line
        ' of qty 3 at 10 gives SQty -3, SValue -30 and RValue 30.
        sql.Append("CASE WHEN l.BookType=4 THEN -l.Qty ELSE l.Qty END AS SQty,CASE WHEN l.BookType=4 THEN -l.Qty*l.Price ELSE l.Qty*l.Price END AS SValue,")
        sql.Append("CASE WHEN l.BookType=4 THEN l.Qty*l.Price ELSE 0 END AS RValue,CASE WHEN l.BookType=2 THEN l.Expense ELSE 0 END AS Expense,")
        ' Comparisons exist only for type-2 lines with a positive base, otherwise NULL so SUM
        ' skips them. Example: price 12, previous 10, qty 5 give VsLast 10 and LastBase 50,
        ' reported later as 20.00 percent.
        sql.Append("CASE WHEN l.BookType=2 AND p.PrevPrice>0 THEN (l.Price-p.PrevPrice)*l.Qty END AS VsLast,CASE WHEN l.BookType=2 AND p.PrevPrice>0 THEN p.PrevPrice*l.Qty END AS LastBase,")
        sql.Append("CASE WHEN l.BookType=2 AND pv.InvoiceLineID IS NOT NULL THEN pv.Diff*l.Qty END AS VsOrder,CASE WHEN l.BookType=2 AND pv.InvoiceLineID IS NOT NULL THEN pv.OrderedPrice*l.Qty END AS OrderBase,")
        sql.Append("CASE WHEN l.BookType=2 AND l.ItemCost>0 THEN (l.Price-l.ItemCost)*l.Qty END AS VsCost,CASE WHEN l.BookType=2 AND l.ItemCost>0 THEN l.ItemCost*l.Qty END AS CostBase ")
        sql.Append("FROM lines l LEFT JOIN prev p ON p.IDNumber=l.IDNumber ").Append(varianceJoin).Append("), ")
        ' InvoiceCount counts distinct type:id header pairs from type-2 lines only, so a
        ' multi-line invoice counts once and returns are not counted.
        sql.Append("grp AS (SELECT DimKey,SUM(SQty) AS Qty,SUM(SValue) AS Value,SUM(RValue) AS ReturnsValue,SUM(Expense) AS Expenses,")
        sql.Append("COUNT(DISTINCT CASE WHEN BookType=2 THEN CONVERT(varchar(20),DocumentType)+':'+CONVERT(varchar(20),FatoraID) END) AS InvoiceCount,")
        sql.Append("SUM(VsLast) AS VsLast,SUM(LastBase) AS LastBase,SUM(VsOrder) AS VsOrder,SUM(OrderBase) AS OrderBase,SUM(VsCost) AS VsCost,SUM(CostBase) AS CostBase ")
        sql.Append("FROM calc GROUP BY DimKey), ")
        ' Groups order lines by the same dimension expression as lines, so keys match across grp
        ' and ord.
        sql.Append("ord AS (SELECT ").Append(dimensionKey).Append(" AS DimKey,COUNT(DISTINCT CONVERT(varchar(20),f.DocumentType)+':'+CONVERT(varchar(20),f.FatoraID)) AS OrderCount ")
        sql.Append("FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.DocumentType=h.DocumentType AND f.FatoraID=h.FatoraID JOIN (").Append(orderBooksSql).Append(") ob ON ob.SheetID=f.DocumentType")
        sql.Append(itemJoin).Append(" WHERE 1=1").Append(filters).Append(dateFilterSql).Append(orderWait).Append(" GROUP BY ").Append(dimensionKey).Append("), ")
        ' UNION keeps dimension values that have only orders, which then appear with zero purchase
        ' figures.
        sql.Append("keys AS (SELECT DimKey FROM grp UNION SELECT DimKey FROM ord), ")
        sql.Append("g AS (SELECT k.DimKey,ISNULL(r.Qty,0) AS Qty,ISNULL(r.Value,0) AS Value,ISNULL(r.ReturnsValue,0) AS ReturnsValue,ISNULL(r.Expenses,0) AS Expenses,")
        sql.Append("ISNULL(r.InvoiceCount,0) AS InvoiceCount,ISNULL(o.OrderCount,0) AS OrderCount,r.VsLast,r.LastBase,r.VsOrder,r.OrderBase,r.VsCost,r.CostBase ")
        sql.Append("FROM keys k LEFT JOIN grp r ON r.DimKey=k.DimKey LEFT JOIN ord o ON o.DimKey=k.DimKey) ")
        sql.Append("SELECT g.DimKey,").Append(DimensionNameSql(filter.Dimension, shape)).Append(" AS DimName,")
        sql.Append("CONVERT(decimal(18,3),g.Qty) AS Qty,CONVERT(decimal(18,3),g.Value) AS Value,")
        ' AvgPrice is net value over net quantity and is NULL when the net quantity is zero.
        sql.Append("CONVERT(decimal(18,3),CASE WHEN g.Qty<>0 THEN g.Value/g.Qty END) AS AvgPrice,CONVERT(decimal(18,3),g.ReturnsValue) AS ReturnsValue,")
        sql.Append("CONVERT(decimal(18,3),g.Expenses) AS Expenses,CONVERT(decimal(18,3),g.Value+g.Expenses) AS ActualCost,g.InvoiceCount,g.OrderCount,")
        sql.Append("CONVERT(decimal(18,3),g.VsLast) AS VsLastValue,CONVERT(decimal(9,2),CASE WHEN g.LastBase>0 THEN g.VsLast*100.0/g.LastBase END) AS VsLastPercent,")
        sql.Append("CONVERT(decimal(18,3),g.VsOrder) AS VsOrderValue,CONVERT(decimal(9,2),CASE WHEN g.OrderBase>0 THEN g.VsOrder*100.0/g.OrderBase END) AS VsOrderPercent,")
        sql.Append("CONVERT(decimal(18,3),g.VsCost) AS VsCostValue,CONVERT(decimal(9,2),CASE WHEN g.CostBase>0 THEN g.VsCost*100.0/g.CostBase END) AS VsCostPercent,")
        ' Share of the overall net value across all result rows. Example: groups worth 300 and 100
        ' get 75.00 and 25.00; a zero total leaves every share NULL.
        sql.Append("CONVERT(decimal(9,2),CASE WHEN SUM(g.Value) OVER()<>0 THEN g.Value*100.0/SUM(g.Value) OVER() END) AS ValueShare ")
        ' Month rows sort chronologically by key; all others by value descending, with the key
        ' breaking ties.
        sql.Append("FROM g ORDER BY ").Append(If(filter.Dimension = VelratoPurchaseAnalysisDimension.Month, "g.DimKey", "g.Value DESC,g.DimKey"))
        ' All parameters are bound on every call even when the SQL does not use them; dates are
        ' passed as date parts only, with absent dates sent as DBNull.
        Dim result As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, sql.ToString, "@from", If(filter.FromDate.HasValue, CObj(filter.FromDate.Value.Date), DBNull.Value), "@to", If(filter.ToDate.HasValue, CObj(filter.ToDate.Value.Date.AddDays(1)), DBNull.Value), "@user", filter.UserNo, "@supplier", filter.SupplierTreeID, "@item", filter.ItemID, "@category", filter.CategoryID, "@branch", filter.BranchID, "@project", filter.ProjectID)
        result.TableName = "PurchaseAnalysis"
        Return result
    End Function

    ''' <summary>
    ''' Column layout matches Analyze's output, with invariant locale, for use when the schema is
    ''' not ready.
    ''' </summary>
    Public Shared Function EmptyResult() As DataTable
        Dim result As New DataTable("PurchaseAnalysis") With {.Locale = Globalization.CultureInfo.InvariantCulture}
        result.Columns.Add("DimKey", GetType(String))
        result.Columns.Add("DimName", GetType(String))
        For Each column As String In {"Qty", "Value", "AvgPrice", "ReturnsValue", "Expenses", "ActualCost"}
            result.Columns.Add(column, GetType(Decimal))
        Next
        result.Columns.Add("InvoiceCount", GetType(Integer))
        result.Columns.Add("OrderCount", GetType(Integer))
        For Each column As String In {"VsLastValue", "VsLastPercent", "VsOrderValue", "VsOrderPercent", "VsCostValue", "VsCostPercent", "ValueShare"}
            result.Columns.Add(column, GetType(Decimal))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Opens its own connection; when category support is absent it returns an empty two-column
    ''' table so bindings still work, otherwise non-deleted categories with IsActive not 0, ordered
    ''' by SortOrder then name.
    ''' </summary>
    Public Shared Function Categories(ByVal connectionString As String) As DataTable
        Using connection As New Data.SqlClient.SqlConnection(connectionString)
            connection.Open()
            If Not Schema(connection, connectionString).Category Then
                Dim empty As New DataTable() With {.Locale = Globalization.CultureInfo.InvariantCulture}
                empty.Columns.Add("CategoryID", GetType(Long))
                empty.Columns.Add("CategoryName", GetType(String))
                Return empty
            End If
            Return SilaOrderWorkflowSql.Query(connection, Nothing, "SELECT CategoryID,CategoryName FROM dbo.TblItemCategory WHERE ISNULL(Del,0)=0 AND ISNULL(IsActive,1)=1 ORDER BY SortOrder,CategoryName")
        End Using
    End Function

End Class
