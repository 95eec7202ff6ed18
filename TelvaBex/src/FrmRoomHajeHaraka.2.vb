' Builds a month-by-room occupancy grid: each row is a room, and each day of the chosen month is a
' column whose cell lists the bookings covering that day. Month navigation follows a fixed order.
' SetMonthRange sets FromDate and ToDate, GenerateDayColumns rebuilds the day columns, and
' FillGrid builds one SQL statement from the filter controls, pivots the daily statuses into
' colDay1..colDayN and binds the result. Column field names and pivot labels must match, so both
' come from the month of FromDate. RowCellStyle colours day cells by searching their text for
' status labels, and printing wraps the grid in a report frame listing the applied filters.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports System.Globalization
Partial Public Class FrmRoomHajeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Widens any date to the whole calendar month that contains it. Adding one month to the first
    ''' day and stepping back one day lands on the last day whatever the month's length, for example
    ''' the 29th for February in a leap year.
    ''' </summary>
    Private Sub SetMonthRange(baseDate As Date)
        Dim firstDay As New Date(baseDate.Year, baseDate.Month, 1)
        Dim lastDay As Date = firstDay.AddMonths(1).AddDays(-1)
        FromDate.EditValue = firstDay
        ToDate.EditValue = lastDay
    End Sub

    Private Sub GenerateDayColumns(startDate As Date)
        ' Walks backwards so that removing a column does not shift the indexes still to be
        ' visited. Only columns tagged "AutoDay" are removed, so the fixed room columns survive
        ' every rebuild.
        For i As Integer = GridView1.Columns.Count - 1 To 0 Step -1
            Dim column = GridView1.Columns(i)
            If column.Tag IsNot Nothing AndAlso column.Tag.ToString = "AutoDay" Then
                GridView1.Columns.Remove(column)
            End If
        Next

        Dim endDate As Date = startDate.AddMonths(1)
        ' Counts the days in the month when startDate is the first of a month, which every caller
        ' passes. For a 31-day month, endDate is the 1st of the next month, one day back is the
        ' 31st, and 30 days between plus 1 gives 31.
        Dim dayCount As Integer = (endDate.AddDays(-1) - startDate).Days + 1

        Dim currentDate As Date = startDate
        GridView1.OptionsView.RowAutoHeight = True
        For i = 1 To dayCount
            ' The field names colDay1..colDayN must equal the DayLabel values that FillGrid pivots
            ' ('colDay' plus the day number), or the cells stay empty.
            Dim fieldName As String = "colDay" & i.ToString()
            ' The caption is the weekday name formatted with the ar-LY culture, followed by the
            ' date in yyyy-MM-dd form.
            Dim caption As String = currentDate.ToString("dddd", New CultureInfo("ar-LY")) & "  " & currentDate.ToString("yyyy-MM-dd")

            Dim newColumn As New GridColumn With {
            .Caption = caption,
            .FieldName = fieldName,
            .Visible = True,
            .Width = 150,
            .MinWidth = 150,
            .Tag = "AutoDay"
        }

            ' Day columns are display-only: they cannot be focused, edited, sorted or grouped.
            newColumn.OptionsColumn.AllowFocus = False
            newColumn.OptionsColumn.ReadOnly = True
            newColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
            newColumn.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False

            newColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

            newColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            newColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            newColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            newColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

            ' تعريف RepositoryItemMemoEdit لتفعيل القدرة على عرض نصوص متعددة الأسطر
            Dim memoEdit As New RepositoryItemMemoEdit
            newColumn.ColumnEdit = memoEdit

            GridView1.Columns.Add(newColumn)
            SilaGridAlignment.CenterColumn(newColumn)
            ' Advances one day per column so that column i shows day i of the month.
            currentDate = currentDate.AddDays(1)

        Next
    End Sub
    ''' <summary>
    ''' Builds and runs the occupancy query. txt3 collects conditions on rooms and is applied in the
    ''' Rooms CTE (alias I). txt4 collects conditions on bookings and is applied in the StatusData
    ''' CTE (alias F).
    ''' </summary>
    Sub FillGrid()

        GridView1.ClearGrouping()
        Dim txt3, txt4 As String
        txt3 = ""
        txt4 = ""
        ' Status index 0 means no filter. Any other index is turned into the stored status by
        ' subtracting 2, so index 3 filters F.RoomStatus=1.
        If RoomStatus.SelectedIndex > 0 Then
            txt4 = txt4 & " AND F.RoomStatus=" & CStr(RoomStatus.SelectedIndex - 2)
        End If
        If RoomFloor.Text.Trim() <> "" Then
            ' The floor text becomes an N'' literal, with single quotes doubled so it cannot end
            ' the literal early.
            txt3 = txt3 & " AND RoomFloor=N'" & RoomFloor.Text.Trim().Replace("'", "''") & "'"
        End If

        If RoomType.SelectedIndex > 0 Then
            ' Type index 0 means all types. Index k filters stored type k-1, which matches the
            ' CASE in BookedRooms that maps stored type n to list item n+1.
            txt3 = txt3 & " AND RoomType=" & CStr(RoomType.SelectedIndex - 1)
        End If

        If _selectedItemCategoryID.HasValue Then
            ' A room matches when the closure view lists the selected category as an ancestor of
            ' the room's category, so rooms in all subcategories are included.
            txt3 = txt3 & " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope WHERE category_scope.AncestorCategoryID=" & _selectedItemCategoryID.Value & " AND category_scope.DescendantCategoryID=I.ItemCategoryID)"
        End If

        ' تحديد عدد الأيام بناءً على الشهر من FromDate
        Dim monthStart As Date = CDate(FromDate.EditValue)
        Dim monthFirstDay As Date = New Date(monthStart.Year, monthStart.Month, 1)
        Dim monthLastDay As Date = monthFirstDay.AddMonths(1).AddDays(-1)

        ' حساب الأيام من بداية الشهر إلى نهايته
        Dim dayCount As Integer = (monthLastDay - monthFirstDay).Days + 1
        ' Builds the PIVOT IN list [colDay1]..[colDayN]. For a 30-day month it stops at
        ' [colDay30], so the pivot yields the same columns that GenerateDayColumns created for
        ' that month.
        Dim dayColumns As String = String.Join(",", Enumerable.Range(1, dayCount).Select(Function(d) "[colDay" & d.ToString() & "]"))
        Dim State, SQLtxt As String
        ' In a restricted session, a booking whose classification is above the current clearance
        ' shows the text of RoomStatus item 3 instead of its details. This WHEN is placed first in
        ' the CASE so it wins over the status branches. Otherwise State is empty and adds nothing.
        State = If(SilaDocumentClassification.IsRestrictedSession(),
               "WHEN ISNULL(F.DocumentClassification,0)>" & CInt(SilaDocumentClassification.CurrentClearance()).ToString(Globalization.CultureInfo.InvariantCulture) & " THEN N'" & RoomStatus.Properties.Items(3).ToString.Replace("'", "''") & "' ",
               "")
        ' Days recursively yields each date of the month. StatusData joins each date to every
        ' booking whose stay covers it, from check-in through the real or planned check-out, and
        ' keeps only rows where FatoraID equals HajezID. STRING_AGG joins all bookings for one
        ' room and day, separated by CR LF LF. For status 1, the check-in and check-out days get
        ' their own labels. BookedRooms cross-joins rooms with days, so unbooked rooms still
        ' appear with a NULL status. PIVOT MAX places the single aggregated string into each day
        ' column.
        SQLtxt = $"
