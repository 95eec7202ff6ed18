' Filters one shared alert table into a summary grid and per-domain tab grids, and styles and
' navigates those grids. PrepareFilters fills the kind, severity and status combos. ApplyFilters
' then reads the combo positions through the Current*Filter helpers, and FilterAlerts builds a
' fresh table for each grid. The same filtered set feeds the summary table and the tab captions,
' so the caption counts match the grid rows. A shared _isBinding flag keeps a rebind from starting
' while one is already running. Double-clicking a summary row moves to the tab for that domain,
' and double-clicking an alert row opens it.
Imports System.Data
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

Partial Public Class FrmSystemAlertsCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Stores the requested kind before the combo check, so a call made before PrepareFilters still
    ''' takes effect when the combo is filled. A null kind becomes "" and falls to index 0. The
    ''' index choices must stay in step with CurrentKindFilter and with the identical block in
    ''' PrepareFilters.
    ''' </summary>
    Public Sub ApplyExternalAlertKind(ByVal alertKind As String)
        InitialAlertKind = If(alertKind, "")
        ' Exits quietly while the combo is missing or empty, because setting SelectedIndex on an
        ' empty list would be out of range.
        If AlertKindFilter Is Nothing OrElse AlertKindFilter.Properties.Items.Count = 0 Then Exit Sub
        If String.Equals(InitialAlertKind, "Warning", StringComparison.OrdinalIgnoreCase) Then
            AlertKindFilter.SelectedIndex = 2
        ElseIf String.Equals(InitialAlertKind, "Notification", StringComparison.OrdinalIgnoreCase) Then
            AlertKindFilter.SelectedIndex = 1
        Else
            AlertKindFilter.SelectedIndex = 0
        End If
        ApplyFilters()
    End Sub

    ''' <summary>
    ''' The order of every item list below is part of the contract: CurrentKindFilter,
    ''' CurrentSeverityFilter and CurrentStatusFilter turn the selected index back into a value by
    ''' position. Inserting or reordering an item changes which value a filter uses.
    ''' </summary>
    Private Sub PrepareFilters()
        FromDate.EditValue = Date.Today
        ToDate.EditValue = Date.Today
        AlertKindFilter.Properties.Items.Clear()
        AlertKindFilter.Properties.Items.AddRange(New Object() {"الكل", "الإشعارات", "التحذيرات"})
        ' Picks up any kind stored earlier by ApplyExternalAlertKind; "Warning" selects index 2,
        ' "Notification" index 1, and anything else the first item.
        If String.Equals(InitialAlertKind, "Warning", StringComparison.OrdinalIgnoreCase) Then
            AlertKindFilter.SelectedIndex = 2
        ElseIf String.Equals(InitialAlertKind, "Notification", StringComparison.OrdinalIgnoreCase) Then
            AlertKindFilter.SelectedIndex = 1
        Else
            AlertKindFilter.SelectedIndex = 0
        End If
        SeverityFilter.Properties.Items.Clear()
        SeverityFilter.Properties.Items.AddRange(New Object() {"الكل", "عالية", "متوسطة", "منخفضة"})
        SeverityFilter.SelectedIndex = 0
        StatusFilter.Properties.Items.Clear()
        StatusFilter.Properties.Items.AddRange(New Object() {"الكل", "جديد", "مؤجل", "متأخر", "منجز"})
        StatusFilter.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Only the listed tabs are checked against domain access, so the summary and system tabs are
    ''' never removed here.
    ''' </summary>
    Private Sub ApplyTabAccess()
        RemoveTabIfDenied(TabReminders, DomainReminders)
        RemoveTabIfDenied(TabDocuments, DomainReceivables)
        RemoveTabIfDenied(TabAccounting, DomainPayables)
        RemoveTabIfDenied(TabDataQuality, DomainDataQuality)
        RemoveTabIfDenied(TabInventory, DomainInventory)
        RemoveTabIfDenied(TabWorkOrders, DomainWorkOrders)
        RemoveTabIfDenied(TabShiftsRooms, DomainShifts)
        RemoveTabIfDenied(TabRooms, DomainRooms)
    End Sub

    ''' <summary>
    ''' A null page is ignored. The Contains check makes a second call for the same page harmless
    ''' once it has been removed.
    ''' </summary>
    Private Sub RemoveTabIfDenied(ByVal tabPage As XtraTabPage, ByVal domainKey As String)
        If tabPage Is Nothing Then Exit Sub
        If TelvaBexAlertCenterService.CanShowDomain(domainKey) Then Exit Sub
        If XtraTabControl1.TabPages.Contains(tabPage) Then XtraTabControl1.TabPages.Remove(tabPage)
    End Sub

    ''' <summary>
    ''' The flag guards against re-entry: any call that arrives while the grids are being bound
    ''' returns at once instead of rebinding recursively.
    ''' </summary>
    Private Sub ApplyFilters()
        If _isBinding Then Exit Sub

        ' An empty domain key turns the domain test off, so this set holds every domain after the
        ' kind, severity and status filters. It feeds both the summary table and the tab captions.
        Dim filtered As DataTable = FilterAlerts(_allAlerts, "")
        Dim summary As DataTable = TelvaBexAlertCenterService.BuildSummaryTable(filtered)

        ' The flag is set only after the summary is built and is cleared in Finally, so an
        ' exception during binding cannot leave later filtering blocked.
        _isBinding = True
        Try
            BindGrid(GridSummary, GridViewSummary, summary, True)
            ' The system grid merges two domains, and the data-quality grid below also merges two.
            ' CountDomains in UpdateTabCaptions uses the same pairs, so the caption counts agree
            ' with the rows shown.
            BindGrid(GridSystem, GridViewSystem, FilterAlerts(_allAlerts, New String() {DomainSystem, DomainSync}), False)
            BindGrid(GridReminders, GridViewReminders, FilterAlerts(_allAlerts, DomainReminders), False)
            BindGrid(GridDocuments, GridViewDocuments, FilterAlerts(_allAlerts, DomainReceivables), False)
            BindGrid(GridInventory, GridViewInventory, FilterAlerts(_allAlerts, DomainInventory), False)
            BindGrid(GridAccounting, GridViewAccounting, FilterAlerts(_allAlerts, DomainPayables), False)
            BindGrid(GridDataQuality, GridViewDataQuality, FilterAlerts(_allAlerts, New String() {DomainDataQuality, DomainDocuments}), False)
            BindGrid(GridWorkOrders, GridViewWorkOrders, FilterAlerts(_allAlerts, DomainWorkOrders), False)
            BindGrid(GridShiftsRooms, GridViewShiftsRooms, FilterAlerts(_allAlerts, DomainShifts), False)
            BindGrid(GridRooms, GridViewRooms, FilterAlerts(_allAlerts, DomainRooms), False)
            UpdateTabCaptions(filtered)
            UpdateReviewAction(Nothing, EventArgs.Empty)
        Finally
            _isBinding = False
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a single key in an array; an empty key means no domain restriction.
    ''' </summary>
    Private Function FilterAlerts(ByVal source As DataTable, ByVal domainKey As String) As DataTable
        Return FilterAlerts(source, New String() {domainKey})
    End Function

    ''' <summary>
    ''' Starts from a new table created by the service, so a null source yields an empty table with
    ''' the usual columns rather than Nothing. ImportRow copies each kept row, so the source table
    ''' is never modified.
    ''' </summary>
    Private Function FilterAlerts(ByVal source As DataTable, ByVal domainKeys As IEnumerable(Of String)) As DataTable
        Dim target As DataTable = TelvaBexAlertCenterService.CreateAlertTable()
        If source Is Nothing Then Return target

        Dim kindMode As String = CurrentKindFilter()
        Dim severityMode As Integer = CurrentSeverityFilter()
        Dim statusMode As String = CurrentStatusFilter()
        Dim applyDomainFilter As Boolean = False
        ' The domain test applies only if at least one key is non-empty; null or all-empty keys
        ' let every domain through.
        If domainKeys IsNot Nothing Then
            For Each domainKey As String In domainKeys
                If domainKey <> "" Then
                    applyDomainFilter = True
                    Exit For
                End If
            Next
        End If

        ' The status rule: with a status chosen, reminder rows must match it exactly. Every other
        ' row is dropped only when it is marked Done and Done is not the chosen status. Example
        ' with "Overdue": an Overdue reminder stays, a New reminder goes, and a non-reminder row
        ' stays unless its ReminderStatus is Done. With no status chosen, Done rows of any domain
        ' are hidden.
        For Each row As DataRow In source.Rows
            If statusMode <> "" AndAlso String.Equals(SafeString(row, "DomainKey", ""), DomainReminders, StringComparison.OrdinalIgnoreCase) Then
                If Not String.Equals(SafeString(row, "ReminderStatus", ""), statusMode, StringComparison.OrdinalIgnoreCase) Then Continue For
            ElseIf statusMode <> "Done" AndAlso String.Equals(SafeString(row, "ReminderStatus", ""), "Done", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If
            If applyDomainFilter Then
                Dim rowDomainKey As String = SafeString(row, "DomainKey", "")
                Dim matchedDomain As Boolean = False
                For Each candidateDomain As String In domainKeys
                    If candidateDomain <> "" AndAlso String.Equals(rowDomainKey, candidateDomain, StringComparison.OrdinalIgnoreCase) Then
                        matchedDomain = True
                        Exit For
                    End If
                Next
                If Not matchedDomain Then Continue For
            End If
            ' Kind and severity are tested last; an empty kind or a severity of 0 means no
            ' restriction.
            If kindMode <> "" AndAlso Not String.Equals(SafeString(row, "AlertKind", ""), kindMode, StringComparison.OrdinalIgnoreCase) Then Continue For
            If severityMode > 0 AndAlso SafeInt(row, "Severity", 0) <> severityMode Then Continue For
            target.ImportRow(row)
        Next

        Return target
    End Function

    ''' <summary>
    ''' Index 0 and any unexpected index, including -1 for no selection, mean all kinds.
    ''' </summary>
    Private Function CurrentKindFilter() As String
        Select Case AlertKindFilter.SelectedIndex
            Case 1 : Return "Notification"
            Case 2 : Return "Warning"
            Case Else : Return ""
        End Select
    End Function

    Private Function CurrentStatusFilter() As String
        Select Case StatusFilter.SelectedIndex
            Case 1 : Return "New"
            Case 2 : Return "Snoozed"
            Case 3 : Return "Overdue"
            Case 4 : Return "Done"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' The mapping runs in reverse: index 1 gives severity 3, index 3 gives severity 1. Severity 3
    ''' is the value the row-style handlers paint MistyRose.
    ''' </summary>
    Private Function CurrentSeverityFilter() As Integer
        Select Case SeverityFilter.SelectedIndex
            Case 1 : Return 3
            Case 2 : Return 2
            Case 3 : Return 1
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Suspends painting on both the grid and the view while the source and layout change.
    ''' EndUpdate runs in Finally so a failing layout cannot leave the grid frozen.
    ''' </summary>
    Private Sub BindGrid(ByVal grid As DevExpress.XtraGrid.GridControl, ByVal view As GridView, ByVal data As DataTable, ByVal isSummary As Boolean)
        grid.BeginUpdate()
        view.BeginDataUpdate()
        Try
            grid.DataSource = data
            ApplyColumnLayout(view, isSummary)
            ' Best-fit runs only when rows exist; an empty grid keeps the widths that ShowColumn
            ' set.
            If data IsNot Nothing AndAlso data.Rows.Count > 0 Then view.BestFitColumns()
        Finally
            view.EndDataUpdate()
            grid.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Hides every column first and then shows only the listed fields, so any extra column in the
    ''' table stays hidden. A field absent from the table is skipped by ShowColumn.
    ''' </summary>
    Private Sub ApplyColumnLayout(ByVal view As GridView, ByVal isSummary As Boolean)
        If view.Columns.Count = 0 Then Exit Sub

        For Each column As GridColumn In view.Columns
            column.OptionsColumn.AllowFocus = False
            column.OptionsColumn.ReadOnly = True
            column.AppearanceCell.Options.UseTextOptions = True
            column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            column.AppearanceHeader.Options.UseTextOptions = True
            column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            column.Visible = False
            ' Personal* fields and ReviewReminderID are also kept out of the customization form,
            ' so users cannot bring them back.
            If column.FieldName.StartsWith("Personal", StringComparison.Ordinal) OrElse column.FieldName = "ReviewReminderID" Then column.OptionsColumn.ShowInCustomizationForm = False
        Next

        If isSummary Then
            ShowColumn(view, "DomainName", "المجال", 0, 180)
            ShowColumn(view, "TotalCount", "الإجمالي", 1, 90)
            ShowColumn(view, "WarningCount", "التحذيرات", 2, 90)
            ShowColumn(view, "NotificationCount", "الإشعارات", 3, 90)
            ShowColumn(view, "CriticalCount", "عالية الخطورة", 4, 110)
            ShowColumn(view, "MaxSeverity", "أعلى خطورة", 5, 90)
            ShowColumn(view, "LastDueDate", "آخر تاريخ", 6, 100, True)
            Exit Sub
        End If

        ShowColumn(view, "IDNumber", "ت", 0, 55)
        ShowColumn(view, "AlertKindName", "النوع", 1, 90)
        ShowColumn(view, "SeverityName", "الخطورة", 2, 90)
        ShowColumn(view, "DomainName", "المجال", 3, 140)
        ShowColumn(view, "CategoryName", "التصنيف", 4, 130)
        ShowColumn(view, "Title", "العنوان", 5, 150)
        ShowColumn(view, "AlertText", "البيان", 6, 360)
        ShowColumn(view, "CountValue", "العدد/الرصيد", 7, 100, False, True)
        ShowColumn(view, "AmountValue", "القيمة", 8, 100, False, True)
        ShowColumn(view, "DocumentDate", "تاريخ المستند", 9, 105, True)
        ShowColumn(view, "DueDate", "تاريخ التنبيه", 10, 105, True)
        ShowColumn(view, "DaysValue", "الأيام", 11, 75)
        ShowColumn(view, "UserName", "المستخدم", 12, 120)
        ShowColumn(view, "StoreName", "المخزن", 13, 120)
        ShowColumn(view, "TreeCostName", "مركز التكلفة", 14, 130)
        ShowColumn(view, "DocumentNo", "رقم المستند", 15, 100)
        ShowColumn(view, "ActionCaption", "الإجراء", 16, 110)
        If view Is GridViewReminders Then ShowColumn(view, "RecipientRead", "القراءة", 17, 90)

        ' Setting index 2 here inserts the status column before the severity column, pushing it
        ' and every later visible column one place right.
        If view Is GridViewReminders Then
            ShowColumn(view, "ReminderStatus", "الحالة", 2, 80)
        End If
    End Sub

    ''' <summary>
    ''' Shows the stored status codes with the same captions used in the status combo. Values not
    ''' listed display unchanged.
    ''' </summary>
    Private Sub GridViewReminders_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridViewReminders.CustomColumnDisplayText
        If e.Column Is Nothing OrElse e.Column.FieldName <> "ReminderStatus" Then Exit Sub
        Select Case Convert.ToString(e.Value)
            Case "New"
                e.DisplayText = "جديد"
            Case "Snoozed"
                e.DisplayText = "مؤجل"
            Case "Overdue"
                e.DisplayText = "متأخر"
            Case "Done"
                e.DisplayText = "منجز"
        End Select
    End Sub

    ''' <summary>
    ''' The width is raised to the minimum when needed. For example, IDNumber asks for 55 but, being
    ''' numeric, gets a minimum of 70, so it ends up 70 wide, while DaysValue keeps 75 above its 70
    ''' minimum.
    ''' </summary>
    Private Sub ShowColumn(ByVal view As GridView, ByVal fieldName As String, ByVal caption As String, ByVal visibleIndex As Integer, ByVal width As Integer, Optional ByVal isDate As Boolean = False, Optional ByVal isDecimal As Boolean = False)
        Dim column As GridColumn = view.Columns.ColumnByFieldName(fieldName)
        If column Is Nothing Then Exit Sub
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.Width = width
        column.MinWidth = ResolveColumnMinWidth(fieldName, width, isDecimal)
        If column.Width < column.MinWidth Then column.Width = column.MinWidth
        If isDate Then
            column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            column.DisplayFormat.FormatString = CStr(SysDateFormat)
        ElseIf isDecimal Then
            column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            ' "n3" shows three decimal places with group separators.
            column.DisplayFormat.FormatString = "n3"
        End If
    End Sub

    ''' <summary>
    ''' Numeric columns get a fixed minimum of 70, and other columns get their width capped at 90.
    ''' For example, Title at 150 gets a minimum of 90, and ReminderStatus at 80 gets 80.
    ''' </summary>
    Private Function ResolveColumnMinWidth(ByVal fieldName As String, ByVal width As Integer, ByVal isDecimal As Boolean) As Integer
        If isDecimal OrElse IsNumericColumn(fieldName) Then Return 70
        Return If(width >= 90, 90, width)
    End Function

    Private Function IsNumericColumn(ByVal fieldName As String) As Boolean
        Select Case If(fieldName, "")
            Case "IDNumber", "TotalCount", "WarningCount", "NotificationCount", "CriticalCount", "MaxSeverity", "CountValue", "AmountValue", "DaysValue"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Counts come from the same filtered set used for the grids, so each caption matches its
    ''' grid's rows. Captions are set even on tabs that ApplyTabAccess removed.
    ''' </summary>
    Private Sub UpdateTabCaptions(ByVal filtered As DataTable)
        TabSummary.Text = "الحصيلة (" & If(filtered Is Nothing, 0, filtered.Rows.Count).ToString & ")"
        TabSystem.Text = "إشعارات النظام (" & CountDomains(filtered, New String() {DomainSystem, DomainSync}).ToString & ")"
        TabReminders.Text = "تذكيرات المستندات (" & CountDomain(filtered, DomainReminders).ToString & ")"
        TabDocuments.Text = "التحصيل والديون (" & CountDomain(filtered, DomainReceivables).ToString & ")"
        TabAccounting.Text = "التزامات الموردين (" & CountDomain(filtered, DomainPayables).ToString & ")"
        TabDataQuality.Text = "نواقص بيانات مالية (" & CountDomains(filtered, New String() {DomainDataQuality, DomainDocuments}).ToString & ")"
        TabInventory.Text = "المخزون والصلاحية (" & CountDomain(filtered, DomainInventory).ToString & ")"
        TabWorkOrders.Text = "أوامر العمل والإنتاج (" & CountDomain(filtered, DomainWorkOrders).ToString & ")"
        TabShiftsRooms.Text = "الورديات (" & CountDomain(filtered, DomainShifts).ToString & ")"
        TabRooms.Text = "الغرف (" & CountDomain(filtered, DomainRooms).ToString & ")"
    End Sub

    Private Function CountDomain(ByVal data As DataTable, ByVal domainKey As String) As Integer
        Return CountDomains(data, New String() {domainKey})
    End Function

    ''' <summary>
    ''' A null table gives 0, and empty keys never match. The inner Exit For counts a row only once,
    ''' even if it matches more than one key.
    ''' </summary>
    Private Function CountDomains(ByVal data As DataTable, ByVal domainKeys As IEnumerable(Of String)) As Integer
        If data Is Nothing Then Return 0
        Dim count As Integer = 0
        For Each row As DataRow In data.Rows
            Dim rowDomainKey As String = SafeString(row, "DomainKey", "")
            If domainKeys Is Nothing Then Continue For
            For Each domainKey As String In domainKeys
                If domainKey <> "" AndAlso String.Equals(rowDomainKey, domainKey, StringComparison.OrdinalIgnoreCase) Then
                    count += 1
                    Exit For
                End If
            Next
        Next
        Return count
    End Function

    ''' <summary>
    ''' Resets each filter to its first item and rebinds once at the end.
    ''' </summary>
    Private Sub BtnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClear.Click
        FromDate.EditValue = Date.Today
        ToDate.EditValue = Date.Today
        AlertKindFilter.SelectedIndex = 0
        SeverityFilter.SelectedIndex = 0
        StatusFilter.SelectedIndex = 0
        ApplyFilters()
    End Sub

    ''' <summary>
    ''' Negative handles belong to rows without data, so they are skipped. Rows with severities
    ''' other than 1 to 3 keep the default colours, but the theme helper is still applied to every
    ''' data row.
    ''' </summary>
    Private Sub AlertGrid_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GridViewSystem.RowStyle, GridViewReminders.RowStyle, GridViewDocuments.RowStyle, GridViewInventory.RowStyle, GridViewAccounting.RowStyle, GridViewDataQuality.RowStyle, GridViewWorkOrders.RowStyle, GridViewShiftsRooms.RowStyle, GridViewRooms.RowStyle
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing OrElse e.RowHandle < 0 Then Exit Sub
        Dim row As DataRow = view.GetDataRow(e.RowHandle)
        Select Case SafeInt(row, "Severity", 0)
            Case 3
                e.Appearance.BackColor = Color.MistyRose
                e.Appearance.ForeColor = Color.Maroon
            Case 2
                e.Appearance.BackColor = Color.LemonChiffon
                e.Appearance.ForeColor = Color.DarkGoldenrod
            Case 1
                e.Appearance.BackColor = Color.Honeydew
                e.Appearance.ForeColor = Color.DarkGreen
        End Select
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    ''' <summary>
    ''' Colours summary rows by their highest severity, setting the background only.
    ''' </summary>
    Private Sub SummaryGrid_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GridViewSummary.RowStyle
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing OrElse e.RowHandle < 0 Then Exit Sub
        Select Case SafeInt(view.GetDataRow(e.RowHandle), "MaxSeverity", 0)
            Case 3 : e.Appearance.BackColor = Color.MistyRose
            Case 2 : e.Appearance.BackColor = Color.LemonChiffon
            Case 1 : e.Appearance.BackColor = Color.Honeydew
        End Select
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    ''' <summary>
    ''' A row with no matching domain key, including an empty one, falls to the summary tab in
    ''' SelectTabByDomain.
    ''' </summary>
    Private Sub GridViewSummary_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridViewSummary.DoubleClick
        Dim row As DataRow = GridViewSummary.GetFocusedDataRow()
        If row Is Nothing Then Exit Sub
        SelectTabByDomain(SafeString(row, "DomainKey", ""))
    End Sub

    Private Sub AlertGrid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridViewSystem.DoubleClick, GridViewReminders.DoubleClick, GridViewDocuments.DoubleClick, GridViewInventory.DoubleClick, GridViewAccounting.DoubleClick, GridViewDataQuality.DoubleClick, GridViewWorkOrders.DoubleClick, GridViewShiftsRooms.DoubleClick, GridViewRooms.DoubleClick
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing Then Exit Sub
        ' GetFocusedDataRow can return Nothing when no data row is focused, and that value is
        ' passed on as is.
        OpenFocusedAlert(view.GetFocusedDataRow())
    End Sub

    ''' <summary>
    ''' The Documents domain goes to the data-quality tab, and Receivables goes to the documents
    ''' tab, matching the grids bound in ApplyFilters. Removed tabs are handled by
    ''' SelectTabPageIfVisible.
    ''' </summary>
    Private Sub SelectTabByDomain(ByVal domainKey As String)
        Select Case domainKey
            Case DomainSystem, DomainSync : SelectTabPageIfVisible(TabSystem)
            Case DomainReminders : SelectTabPageIfVisible(TabReminders)
            Case DomainDocuments : SelectTabPageIfVisible(TabDataQuality)
            Case DomainReceivables : SelectTabPageIfVisible(TabDocuments)
            Case DomainPayables : SelectTabPageIfVisible(TabAccounting)
            Case DomainDataQuality : SelectTabPageIfVisible(TabDataQuality)
            Case DomainInventory : SelectTabPageIfVisible(TabInventory)
            Case DomainWorkOrders : SelectTabPageIfVisible(TabWorkOrders)
            Case DomainShifts : SelectTabPageIfVisible(TabShiftsRooms)
            Case DomainRooms : SelectTabPageIfVisible(TabRooms)
            Case Else : SelectTabPageIfVisible(TabSummary)
        End Select
    End Sub

End Class
