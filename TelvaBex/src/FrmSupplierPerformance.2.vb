' Drives a supplier-performance report form. Loading checks permission, seeds the period to the
' current year and binds an empty result. Search builds a filter from the date, supplier, item and
' branch editors, runs the service load on a worker thread and binds the returned table to the
' grid. Grid events relabel and color Score and Rank per row, a double-click opens purchase
' analysis for the focused supplier, and export and print work from the bound grid. A lazily
' created report shell binder is shared by key handling, filter capture and the print header, and
' the _loading and _version fields keep overlapping searches apart.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout

Partial Public Class FrmSupplierPerformance
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Resolved through ResolveConnectionString before each query, and handed unchanged to the
    ''' purchase-analysis form on double-click.
    ''' </summary>
    Public Property ConnectionString As String = ""

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Search calls this on the UI thread before starting the background load, so the worker gets a
    ''' plain string instead of reading form state.
    ''' </summary>
    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' Any failure, including the permission refusal thrown as UnauthorizedAccessException, shows
    ''' the error and queues Close with BeginInvoke so it runs after the Load handler returns.
    ''' </summary>
    Private Sub PerformanceLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Created before the permission check, so ProcessCmdKey and the other shell users still
        ' find it when loading fails.
        EnsureReportShell()
        Try
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSupplierPerformance") Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «أداء الموردين».")
            End If
            ' The default period runs from 1 January of the current year to today; on 15 June, for
            ' example, it covers 1 January through 15 June.
            DateFrom.EditValue = New Date(Date.Today.Year, 1, 1)
            DateTo.EditValue = Date.Today
            SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
            SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
            ' Binding an empty result gives the grid its rows before any search, and the
            ' last-prices column stays hidden until a search filters by item.
            Grid.DataSource = SilaSupplierPerformanceService.EmptyResult()
            colLastPrices.Visible = False
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر فتح «أداء الموردين».",
                ex, "FrmSupplierPerformance.PerformanceLoad", Me, ex.Message,
                MessageBoxIcon.Exclamation)
            Me.BeginInvoke(DirectCast(AddressOf Me.Close, MethodInvoker))
        End Try
    End Sub

    ''' <summary>
    ''' Swallows any failure so a history write cannot turn a successful search into an error;
    ''' PrintClick calls SetUserHistory directly, so a failure there reaches its catch instead.
    ''' </summary>
    Private Shared Sub WriteHistory(action As String, details As String)
        Try
            SetUserHistory(0, 0, action, details)
        Catch
        End Try
    End Sub

    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary,
                                               ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters,
                                               ReportDrawerLayout, ReportFilterLayout, BtnSearch, CommandPanel)
        End If
    End Sub

    ''' <summary>
    ''' The shell gets the first chance at every command key, and returning True stops the base form
    ''' from also handling that key.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, Me.ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Returns Nothing when the editor is cleared or holds a non-date, and that Nothing is passed
    ''' as is to the filter, the print frame and the analysis form.
    ''' </summary>
    Private Function PeriodFrom() As Date?
        Return If(TypeOf DateFrom.EditValue Is Date, CDate(DateFrom.EditValue), CType(Nothing, Date?))
    End Function

    Private Function PeriodTo() As Date?
        Return If(TypeOf DateTo.EditValue Is Date, CDate(DateTo.EditValue), CType(Nothing, Date?))
    End Function

    ''' <summary>
    ''' Only the displayed text changes for rows flagged InsufficientData: Score shows a
    ''' not-enough-data label and Rank a dash, while the cell values stay as loaded.
    ''' </summary>
    Private Sub PerformanceDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles View.CustomColumnDisplayText
        If e.Column Is Nothing OrElse e.ListSourceRowIndex < 0 Then Exit Sub
        If e.Column.FieldName <> "Score" AndAlso e.Column.FieldName <> "Rank" Then Exit Sub
        ' Read by list-source index because that is what this event supplies; a null or DBNull
        ' flag counts as false.
        Dim insufficient = View.GetListSourceRowCellValue(e.ListSourceRowIndex, "InsufficientData")
        If insufficient Is Nothing OrElse IsDBNull(insufficient) OrElse Not CBool(insufficient) Then Exit Sub
        e.DisplayText = If(e.Column.FieldName = "Score", "بيانات غير كافية", "—")
    End Sub

    Private Sub PerformanceCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles View.RowCellStyle
        If e.RowHandle < 0 OrElse e.Column Is Nothing OrElse e.Column.FieldName <> "Score" Then Exit Sub
        Dim v = View.GetRowCellValue(e.RowHandle, e.Column)
        If v Is Nothing OrElse IsDBNull(v) Then Exit Sub
        ' Score bands: 80 and above take the success color, below 50 the danger color, and
        ' anything between the warning color, so 65 is warning. The tint is blended into the
        ' window color at 0.22, and the text color is picked against that blended background.
        Dim score = Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture)
        Dim semantic As System.Drawing.Color = If(score >= 80D, VelratoWorkspaceThemeHelper.SuccessColor,
            If(score < 50D, VelratoWorkspaceThemeHelper.DangerColor, VelratoWorkspaceThemeHelper.WarningColor))
        Dim back = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, semantic, 0.22F)
        e.Appearance.BackColor = back
        e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(back)
    End Sub

    Private Sub ViewDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles View.DoubleClick
        ' A negative handle (no focused data row) does nothing.
        If View.FocusedRowHandle < 0 Then Exit Sub
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarPurchaseAnalysis") Then
            StatusLabel.Text = "«تحليل المشتريات» غير متاح لك."
            Exit Sub
        End If
        ' Opens modeless and owned by this form, seeded with the focused row's TreeID and supplier
        ' name, the item dimension and the same period bounds.
        Dim ana As New FrmPurchaseAnalysis With {
            .ConnectionString = ConnectionString,
            .InitialSupplierID = SilaOrderWorkflowSql.ToLong(View.GetRowCellValue(View.FocusedRowHandle, "TreeID")),
            .InitialSupplierName = Convert.ToString(View.GetRowCellValue(View.FocusedRowHandle, "SupplierName"), System.Globalization.CultureInfo.InvariantCulture),
            .InitialDimension = VelratoPurchaseAnalysisDimension.Item,
            .InitialPeriodFrom = PeriodFrom(),
            .InitialPeriodTo = PeriodTo()
        }
        VelratoFormPlacement.CenterOnOwner(ana, Me)
        ana.Show(Me)
    End Sub

    Private Sub ExcelClick(sender As Object, e As EventArgs) Handles BtnExcel.Click
        ' RowCount counts the rows the view shows, so an empty result or a grid filter that hides
        ' every row blocks the export.
        If View.RowCount = 0 Then
            StatusLabel.Text = "اعرض الموردين أولًا بـ «بحث»."
            Exit Sub
        End If
        Using sf = New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "أداء الموردين.xlsx"}
            If sf.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Grid.ExportToXlsx(sf.FileName)
            StatusLabel.Text = "تم التصدير إلى " & sf.FileName
        End Using
    End Sub

    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        If View.RowCount = 0 Then
            StatusLabel.Text = "اعرض الموردين أولًا بـ «بحث»."
            Exit Sub
        End If
        Try
            ' The printing system and the link are disposed only after the modal preview closes,
            ' because the viewer shows the link's document while it is open.
            Using ps As New DevExpress.XtraPrinting.PrintingSystem()
            Using link As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(link)
            link.Component = Grid
            link.RightToLeftLayout = True
            ps.ExportOptions.PrintPreview.DefaultFileName = "أداء الموردين"
            SilaGridPrint.PrepareRightToLeft(link)
            ' Frames the page with the title, branch, user, period and filters built by
            ' BuildPrintFrame.
            VelratoReportFrame.Apply(link, BuildPrintFrame())
            link.CreateDocument()
            Using documentViewer As New FrmReport
                documentViewer.docViewer.DocumentSource = link
                documentViewer.docViewer.Refresh()
                documentViewer.DocumentTitel = "أداء الموردين"
                documentViewer.ShowDialog(Me)
            End Using
            ' Written only after the preview is dismissed and outside WriteHistory, so a failure
            ' here surfaces through the catch below as a status message.
            SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] عند الساعة: " & Now & " ")
            End Using
            End Using
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSupplierPerformance.PrintClick", ex.Message)
        End Try
    End Sub

    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "أداء الموردين",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        frame.AddPeriod(PeriodFrom(), PeriodTo())
        ' The title committed by the last successful search is preferred, so the header describes
        ' the printed data rather than unapplied editor changes; CaptureFilters is used only when
        ' that title is Nothing. The period and item captions are excluded because AddPeriod and
        ' the next line add them separately.
        frame.AddFiltersExcept(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()),
                               {"من تاريخ", "إلى تاريخ", "صنف للأسعار"})
        frame.AddFilter("أسعار الصنف", ItemName.Text)
        frame.AddFilter("الفرع", SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, "").Trim())
        frame.AddGridFilter(Grid)
        Return frame
    End Function

    ''' <summary>
    ''' F5 goes through the search button and its handler guards; F8 and F12 call the handlers
    ''' directly and rely on their empty-grid checks.
    ''' </summary>
    Private Sub PerformanceKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                BtnSearch.PerformClick()
                e.Handled = True
            Case Keys.F8
                ExcelClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F12
                PrintClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.Escape
                Me.Close()
                e.Handled = True
        End Select
    End Sub

    Private Async Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        If _loading Then Exit Sub

        ' Only a reversed pair of set dates is rejected, and a missing bound passes through as
        ' Nothing.
        If PeriodFrom().HasValue AndAlso PeriodTo().HasValue AndAlso PeriodTo().Value < PeriodFrom().Value Then
            StatusLabel.Text = "تاريخ النهاية قبل تاريخ البداية."
            DateTo.Select()
            Exit Sub
        End If

        EnsureReportShell()
        Dim filter As New SilaSupplierPerformanceFilter With {
            .FromDate = PeriodFrom(),
            .ToDate = PeriodTo(),
            .SupplierTreeID = SilaDimensionTags.ToId(SupplierID.Text),
            .ItemID = SilaDimensionTags.ToId(ItemID.Text),
            .BranchID = SilaDimensionTags.ToId(BranchID.Text),
            .UserNo = CLng(OBJ.ToDec(User)),
            .SheetCondition = VelratoBranchScope.SheetCondition("BranchID")
        }
        ' Captured before the await, so the title committed later matches the filter actually sent
        ' even if the editors change during the load.
        Dim appliedTitle = _shell.CaptureFilters()
        Dim conn = Me.Cs()

        _loading = True
        ' Each search takes a new version number. Results and the finally block act only while no
        ' newer search has started, and a disposed form discards the results.
        _version += 1
        Dim version = _version
        BtnSearch.Enabled = False
        StatusLabel.Text = "جاري الحساب..."
        Dim sw = System.Diagnostics.Stopwatch.StartNew()
        Try
            Dim dt = Await System.Threading.Tasks.Task.Run(
                Function() SilaSupplierPerformanceService.Load(conn, filter))
            If Me.IsDisposed OrElse version <> _version Then Exit Sub

            ' The focused row's TreeID is remembered before rebinding and refocused afterward if
            ' the new table still contains it.
            Dim keepItemId As Long = If(View.FocusedRowHandle >= 0,
                SilaOrderWorkflowSql.ToLong(View.GetRowCellValue(View.FocusedRowHandle, "TreeID")), 0)
            Grid.DataSource = dt
            ' Last prices only apply when an item is filtered, and then the column is moved to the
            ' end of the visible columns.
            colLastPrices.Visible = (filter.ItemID > 0)
            If colLastPrices.Visible Then colLastPrices.VisibleIndex = View.VisibleColumns.Count
            If keepItemId > 0 Then
                Dim h = View.LocateByValue("TreeID", keepItemId)
                If h >= 0 Then
                    View.FocusedRowHandle = h
                    View.MakeRowVisible(h)
                End If
            End If

            _shell.CommitApplied(appliedTitle)
            ' lowOnTime counts suppliers whose on-time percent is below 100, meaning late at least
            ' once; three at 100 and two at 92.5 give 2. Null values are skipped in both counts.
            Dim lowOnTime = 0, insufficient = 0
            For Each r As System.Data.DataRow In dt.Rows
                If Not IsDBNull(r("OnTimePercent")) AndAlso SilaOrderWorkflowSql.ToDec(r("OnTimePercent")) < 100D Then lowOnTime += 1
                If Not IsDBNull(r("InsufficientData")) AndAlso CBool(r("InsufficientData")) Then insufficient += 1
            Next
            ' The elapsed time includes binding and counting, not just the query, and the 50/30/20
            ' weights are fixed text.
            StatusLabel.Text = If(dt.Rows.Count = 0,
                "لا أوامر ولا مشتريات معتمدة في هذه الفترة.",
                "الموردون: " & dt.Rows.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                    "    |    موردون تأخروا مرة على الأقل: " & lowOnTime.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                    If(insufficient > 0, "    |    بيانات غير كافية (أقل من " & CStr(SilaSupplierPerformanceService.MinimumDueOrders) & " أوامر مستحقة): " & insufficient.ToString(System.Globalization.CultureInfo.InvariantCulture), "") &
                    "    |    التقييم: الموعد 50، المرتجعات 30، فروق الأسعار 20    |    " &
                    sw.ElapsedMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture) & " م.ث")

            WriteHistory("عرض تقرير", "عرض [ " & Me.Text & " ] عند الساعة: " & Now & " ")
        Catch ex As Exception
            ' A form closed during the load gets no message.
            If Me.IsDisposed Then Exit Sub
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر حساب أداء الموردين. أعد المحاولة.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حساب أداء الموردين. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmSupplierPerformance.SearchClick", Me, ex.Message,
                MessageBoxIcon.Exclamation)
        Finally
            ' Only the latest search clears _loading and re-enables the button; a stale run leaves
            ' that state to the newer one.
            If version = _version Then
                _loading = False
                If Not Me.IsDisposed Then BtnSearch.Enabled = True
            End If
        End Try
    End Sub

    Private Async Sub SupplierButton(sender As Object, e As ButtonPressedEventArgs) Handles SupplierName.ButtonClick
        ' The delete button clears the supplier and marks the click, so SupplierClick consumes the
        ' Click that follows instead of opening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SupplierID.Text = ""
            SupplierName.Text = ""
            Exit Sub
        End If

        Await PickSupplierAsync()
    End Sub

    Private Async Sub SupplierClick(sender As Object, e As EventArgs) Handles SupplierName.Click
        ' Skips the picker when this click was only the delete button's follow-up.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        Await PickSupplierAsync()
    End Sub

End Class