WITH Days AS (
    SELECT CAST('{monthFirstDay:yyyy-MM-dd}' AS DATE) AS BookingDate
    UNION ALL
    SELECT DATEADD(DAY, 1, BookingDate)
    FROM Days
    WHERE BookingDate < '{monthLastDay:yyyy-MM-dd}'
),
Rooms AS (
    SELECT I.*, REPLACE(ISNULL(P.FullPath,N''),N' / ',N' \ ') AS ItemCategory
    FROM TblItem I
    LEFT JOIN ViewItemCategoryPath P ON P.CategoryID=I.ItemCategoryID
    WHERE I.Del<>1 AND I.IsRoom=1 {txt3}
),
StatusData AS (
    SELECT 
        F.RoomID,
        D.BookingDate,
        STRING_AGG(
            CASE 
                {State}WHEN F.RoomStatus = 0 THEN N'{RoomStatus.Properties.Items(2)}' + ': ' + ISNULL(T.TreeName, N'غير معروف')
           
                WHEN F.RoomStatus = 1 AND D.BookingDate = F.CheckInDate
                                      THEN N'دخـول' + ': ' + ISNULL(T.TreeName, N'غير معروف')
                WHEN F.RoomStatus = 1 AND D.BookingDate = ISNULL(F.RealCheckOutDate, F.CheckOutDate)
                                      THEN N'خـروج' + ': ' + ISNULL(T.TreeName, N'غير معروف')

                WHEN F.RoomStatus = 1 THEN N'{RoomStatus.Properties.Items(3)}' + ': ' + ISNULL(T.TreeName, N'غير معروف')

                WHEN F.RoomStatus = 2 THEN N'{RoomStatus.Properties.Items(4)}'
                WHEN F.RoomStatus = 3 THEN N'{RoomStatus.Properties.Items(5)}' 

                WHEN F.RoomStatus = 4 THEN N'{RoomStatus.Properties.Items(6)}' 
                ELSE N'غير معروف'
            END, CHAR(13) + CHAR(10) + CHAR(10)
        ) AS Status
    FROM Days D
    JOIN TblFatora F ON D.BookingDate BETWEEN F.CheckInDate AND ISNULL(F.RealCheckOutDate, F.CheckOutDate)
    LEFT JOIN TblTree T ON F.TreeID = T.TreeID
    WHERE F.DocumentWait <> 1 AND F.Del <> 1 AND (F.FatoraID=F.HajezID AND F.DocumentType=F.HajezDocumentType) {txt4}
    GROUP BY F.RoomID, D.BookingDate
),
BookedRooms AS (
    SELECT
        R.ItemID,
        R.ItemName,
        R.RoomFloor,
        R.RoomCount,
        R.ItemCategory,
        R.ItemSar,
        R.ItemSarJ,
        R.ItemNote,
        D.BookingDate,
        S.Status,
        (
            SELECT 
                CASE R.RoomType
                    WHEN 0 THEN N'{RoomType.Properties.Items(1)}'
                    WHEN 1 THEN N'{RoomType.Properties.Items(2)}'
                    WHEN 2 THEN N'{RoomType.Properties.Items(3)}'
                    WHEN 3 THEN N'{RoomType.Properties.Items(4)}'
                    WHEN 4 THEN N'{RoomType.Properties.Items(5)}'
                    WHEN 5 THEN N'{RoomType.Properties.Items(6)}'
                    WHEN 6 THEN N'{RoomType.Properties.Items(7)}'
                    WHEN 7 THEN N'{RoomType.Properties.Items(8)}'
                    WHEN 8 THEN N'{RoomType.Properties.Items(9)}'
                    WHEN 9 THEN N'{RoomType.Properties.Items(10)}'
                    WHEN 10 THEN N'{RoomType.Properties.Items(11)}'
                    ELSE N'غير معروف'
                END
        ) AS RoomTypeName
    FROM Rooms R
    CROSS JOIN Days D
    LEFT JOIN StatusData S ON S.RoomID = R.ItemID AND S.BookingDate = D.BookingDate
),
Transformed AS (
    SELECT 
        ItemID,
        ItemName,
        RoomFloor,
        RoomCount,
        ItemCategory,
        ItemSar,
        ItemSarJ,
        RoomTypeName,
        ItemNote,
        'colDay' + CAST(DAY(BookingDate) AS VARCHAR) AS DayLabel,
        Status
    FROM BookedRooms
)
SELECT *
FROM Transformed
PIVOT (
    MAX(Status) FOR DayLabel IN ({dayColumns})
) AS PivotTable
ORDER BY ItemID;
"

        ' Detaches the previous result before binding the new query.
        GridControl1.DataSource = Nothing
        OBJ.FillDataGrid(GridControl1, SQLtxt, False)

        ' When the current month is shown, focus moves to the column five days after today, or to
        ' the month's last day if that would run past it. Today on the 10th of a 30-day month
        ' focuses colDay15; today on the 28th focuses colDay30.
        If CDate(FromDate.EditValue).Month = Now.Month AndAlso CDate(FromDate.EditValue).Year = Now.Year Then
            Dim todayDayText As String = Date.Today.Day.ToString
            Dim lastDayOfMonth As Integer = Date.DaysInMonth(Now.Year, Now.Month)
            ' محاولة تحديد اليوم الحالي أو آخر يوم متاح في الشهر
            If todayDayText + 5 <= lastDayOfMonth Then
                lastDayOfMonth = todayDayText + 5
            End If
            Dim columnName As String = "colDay" & lastDayOfMonth
            Dim targetColumn = GridView1.Columns.ColumnByFieldName(columnName)
            ' Focuses the column only when it exists and at least one row came back.
            If targetColumn IsNot Nothing AndAlso GridView1.RowCount > 0 Then
                GridView1.FocusedRowHandle = 0
                GridView1.FocusedColumn = targetColumn
                GridView1.MakeColumnVisible(targetColumn)
            End If
            ' The fixed row height of 70 is applied only in this current-month branch.
            GridView1.RowHeight = 70
            GridView1.LayoutChanged()
        End If

    End Sub

    Private Sub FrmRoomHajez_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' RowCellStyle is attached here in code rather than through Handles. Load then prepares
        ' the report shell and runs the same path as BtnNew, so the form opens on the current
        ' month.
        AddHandler GridView1.RowCellStyle, AddressOf GridView1_RowCellStyle
        EnsureReportShell()
        BtnNew_Click(Nothing, Nothing)

    End Sub
    Private Sub EnsureReportShell()
        ' The shell is created once, by whichever caller runs first: Load, ProcessCmdKey or
        ' BuildPrintFrame. Later calls reuse it.
        If _shell Is Nothing Then
            ' SyncReportCommands is passed as a callback so the menu's Prev and Next items follow
            ' the enabled state of the matching buttons.
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, PanelControl1, BtnReportMore, ReportCommandsMenu, AddressOf SyncReportCommands, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    Private Sub SyncReportCommands()
        ReportActionBtnPrev.Enabled = BtnPrev.Enabled
        ReportActionBtnNext.Enabled = BtnNext.Enabled
    End Sub

    Private Sub ReportCommand_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReportActionBtnPrev.ItemClick, ReportActionBtnNext.ItemClick
        ' Hidden or disabled menu items are ignored. Otherwise the item name routes the click to
        ' the same handler as the matching button.
        If e.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Never OrElse Not e.Item.Enabled Then Return
        Select Case e.Item.Name
            Case "ReportActionBtnPrev"
                BtnPrev_Click(BtnPrev, EventArgs.Empty)
            Case "ReportActionBtnNext"
                BtnNext_Click(BtnNext, EventArgs.Empty)
        End Select
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        EnsureReportShell()
        ' The shell gets the first chance at each key. Returning True stops the key from being
        ' processed further.
        If _shell.HandleCommandKey(keyData, Me.ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSearch.Click
        ' Search reruns the query for the month already in FromDate without rebuilding the day
        ' columns.
        FillGrid()
    End Sub

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        ' Resets the view to the current month and runs the full navigation sequence.
        SetMonthRange(Now.Date)
        GenerateDayColumns(CDate(FromDate.EditValue))
        FillGrid()
    End Sub

    Private Sub ItemCategory_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCategory.ButtonClick
        ' The delete button clears both the text and the ID, so the next FillGrid drops the
        ' category filter.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemCategory.Text = ""
            _selectedItemCategoryID = Nothing
            Return
        End If
        ' e is Nothing when called from KeyDown or Click, and then the button-click mark is
        ' skipped.
        If e IsNot Nothing Then VelratoComboBoxEditDeleteSupport.MarkEditorButtonClick(sender)
        ' The selector opens with the current ID preselected. Only a confirmed choice updates the
        ' text and the ID; cancelling leaves both unchanged.
        Dim catRes = FrmItemCategoryTreeSelector.SelectCategory(Me, OBJ.SQLconn.ConnectionString, _selectedItemCategoryID, True, "RoomHajeHaraka", False, 0L)
        If catRes.WasSelected Then
            ItemCategory.Text = catRes.DisplayPath
            _selectedItemCategoryID = catRes.CategoryID
        End If
    End Sub
    Private Sub ItemCategory_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemCategory.KeyDown
        ' Enter, Up and Down open the selector instead of moving through the list. Backspace and
        ' Delete clear the selection.
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ItemCategory_ButtonClick(ItemCategory, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ItemCategory.Text = ""
            _selectedItemCategoryID = Nothing
        End If
    End Sub
    Private Sub ItemCategory_Click(sender As Object, e As EventArgs) Handles ItemCategory.Click
        ' A click already consumed by the delete button is ignored. Otherwise the selector opens
        ' on click only when the editor's text style is not Standard.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If ItemCategory.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemCategory_ButtonClick(ItemCategory, Nothing)
        End If

    End Sub
    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "تقرير حركة الغرف",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' Uses the shell's applied filter title when one is set; otherwise it captures the current
        ' filter values.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return frame
    End Function

    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) As DevExpress.XtraPrinting.PrintableComponentLink
        ' Each call creates a new printing system holding a single link. BtnPrint disposes both
        ' after the preview closes.
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = GridControl1
        ' Prepares the link for right-to-left output before the report frame is applied.
        SilaGridPrint.PrepareRightToLeft(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame(company))
        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير حركة الغرف"
        Return link
    End Function

    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        Dim Link As DevExpress.XtraPrinting.PrintableComponentLink = BuildPrintLink()
        FrmReport.docViewer.DocumentSource = Link
        FrmReport.docViewer.Refresh()
        Link.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' After the preview dialog closes, the print is recorded in the user history with the form
        ' caption and the current time.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Text & " ]  عند الساعة: " & Now & " ")
        ' Detaches the document from the shared viewer before disposing the printing system and
        ' the link.
        FrmReport.docViewer.DocumentSource = Nothing
        Link.PrintingSystem.Dispose()
        Link.Dispose()
    End Sub

    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        ' Takes the first day of the month in FromDate. AddMonths(-1) crosses year boundaries, so
        ' January steps back to December of the previous year.
        Dim currentMonth As New Date(FromDate.EditValue.Year, FromDate.EditValue.Month, 1)
        Dim prevMonth As Date = currentMonth.AddMonths(-1)
        SetMonthRange(prevMonth)
        GenerateDayColumns(prevMonth)
        FillGrid()
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        Dim currentMonth As New Date(FromDate.EditValue.Year, FromDate.EditValue.Month, 1)
        ' Moves forward one month from the first day of the current one; December rolls over to
        ' January of the next year.
        Dim nextMonth As Date = currentMonth.AddMonths(1)
        SetMonthRange(nextMonth)
        GenerateDayColumns(nextMonth)
        FillGrid()
    End Sub

    Private Sub GridView1_RowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        Dim view As GridView = DirectCast(sender, GridView)
        ' Only day columns are coloured. The tests run in order and the first match wins:
        ' check-out combined with the other label tested beside it, then item 2, then a day with
        ' both check-in and check-out, then item 3. Plain check-in and plain check-out are checked
        ' after these.
        If e.Column.FieldName.StartsWith("colDay") Then
            Dim val As String = view.GetRowCellDisplayText(e.RowHandle, e.Column)
            If val.Contains("خـروج") AndAlso val.Contains("حجز مبدئي") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.SteelBlue)
            ElseIf val.Contains(CStr(RoomStatus.Properties.Items(2))) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSkyBlue)
            ElseIf val.Contains("دخـول") AndAlso val.Contains("خـروج") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
            ElseIf val.Contains(CStr(RoomStatus.Properties.Items(3))) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.MediumSeaGreen)
            ElseIf val.Contains("دخـول") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightSeaGreen)
            ElseIf val.Contains("خـروج") Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
            ElseIf val.Contains(CStr(RoomStatus.Properties.Items(4))) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGray)
            ElseIf val.Contains(CStr(RoomStatus.Properties.Items(5))) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Gray)
            ElseIf val.Contains(CStr(RoomStatus.Properties.Items(6))) Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.Red)
            Else
                ' A cell with no known status text gets BackColor2 set equal to BackColor.
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
        End If

        ' The theme helper runs for every cell, including cells outside the day columns.
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

End Class
