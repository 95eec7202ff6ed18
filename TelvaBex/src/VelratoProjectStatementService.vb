' Builds a per-project financial statement from SQL Server tables and turns it into a flat report
' table. Build opens one connection, reads the project header, then runs a series of single-value
' aggregate queries and one per-account grouping through Query and Money. Each query binds
' @project, plus @from and @toNext only when the matching bound is given, so the SQL text and its
' parameters stay in step when both come from the same DateFilter call. ReadMovement is a separate
' detail query over journal lines with optional filters. BuildReportSections reads a filled
' statement and emits section rows of up to eight string cells, formatted by Amount and Percent.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices

Public NotInheritable Class VelratoProjectStatementService
    ''' <summary>
    ''' Every member is Shared, so the type is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Throws for a non-positive project ID, and ReadHeader throws when the project is missing or
    ''' deleted. Every figure is taken over the same optional period, and totals with no matching
    ''' rows come back as 0.
    ''' </summary>
    Public Shared Function Build(cs As String, projectId As Long, Optional periodFrom As Date? = Nothing, Optional periodTo As Date? = Nothing) As VelratoProjectStatement
        If projectId <= 0 Then Throw New ArgumentException("اختر مشروعًا.")
        Dim result As New VelratoProjectStatement With {.ProjectID = projectId, .PeriodFrom = periodFrom, .PeriodTo = periodTo}
        Using connection As New SqlConnection(cs)
            connection.Open()
            ReadHeader(connection, result)
            ' This date fragment is reused by every invoice query and by the document count,
            ' always with the same bounds that Query uses to add its parameters.
            Dim docDate = DateFilter("f.DocumentDate", periodFrom, periodTo)
            ' Deleted and waiting invoices are left out. The document kind is tested through the
            ' sheet joined on f.DocumentType, not through the invoice column itself.
            Dim invoiceFrom = " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" & " WHERE f.ProjectID=@project AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)=0" & docDate
            ' SUM over no rows yields NULL, which Money turns into 0.
            result.Sales = Money(connection, "SELECT SUM(ISNULL(f.FatoraAlsafy,0))" & invoiceFrom & " AND s.DocumentType IN (1,22)", projectId, periodFrom, periodTo)
            result.SalesReturns = Money(connection, "SELECT SUM(ISNULL(f.FatoraAlsafy,0))" & invoiceFrom & " AND s.DocumentType=3", projectId, periodFrom, periodTo)
            result.Purchases = Money(connection, "SELECT SUM(ISNULL(f.FatoraAlsafy,0))" & invoiceFrom & " AND s.DocumentType=2", projectId, periodFrom, periodTo)
            result.PurchaseReturns = Money(connection, "SELECT SUM(ISNULL(f.FatoraAlsafy,0))" & invoiceFrom & " AND s.DocumentType=4", projectId, periodFrom, periodTo)
            ' For each line, InventoryCostTotal is used when it is not NULL, otherwise ItemCost
            ' times Kmia. For example, a NULL total with cost 2.5 and quantity 4 gives 10.
            Dim costExpr = "SUM(ISNULL(h.InventoryCostTotal,ISNULL(h.ItemCost,0)*ISNULL(h.Kmia,0)))"
            ' Lines are matched on both FatoraID and DocumentType. Rows with HideRow=1 are
            ' skipped, while a NULL HideRow still counts.
            Dim lineFrom = " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" & " JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType" & " WHERE f.ProjectID=@project AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)=0 AND ISNULL(h.HideRow,0)<>1" & docDate
            result.CostOfSales = Money(connection, "SELECT " & costExpr & lineFrom & " AND s.DocumentType IN (1,22)", projectId, periodFrom, periodTo)
            result.CostOfReturns = Money(connection, "SELECT " & costExpr & lineFrom & " AND s.DocumentType=3", projectId, periodFrom, periodTo)
            ' Sheet kinds 15 and 16 are costed here from line totals. The expense query below
            ' excludes journal entries of those same kinds.
            result.MaterialsIssued = Money(connection, "SELECT " & costExpr & lineFrom & " AND s.DocumentType=15", projectId, periodFrom, periodTo)
            result.MaterialsReturned = Money(connection, "SELECT " & costExpr & lineFrom & " AND s.DocumentType=16", projectId, periodFrom, periodTo)
            ' Unlike the invoice queries, receipts are filtered only on Del, not on DocumentWait.
            Dim receiptFrom = " FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType" & " WHERE e.ProjectID=@project AND ISNULL(e.Del,0)=0" & DateFilter("e.DocumentDate", periodFrom, periodTo)
            result.Receipts = Money(connection, "SELECT SUM(ISNULL(e.EsalAlQema,0))" & receiptFrom & " AND s.DocumentType=8", projectId, periodFrom, periodTo)
            result.Payments = Money(connection, "SELECT SUM(ISNULL(e.EsalAlQema,0))" & receiptFrom & " AND s.DocumentType=9", projectId, periodFrom, periodTo)
            ' This reads the first settings row. The SQL has no @project or date placeholders, and
            ' it passes Nothing for both bounds so that no date parameters are added.
            Dim [static] = Query(connection, "SELECT TOP(1) ISNULL(TreeID_Masrof,0) AS ExpenseRoot,ISNULL(TreeID_MandobMasrof,0) AS Commission,ISNULL(TreeID_AlKhasmAlMasmoh,0) AS Discount FROM dbo.TblTreeStatic", projectId, Nothing, Nothing)
            ' Expenses is computed only when a settings row exists and its expense root is
            ' positive; otherwise the property keeps whatever value it already had.
            If [static].Rows.Count > 0 AndAlso ToLong([static].Rows(0)("ExpenseRoot")) > 0 Then
                ' The exclusion fragment is built from the commission and discount account IDs for
                ' alias q and is appended to the WHERE clause.
                Dim periodReason = VelratoInvoiceProfitCalculationService.BuildPeriodExpenseExclusion("q", ToLong([static].Rows(0)("Commission")), ToLong([static].Rows(0)("Discount")))
                ' This fragment is placed inside the same parentheses as the expense-account test,
                ' so it widens that test with the project's classified cost accounts.
                Dim classifiedCosts = SilaProjectCostAccounts.ExtraCondition(SilaProjectCostAccounts.ClassifiedCostTreeIds(connection, Nothing, cs, projectId), "q")
                ' The recursive CTE starts at the expense root and collects every descendant by
                ' TreeParentID. MAXRECURSION 200 makes the query fail on deeper trees. The net is
                ' debit minus credit, so ma 500 and da 120 give 380. The root ID is inlined as
                ' invariant text rather than bound as a parameter.
                result.Expenses = Money(connection, "WITH ExpenseAccounts AS (" &
                    "SELECT TreeID FROM dbo.TblTree WHERE TreeID=" & ToLong([static].Rows(0)("ExpenseRoot")).ToString(CultureInfo.InvariantCulture) &
                    " UNION ALL SELECT child.TreeID FROM dbo.TblTree child JOIN ExpenseAccounts parent ON child.TreeParentID=parent.TreeID) " &
                    "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                    "WHERE q.ProjectID=@project AND (q.TreeID IN (SELECT TreeID FROM ExpenseAccounts)" & classifiedCosts & ") AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1" &
                    DateFilter("n.DocumentDate", periodFrom, periodTo) & periodReason &
                    " AND NOT EXISTS(SELECT 1 FROM dbo.TblSheet materialSheet WHERE materialSheet.SheetID=q.DocumentType AND materialSheet.DocumentType IN (15,16)) OPTION (MAXRECURSION 200)",
                    projectId, periodFrom, periodTo)
            End If
            ' This adds three counts: non-deleted invoices (waiting ones included here, unlike the
            ' totals), non-deleted receipts, and distinct journal IDs whose sheet kind is 11. It
            ' goes through Money, so the scalar is rounded as a decimal before Convert.ToInt32.
            result.DocumentCount = Convert.ToInt32(Money(connection, "SELECT (SELECT COUNT(*) FROM dbo.TblFatora f WHERE f.ProjectID=@project AND ISNULL(f.Del,0)=0" & docDate &
                ")+(SELECT COUNT(*) FROM dbo.TblEsal e WHERE e.ProjectID=@project AND ISNULL(e.Del,0)=0" & DateFilter("e.DocumentDate", periodFrom, periodTo) &
                ")+(SELECT COUNT(DISTINCT q.QaidID) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType " &
                "WHERE q.ProjectID=@project AND s.DocumentType=11 AND ISNULL(q.Del,0)<>1" & DateFilter("n.DocumentDate", periodFrom, periodTo) & ")", projectId, periodFrom, periodTo))
            ' Debit and credit are totalled per account over non-deleted, non-waiting lines in the
            ' period. The LEFT JOIN keeps lines whose account has no tree row. If TreeNum or
            ' TreeName is NULL, the concatenation is NULL and the name becomes empty.
            result.Accounts = Query(connection, "SELECT q.TreeID, ISNULL(t.TreeNum+'-'+t.TreeName,N'') AS AccountName, SUM(ISNULL(q.ma,0)) AS Debit, SUM(ISNULL(q.da,0)) AS Credit" &
                " FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID" &
                " WHERE q.ProjectID=@project AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1" & DateFilter("n.DocumentDate", periodFrom, periodTo) &
                " GROUP BY q.TreeID, t.TreeNum, t.TreeName ORDER BY t.TreeNum", projectId, periodFrom, periodTo)
        End Using
        ' This runs after the connection is closed, and the item service receives the connection
        ' string rather than the open connection.
        If SilaProjectItemService.SchemaReady(cs) Then result.Items = SilaProjectItemService.BuildVariance(cs, projectId, periodFrom, periodTo, 0, False, False)
        Return result
    End Function

    ''' <summary>
    ''' This opens its own connection. Each filter is added to the SQL only when its ID is positive,
    ''' yet all five parameters are always bound. branchCondition is appended as-is, so callers pass
    ''' either an empty string or a fragment that begins with its own AND.
    ''' </summary>
    Public Shared Function ReadMovement(cs As String, projectId As Long, periodFrom As Date?, periodTo As Date?,
                                        Optional treeId As Long = 0, Optional treeCostId As Long = 0,
                                        Optional maxRows As Integer = 20000, Optional branchCondition As String = "",
                                        Optional projectItemId As Long = 0) As DataTable
        ' When the item column is absent, constant columns take its place, so the result shape is
        ' the same either way.
        Dim hasItem = ItemColumnExists(cs)
        Dim itemSelect = If(hasItem, " ISNULL(q.ProjectItemID,0) AS ProjectItemID, ISNULL((SELECT TOP(1) i.ItemName FROM dbo.TblProjectItem i WHERE i.ProjectItemID=q.ProjectItemID),N'') AS ProjectItemName,", " CONVERT(bigint,0) AS ProjectItemID, N'' AS ProjectItemName,")
        ' The ORDER BY on date, QaidID and IDNumber keeps the lines of one journal together and in
        ' sequence.
        Dim sql = "SELECT TOP(@max) n.DocumentDate, ISNULL(s.SheetName,N'') AS SheetName, CONVERT(nvarchar(100),n.DocumentNo) AS DocumentNo, p.ProjectID, p.ProjectName," &
             " ISNULL(t.TreeNum+'-'+t.TreeName,N'') AS AccountName, ISNULL(c.TreeCostName,N'') AS TreeCostName," & itemSelect &
             " ISNULL(q.ma,0) AS Debit, ISNULL(q.da,0) AS Credit, ISNULL(q.Note,N'') AS Note, q.QaidID, q.IDNumber, n.DocumentID, n.DocumentType" &
             " FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID JOIN dbo.TblProject p ON p.ProjectID=q.ProjectID" &
             " LEFT JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=q.TreeCostID" &
             " WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1" &
             If(projectId > 0, " AND q.ProjectID=@project", "") & If(treeId > 0, " AND q.TreeID=@tree", "") & If(treeCostId > 0, " AND q.TreeCostID=@cost", "") &
             If(hasItem AndAlso projectItemId > 0, " AND q.ProjectItemID=@item", "") &
             branchCondition & DateFilter("n.DocumentDate", periodFrom, periodTo) &
             " ORDER BY n.DocumentDate, q.QaidID, q.IDNumber"
        Using connection As New SqlConnection(cs), command As New SqlCommand(sql, connection)
            command.CommandTimeout = 120
            ' A zero or negative maxRows still returns at most one row.
            command.Parameters.Add("@max", SqlDbType.Int).Value = Math.Max(1, maxRows)
            command.Parameters.Add("@project", SqlDbType.BigInt).Value = projectId
            command.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeId
            command.Parameters.Add("@cost", SqlDbType.BigInt).Value = treeCostId
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = projectItemId
            If periodFrom.HasValue Then command.Parameters.Add("@from", SqlDbType.Date).Value = periodFrom.Value.Date
            ' The bound is the day after periodTo and is used with <. A To of the 10th gives
            ' @toNext of the 11th, which keeps every time on the 10th.
            If periodTo.HasValue Then command.Parameters.Add("@toNext", SqlDbType.Date).Value = periodTo.Value.Date.AddDays(1)
            Dim result As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                connection.Open()
                adapter.Fill(result)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' This returns True only when TblQaid.ProjectItemID and the TblProjectItem table both exist.
    ''' Any exception, such as a failed connection, yields False.
    ''' </summary>
    Private Shared Function ItemColumnExists(cs As String) As Boolean
        Try
            Using connection As New SqlConnection(cs), command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblQaid',N'ProjectItemID') IS NULL OR OBJECT_ID(N'dbo.TblProjectItem',N'U') IS NULL THEN 0 ELSE 1 END", connection)
                connection.Open()
                Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every row carries SectionTitle, RowKind (Header, Row or Total) and ColumnCount, which tells
    ''' how many of C0 to C7 are used. Costs and deductions are negated before formatting, so they
    ''' display as negative amounts.
    ''' </summary>
    Public Shared Function BuildReportSections(statement As VelratoProjectStatement, today As Date) As DataTable
        If statement Is Nothing Then Throw New ArgumentNullException(NameOf(statement))
        Dim table As New DataTable("ProjectStatement")
        table.Columns.Add("SectionTitle", GetType(String))
        table.Columns.Add("RowKind", GetType(String))
        table.Columns.Add("ColumnCount", GetType(Integer))
        ' There are eight cell columns; the widest row here fills five of them.
        For i = 0 To 7
            table.Columns.Add("C" & i.ToString(CultureInfo.InvariantCulture), GetType(String))
        Next

        AddRow(table, "1. الإيرادات والتكاليف", "Header", 3, "البند", "القيمة", "ملاحظة")
        AddRow(table, "1. الإيرادات والتكاليف", "Row", 3, "مبيعات وخدمات", Amount(statement.Sales), "فواتير معتمدة")
        AddRow(table, "1. الإيرادات والتكاليف", "Row", 3, "مردودات المبيعات", Amount(-statement.SalesReturns), "")
        AddRow(table, "1. الإيرادات والتكاليف", "Total", 3, "صافي الإيرادات", Amount(statement.NetRevenue), "")
        AddRow(table, "1. الإيرادات والتكاليف", "Row", 3, "تكلفة البضاعة المباعة", Amount(-statement.NetCostOfSales), "بعد المردودات")
        AddRow(table, "1. الإيرادات والتكاليف", "Row", 3, "مواد مصروفة على المشروع", Amount(-statement.NetMaterials), "أذون الصرف ناقص أذون الاستلام")
        AddRow(table, "1. الإيرادات والتكاليف", "Total", 3, "مجمل الربح", Amount(statement.GrossProfit), "")
        AddRow(table, "1. الإيرادات والتكاليف", "Row", 3, "مصروفات المشروع", Amount(-statement.Expenses), "حسابات المصروفات")
        AddRow(table, "1. الإيرادات والتكاليف", "Total", 3, "صافي ربح المشروع (الهامش)", Amount(statement.NetProfit), If(statement.ProfitMargin.HasValue, Percent(statement.ProfitMargin.Value), ""))

        AddRow(table, "2. المقبوضات والمدفوعات", "Header", 3, "البند", "القيمة", "ملاحظة")
        AddRow(table, "2. المقبوضات والمدفوعات", "Row", 3, "إيصالات القبض", Amount(statement.Receipts), "")
        AddRow(table, "2. المقبوضات والمدفوعات", "Row", 3, "إيصالات الدفع", Amount(statement.Payments), "")
        AddRow(table, "2. المقبوضات والمدفوعات", "Total", 3, "صافي التدفق", Amount(statement.Receipts - statement.Payments), "")
        ' This row is outside the profit rows above; its value is Purchases minus PurchaseReturns.
        AddRow(table, "2. المقبوضات والمدفوعات", "Row", 3, "مشتريات للمشروع", Amount(statement.Purchases - statement.PurchaseReturns), "معلومة: تدخل المخزون ولا تُحتسب في الربح")

        AddRow(table, "3. الموازنة مقابل الفعلي", "Header", 4, "البند", "المخطط", "الفعلي", "الفرق")
        ' Each difference is planned minus actual. A contract of 1000 with net revenue of 800
        ' shows 200.
        AddRow(table, "3. الموازنة مقابل الفعلي", "Row", 4, "قيمة العقد / الإيرادات", Amount(statement.ContractValue), Amount(statement.NetRevenue), Amount(statement.ContractValue - statement.NetRevenue))
        AddRow(table, "3. الموازنة مقابل الفعلي", "Row", 4, "التكلفة التقديرية / الفعلية", Amount(statement.EstimatedCost), Amount(statement.TotalCost), Amount(statement.EstimatedCost - statement.TotalCost))
        ' This is TotalCost over EstimatedCost as a percentage, rounded to one decimal. For
        ' example, 450 over 600 gives 75.0. An estimate of zero or less shows a dash and avoids
        ' division by zero.
        Dim budget = If(statement.EstimatedCost > 0D, Percent(Math.Round(statement.TotalCost / statement.EstimatedCost * 100D, 1, MidpointRounding.AwayFromZero)), "—")
        ' The caller supplies today, so the report does not read the clock itself.
        Dim time = statement.TimeProgress(today)
        AddRow(table, "3. الموازنة مقابل الفعلي", "Row", 4, "استهلاك الموازنة", "—", budget, "")
        AddRow(table, "3. الموازنة مقابل الفعلي", "Row", 4, "الإنجاز الزمني", "—", If(time.HasValue, Percent(time.Value), "—"), "")

        ' The items section is omitted when there are no items. Its totals are summed from the
        ' items shown.
        If statement.Items IsNot Nothing AndAlso statement.Items.Count > 0 Then
            AddRow(table, "3-ب. بنود المشروع مقابل الفعلي", "Header", 5, "البند", "المخطط", "الفعلي", "الانحراف", "الاستهلاك")
            Dim planned = 0D, actual = 0D
            For Each item In statement.Items
                planned += item.Planned
                actual += item.Actual
                AddRow(table, "3-ب. بنود المشروع مقابل الفعلي", "Row", 5,
                       item.ItemName, Amount(item.Planned), Amount(item.Actual), Amount(item.Variance),
                       If(item.Percent.HasValue, Percent(item.Percent.Value), "—"))
            Next
            ' Overall consumption is shown only when total planned is positive.
            AddRow(table, "3-ب. بنود المشروع مقابل الفعلي", "Total", 5,
                   "الإجمالي", Amount(planned), Amount(actual), Amount(planned - actual),
                   If(planned > 0D, Percent(Math.Round(actual / planned * 100D, 1, MidpointRounding.AwayFromZero)), "—"))
        End If

        AddRow(table, "4. الحركة حسب الحساب", "Header", 4, "الحساب", "مدين", "دائن", "الصافي")
        Dim debit = 0D, credit = 0D
        ' Accounts can be Nothing, for example on a statement not filled by Build. The section
        ' still gets its header and a zero total row.
        If statement.Accounts IsNot Nothing Then
            For Each row As DataRow In statement.Accounts.Rows
                Dim rowDebit = ToDecimal(row("Debit")), rowCredit = ToDecimal(row("Credit"))
                debit += rowDebit : credit += rowCredit
                AddRow(table, "4. الحركة حسب الحساب", "Row", 4, Convert.ToString(row("AccountName"), CultureInfo.InvariantCulture), Amount(rowDebit), Amount(rowCredit), Amount(rowDebit - rowCredit))
            Next
        End If
        AddRow(table, "4. الحركة حسب الحساب", "Total", 4, "الإجمالي", Amount(debit), Amount(credit), Amount(debit - credit))
        Return table
    End Function

    ''' <summary>
    ''' The value is formatted with three decimals and invariant thousands separators. Negatives get
    ''' a U+200E left-to-right mark so the minus sign stays at the left in right-to-left text:
    ''' -1234.5 becomes the mark plus "-1,234.500".
    ''' </summary>
    Public Shared Function Amount(value As Decimal) As String
        Dim text = value.ToString("#,##0.000", CultureInfo.InvariantCulture)
        Return If(value < 0D, ChrW(&H200E) & text, text)
    End Function

    Public Shared Function Percent(value As Decimal) As String
        ' Marks on both sides keep the percent sign after the number in right-to-left layout; 75
        ' becomes "75.0 %".
        Return ChrW(&H200E) & value.ToString("0.0", CultureInfo.InvariantCulture) & " %" & ChrW(&H200E)
    End Function

    ''' <summary>
    ''' Cells past the eighth are ignored, and missing or Nothing cells become empty strings.
    ''' </summary>
    Private Shared Sub AddRow(table As DataTable, section As String, kind As String, columns As Integer, ParamArray cells() As String)
        Dim row = table.NewRow()
        row("SectionTitle") = section : row("RowKind") = kind : row("ColumnCount") = columns
        For i = 0 To 7 : row("C" & i.ToString(CultureInfo.InvariantCulture)) = If(i < cells.Length, If(cells(i), ""), "") : Next
        table.Rows.Add(row)
    End Sub

    Private Shared Sub ReadHeader(connection As SqlConnection, result As VelratoProjectStatement)
        ' p.Del=0 has no ISNULL, so a project whose Del is NULL is not found.
        Dim table = Query(connection, "SELECT p.ProjectID,ISNULL(p.ProjectNo,N'') ProjectNo,p.ProjectName,p.ProjectType,p.ProjectState," &
            "ISNULL(t.TreeName,N'') CustomerName,ISNULL(c.TreeCostName,N'') TreeCostName,p.DateStart,p.DateFinish,ISNULL(p.ContractValue,0) ContractValue,ISNULL(p.EstimatedCost,0) EstimatedCost" &
            " FROM dbo.TblProject p LEFT JOIN dbo.TblTree t ON t.TreeID=p.CustomerTreeID LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=p.DefaultTreeCostID" &
            " WHERE p.ProjectID=@project AND p.Del=0", result.ProjectID, Nothing, Nothing)
        If table.Rows.Count = 0 Then Throw New InvalidOperationException("المشروع غير موجود أو محذوف.")
        Dim row = table.Rows(0)
        result.ProjectNo = Convert.ToString(row("ProjectNo"), CultureInfo.InvariantCulture)
        result.ProjectName = Convert.ToString(row("ProjectName"), CultureInfo.InvariantCulture)
        result.CustomerName = Convert.ToString(row("CustomerName"), CultureInfo.InvariantCulture)
        result.CostCenterName = Convert.ToString(row("TreeCostName"), CultureInfo.InvariantCulture)
        result.StateName = SilaProjectService.StateName(Convert.ToInt32(row("ProjectState"), CultureInfo.InvariantCulture))
        result.TypeName = SilaProjectService.TypeName(Convert.ToInt32(row("ProjectType"), CultureInfo.InvariantCulture))
        ' Null start and finish dates leave the statement's values untouched.
        If Not IsDBNull(row("DateStart")) Then result.DateStart = Convert.ToDateTime(row("DateStart"), CultureInfo.InvariantCulture)
        If Not IsDBNull(row("DateFinish")) Then result.DateFinish = Convert.ToDateTime(row("DateFinish"), CultureInfo.InvariantCulture)
        result.ContractValue = ToDecimal(row("ContractValue"))
        result.EstimatedCost = ToDecimal(row("EstimatedCost"))
    End Sub

    ''' <summary>
    ''' This returns an empty string when neither bound is given. The column name is spliced into
    ''' the SQL text, while the bounds themselves come from parameters that Query adds.
    ''' </summary>
    Private Shared Function DateFilter(column As String, periodFrom As Date?, periodTo As Date?) As String
        Dim result = ""
        If periodFrom.HasValue Then result &= " AND " & column & ">=@from"
        If periodTo.HasValue Then result &= " AND " & column & "<@toNext"
        Return result
    End Function

    ''' <summary>
    ''' This uses the caller's already open connection; Fill leaves an open connection open, so
    ''' Build can run many queries on one connection.
    ''' </summary>
    Private Shared Function Query(connection As SqlConnection, sql As String, projectId As Long, periodFrom As Date?, periodTo As Date?) As DataTable
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 120
            command.Parameters.Add("@project", SqlDbType.BigInt).Value = projectId
            If periodFrom.HasValue Then command.Parameters.Add("@from", SqlDbType.Date).Value = periodFrom.Value.Date
            If periodTo.HasValue Then command.Parameters.Add("@toNext", SqlDbType.Date).Value = periodTo.Value.Date.AddDays(1)
            Dim result As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' This reads the first cell of the first row, treats NULL as 0 and rounds half away from zero
    ''' to three places: 12.3455 becomes 12.346.
    ''' </summary>
    Private Shared Function Money(connection As SqlConnection, sql As String, projectId As Long, periodFrom As Date?, periodTo As Date?) As Decimal
        Dim table = Query(connection, sql, projectId, periodFrom, periodTo)
        If table.Rows.Count = 0 Then Return 0D
        Return Decimal.Round(ToDecimal(table.Rows(0)(0)), 3, MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function ToDecimal(value As Object) As Decimal
        ' Nothing and DBNull both map to 0, so empty aggregates never throw here.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToLong(value As Object) As Long
        ' Nothing and DBNull both map to 0, which the expense-root check treats as not configured.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Function
End Class
