' Provides the shared helpers that concrete dashboard providers use to build SQL fragments, query
' parameters, paging bounds and snapshot contents for `LoadAsync`. The date, search, drill-down
' and receipt-access fragments are appended to a provider's own WHERE clause. The date, search and
' drill-down fragments name parameters that only `QueryParameters` creates, so any command built
' from them must be run with that parameter array. `ExecuteMovementPageAsync` runs a count query
' and a page query in one call. It reads the total from the first result table and the rows from
' the second. The remaining helpers fill the returned snapshot, and sensitive columns depend on
' the current user's amount-viewing permission.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports DevExpress.Data

''' <summary>
''' Base contract for workspace dashboard data providers.
''' </summary>
Public MustInherit Class VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspaceModuleDashboardProvider

    Public MustOverride ReadOnly Property ProviderKey As String Implements ISilaWorkspaceModuleDashboardProvider.ProviderKey

    Public MustOverride Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As Threading.CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot) Implements ISilaWorkspaceModuleDashboardProvider.LoadAsync

    ''' <summary>
    ''' By default this uses the same permission check as `CanShowSensitiveValues`, so the provider
    ''' flag and the availability of sensitive detail columns agree unless a subclass overrides this
    ''' property.
    ''' </summary>
    Public Overridable ReadOnly Property CanViewAmounts As Boolean Implements ISilaWorkspaceModuleDashboardProvider.CanViewAmounts
        Get
            Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        End Get
    End Property

    ''' <summary>
    ''' The context is not read here. The range is half-open: the lower bound is inclusive and the
    ''' upper bound is exclusive. `QueryParameters` sets the exclusive bound to `ToDate` plus one
    ''' day, so rows at any time on `ToDate` still match. The column name is inserted verbatim.
    ''' </summary>
    Protected Shared Function DateFilter(columnName As String, context As VelratoWorkspaceModuleDashboardContext) As String
        Return " AND " & columnName & ">=@WorkspaceFromDate AND " & columnName & "<@WorkspaceToDateExclusive"
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, for example it's
    ''' becomes it''s. A Nothing value yields an empty string.
    ''' </summary>
    Protected Shared Function SqlText(value As String) As String
        Return If(value, String.Empty).Replace("'", "''")
    End Function

    Protected Shared Function SearchFilter(context As VelratoWorkspaceModuleDashboardContext, ParamArray expressions As String()) As String
        Dim searchText As String = If(context Is Nothing, String.Empty, If(context.SearchText, String.Empty).Trim())
        If searchText.Length = 0 OrElse expressions Is Nothing OrElse expressions.Length = 0 Then
            Return String.Empty
        End If

        ' Blank expressions are dropped so no empty CONVERT() is emitted. If every expression is
        ' blank, no filter is produced rather than ` AND ()`.
        Dim searchableExpressions As String() = expressions.
            Where(Function(expression) Not String.IsNullOrWhiteSpace(expression)).
            ToArray()
        If searchableExpressions.Length = 0 Then
            Return String.Empty
        End If

        Return " AND (" & String.Join(" OR ", searchableExpressions.Select(Function(expression) "ISNULL(CONVERT(nvarchar(max)," & expression & "),N'') LIKE @WorkspaceSearch")) & ")"
    End Function

    Protected Shared Function DrilldownDateFilter(columnName As String, context As VelratoWorkspaceModuleDashboardContext) As String
        ' The filter applies only for the `DocumentDate` drill-down key, compared
        ' case-insensitively, and only when the value parses with the invariant culture. The
        ' parsed date is used just as a guard; the actual one-day window comes from the parameters
        ' that `QueryParameters` derives from the same value.
        If context Is Nothing OrElse Not String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then Return String.Empty
        Dim selectedDate As Date
        If Not Date.TryParse(context.DrilldownValue, CultureInfo.InvariantCulture, DateTimeStyles.None, selectedDate) Then
            Return String.Empty
        End If
        Return " AND " & columnName & ">=@WorkspaceDrilldownFrom AND " & columnName & "<@WorkspaceDrilldownTo"
    End Function

    ''' <summary>
    ''' Always returns all six parameters, whichever fragments the SQL uses. A null context gives
    ''' the current month's first day through today and an empty search of "%%".
    ''' </summary>
    Protected Shared Function QueryParameters(context As VelratoWorkspaceModuleDashboardContext) As SqlParameter()
        Dim searchText As String = If(context Is Nothing, String.Empty, If(context.SearchText, String.Empty).Trim())
        Dim fromDate As Date = If(context Is Nothing, New Date(Today.Year, Today.Month, 1), context.FromDate.Date)
        Dim toDate As Date = If(context Is Nothing, Today, context.ToDate.Date)
        ' A reversed range is collapsed to one day. For example, from day 10 to day 5 becomes day
        ' 10 only, and the exclusive bound becomes day 11.
        If toDate < fromDate Then toDate = fromDate
        Dim drilldownValue As String = If(context Is Nothing, String.Empty, If(context.DrilldownValue, String.Empty).Trim())
        ' The drill-down value is parsed here regardless of `DrilldownKey`. When it does not
        ' parse, the drill-down window defaults to `fromDate` through the following day.
        Dim drilldownFrom As Date = fromDate
        Dim parsedDrilldown As Date
        If Date.TryParse(drilldownValue, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDrilldown) Then
            drilldownFrom = parsedDrilldown
        End If

        Return {
            New SqlParameter("@WorkspaceFromDate", SqlDbType.Date) With {.Value = fromDate},
            New SqlParameter("@WorkspaceToDateExclusive", SqlDbType.Date) With {.Value = toDate.AddDays(1)},
            New SqlParameter("@WorkspaceSearch", SqlDbType.NVarChar, 4000) With {.Value = "%" & searchText & "%"},
            New SqlParameter("@WorkspaceDrilldownValue", SqlDbType.NVarChar, 4000) With {.Value = drilldownValue},
            New SqlParameter("@WorkspaceDrilldownFrom", SqlDbType.Date) With {.Value = drilldownFrom.Date},
            New SqlParameter("@WorkspaceDrilldownTo", SqlDbType.Date) With {.Value = drilldownFrom.Date.AddDays(1)}
        }
    End Function

    ''' <summary>
    ''' Builds up to three access conditions, each prefixed with the alias plus a dot when one is
    ''' given. It returns an empty string when none apply. All numbers are formatted with the
    ''' invariant culture.
    ''' </summary>
    Protected Shared Function ReceiptAccessFilter(aliasName As String) As String
        Dim prefix As String = If(aliasName, String.Empty).Trim()
        If prefix.Length > 0 Then prefix &= "."
        Dim filter As New StringBuilder()
        Dim userNumber As Long = CLng(OBJ.ToDec(User, Nothing))
        If userNumber <> 0 Then
            ' For a non-zero user number, `DocumentType` is limited to the sheets linked to that
            ' user's group.
            filter.Append(" AND ").Append(prefix).Append("DocumentType IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=")
            filter.Append(userNumber.ToString(CultureInfo.InvariantCulture)).Append("))")
        End If
        ' ShowAllDocument=1 means the user can view all documents.
        If ReadUserValue("ShowAllDocument", 1D) = 0D Then
            filter.Append(" AND ").Append(prefix).Append("SaveUser=").Append(userNumber.ToString(CultureInfo.InvariantCulture))
        End If
        ' A positive cost-tree ID requires both `TreeCostID_ma` and `TreeCostID_da` to equal it,
        ' with NULL counted as 0. When the column is missing, the fallback of 0 adds no condition.
        Dim treeCostID As Long = CLng(ReadUserValue("TreeCostID", 0D))
        If treeCostID > 0 Then
            filter.Append(" AND ISNULL(").Append(prefix).Append("TreeCostID_ma,0)=").Append(treeCostID.ToString(CultureInfo.InvariantCulture))
            filter.Append(" AND ISNULL(").Append(prefix).Append("TreeCostID_da,0)=").Append(treeCostID.ToString(CultureInfo.InvariantCulture))
        End If
        Return filter.ToString()
    End Function

    ''' <summary>
    ''' Returns the fallback when the user row, its table or the column is missing, when the value
    ''' is DBNull, or when conversion throws.
    ''' </summary>
    Protected Shared Function ReadUserValue(columnName As String, fallbackValue As Decimal) As Decimal
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(columnName) OrElse IsDBNull(UserDr(columnName)) Then
                Return fallbackValue
            End If
            Return CDec(OBJ.ToDec(UserDr(columnName), Nothing))
        Catch
            Return fallbackValue
        End Try
    End Function

    ''' <summary>
    ''' An out-of-range index or a missing data set yields a new empty table, so callers can read
    ''' `Rows` without null checks.
    ''' </summary>
    Protected Shared Function TableAt(dataSet As DataSet, index As Integer) As DataTable
        If dataSet Is Nothing OrElse index < 0 OrElse index >= dataSet.Tables.Count Then
            Return New DataTable()
        End If
        Return dataSet.Tables(index)
    End Function

    ''' <summary>
    ''' Computes the 1-based first row number of the requested page. Page index and size are each
    ''' clamped to at least 1, and a null context gives page 1 of 100. For example, page 3 of size
    ''' 50 starts at 101.
    ''' </summary>
    Protected Shared Function PageStart(context As VelratoWorkspaceModuleDashboardContext) As Integer
        Dim pageIndex As Integer = Math.Max(1, If(context Is Nothing, 1, context.PageIndex))
        Dim pageSize As Integer = Math.Max(1, If(context Is Nothing, 100, context.PageSize))
        Return ((pageIndex - 1) * pageSize) + 1
    End Function

    Protected Shared Function PageEnd(context As VelratoWorkspaceModuleDashboardContext) As Integer
        ' Inclusive last row number of the page, so page 3 of size 50 ends at 150. It uses the
        ' same size clamping as `PageStart`.
        Return PageStart(context) + Math.Max(1, If(context Is Nothing, 100, context.PageSize)) - 1
    End Function

    ''' <summary>
    ''' A missing row, missing column or DBNull all give 0. Other values are converted with the
    ''' invariant culture.
    ''' </summary>
    Protected Shared Function Number(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0D
        End If
        Return Convert.ToDecimal(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The snapshot is not null-checked here and must already hold a `Metrics` list. The unit is
    ''' derived from the kind. Nothing for the display value, scope, source or grain becomes empty,
    ''' while the key and drill-down values pass through unchanged.
    ''' </summary>
    Protected Shared Sub AddMetric(snapshot As SilaWorkspaceModuleDashboardSnapshot, caption As String, value As Decimal, kind As VelratoWorkspaceMetricKind, Optional key As String = "", Optional sensitive As Boolean = False, Optional availability As VelratoWorkspaceMetricAvailability = VelratoWorkspaceMetricAvailability.Available, Optional drilldownKey As String = "", Optional drilldownValue As String = "", Optional scope As String = "CurrentPeriod", Optional sourceExpression As String = "", Optional grain As String = "", Optional displayValue As String = "")
        snapshot.Metrics.Add(New VelratoWorkspaceMetric With {
            .Key = key,
            .Caption = caption,
            .Value = value,
            .DisplayValue = If(displayValue, String.Empty),
            .Kind = kind,
            .Sensitive = sensitive,
            .Availability = availability,
            .DrilldownKey = drilldownKey,
            .DrilldownValue = drilldownValue,
            .Scope = If(scope, String.Empty),
            .Unit = MetricUnit(kind),
            .SourceExpression = If(sourceExpression, String.Empty),
            .Grain = If(grain, String.Empty)
        })
    End Sub

    ''' <summary>
    ''' The caption copies the field name. A column is marked `RequiresPermission` only when it is
    ''' sensitive and the current user cannot view amounts. The summary kind is forced to `None`
    ''' unless `allowSummary` is set.
    ''' </summary>
    Protected Shared Function DetailColumn(fieldName As String, sourceExpression As String, displayOrder As Integer, Optional formatString As String = "", Optional sensitive As Boolean = False, Optional visible As Boolean = True, Optional allowSummary As Boolean = False, Optional summaryKind As SummaryItemType = SummaryItemType.None, Optional unit As String = "") As SilaWorkspaceGridColumnDefinition
        Return New SilaWorkspaceGridColumnDefinition With {
            .FieldName = fieldName,
            .Caption = fieldName,
            .SourceExpression = sourceExpression,
            .DisplayOrder = displayOrder,
            .FormatString = formatString,
            .Sensitive = sensitive,
            .Visible = visible,
            .Availability = If(sensitive AndAlso Not CanShowSensitiveValues(), VelratoWorkspaceMetricAvailability.RequiresPermission, VelratoWorkspaceMetricAvailability.Available),
            .AllowSummary = allowSummary,
            .SummaryKind = If(allowSummary, summaryKind, SummaryItemType.None),
            .Unit = unit
        }
    End Function

    ''' <summary>
    ''' Replaces any existing columns instead of appending. A null array leaves the list empty, and
    ''' null entries are skipped.
    ''' </summary>
    Protected Shared Sub SetDetailColumns(snapshot As SilaWorkspaceModuleDashboardSnapshot, ParamArray columns As SilaWorkspaceGridColumnDefinition())
        If snapshot Is Nothing Then Return
        snapshot.DetailColumns.Clear()
        If columns Is Nothing Then Return
        snapshot.DetailColumns.AddRange(columns.Where(Function(column) column IsNot Nothing))
    End Sub

    ''' <summary>
    ''' Any kind other than `Amount`, `Quantity` or `Percentage` is reported as `Count`.
    ''' </summary>
    Private Shared Function MetricUnit(kind As VelratoWorkspaceMetricKind) As String
        Select Case kind
            Case VelratoWorkspaceMetricKind.Amount
                Return "SystemCurrency"
            Case VelratoWorkspaceMetricKind.Quantity
                Return "Quantity"
            Case VelratoWorkspaceMetricKind.Percentage
                Return "Percent"
            Case Else
                Return "Count"
        End Select
    End Function

    Private Shared Function CanShowSensitiveValues() As Boolean
        Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
    End Function

    Protected Shared Sub AddAlert(snapshot As SilaWorkspaceModuleDashboardSnapshot, title As String, alertText As String, categoryName As String)
        ' Alerts with a blank title are ignored. The table and each missing column are created on
        ' demand, so a table supplied without these columns still accepts the row. All values are
        ' trimmed.
        If snapshot Is Nothing OrElse String.IsNullOrWhiteSpace(title) Then Return
        If snapshot.Alerts Is Nothing Then snapshot.Alerts = New DataTable("WorkspaceAlerts")
        If Not snapshot.Alerts.Columns.Contains("Title") Then snapshot.Alerts.Columns.Add("Title", GetType(String))
        If Not snapshot.Alerts.Columns.Contains("AlertText") Then snapshot.Alerts.Columns.Add("AlertText", GetType(String))
        If Not snapshot.Alerts.Columns.Contains("CategoryName") Then snapshot.Alerts.Columns.Add("CategoryName", GetType(String))
        snapshot.Alerts.Rows.Add(title.Trim(), If(alertText, String.Empty).Trim(), If(categoryName, String.Empty).Trim())
    End Sub

    Protected Shared Async Function ExecuteMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, countSql As String, pageSql As String, cancellationToken As Threading.CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        ' The page index and size use the same clamping and defaults as `PageStart`, so the page
        ' metadata matches the row bounds the SQL was built with.
        Dim page As New VelratoWorkspaceMovementPage With {
            .PageIndex = Math.Max(1, If(context Is Nothing, 1, context.PageIndex)),
            .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))
        }
        ' The count query must come first and the page query second, because the results are read
        ' by table position. 45 is passed as the loader's timeout argument.
        Dim data As DataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync({countSql, pageSql}, QueryParameters(context), 45, cancellationToken)
        Dim summary As DataTable = TableAt(data, 0)
        ' The total is read from the `TotalRows` column of the first row of the first table. It
        ' falls back to 0 when that table is empty or lacks the column.
        page.TotalRows = Convert.ToInt32(Number(If(summary.Rows.Count = 0, Nothing, summary.Rows(0)), "TotalRows"))
        page.Rows = TableAt(data, 1)
        Return page
    End Function
End Class
