' Builds the projects workspace dashboard: headline metrics, a bar chart, alerts and a paged
' project grid, with per-project figures computed in SQL Server by one generated CTE statement.
' CaptureScope and ResolveDimension fix permissions and the chart dimension first. The
' expense-account settings from LoadStaticsAsync must arrive before BuildFiguresSql runs, because
' they decide whether expense CTEs are emitted. BuildFiguresSql chains revenue, cost, cash and
' document CTEs into ProjectBase and ProjectRows, and each caller appends its own final SELECT.
' LoadAsync turns the summary rows into metrics, chart and alerts, while LoadMovementPageAsync
' reuses the same chain for a filtered count query and a row-numbered page query.
Imports ZaldaTor.Core

''' <summary>
''' Has no instance fields and every helper is Shared, so the two load methods share nothing between
''' calls beyond what they read from the database and settings.
''' </summary>
Public NotInheritable Class SilaProjectsWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    ''' <summary>
    ''' Chart dimension keys. ResolveDimension matches the request against these ignoring case and
    ''' falls back to DimensionState, which DrilldownFilter, BuildChart and the caption helpers also
    ''' treat as their default branch.
    ''' </summary>
    Public Const DimensionState As String = "State"
    Public Const DimensionTopProfit As String = "TopProfit"
    Public Const DimensionCustomer As String = "Customer"

    ''' <summary>
    ''' Title and hint of the single alert row that FeatureOffSnapshot returns when the projects
    ''' feature is disabled.
    ''' </summary>
    Private Const FeatureOffTitle As String = "ميزة المشاريع غير مفعّلة بعد"
    Private Const FeatureOffHint As String = "فعّلها من «الإعدادات» (تفعيل المشاريع) أو أنشئ أول مشروع من «المشاريع»؛ تظهر الأرقام بعدها هنا."

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "Projects"
        End Get
    End Property

    ''' <summary>
    ''' Per-load snapshot of permission and branch restrictions. The scope strings are SQL fragments
    ''' appended verbatim after WHERE conditions, so they start empty and add nothing when no branch
    ''' restriction applies.
    ''' </summary>
    Private NotInheritable Class ProjectQueryScope
        Public Property AmountsAllowed As Boolean
        Public Property IncludeHidden As Boolean
        ''' <summary>
        ''' Each fragment targets a fixed table alias: f for invoices, e for TblEsal, q for journal
        ''' lines and p for projects. Appending one into a query that uses a different alias would
        ''' break that query.
        ''' </summary>
        Public Property InvoiceScope As String = String.Empty
        Public Property ReceiptScope As String = String.Empty
        Public Property JournalScope As String = String.Empty
        Public Property ProjectScope As String = String.Empty
    End Class

    ''' <summary>
    ''' Values read from the single TblTreeStatic row. An ExpenseRoot of zero switches off the
    ''' ExpenseAccounts recursion and the real Exp CTEs. Exclusion is an extra condition on alias q,
    ''' and HasAccountClass tells UntaggedSql whether TblTree has an AccountClass column.
    ''' </summary>
    Private NotInheritable Class ExpenseStatics
        Public Property ExpenseRoot As Long
        Public Property Exclusion As String = String.Empty
        Public Property HasAccountClass As Boolean
    End Class

    ''' <summary>
    ''' Computes the scope once, so every SQL piece in one load uses the same permissions. A Nothing
    ''' context is treated as allowed to view amounts.
    ''' </summary>
    Private Shared Function CaptureScope(context As VelratoWorkspaceModuleDashboardContext) As ProjectQueryScope
        Dim screen As New ProjectQueryScope With {
            .AmountsAllowed = (context Is Nothing OrElse context.CanViewAmounts),
            .IncludeHidden = CanSeeHiddenProjects(),
            .InvoiceScope = VelratoBranchScope.DocumentCondition("f.BranchID"),
            .ReceiptScope = VelratoBranchScope.DocumentCondition("e.BranchID"),
            .JournalScope = VelratoBranchScope.DocumentCondition("q.BranchID")
        }
        ' Project rows are branch-filtered only when document branch filtering is in effect and
        ' the picker returns a set. Otherwise ProjectScope stays empty and projects from every
        ' branch are included.
        If screen.InvoiceScope.Length > 0 Then
            Dim allowed As HashSet(Of Long) = VelratoBranchScope.AllowedForPicker()
            If allowed IsNot Nothing Then
                ' Non-positive ids are dropped because 0 is written first in the IN list, which
                ' keeps projects with no branch. The current branch is added even when the picker
                ' set lacks it, and Distinct removes it when already present. Example: allowed
                ' {0,3,5} and current branch 7 give " AND ISNULL(p.BranchID,0) IN (0,3,5,7)".
                Dim visible As List(Of Long) = allowed.Where(Function(id) id > 0).ToList()
                If TelvaBexModule.CurrentBranchID > 0 Then visible.Add(TelvaBexModule.CurrentBranchID)
                screen.ProjectScope = " AND ISNULL(p.BranchID,0) IN (0" & String.Concat(visible.Distinct().Select(Function(id) "," & id.ToString(System.Globalization.CultureInfo.InvariantCulture))) & ")"
            End If
        End If
        Return screen
    End Function

    ''' <summary>
    ''' Returns True when the converted TelvaBexModule.User value is 0 or the ShowHideProject legacy
    ''' permission passes. Any exception from either check yields False, so hidden projects stay
    ''' excluded.
    ''' </summary>
    Private Shared Function CanSeeHiddenProjects() As Boolean
        Try
            Return CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)) = 0 OrElse SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideProject", False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads one row: the expense root account, the commission and discount accounts used for the
    ''' exclusion, and a 1/0 flag from COL_LENGTH saying whether dbo.TblTree has an AccountClass
    ''' column. Callers check Succeeded on the result.
    ''' </summary>
    Private Shared Function LoadStaticsAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As Threading.CancellationToken) As Task(Of SilaWorkspaceSectionLoadResult)
        Return SilaWorkspaceSectionDataLoader.LoadAsync(
            "Projects.Statics",
            "SELECT TOP(1) ISNULL(TreeID_Masrof,0) AS ExpenseRoot,ISNULL(TreeID_MandobMasrof,0) AS Commission,ISNULL(TreeID_AlKhasmAlMasmoh,0) AS Discount,CASE WHEN COL_LENGTH(N'dbo.TblTree',N'AccountClass') IS NULL THEN 0 ELSE 1 END AS HasAccountClass FROM dbo.TblTreeStatic",
            QueryParameters(context), "تعذر قراءة حسابات المصروفات للمشاريع.", cancellationToken)
    End Function

    ''' <summary>
    ''' An absent or empty table leaves row as Nothing, which is passed to Number unchanged.
    ''' </summary>
    Private Shared Function ReadStatics(table As DataTable) As ExpenseStatics
        Dim row As DataRow = If(table Is Nothing OrElse table.Rows.Count = 0, Nothing, table.Rows(0))
        Dim statics As New ExpenseStatics With {
            .ExpenseRoot = Convert.ToInt64(Number(row, "ExpenseRoot")),
            .HasAccountClass = (Number(row, "HasAccountClass") = 1D)
        }
        ' The exclusion is built only when there is an expense root, because only then are the Exp
        ' CTEs that append it emitted. It is built for alias q to match TblQaid in those CTEs.
        If statics.ExpenseRoot > 0 Then
            statics.Exclusion = VelratoInvoiceProfitCalculationService.BuildPeriodExpenseExclusion(
                "q", Convert.ToInt64(Number(row, "Commission")), Convert.ToInt64(Number(row, "Discount")))
        End If
        Return statics
    End Function

    ''' <summary>
    ''' Assembles one WITH statement. Each Append helper ends its CTE with "),", and ProjectBase
    ''' does too, while ProjectRows closes without a comma. finalSql must therefore start with
    ''' SELECT, or with ", Name AS (...)" to extend the CTE list. Prefix P is the selected period
    ''' and C is all time, since empty date parameters drop the date filter. X is the previous
    ''' period, emitted only with includePrevious, because ProjectBase references X columns only
    ''' then.
    ''' </summary>
    Private Shared Function BuildFiguresSql(scope As ProjectQueryScope, statics As ExpenseStatics,
                                            includePrevious As Boolean, finalSql As String) As String
        Dim sql As New System.Text.StringBuilder(8192)
        sql.Append(";WITH ")
        ' The recursive ExpenseAccounts CTE collects the expense root and every descendant
        ' account. It comes first because the Exp CTEs filter on it.
        If statics.ExpenseRoot > 0 Then
            sql.Append("ExpenseAccounts AS (SELECT TreeID FROM dbo.TblTree WHERE TreeID=").Append(statics.ExpenseRoot.ToString(System.Globalization.CultureInfo.InvariantCulture))
            sql.Append(" UNION ALL SELECT child.TreeID FROM dbo.TblTree child JOIN ExpenseAccounts parent ON child.TreeParentID=parent.TreeID),")
        End If
        AppendRevenue(sql, "P", "@WorkspaceFromDate", "@WorkspaceToDateExclusive", scope)
        AppendCosts(sql, "P", "@WorkspaceFromDate", "@WorkspaceToDateExclusive", scope, statics)
        AppendCash(sql, "P", "@WorkspaceFromDate", "@WorkspaceToDateExclusive", scope)
        AppendCosts(sql, "C", String.Empty, String.Empty, scope, statics)
        If includePrevious Then
            AppendRevenue(sql, "X", "@ProjectsPrevFrom", "@ProjectsPrevToExclusive", scope)
            AppendCosts(sql, "X", "@ProjectsPrevFrom", "@ProjectsPrevToExclusive", scope, statics)
        End If
        ' Every per-project CTE is left-joined on ProjectID, so a project with no documents still
        ' appears, and ISNULL turns its missing sums into 0.
        sql.Append("ProjectBase AS (SELECT p.ProjectID,ISNULL(p.ProjectNo,N'') AS ProjectNo,p.ProjectName,p.ProjectState,")
        sql.Append("ISNULL(t.TreeName,N'') AS CustomerName,p.DateStart,p.DateFinish,")
        sql.Append("CAST(ISNULL(p.ContractValue,0) AS decimal(38,3)) AS ContractValue,CAST(ISNULL(p.EstimatedCost,0) AS decimal(38,3)) AS EstimatedCost,")
        sql.Append("CAST(ISNULL(PInv.Sales,0)-ISNULL(PInv.SalesReturns,0) AS decimal(38,3)) AS NetRevenue,")
        sql.Append("CAST(").Append(CostExpression("PLines", "PExp")).Append(" AS decimal(38,3)) AS TotalCost,")
        sql.Append("CAST(ISNULL(PCash.Receipts,0) AS decimal(38,3)) AS Receipts,CAST(ISNULL(PCash.Payments,0) AS decimal(38,3)) AS Payments,")
        sql.Append("ISNULL(PDocs.DocCount,0) AS DocCount,")
        ' CumulativeCost reads the C CTEs, which have no date bound. Budget use therefore counts
        ' all cost since the project began, while TotalCost counts only the period.
        sql.Append("CAST(").Append(CostExpression("CLines", "CExp")).Append(" AS decimal(38,3)) AS CumulativeCost")
        If includePrevious Then
            sql.Append(",CAST(ISNULL(XInv.Sales,0)-ISNULL(XInv.SalesReturns,0) AS decimal(38,3)) AS PrevNetRevenue")
            sql.Append(",CAST(").Append(CostExpression("XLines", "XExp")).Append(" AS decimal(38,3)) AS PrevTotalCost")
        End If
        sql.Append(" FROM dbo.TblProject p LEFT JOIN dbo.TblTree t ON t.TreeID=p.CustomerTreeID")
        ' These alias lists must match the CTEs emitted above. Joining a name that was not emitted
        ' makes the statement invalid.
        For Each [alias] As String In New String() {"PInv", "PLines", "PExp", "PCash", "PDocs", "CLines", "CExp"}
            sql.Append(" LEFT JOIN ").Append([alias]).Append(" ON ").Append([alias]).Append(".ProjectID=p.ProjectID")
        Next
        If includePrevious Then
            For Each [alias] As String In New String() {"XInv", "XLines", "XExp"}
                sql.Append(" LEFT JOIN ").Append([alias]).Append(" ON ").Append([alias]).Append(".ProjectID=p.ProjectID")
            Next
        End If
        ' Deleted projects are always excluded; hidden ones are excluded only when the scope lacks
        ' the hidden-project right.
        sql.Append(" WHERE p.Del=0")
        If Not scope.IncludeHidden Then sql.Append(" AND ISNULL(p.HideProject,0)=0")
        sql.Append(scope.ProjectScope).Append("),")
        ' Derives flags and ratios per project. Example: NetRevenue 200 and TotalCost 150 give
        ' NetProfit 50 and MarginPercent 50*100/200 = 25.0. Zero revenue yields a NULL margin
        ' instead of a division by zero.
        sql.Append("ProjectRows AS (SELECT b.*,CAST(b.NetRevenue-b.TotalCost AS decimal(38,3)) AS NetProfit,")
        ' IsLate needs state 1 and a finish date earlier than today's server date, so late rows
        ' always carry a DateFinish.
        sql.Append("CASE WHEN b.ProjectState=1 AND b.DateFinish IS NOT NULL AND b.DateFinish<CAST(GETDATE() AS date) THEN 1 ELSE 0 END AS IsLate,")
        ' Over budget compares all-time cost with EstimatedCost, and only when an estimate exists.
        ' Example: CumulativeCost 120 and EstimatedCost 100 give BudgetPercent 120.0 and
        ' IsOverBudget 1.
        sql.Append("CASE WHEN b.EstimatedCost>0 AND b.CumulativeCost>b.EstimatedCost THEN 1 ELSE 0 END AS IsOverBudget,")
        ' IsIdle marks state-1 projects with no tagged document in the period whose start is
        ' unknown or before the period's exclusive end. Projects starting after the period are not
        ' flagged.
        sql.Append("CASE WHEN b.ProjectState=1 AND b.DocCount=0 AND (b.DateStart IS NULL OR b.DateStart<@WorkspaceToDateExclusive) THEN 1 ELSE 0 END AS IsIdle,")
        sql.Append("CASE b.ProjectState WHEN 0 THEN N'مخطط' WHEN 1 THEN N'جارٍ' WHEN 2 THEN N'متوقف' WHEN 3 THEN N'مكتمل' WHEN 4 THEN N'ملغى' ELSE N'' END AS StateName,")
        sql.Append("CAST(CASE WHEN b.NetRevenue=0 THEN NULL ELSE ROUND((b.NetRevenue-b.TotalCost)*100.0/b.NetRevenue,1) END AS decimal(19,1)) AS MarginPercent,")
        sql.Append("CAST(CASE WHEN b.EstimatedCost>0 THEN ROUND(b.CumulativeCost*100.0/b.EstimatedCost,1) ELSE NULL END AS decimal(19,1)) AS BudgetPercent,")
        ' TimePercent is NULL without a valid start/finish pair and 0 before the start. It is
        ' capped at 100 past the finish and is otherwise elapsed days over planned days. Example:
        ' 40 planned days with 10 elapsed gives 25.0.
        sql.Append("CAST(CASE WHEN b.DateStart IS NULL OR b.DateFinish IS NULL OR b.DateFinish<=b.DateStart THEN NULL")
        sql.Append(" WHEN DATEDIFF(day,b.DateStart,CAST(GETDATE() AS date))<=0 THEN 0.0")
        sql.Append(" WHEN DATEDIFF(day,b.DateStart,CAST(GETDATE() AS date))>=DATEDIFF(day,b.DateStart,b.DateFinish) THEN 100.0")
        sql.Append(" ELSE ROUND(DATEDIFF(day,b.DateStart,CAST(GETDATE() AS date))*100.0/DATEDIFF(day,b.DateStart,b.DateFinish),1) END AS decimal(19,1)) AS TimePercent")
        sql.Append(" FROM ProjectBase b)")
        sql.Append(finalSql)
        ' OPTION must close the whole statement, so it follows finalSql. It is added only when the
        ' recursive CTE exists, and 200 bounds how deep the account tree walk may go.
        If statics.ExpenseRoot > 0 Then sql.Append(" OPTION (MAXRECURSION 200)")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Cost = cost of sales − cost of returns + materials issued − materials returned + expenses,
    ''' with each missing part counted as 0. Example: 100 − 10 + 30 − 5 + 20 = 135.
    ''' </summary>
    Private Shared Function CostExpression(linesName As String, expensesName As String) As String
        Return "ISNULL(" & linesName & ".CostOfSales,0)-ISNULL(" & linesName & ".CostOfReturns,0)+ISNULL(" & linesName & ".MaterialsIssued,0)-ISNULL(" & linesName & ".MaterialsReturned,0)+ISNULL(" & expensesName & ".Expenses,0)"
    End Function

    ''' <summary>
    ''' Half-open date filter on the given column, with toParameter exclusive. An empty
    ''' fromParameter returns nothing, which is how the C prefix gets all-time figures.
    ''' </summary>
    Private Shared Function DateRange(column As String, fromParameter As String, toParameter As String) As String
        If String.IsNullOrEmpty(fromParameter) Then Return String.Empty
        Return " AND " & column & ">=" & fromParameter & " AND " & column & "<" & toParameter
    End Function

    ''' <summary>
    ''' Per-project Sales (sheet types 1 and 22) and SalesReturns (type 3) from FatoraAlsafy. Rows
    ''' with Del or DocumentWait set are skipped.
    ''' </summary>
    Private Shared Sub AppendRevenue(sql As System.Text.StringBuilder, prefix As String, fromParameter As String, toParameter As String, scope As ProjectQueryScope)
        sql.Append(prefix).Append("Inv AS (SELECT f.ProjectID,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType IN (1,22) THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END),3) AS Sales,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType=3 THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END),3) AS SalesReturns")
        ' The invoice's DocumentType holds a SheetID; the document class used in the CASE comes
        ' from TblSheet.DocumentType.
        sql.Append(" FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType")
        sql.Append(" WHERE f.ProjectID>0 AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)=0 AND s.DocumentType IN (1,22,3)")
        sql.Append(DateRange("f.DocumentDate", fromParameter, toParameter)).Append(scope.InvoiceScope)
        sql.Append(" GROUP BY f.ProjectID),")
    End Sub

    Private Shared Sub AppendCosts(sql As System.Text.StringBuilder, prefix As String, fromParameter As String, toParameter As String,
                                   scope As ProjectQueryScope, statics As ExpenseStatics)
        ' Line cost prefers InventoryCostTotal and falls back to ItemCost times Kmia when that is
        ' NULL.
        Const historical As String = "ISNULL(h.InventoryCostTotal,ISNULL(h.ItemCost,0)*ISNULL(h.Kmia,0))"
        ' The Lines CTE totals line cost per project, split by document type into the four parts
        ' CostExpression combines. Lines with HideRow=1 are left out.
        sql.Append(prefix).Append("Lines AS (SELECT f.ProjectID,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType IN (1,22) THEN ").Append(historical).Append(" ELSE 0 END),3) AS CostOfSales,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType=3 THEN ").Append(historical).Append(" ELSE 0 END),3) AS CostOfReturns,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType=15 THEN ").Append(historical).Append(" ELSE 0 END),3) AS MaterialsIssued,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType=16 THEN ").Append(historical).Append(" ELSE 0 END),3) AS MaterialsReturned")
        sql.Append(" FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType")
        sql.Append(" JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType")
        sql.Append(" WHERE f.ProjectID>0 AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)=0 AND ISNULL(h.HideRow,0)<>1 AND s.DocumentType IN (1,22,3,15,16)")
        sql.Append(DateRange("f.DocumentDate", fromParameter, toParameter)).Append(scope.InvoiceScope)
        sql.Append(" GROUP BY f.ProjectID),")
        ' Exp sums ma minus da on journal lines posted to any account in ExpenseAccounts. It
        ' applies the date range, the Exclusion condition and the journal branch scope.
        If statics.ExpenseRoot > 0 Then
            sql.Append(prefix).Append("Exp AS (SELECT q.ProjectID,ROUND(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),3) AS Expenses")
            sql.Append(" FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID")
            sql.Append(" WHERE q.ProjectID>0 AND q.TreeID IN (SELECT TreeID FROM ExpenseAccounts) AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(q.Del,0)<>1")
            sql.Append(DateRange("n.DocumentDate", fromParameter, toParameter)).Append(statics.Exclusion)
            ' Journal lines from documents of sheet types 15 and 16 are skipped here, since those
            ' documents are already costed through MaterialsIssued and MaterialsReturned in Lines.
            sql.Append(" AND NOT EXISTS(SELECT 1 FROM dbo.TblSheet materialSheet WHERE materialSheet.SheetID=q.DocumentType AND materialSheet.DocumentType IN (15,16))")
            sql.Append(scope.JournalScope).Append(" GROUP BY q.ProjectID),")
        Else
            ' Without an expense root, an empty Exp CTE with the same column types is still
            ' emitted, so the LEFT JOINs and CostExpression in ProjectBase stay valid.
            sql.Append(prefix).Append("Exp AS (SELECT CAST(NULL AS bigint) AS ProjectID,CAST(0 AS decimal(38,3)) AS Expenses WHERE 1=0),")
        End If
    End Sub

    ''' <summary>
    ''' Totals EsalAlQema per project into Receipts (type 8) and Payments (type 9), skipping deleted
    ''' rows.
    ''' </summary>
    Private Shared Sub AppendCash(sql As System.Text.StringBuilder, prefix As String, fromParameter As String, toParameter As String, scope As ProjectQueryScope)
        sql.Append(prefix).Append("Cash AS (SELECT e.ProjectID,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType=8 THEN ISNULL(e.EsalAlQema,0) ELSE 0 END),3) AS Receipts,")
        sql.Append("ROUND(SUM(CASE WHEN s.DocumentType=9 THEN ISNULL(e.EsalAlQema,0) ELSE 0 END),3) AS Payments")
        sql.Append(" FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType")
        sql.Append(" WHERE e.ProjectID>0 AND ISNULL(e.Del,0)=0 AND s.DocumentType IN (8,9)")
        sql.Append(DateRange("e.DocumentDate", fromParameter, toParameter)).Append(scope.ReceiptScope)
        sql.Append(" GROUP BY e.ProjectID),")
        ' Docs counts tagged documents in the range. Invoices and TblEsal rows count per row,
        ' type-11 journals count by distinct QaidID so a multi-line journal counts once, and the
        ' three counts are summed per project. IsIdle relies on this total being 0.
        sql.Append(prefix).Append("Docs AS (SELECT d.ProjectID,SUM(d.Cnt) AS DocCount FROM (")
        sql.Append("SELECT f.ProjectID,COUNT(*) AS Cnt FROM dbo.TblFatora f WHERE f.ProjectID>0 AND ISNULL(f.Del,0)=0")
        sql.Append(DateRange("f.DocumentDate", fromParameter, toParameter)).Append(scope.InvoiceScope).Append(" GROUP BY f.ProjectID")
        sql.Append(" UNION ALL SELECT e.ProjectID,COUNT(*) FROM dbo.TblEsal e WHERE e.ProjectID>0 AND ISNULL(e.Del,0)=0")
        sql.Append(DateRange("e.DocumentDate", fromParameter, toParameter)).Append(scope.ReceiptScope).Append(" GROUP BY e.ProjectID")
        sql.Append(" UNION ALL SELECT q.ProjectID,COUNT(DISTINCT q.QaidID) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID")
        sql.Append(" JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType WHERE q.ProjectID>0 AND s.DocumentType=11 AND ISNULL(q.Del,0)<>1")
        sql.Append(DateRange("n.DocumentDate", fromParameter, toParameter)).Append(scope.JournalScope).Append(" GROUP BY q.ProjectID")
        sql.Append(") d GROUP BY d.ProjectID),")
    End Sub

    ''' <summary>
    ''' Final SELECT for LoadAsync. When amounts are hidden, money columns become NULLs of the same
    ''' type under the same names. The result shape stays fixed, and PrevNetRevenue and
    ''' PrevTotalCost still exist for the sums in LoadAsync.
    ''' </summary>
    Private Shared Function SummarySelect(scope As ProjectQueryScope) As String
        Dim Metric As Func(Of String, String) =
            Function(column As String) If(scope.AmountsAllowed, "r." & column, "CAST(NULL AS decimal(38,3))") & " AS " & column
        Return " SELECT r.ProjectID,r.ProjectNo,r.ProjectName,r.ProjectState,r.StateName,r.CustomerName,r.DateFinish," & Metric("NetRevenue") & "," & Metric("TotalCost") & "," & Metric("NetProfit") & "," & Metric("PrevNetRevenue") & "," & Metric("PrevTotalCost") & "," & (If(scope.AmountsAllowed, "r.BudgetPercent", "CAST(NULL AS decimal(19,1))")) & " AS BudgetPercent,r.DocCount,r.IsLate,r.IsOverBudget,r.IsIdle FROM ProjectRows r"
    End Function

    ''' <summary>
    ''' Counts journal lines and type 8/9 TblEsal rows that have no project and hit accounts classed
    ''' income, other_income, cost_of_revenue, expense or depreciation within the period. This
    ''' happens only when the first group-0 program setting has EnterProject = 1. Otherwise, or when
    ''' TblTree lacks AccountClass, the result is -1, which BuildAlerts ignores.
    ''' </summary>
    Private Shared Function UntaggedSql(scope As ProjectQueryScope, statics As ExpenseStatics) As String
        If statics Is Nothing OrElse Not statics.HasAccountClass Then Return "SELECT CONVERT(int,-1) AS UntaggedDocs"
        ' Chain climbs from each account while the current node has no AccountClass, stopping at
        ' the first classed ancestor or after 12 levels. PnL keeps accounts whose own class, or
        ' nearest classed ancestor's class, is in the list. MAXRECURSION 12 matches the Depth
        ' limit.
        Return "WITH Chain AS (SELECT TreeID AS LeafID,TreeID,TreeParentID,AccountClass,0 AS Depth FROM dbo.TblTree UNION ALL SELECT c.LeafID,p.TreeID,p.TreeParentID,p.AccountClass,c.Depth+1 FROM dbo.TblTree p JOIN Chain c ON p.TreeID=c.TreeParentID WHERE c.Depth<12 AND ISNULL(c.AccountClass,N'')=N'' AND ISNULL(c.TreeParentID,0)>0), PnL AS (SELECT DISTINCT LeafID FROM Chain WHERE AccountClass IN (N'income',N'other_income',N'cost_of_revenue',N'expense',N'depreciation')) SELECT CASE WHEN (SELECT TOP(1) CONVERT(int,ISNULL(EnterProject,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber)=1 THEN (SELECT COUNT(*) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID JOIN dbo.TblSheet s ON s.SheetID=q.DocumentType WHERE q.ProjectID IS NULL AND ISNULL(q.Del,0)=0 AND ISNULL(q.DocumentWait,0)<>1 AND s.DocumentType=11 AND q.TreeID IN (SELECT LeafID FROM PnL)" & DateRange("n.DocumentDate", "@WorkspaceFromDate", "@WorkspaceToDateExclusive") & scope.JournalScope & ")+(SELECT COUNT(*) FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.ProjectID IS NULL AND ISNULL(e.Del,0)=0 AND s.DocumentType IN (8,9) AND (e.TreeID_ma IN (SELECT LeafID FROM PnL) OR e.TreeID_da IN (SELECT LeafID FROM PnL))" & DateRange("e.DocumentDate", "@WorkspaceFromDate", "@WorkspaceToDateExclusive") & scope.ReceiptScope & ") ELSE -1 END AS UntaggedDocs OPTION(MAXRECURSION 12)"
    End Function

    ''' <summary>
    ''' Adds a previous window of equal length that ends where the current one starts. Example: a
    ''' 10-day range starting on day D gives days = 9 + 1 = 10, so the previous window runs from
    ''' D−10 inclusive to D exclusive. Without a context the range is the current month up to today,
    ''' and a reversed range collapses to one day.
    ''' </summary>
    Private Shared Function SummaryParameters(context As VelratoWorkspaceModuleDashboardContext) As SqlClient.SqlParameter()
        Dim fromDate As Date = If(context Is Nothing, New Date(Today.Year, Today.Month, 1), context.FromDate.Date)
        Dim toDate As Date = If(context Is Nothing, Today, context.ToDate.Date)
        If toDate < fromDate Then toDate = fromDate
        Dim days As Integer = CInt((toDate - fromDate).TotalDays) + 1
        Dim parameters As New List(Of SqlClient.SqlParameter)(QueryParameters(context))
        parameters.Add(New SqlClient.SqlParameter("@ProjectsPrevFrom", SqlDbType.Date) With {.Value = fromDate.AddDays(-days)})
        parameters.Add(New SqlClient.SqlParameter("@ProjectsPrevToExclusive", SqlDbType.Date) With {.Value = fromDate})
        Return parameters.ToArray()
    End Function

    ''' <summary>
    ''' Grid indicator text: late and over budget together first, then each alone, then a fixed
    ''' label for other state-1 projects and a dash for the rest.
    ''' </summary>
    Private Shared Function FlagExpression() As String
        Return "CASE WHEN r.IsLate=1 AND r.IsOverBudget=1 THEN N'متأخر ومتجاوز' WHEN r.IsLate=1 THEN N'متأخر' WHEN r.IsOverBudget=1 THEN N'تجاوز الموازنة' WHEN r.ProjectState=1 THEN N'سليم' ELSE N'—' END"
    End Function

    Private Shared Function DrilldownFilter(context As VelratoWorkspaceModuleDashboardContext, dimension As String) As String
        If context Is Nothing Then Return String.Empty
        Dim value As String = If(context.DrilldownValue, String.Empty).Trim()
        Select Case If(context.DrilldownKey, String.Empty).Trim().ToUpperInvariant()
            Case "PROJECTFLAG"
                Select Case value.ToUpperInvariant()
                    Case "ACTIVE" : Return " AND r.ProjectState=1"
                    Case "LATE" : Return " AND r.IsLate=1"
                    Case "OVERBUDGET" : Return " AND r.IsOverBudget=1"
                    Case "IDLE" : Return " AND r.IsIdle=1"
                End Select
            Case "PROJECTID"
                Dim projectID As Long
                Return If(Long.TryParse(value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, projectID) AndAlso projectID > 0,
                          " AND r.ProjectID=" & projectID.ToString(System.Globalization.CultureInfo.InvariantCulture), " AND 1=0")
            Case "CHARTARGUMENT"
                Select Case dimension
                    Case DimensionTopProfit : Return " AND r.ProjectName=@WorkspaceDrilldownValue"
                    ' The blank-customer label here must equal the one CustomerLabel uses, or
                    ' clicking that bar would match no rows.
                    Case DimensionCustomer : Return " AND ISNULL(NULLIF(r.CustomerName,N''),N'بلا عميل')=@WorkspaceDrilldownValue"
                    Case Else : Return " AND r.StateName=@WorkspaceDrilldownValue"
                End Select
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Profit and customer charts show amounts, so without amount rights every request falls back
    ''' to the state chart. Example: "topprofit" becomes TopProfit when amounts are allowed and
    ''' State otherwise.
    ''' </summary>
    Private Shared Function ResolveDimension(context As VelratoWorkspaceModuleDashboardContext, amountsAllowed As Boolean) As String
        Dim requested As String = If(context IsNot Nothing, If(context.AnalysisDimensionKey, String.Empty), String.Empty)
        Dim value As String = requested.Trim()
        If amountsAllowed AndAlso String.Equals(value, DimensionTopProfit, StringComparison.OrdinalIgnoreCase) Then Return DimensionTopProfit
        If amountsAllowed AndAlso String.Equals(value, DimensionCustomer, StringComparison.OrdinalIgnoreCase) Then Return DimensionCustomer
        Return DimensionState
    End Function

    Private Shared Function ChartTitle(dimension As String) As String
        Select Case dimension
            Case DimensionTopProfit : Return "المشاريع الأعلى ربحًا في الفترة"
            Case DimensionCustomer : Return "صافي الإيرادات حسب العميل"
            Case Else : Return "المشاريع حسب الحالة"
        End Select
    End Function

    Private Shared Function ChartArgumentCaption(dimension As String) As String
        Select Case dimension
            Case DimensionTopProfit : Return "المشروع"
            Case DimensionCustomer : Return "العميل"
            Case Else : Return "الحالة"
        End Select
    End Function

    Private Shared Function ChartValueCaption(dimension As String) As String
        Select Case dimension
            Case DimensionTopProfit : Return "صافي الربح"
            Case DimensionCustomer : Return "صافي الإيرادات"
            Case Else : Return "عدد المشاريع"
        End Select
    End Function

    Private Shared Function DetailTitle() As String
        Return "المشاريع — أرقام الفترة واستهلاك الموازنة منذ البداية"
    End Function

    Private Shared Function AccentColor() As Color
        Return Color.FromArgb(37, 99, 235)
    End Function

    ''' <summary>
    ''' Column definitions for the detail grid. The captions match the column aliases returned by
    ''' LoadMovementPageAsync's page query.
    ''' </summary>
    Private Shared Function DetailColumns() As SilaWorkspaceGridColumnDefinition()
        Return {
            DetailColumn("ProjectID", "TblProject.ProjectID", -1, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("المشروع", "TblProject.ProjectName", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("العميل", "TblTree.TreeName via TblProject.CustomerTreeID", 1, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الحالة", "TblProject.ProjectState", 2, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("قيمة العقد", "TblProject.ContractValue", 3, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("صافي الإيرادات", "Project statement net revenue within period", 4, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("التكلفة", "Project statement total cost within period", 5, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("صافي الربح", "Net revenue - total cost", 6, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("الهامش %", "Net profit / net revenue", 7, "N1", True, True, False, DevExpress.Data.SummaryItemType.None, "Percent"),
            DetailColumn("استهلاك الموازنة %", "Cost since start / TblProject.EstimatedCost", 8, "N1", True, True, False, DevExpress.Data.SummaryItemType.None, "Percent"),
            DetailColumn("الإنجاز الزمني %", "Elapsed days / planned days", 9, "N1", False, True, False, DevExpress.Data.SummaryItemType.None, "Percent"),
            DetailColumn("المؤشر", "Late / over budget flags", 10, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("المستندات", "Tagged invoices, receipts and journals within period", 11, "N0", False, True, False, DevExpress.Data.SummaryItemType.None, "")
        }
    End Function

    ''' <summary>
    ''' Builds a two-column chart table. TopProfit takes projects with any revenue or cost, top 10
    ''' by NetProfit. Customer sums NetRevenue per customer label, drops zero totals and keeps the
    ''' top 10. State counts projects per ProjectState in state order, named by
    ''' SilaProjectService.StateName.
    ''' </summary>
    Private Shared Function BuildChart(rows As List(Of DataRow), dimension As String) As DataTable
        Dim table As New DataTable("ProjectsChart")
        table.Columns.Add("Argument", GetType(String))
        table.Columns.Add("MetricValue", GetType(Decimal))

        Select Case dimension
            Case DimensionTopProfit
                For Each row In rows.Where(Function(item) Number(item, "NetRevenue") <> 0D OrElse Number(item, "TotalCost") <> 0D).OrderByDescending(Function(item) Number(item, "NetProfit")).Take(10)
                    table.Rows.Add(Convert.ToString(row("ProjectName"), Globalization.CultureInfo.CurrentCulture), Number(row, "NetProfit"))
                Next
            Case DimensionCustomer
                For Each customer In rows.GroupBy(Function(item) CustomerLabel(item)).Select(Function(group) New With {.Name = group.Key, .Value = group.Sum(Function(item) Number(item, "NetRevenue"))}).Where(Function(group) group.Value <> 0D).OrderByDescending(Function(group) group.Value).Take(10)
                    table.Rows.Add(customer.Name, customer.Value)
                Next
            Case Else
                For Each group In rows.GroupBy(Function(item) CInt(Number(item, "ProjectState"))).OrderBy(Function(item) item.Key)
                    table.Rows.Add(SilaProjectService.StateName(group.Key), CDec(group.Count()))
                Next
        End Select
        Return table
    End Function

    ''' <summary>
    ''' Blank or whitespace-only names are grouped under one fixed label, which DrilldownFilter also
    ''' matches.
    ''' </summary>
    Private Shared Function CustomerLabel(row As DataRow) As String
        Dim label As String = Convert.ToString(row("CustomerName"), Globalization.CultureInfo.CurrentCulture).Trim()
        Return If(label.Length = 0, "بلا عميل", label)
    End Function

    ''' <summary>
    ''' Alert schema shared by BuildAlerts, AddOverItemAlerts and FeatureOffSnapshot. Rows.Add calls
    ''' must supply values in this column order.
    ''' </summary>
    Private Shared Function NewAlertsTable() As DataTable
        Dim table As New DataTable("WorkspaceAlerts")
        table.Columns.Add("Title", GetType(String))
        table.Columns.Add("AlertText", GetType(String))
        table.Columns.Add("CategoryName", GetType(String))
        table.Columns.Add("DrilldownKey", GetType(String))
        table.Columns.Add("DrilldownValue", GetType(String))
        Return table
    End Function

    ''' <summary>
    ''' Adds up to five alerts each for late, over-budget and idle projects, each drilling down by
    ''' ProjectID. One setup alert is added when untaggedDocs is above zero; -1 and 0 add nothing.
    ''' </summary>
    Private Shared Function BuildAlerts(rows As List(Of DataRow), amountsAllowed As Boolean, untaggedDocs As Integer) As DataTable
        Dim alerts = NewAlertsTable()
        Dim today As Date = Date.Today
        ' Late projects are ordered by finish date, oldest first. IsLate rows always have a
        ' DateFinish from the SQL, so the conversion below has a value. Days late is today minus
        ' the finish date, so a finish 12 days ago prints 12.
        For Each row In rows.Where(Function(item) Number(item, "IsLate") = 1D).OrderBy(Function(item) If(IsDBNull(item("DateFinish")), today, CDate(item("DateFinish")))).Take(5)
            Dim finish As Date = CDate(row("DateFinish"))
            alerts.Rows.Add(Convert.ToString(row("ProjectName"), Globalization.CultureInfo.CurrentCulture), "متأخر " & CInt((today - finish.Date).TotalDays).ToString("N0", Globalization.CultureInfo.CurrentCulture) & " يومًا عن تاريخ النهاية " & finish.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture) & ".", "مشاريع متأخرة", "ProjectID", Convert.ToString(row("ProjectID"), Globalization.CultureInfo.InvariantCulture))
        Next
        For Each row In rows.Where(Function(item) Number(item, "IsOverBudget") = 1D).OrderByDescending(Function(item) Number(item, "BudgetPercent")).Take(5)
            ' Without amount rights the percentage is left out of the text, because SummarySelect
            ' returns BudgetPercent as NULL then.
            alerts.Rows.Add(Convert.ToString(row("ProjectName"), Globalization.CultureInfo.CurrentCulture), If(Not amountsAllowed, "تجاوزت التكلفة الفعلية التكلفة التقديرية.", "استهلك " & Number(row, "BudgetPercent").ToString("N1", Globalization.CultureInfo.CurrentCulture) & "% من التكلفة التقديرية منذ البداية."), "تجاوز الموازنة", "ProjectID", Convert.ToString(row("ProjectID"), Globalization.CultureInfo.InvariantCulture))
        Next
        ' Idle projects are not ordered, so which five appear follows the row order of the query
        ' result.
        For Each row In rows.Where(Function(item) Number(item, "IsIdle") = 1D).Take(5)
            alerts.Rows.Add(Convert.ToString(row("ProjectName"), Globalization.CultureInfo.CurrentCulture), "مشروع جارٍ بلا أي مستند في الفترة المحددة.", "مشاريع بلا حركة", "ProjectID", Convert.ToString(row("ProjectID"), Globalization.CultureInfo.InvariantCulture))
        Next
        If untaggedDocs > 0 Then
            alerts.Rows.Add("مستندات الفترة بلا مشروع", untaggedDocs.ToString("N0", Globalization.CultureInfo.CurrentCulture) & " سطر قيد وإيصال على حسابات الإيرادات والمصروفات بلا مشروع مع تفعيل «إلزام اختيار المشروع». أسندها من «تخصيص المشاريع».", "إعداد المشاريع", String.Empty, String.Empty)
        End If
        Return alerts
    End Function

    ''' <summary>
    ''' Adds up to five over-plan item alerts, showing amounts only with amount rights. A Nothing
    ''' list, as when the item lookup failed, adds nothing.
    ''' </summary>
    Private Shared Sub AddOverItemAlerts(table As DataTable, items As List(Of VelratoProjectItemOverPlan), amountsAllowed As Boolean)
        If table Is Nothing OrElse items Is Nothing Then Return
        For Each item In items.Take(5)
            table.Rows.Add(item.ProjectName & " ◂ " & item.ItemName, If(amountsAllowed, "الفعلي " & item.Actual.ToString("N3", Globalization.CultureInfo.CurrentCulture) & " من مخطط " & item.Planned.ToString("N3", Globalization.CultureInfo.CurrentCulture) & " (" & item.Percent.ToString("N1", Globalization.CultureInfo.CurrentCulture) & "%).", "تجاوز الصرف على البند تكلفته المخططة."), "بنود تجاوزت المخطط", "ProjectID", item.ProjectID.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub

    ''' <summary>
    ''' Fills comparison fields on the visible metric with the given key. Example: current 150 and
    ''' previous −100 give change 250 and percent 250/100*100 = 250. A previous value of 0 reports 0
    ''' percent instead of dividing by zero.
    ''' </summary>
    Private Shared Sub ApplyComparison(snapshot As SilaWorkspaceModuleDashboardSnapshot, metricKey As String, previousValue As Decimal)
        Dim metric = snapshot.Metrics.FirstOrDefault(Function(candidate) String.Equals(candidate.Key, metricKey, StringComparison.OrdinalIgnoreCase))
        If metric Is Nothing OrElse Not metric.IsVisible Then Return
        metric.HasComparison = True
        metric.PreviousValue = previousValue
        metric.ChangeValue = metric.Value - previousValue
        metric.ChangePercent = If(previousValue = 0D, 0D, metric.ChangeValue / Math.Abs(previousValue) * 100D)
    End Sub

    ''' <summary>
    ''' Placeholder snapshot with empty tables and one setup alert that has no drilldown target.
    ''' </summary>
    Private Shared Function FeatureOffSnapshot() As SilaWorkspaceModuleDashboardSnapshot
        Dim alerts = NewAlertsTable()
        alerts.Rows.Add(FeatureOffTitle, FeatureOffHint, "إعداد المشاريع", String.Empty, String.Empty)
        Return New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = AccentColor(), .ChartRows = New DataTable(), .DetailRows = New DataTable(),
            .Alerts = alerts, .ChartTitle = "المشاريع", .ChartErrorMessage = "ميزة المشاريع غير مفعّلة بعد. تظهر الأرقام بعد التفعيل.",
            .AlertsTitle = "تنبيهات المشاريع", .DetailTitle = DetailTitle(), .EmptyMessage = "ميزة المشاريع غير مفعّلة بعد."
        }
    End Function

    ''' <summary>
    ''' Order of work: scope and dimension, feature check, statics, then the figures and untagged
    ''' queries together with the over-plan item lookup. Statics come first because BuildFiguresSql
    ''' and UntaggedSql depend on them. A statics failure returns a snapshot carrying only the error
    ''' message and titles.
    ''' </summary>
    Public Overrides Async Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As Threading.CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        Dim scope = CaptureScope(context)
        Dim dimension = ResolveDimension(context, scope.AmountsAllowed)
        If Not Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken) Then Return FeatureOffSnapshot()
        Dim staticsResult As SilaWorkspaceSectionLoadResult = Await LoadStaticsAsync(context, cancellationToken)
        If Not staticsResult.Succeeded Then
            Return New SilaWorkspaceModuleDashboardSnapshot With {.AccentColor = AccentColor(), .MetricsErrorMessage = "تعذر تحميل مؤشرات المشاريع.", .ChartTitle = ChartTitle(dimension), .DetailTitle = DetailTitle()}
        End If
        Dim statics As ExpenseStatics = ReadStatics(staticsResult.Rows)

        ' The figures and untagged queries start here and run concurrently. The untagged load
        ' passes an empty error message, and its failure only means no untagged alert is shown.
        Dim figuresTask = SilaWorkspaceSectionDataLoader.LoadAsync(
            "Projects.Figures", BuildFiguresSql(scope, statics, True, SummarySelect(scope)),
            SummaryParameters(context), "تعذر تحميل مؤشرات المشاريع.", cancellationToken)
        Dim untaggedTask = SilaWorkspaceSectionDataLoader.LoadAsync(
            "Projects.Untagged", UntaggedSql(scope, statics), QueryParameters(context),
            String.Empty, cancellationToken)
        Dim connectionString = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
        ' The item lookup runs synchronously on a pool thread. Per Task.Run, the token only
        ' prevents it from starting.
        Dim overItemsTask = Task.Run(Function() SilaProjectItemService.OverPlannedItems(connectionString, 5), cancellationToken)
        Dim results = Await Task.WhenAll(figuresTask, untaggedTask)
        Dim figuresResult As SilaWorkspaceSectionLoadResult = results(0)
        Dim untaggedResult As SilaWorkspaceSectionLoadResult = results(1)
        Dim overItems As List(Of VelratoProjectItemOverPlan) = Nothing
        ' Cancellation is rethrown. Any other failure of the item lookup is swallowed, so the
        ' dashboard still loads without those alerts.
        Try
            overItems = Await overItemsTask
        Catch ex As OperationCanceledException
            Throw
        Catch
            overItems = Nothing
        End Try

        ' Values use format N0 for state counts and N2 for the amount dimensions.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = AccentColor(),
            .MetricsErrorMessage = figuresResult.ErrorMessage,
            .DetailRows = New DataTable(),
            .ChartTitle = ChartTitle(dimension),
            .ChartBinding = New SilaWorkspaceChartBindingDefinition With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = ChartArgumentCaption(dimension), .ValueCaption = ChartValueCaption(dimension), .ArgumentFormatString = "{A}", .ValueFormatString = If(dimension = DimensionState, "{V:N0}", "{V:N2}")},
            .AlertsTitle = "تنبيهات المشاريع", .DetailTitle = DetailTitle(), .ChartKind = VelratoWorkspaceModuleChartKind.Bar,
            .EmptyMessage = "لا توجد مشاريع مطابقة."
        }
        SetDetailColumns(snapshot, DetailColumns())
        ' On a figures failure the snapshot keeps its titles and detail columns but has no
        ' metrics, chart rows or alerts.
        If Not figuresResult.Succeeded Then
            snapshot.ChartErrorMessage = figuresResult.ErrorMessage
            Return snapshot
        End If

        Dim rows = figuresResult.Rows.Rows.Cast(Of DataRow)().ToList()
        ' Previous-period totals are summed over all returned projects. They are used only when
        ' amounts are allowed, since otherwise these columns are NULL.
        Dim previousRevenue As Decimal = rows.Sum(Function(row) Number(row, "PrevNetRevenue"))
        Dim previousCost As Decimal = rows.Sum(Function(row) Number(row, "PrevTotalCost"))
        Dim availability = If(scope.AmountsAllowed, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.AmountsHidden)

        ' Count metrics stay Available even without amount rights, while amount metrics take the
        ' computed availability. The metric keys given here are what ApplyComparison looks up.
        AddMetric(snapshot, "المشاريع الجارية", Enumerable.Count(rows, Function(row) CInt(Number(row, "ProjectState")) = 1), VelratoWorkspaceMetricKind.Count, "ActiveProjects", False, VelratoWorkspaceMetricAvailability.Available, "ProjectFlag", "Active", "CurrentState", "COUNT(TblProject) WHERE ProjectState=1", "Project", "")
        AddMetric(snapshot, "مشاريع متأخرة", rows.Sum(Function(row) Number(row, "IsLate")), VelratoWorkspaceMetricKind.Count, "LateProjects", False, VelratoWorkspaceMetricAvailability.Available, "ProjectFlag", "Late", "CurrentState", "ProjectState=1 AND DateFinish<today", "Project", "")
        AddMetric(snapshot, "صافي الإيرادات", rows.Sum(Function(row) Number(row, "NetRevenue")), VelratoWorkspaceMetricKind.Amount, "NetRevenue", True, availability, String.Empty, String.Empty, "CurrentPeriod", "SUM(TblFatora.FatoraAlsafy) types 1,22 minus 3 tagged with a project", "Project", "")
        AddMetric(snapshot, "إجمالي التكلفة", rows.Sum(Function(row) Number(row, "TotalCost")), VelratoWorkspaceMetricKind.Amount, "TotalCost", True, availability, String.Empty, String.Empty, "CurrentPeriod", "Cost of sales + materials (15-16) + expense accounts, project statement rules", "Project", "")
        AddMetric(snapshot, "صافي الربح", rows.Sum(Function(row) Number(row, "NetProfit")), VelratoWorkspaceMetricKind.Amount, "NetProfit", True, availability, String.Empty, String.Empty, "CurrentPeriod", "Net revenue - total cost", "Project", "")
        AddMetric(snapshot, "تجاوزت الموازنة", rows.Sum(Function(row) Number(row, "IsOverBudget")), VelratoWorkspaceMetricKind.Count, "OverBudget", False, VelratoWorkspaceMetricAvailability.Available, "ProjectFlag", "OverBudget", "Cumulative", "Cost since project start > TblProject.EstimatedCost", "Project", "")
        ' Previous profit is derived from the two previous totals, matching NetProfit = NetRevenue
        ' − TotalCost.
        If scope.AmountsAllowed Then
            ApplyComparison(snapshot, "NetRevenue", previousRevenue)
            ApplyComparison(snapshot, "TotalCost", previousCost)
            ApplyComparison(snapshot, "NetProfit", previousRevenue - previousCost)
        End If

        snapshot.ChartRows = BuildChart(rows, dimension)
        ' A failed or empty untagged query passes −1, so no untagged alert is added.
        snapshot.Alerts = BuildAlerts(rows, scope.AmountsAllowed, If(untaggedResult.Succeeded AndAlso untaggedResult.Rows.Rows.Count > 0, CInt(Number(untaggedResult.Rows.Rows(0), "UntaggedDocs")), -1))
        AddOverItemAlerts(snapshot.Alerts, overItems, scope.AmountsAllowed)
        Return snapshot
    End Function

    ''' <summary>
    ''' Paged grid: builds a count query and a page query over the same CTE chain and filter,
    ''' without the previous-period CTEs. Unlike LoadAsync, a disabled feature returns an empty
    ''' first page with a page size of at least 1, and a statics failure throws.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As Threading.CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        Dim scope = CaptureScope(context)
        Dim dimension = ResolveDimension(context, scope.AmountsAllowed)
        If Not Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken) Then Return New VelratoWorkspaceMovementPage With {.PageIndex = 1, .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))}
        Dim staticsResult As SilaWorkspaceSectionLoadResult = Await LoadStaticsAsync(context, cancellationToken)
        If Not staticsResult.Succeeded Then Throw New InvalidOperationException("تعذر قراءة حسابات المصروفات للمشاريع.")
        Dim statics As ExpenseStatics = ReadStatics(staticsResult.Rows)
        ' The search and drilldown conditions both target alias r and are shared by the count and
        ' page queries, so TotalRows matches the paged rows.
        Dim filter = " WHERE 1=1" & SearchFilter(context, New String() {"r.ProjectName", "r.ProjectNo", "r.CustomerName"}) & DrilldownFilter(context, dimension)
        Dim countSql = BuildFiguresSql(scope, statics, False, " SELECT COUNT(1) AS TotalRows FROM ProjectRows r" & filter)
        ' The final part starts with a comma to add PageRows to the CTE list. Rows are numbered
        ' active first, then by profit descending, or by name when amounts are hidden, with
        ' ProjectID descending as the tie-break. The page is then cut by RowNo range.
        Dim dataSql = BuildFiguresSql(scope, statics, False, ", PageRows AS (SELECT r.ProjectID,r.ProjectName AS [المشروع],r.CustomerName AS [العميل],r.StateName AS [الحالة]" & If(scope.AmountsAllowed, ",r.ContractValue AS [قيمة العقد],r.NetRevenue AS [صافي الإيرادات],r.TotalCost AS [التكلفة],r.NetProfit AS [صافي الربح],r.MarginPercent AS [الهامش %],r.BudgetPercent AS [استهلاك الموازنة %]", String.Empty) & ",r.TimePercent AS [الإنجاز الزمني %]," & FlagExpression() & " AS [المؤشر],r.DocCount AS [المستندات], ROW_NUMBER() OVER(ORDER BY CASE WHEN r.ProjectState=1 THEN 0 ELSE 1 END," & If(scope.AmountsAllowed, "r.NetProfit DESC,", "r.ProjectName,") & "r.ProjectID DESC) AS RowNo FROM ProjectRows r" & filter & ") SELECT * FROM PageRows WHERE RowNo BETWEEN " & PageStart(context).ToString(Globalization.CultureInfo.InvariantCulture) & " AND " & PageEnd(context).ToString(Globalization.CultureInfo.InvariantCulture) & " ORDER BY RowNo")
        Return Await ExecuteMovementPageAsync(context, countSql, dataSql, cancellationToken)
    End Function

End Class
