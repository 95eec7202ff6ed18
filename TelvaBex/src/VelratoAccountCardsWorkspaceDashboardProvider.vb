' Supplies the account-cards workspace dashboard. LoadAsync builds three SQL statements over
' TblTree and posted TblQaid/TblQaidNo entries: headline counts, a per-dimension account chart,
' and the twelve most dormant accounts. It runs them concurrently through LoadSectionAsync, so
' each one can fail on its own, and assembles the results into one snapshot. LoadMovementPageAsync
' builds a filtered, paged list of leaf accounts from the same CTE chain that CardEdgesCte and
' BuildBusinessClassificationCte produce, and may attach work-branch balances to the page's
' DataTable under two ExtendedProperties keys. TryGetBalanceCell reads those keys back for each
' row and repeats the cost-center and currency checks, so a balance is handed out only while
' CurrentBalanceCost still matches the cost center it was read for.
Imports System.Globalization
Imports System.Threading

''' <summary>
''' تحليل بطاقات الحسابات داخل مساحة العمل.
''' ويزوّد المستخدم بتصنيف الحسابات ودليل البطاقات وتقارير التحليل.
''' </summary>
Public NotInheritable Class VelratoAccountCardsWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    ''' <summary>
    ''' Parses the dimension key case-insensitively after trimming. A null context, a null or blank
    ''' key, or text that does not parse falls back to BusinessClassification. For example, "
    ''' accountgroup " gives AccountGroup, while "xyz" gives BusinessClassification.
    ''' </summary>
    Private Shared Function ResolveAnalysisDimension(
        context As VelratoWorkspaceModuleDashboardContext) As SilaAccountCardsAnalysisDimension

        Dim key As String =
            If(context IsNot Nothing, If(context.AnalysisDimensionKey, String.Empty), String.Empty)
        Dim parsed As SilaAccountCardsAnalysisDimension
        If [Enum].TryParse(Of SilaAccountCardsAnalysisDimension)(key.Trim(), True, parsed) Then
            Return parsed
        End If
        Return SilaAccountCardsAnalysisDimension.BusinessClassification
    End Function

    ''' <summary>
    ''' Returns a SQL expression used as the chart argument and, in LoadMovementPageAsync, as the
    ''' left side of the chart drilldown comparison. The first two cases read columns of alias t and
    ''' replace null or blank trimmed text with a fixed label, so empty values group together. The
    ''' default case reads alias ca, so it only works in a query that joins the ClassifiedAccounts
    ''' CTE.
    ''' </summary>
    Private Shared Function GetAnalysisDimensionExpression(
        dimension As SilaAccountCardsAnalysisDimension) As String

        Select Case dimension
            Case SilaAccountCardsAnalysisDimension.AccountType
                Return "ISNULL(NULLIF(LTRIM(RTRIM(t.TreeType)),N''),N'غير محدد')"
            Case SilaAccountCardsAnalysisDimension.AccountGroup
                Return "ISNULL(NULLIF(LTRIM(RTRIM(t.TreeGroup)),N''),N'غير مصنف')"
            Case Else
                Return "ca.BusinessCategory"
        End Select
    End Function

    ''' <summary>
    ''' Chart title for the chosen dimension. As in the expression and caption functions, any value
    ''' other than the two named ones falls to the business-classification text.
    ''' </summary>
    Private Shared Function GetAnalysisDimensionTitle(
        dimension As SilaAccountCardsAnalysisDimension) As String

        Select Case dimension
            Case SilaAccountCardsAnalysisDimension.AccountType
                Return "تصنيف الحسابات حسب نوع الحساب"
            Case SilaAccountCardsAnalysisDimension.AccountGroup
                Return "تصنيف الحسابات حسب المجموعة"
            Case Else
                Return "تصنيف الحسابات حسب نشاط الأعمال"
        End Select
    End Function

    ''' <summary>
    ''' Axis caption for the chart argument, chosen by the same three-way split as the title and the
    ''' expression.
    ''' </summary>
    Private Shared Function AccountCardsChartArgumentCaption(
        dimension As SilaAccountCardsAnalysisDimension) As String

        Select Case dimension
            Case SilaAccountCardsAnalysisDimension.AccountType
                Return "نوع الحساب"
            Case SilaAccountCardsAnalysisDimension.AccountGroup
                Return "مجموعة الحساب"
            Case Else
                Return "تصنيف نشاط الأعمال"
        End Select
    End Function

    ''' <summary>
    ''' Opens the WITH chain with a CardEdges CTE that lists each account's parent. Every leaf test
    ''' in this class checks for a non-deleted CardEdges row whose ParentID is the account. When the
    ''' schema has card membership, CardParentOverrideID takes precedence over TreeParentID, so an
    ''' override moves a card under another parent for all these queries.
    ''' </summary>
    Private Shared Function CardEdgesCte(
        capabilities As SilaAccountCardsSchemaCapabilities) As String

        Dim source As String =
            If(capabilities IsNot Nothing AndAlso capabilities.HasCardMembership,
               "SELECT TreeID,COALESCE(CardParentOverrideID,TreeParentID) AS ParentID,Del FROM dbo.TblTree",
               "SELECT TreeID,TreeParentID AS ParentID,Del FROM dbo.TblTree")
        ' The leading semicolon and WITH start the statement; callers append further CTEs after a
        ' comma and then the final SELECT.
        Return ";WITH CardEdges AS (" & source & ")"
    End Function

    ''' <summary>
    ''' المنطق العمودي الوحيد لبطاقات الحسابات إن وجد:
    ''' يضع الحساب في أول مجموعة تظهر في TblTreeStatic.
    ''' </summary>
    Private Shared Function BuildBusinessClassificationCte(
        capabilities As SilaAccountCardsSchemaCapabilities) As String

        ' Root column names and their labels are parallel arrays. Position i gives BusinessOrder
        ' i+1, so the order stays fixed even when some columns are absent. For example, with only
        ' TreeID_Supplier and TreeID_Bank present, the orders are 2 and 4.
        Dim roots() As String = {
            "TreeID_Customer", "TreeID_Supplier", "TreeID_Khazena",
            "TreeID_Bank", "TreeID_Masrof", "TreeID_Employee",
            "TreeID_Mandob", "TreeID_OtherMaden", "TreeID_OtherDaen"}

        Dim labels() As String = {
            "العملاء", "الموردون", "الخزائن", "البنوك", "المصروفات",
            "الموظفون", "المندوبون", "مدينون آخرون", "دائنون آخرون"}

        Dim rootSources As New List(Of String)
        If capabilities IsNot Nothing AndAlso capabilities.HasTreeStaticTable Then
            For index As Integer = 0 To roots.Length - 1
                ' Only roots whose column exists become VALUES rows of (order, label, root id).
                ' Each label goes through SqlText before it is placed inside N'...'. A null root
                ' is read as 0, which the later RootID>0 filter drops.
                If capabilities.HasRootColumn(roots(index)) Then
                    rootSources.Add(
                        "(" & (index + 1).ToString(Globalization.CultureInfo.InvariantCulture) &
                        ",N'" & SqlText(labels(index)) & "',CONVERT(bigint,ISNULL(s.[" & roots(index) & "],0)))")
                End If
            Next
        End If

        Dim edges As String = CardEdgesCte(capabilities) & ","
        ' Without a static table or any root column there is nothing to walk, so every non-deleted
        ' leaf gets the catch-all category with order 99. Hidden leaves are still included;
        ' callers filter HideTree themselves.
        If rootSources.Count = 0 Then
            Return edges &
                " ClassifiedAccounts AS (SELECT t.TreeID,99 AS BusinessOrder,N'أخرى' AS BusinessCategory" &
                " FROM TblTree t WHERE ISNULL(t.Del,0)<>1" &
                " AND NOT EXISTS(SELECT 1 FROM CardEdges c WHERE c.ParentID=t.TreeID AND ISNULL(c.Del,0)<>1))"
        End If

        ' Only one TblTreeStatic row is used. With an IDNumber column it is the row with the
        ' highest IDNumber; without one, TOP(1) has no ORDER BY and the server picks the row.
        Dim staticOrder As String =
            If(capabilities.HasIdNumber, " ORDER BY IDNumber DESC", "")
        ' The recursive AccountHierarchy walks down CardEdges from each root, carrying the root's
        ' order and label and skipping deleted edges and rows that name themselves as parent. A
        ' leaf reached from several roots keeps the lowest BusinessOrder; for example, an account
        ' under both the customer root (1) and the employee root (6) is classified under
        ' customers. Leaves under no root get order 99. Callers add OPTION(MAXRECURSION 32767)
        ' because SQL Server's default limit of 100 levels would abort deeper trees.
        Return edges &
            " StaticRoots AS (SELECT TOP(1) * FROM TblTreeStatic" & staticOrder & ")," &
            " BusinessRoots AS (SELECT v.BusinessOrder,v.BusinessCategory,v.RootID" &
            " FROM StaticRoots s CROSS APPLY (VALUES" &
            String.Join(",", rootSources) &
            ") v(BusinessOrder,BusinessCategory,RootID) WHERE v.RootID>0)," &
            " AccountHierarchy AS (SELECT BusinessOrder,BusinessCategory,RootID AS TreeID" &
            " FROM BusinessRoots UNION ALL SELECT h.BusinessOrder,h.BusinessCategory,c.TreeID" &
            " FROM AccountHierarchy h JOIN CardEdges c ON c.ParentID=h.TreeID" &
            " WHERE ISNULL(c.Del,0)<>1 AND c.TreeID<>h.TreeID)," &
            " ClassifiedAccounts AS (SELECT t.TreeID,ISNULL(cls.BusinessOrder,99) AS BusinessOrder," &
            " ISNULL(cls.BusinessCategory,N'أخرى') AS BusinessCategory" &
            " FROM TblTree t OUTER APPLY (SELECT TOP(1) h.BusinessOrder,h.BusinessCategory" &
            " FROM AccountHierarchy h WHERE h.TreeID=t.TreeID ORDER BY h.BusinessOrder) cls" &
            " WHERE ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM CardEdges c" &
            " WHERE c.ParentID=t.TreeID AND ISNULL(c.Del,0)<>1))"
    End Function

    ''' <summary>
    ''' Outcome of one dashboard query. Table starts as an empty DataTable, so the snapshot can take
    ''' Table from a failed section without a null check.
    ''' </summary>
    Private NotInheritable Class AccountCardsSectionResult
        Public Property Succeeded As Boolean
        Public Property Table As DataTable = New DataTable
        Public Property ErrorMessage As String = String.Empty
    End Class

    ''' <summary>
    ''' Runs one SQL statement with the context's query parameters and returns its first table. A
    ''' cancellation through the caller's token propagates. Any other exception, including a
    ''' cancellation the token did not raise, is recorded under "AccountCardsDashboard." plus the
    ''' stage name, together with the schema description. It is then turned into a failed result
    ''' carrying userMessage, so a fault in one section leaves the other sections of LoadAsync
    ''' intact.
    ''' </summary>
    Private Shared Async Function LoadSectionAsync(
        stageName As String,
        sql As String,
        context As VelratoWorkspaceModuleDashboardContext,
        schemaCapabilities As SilaAccountCardsSchemaCapabilities,
        userMessage As String,
        cancellationToken As CancellationToken) As Task(Of AccountCardsSectionResult)

        Try
            Dim dataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(
                New String() {sql},
                QueryParameters(context),
                45,
                cancellationToken)
            Return New AccountCardsSectionResult With {
                .Succeeded = True,
                .Table = TableAt(dataSet, 0)
            }
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "AccountCardsDashboard." & stageName,
                If(schemaCapabilities?.Describe(), String.Empty), Nothing)
            Return New AccountCardsSectionResult With {
                .Succeeded = False,
                .Table = New DataTable,
                .ErrorMessage = If(userMessage, String.Empty)
            }
        End Try
    End Function

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "AccountCards"
        End Get
    End Property
    ''' <summary>
    ''' Column name of the balance detail column, used in the column definitions and for the column
    ''' LoadMovementPageAsync adds to the page.
    ''' </summary>
    Friend Const BalanceField As String = "الرصيد"
    ''' <summary>
    ''' ExtendedProperties keys on the page DataTable. The proof object is stored under
    ''' BalanceProofKey and, in multi-currency mode, the per-account currency lines under
    ''' BalanceLinesKey.
    ''' </summary>
    Private Const BalanceProofKey As String = "AccountCards.BalanceProof"
    Private Const BalanceLinesKey As String = "AccountCards.BalanceLines"

    ''' <summary>
    ''' Returns the cost center that balances must be scoped to: -1 means no balances, 0 means no
    ''' cost-center scoping, and a positive value is the user's TreeCostID. It returns -1 first when
    ''' the user number is negative, amounts cannot be viewed, or the program settings row lacks
    ''' ShowTreeAsTreeCost.
    ''' </summary>
    Private Shared Function CurrentBalanceCost() As Long
        Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userNumber < 0 OrElse
           Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() OrElse
           TelvaBexModule.ProgDr Is Nothing OrElse
           Not TelvaBexModule.ProgDr.Table.Columns.Contains("ShowTreeAsTreeCost") Then
            Return -1
        End If

        ' For a positive user, the loaded user row must exist, have UserNo, and carry the same
        ' user number; otherwise the function returns -1, so a mismatched user row never supplies
        ' a cost center.
        If userNumber > 0 AndAlso
           (TelvaBexModule.UserDr Is Nothing OrElse
            TelvaBexModule.UserDr.Table Is Nothing OrElse
            Not TelvaBexModule.UserDr.Table.Columns.Contains("UserNo") OrElse
            Convert.ToInt64(ReadUserValue("UserNo", CDec(-1))) <> userNumber) Then
            Return -1
        End If

        ' When the ShowTreeAsTreeCost setting is anything other than 1, balances are unscoped, so
        ' the result is 0.
        If TelvaBexModule.OBJ.ToDec(
            TelvaBexModule.ProgDr("ShowTreeAsTreeCost"), Nothing) <> 1D Then
            Return 0
        End If

        ' A missing TreeCostID defaults to 0 for user 0 (unscoped) and to -1 for other users (no
        ' balances). For example, with the setting at 1 and TreeCostID 3, the result is 3.
        Return Convert.ToInt64(
            ReadUserValue("TreeCostID", If(userNumber = 0, 0D, -1D)))
    End Function

    ''' <summary>
    ''' Gives a detail row's balance only while the page still carries a valid proof. The proof must
    ''' exist with an available request, its CostCenterID (null read as 0) must equal
    ''' CurrentBalanceCost at call time, and the register balances must still be locally current.
    ''' The value is looked up by the row's RecordID, and False is returned when the account has no
    ''' entry in the proof.
    ''' </summary>
    Friend Shared Function TryGetBalanceCell(
        row As DataRow,
        ByRef value As Object,
        ByRef lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine)) _
        As Boolean

        If row Is Nothing OrElse
           row.RowState = DataRowState.Deleted OrElse
           Not row.Table.Columns.Contains("RecordID") Then
            Return False
        End If

        Dim proof = TryCast(
            row.Table.ExtendedProperties(BalanceProofKey),
            SilaAccountRegisterBalances)
        If proof Is Nothing OrElse proof.Request Is Nothing OrElse
           Not proof.Request.IsAvailable OrElse
           CurrentBalanceCost() <> proof.Request.CostCenterID.GetValueOrDefault() OrElse
           Not SilaScopedAccountBalance.AreRegisterBalancesLocallyCurrent(proof) Then
            Return False
        End If

        Dim recordId As Long = CLng(row("RecordID"))
        If Not proof.Values.TryGetValue(recordId, value) Then Return False
        Dim lockedLines = TryCast(
            row.Table.ExtendedProperties(BalanceLinesKey),
            Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine)))
        ' Currency lines are optional. Without the dictionary, lines keeps what the caller passed
        ' in; with it, a missing key sets lines to Nothing. Either way the call returns True once
        ' a value was found.
        If lockedLines IsNot Nothing Then lockedLines.TryGetValue(recordId, lines)
        Return True
    End Function

    Public Overrides Async Function LoadAsync(
        context As VelratoWorkspaceModuleDashboardContext,
        cancellationToken As CancellationToken _
    ) As Task(Of SilaWorkspaceModuleDashboardSnapshot)

        Dim schemaCapabilities = Await SilaAccountCardsSchemaCapabilitiesCache.GetAsync(
            cancellationToken)

        ' ShowHideTree defaults to 1, so hidden accounts are counted unless the user setting is
        ' explicitly 0.
        Dim showHidden As Boolean =
            ReadUserValue("ShowHideTree", 1D) <> 0D
        Dim cardDate = DateFilter("t.SaveDate", context)
        Dim movementDate = DateFilter("n.DocumentDate", context)
        Dim edges = CardEdgesCte(schemaCapabilities)
        ' A visible leaf is not deleted, not hidden, and has no non-deleted child in CardEdges.
        ' The metrics, the non-business chart and the page's HideTree default all build on this
        ' leaf notion.
        Dim leafPredicate =
            "ISNULL(t.Del,0)<>1 AND ISNULL(t.HideTree,0)<>1" &
            " AND NOT EXISTS (SELECT 1 FROM CardEdges c WHERE c.ParentID=t.TreeID AND ISNULL(c.Del,0)<>1)"
        ' Movement means a posted entry in the period: both the line (TblQaid) and its header
        ' (TblQaidNo) are neither deleted nor waiting, and the document date passes the period
        ' filter.
        Dim movementPredicate =
            "EXISTS(SELECT 1 FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID" &
            " WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1 AND ISNULL(n.Del,0)<>1" &
            " AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(n.DocumentWait,0)<>1" &
            movementDate & ")"
        ' Builds a one-row query of counts. AccountsWithMovement and AccountsWithoutMovement split
        ' the visible leaves with one predicate and its negation, so they add up to LeafAccounts;
        ' for example, 120 leaves with 45 moved leaves 75 without. HiddenAccounts is NULL unless
        ' showHidden. CurrencyCount skips TreeCurrID 0, because NULLIF turns it into NULL, which
        ' COUNT DISTINCT ignores.
        Dim metricsSql = edges &
            " SELECT" &
            " (SELECT COUNT(1) FROM TblTree t WHERE " & leafPredicate & ") AS LeafAccounts," &
            " (SELECT COUNT(1) FROM TblTree t WHERE " & leafPredicate & cardDate & ") AS NewAccounts," &
            " (SELECT COUNT(1) FROM TblTree t WHERE " & leafPredicate & " AND " & movementPredicate & ")" &
            " AS AccountsWithMovement," &
            " (SELECT COUNT(1) FROM TblTree t WHERE " & leafPredicate & " AND NOT " &
            movementPredicate & ") AS AccountsWithoutMovement," &
            If(showHidden,
                " (SELECT COUNT(1) FROM TblTree t WHERE ISNULL(t.Del,0)<>1 AND ISNULL(t.HideTree,0)=1" &
                " AND NOT EXISTS(SELECT 1 FROM CardEdges c WHERE c.ParentID=t.TreeID AND ISNULL(c.Del,0)<>1))",
                " CAST(NULL AS bigint)") & " AS HiddenAccounts," &
            " (SELECT COUNT(DISTINCT NULLIF(t.TreeCurrID,0))" &
            " FROM TblTree t WHERE " & leafPredicate & ") AS CurrencyCount"

        Dim analysisDimension =
            ResolveAnalysisDimension(context)
        Dim analysisExpression =
            GetAnalysisDimensionExpression(analysisDimension)
        Dim businessClassificationCte =
            BuildBusinessClassificationCte(schemaCapabilities)

        Dim chartSql As String

        ' Business classification groups by order and category and sorts by order, so the bars
        ' follow the fixed root sequence with the catch-all category (99) last. The CTE already
        ' limits rows to non-deleted leaves, so only HideTree is filtered here. The recursive CTE
        ' needs the MAXRECURSION hint.
        If analysisDimension = SilaAccountCardsAnalysisDimension.BusinessClassification Then
            chartSql = businessClassificationCte &
        " SELECT " & analysisExpression &
        " AS Argument,COUNT(1) AS MetricValue" &
        " FROM ClassifiedAccounts ca JOIN TblTree t ON t.TreeID=ca.TreeID" &
        " WHERE ISNULL(t.HideTree,0)<>1" &
        " GROUP BY ca.BusinessOrder,ca.BusinessCategory" &
        " ORDER BY ca.BusinessOrder,ca.BusinessCategory OPTION(MAXRECURSION 32767)"
        Else
            ' The other dimensions need only CardEdges. They group the visible leaves by the
            ' dimension's text expression and sort by count descending, breaking ties by argument.
            chartSql = edges &
        " SELECT " & analysisExpression &
        " AS Argument,COUNT(1) AS MetricValue" &
        " FROM TblTree t WHERE " & leafPredicate &
        " GROUP BY " & analysisExpression &
        " ORDER BY MetricValue DESC,Argument"
        End If

        ' Lists up to 12 visible leaves with no posted movement in the period: never-moved
        ' accounts first, then the oldest last movement, then TreeID. The lm date is taken over
        ' all time, so an account idle only within the period still shows its earlier date and the
        ' days since it. This query always uses the business-classification CTE, whatever
        ' dimension the chart uses.
        Dim dormantSql = businessClassificationCte &
            " SELECT TOP(12) t.TreeID AS RecordID,t.TreeNum AS [رقم الحساب]," &
            "t.TreeName AS [اسم الحساب], ca.BusinessCategory AS [تصنيف الأعمال]," &
            "lm.LastMovementDate AS [آخر حركة], CASE WHEN lm.LastMovementDate IS NULL THEN NULL" &
            " ELSE DATEDIFF(day,lm.LastMovementDate,GETDATE()) END AS [أيام بلا حركة], t.TreeName AS Title," &
            "CASE WHEN lm.LastMovementDate IS NULL THEN N'لم تسجل حركة على الحساب'" &
            " ELSE N'آخر حركة: '+CONVERT(nvarchar(10),lm.LastMovementDate,120) END AS AlertText," &
            "N'حسابات خاملة' AS CategoryName" &
            " FROM ClassifiedAccounts ca JOIN TblTree t ON t.TreeID=ca.TreeID" &
            " OUTER APPLY (SELECT MAX(n.DocumentDate) AS LastMovementDate" &
            " FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID" &
            " WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1" &
            " AND ISNULL(n.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1" &
            " AND ISNULL(n.DocumentWait,0)<>1) lm" &
            " WHERE ISNULL(t.HideTree,0)<>1 AND NOT " & movementPredicate &
            " ORDER BY CASE WHEN lm.LastMovementDate IS NULL THEN 0 ELSE 1 END,lm.LastMovementDate,t.TreeID OPTION(MAXRECURSION 32767)"

        ' Section provenance:
        ' Metrics        -> TblTree, leaf/new/movement scopes, currency count
        ' Classification -> account counts grouped by the analysis dimension
        ' Alerts         -> oldest accounts without movement in the period
        Dim sectionTasks = New Task(Of AccountCardsSectionResult)() {
            LoadSectionAsync("Metrics", metricsSql, context, schemaCapabilities,
                "تعذر تحميل مؤشرات بطاقات الحسابات.", cancellationToken),
            LoadSectionAsync("Classification", chartSql, context, schemaCapabilities,
                "تعذر تحميل تصنيف الحسابات.", cancellationToken),
            LoadSectionAsync("DormantAccounts", dormantSql, context, schemaCapabilities,
                "تعذر تحميل الحسابات الأقدم بلا حركة.", cancellationToken)}
        ' The three queries run concurrently. Because LoadSectionAsync turns ordinary failures
        ' into results, WhenAll only faults on caller cancellation, and reading Result afterwards
        ' does not block.
        Await Task.WhenAll(sectionTasks)
        Dim metricsResult = sectionTasks(0).Result
        Dim chartResult = sectionTasks(1).Result
        Dim dormantResult = sectionTasks(2).Result

        Dim metricsTable = metricsResult.Table
        ' m is Nothing when the metrics query returned no row.
        Dim m As DataRow = If(metricsTable.Rows.Count = 0, Nothing, metricsTable.Rows(0))
        ' Alerts and DormantAccounts share one DataTable. DetailRows stays empty because the
        ' detail rows come page by page from LoadMovementPageAsync.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = Color.FromArgb(57, 102, 173),
            .MetricsErrorMessage = metricsResult.ErrorMessage,
            .ChartRows = chartResult.Table,
            .ChartErrorMessage = chartResult.ErrorMessage,
            .DetailRows = New DataTable,
            .DormantAccounts = dormantResult.Table,
            .Alerts = dormantResult.Table,
            .AlertsErrorMessage = dormantResult.ErrorMessage,
            .ChartTitle = GetAnalysisDimensionTitle(analysisDimension),
            .ChartBinding = New SilaWorkspaceChartBindingDefinition With {
                .ArgumentMember = "Argument",
                .ValueMember = "MetricValue",
                .ArgumentCaption = AccountCardsChartArgumentCaption(analysisDimension),
                .ValueCaption = "عدد الحسابات",
                .ArgumentFormatString = "{A}",
                .ValueFormatString = "{V:N0}"
            },
            .AlertsTitle = "الحسابات الأقدم بلا حركة",
            .DetailTitle = "دليل الحسابات النهائي",
            .ChartKind = VelratoWorkspaceModuleChartKind.Bar,
            .EmptyMessage = "لا توجد بطاقات حسابات مطابقة للبحث."
        }
        ' The column names match the aliases in the page query. The balance column matches
        ' BalanceField, which LoadMovementPageAsync adds only when balances pass all of its
        ' checks.
        SetDetailColumns(snapshot, New SilaWorkspaceGridColumnDefinition() {
            DetailColumn("RecordID", "TblTree.TreeID", -1, "", False, False, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("رقم الحساب", "TblTree.TreeNum", -1, "", False, False, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("اسم الحساب", "TblTree.TreeNum + TblTree.TreeName", 0, "", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn(BalanceField, "Scoped account balances in the work branch", 2, "", True, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("تصنيف الأعمال", "Recursive TblTree roots from TblTreeStatic", 3, "", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("النوع", "TblTree.TreeType", 4, "", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("المجموعة", "TblTree.TreeGroup", 5, "", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الهاتف", "TblTree.MobileNo", 6, "", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("آخر حركة", "MAX(TblQaidNo.DocumentDate)", 7, "dd/MM/yyyy", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("تاريخ الإضافة", "TblTree.SaveDate", 8, "dd/MM/yyyy", False, True, False,
                DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الحالة", "TblTree.HideTree", 9, "", False, True, False,
                DevExpress.Data.SummaryItemType.None, "")})
        ' Metrics are added only when their query succeeded; otherwise MetricsErrorMessage carries
        ' the message. The AccountState values given here (New, WithMovement, WithoutMovement,
        ' Hidden) match the drilldown cases handled in LoadMovementPageAsync.
        If metricsResult.Succeeded Then
            AddMetric(snapshot, "الحسابات النهائية الظاهرة", Number(m, "LeafAccounts"),
                VelratoWorkspaceMetricKind.Count, "LeafAccounts", False,
                VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState",
                "Leaf TblTree WHERE Del<>1 AND HideTree<>1", "LeafAccount", "")
            AddMetric(snapshot, "حسابات جديدة", Number(m, "NewAccounts"),
                VelratoWorkspaceMetricKind.Count, "NewAccounts", False,
                VelratoWorkspaceMetricAvailability.Available, "AccountState", "New", "CurrentPeriod",
                "TblTree.SaveDate within period", "LeafAccount", "")
            AddMetric(snapshot, "ذات حركة خلال الفترة",
                Number(m, "AccountsWithMovement"),
                VelratoWorkspaceMetricKind.Count, "AccountsWithMovement", False,
                VelratoWorkspaceMetricAvailability.Available, "AccountState", "WithMovement", "CurrentPeriod",
                "EXISTS posted TblQaid/TblQaidNo within period", "LeafAccount", "")
            AddMetric(snapshot, "بلا حركة خلال الفترة",
                Number(m, "AccountsWithoutMovement"),
                VelratoWorkspaceMetricKind.Count, "AccountsWithoutMovement", False,
                VelratoWorkspaceMetricAvailability.Available, "AccountState", "WithoutMovement", "CurrentPeriod",
                "NOT EXISTS posted TblQaid/TblQaidNo within period", "LeafAccount", "")
            ' When hidden accounts are not shown, the SQL value is NULL and the metric is marked
            ' Unobtainable.
            AddMetric(snapshot, "الحسابات المخفية", Number(m, "HiddenAccounts"),
                VelratoWorkspaceMetricKind.Count, "HiddenAccounts", False,
                If(showHidden, VelratoWorkspaceMetricAvailability.Available,
                    VelratoWorkspaceMetricAvailability.Unobtainable),
                "AccountState", "Hidden", "CurrentState",
                "Leaf TblTree WHERE HideTree=1", "LeafAccount", "")
            AddMetric(snapshot, "العملات المستخدمة", Number(m, "CurrencyCount"),
                VelratoWorkspaceMetricKind.Count, "CurrencyCount", False,
                VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState",
                "COUNT(DISTINCT TblTree.TreeCurrID)", "Currency", "")
        End If

        Return snapshot
    End Function


    ''' <summary>
    ''' الصفحة الوحيدة للتفاصيل:
    ''' يضع كل حساب في أول مجموعة من TblTreeStatic وتظهر الحسابات داخل كل مجموعة وفروعها.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(
        context As VelratoWorkspaceModuleDashboardContext,
        cancellationToken As CancellationToken) _
        As Task(Of VelratoWorkspaceMovementPage) _
        Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync

        ' Captures the company, permission identity, user, branch and currency mode before any
        ' await. These are compared again after the queries, and balances are dropped if any of
        ' them changed while the page loaded.
        Dim sourceCompany As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim permissionIdentity As String = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Dim viewerNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim sourceBranchID As Long =
            CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.SysCurrID, Nothing))
        Dim multiCurrency As Boolean = CBool(TelvaBexModule.IsSysMultiCurr)
        Dim balanceCost = CurrentBalanceCost()
        ' Balances are requested only when the context permits amounts and CurrentBalanceCost is
        ' not -1. Without a data scope, only user 0 qualifies. With a scope, it must permit
        ' amounts and belong to the same user, and the cost must be 0 or equal the scope's
        ' TreeCostID. For example, viewer 5 with cost 3 and a scope for user 5 with TreeCostID 3
        ' qualifies; a scope TreeCostID of 4 does not.
        Dim balanceRequested As Boolean =
            context IsNot Nothing AndAlso context.CanViewAmounts AndAlso
            balanceCost >= 0 AndAlso
            If(context.DataScope Is Nothing,
               viewerNumber = 0,
               context.DataScope.CanViewAmounts AndAlso
               context.DataScope.UserNo = viewerNumber AndAlso
               (balanceCost = 0 OrElse context.DataScope.TreeCostID = balanceCost))

        Dim schemaCapabilities = Await SilaAccountCardsSchemaCapabilitiesCache.GetAsync(
            cancellationToken)
        Dim showHidden As Boolean =
            ReadUserValue("ShowHideTree", 1D) <> 0D
        ' Search text is matched against account number, name, type and group.
        Dim filter =
            SearchFilter(context, {"t.TreeNum", "t.TreeName", "t.TreeType", "t.TreeGroup"})
        Dim cardDate = DateFilter("t.SaveDate", context)
        Dim movementDate = DateFilter("n.DocumentDate", context)
        Dim movementPredicate =
            "EXISTS(SELECT 1 FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID" &
            " WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1 AND ISNULL(n.Del,0)<>1" &
            " AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(n.DocumentWait,0)<>1" &
            movementDate & ")"
        ' At most one drilldown fragment applies per call. Hidden switches to hidden leaves only
        ' when showHidden; otherwise the page keeps listing visible leaves. An unrecognised key or
        ' value leaves the page without a drilldown filter.
        Dim drilldownDate = ""
        Dim drilldownMovement = ""
        Dim showHiddenLeaves As String = "ISNULL(t.HideTree,0)<>1"
        If context IsNot Nothing Then
            Select Case If(context.DrilldownKey, String.Empty).Trim.ToUpperInvariant
                Case "ACCOUNTSTATE"
                    Select Case If(context.DrilldownValue, String.Empty).Trim.ToUpperInvariant
                        Case "NEW" : drilldownDate = cardDate
                        Case "WITHMOVEMENT" : drilldownMovement = " AND " & movementPredicate
                        Case "WITHOUTMOVEMENT" : drilldownMovement = " AND NOT " & movementPredicate
                        Case "HIDDEN"
                            If showHidden Then showHiddenLeaves = "ISNULL(t.HideTree,0)=1"
                    End Select
                ' A chart-bar drilldown compares the current dimension's expression with the
                ' @WorkspaceDrilldownValue parameter. The expression may reference ca or t, and
                ' the page queries join both.
                Case "CHARTARGUMENT"
                    drilldownMovement = " AND " &
                        GetAnalysisDimensionExpression(ResolveAnalysisDimension(context)) &
                        "=@WorkspaceDrilldownValue"
            End Select
        End If

        Dim businessClassificationCte =
            BuildBusinessClassificationCte(schemaCapabilities)
        ' Applied on top of ClassifiedAccounts, which already excludes deleted and non-leaf
        ' accounts. The count and row queries share this predicate, so TotalRows describes the
        ' same set that is paged.
        Dim directPredicate =
            " WHERE " & showHiddenLeaves & drilldownDate & drilldownMovement & filter
        Dim countSql =
            businessClassificationCte & " SELECT COUNT(1) AS TotalRows" &
                " FROM ClassifiedAccounts ca JOIN TblTree t ON t.TreeID=ca.TreeID" &
                directPredicate &
                " OPTION(MAXRECURSION 32767)"
        ' With a cost center, BalanceAccountID holds TreeID only for accounts in that cost center
        ' or marked to show in all cost centers, and NULL for the rest, so those other accounts
        ' get no balance. With cost 0 no column is emitted and RecordID is used instead. The
        ' fragment ends in a comma because it sits between two columns.
        Dim balanceProjection =
            If(balanceRequested AndAlso balanceCost > 0,
               "CASE WHEN t.TreeCostID=" & balanceCost.ToString(
                    Globalization.CultureInfo.InvariantCulture) &
                    " OR t.ChShowInAllTreeCost=1 THEN t.TreeID END AS BalanceAccountID,",
               "")
        ' Rows are numbered by TreeID descending, and the page is the inclusive RowNo range from
        ' PageStart to PageEnd; for example, bounds 51 and 100 return at most 50 rows. The last
        ' movement date uses all posted entries, whatever the period.
        Dim directSql =
            businessClassificationCte & ", WorkspaceRows AS (SELECT t.TreeID AS RecordID,t.TreeNum AS [رقم الحساب], " &
            "CASE WHEN LTRIM(RTRIM(ISNULL(t.TreeNum,N'')))=N'' THEN t.TreeName" &
            " ELSE LTRIM(RTRIM(t.TreeNum))+N' - '+t.TreeName END AS [اسم الحساب]," &
            balanceProjection &
            " ca.BusinessCategory AS [تصنيف الأعمال]," &
            " ISNULL(NULLIF(LTRIM(RTRIM(t.TreeType)),N''),N'غير محدد') AS [النوع]," &
            " ISNULL(NULLIF(LTRIM(RTRIM(t.TreeGroup)),N''),N'غير مصنف') AS [المجموعة]," &
            " ISNULL(t.MobileNo,N'') AS [الهاتف],lm.LastMovementDate AS [آخر حركة],t.SaveDate AS [تاريخ الإضافة]," &
            " CASE WHEN ISNULL(t.HideTree,0)=1 THEN N'مخفي' ELSE N'ظاهر' END AS [الحالة]," &
            " ROW_NUMBER() OVER(ORDER BY t.TreeID DESC) AS RowNo" &
            " FROM ClassifiedAccounts ca JOIN TblTree t ON t.TreeID=ca.TreeID" &
            " OUTER APPLY (SELECT MAX(n.DocumentDate) AS LastMovementDate" &
            " FROM TblQaid q JOIN TblQaidNo n ON n.QaidID=q.QaidID" &
            " WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1" &
            " AND ISNULL(n.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1" &
            " AND ISNULL(n.DocumentWait,0)<>1) lm" &
            directPredicate &
            ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " &
            VelratoWorkspaceModuleDashboardProviderBase.PageStart(context).ToString(CultureInfo.InvariantCulture) &
            " AND " &
            VelratoWorkspaceModuleDashboardProviderBase.PageEnd(context).ToString(CultureInfo.InvariantCulture) &
            " ORDER BY RowNo OPTION(MAXRECURSION 32767)"

        Dim page = Await ExecuteMovementPageAsync(
            context, countSql, directSql, cancellationToken)
        ' A cancellation that arrives after the page query stops before any balance work.
        cancellationToken.ThrowIfCancellationRequested()

        ' If balances were not requested, or any captured value changed during the query, the
        ' helper column is removed and the page returns without a balance column.
        If Not balanceRequested OrElse
           balanceCost <> CurrentBalanceCost() OrElse
           sourceBranchID <> CLng(TelvaBexModule.OBJ.ToDec(
                TelvaBexModule.SysCurrID, Nothing)) OrElse
           multiCurrency <> CBool(TelvaBexModule.IsSysMultiCurr) OrElse
           permissionIdentity <> VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() OrElse
           sourceCompany <> VelratoReadOnlyDataLoader.CaptureCompanySource() Then
            If page.Rows.Columns.Contains("BalanceAccountID") Then
                page.Rows.Columns.Remove("BalanceAccountID")
            End If
            Return page
        End If

        ' The balance column is added empty and its cells are not filled here; values come from
        ' the stored proof through TryGetBalanceCell.
        page.Rows.Columns.Add(BalanceField, GetType(String))
        Dim balanceJoinColumn As String =
            If(balanceCost > 0, "BalanceAccountID", "RecordID")
        ' The distinct non-null IDs form the balance request. With a cost center, accounts outside
        ' it have NULL here and are left out.
        Dim balanceRecordIds = page.Rows.Rows.Cast(Of DataRow).
            Where(Function(row) Not row.IsNull(balanceJoinColumn)).
            Select(Function(row) CLng(row(balanceJoinColumn))).
            Distinct().ToArray()
        ' The helper column is removed only after the IDs are collected, so it never appears in
        ' the returned page.
        If balanceCost > 0 Then
            page.Rows.Columns.Remove(balanceJoinColumn)
        End If
        ' With no eligible account on the page, the empty balance column stays and no proof is
        ' stored, so TryGetBalanceCell returns False for every row.
        If balanceRecordIds.Length = 0 Then Return page
        Try
            ' A cost of 0 is passed as Nothing. TryGetBalanceCell later compares the request's
            ' CostCenterID, reading null as 0, with CurrentBalanceCost.
            Dim proof = Await SilaScopedAccountBalance.ReadRegisterBalancesAsync(
                sourceCompany,
                balanceRecordIds,
                sourceBranchID,
                If(balanceCost > 0, balanceCost, CType(Nothing, Long?)),
                multiCurrency,
                cancellationToken)
            cancellationToken.ThrowIfCancellationRequested()
            ' These checks are repeated after the await. An unavailable or no longer current
            ' result, or a changed cost or currency mode, returns the page without a proof, so no
            ' balance is served.
            If proof.Request Is Nothing OrElse Not proof.Request.IsAvailable OrElse
               balanceCost <> CurrentBalanceCost() OrElse
               multiCurrency <> CBool(TelvaBexModule.IsSysMultiCurr) OrElse
               Not SilaScopedAccountBalance.AreRegisterBalancesLocallyCurrent(proof) Then
                Return page
            End If
            ' In multi-currency mode, each account's currency lines are converted once through
            ' VisualLines for the work branch and stored beside the proof.
            If multiCurrency Then
                Dim lockedLines As New Dictionary(Of Long,
                    IReadOnlyList(Of SilaScopedAccountCurrencyLine))
                For Each entry In proof.CurrencyLines
                    lockedLines.Add(entry.Key,
                        SilaAccountBalanceCellPainter.VisualLines(
                            entry.Value, sourceBranchID))
                Next
                page.Rows.ExtendedProperties(BalanceLinesKey) = lockedLines
            End If
            ' The proof is stored after the lines, and TryGetBalanceCell reads nothing until it
            ' finds a proof.
            page.Rows.ExtendedProperties(BalanceProofKey) = proof
        Catch ex As OperationCanceledException
            ' Any cancellation propagates. Other failures are logged under the work-branch balance
            ' stage, and the page returns without a proof.
            Throw
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "AccountCardsDashboard.WorkBranchBalance", "", Nothing)
        End Try
        Return page
    End Function
End Class
