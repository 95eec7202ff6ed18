' Builds branch-level reports and runs a reversible branch-assignment migration against one SQL
' Server database. CompareBranches and ReconcileInterBranch read aggregates keyed by branch, where
' rows with a null BranchID count toward the main branch, and turn them into DataTables with
' derived figures. PreviewMigration and ExecuteMigration both rely on FillCandidates, which stages
' rows that have a null BranchID into session temp tables by mapping cost centers to branches.
' ExecuteMigration backs up the database first, then updates the rows inside one transaction and
' logs every changed key per run. UndoMigration reads that log to set BranchID back to NULL. The
' Table, Scalar and Execute helpers share the parameter names @main, @from and @toNext that
' DateFilter writes into the SQL.
Option Strict On

Imports System.Globalization
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Public NotInheritable Class SilaBranchReportsService
    ''' <summary>
    ''' Values 1 to 5 match the literal TableCode numbers that ExecuteMigration writes into
    ''' TblBranchMigrationRow and that UndoMigration reads back. CompareBranches also passes 1 and 3
    ''' as document-kind numbers when it looks up grouped values.
    ''' </summary>
    Public Const TableInvoice As Byte = 1
    Public Const TableInvoiceLine As Byte = 2
    Public Const TableReceipt As Byte = 3
    Public Const TableJournal As Byte = 4
    Public Const TableJournalLine As Byte = 5

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, because every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Uses one connection for all queries. Each grouped query returns BranchKey, Kind and Value,
    ''' and each is loaded into a dictionary keyed by (branch, kind). The union of all keys then
    ''' gives one output row per branch. A null allowedIds means no filter, while an empty sequence
    ''' yields an empty table.
    ''' </summary>
    Public Shared Function CompareBranches(ByVal cs As String,
                                           ByVal periodFrom As Date?,
                                           ByVal periodTo As Date?,
                                           ByVal excludeInterBranch As Boolean,
                                           Optional ByVal allowedIds As IEnumerable(Of Long) = Nothing) As DataTable
        Dim result = NewCompareTable()

        Using connection As New SqlConnection(cs)
            connection.Open()
            Dim branches = ReadBranchList(connection)
            Dim mainId = MainIdOf(branches)
            ' A Nothing set and an empty set mean different things here: Nothing lets every branch
            ' through, and an empty set rejects every branch.
            Dim allowed = If(allowedIds Is Nothing, Nothing, New HashSet(Of Long)(allowedIds))

            ' When excludeInterBranch is set, documents are dropped if their TreeID equals the
            ' inter-branch account of any live branch. The >0 test keeps an unset account from
            ' ever matching.
            Dim invoiceExclude = If(excludeInterBranch,
                                    " AND NOT EXISTS(SELECT 1 FROM dbo.TblBranch ib WHERE ib.Del=0 " &
                                    "AND ib.InterBranchTreeID>0 AND ib.InterBranchTreeID=f.TreeID)", "")
            ' A receipt row is excluded when either its ma or its da account is an inter-branch
            ' account. ISNULL maps a missing side to 0, which can never match because of the >0
            ' test.
            Dim esalExclude = If(excludeInterBranch,
                                 " AND NOT EXISTS(SELECT 1 FROM dbo.TblBranch ib WHERE ib.Del=0 " &
                                 "AND ib.InterBranchTreeID>0 AND ib.InterBranchTreeID IN (ISNULL(e.TreeID_ma,0),ISNULL(e.TreeID_da,0)))", "")

            ' Kind comes from the sheet's DocumentType, because f.DocumentType holds a SheetID.
            ' Deleted and waiting documents are skipped. Only kinds 1, 22, 2, 3 and 4 are summed,
            ' and they feed sales, returns and purchases below.
            Dim invoiceSql = "SELECT COALESCE(f.BranchID,@main) AS BranchKey, s.DocumentType AS Kind, " &
                "SUM(ISNULL(f.FatoraAlsafy,0)) AS Value " &
                "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                "WHERE ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)=0 " &
                "AND s.DocumentType IN (1,22,2,3,4)" & DateFilter("f.DocumentDate", periodFrom, periodTo) & invoiceExclude & " " &
                "GROUP BY COALESCE(f.BranchID,@main), s.DocumentType"
            Dim invoiceValues = Grouped2(connection, invoiceSql, mainId, periodFrom, periodTo)

            ' Each line's cost is InventoryCostTotal, or ItemCost*Kmia when that is null. For
            ' example, a null total with ItemCost 2.5 and Kmia 4 gives 10. Hidden lines are
            ' excluded. Kinds 1, 22 and 3 feed cost of sales, and kinds 15 and 16 feed materials.
            Dim costSql = "SELECT COALESCE(f.BranchID,@main) AS BranchKey, s.DocumentType AS Kind, " &
                "SUM(ISNULL(h.InventoryCostTotal,ISNULL(h.ItemCost,0)*ISNULL(h.Kmia,0))) AS Value " &
                "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                "WHERE ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)=0 AND ISNULL(h.HideRow,0)<>1 " &
                "AND s.DocumentType IN (1,22,3,15,16)" & DateFilter("f.DocumentDate", periodFrom, periodTo) & invoiceExclude & " " &
                "GROUP BY COALESCE(f.BranchID,@main), s.DocumentType"
            Dim costValues = Grouped2(connection, costSql, mainId, periodFrom, periodTo)

            ' Kinds 8 and 9 become the Receipts and Payments columns. NetCash is their difference.
            Dim esalSql = "SELECT COALESCE(e.BranchID,@main) AS BranchKey, s.DocumentType AS Kind, " &
                "SUM(ISNULL(e.EsalAlQema,0)) AS Value " &
                "FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType " &
                "WHERE ISNULL(e.Del,0)=0 AND s.DocumentType IN (8,9)" &
                DateFilter("e.DocumentDate", periodFrom, periodTo) & esalExclude & " " &
                "GROUP BY COALESCE(e.BranchID,@main), s.DocumentType"
            Dim esalValues = Grouped2(connection, esalSql, mainId, periodFrom, periodTo)

            ' Counts every non-deleted row in both tables, whatever its type or wait state, and
            ' ignores the inter-branch exclusion. Kind is fixed at 0 so each branch has one key,
            ' and the outer SUM merges a branch that appears in both halves of the UNION ALL.
            Dim docsSql = "SELECT BranchKey, CAST(0 AS bigint) AS Kind, SUM(Docs) AS Value FROM ( " &
                "SELECT COALESCE(f.BranchID,@main) AS BranchKey, COUNT(*) AS Docs FROM dbo.TblFatora f " &
                "WHERE ISNULL(f.Del,0)=0" & DateFilter("f.DocumentDate", periodFrom, periodTo) & " GROUP BY COALESCE(f.BranchID,@main) " &
                "UNION ALL SELECT COALESCE(e.BranchID,@main), COUNT(*) FROM dbo.TblEsal e " &
                "WHERE ISNULL(e.Del,0)=0" & DateFilter("e.DocumentDate", periodFrom, periodTo) & " GROUP BY COALESCE(e.BranchID,@main)) d " &
                "GROUP BY BranchKey"
            Dim docValues = Grouped2(connection, docsSql, mainId, periodFrom, periodTo)

            Dim expense = New Dictionary(Of Long, Decimal)()
            ' The first TblTreeStatic row supplies the expense root account and two account ids
            ' passed to the exclusion builder. If there is no row or the root is 0, the expense
            ' query is skipped and every branch reports zero expenses.
            Dim treeStatic = Table(connection, "SELECT TOP(1) ISNULL(TreeID_Masrof,0) AS ExpenseRoot," &
                                   "ISNULL(TreeID_MandobMasrof,0) AS Commission,ISNULL(TreeID_AlKhasmAlMasmoh,0) AS Discount FROM dbo.TblTreeStatic", mainId, Nothing, Nothing)
            If treeStatic.Rows.Count > 0 AndAlso ToLong(treeStatic.Rows(0)("ExpenseRoot")) > 0 Then
                Dim expenseExclusion = VelratoInvoiceProfitCalculationService.BuildPeriodExpenseExclusion(
                    "q", ToLong(treeStatic.Rows(0)("Commission")), ToLong(treeStatic.Rows(0)("Discount")))
                ' The recursive CTE collects the root account and all its descendants through
                ' TreeParentID. MAXRECURSION 200 makes the query fail on a deeper tree. Each line
                ' contributes ma minus da and is filtered by the header date. Lines from documents
                ' whose sheet kind is 15 or 16 are left out, because those kinds already reach the
                ' result through Materials.
                Dim expenseTable = Table(connection, "WITH ExpenseAccounts AS (" &
                                         "SELECT TreeID FROM dbo.TblTree WHERE TreeID=" & ToLong(treeStatic.Rows(0)("ExpenseRoot")).ToString(CultureInfo.InvariantCulture) &
                                         " UNION ALL SELECT child.TreeID FROM dbo.TblTree child " &
                                         "JOIN ExpenseAccounts parent ON child.TreeParentID=parent.TreeID) " &
                                         "SELECT COALESCE(q.BranchID,@main) AS BranchKey, CAST(0 AS bigint) AS Kind, " &
                                         "SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS Value FROM dbo.TblQaid q " &
                                         "JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.TreeID IN (SELECT TreeID FROM ExpenseAccounts) " &
                                         "AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1" &
                                         DateFilter("n.DocumentDate", periodFrom, periodTo) &
                                         expenseExclusion &
                                         " AND NOT EXISTS(SELECT 1 FROM dbo.TblSheet materialSheet " &
                                         "WHERE materialSheet.SheetID=q.DocumentType AND materialSheet.DocumentType IN (15,16)) " &
                                         "GROUP BY COALESCE(q.BranchID,@main) OPTION (MAXRECURSION 200)",
                                         mainId, periodFrom, periodTo)
                For Each expenseRow As DataRow In expenseTable.Rows
                    ' The expense query groups by branch, so each key is assigned once. The value
                    ' is rounded to 3 decimals like every other figure.
                    expense(ToLong(expenseRow("BranchKey"))) = Round(ToDecimal(expenseRow("Value")))
                Next
            End If

            ' Live branches come first, in ReadBranchList order with the main branch first. After
            ' them come keys that appear only in the data, such as deleted branches or key 0, in
            ' first-seen order.
            Dim branchKeys = New List(Of Long)()
            For Each row As DataRow In branches.Rows
                branchKeys.Add(ToLong(row("BranchID")))
            Next
            Dim valueKeys = invoiceValues.Keys.Concat(costValues.Keys).Concat(esalValues.Keys).Concat(docValues.Keys).Select(Function(k) k.Key).Concat(expense.Keys)
            For Each branchKey In valueKeys.Distinct().ToList()
                If Not branchKeys.Contains(branchKey) Then branchKeys.Add(branchKey)
            Next

            For Each branchKeyValue In branchKeys
                Dim branchKey = branchKeyValue
                ' The filter applies only when producing rows. Filtered-out branches were still
                ' queried.
                If allowed IsNot Nothing AndAlso Not allowed.Contains(branchKey) Then Continue For
                Dim branchRow = branches.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) ToLong(r("BranchID")) = branchKey)
                Dim row = result.NewRow()
                row("BranchID") = branchKey
                ' A key with no live branch row gets an empty number. Its name is one fixed label
                ' when the key is 0 or below, which COALESCE gives when no main branch exists, and
                ' otherwise a label followed by the key number.
                row("BranchNo") = If(branchRow Is Nothing, "", Convert.ToString(branchRow("BranchNo"), CultureInfo.InvariantCulture))
                row("BranchName") = If(branchRow Is Nothing,
                                       If(branchKey <= 0, "بلا فرع", "فرع محذوف رقم " & branchKey.ToString(CultureInfo.InvariantCulture)),
                                       Convert.ToString(branchRow("BranchName"), CultureInfo.InvariantCulture))

                ' Worked example: sales 1000 (kind 1) + 200 (kind 22) and returns 100 give net
                ' revenue 1100. Cost 600 + 100 − 50 = 650 and materials 30 − 10 = 20 give gross
                ' profit 430. Expenses of 130 leave net profit 300, so the margin is 27.3.
                Dim sales = Value(invoiceValues, branchKey, TableInvoice) + Value(invoiceValues, branchKey, 22)
                Dim returns = Value(invoiceValues, branchKey, TableReceipt)
                Dim cost = Value(costValues, branchKey, TableInvoice) + Value(costValues, branchKey, 22) - Value(costValues, branchKey, TableReceipt)
                Dim materials = Value(costValues, branchKey, 15) - Value(costValues, branchKey, 16)
                Dim expenses = If(expense.ContainsKey(branchKey), expense(branchKey), 0D)
                Dim netRevenue = sales - returns
                Dim grossProfit = netRevenue - cost - materials
                Dim netProfit = grossProfit - expenses
                row("Sales") = sales
                row("SalesReturns") = returns
                row("NetRevenue") = netRevenue
                row("CostOfSales") = cost
                row("Materials") = materials
                row("GrossProfit") = grossProfit
                row("Expenses") = expenses
                row("NetProfit") = netProfit
                ' A net revenue of zero gives DBNull instead of dividing by zero. Otherwise the
                ' margin is a percentage rounded to one decimal, away from zero.
                row("Margin") = If(netRevenue = 0D, CObj(DBNull.Value), Decimal.Round(netProfit / netRevenue * 100D, 1, MidpointRounding.AwayFromZero))
                ' Purchases are kind 2 minus kind 4, taken from the same invoice totals as sales.
                row("Purchases") = Value(invoiceValues, branchKey, 2) - Value(invoiceValues, branchKey, 4)
                row("Receipts") = Value(esalValues, branchKey, 8)
                row("Payments") = Value(esalValues, branchKey, 9)
                row("NetCash") = Value(esalValues, branchKey, 8) - Value(esalValues, branchKey, 9)
                ' The count arrives as a rounded Decimal and is stored in the Integer column.
                row("DocumentCount") = Convert.ToInt32(Value(docValues, branchKey, 0))
                result.Rows.Add(row)
            Next
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Defines the schema that CompareBranches fills, so callers can also get an empty table with
    ''' the same columns. Margin is Decimal but may hold DBNull.
    ''' </summary>
    Public Shared Function NewCompareTable() As DataTable
        Dim result As New DataTable("BranchCompare")
        result.Columns.Add("BranchID", GetType(Long))
        result.Columns.Add("BranchNo", GetType(String))
        result.Columns.Add("BranchName", GetType(String))
        For Each columnName As String In New String() {
            "Sales", "SalesReturns", "NetRevenue", "CostOfSales", "Materials", "GrossProfit", "Expenses", "NetProfit", "Margin",
            "Purchases", "Receipts", "Payments", "NetCash"}
            result.Columns.Add(columnName, GetType(Decimal))
        Next
        result.Columns.Add("DocumentCount", GetType(Integer))
        Return result
    End Function

    ''' <summary>
    ''' Compares, for each pair of live branches that both have an inter-branch account, the balance
    ''' branch A holds on B's account with the balance B holds on A's account. There is no start
    ''' date, so balances are cumulative up to and including asOf.
    ''' </summary>
    Public Shared Function ReconcileInterBranch(ByVal cs As String,
                                                ByVal asOf As Date?,
                                                Optional ByVal allowedIds As IEnumerable(Of Long) = Nothing) As DataTable
        Dim result As New DataTable("InterBranchReconcile")
        result.Columns.Add("BranchAID", GetType(Long))
        result.Columns.Add("BranchAName", GetType(String))
        result.Columns.Add("AccountBName", GetType(String))
        result.Columns.Add("BalanceInA", GetType(Decimal))
        result.Columns.Add("BranchBID", GetType(Long))
        result.Columns.Add("BranchBName", GetType(String))
        result.Columns.Add("AccountAName", GetType(String))
        result.Columns.Add("BalanceInB", GetType(Decimal))
        result.Columns.Add("Difference", GetType(Decimal))
        result.Columns.Add("StatusName", GetType(String))

        Using connection As New SqlConnection(cs)
            connection.Open()
            Dim branches = ReadBranchList(connection)
            Dim mainId = MainIdOf(branches)
            Dim allowed = If(allowedIds Is Nothing, Nothing, New HashSet(Of Long)(allowedIds))
            Dim inter = branches.Rows.Cast(Of DataRow)().Where(Function(r) ToLong(r("InterBranchTreeID")) > 0).ToList()

            ' Reads balances per book branch and account, only for accounts that some live branch
            ' uses as its inter-branch account. A line with a null BranchID is booked to the main
            ' branch.
            Dim balancesTable = Table(connection, "SELECT COALESCE(q.BranchID,@main) AS BookBranch, q.TreeID, " &
                                      "SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS Balance FROM dbo.TblQaid q " &
                                      "JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE ISNULL(q.Del,0)<>1 " &
                                      "AND ISNULL(q.DocumentWait,0)<>1 AND q.TreeID IN " &
                                      "(SELECT InterBranchTreeID FROM dbo.TblBranch WHERE Del=0 AND InterBranchTreeID>0)" &
                                      DateFilter("n.DocumentDate", Nothing, asOf) &
                                      " GROUP BY COALESCE(q.BranchID,@main), q.TreeID", mainId, Nothing, asOf)
            ' The key is the branch and account ids joined by "|", such as "3|250". BalanceOf
            ' rebuilds the same format.
            Dim balances = New Dictionary(Of String, Decimal)()
            For Each row As DataRow In balancesTable.Rows
                balances(ToLong(row("BookBranch")).ToString(CultureInfo.InvariantCulture) & "|" &
                         ToLong(row("TreeID")).ToString(CultureInfo.InvariantCulture)) = Round(ToDecimal(row("Balance")))
            Next

            ' Starting the inner loop at first+1 visits each unordered pair once, so 4 eligible
            ' branches give 6 rows. A is always the branch earlier in ReadBranchList order.
            For first = 0 To inter.Count - 1
                For second As Integer = first + 1 To inter.Count - 1
                    Dim branchA = inter(first)
                    Dim branchB = inter(second)
                    Dim branchAId = ToLong(branchA("BranchID"))
                    Dim branchBId = ToLong(branchB("BranchID"))
                    ' A pair is shown only when both branches are allowed.
                    If allowed IsNot Nothing AndAlso (Not allowed.Contains(branchAId) OrElse Not allowed.Contains(branchBId)) Then Continue For
                    Dim balanceInA = BalanceOf(balances, branchAId, ToLong(branchB("InterBranchTreeID")))
                    Dim balanceInB = BalanceOf(balances, branchBId, ToLong(branchA("InterBranchTreeID")))
                    Dim row = result.NewRow()
                    row("BranchAID") = branchAId
                    row("BranchAName") = Convert.ToString(branchA("BranchName"), CultureInfo.InvariantCulture)
                    row("AccountBName") = Convert.ToString(branchB("InterBranchName"), CultureInfo.InvariantCulture)
                    row("BalanceInA") = balanceInA
                    row("BranchBID") = branchBId
                    row("BranchBName") = Convert.ToString(branchB("BranchName"), CultureInfo.InvariantCulture)
                    row("AccountAName") = Convert.ToString(branchA("InterBranchName"), CultureInfo.InvariantCulture)
                    row("BalanceInB") = balanceInB
                    ' The balances are added, not subtracted. A pair counts as matched when they
                    ' cancel, for example 500 in A and −500 in B gives 0.
                    row("Difference") = balanceInA + balanceInB
                    ' Both balances are rounded to 3 decimals, so their sum is a multiple of
                    ' 0.001. A threshold of 0.0005 therefore accepts only an exact zero.
                    row("StatusName") = If(Math.Abs(balanceInA + balanceInB) < 0.0005D, "متطابق", "فرق: حركة في الطريق أو خطأ تسجيل")
                    result.Rows.Add(row)
                Next
            Next
        End Using

        Return result
    End Function

    ''' <summary>
    ''' A missing key means the branch has no postings on that account, so the result is 0.
    ''' </summary>
    Private Shared Function BalanceOf(ByVal lookup As Dictionary(Of String, Decimal), ByVal branchId As Long, ByVal treeId As Long) As Decimal
        Dim value As Decimal
        If lookup.TryGetValue(branchId.ToString(CultureInfo.InvariantCulture) & "|" & treeId.ToString(CultureInfo.InvariantCulture), value) Then Return value
        Return 0D
    End Function

    ''' <summary>
    ''' Reports what ExecuteMigration would change without changing any data. An empty mapping
    ''' returns an empty preview without connecting. Temp tables are session-scoped, so staging,
    ''' counting and dropping must all use this one open connection.
    ''' </summary>
    Public Shared Function PreviewMigration(ByVal cs As String,
                                            ByVal mappings As IDictionary(Of Long, Long),
                                            ByVal periodFrom As Date?,
                                            ByVal periodTo As Date?) As VelratoBranchMigrationPreview
        Dim safeMap = CleanMappings(mappings)
        Dim result As New VelratoBranchMigrationPreview() With {.ByBranch = NewPreviewTable()}
        If safeMap.Count = 0 Then Return result

        Using connection As New SqlConnection(cs)
            connection.Open()
            FillCandidates(connection, Nothing, safeMap, periodFrom, periodTo)
            ' Counts journals whose linked branches disagree. The migration leaves these journals
            ' untouched.
            result.MixedJournals = CInt(ToLong(Scalar(connection, Nothing, "SELECT COUNT(*) FROM #mixed")))
            ' Lists each distinct target branch left in #map after FillCandidates removed deleted
            ' ones, including those with zero candidates. The 0 passed for @main is bound but not
            ' used by this query.
            Dim rows = Table(connection, "SELECT b.BranchID, ISNULL(b.BranchName,N'') AS BranchName, " &
                             "(SELECT COUNT(*) FROM #inv x WHERE x.BranchID=b.BranchID) AS Invoices, " &
                             "(SELECT COUNT(*) FROM #invLine x WHERE x.BranchID=b.BranchID) AS InvoiceLines, " &
                             "(SELECT COUNT(*) FROM #esal x WHERE x.BranchID=b.BranchID) AS Receipts, " &
                             "(SELECT COUNT(*) FROM #qaid x WHERE x.BranchID=b.BranchID) AS Journals, " &
                             "(SELECT COUNT(*) FROM #qaidLine x WHERE x.BranchID=b.BranchID) AS JournalLines " &
                             "FROM (SELECT DISTINCT m.BranchID FROM #map m) t " &
                             "JOIN dbo.TblBranch b ON b.BranchID=t.BranchID ORDER BY b.BranchID", 0, Nothing, Nothing)
            For Each row As DataRow In rows.Rows
                Dim output = result.ByBranch.NewRow()
                ' Copies values by column name, so this query must return every column that
                ' NewPreviewTable defines.
                For Each column As DataColumn In result.ByBranch.Columns
                    output(column.ColumnName) = row(column.ColumnName)
                Next
                result.ByBranch.Rows.Add(output)
                ' TotalRows is the sum of all five counts across the branches.
                result.TotalRows += ToLong(row("Invoices")) + ToLong(row("InvoiceLines")) + ToLong(row("Receipts")) +
                                   ToLong(row("Journals")) + ToLong(row("JournalLines"))
            Next
            DropCandidates(connection, Nothing)
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Defines the schema of the preview's ByBranch table. PreviewMigration copies into it column
    ''' by column.
    ''' </summary>
    Public Shared Function NewPreviewTable() As DataTable
        Dim result As New DataTable("BranchMigrationPreview")
        result.Columns.Add("BranchID", GetType(Long))
        result.Columns.Add("BranchName", GetType(String))
        For Each columnName As String In New String() {"Invoices", "InvoiceLines", "Receipts", "Journals", "JournalLines"}
            result.Columns.Add(columnName, GetType(Integer))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Throws when no mapping survives CleanMappings. The backup runs first on its own connection,
    ''' so a failed backup aborts before any row changes. All later steps share one transaction: a
    ''' failure rolls them back, but the backup file remains.
    ''' </summary>
    Public Shared Function ExecuteMigration(ByVal cs As String,
                                            ByVal mappings As IDictionary(Of Long, Long),
                                            ByVal periodFrom As Date?,
                                            ByVal periodTo As Date?,
                                            ByVal userNo As Long,
                                            Optional ByVal backupFolder As String = "") As VelratoBranchMigrationResult
        Dim safeMap = CleanMappings(mappings)
        If safeMap.Count = 0 Then Throw New InvalidOperationException("اربط مركز تكلفة واحدًا على الأقل بفرع.")

        Dim result As New VelratoBranchMigrationResult()
        result.BackupPath = BackupDatabase(cs, backupFolder)

        Using connection As New SqlConnection(cs)
            connection.Open()
            Using dbTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    FillCandidates(connection, dbTransaction, safeMap, periodFrom, periodTo)
                    ' Records the mapping as text. For example, cost center 12 to branch 3 and
                    ' cost center 15 to branch 4 gives "12>3;15>4".
                    Dim mappingText = String.Join(";", safeMap.Select(Function(p) p.Key.ToString(CultureInfo.InvariantCulture) & ">" & p.Value.ToString(CultureInfo.InvariantCulture)))
                    ' OUTPUT INSERTED.RunID returns the new run id in the same statement.
                    ' RowsAffected starts at 0 and is corrected after the updates.
                    Using command As New SqlCommand(
                        "INSERT INTO dbo.TblBranchMigrationRun(MappingText,PeriodFrom,PeriodTo,BackupPath,RowsAffected,SaveUser,SaveDate,SaveTime,Del) " &
                        "OUTPUT INSERTED.RunID VALUES(@map,@from,@to,@backup,0,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, dbTransaction)
                        command.Parameters.Add("@map", SqlDbType.NVarChar, -1).Value = mappingText
                        command.Parameters.Add("@from", SqlDbType.Date).Value = If(periodFrom.HasValue, CObj(periodFrom.Value.Date), DBNull.Value)
                        command.Parameters.Add("@to", SqlDbType.Date).Value = If(periodTo.HasValue, CObj(periodTo.Value.Date), DBNull.Value)
                        command.Parameters.Add("@backup", SqlDbType.NVarChar, 1000).Value = result.BackupPath
                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                        result.RunID = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                    End Using
                    Dim runText = result.RunID.ToString(CultureInfo.InvariantCulture)

                    ' Each UPDATE touches only rows whose BranchID is still NULL. It logs RunID,
                    ' the table code, the row key and the new BranchID through OUTPUT INTO.
                    ' TblQaidNo is keyed by QaidID and the others by IDNumber, which matches the
                    ' specs in UndoMigration.
                    Dim commands = New String() {
                        "UPDATE t SET BranchID=x.BranchID OUTPUT " & runText & ",1,INSERTED.IDNumber,INSERTED.BranchID " &
                        "INTO dbo.TblBranchMigrationRow(RunID,TableCode,RowKey,BranchID) FROM dbo.TblFatora t " &
                        "JOIN #inv x ON x.IDNumber=t.IDNumber WHERE t.BranchID IS NULL",
                        "UPDATE t SET BranchID=x.BranchID OUTPUT " & runText & ",2,INSERTED.IDNumber,INSERTED.BranchID " &
                        "INTO dbo.TblBranchMigrationRow(RunID,TableCode,RowKey,BranchID) FROM dbo.TblFatoraHaraka t " &
                        "JOIN #invLine x ON x.IDNumber=t.IDNumber WHERE t.BranchID IS NULL",
                        "UPDATE t SET BranchID=x.BranchID OUTPUT " & runText & ",3,INSERTED.IDNumber,INSERTED.BranchID " &
                        "INTO dbo.TblBranchMigrationRow(RunID,TableCode,RowKey,BranchID) FROM dbo.TblEsal t " &
                        "JOIN #esal x ON x.IDNumber=t.IDNumber WHERE t.BranchID IS NULL",
                        "UPDATE t SET BranchID=x.BranchID OUTPUT " & runText & ",4,INSERTED.QaidID,INSERTED.BranchID " &
                        "INTO dbo.TblBranchMigrationRow(RunID,TableCode,RowKey,BranchID) FROM dbo.TblQaidNo t " &
                        "JOIN #qaid x ON x.QaidID=t.QaidID WHERE t.BranchID IS NULL",
                        "UPDATE t SET BranchID=x.BranchID OUTPUT " & runText & ",5,INSERTED.IDNumber,INSERTED.BranchID " &
                        "INTO dbo.TblBranchMigrationRow(RunID,TableCode,RowKey,BranchID) FROM dbo.TblQaid t " &
                        "JOIN #qaidLine x ON x.IDNumber=t.IDNumber WHERE t.BranchID IS NULL"}
                    For Each sql As String In commands
                        Execute(connection, dbTransaction, sql)
                    Next
                    ' RowsAffected is counted from the log rows of this run, so it equals what
                    ' UndoMigration can revert.
                    result.RowsAffected = ToLong(Scalar(connection, dbTransaction, "SELECT COUNT_BIG(*) FROM dbo.TblBranchMigrationRow WHERE RunID=" & runText))
                    Execute(connection, dbTransaction, "UPDATE dbo.TblBranchMigrationRun SET RowsAffected=" & result.RowsAffected.ToString(CultureInfo.InvariantCulture) & " WHERE RunID=" & runText)
                    ' The temp tables are dropped before the commit. Any failure here still
                    ' reaches the rollback.
                    DropCandidates(connection, dbTransaction)
                    dbTransaction.Commit()
                Catch
                    Try
                        dbTransaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns the newest run that is neither deleted nor undone, or an empty table when there is
    ''' none. The caller can pass its RunID to UndoMigration.
    ''' </summary>
    Public Shared Function LastRun(ByVal cs As String) As DataTable
        Using connection As New SqlConnection(cs)
            connection.Open()
            Return Table(connection, "SELECT TOP(1) RunID, MappingText, PeriodFrom, PeriodTo, BackupPath, RowsAffected, SaveUser, SaveDate, SaveTime " &
                         "FROM dbo.TblBranchMigrationRun WHERE Del=0 AND UndoneDate IS NULL ORDER BY RunID DESC", 0, Nothing, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Sets BranchID back to NULL only for logged rows whose current BranchID still equals the
    ''' logged value, so rows reassigned since the run are left alone. Returns the total number of
    ''' rows reset. The run is then marked undone, so a second undo throws.
    ''' </summary>
    Public Shared Function UndoMigration(ByVal cs As String, ByVal runId As Long, ByVal userNo As Long) As Long
        ' A run id of 0 or below is rejected before any connection is opened.
        If runId <= 0 Then Throw New ArgumentException("لا توجد عملية نسخ للتراجع عنها.")
        Dim affected As Long = 0

        Using connection As New SqlConnection(cs)
            connection.Open()
            Using dbTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    Dim runTable = Table(connection, dbTransaction, "SELECT UndoneDate FROM dbo.TblBranchMigrationRun WHERE RunID=" &
                                         runId.ToString(CultureInfo.InvariantCulture) & " AND Del=0")
                    If runTable.Rows.Count = 0 Then Throw New InvalidOperationException("عملية النسخ غير موجودة.")
                    If Not IsDBNull(runTable.Rows(0)("UndoneDate")) Then Throw New InvalidOperationException("تم التراجع عن هذه العملية سابقًا.")

                    Dim runText = runId.ToString(CultureInfo.InvariantCulture)
                    ' Lists the tables in the reverse order of ExecuteMigration's updates: journal
                    ' lines, then journal headers, then receipts, then invoice lines, then invoice
                    ' headers.
                    Dim specs = New String()() {
                        New String() {"dbo.TblQaid", "IDNumber", "5"},
                        New String() {"dbo.TblQaidNo", "QaidID", "4"},
                        New String() {"dbo.TblEsal", "IDNumber", "3"},
                        New String() {"dbo.TblFatoraHaraka", "IDNumber", "2"},
                        New String() {"dbo.TblFatora", "IDNumber", "1"}}
                    For Each spec In specs
                        ' For the spec {"dbo.TblEsal","IDNumber","3"}, this builds an UPDATE that
                        ' joins the log rows with TableCode 3 on r.RowKey=t.IDNumber and requires
                        ' t.BranchID=r.BranchID.
                        affected += Execute(connection, dbTransaction, "UPDATE t SET BranchID=NULL FROM " & spec(0) &
                                            " t JOIN dbo.TblBranchMigrationRow r ON r.RunID=" & runText & " AND r.TableCode=" &
                                            spec(2) & " AND r.RowKey=t." & spec(1) & " WHERE t.BranchID=r.BranchID")
                    Next
                    ' Setting UndoneDate hides this run from LastRun and blocks a repeat undo.
                    Using command As New SqlCommand("UPDATE dbo.TblBranchMigrationRun SET UndoneUser=@user, UndoneDate=SYSDATETIME(), " &
                                                    "EditUser=@user, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(7),GETDATE()) WHERE RunID=" &
                                                    runText, connection, dbTransaction)
                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                        command.ExecuteNonQuery()
                    End Using
                    dbTransaction.Commit()
                Catch
                    Try
                        dbTransaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        Return affected
    End Function

    ''' <summary>
    ''' Keeps only pairs where both the cost center and the branch are above 0, and copies them into
    ''' a new dictionary. Nothing yields an empty dictionary, which the callers treat as no work.
    ''' </summary>
    Private Shared Function CleanMappings(ByVal mappings As IDictionary(Of Long, Long)) As Dictionary(Of Long, Long)
        Dim result As New Dictionary(Of Long, Long)()
        If mappings Is Nothing Then Return result
        For Each pair In mappings
            If pair.Key > 0 AndAlso pair.Value > 0 Then result(pair.Key) = pair.Value
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds every temp table in one batch. #map leads to #inv and #invLine and to #esal. #inv and
    ''' #esal together form #docs, which leads to #qaidPick and then #qaid. #journalBranches holds
    ''' stand-alone journals, #mixed the ambiguous journals, and #qaidLine the lines of the chosen
    ''' journals. Each create is preceded by a drop-if-exists so the batch can run again on the same
    ''' connection. CommandTimeout 0 removes the time limit.
    ''' </summary>
    Private Shared Sub FillCandidates(ByVal connection As SqlConnection,
                                      ByVal transaction As SqlTransaction,
                                      ByVal mappings As Dictionary(Of Long, Long),
                                      ByVal periodFrom As Date?,
                                      ByVal periodTo As Date?)
        Dim sql As New StringBuilder()
        sql.AppendLine("IF OBJECT_ID('tempdb..#map') IS NOT NULL DROP TABLE #map;")
        sql.AppendLine("CREATE TABLE #map(TreeCostID bigint NOT NULL PRIMARY KEY, BranchID bigint NOT NULL);")
        ' Keys are unique positive longs from CleanMappings, so the primary key on TreeCostID
        ' cannot collide.
        For Each pair In mappings
            sql.AppendLine("INSERT INTO #map VALUES(" & pair.Key.ToString(CultureInfo.InvariantCulture) & "," & pair.Value.ToString(CultureInfo.InvariantCulture) & ");")
        Next
        ' Mappings to deleted or unknown branches are removed here, so they produce no candidates
        ' and no preview row.
        sql.AppendLine("DELETE m FROM #map m WHERE NOT EXISTS(SELECT 1 FROM dbo.TblBranch b WHERE b.BranchID=m.BranchID AND b.Del=0);")
        sql.AppendLine("IF OBJECT_ID('tempdb..#inv') IS NOT NULL DROP TABLE #inv;")
        sql.AppendLine("CREATE TABLE #inv(IDNumber bigint NOT NULL PRIMARY KEY, FatoraID bigint NULL, DocumentType bigint NULL, QaidID bigint NULL, BranchID bigint NOT NULL);")
        ' Only headers with no branch and within the period are staged. Each takes the branch
        ' mapped from its cost center.
        sql.AppendLine("INSERT INTO #inv SELECT f.IDNumber, f.FatoraID, f.DocumentType, f.QaidID, m.BranchID " &
                       "FROM dbo.TblFatora f JOIN #map m ON m.TreeCostID=f.TreeCostID WHERE f.BranchID IS NULL" & LiteralDateFilter("f.DocumentDate", periodFrom, periodTo) & ";")
        sql.AppendLine("IF OBJECT_ID('tempdb..#invLine') IS NOT NULL DROP TABLE #invLine;")
        sql.AppendLine("CREATE TABLE #invLine(IDNumber bigint NOT NULL PRIMARY KEY, BranchID bigint NOT NULL);")
        ' Lines inherit the branch of the staged header they belong to. MIN collapses a line that
        ' joins more than one staged header into one row, so the primary key holds.
        sql.AppendLine("INSERT INTO #invLine SELECT h.IDNumber, MIN(i.BranchID) FROM dbo.TblFatoraHaraka h " &
                       "JOIN #inv i ON i.FatoraID=h.FatoraID AND i.DocumentType=h.DocumentType WHERE h.BranchID IS NULL GROUP BY h.IDNumber;")
        sql.AppendLine("IF OBJECT_ID('tempdb..#esal') IS NOT NULL DROP TABLE #esal;")
        sql.AppendLine("CREATE TABLE #esal(IDNumber bigint NOT NULL PRIMARY KEY, EsalID bigint NULL, DocumentType bigint NULL, QaidID bigint NULL, BranchID bigint NOT NULL);")
        sql.AppendLine("INSERT INTO #esal SELECT e.IDNumber, e.EsalID, e.DocumentType, e.QaidID, m.BranchID " &
                       "FROM dbo.TblEsal e JOIN #map m ON m.TreeCostID=e.TreeCostID WHERE e.BranchID IS NULL" & LiteralDateFilter("e.DocumentDate", periodFrom, periodTo) & ";")
        sql.AppendLine("IF OBJECT_ID('tempdb..#docs') IS NOT NULL DROP TABLE #docs;")
        sql.AppendLine("CREATE TABLE #docs(DocumentType bigint NULL, DocumentID bigint NULL, QaidID bigint NULL, BranchID bigint NOT NULL);")
        sql.AppendLine("INSERT INTO #docs SELECT DocumentType, FatoraID, QaidID, BranchID FROM #inv " &
                       "UNION ALL SELECT DocumentType, EsalID, QaidID, BranchID FROM #esal;")
        sql.AppendLine("IF OBJECT_ID('tempdb..#qaidPick') IS NOT NULL DROP TABLE #qaidPick;")
        sql.AppendLine("CREATE TABLE #qaidPick(QaidID bigint NOT NULL, BranchID bigint NOT NULL);")
        ' A journal is linked either through the QaidID stored on a document or through its own
        ' DocumentType and DocumentID. The same journal can be picked twice, which is why
        ' #qaidPick has no key.
        sql.AppendLine("INSERT INTO #qaidPick SELECT n.QaidID, d.BranchID FROM dbo.TblQaidNo n JOIN #docs d ON d.QaidID=n.QaidID " &
                       "WHERE d.QaidID>0 AND n.BranchID IS NULL;")
        sql.AppendLine("INSERT INTO #qaidPick SELECT n.QaidID, d.BranchID FROM dbo.TblQaidNo n " &
                       "JOIN #docs d ON d.DocumentType=n.DocumentType AND d.DocumentID=n.DocumentID WHERE n.BranchID IS NULL;")
        sql.AppendLine("IF OBJECT_ID('tempdb..#qaid') IS NOT NULL DROP TABLE #qaid;")
        sql.AppendLine("CREATE TABLE #qaid(QaidID bigint NOT NULL PRIMARY KEY, BranchID bigint NOT NULL);")
        ' A journal is kept only when all its links agree on a branch. Links to branches 3 and 3
        ' are kept; links to 3 and 4 go to #mixed instead.
        sql.AppendLine("INSERT INTO #qaid SELECT QaidID, MIN(BranchID) FROM #qaidPick GROUP BY QaidID HAVING COUNT(DISTINCT BranchID)=1;")
        sql.AppendLine("IF OBJECT_ID('tempdb..#journalBranches') IS NOT NULL DROP TABLE #journalBranches;")
        ' Stand-alone journals are those that were not picked and whose DocumentType and
        ' DocumentID match no row in either document table. Their branch comes from the mapped
        ' cost centers on their lines, and lines with unmapped cost centers are ignored.
        sql.AppendLine("SELECT n.QaidID, MIN(m.BranchID) AS BranchID, COUNT(DISTINCT m.BranchID) AS BranchCount " &
                       "INTO #journalBranches FROM dbo.TblQaidNo n JOIN dbo.TblQaid q ON q.QaidID=n.QaidID " &
                       "JOIN #map m ON m.TreeCostID=q.TreeCostID WHERE n.BranchID IS NULL" & LiteralDateFilter("n.DocumentDate", periodFrom, periodTo) &
                       " AND NOT EXISTS(SELECT 1 FROM #qaidPick p WHERE p.QaidID=n.QaidID) " &
                       "AND NOT EXISTS(SELECT 1 FROM dbo.TblFatora fx WHERE fx.DocumentType=n.DocumentType AND fx.FatoraID=n.DocumentID) " &
                       "AND NOT EXISTS(SELECT 1 FROM dbo.TblEsal ex WHERE ex.DocumentType=n.DocumentType AND ex.EsalID=n.DocumentID) GROUP BY n.QaidID;")
        ' Only stand-alone journals whose lines map to exactly one branch are migrated.
        sql.AppendLine("INSERT INTO #qaid SELECT QaidID, BranchID FROM #journalBranches WHERE BranchCount=1;")
        sql.AppendLine("IF OBJECT_ID('tempdb..#mixed') IS NOT NULL DROP TABLE #mixed;")
        ' UNION removes duplicates, so a journal ambiguous in both sources is counted once in
        ' MixedJournals.
        sql.AppendLine("SELECT QaidID INTO #mixed FROM #journalBranches WHERE BranchCount>1 " &
                       "UNION SELECT QaidID FROM #qaidPick GROUP BY QaidID HAVING COUNT(DISTINCT BranchID)>1;")
        sql.AppendLine("IF OBJECT_ID('tempdb..#qaidLine') IS NOT NULL DROP TABLE #qaidLine;")
        sql.AppendLine("CREATE TABLE #qaidLine(IDNumber bigint NOT NULL PRIMARY KEY, BranchID bigint NOT NULL);")
        ' Stages the lines of the chosen journals that still have no branch. Each line takes its
        ' journal's branch.
        sql.AppendLine("INSERT INTO #qaidLine SELECT q.IDNumber, x.BranchID FROM dbo.TblQaid q JOIN #qaid x ON x.QaidID=q.QaidID WHERE q.BranchID IS NULL;")

        Using command As New SqlCommand(sql.ToString(), connection, transaction)
            command.CommandTimeout = 0
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes the same half-open range as DateFilter, but as yyyyMMdd literals because the batch
    ''' has no parameters. The upper bound is the day after periodTo, so the whole last day is
    ''' included. The format drops any time of day from periodFrom.
    ''' </summary>
    Private Shared Function LiteralDateFilter(ByVal column As String,
                                              ByVal periodFrom As Date?,
                                              ByVal periodTo As Date?) As String
        Dim text As String = ""
        If periodFrom.HasValue Then text &= " AND " & column & ">='" & periodFrom.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "'"
        If periodTo.HasValue Then text &= " AND " & column & "<'" & periodTo.Value.Date.AddDays(1D).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & "'"
        Return text
    End Function

    ''' <summary>
    ''' Drops all ten tables created by FillCandidates. Any missing table makes it throw, so it must
    ''' follow a successful FillCandidates on the same connection.
    ''' </summary>
    Private Shared Sub DropCandidates(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        Execute(connection, transaction, "DROP TABLE #qaidLine; DROP TABLE #mixed; DROP TABLE #journalBranches; " &
                "DROP TABLE #qaid; DROP TABLE #qaidPick; DROP TABLE #docs; DROP TABLE #esal; " &
                "DROP TABLE #invLine; DROP TABLE #inv; DROP TABLE #map;")
    End Sub

    ''' <summary>
    ''' Falls back through four folders in order: the given folder, the instance default backup
    ''' path, the registry BackupDirectory, and the default data path. It throws if none is found.
    ''' The folder is on the server, because the server writes the file. COPY_ONLY leaves the
    ''' regular backup chain untouched, INIT overwrites the file, and RESTORE VERIFYONLY must
    ''' succeed before the path is returned.
    ''' </summary>
    Public Shared Function BackupDatabase(ByVal cs As String, Optional ByVal folder As String = "") As String
        Using connection As New SqlConnection(cs)
            connection.Open()
            Dim databaseName = Convert.ToString(Scalar(connection, Nothing, "SELECT DB_NAME()"), CultureInfo.InvariantCulture)
            If String.IsNullOrWhiteSpace(databaseName) Then
                Throw New InvalidOperationException("تعذر تحديد اسم قاعدة الشركة للنسخة الاحتياطية.")
            End If

            Dim target = If(folder, "").Trim()
            If target.Length = 0 Then
                target = ScalarText(connection, "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultBackupPath'))")
            End If
            If target.Length = 0 Then
                target = ScalarText(connection,
                                    "DECLARE @dir nvarchar(4000); " &
                                    "EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE', " &
                                    "N'Software\Microsoft\MSSQLServer\MSSQLServer', N'BackupDirectory', @dir OUTPUT; SELECT @dir")
            End If
            If target.Length = 0 Then
                target = ScalarText(connection, "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultDataPath'))")
            End If
            If target.Length = 0 Then
                Throw New InvalidOperationException("تعذر تحديد مجلد النسخ الاحتياطي للخادم؛ لم يُنسخ شيء.")
            End If

            ' A timestamp down to milliseconds keeps repeated runs from writing to the same file
            ' name.
            Dim path = IO.Path.Combine(target, "BranchCopy_" & databaseName & "_" & Date.Now.ToString("yyyyMMdd_HHmmss_fff", CultureInfo.InvariantCulture) & ".bak")
            ' Doubling "]" keeps the bracketed database name a single identifier.
            Dim quotedDatabase = "[" & databaseName.Replace("]", "]]") & "]"
            Using command As New SqlCommand("BACKUP DATABASE " & quotedDatabase & " TO DISK=@path WITH COPY_ONLY, INIT, CHECKSUM; " &
                                                       "RESTORE VERIFYONLY FROM DISK=@path WITH CHECKSUM;", connection)
                command.Parameters.Add("@path", SqlDbType.NVarChar, 1000).Value = path
                command.CommandTimeout = 0
                command.ExecuteNonQuery()
            End Using
            Return path
        End Using
    End Function

    ''' <summary>
    ''' Returns live branches with the main branch first and then by id. A missing inter-branch
    ''' account becomes 0, and its display name is "TreeNum-TreeName" or empty.
    ''' </summary>
    Private Shared Function ReadBranchList(ByVal connection As SqlConnection) As DataTable
        Return Table(connection, "SELECT b.BranchID, ISNULL(b.BranchNo,N'') AS BranchNo, b.BranchName, b.IsMainBranch, " &
                     "ISNULL(b.InterBranchTreeID,0) AS InterBranchTreeID, " &
                     "ISNULL((SELECT t.TreeNum+'-'+t.TreeName FROM dbo.TblTree t WHERE t.TreeID=b.InterBranchTreeID),N'') AS InterBranchName " &
                     "FROM dbo.TblBranch b WHERE b.Del=0 ORDER BY b.IsMainBranch DESC, b.BranchID", 0, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns the id of the first row flagged as main, which is the first row when any exists
    ''' because of the sort order. Returns 0 when there is none, so unassigned rows fall under key
    ''' 0.
    ''' </summary>
    Private Shared Function MainIdOf(ByVal branches As DataTable) As Long
        For Each row As DataRow In branches.Rows
            If Convert.ToInt32(row("IsMainBranch"), CultureInfo.InvariantCulture) <> 0 Then
                Return ToLong(row("BranchID"))
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' A missing (branch, kind) pair counts as 0.
    ''' </summary>
    Private Shared Function Value(ByVal map As Dictionary(Of KeyValuePair(Of Long, Long), Decimal), ByVal branchKey As Long, ByVal kind As Long) As Decimal
        Dim output As Decimal
        If map.TryGetValue(New KeyValuePair(Of Long, Long)(branchKey, kind), output) Then Return output
        Return 0D
    End Function

    ''' <summary>
    ''' Loads a BranchKey/Kind/Value result set into a dictionary. KeyValuePair compares by value,
    ''' so it works as a composite key. Each value is rounded to 3 decimals, and values are added if
    ''' a key repeats.
    ''' </summary>
    Private Shared Function Grouped2(ByVal connection As SqlConnection,
                                     ByVal sql As String,
                                     ByVal mainId As Long,
                                     ByVal periodFrom As Date?,
                                     ByVal periodTo As Date?) As Dictionary(Of KeyValuePair(Of Long, Long), Decimal)
        Dim result As New Dictionary(Of KeyValuePair(Of Long, Long), Decimal)()
        For Each row As DataRow In Table(connection, sql, mainId, periodFrom, periodTo).Rows
            Dim key As New KeyValuePair(Of Long, Long)(ToLong(row("BranchKey")), ToLong(row("Kind")))
            Dim current As Decimal
            result.TryGetValue(key, current)
            result(key) = current + Round(ToDecimal(row("Value")))
        Next
        Return result
    End Function

    Private Shared Function DateFilter(ByVal column As String, ByVal periodFrom As Date?, ByVal periodTo As Date?) As String
        Dim result As String = ""
        If periodFrom.HasValue Then result &= " AND " & column & ">=@from"
        If periodTo.HasValue Then result &= " AND " & column & "<@toNext"
        Return result
    End Function

    Private Shared Function Table(ByVal connection As SqlConnection,
                                  ByVal sql As String,
                                  ByVal mainId As Long,
                                  ByVal periodFrom As Date?,
                                  ByVal periodTo As Date?) As DataTable
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 300
            command.Parameters.Add("@main", SqlDbType.BigInt).Value = mainId
            If periodFrom.HasValue Then command.Parameters.Add("@from", SqlDbType.Date).Value = periodFrom.Value.Date
            If periodTo.HasValue Then command.Parameters.Add("@toNext", SqlDbType.Date).Value = periodTo.Value.Date.AddDays(1D)
            Dim result As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Binds the command to the given transaction, which ADO.NET requires while a local transaction
    ''' is pending. UndoMigration uses this overload to read the run record.
    ''' </summary>
    Private Shared Function Table(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 300
            Dim result As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows.
    ''' </summary>
    Private Shared Function Scalar(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 300
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Turns any error, Nothing or DBNull into an empty string. This lets BackupDatabase move on to
    ''' its next folder lookup instead of failing.
    ''' </summary>
    Private Shared Function ScalarText(ByVal connection As SqlConnection, ByVal sql As String) As String
        Try
            Dim value = Scalar(connection, Nothing, sql)
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Has no timeout, because migration updates can run long. Returns the affected-row count,
    ''' which UndoMigration adds up.
    ''' </summary>
    Private Shared Function Execute(ByVal connection As SqlConnection,
                                    ByVal transaction As SqlTransaction,
                                    ByVal sql As String) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 0
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Rounds to 3 decimals, away from zero, so 1.2345 becomes 1.235.
    ''' </summary>
    Private Shared Function Round(ByVal value As Decimal) As Decimal
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Nothing and DBNull become 0, which covers SUM over an empty set.
    ''' </summary>
    Private Shared Function ToDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Nothing and DBNull become 0, so a missing id falls under key 0.
    ''' </summary>
    Private Shared Function ToLong(ByVal value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Function
End Class
