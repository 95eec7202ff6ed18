' Builds and runs the SQL behind a financial-journal dashboard: a metrics row, a daily trend, the
' ten most active accounts and a paged grid of journals. Every query is assembled from the same
' pieces: a header filter (deleted rows, date window, sheet type, group, owner and branch scope),
' a line filter on the detail rows, and optional drilldown and search clauses. Each query runs
' with a fresh list from QueryParameters, which supplies the @Workspace values those pieces
' reference. Public loaders check IsSupported first and return an empty snapshot or page for any
' other document type. The context's amount visibility decides throughout whether sums are
' selected or replaced by counts, NULLs or restricted columns.
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading

''' <summary>
''' Stateless helper: every member is Shared, and the private constructor keeps the class from being
''' instantiated.
''' </summary>
Public NotInheritable Class VelratoJournalsWorkspaceDataService

    ''' <summary>
    ''' Sheet DocumentType that every query in this class requires, both through IsSupported and in
    ''' the SQL sheet filter.
    ''' </summary>
    Public Const FinancialJournalDocumentType As Integer = 11

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Delegates the amount-permission check to the sales workspace service, so both workspaces
    ''' follow the same rule.
    ''' </summary>
    Public Shared Function CanCurrentUserViewAmounts() As Boolean
        Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
    End Function

    ''' <summary>
    ''' Reuses the sales service's sheet loader, limited to the single journal document type.
    ''' </summary>
    Public Shared Function LoadAllowedSheetsAsync(ByVal cancellationToken As CancellationToken) As Task(Of DataTable)
        Return VelratoSalesWorkspaceDataService.LoadAllowedSheetsAsync(New Integer() {FinancialJournalDocumentType}, cancellationToken)
    End Function

    ''' <summary>
    ''' Guards every public and Friend entry point: a Nothing context or another document type
    ''' yields empty results instead of SQL.
    ''' </summary>
    Private Shared Function IsSupported(ByVal context As SilaWorkspaceDashboardContext) As Boolean
        Return Not context Is Nothing AndAlso context.DocumentType = FinancialJournalDocumentType
    End Function

    ''' <summary>
    ''' Adds the workspace date window to the shared scope filter. The upper bound is exclusive, so
    ''' a whole ToDate day is included without time-of-day arithmetic in SQL. The context argument
    ''' is not read here.
    ''' </summary>
    Private Shared Function BuildHeaderFilter(ByVal context As SilaWorkspaceDashboardContext, ByVal headerAlias As String, ByVal sheetAlias As String) As String
        Return BuildScopedHeaderFilter(headerAlias, sheetAlias, " AND " & headerAlias & ".DocumentDate>=@WorkspaceFromDate AND " & headerAlias & ".DocumentDate<@WorkspaceToDateExclusive")
    End Function

    ''' <summary>
    ''' Builds a two-stage query. The CTE collapses each journal header and its qualifying lines
    ''' into one row, and the outer SELECT turns those rows into a single row of six metric columns.
    ''' </summary>
    Private Shared Function BuildJournalMetricsQuery(ByVal context As SilaWorkspaceDashboardContext, ByVal headerFilter As String, ByVal lineFilter As String) As String
        Dim debitExpression As String = "SUM(ISNULL(q.ma,0))"
        Dim creditExpression As String = "SUM(ISNULL(q.da,0))"
        ' With amounts hidden, the posted sums come back as typed NULLs. ReadDecimal later turns
        ' these into 0, and AddMetric marks the metric Restricted.
        Dim debitMetricExpression As String = If(context.CanViewAmounts, "CAST(ISNULL(SUM(CASE WHEN DocumentWait<>1 THEN DebitTotal ELSE 0 END),0) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        Dim creditMetricExpression As String = If(context.CanViewAmounts, "CAST(ISNULL(SUM(CASE WHEN DocumentWait<>1 THEN CreditTotal ELSE 0 END),0) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")

        ' In the CTE, MAX is applied to header columns because the join repeats them once per
        ' line. A journal whose lines all fail the line filter drops out entirely. The unbalanced
        ' test allows a tolerance of 0.001. For example, ma totals of 100.000 against da totals of
        ' 99.998 differ by 0.002 and are counted, while a difference of 0.0005 is not.
        Return ";WITH JournalSummary AS ( " &
            "SELECT n.QaidID,MAX(ISNULL(n.DocumentWait,0)) AS DocumentWait, MAX(ISNULL(n.QaidNote,N'')) AS QaidNote, " &
            "CAST(ISNULL(" & debitExpression & ",0) AS decimal(38,3)) AS DebitTotal, CAST(ISNULL(" & creditExpression & ",0) AS decimal(38,3)) AS CreditTotal " &
            "FROM TblQaidNo n JOIN TblSheet s ON s.SheetID=n.DocumentType JOIN TblQaid q ON q.QaidID=n.QaidID " &
            "WHERE" & headerFilter & lineFilter & " GROUP BY n.QaidID) " &
            "SELECT " & debitMetricExpression & " AS PostedDebit, " &
            creditMetricExpression & " AS PostedCredit, " &
            "SUM(CASE WHEN DocumentWait<>1 THEN 1 ELSE 0 END) AS PostedCount, " &
            "SUM(CASE WHEN DocumentWait=1 THEN 1 ELSE 0 END) AS WaitingCount, " &
            "SUM(CASE WHEN ABS(DebitTotal-CreditTotal)>0.001 THEN 1 ELSE 0 END) AS UnbalancedCount, " &
            "SUM(CASE WHEN LTRIM(RTRIM(QaidNote))=N'' THEN 1 ELSE 0 END) AS MissingNoteCount " &
            "FROM JournalSummary"
    End Function

    ''' <summary>
    ''' Maps the metrics row into six snapshot metrics. The drilldown key and value pairs
    ''' (Status/Posted, Status/Waiting, Quality/Unbalanced, Quality/MissingNote) are exactly the
    ''' ones BuildDrilldownFilter recognises, so clicking a metric filters the movement grid to the
    ''' journals it counted.
    ''' </summary>
    Private Shared Sub AddJournalMetrics(ByVal snapshot As VelratoWorkspaceDashboardSnapshot, ByVal context As SilaWorkspaceDashboardContext, ByVal row As DataRow)
        AddMetric(snapshot, "PostedDebit", "المدين المرحل", ReadDecimal(row, "PostedDebit"), VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts, "Status", "Posted", "SUM(TblQaid.ma) for posted journals", "JournalLine")
        AddMetric(snapshot, "PostedCredit", "الدائن المرحل", ReadDecimal(row, "PostedCredit"), VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts, "Status", "Posted", "SUM(TblQaid.da) for posted journals", "JournalLine")
        AddMetric(snapshot, "PostedCount", "القيود المرحلة", ReadDecimal(row, "PostedCount"), VelratoWorkspaceMetricKind.Count, True, "Status", "Posted", "COUNT(DISTINCT TblQaidNo.QaidID) WHERE DocumentWait<>1", "Journal")
        AddMetric(snapshot, "WaitingCount", "القيود المعلقة", ReadDecimal(row, "WaitingCount"), VelratoWorkspaceMetricKind.Count, True, "Status", "Waiting", "COUNT(DISTINCT TblQaidNo.QaidID) WHERE DocumentWait=1", "Journal")
        AddMetric(snapshot, "UnbalancedCount", "القيود غير المتوازنة", ReadDecimal(row, "UnbalancedCount"), VelratoWorkspaceMetricKind.Count, True, "Quality", "Unbalanced", "COUNT(journals) WHERE SUM(ma)<>SUM(da)", "Journal")
        AddMetric(snapshot, "MissingNoteCount", "قيود بلا بيان", ReadDecimal(row, "MissingNoteCount"), VelratoWorkspaceMetricKind.Count, True, "Quality", "MissingNote", "COUNT(journals) WHERE QaidNote is empty", "Journal")
    End Sub

    Friend Shared Function BuildWorkspaceMetricsQuery(ByVal context As SilaWorkspaceDashboardContext) As String
        ' An empty string signals an unsupported context to the caller rather than returning a
        ' query.
        If Not IsSupported(context) Then Return String.Empty
        Return BuildJournalMetricsQuery(context, BuildHeaderFilter(context, "n", "s"), BuildLineFilter("q"))
    End Function

    ''' <summary>
    ''' Counterpart of BuildWorkspaceMetricsQuery that turns the row that query returns into metric
    ''' objects. A Nothing row still yields six zero-valued metrics, because ReadDecimal defaults
    ''' missing values to 0.
    ''' </summary>
    Friend Shared Function ReadWorkspaceMetrics(ByVal context As SilaWorkspaceDashboardContext, ByVal row As DataRow) As List(Of VelratoWorkspaceMetric)
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot()
        If Not IsSupported(context) Then Return snapshot.Metrics
        AddJournalMetrics(snapshot, context, row)
        Return snapshot.Metrics
    End Function

    ''' <summary>
    ''' Returns a new parameter list on each call, so it can be attached to a separate command each
    ''' time.
    ''' </summary>
    Friend Shared Function WorkspaceMetricParameters(ByVal context As SilaWorkspaceDashboardContext) As IEnumerable(Of SqlParameter)
        Return QueryParameters(context)
    End Function

    ''' <summary>
    ''' Returns the line predicate without a leading AND, so callers can embed it in their own WHERE
    ''' or EXISTS clauses.
    ''' </summary>
    Friend Shared Function BuildScopedLinePredicate(ByVal aliasName As String) As String
        Return BuildLinePredicate(aliasName)
    End Function

    ''' <summary>
    ''' Produces a fragment that begins with a space and no AND, because callers append it directly
    ''' after the bare word WHERE. The dateFilter argument must therefore start with its own " AND
    ''' ".
    ''' </summary>
    Friend Shared Function BuildScopedHeaderFilter(ByVal headerAlias As String, ByVal sheetAlias As String, ByVal dateFilter As String) As String
        Dim sqlText As New StringBuilder()
        ' Excludes deleted headers. ISNULL treats a NULL Del flag as not deleted.
        sqlText.Append(" ISNULL(").Append(headerAlias).Append(".Del,0)<>1")
        sqlText.Append(dateFilter)
        sqlText.Append(" AND ISNULL(").Append(sheetAlias).Append(".Del,0)<>1")
        sqlText.Append(" AND ").Append(sheetAlias).Append(".DocumentType=").Append(FinancialJournalDocumentType.ToString(CultureInfo.InvariantCulture))

        ' A userID of 0 skips the group restriction below but still reaches the SaveUser check.
        Dim userID As Long = CLng(OBJ.ToDec(User, Nothing))
        ' Restricts headers to sheets linked to the user's role groups. The group list is inlined
        ' as SQL text rather than passed as a parameter.
        If userID <> 0 Then
            sqlText.Append(" AND ").Append(headerAlias).Append(".DocumentType IN ")
            sqlText.Append("(SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (")
            sqlText.Append(VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userID)).Append("))")
        End If

        ' Without All-scope permission on accounting.journal, only journals saved by the current
        ' user are visible.
        If Not SilaPermissionEvaluator.AllResourcesHaveScope(SilaPermissionDataScope.All, "accounting.journal") Then
            sqlText.Append(" AND ").Append(headerAlias).Append(".SaveUser=").Append(userID.ToString(CultureInfo.InvariantCulture))
        End If

        ' The branch condition is appended verbatim, so whatever DocumentCondition returns must
        ' already carry its own leading connector.
        sqlText.Append(VelratoBranchScope.DocumentCondition(headerAlias & ".BranchID"))

        Return sqlText.ToString()
    End Function

    ''' <summary>
    ''' Adds the leading " AND " so the predicate can follow the header filter in a WHERE clause.
    ''' </summary>
    Private Shared Function BuildLineFilter(ByVal aliasName As String) As String
        Return " AND " & BuildLinePredicate(aliasName)
    End Function

    ''' <summary>
    ''' Reads the user's TreeCostID on every call, so every alias passed in (q, qx, qd, qc, q1, q2,
    ''' qu) gets the same restriction. For example, a value of 7 with alias q yields
    ''' "ISNULL(q.Del,0)&lt;&gt;1 AND ISNULL(q.TreeCostID,0)=7". A value of 0 or a missing value
    ''' adds only the Del check.
    ''' </summary>
    Private Shared Function BuildLinePredicate(ByVal aliasName As String) As String
        Dim lineFilter As String = "ISNULL(" & aliasName & ".Del,0)<>1"
        Dim treeCostId As Long = Convert.ToInt64(ReadUserSecurityValue("TreeCostID", 0D))
        If treeCostId > 0 Then
            lineFilter &= " AND ISNULL(" & aliasName & ".TreeCostID,0)=" & treeCostId.ToString(CultureInfo.InvariantCulture)
        End If

        Return lineFilter
    End Function

    ''' <summary>
    ''' The predicate passed in must be built with alias qx, because it is re-aliased to qs for the
    ''' EXISTS subquery by text replacement.
    ''' </summary>
    Private Shared Function BuildMovementSearchFilter(ByVal searchText As String, ByVal scopedLinePredicate As String) As String
        ' A blank search adds no clause, even though @WorkspaceSearch is still supplied as an
        ' empty string.
        If String.IsNullOrWhiteSpace(searchText) Then Return String.Empty

        ' A journal matches if the search text appears in its number, document ID or sheet name,
        ' or in the name or number of the account on any qualifying line. Every comparison is a
        ' contains-style LIKE against the trimmed parameter value.
        Return " AND (" &
            "ISNULL(CONVERT(nvarchar(100),n.DocumentNo),N'') LIKE N'%' + @WorkspaceSearch + N'%' OR " &
            "ISNULL(CONVERT(nvarchar(100),n.DocumentID),N'') LIKE N'%' + @WorkspaceSearch + N'%' OR " &
            "ISNULL(s.SheetName,N'') LIKE N'%' + @WorkspaceSearch + N'%' OR " &
            "EXISTS(SELECT 1 FROM TblQaid qs LEFT JOIN TblTree ts ON ts.TreeID=qs.TreeID " &
            "WHERE qs.QaidID=n.QaidID AND " & scopedLinePredicate.Replace("qx.", "qs.") &
            " AND (ISNULL(ts.TreeName,N'') LIKE N'%' + @WorkspaceSearch + N'%' OR ISNULL(CONVERT(nvarchar(50),ts.TreeNum),N'') LIKE N'%' + @WorkspaceSearch + N'%')))"
    End Function

    ''' <summary>
    ''' Translates a metric or trend drilldown into an extra header condition. Any unrecognised key
    ''' or value pair falls through to an empty string, so the grid is left unfiltered rather than
    ''' failing.
    ''' </summary>
    Private Shared Function BuildDrilldownFilter(ByVal context As SilaWorkspaceDashboardContext, ByVal headerAlias As String) As String
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(context.DrilldownKey) Then Return String.Empty

        If String.Equals(context.DrilldownKey, "Status", StringComparison.OrdinalIgnoreCase) Then
            If String.Equals(context.DrilldownValue, "Posted", StringComparison.OrdinalIgnoreCase) Then
                Return " AND ISNULL(" & headerAlias & ".DocumentWait,0)<>1"
            ElseIf String.Equals(context.DrilldownValue, "Waiting", StringComparison.OrdinalIgnoreCase) Then
                Return " AND ISNULL(" & headerAlias & ".DocumentWait,0)=1"
            End If
        ElseIf String.Equals(context.DrilldownKey, "Quality", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(context.DrilldownValue, "MissingNote", StringComparison.OrdinalIgnoreCase) Then
            ' Applies the same blank-note test as the MissingNoteCount metric, trimming spaces and
            ' treating NULL as empty.
            Return " AND LTRIM(RTRIM(ISNULL(" & headerAlias & ".QaidNote,N'')))=N''"
        ElseIf String.Equals(context.DrilldownKey, "Quality", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(context.DrilldownValue, "Unbalanced", StringComparison.OrdinalIgnoreCase) Then
            ' Recomputes imbalance per journal with the same line predicate and the same 0.001
            ' tolerance as UnbalancedCount, so the drilldown lists the journals that metric
            ' counted.
            Return " AND " & headerAlias & ".QaidID IN (" &
                "SELECT qu.QaidID FROM TblQaid qu WHERE " & BuildLinePredicate("qu") &
                " GROUP BY qu.QaidID HAVING ABS(SUM(ISNULL(qu.ma,0))-SUM(ISNULL(qu.da,0)))>0.001)"
        ElseIf String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            Dim drillDate As DateTime
            ' The date is parsed here with the same culture and styles as in QueryParameters. The
            ' two checks therefore agree, and @WorkspaceDrilldownFrom and @WorkspaceDrilldownTo
            ' exist whenever this SQL references them. The trend's yyyy-MM-dd arguments parse
            ' under the invariant culture.
            If DateTime.TryParse(context.DrilldownValue, CultureInfo.InvariantCulture, DateTimeStyles.None, drillDate) Then
                Return " AND " & headerAlias & ".DocumentDate>=@WorkspaceDrilldownFrom AND " & headerAlias & ".DocumentDate<@WorkspaceDrilldownTo"
            End If
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the parameter values shared by every query in this class. A new list is created per
    ''' call because an ADO.NET SqlParameter can belong to only one command's collection at a time.
    ''' </summary>
    Private Shared Function QueryParameters(ByVal context As SilaWorkspaceDashboardContext) As IEnumerable(Of SqlParameter)
        Dim FromDate As Date = context.FromDate.Date
        ' Dates are truncated to midnight, and the upper bound moves to the following midnight so
        ' the whole ToDate day is included.
        Dim ToDateExclusive As Date = context.ToDate.Date.AddDays(1D)
        ' If ToDate falls before FromDate, the window shrinks to the single FromDate day instead
        ' of becoming empty or inverted.
        If ToDateExclusive <= FromDate Then ToDateExclusive = FromDate.AddDays(1D)

        ' @WorkspaceSearch is always supplied, trimmed, with Nothing treated as an empty string,
        ' so the search clause can reference it safely whenever it is present.
        Dim result As New List(Of SqlParameter) From {
            New SqlParameter("@WorkspaceFromDate", SqlDbType.DateTime) With {.Value = FromDate},
            New SqlParameter("@WorkspaceToDateExclusive", SqlDbType.DateTime) With {.Value = ToDateExclusive},
            New SqlParameter("@WorkspaceSearch", SqlDbType.NVarChar, 4000) With {.Value = If(context.SearchText, String.Empty).Trim()}
        }

        Dim drillDate As DateTime
        ' The drilldown day becomes a one-day half-open range starting at its midnight, mirroring
        ' the main window.
        If String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) AndAlso
           DateTime.TryParse(context.DrilldownValue, CultureInfo.InvariantCulture, DateTimeStyles.None, drillDate) Then
            result.Add(New SqlParameter("@WorkspaceDrilldownFrom", SqlDbType.DateTime) With {.Value = drillDate.Date})
            result.Add(New SqlParameter("@WorkspaceDrilldownTo", SqlDbType.DateTime) With {.Value = drillDate.Date.AddDays(1D)})
        End If

        Return result
    End Function

    ''' <summary>
    ''' Describes the grid columns. Each key must match a column alias selected by
    ''' LoadMovementPageAsync's page query, including the optional Amount, SecondaryAmount and
    ''' ProjectName columns.
    ''' </summary>
    Private Shared Function BuildMovementColumns(ByVal context As SilaWorkspaceDashboardContext, Optional ByVal showProject As Boolean = False) As List(Of SilaWorkspaceGridColumnDefinition)
        ' Amount columns are marked Restricted for users who cannot view amounts, and the page
        ' query omits those columns for such users.
        Dim amountAvailability As VelratoWorkspaceMetricAvailability = If(context IsNot Nothing AndAlso context.CanViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted)
        Dim result As New List(Of SilaWorkspaceGridColumnDefinition) From {
            SilaWorkspaceGridColumnDefinition.Define("RecordID", "معرف القيد", "TblQaidNo.QaidID", -4, False, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("SheetID", "معرف الدفتر", "TblQaidNo.DocumentType", -3, False, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("BaseDocumentType", "نوع المستند", "TblSheet.DocumentType", -2, False, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("QaidMalyID", "معرف القيد المالي", "TblQaidNo.DocumentID", -1, False, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentNo", "الرقم", "TblQaidNo.DocumentNo", 0, True, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentDate", "التاريخ", "TblQaidNo.DocumentDate", 1, True, False, VelratoWorkspaceMetricAvailability.Available, "dd/MM/yyyy", String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("SheetName", "الدفتر", "TblSheet.SheetName", 2, True, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("PrimaryAccountName", "الحساب المدين", "Largest debit TblQaid.TreeID", 3, True, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("SecondaryAccountName", "الحساب الدائن", "Largest credit TblQaid.TreeID", 4, True, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False),
            SilaWorkspaceGridColumnDefinition.Define("Amount", "إجمالي المدين", "SUM(TblQaid.ma)", 5, True, True, amountAvailability, "N2", "SystemCurrency", False),
            SilaWorkspaceGridColumnDefinition.Define("SecondaryAmount", "إجمالي الدائن", "SUM(TblQaid.da)", 6, True, True, amountAvailability, "N2", "SystemCurrency", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentStatus", "الحالة", "TblQaidNo.DocumentWait", 7, True, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False)
        }

        ' Appended only when project display is enabled, matching the ProjectName column the page
        ' query then adds.
        If showProject Then
            result.Add(SilaWorkspaceGridColumnDefinition.Define("ProjectName", "المشروع", "TblProject.ProjectName via TblQaid.ProjectID", 8, True, False, VelratoWorkspaceMetricAvailability.Available, String.Empty, String.Empty, False))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fills the fields shared by every metric. Only Amount metrics are flagged Sensitive and given
    ''' the currency unit; all others count. Nothing passed for the source expression or grain is
    ''' stored as an empty string.
    ''' </summary>
    Private Shared Sub AddMetric(ByVal snapshot As VelratoWorkspaceDashboardSnapshot, ByVal key As String, ByVal caption As String, ByVal value As Decimal, ByVal kind As VelratoWorkspaceMetricKind, ByVal available As Boolean, Optional ByVal drilldownKey As String = "", Optional ByVal drilldownValue As String = "", Optional ByVal sourceExpression As String = "", Optional ByVal grain As String = "")
        snapshot.Metrics.Add(New VelratoWorkspaceMetric() With {
            .Key = key,
            .Caption = caption,
            .Value = value,
            .Kind = kind,
            .Scope = "CurrentPeriod",
            .Unit = If(kind = VelratoWorkspaceMetricKind.Amount, "SystemCurrency", "Count"),
            .Sensitive = kind = VelratoWorkspaceMetricKind.Amount,
            .Availability = If(available, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted),
            .DrilldownKey = drilldownKey,
            .DrilldownValue = drilldownValue,
            .SourceExpression = If(sourceExpression, String.Empty),
            .Grain = If(grain, String.Empty)
        })
    End Sub

    ''' <summary>
    ''' Returns defaultValue when there is no user row, the column is absent, the value is DBNull,
    ''' or reading or converting throws.
    ''' </summary>
    Private Shared Function ReadUserSecurityValue(ByVal columnName As String, ByVal defaultValue As Decimal) As Decimal
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(columnName) OrElse IsDBNull(UserDr(columnName)) Then Return defaultValue
            Return CDec(OBJ.ToDec(UserDr(columnName), Nothing))
        Catch
            Return defaultValue
        End Try
    End Function

    Private Shared Function ReadDecimal(ByVal row As DataRow, ByVal columnName As String) As Decimal
        ' Any missing row, table, column or DBNull value reads as 0, so an empty result set
        ' produces zero metrics rather than an exception.
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0D
        Return Convert.ToDecimal(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An out-of-range index or a Nothing data set yields an empty table, so callers never receive
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetTable(ByVal dataSet As DataSet, ByVal index As Integer) As DataTable
        If dataSet Is Nothing OrElse index < 0 OrElse index >= dataSet.Tables.Count Then Return New DataTable()
        Return dataSet.Tables(index)
    End Function

    ''' <summary>
    ''' Runs the dashboard's three queries concurrently and assembles the snapshot. Each section
    ''' keeps its own error message, so the snapshot can report a failure in one section separately
    ''' from the others.
    ''' </summary>
    Public Shared Async Function LoadAnalyticsAsync(ByVal context As SilaWorkspaceDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot()
        ' Unsupported contexts get an empty snapshot with no trend, accounts or columns set.
        If Not IsSupported(context) Then Return snapshot

        Dim headerFilter As String = BuildHeaderFilter(context, "n", "s")
        Dim lineFilter As String = BuildLineFilter("q")
        ' With amounts hidden, the trend plots the number of distinct journals per day instead of
        ' the summed ma column.
        Dim amountExpression As String = If(context.CanViewAmounts, "SUM(ISNULL(q.ma,0))", "COUNT(DISTINCT n.QaidID)")

        Dim metricsSql As String = BuildJournalMetricsQuery(context, headerFilter, lineFilter)

        ' Groups posted journals by calendar day. Style 23 formats each day as yyyy-MM-dd text,
        ' which BuildDrilldownFilter can parse back when a trend point is clicked.
        Dim trendSql As String = "SELECT " &
            "CONVERT(nvarchar(10),CAST(n.DocumentDate AS date),23) AS TrendArgument, " &
            "CAST(ISNULL(" & amountExpression & ",0) AS decimal(38,3)) AS MetricValue, " &
            "COUNT(DISTINCT n.QaidID) AS DocumentCount " &
            "FROM TblQaidNo n JOIN TblSheet s ON s.SheetID=n.DocumentType JOIN TblQaid q ON q.QaidID=n.QaidID " &
            "WHERE" & headerFilter & lineFilter & " AND ISNULL(n.DocumentWait,0)<>1 " &
            "GROUP BY CAST(n.DocumentDate AS date) ORDER BY CAST(n.DocumentDate AS date)"

        ' The total combines both ma and da per account and is selected only when amounts are
        ' visible. The ORDER BY below uses DocumentCount otherwise.
        Dim journalTotals As String = If(context.CanViewAmounts, ",CAST(ISNULL(SUM(ISNULL(q.ma,0)+ISNULL(q.da,0)),0) AS decimal(38,3)) AS TotalValue", String.Empty)
        ' Ranks at most ten accounts among posted journals. The label is "number - name", or just
        ' the name when the number is blank, and falls back to a fixed text when both are blank.
        ' Ties are broken by label.
        Dim primaryAnalysisSql As String = "SELECT TOP(10) q.TreeID, " &
                        "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(50),t.TreeNum),N'')+ " &
                        "CASE WHEN ISNULL(CONVERT(nvarchar(50),t.TreeNum),N'')=N'' THEN N'' ELSE N' - ' END+" &
                        "ISNULL(t.TreeName,N''))),N''),N'بدون حساب') AS AccountName, " &
                        "COUNT(DISTINCT n.QaidID) AS DocumentCount" & journalTotals &
                        " FROM TblQaidNo n JOIN TblSheet s ON s.SheetID=n.DocumentType JOIN TblQaid q ON q.QaidID=n.QaidID " &
                        "LEFT JOIN TblTree t ON t.TreeID=q.TreeID " &
                        "WHERE" & headerFilter & lineFilter & " AND ISNULL(n.DocumentWait,0)<>1 " &
                        "GROUP BY q.TreeID,t.TreeNum,t.TreeName ORDER BY " & If(context.CanViewAmounts, "TotalValue", "DocumentCount") & " DESC,AccountName"

        ' Each section receives its own parameter list from a separate QueryParameters call,
        ' because the three commands run at the same time.
        Dim sections = Await Task.WhenAll(
            SilaWorkspaceSectionDataLoader.LoadAsync("Journals.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات القيود المالية.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync("Journals.Trend", trendSql, QueryParameters(context), "تعذر تحميل الرسم البياني للقيود المالية.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync("Journals.TopAccounts", primaryAnalysisSql, QueryParameters(context), "تعذر تحميل تحليل الحسابات الأكثر حركة.", cancellationToken))

        Dim metricsTable As DataTable = sections(0).Rows
        Dim trendTable As DataTable = sections(1).Rows
        Dim topAccountsTable As DataTable = sections(2).Rows
        ' When the metrics section returns no rows, a Nothing row is passed on, and the metrics
        ' are still added with zero values.
        Dim metricRow As DataRow = If(metricsTable.Rows.Count = 0, Nothing, metricsTable.Rows(0))

        AddJournalMetrics(snapshot, context, metricRow)

        snapshot.Trend = trendTable
        snapshot.TrendArgumentMember = "TrendArgument"
        ' The trend drilldown key matches the DocumentDate branch in BuildDrilldownFilter and
        ' QueryParameters.
        snapshot.TrendDrilldownKey = "DocumentDate"
        snapshot.TrendBinding = New VelratoWorkspaceChartBindingDefinition() With {
            .ArgumentMember = snapshot.TrendArgumentMember,
            .ValueMember = "MetricValue",
            .DrilldownKey = snapshot.TrendDrilldownKey,
            .ArgumentCaption = "التاريخ",
            .ValueCaption = If(context.CanViewAmounts, "قيمة القيود", "عدد القيود"),
            .ArgumentFormatString = "{A}",
            .ValueFormatString = If(context.CanViewAmounts, "{V:N2}", "{V:N0}"),
            .Availability = VelratoWorkspaceMetricAvailability.Available
        }
        snapshot.TopAccounts = topAccountsTable
        snapshot.MetricsErrorMessage = sections(0).ErrorMessage
        snapshot.TrendErrorMessage = sections(1).ErrorMessage
        snapshot.PrimaryAnalysisErrorMessage = sections(2).ErrorMessage
        ' Tells the view whether MetricValue holds amounts or counts. The caption and format
        ' string above switch on the same flag.
        snapshot.TrendUsesAmount = context.CanViewAmounts
        snapshot.MovementColumns = BuildMovementColumns(context)

        Return snapshot
    End Function

    ''' <summary>
    ''' Returns one page of journals plus the total matching count. The count query and the page
    ''' query share the same header, drilldown, line and search filters, so TotalRows agrees with
    ''' the rows being paged.
    ''' </summary>
    Public Shared Async Function LoadMovementPageAsync(ByVal context As SilaWorkspaceDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        ' Page index and size are clamped to at least 1. Without a context, they default to the
        ' first page of 100 rows.
        Dim page As New VelratoWorkspaceMovementPage With {
            .PageIndex = Math.Max(1, If(context Is Nothing, 1, context.PageIndex)),
            .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))
        }
        ' Unsupported contexts return the clamped page with no rows, columns or total.
        If Not IsSupported(context) Then Return page

        ' Drilldown conditions apply to the header alias n only.
        Dim scopedHeaderFilter As String = BuildHeaderFilter(context, "n", "s") & BuildDrilldownFilter(context, "n")
        ' Built with alias qx because both EXISTS clauses use qx and the search filter rewrites qx
        ' to qs.
        Dim scopedLinePredicate As String = BuildLinePredicate("qx")
        Dim searchFilter As String = BuildMovementSearchFilter(context.SearchText, scopedLinePredicate)
        ' Converts the 1-based page into an inclusive RowNo range. For example, page 3 of size 100
        ' gives rows 201 to 300.
        Dim fromRowNo As Integer = (page.PageIndex - 1) * page.PageSize + 1I
        Dim toRowNo As Integer = fromRowNo + page.PageSize - 1I
        ' Per-journal debit and credit totals come from correlated subqueries that apply the same
        ' line predicate, so excluded lines do not contribute to a row's amounts.
        Dim amountExpression As String = If(context.CanViewAmounts, "CAST(ISNULL((SELECT SUM(ISNULL(qd.ma,0)) FROM TblQaid qd WHERE qd.QaidID=n.QaidID AND " & BuildLinePredicate("qd") & "),0) AS decimal(38,3))", "CAST(0 AS decimal(38,3))")
        Dim secondaryAmountExpression As String = If(context.CanViewAmounts, "CAST(ISNULL((SELECT SUM(ISNULL(qc.da,0)) FROM TblQaid qc WHERE qc.QaidID=n.QaidID AND " & BuildLinePredicate("qc") & "),0) AS decimal(38,3))", "CAST(0 AS decimal(38,3))")
        ' The EXISTS clause keeps only journals with at least one qualifying line, matching the
        ' page query's WHERE clause.
        Dim countSql As String = "SELECT COUNT(1) AS TotalRows FROM TblQaidNo n JOIN TblSheet s ON s.SheetID=n.DocumentType " &
            "WHERE" & scopedHeaderFilter & " AND EXISTS(SELECT 1 FROM TblQaid qx WHERE qx.QaidID=n.QaidID AND " & scopedLinePredicate & ")" & searchFilter
        ' The project setting is resolved before the SQL is built, because it decides both the
        ' selected column and the returned column list.
        Dim showProject = Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken)
        ' Shows the project of the first non-deleted line by IDNumber that has a project, or an
        ' empty string when none does.
        Dim projectSelect = If(showProject, " ISNULL((SELECT TOP(1) pr.ProjectName FROM TblQaid qp JOIN TblProject pr ON pr.ProjectID=qp.ProjectID WHERE qp.QaidID=n.QaidID AND ISNULL(qp.Del,0)<>1 ORDER BY qp.IDNumber),N'') AS ProjectName,", String.Empty)
        Dim projectColumn = If(showProject, ",ProjectName", String.Empty)
        Dim amountColumns = If(context.CanViewAmounts, ",Amount,SecondaryAmount", String.Empty)
        Dim amountSelect = If(context.CanViewAmounts, amountExpression & " AS Amount," & secondaryAmountExpression & " AS SecondaryAmount,", String.Empty)
        ' For the primary account column, the line with the largest positive ma is chosen (ties by
        ' IDNumber); the secondary account uses the same rule on da. ROW_NUMBER orders by newest
        ' date, then highest journal ID, so the page order is deterministic. The outer SELECT
        ' returns only the rows in the requested RowNo range.
        Dim pageSql As String = ";WITH WorkspaceMovement AS (" &
            " SELECT n.QaidID AS RecordID,n.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType, n.DocumentID AS QaidMalyID,n.DocumentNo,n.DocumentDate,s.SheetName," &
            " ISNULL((SELECT TOP(1) ISNULL(NULLIF(t1.TreeName,N''),N'') FROM TblQaid q1 LEFT JOIN TblTree t1 ON t1.TreeID=q1.TreeID " &
            "WHERE q1.QaidID=n.QaidID AND " & BuildLinePredicate("q1") & " AND ISNULL(q1.ma,0)>0 ORDER BY ISNULL(q1.ma,0) DESC,q1.IDNumber),N'') AS PrimaryAccountName," &
            " ISNULL((SELECT TOP(1) ISNULL(NULLIF(t2.TreeName,N''),N'') FROM TblQaid q2 LEFT JOIN TblTree t2 ON t2.TreeID=q2.TreeID " &
            "WHERE q2.QaidID=n.QaidID AND " & BuildLinePredicate("q2") & " AND ISNULL(q2.da,0)>0 ORDER BY ISNULL(q2.da,0) DESC,q2.IDNumber),N'') AS SecondaryAccountName," &
            amountSelect & projectSelect & " CASE WHEN ISNULL(n.DocumentWait,0)=1 THEN N'غير مرحل' ELSE N'مرحل' END AS DocumentStatus," &
            " ROW_NUMBER() OVER(ORDER BY n.DocumentDate DESC,n.QaidID DESC) AS RowNo FROM TblQaidNo n JOIN TblSheet s ON s.SheetID=n.DocumentType " &
            "WHERE" & scopedHeaderFilter & " AND EXISTS(SELECT 1 FROM TblQaid qx WHERE qx.QaidID=n.QaidID AND " & scopedLinePredicate & ")" & searchFilter & ") " &
            "SELECT RecordID,SheetID,BaseDocumentType,QaidMalyID,DocumentNo,DocumentDate,SheetName," &
            " PrimaryAccountName,SecondaryAccountName" & amountColumns & projectColumn & ",DocumentStatus FROM WorkspaceMovement" &
            " WHERE RowNo BETWEEN " & fromRowNo.ToString(CultureInfo.InvariantCulture) & " AND " & toRowNo.ToString(CultureInfo.InvariantCulture) &
            " ORDER BY RowNo"

        ' Both statements are sent in one call with one parameter list. The results are read back
        ' by position: table 0 holds the count and table 1 holds the page.
        Dim dataSet As DataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(New String() {countSql, pageSql}, QueryParameters(context), 45, cancellationToken)
        Dim countTable As DataTable = GetTable(dataSet, 0)
        ' A missing count table or row yields 0 total rows through ReadDecimal's default.
        page.TotalRows = Convert.ToInt32(ReadDecimal(If(countTable.Rows.Count = 0, Nothing, countTable.Rows(0)), "TotalRows"))
        page.Rows = GetTable(dataSet, 1)
        page.Columns = BuildMovementColumns(context, showProject)
        Return page
    End Function

End Class
