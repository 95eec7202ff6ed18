' Builds and runs the SQL behind a receipts dashboard: one aggregate metrics row, a trend series,
' two top-ten account breakdowns and a paged movement list, all read from TblEsal joined to
' TblSheet. Every query shares one WHERE fragment from BuildCommonFilter, which combines
' soft-delete checks, a half-open date range, the user's group, ownership, cost-centre and branch
' limits, and the selected base document type. The values for that fragment's parameters come from
' QueryParameters, so SQL text and parameter lists must always be built from the same context. The
' account column treated as primary or secondary is resolved per request through
' GetReceiptPerspective, and that choice feeds queries, captions, drilldown keys and grid columns
' alike. LoadAnalyticsAsync runs four section queries at once and keeps each section's error
' separately, while LoadMovementPageAsync adds search and drilldown clauses and returns a total
' count plus one page of rows.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading

Public NotInheritable Class VelratoReceiptsWorkspaceDataService
    ''' <summary>
    ''' The two status predicates are exact complements over ISNULL, so every row falls into exactly
    ''' one of them; a NULL DocumentWait becomes 0 and counts as approved, and only the value 1
    ''' counts as waiting.
    ''' </summary>
    Private Const ReceiptApprovedPredicate As String = "ISNULL(e.DocumentWait,0)<>1"
    Private Const ReceiptWaitingPredicate As String = "ISNULL(e.DocumentWait,0)=1"
    ''' <summary>
    ''' Default type list used by the parameterless loader overloads; LoadAllowedSheetsAsync still
    ''' filters it, and LoadDocumentTypeNamesAsync adds 11 and 1011 to it.
    ''' </summary>
    Private Shared ReadOnly ReceiptDocumentTypes As Integer() = {8, 9, 12}

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Passes straight through to the authorization service, so callers of this class can fill
    ''' context.CanViewAmounts without referencing that service.
    ''' </summary>
    Public Shared Function CanCurrentUserViewAmounts() As Boolean
        Return VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts()
    End Function

    ''' <summary>
    ''' Returns the ten accounts with the most activity in the primary or secondary account column
    ''' for the current perspective. commonFilter is appended directly after "WHERE", so it must
    ''' start with a space, as BuildCommonFilter's output does; LoadAnalyticsAsync passes it already
    ''' combined with the approved predicate.
    ''' </summary>
    Private Shared Function BuildAccountAnalysisSql(context As SilaWorkspaceDashboardContext, commonFilter As String, primaryPerspective As Boolean) As String
        Dim accountColumn As String = GetAccountColumnName(context, primaryPerspective)
        Dim accountIdExpression As String = "e." & accountColumn
        ' Only TreeID_da selects the tda name join; any other column name falls back to tma, so
        ' the name shown is right only for the two columns that both joins cover.
        Dim accountNameExpression As String = If(String.Equals(accountColumn, "TreeID_da", StringComparison.OrdinalIgnoreCase), "tda.TreeName", "tma.TreeName")
        ' The key is written as a literal into every row so the UI can drill down from a bar.
        ' SourceAccount and DestinationAccount map to fixed columns in BuildDrilldownFilter, while
        ' CounterpartyAccount and CashAccount are resolved again through GetAccountColumnName,
        ' which picks the same column used here.
        Dim drilldownKey As String = If(GetReceiptPerspective(context) = VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination,
            If(primaryPerspective, "SourceAccount", "DestinationAccount"),
            If(primaryPerspective, "CounterpartyAccount", "CashAccount"))
        ' The leading comma lets the fragment be appended after DocumentCount or dropped entirely.
        ' Without amount rights there is no TotalValue column, and the ORDER BY below switches to
        ' DocumentCount.
        Dim valueExpression As String = If(context.CanViewAmounts,
            ",CAST(ISNULL(SUM(ISNULL(e.EsalAlQema,0)),0) AS decimal(38,3)) AS TotalValue",
            String.Empty)

        ' Rows whose account id is NULL group together into one row. Its empty or missing name is
        ' replaced by the fallback caption, and its DrilldownValue is NULL because CONVERT of NULL
        ' stays NULL.
        Return "SELECT TOP(10) " & accountIdExpression & " AS AccountID, " &
               "ISNULL(NULLIF(" & accountNameExpression & ",N''),N'بدون حساب') AS AccountName, " &
               "COUNT(1) AS DocumentCount" & valueExpression & ", N'" & drilldownKey & "' AS DrilldownKey," &
               "CONVERT(nvarchar(50)," & accountIdExpression & ") AS DrilldownValue " &
               "FROM TblEsal e " &
               "JOIN TblSheet s ON s.SheetID=e.DocumentType " &
               "LEFT JOIN TblTree tma ON tma.TreeID=e.TreeID_ma " &
               "LEFT JOIN TblTree tda ON tda.TreeID=e.TreeID_da " &
               "WHERE" & commonFilter &
               " GROUP BY " & accountIdExpression & "," & accountNameExpression &
               " ORDER BY " & If(context.CanViewAmounts, "TotalValue", "DocumentCount") & " DESC,AccountName"
    End Function

    ''' <summary>
    ''' Builds the trend query for the selected analysis dimension. Book and both account dimensions
    ''' go to their own builders. Only the Status dimension leaves out the approved predicate,
    ''' because its whole purpose is to show approved and waiting rows side by side.
    ''' </summary>
    Private Shared Function BuildTrendSql(context As SilaWorkspaceDashboardContext, commonFilter As String, approvedPredicate As String, trendValue As String) As String
        Dim bookScopedTrend As Boolean = context.InvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.Book
        If bookScopedTrend Then Return BuildReceiptBookTrendQuery(context, commonFilter, approvedPredicate, trendValue)

        ' The aliases tma and tda are joined here although the date, hour, weekday and status
        ' groupings do not read them.
        Dim fromWhere As String = " FROM TblEsal e JOIN TblSheet s ON s.SheetID=e.DocumentType LEFT JOIN TblTree tma ON tma.TreeID=e.TreeID_ma LEFT JOIN TblTree tda ON tda.TreeID=e.TreeID_da"
        ' The conditional is placed after commonFilter, so it is either empty or a complete " AND
        ' ..." clause.
        Dim conditionSql As String = " WHERE" & commonFilter &
            If(context.InvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.Status, "", " AND " & approvedPredicate)
        Dim argumentExpression As String
        Dim captionExpression As String
        Dim drilldownExpression As String
        Dim orderExpression As String
        Select Case context.InvoiceAnalysisDimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                ' The hour comes from SaveTime when TRY_CONVERT can read it as a datetime, and
                ' from DocumentDate otherwise. The caption pads to two digits, so hour 7 becomes
                ' 07:00. The drilldown value is the bare number "7", which the DocumentHour branch
                ' of BuildDrilldownFilter compares after TRY_CONVERT to int.
                orderExpression = "DATEPART(HOUR,COALESCE(TRY_CONVERT(datetime,e.SaveTime),e.DocumentDate))"
                captionExpression = "RIGHT(N'0'+CONVERT(nvarchar(2)," & orderExpression & "),2)+N':00'"
                drilldownExpression = "CONVERT(nvarchar(2)," & orderExpression & ")"
                argumentExpression = orderExpression
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                ' Weekday index 0 to 6 from ReceiptWeekdayIndexExpression; the same expression is
                ' used by the DocumentWeekday drilldown filter, so a clicked bar selects exactly
                ' its own rows.
                orderExpression = ReceiptWeekdayIndexExpression("e.DocumentDate")
                captionExpression = ReceiptWeekdayCaptionExpression(orderExpression)
                drilldownExpression = "CONVERT(nvarchar(2)," & orderExpression & ")"
                argumentExpression = orderExpression
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                ' Approved sorts as 0 and waiting as 1. The English drilldown values Approved and
                ' Waiting are the ones that BuildDrilldownFilter's Status branch recognises,
                ' independent of the Arabic captions.
                orderExpression = "CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN 1 ELSE 0 END"
                captionExpression = "CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN N'معلق' ELSE N'معتمد' END"
                drilldownExpression = "CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN N'Waiting' ELSE N'Approved' END"
                argumentExpression = orderExpression
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Return BuildAccountTrendSql(context, commonFilter, approvedPredicate, trendValue, True)
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod, VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Return BuildAccountTrendSql(context, commonFilter, approvedPredicate, trendValue, False)
            ' Daily and any dimension not listed above are grouped by calendar date. Style 120
            ' gives a yyyy-mm-dd string, which Date.TryParse with the invariant culture reads back
            ' in BuildDrilldownFilter and QueryParameters.
            Case Else
                orderExpression = "CAST(e.DocumentDate AS date)"
                captionExpression = "CONVERT(nvarchar(10),CAST(e.DocumentDate AS date),120)"
                drilldownExpression = captionExpression
                argumentExpression = orderExpression
        End Select

        ' Every non-aggregate select expression also appears in GROUP BY. Sorting by the numeric
        ' or date argument rather than the caption keeps hours in order 0 to 23 and weekdays in
        ' order 0 to 6 instead of alphabetical order.
        Return "SELECT " & captionExpression & " AS TrendArgument, CAST(ISNULL(" & trendValue & ",0) AS decimal(38,3)) AS MetricValue, " &
               "COUNT(1) AS DocumentCount," & drilldownExpression & " AS DrilldownValue" & fromWhere & conditionSql &
               " GROUP BY " & orderExpression & "," & captionExpression & "," & drilldownExpression &
               " ORDER BY " & argumentExpression
    End Function

    ''' <summary>
    ''' One bar per sheet (book). Grouping is on SheetID alone, so the name comes through MAX, and
    ''' an empty name gets the fallback caption. The drilldown value is the SheetID, matched by the
    ''' SheetID branch of BuildDrilldownFilter against e.DocumentType. Only approved rows are
    ''' counted.
    ''' </summary>
    Private Shared Function BuildReceiptBookTrendQuery(context As SilaWorkspaceDashboardContext, commonFilter As String, approvedPredicate As String, trendValue As String) As String
        Return "SELECT ISNULL(NULLIF(MAX(s.SheetName),N''),N'بدون دفتر') AS TrendArgument, " &
               "CAST(ISNULL(" & trendValue & ",0) AS decimal(38,3)) AS MetricValue, COUNT(1) AS DocumentCount," &
               "CONVERT(nvarchar(50),s.SheetID) AS DrilldownValue " &
               "FROM TblEsal e " &
               "JOIN TblSheet s ON s.SheetID=e.DocumentType " &
               "WHERE" & commonFilter & " AND " & approvedPredicate &
               " GROUP BY s.SheetID ORDER BY s.SheetID"
    End Function

    ''' <summary>
    ''' Same grouping and name fallback as BuildAccountAnalysisSql, but with no TOP limit, and
    ''' MetricValue follows trendValue, which is an amount sum or a row count. Rows are ordered from
    ''' largest metric down, with the account name breaking ties.
    ''' </summary>
    Private Shared Function BuildAccountTrendSql(context As SilaWorkspaceDashboardContext, commonFilter As String, approvedPredicate As String, trendValue As String, primaryPerspective As Boolean) As String
        Dim accountColumn As String = GetAccountColumnName(context, primaryPerspective)
        Dim accountIdExpression As String = "e." & accountColumn
        Dim accountNameExpression As String = If(String.Equals(accountColumn, "TreeID_da", StringComparison.OrdinalIgnoreCase), "tda.TreeName", "tma.TreeName")

        Return "SELECT ISNULL(NULLIF(" & accountNameExpression & ",N''),N'بدون حساب') AS TrendArgument, " &
               "CAST(ISNULL(" & trendValue & ",0) AS decimal(38,3)) AS MetricValue, COUNT(1) AS DocumentCount," &
               "CONVERT(nvarchar(50)," & accountIdExpression & ") AS DrilldownValue " &
               "FROM TblEsal e " &
               "JOIN TblSheet s ON s.SheetID=e.DocumentType " &
               "LEFT JOIN TblTree tma ON tma.TreeID=e.TreeID_ma " &
               "LEFT JOIN TblTree tda ON tda.TreeID=e.TreeID_da " &
               "WHERE" & commonFilter & " AND " & approvedPredicate &
               " GROUP BY " & accountIdExpression & "," & accountNameExpression &
               " ORDER BY MetricValue DESC,TrendArgument"
    End Function

    ''' <summary>
    ''' Every key returned here except DocumentDate must also be handled in BuildDrilldownFilter and
    ''' listed in RequiresDrilldownValueParameter, or a click produces a filter without its
    ''' parameter or no filter at all. Any dimension not listed gets an empty key, so its points
    ''' carry no drilldown.
    ''' </summary>
    Private Shared Function GetTrendDrilldownKey(
            dimension As VelratoWorkspaceInvoiceAnalysisDimension) As String
        Select Case dimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Daily
                Return "DocumentDate"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Return "DocumentHour"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                Return "DocumentWeekday"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Book
                Return "SheetID"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                Return "Status"
            ' CounterpartyAccount is returned for every perspective; BuildDrilldownFilter resolves
            ' it through GetAccountColumnName(context, True), which is the same column
            ' BuildAccountTrendSql grouped by.
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Return "CounterpartyAccount"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod,
                 VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Return "CashAccount"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' The chart title follows the dimension, and for the two account dimensions it also follows
    ''' the resolved perspective; Daily and any unlisted dimension get the default title.
    ''' </summary>
    Private Shared Function GetTrendTitle(
            context As SilaWorkspaceDashboardContext) As String
        Select Case context.InvoiceAnalysisDimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly
                Return "اتجاه الحركة حسب الساعة"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday
                Return "اتجاه الحركة حسب أيام الأسبوع"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Book
                Return "توزيع الحركة حسب الدفتر"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status
                Return "توزيع الحركة حسب الحالة"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Return If(GetReceiptPerspective(context) = VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination, "مصادر التسوية الدائنة", "أعلى حسابات الطرف التجاري")
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod,
                 VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Return If(GetReceiptPerspective(context) = VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination, "وجهات التسوية المدينة", "الخزائن والبنوك والحساب المقابل")
            Case Else
                Return "اتجاه قيمة الإيصالات المعتمدة"
        End Select
    End Function

    ''' <summary>
    ''' Rejects a null context, a non-positive type, and types 11 and 1011, the same exclusions
    ''' LoadAllowedSheetsAsync applies. The public loaders and Friend builders check this first and
    ''' return an empty result instead of running SQL.
    ''' </summary>
    Private Shared Function IsSupportedType(context As SilaWorkspaceDashboardContext) As Boolean
        Return context IsNot Nothing AndAlso context.DocumentType > 0 AndAlso context.DocumentType <> 11 AndAlso context.DocumentType <> 1011
    End Function

    Private Shared Function BuildCommonFilter(context As SilaWorkspaceDashboardContext, receiptAlias As String, sheetAlias As String) As String
        Dim dateFilter As String = BuildDateFilter(receiptAlias & ".DocumentDate", "@WorkspaceFromDate", "@WorkspaceToDateExclusive")
        ' The type is formatted with the invariant culture so the number is written into the SQL
        ' without culture-specific digits or separators.
        Dim typeFilter As String = sheetAlias & ".DocumentType=" & context.DocumentType.ToString(Globalization.CultureInfo.InvariantCulture)
        Return BuildScopedDocumentFilter(receiptAlias, sheetAlias, dateFilter, typeFilter)
    End Function

    ''' <summary>
    ''' Produces a single aggregate row with no GROUP BY. Approved and waiting figures come from
    ''' conditional SUMs over the same filtered rows, so one scan serves all six metrics.
    ''' </summary>
    Private Shared Function BuildReceiptMetricsQuery(context As SilaWorkspaceDashboardContext, commonFilter As String) As String
        Dim approvedPredicate As String = ReceiptApprovedPredicate
        Dim waitingPredicate As String = ReceiptWaitingPredicate
        ' Without amount rights the amount columns are still returned, typed as NULL decimals, so
        ' the row shape is the same either way and ReadDecimal turns the NULLs into 0.
        Dim approvedValueExpression As String = If(context.CanViewAmounts, "CAST(ISNULL(SUM(CASE WHEN " & approvedPredicate & " THEN ISNULL(e.EsalAlQema,0) ELSE 0 END),0) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        ' The average is the approved sum divided by the approved count, with a zero count giving
        ' 0 instead of a divide-by-zero error. For approved values of 100 and 50 the result is 150
        ' / 2 = 75.
        Dim approvedAverageExpression As String = If(context.CanViewAmounts,
            "CAST(CASE WHEN SUM(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 0 END)=0 THEN 0 ELSE SUM(CASE WHEN " & approvedPredicate & " THEN ISNULL(e.EsalAlQema,0) ELSE 0 END)/SUM(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 0 END) END AS decimal(38,3))",
            "CAST(NULL AS decimal(38,3))")
        Dim waitingValueExpression As String = If(context.CanViewAmounts, "CAST(ISNULL(SUM(CASE WHEN " & waitingPredicate & " THEN ISNULL(e.EsalAlQema,0) ELSE 0 END),0) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        ' The distinct count below uses the primary (counterparty) column. NULLIF turns an id of 0
        ' into NULL, and COUNT DISTINCT ignores NULLs, so receipts with no account or account 0
        ' add nothing to AccountCount.
        Dim counterpartyIdExpression As String = GetAccountIdExpression(context, True)

        Return "SELECT " & approvedValueExpression & " AS ApprovedValue, " &
               "SUM(CASE WHEN " & approvedPredicate & " THEN 1 ELSE 0 END) AS ApprovedCount, " &
               approvedAverageExpression & " AS ApprovedAverage, " &
               "COUNT(DISTINCT CASE WHEN " & approvedPredicate & " THEN CONVERT(nvarchar(50),NULLIF(" & counterpartyIdExpression & ",0)) END) AS AccountCount, " &
               waitingValueExpression & " AS WaitingValue, " &
               "SUM(CASE WHEN " & waitingPredicate & " THEN 1 ELSE 0 END) AS WaitingCount " &
               "FROM TblEsal e JOIN TblSheet s ON s.SheetID=e.DocumentType WHERE" & commonFilter
    End Function

    ''' <summary>
    ''' Adds the six metrics in a fixed order. A Nothing row yields 0 for each value through
    ''' ReadDecimal. Count metrics are always available, while amount metrics follow CanViewAmounts.
    ''' The Status/Approved and Status/Waiting drilldown pairs are the ones BuildDrilldownFilter
    ''' understands. The source strings are stored on the metric and are not run by this class.
    ''' </summary>
    Private Shared Sub AddReceiptMetrics(snapshot As VelratoWorkspaceDashboardSnapshot, context As SilaWorkspaceDashboardContext, row As DataRow)
        AddMetric(snapshot, "ApprovedValue", ReceiptMetricCaption(context, "ApprovedValue"), ReadDecimal(row, "ApprovedValue"), VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts, "Status", "Approved", "SUM(TblEsal.EsalAlQema) WHERE DocumentWait<>1", "Receipt")
        AddMetric(snapshot, "ApprovedCount", ReceiptMetricCaption(context, "ApprovedCount"), ReadDecimal(row, "ApprovedCount"), VelratoWorkspaceMetricKind.Count, True, "Status", "Approved", "COUNT(TblEsal.EsalID) WHERE DocumentWait<>1", "Receipt")
        AddMetric(snapshot, "ApprovedAverage", ReceiptMetricCaption(context, "ApprovedAverage"), ReadDecimal(row, "ApprovedAverage"), VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts, "Status", "Approved", "SUM(EsalAlQema)/COUNT(EsalID) WHERE DocumentWait<>1", "Receipt")
        ' The account count has its own perspective-based caption, no drilldown pair, and the
        ' DistinctAccount grain instead of Receipt.
        AddMetric(snapshot, "AccountCount", GetCounterpartyCountCaption(context), ReadDecimal(row, "AccountCount"), VelratoWorkspaceMetricKind.Count, True, "", "", GetCounterpartySourceExpression(context), "DistinctAccount")
        AddMetric(snapshot, "WaitingValue", ReceiptMetricCaption(context, "WaitingValue"), ReadDecimal(row, "WaitingValue"), VelratoWorkspaceMetricKind.Amount, context.CanViewAmounts, "Status", "Waiting", "SUM(TblEsal.EsalAlQema) WHERE DocumentWait=1", "Receipt")
        AddMetric(snapshot, "WaitingCount", ReceiptMetricCaption(context, "WaitingCount"), ReadDecimal(row, "WaitingCount"), VelratoWorkspaceMetricKind.Count, True, "Status", "Waiting", "COUNT(TblEsal.EsalID) WHERE DocumentWait=1", "Receipt")
    End Sub

    ''' <summary>
    ''' Friend entry point for callers that run the metrics query themselves. It should be paired
    ''' with WorkspaceMetricParameters and ReadWorkspaceMetrics for the same context. An unsupported
    ''' context returns an empty string, which the caller must not execute.
    ''' </summary>
    Friend Shared Function BuildWorkspaceMetricsQuery(context As SilaWorkspaceDashboardContext) As String
        If Not IsSupportedType(context) Then Return String.Empty
        Return BuildReceiptMetricsQuery(context, BuildCommonFilter(context, "e", "s"))
    End Function

    ''' <summary>
    ''' An unsupported context returns the empty metric list of a new snapshot, so the result is
    ''' never Nothing.
    ''' </summary>
    Friend Shared Function ReadWorkspaceMetrics(context As SilaWorkspaceDashboardContext, row As DataRow) As List(Of VelratoWorkspaceMetric)
        Dim snapshot As VelratoWorkspaceDashboardSnapshot = New VelratoWorkspaceDashboardSnapshot()
        If Not IsSupportedType(context) Then Return snapshot.Metrics
        AddReceiptMetrics(snapshot, context, row)
        Return snapshot.Metrics
    End Function

    ''' <summary>
    ''' Returns the full parameter set, because the common filter references the date parameters and
    ''' may reference others.
    ''' </summary>
    Friend Shared Function WorkspaceMetricParameters(context As SilaWorkspaceDashboardContext) As IEnumerable(Of SqlParameter)
        Return QueryParameters(context)
    End Function

    ''' <summary>
    ''' Shared by this class's filters and by Friend callers that supply their own date and type
    ''' conditions. dateFilter must be empty or begin with " AND ", and documentTypeCondition is
    ''' appended after a trailing AND, so it must not be empty.
    ''' </summary>
    Friend Shared Function BuildScopedDocumentFilter(receiptAlias As String, sheetAlias As String, dateFilter As String, documentTypeCondition As String) As String
        Return " ISNULL(" & receiptAlias & ".Del,0)<>1" &
            dateFilter & BuildReceiptAccessFilter(receiptAlias) & " AND ISNULL(" & sheetAlias & ".Del,0)<>1 AND " & documentTypeCondition
    End Function

    Private Shared Function BuildMovementSearchFilter(searchText As String) As String
        If String.IsNullOrWhiteSpace(searchText) Then Return String.Empty

        Return " AND (ISNULL(e.DocumentNo,N'') LIKE N'%' + @WorkspaceSearch + N'%' " &
               "OR ISNULL(s.SheetName,N'') LIKE N'%' + @WorkspaceSearch + N'%' " &
               "OR ISNULL(tma.TreeName,N'') LIKE N'%' + @WorkspaceSearch + N'%' " &
               "OR ISNULL(tda.TreeName,N'') LIKE N'%' + @WorkspaceSearch + N'%' " &
               "OR ISNULL(e.EsalNote,N'') LIKE N'%' + @WorkspaceSearch + N'%')"
    End Function

    ''' <summary>
    ''' Translates a drilldown key/value pair into an extra " AND ..." clause, and returns an empty
    ''' string for a null context, a blank key or an unrecognised pair. A Status key with a value
    ''' other than Approved or Waiting falls through every later check and also returns an empty
    ''' string.
    ''' </summary>
    Private Shared Function BuildDrilldownFilter(context As SilaWorkspaceDashboardContext, receiptAlias As String) As String
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(context.DrilldownKey) Then Return String.Empty

        If String.Equals(context.DrilldownKey, "Status", StringComparison.OrdinalIgnoreCase) Then
            If String.Equals(context.DrilldownValue, "Approved", StringComparison.OrdinalIgnoreCase) Then
                Return " AND ISNULL(" & receiptAlias & ".DocumentWait,0)<>1"
            ElseIf String.Equals(context.DrilldownValue, "Waiting", StringComparison.OrdinalIgnoreCase) Then
                Return " AND ISNULL(" & receiptAlias & ".DocumentWait,0)=1"
            End If
        End If

        ' The DocumentDate branch is taken only when the value parses, the same test
        ' QueryParameters uses before adding @WorkspaceDrilldownFrom and To, so the clause never
        ' references parameters that are missing. An unparsable date matches nothing later and
        ' yields no filter.
        Dim dayValue As Date
        If String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) AndAlso
            Date.TryParse(context.DrilldownValue, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dayValue) Then
            Return BuildDateFilter(receiptAlias & ".DocumentDate", "@WorkspaceDrilldownFrom", "@WorkspaceDrilldownTo")
        ElseIf String.Equals(context.DrilldownKey, "DocumentHour", StringComparison.OrdinalIgnoreCase) Then
            ' The hour expression matches the one in BuildTrendSql. A non-numeric value makes
            ' TRY_CONVERT return NULL, the comparison is never true, and the page comes back empty
            ' instead of raising an error.
            Return " AND DATEPART(HOUR,COALESCE(TRY_CONVERT(datetime," & receiptAlias & ".SaveTime)," & receiptAlias & ".DocumentDate))=TRY_CONVERT(int,@WorkspaceDrilldownValue)"
        ElseIf String.Equals(context.DrilldownKey, "DocumentWeekday", StringComparison.OrdinalIgnoreCase) Then
            Return " AND " & ReceiptWeekdayIndexExpression(receiptAlias & ".DocumentDate") & "=TRY_CONVERT(int,@WorkspaceDrilldownValue)"
        ElseIf String.Equals(context.DrilldownKey, "SheetID", StringComparison.OrdinalIgnoreCase) Then
            Return " AND " & receiptAlias & ".DocumentType=TRY_CONVERT(bigint,@WorkspaceDrilldownValue)"
        End If

        Dim columnName As String = String.Empty
        ' The account keys are compared after trimming and upper-casing, so " cashaccount" and
        ' "CashAccount" select the same column. The counterparty and cash keys follow the resolved
        ' perspective, while the source and destination keys are fixed to TreeID_da and TreeID_ma.
        Select Case (If(context.DrilldownKey, String.Empty)).Trim().ToUpperInvariant()
            Case "COUNTERPARTYACCOUNT"
                columnName = GetAccountColumnName(context, True)
            Case "CASHACCOUNT"
                columnName = GetAccountColumnName(context, False)
            Case "SOURCEACCOUNT"
                columnName = "TreeID_da"
            Case "DESTINATIONACCOUNT"
                columnName = "TreeID_ma"
        End Select
        If columnName.Length > 0 Then
            Return " AND " & receiptAlias & "." & columnName & "=TRY_CONVERT(bigint,@WorkspaceDrilldownValue)"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Counts days since a fixed base date and takes the remainder modulo 7, so the index does not
    ''' depend on the server's DATEFIRST or language setting. T-SQL % keeps the sign of the
    ''' dividend, so adding 7 and taking % 7 again brings dates before the base into 0 to 6; the day
    ''' before the base gives -1, then 6.
    ''' </summary>
    Private Shared Function ReceiptWeekdayIndexExpression(dateExpression As String) As String
        Return "(((DATEDIFF(day,'19000101',CAST(" & dateExpression & " AS date))%7)+7)%7)"
    End Function

    ''' <summary>
    ''' Index 0 is the base date's weekday. The ELSE branch catches 6 and any other value, including
    ''' NULL from a NULL date.
    ''' </summary>
    Private Shared Function ReceiptWeekdayCaptionExpression(indexExpression As String) As String
        Return "CASE " & indexExpression & " WHEN 0 THEN N'الاثنين' WHEN 1 THEN N'الثلاثاء' " &
               "WHEN 2 THEN N'الأربعاء' WHEN 3 THEN N'الخميس' WHEN 4 THEN N'الجمعة' " &
               "WHEN 5 THEN N'السبت' ELSE N'الأحد' END"
    End Function

    ''' <summary>
    ''' Column keys must match the aliases that LoadMovementPageAsync selects. The amount column is
    ''' marked NotAuthorized when amounts are hidden, matching the omission of Amount from the SQL,
    ''' and ProjectName is added only when the query projects it.
    ''' </summary>
    Private Shared Function BuildMovementColumns(context As SilaWorkspaceDashboardContext, Optional showProject As Boolean = False) As List(Of SilaWorkspaceGridColumnDefinition)
        Dim valueAvailability As VelratoWorkspaceMetricAvailability =
            If(context IsNot Nothing AndAlso context.CanViewAmounts,
               VelratoWorkspaceMetricAvailability.Available,
               VelratoWorkspaceMetricAvailability.NotAuthorized)

        Dim primaryColumn As String
        Dim secondaryColumn As String
        ' Captions for the two account columns follow the resolved perspective;
        ' CreditSourceDebitDestination and any other value share the source/destination captions.
        Select Case GetReceiptPerspective(context)
            Case VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty
                primaryColumn = "الحساب الدائن"
                secondaryColumn = "حساب التحصيل المدين"
            Case VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty
                primaryColumn = "الحساب المدين"
                secondaryColumn = "حساب الدفع الدائن"
            Case Else
                primaryColumn = "الحساب المصدر الدائن"
                secondaryColumn = "الحساب الوجهة المدين"
        End Select
        Dim columns As New List(Of SilaWorkspaceGridColumnDefinition) From {
            SilaWorkspaceGridColumnDefinition.Define("RecordID", "المعرف", "TblEsal.EsalID", -3, False, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("SheetID", "معرف الدفتر", "TblEsal.DocumentType", -2, False, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("BaseDocumentType", "نوع المستند", "TblSheet.DocumentType", -1, False, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentNo", "الرقم", "TblEsal.DocumentNo", 0, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentDate", "التاريخ", "TblEsal.DocumentDate", 1, True, False, VelratoWorkspaceMetricAvailability.Available, "dd/MM/yyyy", "", False),
            SilaWorkspaceGridColumnDefinition.Define("SheetName", "الدفتر", "TblSheet.SheetName", 2, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("PrimaryAccountName", primaryColumn, GetCounterpartySourceExpression(context), 3, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("SecondaryAccountName", secondaryColumn, GetSettlementAccountSourceExpression(context), 4, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False),
            SilaWorkspaceGridColumnDefinition.Define("Amount", "القيمة", "TblEsal.EsalAlQema", 5, True, True, valueAvailability, "N2", "SystemCurrency", False),
            SilaWorkspaceGridColumnDefinition.Define("DocumentStatus", "الحالة", "TblEsal.DocumentWait", 7, True, False, VelratoWorkspaceMetricAvailability.Available, "", "", False)
        }
        If showProject Then
            columns.Add(SilaWorkspaceGridColumnDefinition.Define(
                "ProjectName", "المشروع",
                "TblProject.ProjectName via TblEsal.ProjectID", 8, True, False,
                VelratoWorkspaceMetricAvailability.Available, "", "", False))
        End If
        Return columns
    End Function

    ''' <summary>
    ''' Unit and Sensitive are derived from kind: Amount metrics get SystemCurrency and are marked
    ''' sensitive, and everything else uses Count. Scope is always CurrentPeriod. The value is
    ''' stored even when the metric is not available.
    ''' </summary>
    Private Shared Sub AddMetric(snapshot As VelratoWorkspaceDashboardSnapshot, key As String, caption As String, value As Decimal, kind As VelratoWorkspaceMetricKind, available As Boolean, Optional drilldownKey As String = "", Optional drilldownValue As String = "", Optional sourceExpression As String = "", Optional grain As String = "")
        snapshot.Metrics.Add(New VelratoWorkspaceMetric() With {
                             .Key = key, .Caption = caption, .Value = value, .Kind = kind, .Scope = "CurrentPeriod",
                             .Unit = If(kind = VelratoWorkspaceMetricKind.Amount, "SystemCurrency", "Count"),
                             .Sensitive = (kind = VelratoWorkspaceMetricKind.Amount),
                             .Availability = If(available, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.NotAuthorized),
                             .DrilldownKey = drilldownKey, .DrilldownValue = drilldownValue,
                             .SourceExpression = sourceExpression, .Grain = grain})
    End Sub

    ''' <summary>
    ''' The caption for the distinct account count follows the resolved perspective, with a generic
    ''' caption for any value not listed.
    ''' </summary>
    Private Shared Function GetCounterpartyCountCaption(context As SilaWorkspaceDashboardContext) As String
        Select Case GetReceiptPerspective(context)
            Case VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty
                Return "الحسابات الدائنة المحصلة"
            Case VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty
                Return "الحسابات المدينة المدفوعة"
            Case VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination
                Return "حسابات مصادر التسوية"
            Case Else
                Return "الحسابات المتحركة"
        End Select
    End Function

    ''' <summary>
    ''' Types 8, 9 and 12 have their own captions. A key not found in a type's list, or any other
    ''' type, falls through to the generic captions, and a key unknown to both lists is returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function ReceiptMetricCaption(
        context As SilaWorkspaceDashboardContext,
        metricKey As String) As String
        ' A null context becomes type 0, which matches none of the specific cases.
        Select Case If(context Is Nothing, 0, context.DocumentType)
            Case 8
                Select Case metricKey
                    Case "ApprovedValue" : Return "قيمة المقبوضات المعتمدة"
                    Case "ApprovedCount" : Return "إيصالات القبض المعتمدة"
                    Case "ApprovedAverage" : Return "متوسط إيصال القبض"
                    Case "WaitingValue" : Return "قيمة المقبوضات المعلقة"
                    Case "WaitingCount" : Return "إيصالات القبض المعلقة"
                End Select
            Case 9
                Select Case metricKey
                    Case "ApprovedValue" : Return "قيمة المدفوعات المعتمدة"
                    Case "ApprovedCount" : Return "إيصالات الدفع المعتمدة"
                    Case "ApprovedAverage" : Return "متوسط إيصال الدفع"
                    Case "WaitingValue" : Return "قيمة المدفوعات المعلقة"
                    Case "WaitingCount" : Return "إيصالات الدفع المعلقة"
                End Select
            Case 12
                Select Case metricKey
                    Case "ApprovedValue" : Return "قيمة التسويات المعتمدة"
                    Case "ApprovedCount" : Return "إيصالات التسوية المعتمدة"
                    Case "ApprovedAverage" : Return "متوسط إيصال التسوية"
                    Case "WaitingValue" : Return "قيمة التسويات المعلقة"
                    Case "WaitingCount" : Return "إيصالات التسوية المعلقة"
                End Select
        End Select
        Select Case metricKey
            Case "ApprovedValue" : Return "قيمة الإيصالات المعتمدة"
            Case "ApprovedCount" : Return "الإيصالات المعتمدة"
            Case "ApprovedAverage" : Return "متوسط الإيصال المعتمد"
            Case "WaitingValue" : Return "قيمة الإيصالات المعلقة"
            Case "WaitingCount" : Return "الإيصالات المعلقة"
        End Select
        Return metricKey
    End Function

    ''' <summary>
    ''' A null context, Daily, and any unlisted dimension all get the date caption. The two account
    ''' dimensions also depend on the perspective, with the source/destination captions as the
    ''' fallback.
    ''' </summary>
    Private Shared Function ReceiptTrendArgumentCaption(
        context As SilaWorkspaceDashboardContext) As String
        If context Is Nothing Then Return "تاريخ الإيصال"
        Select Case context.InvoiceAnalysisDimension
            Case VelratoWorkspaceInvoiceAnalysisDimension.Hourly : Return "ساعة تسجيل الإيصال"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Weekday : Return "يوم الأسبوع"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Book : Return "دفتر الإيصال"
            Case VelratoWorkspaceInvoiceAnalysisDimension.Status : Return "حالة الإيصال"
            Case VelratoWorkspaceInvoiceAnalysisDimension.PrimaryAccount
                Select Case GetReceiptPerspective(context)
                    Case VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty : Return "الحساب الدائن المحصل"
                    Case VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty : Return "الحساب المدين المدفوع"
                    Case Else : Return "الحساب المصدر الدائن"
                End Select
            Case VelratoWorkspaceInvoiceAnalysisDimension.PaymentMethod,
                    VelratoWorkspaceInvoiceAnalysisDimension.SecondaryAccount
                Select Case GetReceiptPerspective(context)
                    Case VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty : Return "حساب التحصيل المدين"
                    Case VelratoWorkspaceReceiptAccountPerspective.DebitCounterparty : Return "حساب الدفع الدائن"
                    Case Else : Return "الحساب الوجهة المدين"
                End Select
        End Select
        Return "تاريخ الإيصال"
    End Function

    ''' <summary>
    ''' Daily and Hourly are continuous series and are drawn as area charts; every other dimension
    ''' gets bars.
    ''' </summary>
    Private Shared Function ReceiptTrendChartKind(
        dimension As VelratoWorkspaceInvoiceAnalysisDimension) As VelratoWorkspaceModuleChartKind
        If dimension = VelratoWorkspaceInvoiceAnalysisDimension.Daily OrElse
           dimension = VelratoWorkspaceInvoiceAnalysisDimension.Hourly Then
            Return VelratoWorkspaceModuleChartKind.Area
        End If

        Return VelratoWorkspaceModuleChartKind.Bar
    End Function

    ''' <summary>
    ''' This caption is used only when amounts are visible; LoadAnalyticsAsync substitutes a count
    ''' caption otherwise.
    ''' </summary>
    Private Shared Function ReceiptTrendValueCaption(
        context As SilaWorkspaceDashboardContext) As String
        Select Case If(context Is Nothing, 0, context.DocumentType)
            Case 8 : Return "قيمة المقبوضات"
            Case 9 : Return "قيمة المدفوعات"
            Case 12 : Return "قيمة التسويات"
            Case Else : Return "قيمة الإيصالات"
        End Select
    End Function

    ''' <summary>
    ''' These column-reference strings are descriptive metadata for metrics and grid columns,
    ''' written with the table name rather than the SQL alias e.
    ''' </summary>
    Private Shared Function GetCounterpartySourceExpression(context As SilaWorkspaceDashboardContext) As String
        Return "TblEsal." & GetAccountColumnName(context, True)
    End Function

    Private Shared Function GetSettlementAccountSourceExpression(context As SilaWorkspaceDashboardContext) As String
        Return "TblEsal." & GetAccountColumnName(context, False)
    End Function

    ''' <summary>
    ''' Returns an empty string instead of NULL when the account has no matching tree row. The tma
    ''' or tda choice uses the same rule as the analysis queries.
    ''' </summary>
    Private Shared Function GetMovementPrimaryAccountExpression(context As SilaWorkspaceDashboardContext) As String
        Dim columnName As String = GetAccountColumnName(context, True)
        Return If(String.Equals(columnName, "TreeID_da", StringComparison.OrdinalIgnoreCase), "ISNULL(tda.TreeName,N'')", "ISNULL(tma.TreeName,N'')")
    End Function

    Private Shared Function GetMovementSecondaryAccountExpression(context As SilaWorkspaceDashboardContext) As String
        Dim columnName As String = GetAccountColumnName(context, False)
        Return If(String.Equals(columnName, "TreeID_da", StringComparison.OrdinalIgnoreCase), "ISNULL(tda.TreeName,N'')", "ISNULL(tma.TreeName,N'')")
    End Function

    Private Shared Function GetAccountIdExpression(context As SilaWorkspaceDashboardContext, primary As Boolean) As String
        Return "e." & GetAccountColumnName(context, primary)
    End Function

    ''' <summary>
    ''' This is the single point where the perspective decides the physical column, so queries,
    ''' filters, metadata and captions all stay aligned when the contract changes.
    ''' </summary>
    Private Shared Function GetAccountColumnName(context As SilaWorkspaceDashboardContext, primary As Boolean) As String
        Dim perspective As VelratoWorkspaceReceiptAccountPerspective = GetReceiptPerspective(context)
        Return If(primary,
            VelratoWorkspaceReceiptAnalyticsContract.PrimaryAccountColumn(perspective),
            VelratoWorkspaceReceiptAnalyticsContract.SecondaryAccountColumn(perspective))
    End Function

    ''' <summary>
    ''' A null context is resolved as type 0 with the Automatic perspective; what that pair maps to
    ''' is decided by ResolvePerspective.
    ''' </summary>
    Private Shared Function GetReceiptPerspective(context As SilaWorkspaceDashboardContext) As VelratoWorkspaceReceiptAccountPerspective
        Dim docType As Integer = If(context Is Nothing, 0, context.DocumentType)
        Dim storedPerspective As VelratoWorkspaceReceiptAccountPerspective =
            If(context Is Nothing, VelratoWorkspaceReceiptAccountPerspective.Automatic, context.ReceiptAccountPerspective)
        Return VelratoWorkspaceReceiptAnalyticsContract.ResolvePerspective(docType, storedPerspective)
    End Function

    ''' <summary>
    ''' Builds the per-user restrictions, each beginning with " AND ". A blank alias yields
    ''' unqualified column names. The group-sheet restriction is skipped when the user id is 0.
    ''' </summary>
    Private Shared Function BuildReceiptAccessFilter(aliasName As String) As String
        Dim prefix As String = (If(aliasName, String.Empty)).Trim()
        If prefix.Length > 0 Then prefix &= "."
        Dim filter As New StringBuilder()
        Dim userId As Long = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
        If userId <> 0 Then
            filter.Append(" AND ").Append(prefix).Append("DocumentType IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (")
            filter.Append(VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userId)).Append("))")
        End If

        ' Unless the user's permissions give All scope on every one of the five receipt resources,
        ' only receipts saved by this user id are visible.
        Dim canViewAllReceipts As Boolean = SilaPermissionEvaluator.AllResourcesHaveScope(
            SilaPermissionDataScope.All,
            "receipts.collection",
            "receipts.payment",
            "receipts.transfer",
            "receipts.cashsettlement",
            "receipts.cardsettlement")
        If Not canViewAllReceipts Then
            filter.Append(" AND ").Append(prefix).Append("SaveUser=").Append(userId.ToString(Globalization.CultureInfo.InvariantCulture))
        End If

        ' A missing or unreadable TreeCostID defaults to 0, which adds no cost-centre limit. A
        ' positive value requires both the ma and da cost centres to equal it.
        Dim costCenterId As Long = CLng(ReadUserSecurityValue("TreeCostID", 0D))
        If costCenterId > 0 Then
            filter.Append(" AND ISNULL(").Append(prefix).Append("TreeCostID_ma,0)=").Append(costCenterId.ToString(Globalization.CultureInfo.InvariantCulture))
            filter.Append(" AND ISNULL(").Append(prefix).Append("TreeCostID_da,0)=").Append(costCenterId.ToString(Globalization.CultureInfo.InvariantCulture))
        End If

        ' The branch condition is appended as supplied by VelratoBranchScope, and its content is
        ' not built here.
        filter.Append(VelratoBranchScope.DocumentCondition(prefix & "BranchID"))
        Return filter.ToString()
    End Function

    ''' <summary>
    ''' Applies the same group-based sheet restriction as BuildReceiptAccessFilter, but to a
    ''' sheet-id expression, for listing books. It returns an empty string when the user id is 0.
    ''' </summary>
    Private Shared Function BuildSheetPermissionFilter(sheetExpression As String) As String
        If OBJ.ToDec(User, Nothing) = 0 Then Return String.Empty
        Dim userId As Long = CLng(OBJ.ToDec(User, Nothing))
        Return " AND " & sheetExpression & " IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userId) & "))"
    End Function

    ''' <summary>
    ''' A half-open range: with an exclusive end the whole last day is included, including times
    ''' late in the evening, and midnight of the next day is not.
    ''' </summary>
    Private Shared Function BuildDateFilter(columnExpression As String, fromParameter As String, toParameter As String) As String
        Return " AND " & columnExpression & ">=" & fromParameter & " AND " & columnExpression & "<" & toParameter
    End Function

    ''' <summary>
    ''' Builds a new list on every call, so each concurrent section in LoadAnalyticsAsync gets its
    ''' own objects; a SqlParameter can belong to only one SqlParameterCollection at a time.
    ''' </summary>
    Private Shared Function QueryParameters(context As SilaWorkspaceDashboardContext) As IEnumerable(Of SqlParameter)
        Dim fromDate As Date = context.FromDate.Date
        ' The end bound is the day after ToDate. If that is not later than FromDate (ToDate on day
        ' 5 and FromDate on day 10 gives an end of day 6), the range collapses to the single day
        ' starting at FromDate, ending on day 11.
        Dim toDate As Date = context.ToDate.Date.AddDays(1)
        If toDate <= fromDate Then toDate = fromDate.AddDays(1)
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@WorkspaceFromDate", SqlDbType.DateTime) With {.Value = fromDate},
            New SqlParameter("@WorkspaceToDateExclusive", SqlDbType.DateTime) With {.Value = toDate},
            New SqlParameter("@WorkspaceSearch", SqlDbType.NVarChar, 4000) With {.Value = (If(context.SearchText, String.Empty)).Trim()}
        }
        ' The date drilldown parameters are added under exactly the condition BuildDrilldownFilter
        ' uses to reference them, covering the whole chosen day.
        Dim drillDate As Date
        If String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) AndAlso
            Date.TryParse(context.DrilldownValue, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, drillDate) Then
            parameters.Add(New SqlParameter("@WorkspaceDrilldownFrom", SqlDbType.DateTime) With {.Value = drillDate.Date})
            parameters.Add(New SqlParameter("@WorkspaceDrilldownTo", SqlDbType.DateTime) With {.Value = drillDate.Date.AddDays(1)})
        End If

        ' Sent only for keys whose filter uses @WorkspaceDrilldownValue. Status is not listed
        ' because its filter writes the predicate inline.
        If RequiresDrilldownValueParameter(context.DrilldownKey) Then
            parameters.Add(New SqlParameter("@WorkspaceDrilldownValue", SqlDbType.NVarChar, 100) With {.Value = (If(context.DrilldownValue, String.Empty)).Trim()})
        End If
        Return parameters
    End Function

    Private Shared Function RequiresDrilldownValueParameter(drilldownKey As String) As Boolean
        Select Case (If(drilldownKey, String.Empty)).Trim().ToUpperInvariant()
            Case "DOCUMENTHOUR", "DOCUMENTWEEKDAY", "SHEETID",
                 "COUNTERPARTYACCOUNT", "CASHACCOUNT", "SOURCEACCOUNT", "DESTINATIONACCOUNT"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Reads a column from the current user's row, returning the default when the row, table or
    ''' column is missing, when the value is DBNull, or when the conversion throws.
    ''' </summary>
    Private Shared Function ReadUserSecurityValue(columnName As String, defaultValue As Decimal) As Decimal
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(columnName) Then
                Return defaultValue
            End If

            If IsDBNull(UserDr(columnName)) Then
                Return defaultValue
            End If

            Return CDec(OBJ.ToDec(UserDr(columnName), Nothing))
        Catch
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 for a missing row, missing column or DBNull, and converts with the invariant
    ''' culture. The metrics and page code rely on this to treat an absent result as zero.
    ''' </summary>
    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0D
        Return Convert.ToDecimal(row(columnName), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An out-of-range index or a missing DataSet gives a new empty table, so callers can read
    ''' Rows.Count without checking for Nothing.
    ''' </summary>
    Private Shared Function GetTable(dataSet As DataSet, index As Integer) As DataTable
        If dataSet Is Nothing OrElse index < 0 OrElse index >= dataSet.Tables.Count Then Return New DataTable()
        Return dataSet.Tables(index)
    End Function

    Public Shared Async Function LoadAllowedSheetsAsync(Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return Await LoadAllowedSheetsAsync(ReceiptDocumentTypes, cancellationToken)
    End Function

    ''' <summary>
    ''' Lists the books (sheets) the user may pick for the requested types. Non-positive values, 11
    ''' and 1011 are removed and duplicates dropped; if nothing remains, an empty table is returned
    ''' without a query.
    ''' </summary>
    Public Shared Async Function LoadAllowedSheetsAsync(requestedDocumentTypes As IEnumerable(Of Integer), Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Dim allowedDocumentTypes As Integer() = If(requestedDocumentTypes, Enumerable.Empty(Of Integer)()).
            Where(Function(value) value > 0 AndAlso value <> 11 AndAlso value <> 1011).
            Distinct().
            ToArray()
        If allowedDocumentTypes.Length = 0 Then Return New DataTable()

        Dim typeList As String = String.Join(",", allowedDocumentTypes.Select(Function(value) value.ToString(Globalization.CultureInfo.InvariantCulture)).ToArray())
        Dim branchCondition As String = VelratoBranchScope.BookCondition("s.BranchID")
        Dim branchOrderKey As String = VelratoBranchScope.BookOrderKey("s.BranchID")
        ' The type name falls back to the sheet name when TblDocumentType has no name or no row.
        ' The branch sort key is used only when the branch scope returns something other than "0",
        ' followed by the display order and then SheetID.
        Dim sql As String =
            "SELECT s.SheetID,s.SheetName,s.DocumentType, COALESCE(NULLIF(dt.DocumentTypeName,N''),s.SheetName) AS DocumentTypeName " &
            "FROM TblSheet s LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType " &
            "WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType IN (" & typeList & ")" &
            BuildSheetPermissionFilter("s.SheetID") & branchCondition &
            " ORDER BY " & If(branchOrderKey <> "0", branchOrderKey & ",", "") &
            SilaDocumentTypeNames.DisplayOrderSql("s.DocumentType") & ",s.SheetID"

        ' The cache key includes the user id, type list, current branch, permission invalidation
        ' stamp and branch condition, so a change to any of them bypasses rows cached under the
        ' old key.
        Return Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync(
            "VelratoWorkspace.ReceiptSheets." & CLng(OBJ.ToDec(User, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture) & "." & typeList &
            "|b" & CurrentBranchID.ToString(Globalization.CultureInfo.InvariantCulture) & "|p" &
            SilaPermissionEvaluator.InvalidationStamp.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & branchCondition,
            sql, 30, cancellationToken)
    End Function

    Public Shared Async Function LoadDocumentTypeNamesAsync(Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return Await LoadDocumentTypeNamesAsync(ReceiptDocumentTypes, cancellationToken)
    End Function

    ''' <summary>
    ''' Unlike LoadAllowedSheetsAsync, this adds 11 and 1011 to the requested types, so the IN list
    ''' is never empty: a null input gives "11,1011", and the default gives "8,9,12,11,1011". Its
    ''' cache key depends only on that list.
    ''' </summary>
    Public Shared Async Function LoadDocumentTypeNamesAsync(requestedDocumentTypes As IEnumerable(Of Integer), Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Dim allowedDocumentTypes As Integer() = If(requestedDocumentTypes, Enumerable.Empty(Of Integer)()).
            Concat(New Integer() {11, 1011}).
            Where(Function(value) value > 0).
            Distinct().
            ToArray()
        Dim typeList As String = String.Join(",", allowedDocumentTypes.Select(Function(value) value.ToString(Globalization.CultureInfo.InvariantCulture)).ToArray())
        Dim sql As String = "SELECT DocumentType,DocumentTypeName FROM TblDocumentType WHERE DocumentType IN (" & typeList & ")"

        Return Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync(
            "VelratoWorkspace.ReceiptDocumentTypeNames." & typeList,
            sql, 30, cancellationToken)
    End Function

    ''' <summary>
    ''' Builds the whole dashboard snapshot. An unsupported context returns an empty snapshot. Both
    ''' account analyses receive the common filter combined with the approved predicate, so waiting
    ''' receipts appear only in the metrics and the Status trend.
    ''' </summary>
    Public Shared Async Function LoadAnalyticsAsync(context As SilaWorkspaceDashboardContext, Optional cancellationToken As CancellationToken = Nothing) As Task(Of VelratoWorkspaceDashboardSnapshot)
        Dim snapshot As New VelratoWorkspaceDashboardSnapshot()
        If Not IsSupportedType(context) Then Return snapshot

        Dim commonFilter As String = BuildCommonFilter(context, "e", "s")
        Dim approvedPredicate As String = ReceiptApprovedPredicate
        ' Without amount rights the trend measures document counts instead of sums, still cast to
        ' decimal as MetricValue.
        Dim trendValue As String = If(context.CanViewAmounts, "SUM(ISNULL(e.EsalAlQema,0))", "COUNT(1)")
        Dim metricsSql As String = BuildReceiptMetricsQuery(context, commonFilter)
        Dim trendSql As String = BuildTrendSql(context, commonFilter, approvedPredicate, trendValue)
        Dim primarySql As String = BuildAccountAnalysisSql(context, commonFilter & " AND " & approvedPredicate, True)
        Dim secondarySql As String = BuildAccountAnalysisSql(context, commonFilter & " AND " & approvedPredicate, False)
        ' The four sections run concurrently, each with its own parameter list and its own error
        ' message. Results come back in argument order, which the indexes below rely on.
        Dim sectionResults = Await Task.WhenAll(
            SilaWorkspaceSectionDataLoader.LoadAsync("Receipts.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات الإيصالات.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync("Receipts.Trend", trendSql, QueryParameters(context), "تعذر تحميل الرسم البياني للإيصالات.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync("Receipts.PrimaryAnalysis", primarySql, QueryParameters(context), "تعذر تحميل تحليل الحسابات.", cancellationToken),
            SilaWorkspaceSectionDataLoader.LoadAsync("Receipts.SecondaryAnalysis", secondarySql, QueryParameters(context), "تعذر تحميل تحليل الخزائن والبنوك.", cancellationToken))
        ' Cancellation is checked again after all loads finish, so a request cancelled late does
        ' not fill the snapshot.
        cancellationToken.ThrowIfCancellationRequested()

        Dim metricsResult = sectionResults(0)
        Dim trendResult = sectionResults(1)
        Dim primaryResult = sectionResults(2)
        Dim secondaryResult = sectionResults(3)
        ' A failed section records its message without stopping the others, so the rest of the
        ' dashboard can still show.
        snapshot.MetricsErrorMessage = metricsResult.ErrorMessage
        snapshot.TrendErrorMessage = trendResult.ErrorMessage
        snapshot.PrimaryAnalysisErrorMessage = primaryResult.ErrorMessage
        snapshot.SecondaryAnalysisErrorMessage = secondaryResult.ErrorMessage
        Dim metricsTable As DataTable = metricsResult.Rows
        ' An empty metrics table passes Nothing, and AddReceiptMetrics then reports zero for all
        ' six values.
        AddReceiptMetrics(snapshot, context, If(metricsTable.Rows.Count = 0, Nothing, metricsTable.Rows(0)))
        snapshot.Trend = trendResult.Rows
        snapshot.TrendArgumentMember = "TrendArgument"
        snapshot.TrendDrilldownKey = GetTrendDrilldownKey(context.InvoiceAnalysisDimension)
        snapshot.TrendTitle = GetTrendTitle(context)
        snapshot.TrendBinding = New VelratoWorkspaceChartBindingDefinition() With {
            .ArgumentMember = snapshot.TrendArgumentMember,
            .ValueMember = "MetricValue",
            .ChartKind = ReceiptTrendChartKind(context.InvoiceAnalysisDimension),
            .DrilldownKey = snapshot.TrendDrilldownKey,
            .ArgumentCaption = ReceiptTrendArgumentCaption(context),
            .ValueCaption = If(context.CanViewAmounts, ReceiptTrendValueCaption(context), "عدد الإيصالات"),
            .ArgumentFormatString = "{A}",
            .ValueFormatString = If(context.CanViewAmounts, "{V:N2}", "{V:N0}"),
            .Availability = VelratoWorkspaceMetricAvailability.Available
        }
        ' For the source/destination perspective the two result sets fill Sources and
        ' Destinations; otherwise they fill Counterparties and CashAccounts. In both cases
        ' TopAccounts refers to the primary table.
        If GetReceiptPerspective(context) = VelratoWorkspaceReceiptAccountPerspective.CreditSourceDebitDestination Then
            snapshot.Sources = primaryResult.Rows
            snapshot.Destinations = secondaryResult.Rows
            snapshot.TopAccounts = snapshot.Sources
            snapshot.PrimaryAnalysisTitle = "مصادر التسوية الدائنة"
            snapshot.SecondaryAnalysisTitle = "وجهات التسوية المدينة"
        Else
            snapshot.Counterparties = primaryResult.Rows
            snapshot.CashAccounts = secondaryResult.Rows
            snapshot.TopAccounts = snapshot.Counterparties
            ' The flag is True only for CreditCounterparty and selects the title pair;
            ' DebitCounterparty and any other perspective get the second pair.
            Dim counterpartyIsDebit As Boolean =
                GetReceiptPerspective(context) = VelratoWorkspaceReceiptAccountPerspective.CreditCounterparty
            snapshot.PrimaryAnalysisTitle =
                If(counterpartyIsDebit, "الحسابات الدائنة المحصلة", "الحسابات المدينة المدفوعة")
            snapshot.SecondaryAnalysisTitle =
                If(counterpartyIsDebit, "توزيع التحصيل على الخزائن والبنوك", "مصادر الدفع من الخزائن والبنوك")
        End If
        snapshot.TrendUsesAmount = context.CanViewAmounts
        ' Analytics always describes the grid without the project column; only
        ' LoadMovementPageAsync checks the project setting.
        snapshot.MovementColumns = BuildMovementColumns(context, False)
        Return snapshot
    End Function

    ''' <summary>
    ''' The page index and size are clamped to at least 1, and a null context gets defaults before
    ''' the supported check returns the empty page. The common filter for the page also includes
    ''' search and drilldown clauses, so the total count and the rows follow the same filter.
    ''' </summary>
    Public Shared Async Function LoadMovementPageAsync(context As SilaWorkspaceDashboardContext, Optional cancellationToken As CancellationToken = Nothing) As Task(Of VelratoWorkspaceMovementPage)
        Dim page As New VelratoWorkspaceMovementPage() With {
            .PageIndex = Math.Max(1, If(context Is Nothing, 1, context.PageIndex)),
            .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))
        }
        If Not IsSupportedType(context) Then Return page

        Dim commonFilter As String = BuildCommonFilter(context, "e", "s") & BuildMovementSearchFilter(context.SearchText) & BuildDrilldownFilter(context, "e")
        Dim amountColumn As String = If(context.CanViewAmounts, ",CAST(ISNULL(e.EsalAlQema,0) AS decimal(38,3)) AS Amount", String.Empty)
        Dim amountProjection As String = If(context.CanViewAmounts, ",Amount", String.Empty)
        ' Row numbers are 1-based and inclusive: page 3 with size 100 covers rows 201 to 300.
        Dim startRowNo As Integer = (page.PageIndex - 1) * page.PageSize + 1
        Dim endRowNo As Integer = startRowNo + page.PageSize - 1
        ' The constant ends with WHERE, and commonFilter starts with a space, so they join into
        ' valid SQL.
        Const fromWhere As String = " FROM TblEsal e JOIN TblSheet s ON s.SheetID=e.DocumentType LEFT JOIN TblTree tma ON tma.TreeID=e.TreeID_ma LEFT JOIN TblTree tda ON tda.TreeID=e.TreeID_da WHERE"
        Dim projectEnabled As Boolean = Await VelratoProjectSettings.IsEnabledCachedAsync(cancellationToken)
        ' The project name is read by a correlated subquery and becomes an empty string when there
        ' is no match. The same flag decides the projection and the grid column, so they cannot
        ' disagree.
        Dim projectSelect As String = If(projectEnabled,
            " ISNULL((SELECT pr.ProjectName FROM TblProject pr WHERE pr.ProjectID=e.ProjectID),N'') AS ProjectName,",
            String.Empty)
        Dim projectProjection As String = If(projectEnabled, ",ProjectName", String.Empty)
        Dim countSql As String =
            "SELECT COUNT(1) AS TotalRows" & fromWhere & commonFilter
        ' The leading semicolon ends any statement before it, which T-SQL requires before WITH.
        ' ROW_NUMBER orders newest first with EsalID as the tie-breaker, so page boundaries stay
        ' the same between requests.
        Dim rowsSql As String =
            ";WITH WorkspaceMovement AS (" &
            " SELECT e.EsalID AS RecordID,e.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType," &
            " e.DocumentNo,e.DocumentDate,s.SheetName," &
            " " & GetMovementPrimaryAccountExpression(context) & " AS PrimaryAccountName," &
            GetMovementSecondaryAccountExpression(context) & " AS SecondaryAccountName" &
            amountColumn & "," & projectSelect & " CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN N'معلق' ELSE N'معتمد' END AS DocumentStatus," &
            " ROW_NUMBER() OVER(ORDER BY e.DocumentDate DESC,e.EsalID DESC) AS RowNo" & fromWhere & commonFilter &
            ") SELECT RecordID,SheetID,BaseDocumentType,DocumentNo,DocumentDate,SheetName," &
            " PrimaryAccountName,SecondaryAccountName" & amountProjection & projectProjection & ",DocumentStatus FROM WorkspaceMovement WHERE RowNo BETWEEN " & startRowNo.ToString(Globalization.CultureInfo.InvariantCulture) & " AND " & endRowNo.ToString(Globalization.CultureInfo.InvariantCulture) & " ORDER BY RowNo"

        ' The count and page queries run in one call with one parameter list; the first result
        ' table holds TotalRows and the second holds the page rows.
        Dim ds As DataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync({countSql, rowsSql}, QueryParameters(context), 45, cancellationToken)
        ' A missing count table or row reads as 0 through ReadDecimal.
        page.TotalRows = Convert.ToInt32(ReadDecimal(If(GetTable(ds, 0).Rows.Count = 0, Nothing, GetTable(ds, 0).Rows(0)), "TotalRows"))
        page.Rows = GetTable(ds, 1)
        page.Columns = BuildMovementColumns(context, projectEnabled)
        Return page
    End Function
End Class
