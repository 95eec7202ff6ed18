' Builds a dashboard of hotel room status from a room table and a booking table, both as a summary
' snapshot and as a paged room list. Both methods build the same two common table expressions:
' CurrentRooms reduces each room's active bookings to one status code and an overdue flag, and
' RoomState joins that onto every live room item. LoadAsync runs a metrics query and a chart query
' in parallel and fills the snapshot's metrics, alert, chart binding and detail columns.
' LoadMovementPageAsync applies the search and drill-down filters and hands a count query and a
' row-numbered page query to the base class.
Imports System.Threading

''' <summary>
''' Supplies room data to the workspace dashboard, with search, paging and drill-down turned on but
''' no date range.
''' </summary>
Public NotInheritable Class VelratoRoomsWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    ''' <summary>
    ''' The same key appears as the prefix of the section names passed to the data loader, such as
    ''' "Rooms.Metrics".
    ''' </summary>
    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "Rooms"
        End Get
    End Property

    Public Overrides Async Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' A booking counts as active when it is not deleted or waiting, today is on or after
        ' check-in, and it has no real check-out or one dated today or later. The FatoraID=HajezID
        ' and DocumentType=HajezDocumentType test keeps only rows whose id and type equal their
        ' own Hajez id and type. When a room has several active bookings, MAX keeps the highest
        ' status code, so bookings with 0 and 1 give 1. IsOverdue is 1 if any of them passed its
        ' planned check-out without a real check-out.
        Const currentState = "SELECT f.RoomID,MAX(ISNULL(f.RoomStatus,0)) AS RoomStatus, " &
            "MAX(CASE WHEN f.CheckOutDate<CAST(GETDATE() AS date) AND f.RealCheckOutDate IS NULL THEN 1 ELSE 0 END) AS IsOverdue " &
            "FROM TblFatora f WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 " &
            "AND CAST(GETDATE() AS date)>=f.CheckInDate AND (f.RealCheckOutDate IS NULL OR f.RealCheckOutDate>=CAST(GETDATE() AS date)) " &
            "AND f.FatoraID=f.HajezID AND f.DocumentType=f.HajezDocumentType " &
            "GROUP BY f.RoomID"
        ' The LEFT JOIN keeps rooms that have no active booking and gives them status -1, the code
        ' the status labels treat as available. Only rows flagged IsRoom and not deleted are
        ' rooms.
        Const roomState = "SELECT i.ItemID,i.ItemNo,i.ItemName,i.RoomFloor,i.RoomType, " &
            "CASE WHEN c.RoomID IS NULL THEN -1 ELSE c.RoomStatus END AS CurrentStatus,ISNULL(c.IsOverdue,0) AS IsOverdue " &
            "FROM TblItem i LEFT JOIN CurrentRooms c ON c.RoomID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.IsRoom,0)=1"
        ' The leading semicolon ends any earlier statement, which T-SQL requires before WITH. The
        ' paged query in LoadMovementPageAsync adds a third CTE after this clause.
        Dim withClause As String = ";WITH CurrentRooms AS ( " & currentState & "), RoomState AS (" & roomState & ") "

        ' Codes 2 and 3 are counted together as service rooms. Occupancy leaves out status 4: with
        ' 20 rooms, 2 of them status 4 and 9 occupied, the rate is 100.0*9/18 = 50.00. It is 0
        ' when every room is status 4, which avoids dividing by zero.
        Dim metricsSql = withClause & "SELECT COUNT(1) AS TotalRooms, " &
            "SUM(CASE WHEN CurrentStatus=-1 THEN 1 ELSE 0 END) AS AvailableRooms, SUM(CASE WHEN CurrentStatus=0 THEN 1 ELSE 0 END) AS PreliminaryRooms, " &
            "SUM(CASE WHEN CurrentStatus=1 THEN 1 ELSE 0 END) AS OccupiedRooms, SUM(CASE WHEN CurrentStatus IN (2,3) THEN 1 ELSE 0 END) AS ServiceRooms, " &
            "SUM(CASE WHEN CurrentStatus=4 THEN 1 ELSE 0 END) AS OutOfServiceRooms, SUM(IsOverdue) AS OverdueRooms, " &
            "CAST(CASE WHEN SUM(CASE WHEN CurrentStatus<>4 THEN 1 ELSE 0 END)=0 THEN 0 ELSE 100.0*SUM(CASE WHEN CurrentStatus=1 THEN 1 ELSE 0 END)/SUM(CASE WHEN CurrentStatus<>4 THEN 1 ELSE 0 END) END AS decimal(9,2)) AS OccupancyRate " &
            "FROM RoomState"
        ' Turns each status code into its display label, with a fallback label for any code from
        ' -1 to 4 that is not listed. The chart drill-down dictionary below maps these same labels
        ' back to codes.
        Const statusExpression = "CASE CurrentStatus WHEN -1 THEN N'متاحة' WHEN 0 THEN N'حجز مبدئي' WHEN 1 THEN N'مشغولة' " &
            "WHEN 2 THEN N'قيد التنظيف' WHEN 3 THEN N'تحت الصيانة' WHEN 4 THEN N'خارج الخدمة' ELSE N'غير محددة' END"
        ' There is one chart slice per distinct status code, largest count first.
        Dim chartSql = withClause & "SELECT " & statusExpression & " AS Argument,COUNT(1) AS MetricValue FROM RoomState GROUP BY CurrentStatus ORDER BY MetricValue DESC"

        Dim filter = SearchFilter(context, "ItemNo", "ItemName", "RoomFloor")

        Dim drilldownFilter As String = String.Empty
        ' A RoomState drill-down takes a keyword, compared trimmed and case-insensitively; an
        ' unknown keyword adds no filter. OVERDUE filters on the overdue flag rather than on
        ' status, so it can match rooms in any status.
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "RoomState", StringComparison.OrdinalIgnoreCase) Then
            Select Case (If(context.DrilldownValue, String.Empty)).Trim().ToUpperInvariant()
                Case "AVAILABLE" : drilldownFilter = " AND CurrentStatus=-1"
                Case "PRELIMINARY" : drilldownFilter = " AND CurrentStatus=0"
                Case "OCCUPIED" : drilldownFilter = " AND CurrentStatus=1"
                Case "SERVICE" : drilldownFilter = " AND CurrentStatus IN (2,3)"
                Case "OUTOFSERVICE" : drilldownFilter = " AND CurrentStatus=4"
                Case "OVERDUE" : drilldownFilter = " AND IsOverdue=1"
            End Select
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "ChartArgument", StringComparison.OrdinalIgnoreCase) Then
            ' A ChartArgument drill-down gets the label of a clicked slice, which this maps back
            ' to its status code. The value is not trimmed and is compared with the current
            ' culture ignoring case. The fallback label is not a key, so clicking it adds no
            ' filter.
            Dim statusCodes = New Dictionary(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase) From {
                {"متاحة", -1},
                {"حجز مبدئي", 0},
                {"مشغولة", 1},
                {"قيد التنظيف", 2},
                {"تحت الصيانة", 3},
                {"خارج الخدمة", 4}
            }
            Dim statusCode As Integer
            If statusCodes.TryGetValue(If(context.DrilldownValue, String.Empty), statusCode) Then
                drilldownFilter = " AND CurrentStatus=" & statusCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
        End If

        Dim gridSql = withClause &
                      "SELECT TOP(100) ItemNo AS [رقم الغرفة],ItemName AS [اسم الغرفة],ISNULL(RoomFloor,N'') AS [الطابق]," &
                      statusExpression & " AS [الحالة],CASE WHEN IsOverdue=1 THEN N'متجاوزة' ELSE N'' END AS [تجاوز الخروج] " &
                      "FROM RoomState WHERE 1=1" & drilldownFilter & filter & " ORDER BY ItemID"
        ' Both queries start before either is awaited, so they run at the same time. Each gets its
        ' own error text, and each result's ErrorMessage goes into its own field in the snapshot.
        Dim metricsTask = SilaWorkspaceSectionDataLoader.LoadAsync("Rooms.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات الغرف.", cancellationToken)
        Dim chartTask = SilaWorkspaceSectionDataLoader.LoadAsync("Rooms.Chart", chartSql, QueryParameters(context), "تعذر تحميل تحليل حالة الغرف.", cancellationToken)
        ' Task.WhenAll returns results in argument order, so index 0 holds the metrics and index 1
        ' the chart.
        Dim results = Await Task.WhenAll(metricsTask, chartTask)

        Dim metrics = results(0)
        Dim chart = results(1)
        Dim table = metrics.Rows
        ' The metrics query returns one aggregate row; row is Nothing only if the table comes back
        ' empty, and it is passed as it is to Number.
        Dim row = If(table.Rows.Count = 0, Nothing, table.Rows(0))
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = Drawing.Color.FromArgb(35, 151, 132),
            .ChartRows = chart.Rows,
            .MetricsErrorMessage = metrics.ErrorMessage,
            .ChartErrorMessage = chart.ErrorMessage,
            .DetailRows = New DataTable(),
            .ChartTitle = "حالة الغرف الآن",
            .ChartBinding = New SilaWorkspaceChartBindingDefinition With {
                .ArgumentMember = "Argument",
                .ValueMember = "MetricValue",
                .ArgumentCaption = "حالة الغرفة",
                .ValueCaption = "عدد الغرف",
                .ArgumentFormatString = "{A}",
                .ValueFormatString = "{V:N0}"
            },
            .DetailTitle = "الغرف وحالتها الحالية",
            .ChartKind = VelratoWorkspaceModuleChartKind.Pie,
            .EmptyMessage = "لا توجد غرف معرفة في النظام.",
            .Capabilities = New SilaWorkspaceDashboardCapabilities With {
                .SupportsDateRange = False,
                .SupportsSearch = True,
                .SupportsPaging = True,
                .SupportsDrilldown = True
            }
        }

        ' The captions match the column aliases of the paged query. RecordID is that query's
        ' ItemID alias.
        SetDetailColumns(snapshot,
            DetailColumn("RecordID", "TblItem.ItemID", -1, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("رقم الغرفة", "TblItem.ItemNo", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("اسم الغرفة", "TblItem.ItemName", 1, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الطابق", "TblItem.RoomFloor", 2, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الحالة", "حالة آخر حجز فعال للغرفة", 3, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("تجاوز الخروج", "TblFatora.ToDate مقارنة بتاريخ اليوم", 4, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""))

        AddMetric(snapshot, "المتاحة", Number(row, "AvailableRooms"), VelratoWorkspaceMetricKind.Count, "AvailableRooms", False, VelratoWorkspaceMetricAvailability.Available, "RoomState", "Available", "CurrentState", "COUNT(room items) with no active occupancy", "Room", "")
        AddMetric(snapshot, "الحجز المبدئي", Number(row, "PreliminaryRooms"), VelratoWorkspaceMetricKind.Count, "PreliminaryRooms", False, VelratoWorkspaceMetricAvailability.Available, "RoomState", "Preliminary", "CurrentState", "COUNT(rooms) whose current booking is preliminary", "Room", "")
        AddMetric(snapshot, "المشغولة", Number(row, "OccupiedRooms"), VelratoWorkspaceMetricKind.Count, "OccupiedRooms", False, VelratoWorkspaceMetricAvailability.Available, "RoomState", "Occupied", "CurrentState", "COUNT(rooms) whose current booking is occupied", "Room", "")
        ' Reads the rate already computed in SQL, so the percentage excludes rooms with status 4.
        AddMetric(snapshot, "نسبة الإشغال", Number(row, "OccupancyRate"), VelratoWorkspaceMetricKind.Percentage, "OccupancyRate", False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "OccupiedRooms / TotalOperationalRooms * 100", "Room", "")
        ' Service and out-of-service rooms are shown as one figure: 3 cleaning or maintenance
        ' rooms plus 2 out of service gives 5.
        AddMetric(snapshot, "تنظيف/صيانة/خارج الخدمة", Number(row, "ServiceRooms") + Number(row, "OutOfServiceRooms"), VelratoWorkspaceMetricKind.Count, "UnavailableRooms", False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(rooms) in service or out-of-service states", "Room", "")
        AddMetric(snapshot, "تجاوز الخروج", Number(row, "OverdueRooms"), VelratoWorkspaceMetricKind.Count, "OverdueRooms", False, VelratoWorkspaceMetricAvailability.Available, "RoomState", "Overdue", "CurrentState", "COUNT(active occupied rooms where ToDate < current date)", "Room", "")
        ' An alert is added only when at least one room is overdue, and the count is formatted
        ' with the current culture.
        If Number(row, "OverdueRooms") > 0D Then AddAlert(snapshot, "غرف تجاوزت موعد الخروج", Number(row, "OverdueRooms").ToString("N0", Globalization.CultureInfo.CurrentCulture) & " غرفة تحتاج متابعة حالة الإقامة.", "الغرف")
        Return snapshot
    End Function

    ''' <summary>
    ''' Repeats the CTEs, status labels and drill-down mapping of LoadAsync, so a change to any of
    ''' them must be made in both methods to keep the page consistent with the chart and metrics.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        Const currentState = "SELECT f.RoomID,MAX(ISNULL(f.RoomStatus,0)) AS RoomStatus, " &
            "MAX(CASE WHEN f.CheckOutDate<CAST(GETDATE() AS date) AND f.RealCheckOutDate IS NULL THEN 1 ELSE 0 END) AS IsOverdue " &
            "FROM TblFatora f WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 " &
            "AND CAST(GETDATE() AS date)>=f.CheckInDate AND (f.RealCheckOutDate IS NULL OR f.RealCheckOutDate>=CAST(GETDATE() AS date)) " &
            "AND f.FatoraID=f.HajezID AND f.DocumentType=f.HajezDocumentType " &
            "GROUP BY f.RoomID"
        Const roomState = "SELECT i.ItemID,i.ItemNo,i.ItemName,i.RoomFloor,i.RoomType, " &
            "CASE WHEN c.RoomID IS NULL THEN -1 ELSE c.RoomStatus END AS CurrentStatus,ISNULL(c.IsOverdue,0) AS IsOverdue " &
            "FROM TblItem i LEFT JOIN CurrentRooms c ON c.RoomID=i.ItemID WHERE ISNULL(i.Del,0)<>1 AND ISNULL(i.IsRoom,0)=1"
        Dim withClause As String = ";WITH CurrentRooms AS ( " & currentState & "), RoomState AS (" & roomState & ") "
        Const statusExpression = "CASE CurrentStatus WHEN -1 THEN N'متاحة' WHEN 0 THEN N'حجز مبدئي' WHEN 1 THEN N'مشغولة' " &
            "WHEN 2 THEN N'قيد التنظيف' WHEN 3 THEN N'تحت الصيانة' WHEN 4 THEN N'خارج الخدمة' ELSE N'غير محددة' END"
        Dim filter = SearchFilter(context, "ItemNo", "ItemName", "RoomFloor")
        Dim drilldownFilter As String = String.Empty

        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "RoomState", StringComparison.OrdinalIgnoreCase) Then
            Select Case (If(context.DrilldownValue, String.Empty)).Trim().ToUpperInvariant()
                Case "AVAILABLE" : drilldownFilter = " AND CurrentStatus=-1"
                Case "PRELIMINARY" : drilldownFilter = " AND CurrentStatus=0"
                Case "OCCUPIED" : drilldownFilter = " AND CurrentStatus=1"
                Case "SERVICE" : drilldownFilter = " AND CurrentStatus IN (2,3)"
                Case "OUTOFSERVICE" : drilldownFilter = " AND CurrentStatus=4"
                Case "OVERDUE" : drilldownFilter = " AND IsOverdue=1"
            End Select
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "ChartArgument", StringComparison.OrdinalIgnoreCase) Then
            Dim statusCodes = New Dictionary(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase) From {
                {"متاحة", -1},
                {"حجز مبدئي", 0},
                {"مشغولة", 1},
                {"قيد التنظيف", 2},
                {"تحت الصيانة", 3},
                {"خارج الخدمة", 4}
            }
            Dim statusCode As Integer
            If statusCodes.TryGetValue(If(context.DrilldownValue, String.Empty), statusCode) Then
                drilldownFilter = " AND CurrentStatus=" & statusCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
        End If

        ' The count query and the page query share this FROM/WHERE tail, so the total row count
        ' always reflects the same search and drill-down filters as the page.
        Dim fromWhere = " FROM RoomState WHERE 1=1" & drilldownFilter & filter
        Dim countSql = withClause & "SELECT COUNT(1) AS TotalRows" & fromWhere
        ' Rows are numbered by ItemID across the whole filtered set, then one page is cut out with
        ' an inclusive BETWEEN on PageStart and PageEnd. The page bounds are written in invariant
        ' culture so they read as plain integers in the SQL.
        Dim dataSql = withClause & ",PagedRows AS (" &
                      "SELECT ItemID AS RecordID,ItemNo AS [رقم الغرفة],ItemName AS [اسم الغرفة],ISNULL(RoomFloor,N'') AS [الطابق]," &
                      statusExpression & " AS [الحالة],CASE WHEN IsOverdue=1 THEN N'متجاوزة' ELSE N'' END AS [تجاوز الخروج], " &
                      "ROW_NUMBER() OVER(ORDER BY ItemID) AS RowNo" & fromWhere & ") SELECT * FROM PagedRows WHERE RowNo BETWEEN " &
                      PageStart(context).ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND " &
                      PageEnd(context).ToString(System.Globalization.CultureInfo.InvariantCulture) & " ORDER BY RowNo"

        ' The base class runs the count query and the page query and builds the movement page from
        ' their results.
        Return Await ExecuteMovementPageAsync(context, countSql, dataSql, cancellationToken)
    End Function

End Class
