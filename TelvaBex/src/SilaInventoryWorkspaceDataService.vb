' Loads the read-only data behind an inventory workspace: headline stock metrics, one chart series
' chosen by the analysis dimension, a low-stock list, a paged list of movement lines and the list
' of stores the user may pick. Each query is built as SQL text from shared fragments.
' BuildMovementFilter and GetScopedStoreID apply the context and the user's security row, and
' QueryParameters supplies every @Workspace parameter those fragments name. The StockByItem common
' table expression is built once in LoadSnapshotAsync and reused by the metrics, stock-status
' trend and low-stock queries, so all three classify stock the same way. Chart drilldown keys from
' BuildTrendBinding come back through the context and are turned into extra predicates by
' BuildMovementFilter.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaInventoryWorkspaceDataService
    ''' <summary>
    ''' The private constructor blocks instances, so every member is called through the type.
    ''' </summary>
    Private Sub New()
    End Sub


    ''' <summary>
    ''' Hands the decision to the sales workspace service so both workspaces use the same
    ''' amount-visibility answer.
    ''' </summary>
    Public Shared Function CanCurrentUserViewAmounts() As Boolean
        Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
    End Function
    ''' <summary>
    ''' Returns one SELECT per analysis dimension. Every branch except the last yields
    ''' TrendArgument, MetricValue, DocumentCount and DrilldownValue, so BuildTrendBinding can bind
    ''' them the same way. movementFilter must begin with a space, because it is appended directly
    ''' after "WHERE". The StockStatus and StockValueByStore branches ignore movementFilter, so the
    ''' date range and drilldown do not change them.
    ''' </summary>
    Private Shared Function BuildInventoryTrendSql(ByVal context As SilaInventoryWorkspaceContext, ByVal movementFilter As String, ByVal stockCte As String, ByVal itemFilter As String, ByVal scopedStoreID As Integer) As String
        ' Lines are joined to headers on both FatoraID and DocumentType, so a line only pairs with
        ' the header of its own sheet. The sheet row is found by SheetID equal to the line's
        ' DocumentType.
        Dim movementFrom As String = " FROM TblFatoraHaraka h JOIN TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN TblSheet s ON s.SheetID=h.DocumentType"
        Select Case context.AnalysisDimension
            Case SilaInventoryAnalysisDimension.MovementCountDaily
                ' Style 23 renders the day as yyyy-mm-dd text. It is used both as the label and as
                ' the drilldown value, which QueryParameters parses with the invariant culture
                ' into the one-day @WorkspaceDrilldownFrom/To window.
                Return "SELECT CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23) AS TrendArgument, CAST(COUNT(1) AS decimal(38,3)) AS MetricValue,COUNT(DISTINCT f.FatoraID) AS DocumentCount, CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23) AS DrilldownValue" + movementFrom + " WHERE" + movementFilter + " GROUP BY CAST(f.DocumentDate AS date) ORDER BY CAST(f.DocumentDate AS date)"
            Case SilaInventoryAnalysisDimension.ByStore
                ' A null StoreID is emitted as "0". The StoreID drilldown predicate maps both null
                ' and unparsable values to 0, so this bar drills into exactly the lines that have
                ' no store.
                Return "SELECT ISNULL(NULLIF(st.StoreName,N''),N'غير محدد') AS TrendArgument, CAST(COUNT(1) AS decimal(38,3)) AS MetricValue,COUNT(DISTINCT f.FatoraID) AS DocumentCount, CONVERT(nvarchar(50),ISNULL(h.StoreID,0)) AS DrilldownValue" + movementFrom + " LEFT JOIN TblStore st ON st.StoreID=h.StoreID WHERE" + movementFilter + " GROUP BY h.StoreID,st.StoreName ORDER BY MetricValue DESC,TrendArgument"
            Case SilaInventoryAnalysisDimension.ByDocumentType
                ' The label falls back from the document type name to the sheet name, then to the
                ' placeholder. Grouping is by the line's sheet ID rather than the base type, so
                ' two sheets sharing a base type appear as separate bars, possibly with the same
                ' label.
                Return "SELECT ISNULL(NULLIF(dt.DocumentTypeName,N''),ISNULL(NULLIF(s.SheetName,N''),N'غير محدد')) AS TrendArgument, CAST(COUNT(1) AS decimal(38,3)) AS MetricValue,COUNT(DISTINCT f.FatoraID) AS DocumentCount, CONVERT(nvarchar(50),ISNULL(h.DocumentType,0)) AS DrilldownValue" + movementFrom + " LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType WHERE" + movementFilter + " GROUP BY h.DocumentType,dt.DocumentTypeName,s.SheetName ORDER BY MetricValue DESC,TrendArgument"
            Case SilaInventoryAnalysisDimension.TopMovingItems
                ' Keeps the 12 items with the most movement lines, with ties broken by label. The
                ' name stored on the line wins over the item master name.
                Return "SELECT TOP (12) ISNULL(NULLIF(h.ItemName,N''),ISNULL(NULLIF(i.ItemName,N''),N'غير محدد')) AS TrendArgument, CAST(COUNT(1) AS decimal(38,3)) AS MetricValue,COUNT(DISTINCT f.FatoraID) AS DocumentCount, CONVERT(nvarchar(50),ISNULL(h.ItemID,0)) AS DrilldownValue" + movementFrom + " LEFT JOIN TblItem i ON i.ItemID=h.ItemID WHERE" + movementFilter + " GROUP BY h.ItemID,h.ItemName,i.ItemName ORDER BY MetricValue DESC,TrendArgument"
            Case SilaInventoryAnalysisDimension.StockStatus
                ' The bucket CASE is repeated in GROUP BY because SQL Server cannot group by a
                ' select alias. The codes NonPositive, LowStock and Positive are what
                ' BuildStockStatusDrilldownFilter accepts. For example, balance 5 with reorder
                ' level 10 is LowStock, balance 5 with reorder level 0 is Positive, and balance 0
                ' is NonPositive. Here DocumentCount counts items, not documents.
                Return stockCte + "SELECT CASE WHEN StoreBalance<=0 THEN N'صفري أو سالب' WHEN StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel THEN N'تحت حد الطلب' ELSE N'رصيد موجب' END AS TrendArgument, CAST(COUNT(1) AS decimal(38,3)) AS MetricValue,COUNT(1) AS DocumentCount, CASE WHEN StoreBalance<=0 THEN N'NonPositive' WHEN StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel THEN N'LowStock' ELSE N'Positive' END AS DrilldownValue FROM StockByItem GROUP BY CASE WHEN StoreBalance<=0 THEN N'صفري أو سالب' WHEN StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel THEN N'تحت حد الطلب' ELSE N'رصيد موجب' END, CASE WHEN StoreBalance<=0 THEN N'NonPositive' WHEN StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel THEN N'LowStock' ELSE N'Positive' END ORDER BY MetricValue DESC"
            Case SilaInventoryAnalysisDimension.StockValueByStore
                ' Without amount permission this returns a result with the same four columns and
                ' no rows (WHERE 1=0), so the chart binding still finds its members.
                If Not context.CanViewAmounts Then Return "SELECT CAST(NULL AS nvarchar(200)) AS TrendArgument,CAST(NULL AS decimal(38,3)) AS MetricValue, CAST(NULL AS int) AS DocumentCount,CAST(NULL AS nvarchar(50)) AS DrilldownValue WHERE 1=0"
                Dim storePredicate As String = If(scopedStoreID > 0, " AND si.StoreID=" + scopedStoreID.ToString(CultureInfo.InvariantCulture), String.Empty)
                ' The value is placed between two AND clauses, so it has to be a complete boolean
                ' condition on alias st.
                Dim storeAlias As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")
                ' Each store's value is the sum of quantity × item cost over its item rows, with a
                ' null quantity or cost counted as 0. For example, 3 units at cost 2.5 plus 4
                ' units at cost 1 gives 11.5. The st.StoreID>0 test discards rows with no matching
                ' store despite the LEFT JOIN. DocumentCount here is the number of distinct items.
                Return "SELECT ISNULL(NULLIF(st.StoreName,N''),N'غير محدد') AS TrendArgument, CAST(ISNULL(SUM(ISNULL(si.StoreMelsavel,0)*ISNULL(i.ItemCost,0)),0) AS decimal(38,3)) AS MetricValue, COUNT(DISTINCT i.ItemID) AS DocumentCount,CONVERT(nvarchar(50),ISNULL(si.StoreID,0)) AS DrilldownValue FROM TblStoreItem si JOIN TblItem i ON i.ItemID=si.ItemID LEFT JOIN TblStore st ON st.StoreID=si.StoreID WHERE " + itemFilter + " AND st.StoreID>0 AND " + storeAlias + storePredicate + " GROUP BY si.StoreID,st.StoreName ORDER BY MetricValue DESC,TrendArgument"
            Case Else
                ' Used for IncomingOutgoingDaily and for any other value. For each day it counts
                ' the lines with a nonzero incoming quantity and, separately, those with a nonzero
                ' outgoing quantity. A line with both nonzero is counted in both, and a line with
                ' both zero in neither.
                Return "SELECT CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23) AS TrendArgument, SUM(CASE WHEN ISNULL(h.KmiaShra,0)<>0 THEN 1 ELSE 0 END) AS IncomingMovementCount, SUM(CASE WHEN ISNULL(h.KmiaPay,0)<>0 THEN 1 ELSE 0 END) AS OutgoingMovementCount, COUNT(DISTINCT f.FatoraID) AS DocumentCount, CONVERT(nvarchar(10),CAST(f.DocumentDate AS date),23) AS DrilldownValue" + movementFrom + " WHERE" + movementFilter + " GROUP BY CAST(f.DocumentDate AS date) ORDER BY CAST(f.DocumentDate AS date)"
        End Select
    End Function

    Private Shared Function BuildTrendBinding(ByVal dimension As SilaInventoryAnalysisDimension) As SilaWorkspaceChartBindingDefinition
        ' This dimension has no MetricValue column. It binds IncomingMovementCount as the plotted
        ' value, and OutgoingMovementCount stays in the table only.
        If dimension = SilaInventoryAnalysisDimension.IncomingOutgoingDaily Then Return New SilaWorkspaceChartBindingDefinition() With {.ArgumentMember = "TrendArgument", .ValueMember = "IncomingMovementCount", .DrilldownKey = "DocumentDate", .ArgumentCaption = InventoryTrendArgumentCaption(dimension), .ValueCaption = InventoryTrendValueCaption(dimension), .ArgumentFormatString = "{A}", .ValueFormatString = "{V:N0}"}
        Dim key As String
        ' These key strings must match the names that BuildMovementFilter tests
        ' case-insensitively. StockValueByStore reuses StoreID, so drilling into a value bar
        ' filters movement lines by that store.
        Select Case dimension
            Case SilaInventoryAnalysisDimension.ByStore, SilaInventoryAnalysisDimension.StockValueByStore
                key = "StoreID"
            Case SilaInventoryAnalysisDimension.ByDocumentType
                key = "DocumentType"
            Case SilaInventoryAnalysisDimension.TopMovingItems
                key = "ItemID"
            Case SilaInventoryAnalysisDimension.StockStatus
                key = "StockStatus"
            Case Else
                key = "DocumentDate"
        End Select
        ' Stock value is an amount and is shown with two decimals. Every other dimension plots
        ' whole counts.
        Return New SilaWorkspaceChartBindingDefinition() With {.ArgumentMember = "TrendArgument", .ValueMember = "MetricValue", .DrilldownKey = key, .ArgumentCaption = InventoryTrendArgumentCaption(dimension), .ValueCaption = InventoryTrendValueCaption(dimension), .ArgumentFormatString = "{A}", .ValueFormatString = If(dimension = SilaInventoryAnalysisDimension.StockValueByStore, "{V:N2}", "{V:N0}")}
    End Function
    Private Shared Function InventoryTrendArgumentCaption(ByVal dimension As SilaInventoryAnalysisDimension) As String
        Select Case dimension
            Case SilaInventoryAnalysisDimension.ByStore, SilaInventoryAnalysisDimension.StockValueByStore : Return "المخزن"
            Case SilaInventoryAnalysisDimension.ByDocumentType : Return "نوع المستند"
            Case SilaInventoryAnalysisDimension.TopMovingItems : Return "الصنف"
            Case SilaInventoryAnalysisDimension.StockStatus : Return "حالة المخزون"
            Case Else : Return "التاريخ"
        End Select
    End Function

    ''' <summary>
    ''' The default caption covers the daily and per-store/per-type dimensions, all of which count
    ''' movement lines. StockStatus counts items.
    ''' </summary>
    Private Shared Function InventoryTrendValueCaption(ByVal dimension As SilaInventoryAnalysisDimension) As String
        Select Case dimension
            Case SilaInventoryAnalysisDimension.TopMovingItems : Return "عدد البنود"
            Case SilaInventoryAnalysisDimension.StockStatus : Return "عدد الأصناف"
            Case SilaInventoryAnalysisDimension.StockValueByStore : Return "قيمة المخزون"
            Case Else : Return "عدد الحركات"
        End Select
    End Function

    Private Shared Function GetTrendTitle(ByVal dimension As SilaInventoryAnalysisDimension) As String
        Select Case dimension
            Case SilaInventoryAnalysisDimension.MovementCountDaily : Return "عدد حركات المخزون يوميًا"
            Case SilaInventoryAnalysisDimension.ByStore : Return "حركات المخزون حسب المخزن"
            Case SilaInventoryAnalysisDimension.ByDocumentType : Return "حركات المخزون حسب نوع المستند"
            Case SilaInventoryAnalysisDimension.TopMovingItems : Return "أكثر الأصناف حركة بعدد البنود"
            Case SilaInventoryAnalysisDimension.StockStatus : Return "توزيع حالة المخزون"
            Case SilaInventoryAnalysisDimension.StockValueByStore : Return "قيمة المخزون حسب المخزن"
            Case Else : Return "عدد حركات الوارد والصادر يوميًا"
        End Select
    End Function

    ''' <summary>
    ''' The first argument of each column matches an alias in the low-stock query of
    ''' LoadSnapshotAsync (ItemName, ItemBalance, ReorderLevel, Shortage). If either side is
    ''' renamed, the other must change with it.
    ''' </summary>
    Private Shared Function BuildLowStockColumns() As List(Of SilaWorkspaceGridColumnDefinition)
        Return New List(Of SilaWorkspaceGridColumnDefinition) From { _
            SilaWorkspaceGridColumnDefinition.Define("ItemName", "الصنف", "TblItem.ItemName", 0, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("ItemBalance", "الرصيد", "SUM(TblStoreItem.StoreMelsavel) within selected store scope", 1, True, False, VelratoWorkspaceMetricAvailability.Available, "N2", "Quantity", False), _
            SilaWorkspaceGridColumnDefinition.Define("ReorderLevel", "حد الطلب", "TblItem.ItemMelsavelLow", 2, True, False, VelratoWorkspaceMetricAvailability.Available, "N2", "Quantity", False), _
            SilaWorkspaceGridColumnDefinition.Define("Shortage", "النقص", "TblItem.ItemMelsavelLow - SUM(TblStoreItem.StoreMelsavel)", 3, True, False, VelratoWorkspaceMetricAvailability.Available, "N2", "Quantity", False)}
    End Function

    ''' <summary>
    ''' The unit follows from the kind: Amount maps to "SystemCurrency" and every other kind to
    ''' "Count". Scope is always "CurrentStoreScope".
    ''' </summary>
    Private Shared Function CreateMetric(ByVal key As String, ByVal caption As String, ByVal value As Decimal, ByVal kind As VelratoWorkspaceMetricKind, ByVal sourceExpression As String, ByVal grain As String, Optional ByVal sensitive As Boolean = False, Optional ByVal availability As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available) As VelratoWorkspaceMetric
        Return New VelratoWorkspaceMetric() With {.Key = key, .Caption = caption, .Value = value, .Kind = kind, .Scope = "CurrentStoreScope", .Unit = If(kind = VelratoWorkspaceMetricKind.Amount, "SystemCurrency", "Count"), .Sensitive = sensitive, .Availability = availability, .SourceExpression = sourceExpression, .Grain = grain}
    End Function
    ''' <summary>
    ''' The column names match the aliases selected by the page query in LoadMovementPageAsync. The
    ''' three identifier columns sit at negative positions, ahead of DocumentNo at 0.
    ''' </summary>
    Private Shared Function BuildMovementColumns(Optional ByVal showProject As Boolean = False) As List(Of SilaWorkspaceGridColumnDefinition)
        Dim columns = New List(Of SilaWorkspaceGridColumnDefinition) From { _
            SilaWorkspaceGridColumnDefinition.Define("RecordID", "المعرف", "TblFatora.FatoraID", -3, False, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("SheetID", "معرف الدفتر", "TblFatoraHaraka.DocumentType", -2, False, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("BaseDocumentType", "نوع المستند", "TblSheet.DocumentType", -1, False, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("DocumentNo", "الرقم", "TblFatora.DocumentNo", 0, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("DocumentDate", "التاريخ", "TblFatora.DocumentDate", 1, True, False, VelratoWorkspaceMetricAvailability.Available, "dd/MM/yyyy", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("DocumentTypeName", "نوع المستند", "TblDocumentType.DocumentTypeName", 2, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("SheetName", "الدفتر", "TblSheet.SheetName", 3, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("ItemName", "الصنف", "COALESCE(TblFatoraHaraka.ItemName,TblItem.ItemName)", 4, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("StoreName", "المخزن", "TblStore.StoreName", 5, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False), _
            SilaWorkspaceGridColumnDefinition.Define("IncomingQuantity", "الوارد", "TblFatoraHaraka.KmiaShra", 6, True, False, VelratoWorkspaceMetricAvailability.Available, "N2", "Quantity", False), _
            SilaWorkspaceGridColumnDefinition.Define("OutgoingQuantity", "الصادر", "TblFatoraHaraka.KmiaPay", 7, True, False, VelratoWorkspaceMetricAvailability.Available, "N2", "Quantity", False)}
        ' The same showProject flag decides whether the page query selects ProjectName, so the
        ' grid columns and the returned table stay aligned.
        If showProject Then columns.Add(SilaWorkspaceGridColumnDefinition.Define("ProjectName", "المشروع", "TblProject.ProjectName via TblFatora.ProjectID", 8, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False))
        Return columns
    End Function

    Private Shared Function BuildMovementFilter(ByVal context As SilaInventoryWorkspaceContext, ByVal invoiceAlias As String, ByVal sheetAlias As String) As String
        Dim sql As New StringBuilder()
        ' Null flags count as 0, so rows whose Del or DocumentWait is null are kept.
        sql.Append(" ISNULL(").Append(invoiceAlias).Append(".Del,0)<>1")
        sql.Append(" AND ISNULL(").Append(invoiceAlias).Append(".DocumentWait,0)<>1")
        sql.Append(" AND ISNULL(").Append(sheetAlias).Append(".Del,0)<>1")
        sql.Append(" AND ISNULL(").Append(sheetAlias).Append(".StopFatoraHaraka,0)<>1")
        ' Sheets whose base document type is one of the listed codes are left out. A null base
        ' type counts as 0 and stays in.
        sql.Append(" AND ISNULL(").Append(sheetAlias).Append(".DocumentType,0) NOT IN (5,13,17,18)")
        ' The active document type is compared with the header's sheet-level DocumentType, and
        ' only when it is positive.
        If context.ActiveDocumentType > 0 Then sql.Append(" AND f.DocumentType = @WorkspaceActiveDocumentType")
        ' Together with the next line this forms a half-open range: from midnight of FromDate up
        ' to, but not including, midnight after ToDate.
        sql.Append(" AND ").Append(invoiceAlias).Append(".DocumentDate>=@WorkspaceFromDate")
        sql.Append(" AND ").Append(invoiceAlias).Append(".DocumentDate<@WorkspaceToDateExclusive")
        ' A drilldown narrows the result further. An unrecognised or empty key adds nothing.
        If String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            sql.Append(" AND ").Append(invoiceAlias).Append(".DocumentDate>=@WorkspaceDrilldownFrom")
            sql.Append(" AND ").Append(invoiceAlias).Append(".DocumentDate<@WorkspaceDrilldownTo")
        ElseIf String.Equals(context.DrilldownKey, "StoreID", StringComparison.OrdinalIgnoreCase) Then
            ' TRY_CONVERT gives null for non-numeric text, and ISNULL then makes it 0. A malformed
            ' value therefore matches only lines whose store is null or 0, not every line.
            sql.Append(" AND ISNULL(h.StoreID,0)=ISNULL(TRY_CONVERT(bigint,@WorkspaceDrilldownValue),0)")
        ElseIf String.Equals(context.DrilldownKey, "DocumentType", StringComparison.OrdinalIgnoreCase) Then
            sql.Append(" AND ISNULL(h.DocumentType,0)=ISNULL(TRY_CONVERT(bigint,@WorkspaceDrilldownValue),0)")
        ElseIf String.Equals(context.DrilldownKey, "ItemID", StringComparison.OrdinalIgnoreCase) Then
            sql.Append(" AND ISNULL(h.ItemID,0)=ISNULL(TRY_CONVERT(bigint,@WorkspaceDrilldownValue),0)")
        ElseIf String.Equals(context.DrilldownKey, "StockStatus", StringComparison.OrdinalIgnoreCase) Then
            sql.Append(BuildStockStatusDrilldownFilter(context))
        End If

        ' A value of 0 here skips both the sheet-group restriction below and makes the SaveUser
        ' test compare against 0.
        Dim roleGroupNo As Long = CLng(OBJ.ToDec(User, Nothing))
        If roleGroupNo <> 0 Then
            ' Only sheets linked in TblGroupAndSheet to the group numbers produced by
            ' RoleGroupNumbersSql pass.
            sql.Append(" AND ").Append(invoiceAlias).Append(".DocumentType IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (")
            sql.Append(VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(roleGroupNo)).Append("))")
        End If
        ' Unless the evaluator reports All scope for the five inventory resources, only documents
        ' whose SaveUser equals roleGroupNo are kept.
        If Not SilaPermissionEvaluator.AllResourcesHaveScope(SilaPermissionDataScope.All, "inventory.opening", "inventory.memo", "inventory.receipt", "inventory.issue", "inventory.count") Then sql.Append(" AND ").Append(invoiceAlias).Append(".SaveUser=").Append(roleGroupNo.ToString(CultureInfo.InvariantCulture))
        ' A positive cost-center value on the user row restricts headers to that cost center.
        ' Headers with a null TreeCostID become 0 and are excluded.
        Dim treeCostID As Long = Convert.ToInt64(ReadUserSecurityValue("TreeCostID", 0D)) : If treeCostID > 0 Then sql.Append(" AND ISNULL(").Append(invoiceAlias).Append(".TreeCostID,0)=").Append(treeCostID.ToString(CultureInfo.InvariantCulture))
        ' The store restriction comes from GetScopedStoreID, so a user locked to one store cannot
        ' widen it through context.StoreID.
        Dim scopedStoreID As Integer = GetScopedStoreID(context.StoreID) : If scopedStoreID > 0 Then sql.Append(" AND ISNULL(h.StoreID,0)=").Append(scopedStoreID.ToString(CultureInfo.InvariantCulture))
        ' This is appended without a connector, so the returned condition must supply its own
        ' leading AND or be empty.
        sql.Append(VelratoBranchScope.DocumentCondition(invoiceAlias + ".BranchID"))
        Return sql.ToString()
    End Function
    ''' <summary>
    ''' Rebuilds the StockByItem balance logic as an IN subquery, using its own aliases so it cannot
    ''' clash with the outer h, f, s, i and st. The HAVING conditions mirror the stock-status CASE.
    ''' For example, balance 7 with reorder level 7 is LOWSTOCK because of the &lt;=, while balance
    ''' 8 with reorder level 7 is POSITIVE.
    ''' </summary>
    Private Shared Function BuildStockStatusDrilldownFilter(ByVal context As SilaInventoryWorkspaceContext) As String
        ' A null value becomes empty, falls to Case Else, and adds no filter.
        Dim status As String = If(context.DrilldownValue, String.Empty).Trim()
        Dim storeBalanceExpression As String = "ISNULL(SUM(ISNULL(workspaceBalance.StoreMelsavel,0)),0)"
        Dim reorderExpression As String = "ISNULL(workspaceItem.ItemMelsavelLow,0)"
        Dim statusPredicate As String
        Select Case status.ToUpperInvariant()
            Case "NONPOSITIVE"
                statusPredicate = storeBalanceExpression + "<=0"
            Case "LOWSTOCK"
                statusPredicate = storeBalanceExpression + ">0 AND " + reorderExpression + ">0 AND " + storeBalanceExpression + "<=" + reorderExpression
            Case "POSITIVE"
                statusPredicate = storeBalanceExpression + ">0 AND (" + reorderExpression + "<=0 OR " + storeBalanceExpression + ">" + reorderExpression + ")"
            Case Else
                Return String.Empty
        End Select
        Dim storePredicate As String = String.Empty
        Dim scopedStoreID As Integer = GetScopedStoreID(context.StoreID)
        ' The store test goes into the LEFT JOIN's ON clause, as in the snapshot's stock query.
        ' Items with no balance row in that store are kept with balance 0 and land in NONPOSITIVE.
        If scopedStoreID > 0 Then
            storePredicate = " AND workspaceBalance.StoreID=" + scopedStoreID.ToString(CultureInfo.InvariantCulture)
        End If
        ' Numeric text in ItemType is used as is. Otherwise two fixed label sets map to 1 or 4,
        ' and anything else maps to 0. For example, " 4 " trims to 4 and is excluded, while an
        ' empty value becomes NULL, falls to the CASE, becomes 0 and is kept.
        Dim itemTypeExpression As String = "ISNULL(TRY_CONVERT(int,NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(50),workspaceItem.ItemType))),N'')),CASE WHEN LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(50),workspaceItem.ItemType),N''))) IN (N'خدمة',N'خدمية') THEN 1 WHEN LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(50),workspaceItem.ItemType),N''))) IN (N'إضافات',N'اضافات') THEN 4 ELSE 0 END)"
        Return " AND h.ItemID IN (SELECT workspaceItem.ItemID FROM TblItem workspaceItem LEFT JOIN TblStoreItem workspaceBalance ON workspaceBalance.ItemID=workspaceItem.ItemID AND workspaceBalance.StoreID>0 AND EXISTS(SELECT 1 FROM TblStore validDrilldownStore WHERE validDrilldownStore.StoreID=workspaceBalance.StoreID)" + storePredicate + " WHERE ISNULL(workspaceItem.Del,0)<>1 AND " + itemTypeExpression + " NOT IN (1,4) GROUP BY workspaceItem.ItemID,workspaceItem.ItemMelsavelLow HAVING " + statusPredicate + ")"
    End Function

    ''' <summary>
    ''' Resolves the store filter as a positive store ID, or 0 for no store restriction. For
    ''' example, with permission store 3 and ChangeStore 0, a request for 5 gives 3. With
    ''' ChangeStore 1, the same request gives 5. A request of -1 gives 0. A missing ChangeStore
    ''' column defaults to 1, which means the store can be changed.
    ''' </summary>
    Private Shared Function GetScopedStoreID(ByVal requestedStoreID As Integer) As Integer
        Dim permissionStoreID = Convert.ToInt32(ReadUserSecurityValue("StoreID", 0D))
        Dim storeChangeAllowed = ReadUserSecurityValue("ChangeStore", 1D) <> 0D
        If permissionStoreID > 0 AndAlso Not storeChangeAllowed Then Return permissionStoreID
        Return If(requestedStoreID > 0, requestedStoreID, 0)
    End Function

    ''' <summary>
    ''' Refers to aliases f, s, h, i and st, so it only works in queries that join all five. The
    ''' text is passed as a parameter, but % and _ typed by the user still act as LIKE wildcards.
    ''' </summary>
    Private Shared Function BuildSearchFilter(ByVal searchText As String) As String
        If String.IsNullOrWhiteSpace(searchText) Then Return String.Empty
        Return " AND (ISNULL(f.DocumentNo,N'') LIKE N'%' + @WorkspaceSearch + N'%' OR ISNULL(s.SheetName,N'') LIKE N'%' + @WorkspaceSearch + N'%' OR ISNULL(h.ItemName,N'') LIKE N'%' + @WorkspaceSearch + N'%' OR ISNULL(i.ItemName,N'') LIKE N'%' + @WorkspaceSearch + N'%' OR ISNULL(st.StoreName,N'') LIKE N'%' + @WorkspaceSearch + N'%')"
    End Function
    ''' <summary>
    ''' Returns a new list of new parameters on every call, always with all seven, even when the SQL
    ''' uses fewer. LoadSnapshotAsync calls it once per concurrent section, because an SqlParameter
    ''' cannot belong to two command parameter collections at once.
    ''' </summary>
    Private Shared Function QueryParameters(ByVal context As SilaInventoryWorkspaceContext) As IEnumerable(Of SqlParameter)
        Dim fromDate As Date = context.FromDate.Date
        Dim toDateExclusive As Date = context.ToDate.Date.AddDays(1)
        ' An inverted range falls back to one day. For example, FromDate D and ToDate D−2 give
        ' D−1, which is ≤ D, so the end becomes D+1.
        If toDateExclusive <= fromDate Then toDateExclusive = fromDate.AddDays(1)
        Dim drilldownDate As Date = fromDate
        Dim parsedDate As Date
        ' When the drilldown value is not a date, fromDate is used. The date window parameters
        ' only matter when the drilldown key is DocumentDate.
        If Date.TryParse(If(context.DrilldownValue, String.Empty), CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then drilldownDate = parsedDate
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(New SqlParameter("@WorkspaceFromDate", SqlDbType.DateTime) With {.Value = fromDate})
        parameters.Add(New SqlParameter("@WorkspaceToDateExclusive", SqlDbType.DateTime) With {.Value = toDateExclusive})
        ' Trimming here agrees with BuildSearchFilter, which adds no clause for whitespace-only
        ' text.
        parameters.Add(New SqlParameter("@WorkspaceSearch", SqlDbType.NVarChar, 4000) With {.Value = If(context.SearchText, String.Empty).Trim()})
        parameters.Add(New SqlParameter("@WorkspaceDrilldownValue", SqlDbType.NVarChar, 200) With {.Value = If(context.DrilldownValue, String.Empty)})
        parameters.Add(New SqlParameter("@WorkspaceDrilldownFrom", SqlDbType.DateTime) With {.Value = drilldownDate.Date})
        parameters.Add(New SqlParameter("@WorkspaceDrilldownTo", SqlDbType.DateTime) With {.Value = drilldownDate.Date.AddDays(1)})
        parameters.Add(New SqlParameter("@WorkspaceActiveDocumentType", SqlDbType.Int) With {.Value = context.ActiveDocumentType})
        Return parameters
    End Function

    ''' <summary>
    ''' Reads a numeric column from the current user's security row. A missing row, a missing
    ''' column, DBNull or any conversion exception all yield defaultValue.
    ''' </summary>
    Private Shared Function ReadUserSecurityValue(ByVal columnName As String, ByVal defaultValue As Decimal) As Decimal
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(columnName) OrElse IsDBNull(UserDr(columnName)) Then Return defaultValue
            Return CDec(OBJ.ToDec(UserDr(columnName), Nothing))
        Catch
            Return defaultValue
        End Try
    End Function
    ''' <summary>
    ''' A missing row, missing column or DBNull gives 0. A hidden InventoryValue arrives as NULL and
    ''' therefore reads as 0.
    ''' </summary>
    Private Shared Function ReadDecimal(ByVal row As DataRow, ByVal columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0D
        Return Convert.ToDecimal(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function GetTable(ByVal dataSet As DataSet, ByVal index As Integer) As DataTable
        ' An out-of-range index gives an empty table, so callers can read Rows without checking
        ' for Nothing.
        If dataSet Is Nothing OrElse index < 0 OrElse index >= dataSet.Tables.Count Then Return New DataTable()
        Return dataSet.Tables(index)
    End Function
    ''' <summary>
    ''' Page index and size are clamped to at least 1. A null context returns an empty page with
    ''' index 1 and size 100.
    ''' </summary>
    Public Shared Async Function LoadMovementPageAsync(ByVal context As SilaInventoryWorkspaceContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Dim page As New VelratoWorkspaceMovementPage() With {.PageIndex = Math.Max(1, If(context Is Nothing, 1, context.PageIndex)), .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))}
        If context Is Nothing Then Return page
        Dim filter As String = BuildMovementFilter(context, "f", "s") + BuildSearchFilter(context.SearchText)
        ' The row window is inclusive. For example, PageIndex 3 and PageSize 100 give rows 201 to
        ' 300.
        Dim startRow As Integer = ((page.PageIndex - 1) * page.PageSize) + 1
        Dim endRow As Integer = startRow + page.PageSize - 1
        ' Items and stores are joined here even though no column is selected from them, because
        ' the search filter refers to i and st.
        Dim countSql As String = "SELECT COUNT(1) AS TotalRows FROM TblFatoraHaraka h JOIN TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN TblSheet s ON s.SheetID=h.DocumentType LEFT JOIN TblItem i ON i.ItemID=h.ItemID LEFT JOIN TblStore st ON st.StoreID=h.StoreID WHERE" + filter
        Dim showProject As Boolean = Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken)
        ' ROW_NUMBER orders by date, then FatoraID, then IDNumber, all descending. The
        ' tie-breakers give each line a fixed position, so pages neither overlap nor skip lines
        ' between requests.
        Dim pageSql As String = ";WITH InventoryMovement AS ( SELECT f.FatoraID AS RecordID,h.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType, f.DocumentNo,f.DocumentDate,s.SheetName,ISNULL(dt.DocumentTypeName,s.SheetName) AS DocumentTypeName, ISNULL(NULLIF(h.ItemName,N''),ISNULL(i.ItemName,N'')) AS ItemName,ISNULL(st.StoreName,N'') AS StoreName, CAST(ISNULL(h.KmiaShra,0) AS decimal(38,3)) AS IncomingQuantity, CAST(ISNULL(h.KmiaPay,0) AS decimal(38,3)) AS OutgoingQuantity," + If(showProject, " ISNULL((SELECT pr.ProjectName FROM TblProject pr WHERE pr.ProjectID=f.ProjectID),N'') AS ProjectName,", String.Empty) + " ROW_NUMBER() OVER(ORDER BY f.DocumentDate DESC,f.FatoraID DESC,h.IDNumber DESC) AS RowNo FROM TblFatoraHaraka h JOIN TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN TblSheet s ON s.SheetID=h.DocumentType LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType LEFT JOIN TblItem i ON i.ItemID=h.ItemID LEFT JOIN TblStore st ON st.StoreID=h.StoreID WHERE" + filter + ") SELECT RecordID,SheetID,BaseDocumentType,DocumentNo,DocumentDate,SheetName,DocumentTypeName,ItemName,StoreName,IncomingQuantity,OutgoingQuantity" + If(showProject, ",ProjectName", String.Empty) + " FROM InventoryMovement WHERE RowNo BETWEEN " + startRow.ToString(CultureInfo.InvariantCulture) + " AND " + endRow.ToString(CultureInfo.InvariantCulture) + " ORDER BY RowNo"
        ' The count statement comes first and the page second, matching the table indexes read
        ' below. Both run with the same parameter set.
        Dim dataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(New String() {countSql, pageSql}, QueryParameters(context), 45, cancellationToken)
        Dim countTable = GetTable(dataSet, 0)
        ' An empty count result reaches ReadDecimal as Nothing and becomes 0.
        page.TotalRows = Convert.ToInt32(ReadDecimal(If(countTable.Rows.Count = 0, Nothing, countTable.Rows(0)), "TotalRows"))
        page.Rows = GetTable(dataSet, 1)
        page.Columns = BuildMovementColumns(showProject)
        Return page
    End Function

    ''' <summary>
    ''' A user locked to one store gets just that store. Everyone else gets a synthetic StoreID 0
    ''' row followed by every store, and 0 is the value GetScopedStoreID treats as no store
    ''' restriction.
    ''' </summary>
    Public Shared Async Function LoadAllowedStoresAsync(ByVal cancellationToken As CancellationToken) As Task(Of DataTable)
        Dim permissionStoreID = Convert.ToInt32(ReadUserSecurityValue("StoreID", 0D)) : Dim storeChangeAllowed As Boolean = ReadUserSecurityValue("ChangeStore", 1D) <> 0D
        Dim storeAlias = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")
        Dim sql As String
        If permissionStoreID > 0 AndAlso Not storeChangeAllowed Then
            sql = "SELECT st.StoreID,ISNULL(NULLIF(st.StoreName,N''),N'المخزن') AS StoreName FROM TblStore st WHERE " + storeAlias + " AND st.StoreID=" + permissionStoreID.ToString(CultureInfo.InvariantCulture) + " ORDER BY st.StoreName,st.StoreID"
        Else
            sql = "SELECT CAST(0 AS bigint) AS StoreID,N'كل المخازن المسموحة' AS StoreName UNION ALL SELECT st.StoreID,ISNULL(NULLIF(st.StoreName,N''),N'المخزن') AS StoreName FROM TblStore st WHERE " + storeAlias + " ORDER BY StoreID"
        End If
        ' The cache key includes the user value, the permission store and the change flag, so
        ' users with different store scopes never share a cached list.
        Return Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync("SilaWorkspace.InventoryStores." + CLng(OBJ.ToDec(User, Nothing)).ToString(CultureInfo.InvariantCulture) + "." + permissionStoreID.ToString(CultureInfo.InvariantCulture) + "." + If(storeChangeAllowed, "1", "0"), sql, 30, cancellationToken)
    End Function

    ''' <summary>
    ''' Builds the shared SQL pieces and runs the metrics, trend and low-stock queries concurrently.
    ''' Each section reports its own ErrorMessage, which is copied onto the snapshot separately. A
    ''' null context returns an empty snapshot.
    ''' </summary>
    Public Shared Async Function LoadSnapshotAsync(ByVal context As SilaInventoryWorkspaceContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoInventoryWorkspaceSnapshot)
        Dim snapshot As New VelratoInventoryWorkspaceSnapshot()
        If context Is Nothing Then Return snapshot
        ' Same item-type classification as in BuildStockStatusDrilldownFilter, here on alias i.
        ' Items resolving to type 1 or 4 are excluded by itemFilter.
        Const itemTypeExpression As String = "ISNULL(TRY_CONVERT(int,NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(50),i.ItemType))),N'')),CASE WHEN LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(50),i.ItemType),N''))) IN (N'خدمة',N'خدمية') THEN 1 WHEN LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(50),i.ItemType),N''))) IN (N'إضافات',N'اضافات') THEN 4 ELSE 0 END)"
        Dim itemFilter As String = " ISNULL(i.Del,0)<>1 AND " + itemTypeExpression + " NOT IN (1,4)"
        Dim scopedStoreID As Integer = GetScopedStoreID(context.StoreID)
        ' These conditions sit in the LEFT JOIN's ON clause, so an item with no qualifying balance
        ' row survives. Its SUM is null and ISNULL makes it 0, so it counts as out of stock.
        Dim stockStorePredicate As String = " AND si.StoreID>0 AND EXISTS(SELECT 1 FROM TblStore validStockStore WHERE validStockStore.StoreID=si.StoreID)" + If(scopedStoreID > 0, " AND si.StoreID=" + scopedStoreID.ToString(CultureInfo.InvariantCulture), String.Empty)
        ' Restricts only the StoreCount subquery, which uses alias st.
        Dim storePredicate As String = If(scopedStoreID > 0, " AND st.StoreID=" + scopedStoreID.ToString(CultureInfo.InvariantCulture), String.Empty)
        ' The leading semicolon lets the CTE follow any earlier statement in a batch. Grouping by
        ' ItemMelsavelLow and ItemCost keeps them as single per-item values next to the summed
        ' balance.
        Dim stockCte As String = ";WITH StockByItem AS (SELECT i.ItemID,i.ItemName,ISNULL(i.ItemMelsavelLow,0) AS ReorderLevel, ISNULL(i.ItemCost,0) AS ItemCost,CAST(ISNULL(SUM(ISNULL(si.StoreMelsavel,0)),0) AS decimal(38,3)) AS StoreBalance FROM TblItem i LEFT JOIN TblStoreItem si ON si.ItemID=i.ItemID" + stockStorePredicate + " WHERE" + itemFilter + " GROUP BY i.ItemID,i.ItemName,i.ItemMelsavelLow,i.ItemCost) "
        ' Without amount permission the value is NULL, which reads back as 0 and is marked
        ' RestrictedByPermissions below.
        Dim inventoryValueExpression As String = If(context.CanViewAmounts, "CAST(ISNULL(SUM(StoreBalance*ItemCost),0) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        Dim storeAlias = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")
        Dim metricsSql As String = stockCte + "SELECT COUNT(1) AS ItemCount, SUM(CASE WHEN StoreBalance>0 THEN 1 ELSE 0 END) AS StockedItemCount, " + inventoryValueExpression + " AS InventoryValue, SUM(CASE WHEN StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel THEN 1 ELSE 0 END) AS LowStockCount, SUM(CASE WHEN StoreBalance<=0 THEN 1 ELSE 0 END) AS OutOfStockCount, (SELECT COUNT(1) FROM TblStore st WHERE " + storeAlias + storePredicate + ") AS StoreCount FROM StockByItem"
        Dim movementFilter As String = BuildMovementFilter(context, "f", "s")
        Dim trendSql As String = BuildInventoryTrendSql(context, movementFilter, stockCte, itemFilter, scopedStoreID)
        ' Keeps the 50 items with the largest shortage. For example, reorder level 10 with balance
        ' 4 (shortage 6) ranks ahead of reorder level 5 with balance 3 (shortage 2).
        Dim lowStockSql As String = stockCte + "SELECT TOP (50) ItemID,ISNULL(ItemName,N'') AS ItemName,StoreBalance AS ItemBalance, CAST(ReorderLevel AS decimal(38,3)) AS ReorderLevel, CAST(ReorderLevel-StoreBalance AS decimal(38,3)) AS Shortage FROM StockByItem WHERE StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel ORDER BY (ReorderLevel-StoreBalance) DESC,ItemName"
        ' Each section gets its own QueryParameters result, so the three concurrent commands never
        ' share parameter objects.
        Dim sections = Await Task.WhenAll({SilaWorkspaceSectionDataLoader.LoadAsync("Inventory.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات المخزون.", cancellationToken), SilaWorkspaceSectionDataLoader.LoadAsync("Inventory.Trend", trendSql, QueryParameters(context), "تعذر تحميل الرسم البياني للمخزون.", cancellationToken), SilaWorkspaceSectionDataLoader.LoadAsync("Inventory.LowStock", lowStockSql, QueryParameters(context), "تعذر تحميل الأصناف تحت حد الطلب.", cancellationToken)})
        ' Checked after all three sections finish, so a cancelled request does not go on to
        ' assemble the snapshot.
        cancellationToken.ThrowIfCancellationRequested()
        Dim metricsResult = sections(0), trendResult = sections(1), lowStockResult = sections(2)
        snapshot.MetricsErrorMessage = metricsResult.ErrorMessage : snapshot.TrendErrorMessage = trendResult.ErrorMessage : snapshot.LowStockErrorMessage = lowStockResult.ErrorMessage
        Dim metricsTable = metricsResult.Rows : Dim row = If(metricsTable.Rows.Count = 0, Nothing, metricsTable.Rows(0))
        ' InventoryValue availability follows CanViewAmounts, so the UI can tell a restricted 0
        ' from a real 0.
        snapshot.ItemCount = ReadDecimal(row, "ItemCount") : snapshot.StockedItemCount = ReadDecimal(row, "StockedItemCount") : snapshot.InventoryValue = ReadDecimal(row, "InventoryValue") : snapshot.InventoryValueAvailability = If(context.CanViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.RestrictedByPermissions) : snapshot.LowStockCount = ReadDecimal(row, "LowStockCount") : snapshot.OutOfStockCount = ReadDecimal(row, "OutOfStockCount") : snapshot.StoreCount = ReadDecimal(row, "StoreCount")
        snapshot.Metrics.Add(CreateMetric("ItemCount", "عدد الأصناف المخزنية", snapshot.ItemCount, VelratoWorkspaceMetricKind.Count, "COUNT(TblItem) for stock item types", "Item", False, VelratoWorkspaceMetricAvailability.Available))
        snapshot.Metrics.Add(CreateMetric("StockedItemCount", "أصناف ذات رصيد", snapshot.StockedItemCount, VelratoWorkspaceMetricKind.Count, "COUNT(items) WHERE SUM(TblStoreItem.StoreMelsavel)>0", "Item", False, VelratoWorkspaceMetricAvailability.Available))
        snapshot.Metrics.Add(CreateMetric("InventoryValue", "قيمة المخزون", snapshot.InventoryValue, VelratoWorkspaceMetricKind.Amount, "SUM(TblStoreItem.StoreMelsavel * TblItem.ItemCost)", "ItemStoreBalance", True, snapshot.InventoryValueAvailability))
        snapshot.Metrics.Add(CreateMetric("LowStockCount", "تحت حد الطلب", snapshot.LowStockCount, VelratoWorkspaceMetricKind.Count, "COUNT(items) WHERE StoreBalance>0 AND ReorderLevel>0 AND StoreBalance<=ReorderLevel", "Item", False, VelratoWorkspaceMetricAvailability.Available))
        snapshot.Metrics.Add(CreateMetric("OutOfStockCount", "صفرية أو سالبة", snapshot.OutOfStockCount, VelratoWorkspaceMetricKind.Count, "COUNT(items) WHERE StoreBalance<=0", "Item", False, VelratoWorkspaceMetricAvailability.Available))
        snapshot.Metrics.Add(CreateMetric("StoreCount", "المخازن الفعلية", snapshot.StoreCount, VelratoWorkspaceMetricKind.Count, "COUNT(TblStore) within user store scope", "Store", False, VelratoWorkspaceMetricAvailability.Available))
        ' The binding and title are derived from the same AnalysisDimension that chose the trend
        ' SQL, so the column names and captions match the returned table.
        snapshot.Trend = trendResult.Rows : snapshot.TrendBinding = BuildTrendBinding(context.AnalysisDimension) : snapshot.TrendTitle = GetTrendTitle(context.AnalysisDimension) : snapshot.LowStockItems = lowStockResult.Rows : snapshot.LowStockColumns = BuildLowStockColumns()
        Return snapshot
    End Function

End Class
