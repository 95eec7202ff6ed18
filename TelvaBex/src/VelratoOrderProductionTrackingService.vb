' Builds a per-order-line production tracking table from the database. Load opens a short-lived
' connection only to run ReadSchema. BuildSql then writes one parameterised query that adapts to
' whichever tables and columns exist, and VelratoReadOnlyDataLoader runs it. Shape turns the raw
' rows into the fixed layout defined by EmptyTable. Quantities come from two sources: link totals
' keyed by order line, and legacy document totals keyed by order and item. AllocateInLineOrder
' spreads the legacy totals over the lines of the same item. SchemaProbe carries the probe results
' from ReadSchema into both BuildSql and Shape, so all three steps agree on which columns are
' present.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Only shared members exist, so every call goes through the class name and no instance state is
''' kept between calls.
''' </summary>
Public NotInheritable Class VelratoOrderProductionTrackingService
    ''' <summary>
    ''' Key for ExtendedProperties in EmptyTable, set to whether the Gallalor item and tons columns
    ''' were added to the table.
    ''' </summary>
    Public Const GallalorProperty As String = "VelratoGallalor"
    ''' <summary>
    ''' Key for ExtendedProperties in EmptyTable, set to the showValues flag the table was built
    ''' with.
    ''' </summary>
    Public Const ValuesProperty As String = "VelratoValues"
    ''' <summary>
    ''' The same list drives the TblItem existence probe in ReadSchema, the select list in BuildSql
    ''' and the result columns in EmptyTable and Shape. Each entry must therefore be a TblItem
    ''' column name.
    ''' </summary>
    Public Shared ReadOnly GallalorItemColumns() As String = {"ItemMasaha", "ItemKham1Wazn", "ItemKham2Wazn", "ItemKham3Wazn", "ItemTadlee", "ItemSenf", "ItemAltol", "ItemAlard", "ItemAlertefa"}
    ''' <summary>
    ''' Must be a subset of GallalorItemColumns. Every other item column is treated as Decimal.
    ''' </summary>
    Friend Shared ReadOnly GallalorTextColumns() As String = {"ItemTadlee", "ItemSenf"}

    ''' <summary>
    ''' Holds the one-row result of ReadSchema. If the probe returns no row, every flag stays False,
    ''' and BuildSql then emits placeholders instead of the optional tables and columns.
    ''' </summary>
    Private NotInheritable Class SchemaProbe
        Public Gallalor As Boolean
        Public HasLinks As Boolean
        Public HasOrderState As Boolean
        Public HasHeaderExpected As Boolean
        Public HasLineExpected As Boolean
        Public HasEstelamType As Boolean
        Public HasBranch As Boolean
        Public HasGarmetraAmal As Boolean
        Public HasWorkOrderLink As Boolean
        Public HasOldWorkOrderLink As Boolean
        ''' <summary>
        ''' Holds only those GallalorItemColumns entries that actually exist in dbo.TblItem,
        ''' compared case-insensitively.
        ''' </summary>
        Public ReadOnly ItemColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    End Class

    ''' <summary>
    ''' Private so the class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shares a total that is recorded per order and item across that item's lines in IDNumber
    ''' order. previous is the summed quantity of the earlier lines of the same item. Example with
    ''' lines of 100 and 80: a total of 150 gives 100 then 50 (last line). A total of 250 gives 100
    ''' then 150, because the last line absorbs any excess. A total of 90 gives 90 then 0. A
    ''' negative lineQty counts as 0.
    ''' </summary>
    Friend Shared Function AllocateInLineOrder(total As Decimal, previous As Decimal, lineQty As Decimal, isLast As Boolean) As Decimal
        Dim remaining = total - previous : If remaining <= 0D Then Return 0D
        If isLast Then Return remaining
        Return Math.Min(remaining, Math.Max(0D, lineQty))
    End Function

    ''' <summary>
    ''' Result is rounded to 6 decimals. Example: weights 10, 20 and 10, masaha 2 and base quantity
    ''' 500 give (10+20+13.5)*2*500/1000000 = 0.0435.
    ''' </summary>
    Public Shared Function Tons(kham1Wazn As Decimal, kham2Wazn As Decimal, kham3Wazn As Decimal, masaha As Decimal, baseQuantity As Decimal) As Decimal
        Return Decimal.Round((kham1Wazn + kham2Wazn + (1.35D * kham3Wazn)) * masaha * baseQuantity / 1000000D, 6)
    End Function

    ''' <summary>
    ''' Reads the in-memory settings row from TelvaBexModule.ProgDr, not the database. The result is
    ''' True only when the SystemEdit_PelteZa column exists and converts to exactly 1. Any
    ''' conversion error falls through to False.
    ''' </summary>
    Public Shared Function GallalorCustomizationOn() As Boolean
        Try
            Dim pr = TelvaBexModule.ProgDr
            If pr Is Nothing OrElse pr.Table Is Nothing OrElse Not pr.Table.Columns.Contains("SystemEdit_PelteZa") Then Return False
            Dim value = pr("SystemEdit_PelteZa")
            Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Convert.ToDecimal(value, CultureInfo.InvariantCulture) = 1D
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' schema.Gallalor, read from the database, decides the Gallalor columns here.
    ''' GallalorCustomizationOn does not.
    ''' </summary>
    Public Shared Function Load(connectionString As String, filter As SilaOrderProductionTrackingFilter, Optional showValues As Boolean = False) As DataTable
        ' A missing filter becomes a default one, so BuildSql can read its members without null
        ' checks.
        If filter Is Nothing Then filter = New SilaOrderProductionTrackingFilter()
        ' With no connection the caller still gets the full non-Gallalor column set.
        If String.IsNullOrWhiteSpace(connectionString) Then Return EmptyTable(False, showValues)

        Dim schema As SchemaProbe
        Dim parameters As List(Of SqlParameter)
        ' This connection is used only for the schema probe and is closed before the main query
        ' runs under the loader's own connection.
        Using c As New SqlConnection(connectionString)
            c.Open()
            schema = ReadSchema(c)
        End Using
        ' BuildSql fills this list as a side effect, so it must exist before the call.
        parameters = New List(Of SqlParameter)()
        Dim raw = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(BuildSql(schema, filter, showValues, parameters), 120, connectionString, parameters)
        Return Shape(raw, schema, showValues)
    End Function

    Private Shared Function ReadSchema(connection As SqlConnection) As SchemaProbe
        ' Produces one CASE expression per item column, aliased Has_<column>. The loop at the end
        ' of ReadSchema reads those aliases back.
        Dim itemProbe = String.Join(",", GallalorItemColumns.Select(Function(column) "CASE WHEN COL_LENGTH(N'dbo.TblItem',N'" & column & "') IS NULL THEN 0 ELSE 1 END AS [Has_" & column & "]").ToArray())
        ' SystemEdit_PelteZa is read through sp_executesql only when COL_LENGTH finds it. A direct
        ' reference to a missing column would make SQL Server reject the whole batch. When the
        ' column is missing, @gallalor stays 0.
        Dim table = SilaOrderWorkflowSql.Query(connection, Nothing, "DECLARE @gallalor int=0; IF COL_LENGTH(N'dbo.TblProgSetting',N'SystemEdit_PelteZa') IS NOT NULL EXEC sys.sp_executesql N'SELECT @v=ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(SystemEdit_PelteZa,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0),0)',N'@v int OUTPUT',@v=@gallalor OUTPUT; SELECT @gallalor AS Gallalor,CASE WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL THEN 0 ELSE 1 END AS HasLinks,CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'OrderState') IS NULL THEN 0 ELSE 1 END AS HasOrderState,CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'ExpectedDate') IS NULL THEN 0 ELSE 1 END AS HasHeaderExpected,CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'ExpectedDate') IS NULL THEN 0 ELSE 1 END AS HasLineExpected,CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'EstelamType') IS NULL THEN 0 ELSE 1 END AS HasEstelamType,CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'BranchID') IS NULL THEN 0 ELSE 1 END AS HasBranch,CASE WHEN OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NULL THEN 0 ELSE 1 END AS HasGarmetraAmal,CASE WHEN COL_LENGTH(N'dbo.TblGarmetraAmal',N'OrderFatoraID') IS NULL OR COL_LENGTH(N'dbo.TblGarmetraAmal',N'OrderSheetID') IS NULL THEN 0 ELSE 1 END AS HasWorkOrderLink,CASE WHEN COL_LENGTH(N'dbo.TblGarmetraAmal',N'FatoraType') IS NULL OR COL_LENGTH(N'dbo.TblGarmetraAmal',N'FatoraID') IS NULL THEN 0 ELSE 1 END AS HasOldWorkOrderLink," & itemProbe)
        Dim schema As New SchemaProbe()
        ' An empty probe result leaves every flag False.
        If table.Rows.Count = 0 Then Return schema
        Dim row = table.Rows(0)
        schema.Gallalor = SilaOrderWorkflowSql.ToInt(row("Gallalor")) = 1
        schema.HasLinks = SilaOrderWorkflowSql.ToInt(row("HasLinks")) = 1
        schema.HasOrderState = SilaOrderWorkflowSql.ToInt(row("HasOrderState")) = 1
        schema.HasHeaderExpected = SilaOrderWorkflowSql.ToInt(row("HasHeaderExpected")) = 1
        schema.HasLineExpected = SilaOrderWorkflowSql.ToInt(row("HasLineExpected")) = 1
        schema.HasEstelamType = SilaOrderWorkflowSql.ToInt(row("HasEstelamType")) = 1
        schema.HasBranch = SilaOrderWorkflowSql.ToInt(row("HasBranch")) = 1
        schema.HasGarmetraAmal = SilaOrderWorkflowSql.ToInt(row("HasGarmetraAmal")) = 1
        ' Link flags count only when TblGarmetraAmal itself exists.
        schema.HasWorkOrderLink = schema.HasGarmetraAmal AndAlso SilaOrderWorkflowSql.ToInt(row("HasWorkOrderLink")) = 1
        schema.HasOldWorkOrderLink = schema.HasGarmetraAmal AndAlso SilaOrderWorkflowSql.ToInt(row("HasOldWorkOrderLink")) = 1
        ' Adds each Gallalor item column that the probe found in TblItem.
        For Each column In GallalorItemColumns
            If SilaOrderWorkflowSql.ToInt(row("Has_" & column)) = 1 Then schema.ItemColumns.Add(column)
        Next
        Return schema
    End Function

    Private Shared Function BuildSql(schema As SchemaProbe, filter As SilaOrderProductionTrackingFilter, showValues As Boolean, parameters As List(Of SqlParameter)) As String
        ' The delete condition is always present, so the later AND join never produces an empty
        ' WHERE clause.
        Dim conditions As New List(Of String)() From {"ISNULL(f.Del,0)<>1"}
        If filter.FromDate.HasValue Then conditions.Add("f.DocumentDate>=@from")
        ' @to is set to ToDate plus one day, so the end date is exclusive in SQL but includes the
        ' whole of ToDate. For example, ToDate on the 10th becomes DocumentDate < the 11th.
        If filter.ToDate.HasValue Then conditions.Add("f.DocumentDate<@to")
        If filter.TreeID > 0 Then conditions.Add("ISNULL(f.TreeID,0)=@tree")
        ' When TblFatora has no BranchID column, a branch filter is dropped rather than failing.
        If filter.BranchID > 0 AndAlso schema.HasBranch Then conditions.Add("ISNULL(f.BranchID,0)=@branch")
        ' Open maps to OrderState 0 or 1 and Closed to 2 or 3. Any other State value adds no
        ' condition.
        If schema.HasOrderState Then
            If filter.State = VelratoOrderProductionStateFilter.Open Then conditions.Add("CONVERT(int,ISNULL(f.OrderState,0)) IN (0,1)")
            If filter.State = VelratoOrderProductionStateFilter.Closed Then conditions.Add("CONVERT(int,ISNULL(f.OrderState,0)) IN (2,3)")
        ElseIf filter.State = VelratoOrderProductionStateFilter.Closed Then
            conditions.Add("1=0")
        End If
        ' When EstelamType is missing, every target document counts as Est 0. This affects the nat
        ' CTE.
        Dim estelamExpression = If(schema.HasEstelamType, "CONVERT(int,ISNULL(f.EstelamType,0))", "CONVERT(int,0)")
        Dim nat As String
        If schema.HasLinks Then
            ' Per source order line, sums link quantities signed -1 when the target sheet's
            ' DocumentType is 3 or 4. LinkKind 4 goes to Under when Est is 1 and to Prod
            ' otherwise. ProdPosted and the LinkKind 1 and 2 totals count only targets whose
            ' DocumentWait is not 1. Links whose target header is deleted or missing drop out,
            ' because the CROSS APPLY then returns no row.
            nat = "nat AS (SELECT k.SourceDocType,k.SourceFatoraID,k.SourceLineID,SUM(CASE WHEN k.LinkKind=4 AND t.Est<>1 THEN k.Qty*t.Sg ELSE 0 END) AS Prod,SUM(CASE WHEN k.LinkKind=4 AND t.Est<>1 AND t.Wait=0 THEN k.Qty*t.Sg ELSE 0 END) AS ProdPosted,SUM(CASE WHEN k.LinkKind=4 AND t.Est=1 THEN k.Qty*t.Sg ELSE 0 END) AS Under,SUM(CASE WHEN k.LinkKind=1 AND t.Wait=0 THEN k.Qty*t.Sg ELSE 0 END) AS Deliv,SUM(CASE WHEN k.LinkKind=2 AND t.Wait=0 THEN k.Qty*t.Sg ELSE 0 END) AS Bill FROM dbo.TblDocumentLink k JOIN ord o ON o.SheetID=k.SourceDocType AND o.FatoraID=k.SourceFatoraID CROSS APPLY (SELECT TOP(1) CASE WHEN ISNULL(f.DocumentWait,0)=1 THEN 1 ELSE 0 END AS Wait,CASE WHEN ts.DocumentType IN (3,4) THEN -1 ELSE 1 END AS Sg," & estelamExpression & " AS Est FROM dbo.TblFatora f LEFT JOIN dbo.TblSheet ts ON ts.SheetID=f.DocumentType WHERE f.DocumentType=k.TargetDocType AND f.FatoraID=k.TargetFatoraID AND ISNULL(f.Del,0)<>1 ORDER BY f.IDNumber) t WHERE k.Del=0 GROUP BY k.SourceDocType,k.SourceFatoraID,k.SourceLineID), "
        Else
            ' An always-empty CTE with the same column names and types keeps the later LEFT JOIN
            ' valid. Every Nat value then becomes 0 through ISNULL.
            nat = "nat AS (SELECT CONVERT(bigint,0) AS SourceDocType,CONVERT(bigint,0) AS SourceFatoraID,CONVERT(bigint,0) AS SourceLineID,CONVERT(decimal(18,3),0) AS Prod,CONVERT(decimal(18,3),0) AS ProdPosted,CONVERT(decimal(18,3),0) AS Under,CONVERT(decimal(18,3),0) AS Deliv,CONVERT(decimal(18,3),0) AS Bill WHERE 1=0), "
        End If
        Dim work As String
        ' The links list ends up with one or both match conditions, joined with OR.
        If schema.HasWorkOrderLink OrElse schema.HasOldWorkOrderLink Then
            Dim links As New List(Of String)()
            If schema.HasWorkOrderLink Then links.Add("(a.OrderSheetID=o.SheetID AND a.OrderFatoraID=o.FatoraID)")
            If schema.HasOldWorkOrderLink Then links.Add("(a.FatoraType=o.SheetID AND a.FatoraID=o.FatoraID)")
            ' A link through OrderSheetID and OrderFatoraID wins over the older FatoraType link.
            ' Among equal links the highest GarmetraAmalID is used.
            work = "OUTER APPLY (SELECT TOP(1) a.GarmetraAmalID,ISNULL(a.GarmetraAmalName,N'') AS GarmetraAmalName FROM dbo.TblGarmetraAmal a WHERE ISNULL(a.Del,0)<>1 AND (" & String.Join(" OR ", links.ToArray()) & ") ORDER BY " & If(schema.HasWorkOrderLink, "CASE WHEN a.OrderFatoraID=o.FatoraID AND a.OrderSheetID=o.SheetID THEN 0 ELSE 1 END,", "") & "a.GarmetraAmalID DESC) w "
        Else
            ' Always yields exactly one row with ID 0 and an empty name, so the select list can
            ' reference w either way.
            work = "OUTER APPLY (SELECT CONVERT(bigint,0) AS GarmetraAmalID,CONVERT(nvarchar(200),N'') AS GarmetraAmalName) w "
        End If
        Dim itemColumns = ""
        ' Gallalor columns are added only when the database setting is 1.
        If schema.Gallalor Then
            For Each column In GallalorItemColumns
                ' Text columns are cast to nvarchar(200) and the rest are left numeric, matching
                ' the column types EmptyTable creates.
                Dim textColumn = Array.Exists(GallalorTextColumns, Function(name) String.Equals(name, column, StringComparison.OrdinalIgnoreCase))
                ' A missing TblItem column becomes a typed NULL, so Shape can read every Gallalor
                ' column by name either way.
                Dim expression = If(schema.ItemColumns.Contains(column), If(textColumn, "CONVERT(nvarchar(200),i.[" & column & "])", "i.[" & column & "]"), If(textColumn, "CONVERT(nvarchar(200),NULL)", "CONVERT(decimal(18,4),NULL)"))
                ' The leading comma is needed because these columns follow LegReturn in the final
                ' select list.
                itemColumns &= "," & expression & " AS [" & column & "]"
            Next
        End If
        ' Starting with 1=1 keeps the WHERE clause valid when no item filter applies.
        Dim itemConditions As New List(Of String)() From {"1=1"}
        ' Uses the same trimmed ItemType test as the IsProduct column, so ProductLinesOnly keeps
        ' exactly the rows with IsProduct = 1.
        If filter.ProductLinesOnly Then itemConditions.Add("LTRIM(RTRIM(CONVERT(nvarchar(20),i.ItemType)))=N'3'")
        If filter.ItemID > 0 Then itemConditions.Add("s.ItemID=@item")
        ' The CTE chain runs as follows. books picks DocumentType 17 sheets, optionally limited to
        ' @sheet, to the sheets of the user's group, and by SheetCondition, which is appended
        ' verbatim and must continue that WHERE clause. ord keeps headers passing the conditions.
        ' lines keeps item rows that are not IsEntajRow, with a zero or null UnitKmia treated as
        ' 1. seq adds PrevQty and IsLastOfItem, which AllocateInLineOrder needs. leg sums legacy
        ' Kmia per order and item. Rows are ordered newest first.
        Dim sql = "WITH books AS (SELECT SheetID,ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=17" & If(filter.SheetID > 0, " AND SheetID=@sheet", "") & If(filter.UserNo <> 0, " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))", "") & If(String.IsNullOrWhiteSpace(filter.SheetCondition), "", " " & filter.SheetCondition.Trim()) & "), ord AS (SELECT f.DocumentType AS SheetID,f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo,f.DocumentDate," & If(schema.HasHeaderExpected, "f.ExpectedDate", "CONVERT(date,NULL)") & " AS HeaderExpected,ISNULL(f.TreeID,0) AS TreeID," & If(schema.HasOrderState, "CONVERT(int,ISNULL(f.OrderState,0))", "CONVERT(int,0)") & " AS OrderState,b.SheetName FROM dbo.TblFatora f JOIN books b ON b.SheetID=f.DocumentType WHERE " & String.Join(" AND ", conditions.ToArray()) & "), lines AS (SELECT h.DocumentType,h.FatoraID,h.IDNumber,ISNULL(h.ItemID,0) AS ItemID,ISNULL(h.ItemName,N'') AS ItemName,ISNULL(h.UnitID,0) AS UnitID,CONVERT(decimal(18,3),ISNULL(NULLIF(h.UnitKmia,0),1)) AS UnitFactor," & SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty," & If(showValues, "CONVERT(decimal(21,6),ISNULL(h.Sar,0))", "CONVERT(decimal(21,6),0)") & " AS LinePrice," & If(schema.HasLineExpected, "h.ExpectedDate", "CONVERT(date,NULL)") & " AS LineExpected FROM dbo.TblFatoraHaraka h JOIN ord o ON o.SheetID=h.DocumentType AND o.FatoraID=h.FatoraID WHERE ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0), seq AS (SELECT l.*,ISNULL(SUM(l.Qty) OVER (PARTITION BY l.DocumentType,l.FatoraID,l.ItemID ORDER BY l.IDNumber ROWS BETWEEN UNBOUNDED PRECEDING AND 1 PRECEDING),0) AS PrevQty,CASE WHEN ROW_NUMBER() OVER (PARTITION BY l.DocumentType,l.FatoraID,l.ItemID ORDER BY l.IDNumber DESC)=1 THEN 1 ELSE 0 END AS IsLastOfItem FROM lines l), " & nat & "legdoc AS (" & VelratoOrderLegacyLinkService.LegacyDocumentsSql("ord", "SheetID", "FatoraID", schema.HasLinks, schema.HasEstelamType) & "), leg AS (SELECT d.OrderSheetID,d.OrderFatoraID,y.ItemID,SUM(CASE WHEN d.BookType=16 AND d.Est=0 THEN CONVERT(decimal(18,3),y.Kmia) ELSE 0 END) AS LProd,SUM(CASE WHEN d.BookType=16 AND d.Est=1 THEN CONVERT(decimal(18,3),y.Kmia) ELSE 0 END) AS LUnder,SUM(CASE WHEN d.BookType=15 THEN CONVERT(decimal(18,3),y.Kmia) ELSE 0 END) AS LDeliv,SUM(CASE WHEN d.BookType=1 THEN CONVERT(decimal(18,3),y.Kmia) ELSE 0 END) AS LInvoice,SUM(CASE WHEN d.BookType=3 THEN CONVERT(decimal(18,3),y.Kmia) ELSE 0 END) AS LReturn FROM legdoc d JOIN dbo.TblFatoraHaraka y ON y.DocumentType=d.DocumentType AND y.FatoraID=d.FatoraID WHERE ISNULL(y.ItemID,0)<>0 AND ISNULL(y.Kmia,0)>0 GROUP BY d.OrderSheetID,d.OrderFatoraID,y.ItemID) SELECT s.DocumentType AS OrderSheetID,s.FatoraID AS OrderFatoraID,s.IDNumber AS LineID,o.DocumentNo AS OrderNo,o.SheetName AS OrderSheetName,o.DocumentDate AS OrderDate,COALESCE(s.LineExpected,o.HeaderExpected) AS ExpectedDate,o.TreeID AS CustomerID,ISNULL(tr.TreeName,N'') AS CustomerName,o.OrderState,CONVERT(bigint,ISNULL(w.GarmetraAmalID,0)) AS WorkOrderID,ISNULL(w.GarmetraAmalName,N'') AS WorkOrderName,s.ItemID,s.ItemName,ISNULL(u.UnitName,N'') AS UnitName,s.UnitFactor,s.Qty AS OrderedBase,s.LinePrice,s.PrevQty,s.IsLastOfItem,CONVERT(int,CASE WHEN LTRIM(RTRIM(CONVERT(nvarchar(20),i.ItemType)))=N'3' THEN 1 ELSE 0 END) AS IsProduct,ISNULL(n.Prod,0) AS NatProd,ISNULL(n.ProdPosted,0) AS NatProdPosted,ISNULL(n.Under,0) AS NatUnder,ISNULL(n.Deliv,0) AS NatDeliv,ISNULL(n.Bill,0) AS NatBill,CONVERT(int,CASE WHEN g.OrderFatoraID IS NULL THEN 0 ELSE 1 END) AS HasLegacy,ISNULL(g.LProd,0) AS LegProd,ISNULL(g.LUnder,0) AS LegUnder,ISNULL(g.LDeliv,0) AS LegDeliv,ISNULL(g.LInvoice,0) AS LegInvoice,ISNULL(g.LReturn,0) AS LegReturn" & itemColumns & " FROM seq s JOIN ord o ON o.SheetID=s.DocumentType AND o.FatoraID=s.FatoraID LEFT JOIN nat n ON n.SourceDocType=s.DocumentType AND n.SourceFatoraID=s.FatoraID AND n.SourceLineID=s.IDNumber LEFT JOIN leg g ON g.OrderSheetID=s.DocumentType AND g.OrderFatoraID=s.FatoraID AND g.ItemID=s.ItemID LEFT JOIN dbo.TblItem i ON i.ItemID=s.ItemID LEFT JOIN dbo.TblUnity u ON u.UnitID=s.UnitID LEFT JOIN dbo.TblTree tr ON tr.TreeID=o.TreeID " & work & "WHERE " & String.Join(" AND ", itemConditions.ToArray()) & " ORDER BY o.DocumentDate DESC,o.FatoraID DESC,s.IDNumber"
        ' All seven parameters are always added, whether or not the SQL uses them. Only the date
        ' part of FromDate is kept.
        parameters.Add(New SqlParameter("@from", SqlDbType.Date) With {.Value = If(filter.FromDate.HasValue, CType(filter.FromDate.Value.Date, Object), DBNull.Value)})
        ' A missing bound is sent as DBNull. In that case the matching condition was never added
        ' to the SQL.
        parameters.Add(New SqlParameter("@to", SqlDbType.Date) With {.Value = If(filter.ToDate.HasValue, CType(filter.ToDate.Value.Date.AddDays(1), Object), DBNull.Value)})
        parameters.Add(New SqlParameter("@tree", SqlDbType.BigInt) With {.Value = filter.TreeID})
        parameters.Add(New SqlParameter("@branch", SqlDbType.BigInt) With {.Value = filter.BranchID})
        parameters.Add(New SqlParameter("@sheet", SqlDbType.BigInt) With {.Value = filter.SheetID})
        parameters.Add(New SqlParameter("@user", SqlDbType.BigInt) With {.Value = filter.UserNo})
        parameters.Add(New SqlParameter("@item", SqlDbType.BigInt) With {.Value = filter.ItemID})
        Return sql
    End Function

    ''' <summary>
    ''' Works in base units throughout and converts to order units only when writing, through
    ''' SetQuantity.
    ''' </summary>
    Private Shared Function Shape(raw As DataTable, schema As SchemaProbe, showValues As Boolean) As DataTable
        Dim result = EmptyTable(schema.Gallalor, showValues)
        ' Captured once, so every row in the batch is judged late against the same date.
        Dim today = DateTime.Today
        ' Suspends constraint and index maintenance while the rows are added. EndLoadData below
        ' resumes it.
        result.BeginLoadData()
        For Each source As DataRow In raw.Rows
            Dim factor = SilaOrderWorkflowSql.ToDec(source("UnitFactor"))
            ' A zero or negative factor becomes 1, which avoids division by zero in SetQuantity
            ' and BilledValue.
            If factor <= 0D Then factor = 1D
            Dim orderedBase = SilaOrderWorkflowSql.ToDec(source("OrderedBase"))
            Dim previous = SilaOrderWorkflowSql.ToDec(source("PrevQty"))
            Dim isLast = SilaOrderWorkflowSql.ToInt(source("IsLastOfItem")) = 1
            Dim hasLegacy = SilaOrderWorkflowSql.ToInt(source("HasLegacy")) = 1
            ' Legacy totals arrive per order and item, so each line takes its share in line order.
            ' With total 150 and lines of 100 and 80, the first line gets 100 and the second gets
            ' 50.
            Dim legProduced = If(hasLegacy, AllocateInLineOrder(SilaOrderWorkflowSql.ToDec(source("LegProd")), previous, orderedBase, isLast), 0D)
            Dim legUnder = If(hasLegacy, AllocateInLineOrder(SilaOrderWorkflowSql.ToDec(source("LegUnder")), previous, orderedBase, isLast), 0D)
            Dim legDelivered = If(hasLegacy, AllocateInLineOrder(SilaOrderWorkflowSql.ToDec(source("LegDeliv")), previous, orderedBase, isLast), 0D)
            ' Returns are subtracted from invoices before allocation. For example, invoices of 120
            ' and returns of 20 share out 100.
            Dim legBilled = If(hasLegacy, AllocateInLineOrder(SilaOrderWorkflowSql.ToDec(source("LegInvoice")) - SilaOrderWorkflowSql.ToDec(source("LegReturn")), previous, orderedBase, isLast), 0D)
            Dim produced = SilaOrderWorkflowSql.ToDec(source("NatProd")) + legProduced
            ' Every allocated legacy production quantity counts as posted, in addition to the
            ' linked posted quantity.
            Dim producedPosted = SilaOrderWorkflowSql.ToDec(source("NatProdPosted")) + legProduced
            Dim under = Math.Max(0D, SilaOrderWorkflowSql.ToDec(source("NatUnder")) + legUnder)
            Dim delivered = Math.Max(0D, SilaOrderWorkflowSql.ToDec(source("NatDeliv")) + legDelivered)
            Dim billed = Math.Max(0D, SilaOrderWorkflowSql.ToDec(source("NatBill")) + legBilled)
            ' Clamped after adding, because signed link sums can be negative.
            produced = Math.Max(0D, produced) : producedPosted = Math.Max(0D, producedPosted)
            ' For example, ordered 100, produced 60 and under process 15 leave 25. The result
            ' never goes below 0.
            Dim remaining = Math.Max(0D, orderedBase - produced - Math.Max(0D, under))
            ' Produced and posted quantity not yet delivered. For example, 60 posted and 45
            ' delivered give 15.
            Dim inStore = Math.Max(0D, producedPosted - delivered)
            Dim deliveredNotBilled = Math.Max(0D, delivered - billed)
            Dim row = result.NewRow()
            row("OrderSheetID") = SilaOrderWorkflowSql.ToLong(source("OrderSheetID")) : row("OrderFatoraID") = SilaOrderWorkflowSql.ToLong(source("OrderFatoraID")) : row("LineID") = SilaOrderWorkflowSql.ToLong(source("LineID"))
            ' A blank document number is replaced by the FatoraID text.
            Dim documentNo = Convert.ToString(source("OrderNo"), CultureInfo.InvariantCulture).Trim() : row("OrderNo") = If(documentNo = String.Empty, SilaOrderWorkflowSql.ToLong(source("OrderFatoraID")).ToString(CultureInfo.InvariantCulture), documentNo)
            row("OrderSheetName") = Convert.ToString(source("OrderSheetName"), CultureInfo.InvariantCulture).Trim() : row("OrderDate") = source("OrderDate") : row("ExpectedDate") = source("ExpectedDate")
            row("CustomerID") = SilaOrderWorkflowSql.ToLong(source("CustomerID")) : row("CustomerName") = Convert.ToString(source("CustomerName"), CultureInfo.InvariantCulture).Trim()
            row("WorkOrderID") = SilaOrderWorkflowSql.ToLong(source("WorkOrderID")) : row("WorkOrderName") = Convert.ToString(source("WorkOrderName"), CultureInfo.InvariantCulture).Trim()
            ' The caption comes from VelratoOrderWorkflowScreenService for the same integer state.
            Dim state = SilaOrderWorkflowSql.ToInt(source("OrderState")) : row("OrderState") = state : row("StateCaption") = VelratoOrderWorkflowScreenService.OrderStateCaption(CType(state, SilaOrderState))
            row("ItemID") = SilaOrderWorkflowSql.ToLong(source("ItemID")) : row("ItemName") = Convert.ToString(source("ItemName"), CultureInfo.InvariantCulture).Trim() : row("UnitName") = Convert.ToString(source("UnitName"), CultureInfo.InvariantCulture).Trim() : row("UnitFactor") = factor : row("IsProduct") = SilaOrderWorkflowSql.ToInt(source("IsProduct")) = 1
            ' Each call writes both <name>Base and the value in order units.
            SetQuantity(row, "Ordered", orderedBase, factor) : SetQuantity(row, "Produced", produced, factor) : SetQuantity(row, "ProducedPosted", producedPosted, factor) : SetQuantity(row, "UnderProcess", under, factor)
            SetQuantity(row, "Remaining", remaining, factor) : SetQuantity(row, "InStoreForOrder", inStore, factor) : SetQuantity(row, "Delivered", delivered, factor) : SetQuantity(row, "DeliveredNotBilled", deliveredNotBilled, factor) : SetQuantity(row, "Billed", billed, factor)
            If showValues Then
                Dim price = SilaOrderWorkflowSql.ToDec(source("LinePrice"))
                row("OrderPrice") = Decimal.Round(price, 3)
                ' For example, 24 billed in base units with factor 12 and price 5 gives 24*5/12 =
                ' 10.000.
                row("BilledValue") = Decimal.Round(billed * price / factor, 3)
            Else
                ' The columns always exist. When values are hidden they are simply left null.
                row("OrderPrice") = DBNull.Value : row("BilledValue") = DBNull.Value
            End If
            ' A line whose order has legacy documents is marked only when at least one allocated
            ' legacy share for that line is nonzero.
            row("LegacyLinked") = If(hasLegacy AndAlso (legProduced <> 0D OrElse legUnder <> 0D OrElse legDelivered <> 0D OrElse legBilled <> 0D), 1, 0)
            Dim expected = source("ExpectedDate")
            ' A line counts as late only when quantity remains, the state is neither 2 nor 3, and
            ' a line or header expected date exists that is before today.
            row("IsLate") = remaining > 0D AndAlso state <> 2 AndAlso state <> 3 AndAlso Not IsDBNull(expected) AndAlso Convert.ToDateTime(expected, CultureInfo.InvariantCulture).Date < today
            If schema.Gallalor Then
                For Each column In GallalorItemColumns
                    ' Text columns become trimmed strings, with null turned into an empty string.
                    ' Numeric columns go through DecimalOrNull.
                    If Array.Exists(GallalorTextColumns, Function(name) String.Equals(name, column, StringComparison.OrdinalIgnoreCase)) Then row(column) = If(IsDBNull(source(column)), String.Empty, Convert.ToString(source(column), CultureInfo.InvariantCulture).Trim()) Else row(column) = DecimalOrNull(source(column))
                Next
                ' Missing or unconvertible values become 0, so the tons are still computed.
                Dim kham1 = GallalorNumber(source, "ItemKham1Wazn") : Dim kham2 = GallalorNumber(source, "ItemKham2Wazn") : Dim kham3 = GallalorNumber(source, "ItemKham3Wazn") : Dim masaha = GallalorNumber(source, "ItemMasaha")
                ' Tons are computed from base quantities, not from values in order units.
                row("TonsProduced") = Tons(kham1, kham2, kham3, masaha, produced) : row("TonsRemaining") = Tons(kham1, kham2, kham3, masaha, remaining)
            End If
            result.Rows.Add(row)
        Next
        ' AcceptChanges marks every added row as Unchanged before the table is returned.
        result.EndLoadData() : result.AcceptChanges()
        Return result
    End Function

    ''' <summary>
    ''' For example, 25 base with factor 12 stores 25.000 and 2.083. The factor must be nonzero,
    ''' which Shape guarantees.
    ''' </summary>
    Private Shared Sub SetQuantity(row As DataRow, name As String, baseQuantity As Decimal, factor As Decimal)
        row(name & "Base") = Decimal.Round(baseQuantity, 3) : row(name) = Decimal.Round(baseQuantity / factor, 3)
    End Sub

    ''' <summary>
    ''' Turns null or unconvertible values into 0 for the tons calculation.
    ''' </summary>
    Private Shared Function GallalorNumber(source As DataRow, column As String) As Decimal
        Dim value = DecimalOrNull(source(column))
        Return If(IsDBNull(value), 0D, CType(value, Decimal))
    End Function

    ''' <summary>
    ''' Format, cast and overflow failures become DBNull. Any other exception is passed on to the
    ''' caller.
    ''' </summary>
    Private Shared Function DecimalOrNull(value As Object) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        Try
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch ex As FormatException
            Return DBNull.Value
        Catch ex As InvalidCastException
            Return DBNull.Value
        Catch ex As OverflowException
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' Load uses this both for the no-connection result and as the target of Shape, so both paths
    ''' share one layout. The Gallalor and tons columns are added only when gallalor is True.
    ''' </summary>
    Public Shared Function EmptyTable(gallalor As Boolean, showValues As Boolean) As DataTable
        Dim t As New DataTable("OrderProductionTracking") With {.Locale = CultureInfo.InvariantCulture}
        For Each name In {"OrderSheetID", "OrderFatoraID", "LineID", "CustomerID", "WorkOrderID", "ItemID"} : t.Columns.Add(name, GetType(Long)) : Next
        For Each name In {"OrderNo", "OrderSheetName", "CustomerName", "WorkOrderName", "StateCaption", "ItemName", "UnitName"} : t.Columns.Add(name, GetType(String)) : Next
        t.Columns.Add("OrderDate", GetType(DateTime)) : t.Columns.Add("ExpectedDate", GetType(DateTime)) : t.Columns.Add("OrderState", GetType(Integer)) : t.Columns.Add("UnitFactor", GetType(Decimal)) : t.Columns.Add("IsProduct", GetType(Boolean))
        For Each name In {"Ordered", "Produced", "ProducedPosted", "UnderProcess", "Remaining", "InStoreForOrder", "Delivered", "DeliveredNotBilled", "Billed"} : t.Columns.Add(name, GetType(Decimal)) : t.Columns.Add(name & "Base", GetType(Decimal)) : Next
        t.Columns.Add("OrderPrice", GetType(Decimal)) : t.Columns.Add("BilledValue", GetType(Decimal)) : t.Columns.Add("LegacyLinked", GetType(Integer)) : t.Columns.Add("IsLate", GetType(Boolean))
        If gallalor Then
            For Each name In GallalorItemColumns : t.Columns.Add(name, If(Array.Exists(GallalorTextColumns, Function(column) String.Equals(column, name, StringComparison.OrdinalIgnoreCase)), GetType(String), GetType(Decimal))) : Next
            t.Columns.Add("TonsProduced", GetType(Decimal)) : t.Columns.Add("TonsRemaining", GetType(Decimal))
        End If
        ' Lets consumers tell which column variant they received without checking the column
        ' names.
        t.ExtendedProperties(GallalorProperty) = gallalor : t.ExtendedProperties(ValuesProperty) = showValues
        Return t
    End Function
End Class
