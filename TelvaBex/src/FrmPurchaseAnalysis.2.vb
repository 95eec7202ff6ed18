' Shows a purchase analysis grid whose rows are grouped by a chosen dimension, with period,
' supplier, item, category, branch, project and returns filters. On load it checks permission,
' fills default or caller-supplied filters and loads categories in the background. If a supplier
' was supplied, it runs the search itself. BuildFilter turns the editors into a filter object. The
' report shell binder is created lazily and shared by key handling and the print header. Results
' can be exported to Excel or previewed for printing, and comparison columns are coloured by sign.
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils
Imports PrivaFen.Classes

Partial Public Class FrmPurchaseAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>سلسلة الاتصال.</summary>
    Public Property ConnectionString As String = ""

    ''' <summary>مورد يُفتح به التقرير تلقائيًا.</summary>
    Public Property InitialSupplierID As Long
    ''' <summary>
    ''' Applied only when InitialSupplierID is above zero. It is shown as the supplier name without
    ''' a lookup.
    ''' </summary>
    Public Property InitialSupplierName As String = ""

    ''' <summary>بُعد يُفتح به التقرير تلقائيًا.</summary>
    Public Property InitialDimension As VelratoPurchaseAnalysisDimension?

    ''' <summary>فترة مبدئية لفتح التقرير.</summary>
    Public Property InitialPeriodFrom As Date?
    ''' <summary>
    ''' Like InitialPeriodFrom, only the date part is kept at load, so any time of day is dropped.
    ''' </summary>
    Public Property InitialPeriodTo As Date?

    ''' <summary>
    ''' Supplies the dimension named in the print title, starting as Supplier.
    ''' </summary>
    Private _shownDimension As VelratoPurchaseAnalysisDimension = VelratoPurchaseAnalysisDimension.Supplier

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' AnalysisLoad calls this on the UI thread before starting the background task, so the task
    ''' receives a plain string rather than reading form state.
    ''' </summary>
    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' Any exception from the history call is swallowed, so logging can never fail the caller.
    ''' </summary>
    Private Shared Sub WriteHistory(ByVal action As String, ByVal details As String)
        Try
            TelvaBexModule.SetUserHistory(0, 0, action, details)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every method here that touches _shell calls this first. Whichever runs first builds the
    ''' binder, and later calls return at once.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell IsNot Nothing Then
            Return
        End If
        _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary,
                                           ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters,
                                           ReportDrawerLayout, ReportFilterLayout,
                                           BtnSearch, CommandPanel, Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The shell gets the key first. Returning True stops further processing, so the form's KeyDown
    ''' handler never sees keys the shell consumed.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' SelectedIndex is -1 when nothing is picked, and Math.Max turns that into 0. The index is
    ''' cast straight to the enum, so the editor's item order must match the enum numbering, and
    ''' AnalysisLoad relies on the same mapping in reverse.
    ''' </summary>
    Private Function SelectedDimension() As VelratoPurchaseAnalysisDimension
        Return CType(Math.Max(0, DimensionEditor.SelectedIndex), VelratoPurchaseAnalysisDimension)
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty editor or any non-Date value, which the filter and print header
    ''' treat as an open-ended period start.
    ''' </summary>
    Private Function PeriodFrom() As Date?
        If DateFrom.EditValue IsNot Nothing AndAlso TypeOf DateFrom.EditValue Is Date Then
            Return CType(DateFrom.EditValue, Date)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same rule as PeriodFrom, giving an open-ended period end.
    ''' </summary>
    Private Function PeriodTo() As Date?
        If DateTo.EditValue IsNot Nothing AndAlso TypeOf DateTo.EditValue Is Date Then
            Return CType(DateTo.EditValue, Date)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Each ID is parsed from its editor text by SilaDimensionTags.ToId. A null or DBNull category
    ''' becomes 0. The sheet condition is built for a column named BranchID.
    ''' </summary>
    Private Function BuildFilter() As VelratoPurchaseAnalysisFilter
        Return New VelratoPurchaseAnalysisFilter With {
            .Dimension = SelectedDimension(),
            .FromDate = PeriodFrom(),
            .ToDate = PeriodTo(),
            .SupplierTreeID = SilaDimensionTags.ToId(SupplierID.Text),
            .ItemID = SilaDimensionTags.ToId(ItemID.Text),
            .CategoryID = If(CategoryEditor.EditValue Is Nothing OrElse IsDBNull(CategoryEditor.EditValue), 0,
                              CLng(TelvaBexModule.OBJ.ToDec(CategoryEditor.EditValue, Nothing))),
            .BranchID = SilaDimensionTags.ToId(BranchID.Text),
            .ProjectID = SilaDimensionTags.ToId(ProjectID.Text),
            .IncludeReturns = IncludeReturns.Checked,
            .UserNo = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)),
            .SheetCondition = VelratoBranchScope.SheetCondition("BranchID")
        }
    End Function

    ''' <summary>مفتاح الصف المحدد.</summary>
    Private Function FocusedKey() As String
        ' Negative handles mean no focused data row, for example an empty grid, so an empty key is
        ' returned instead of reading a cell.
        If View.FocusedRowHandle < 0 Then
            Return String.Empty
        End If
        Return Convert.ToString(View.GetRowCellValue(View.FocusedRowHandle, "DimKey"),
                                System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only the three comparison columns are coloured, and zero, null and DBNull values keep the
    ''' default look. A value of 3.5 gets a warning band, while -2 gets a success band. Either
    ''' colour is blended with the window colour at factor 0.2, and the text colour is picked
    ''' against the blended fill.
    ''' </summary>
    Private Sub AnalysisCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles View.RowCellStyle
        If e.RowHandle < 0 OrElse e.Column Is Nothing Then Return

        If e.Column.FieldName <> "VsLastPercent" AndAlso e.Column.FieldName <> "VsOrderValue" _
            AndAlso e.Column.FieldName <> "VsCostPercent" Then Return

        Dim value = View.GetRowCellValue(e.RowHandle, e.Column)
        If value Is Nothing OrElse IsDBNull(value) Then Return

        Dim amount = Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
        If amount = 0D Then Return

        Dim bandColor As Color = If(amount > 0D, VelratoWorkspaceThemeHelper.WarningColor, VelratoWorkspaceThemeHelper.SuccessColor)
        Dim bandFill = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, bandColor, 0.2F)
        e.Appearance.BackColor = bandFill
        e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(bandFill)
    End Sub

    ''' <summary>
    ''' RowCount is zero before any search, so the user gets a status hint instead of an empty file.
    ''' Cancelling the dialog exits quietly.
    ''' </summary>
    Private Sub ExcelClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnExcel.Click
        If View.RowCount = 0 Then
            StatusLabel.Text = "اعرض التحليل أولًا بـ «بحث»."
            Return
        End If
        Using dialog = New SaveFileDialog() With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "تحليل المشتريات.xlsx"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Grid.ExportToXlsx(dialog.FileName)
            StatusLabel.Text = "تم التصدير إلى " & dialog.FileName
        End Using
    End Sub

    Private Sub PrintClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        If View.RowCount = 0 Then
            StatusLabel.Text = "اعرض التحليل أولًا بـ «بحث»."
            Return
        End If

        ' Any failure, including the history write at the end, is reported in the status label
        ' rather than by a dialog.
        Try
            Dim printingSystem As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
            Dim printableComponentLink As DevExpress.XtraPrinting.PrintableComponentLink = New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem)
            printingSystem.Links.Add(printableComponentLink)
            printableComponentLink.Component = Grid
            printableComponentLink.RightToLeftLayout = True
            printingSystem.ExportOptions.PrintPreview.DefaultFileName = "تحليل المشتريات"

            SilaGridPrint.PrepareRightToLeft(printableComponentLink)
            VelratoReportFrame.Apply(printableComponentLink, BuildPrintFrame())

            ' Generated after the right-to-left preparation and the frame are applied, so the
            ' preview document carries them.
            printableComponentLink.CreateDocument()

            ' Disposing the report form ends the preview once its modal dialog closes.
            Using frm As New FrmReport
                frm.docViewer.DocumentSource = printableComponentLink
                frm.docViewer.Refresh()
                frm.DocumentTitel = "تحليل المشتريات"
                frm.ShowDialog(Me)
            End Using

            TelvaBexModule.SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] عند الساعة: " & Now & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmPurchaseAnalysis.PrintClick", ex.Message)
        End Try
    End Sub

    ''' <summary>رأس ذكي للطباعة يذكر بُعد التحليل ونطاق الفترة والفلاتر الفعلية.</summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        ' Needed because _shell is read below and may not exist yet.
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "تحليل المشتريات حسب " & VelratoPurchaseAnalysisService.DimensionCaption(_shownDimension),
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now
        }

        frame.AddPeriod(PeriodFrom(), PeriodTo())
        ' The date and dimension entries are excluded because the period is added just before and
        ' the dimension is already in the title. The shell's applied title is used when set,
        ' otherwise the current filters are captured.
        frame.AddFiltersExcept(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()),
            New String() {"من تاريخ", "إلى تاريخ", "حسب"})
        frame.AddFilter("المورد", SupplierName.Text)
        frame.AddFilter("الصنف", ItemName.Text)
        frame.AddFilter("الفرع", SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, "").Trim())
        ' Adds the grid's own column filters, so the printout states any rows hidden there.
        frame.AddGridFilter(Grid)

        Return frame
    End Function

    Private Sub AnalysisKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                ' F5 goes through the button click, so searching by key runs the same path as the
                ' mouse. F8 and F12 call the handlers directly, which keeps their empty-grid
                ' checks.
                BtnSearch.PerformClick()
                e.Handled = True
            Case Keys.F8
                ExcelClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F12
                PrintClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.Escape
                Close()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Errors thrown after the await are still caught, because the whole body sits inside the Try.
    ''' </summary>
    Private Async Sub AnalysisLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        EnsureReportShell()
        Try
            ' A denied permission is thrown into the catch below, so it follows the same
            ' error-and-close path as any load failure.
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarPurchaseAnalysis", False) Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «تحليل المشتريات».")
            End If

            DimensionEditor.SelectedIndex = 0
            ' The default period runs from 1 January of the current year to today. Caller-supplied
            ' values then override each end on its own, so giving only InitialPeriodFrom yields
            ' that date through today.
            DateFrom.EditValue = New Date(Date.Today.Year, 1, 1)
            DateTo.EditValue = Date.Today

            ' تطبيق البُعد والفترة المبدئيين
            If InitialDimension.HasValue Then
                DimensionEditor.SelectedIndex = CInt(InitialDimension.Value)
            End If
            If InitialPeriodFrom.HasValue Then
                DateFrom.EditValue = InitialPeriodFrom.Value.Date
            End If
            If InitialPeriodTo.HasValue Then
                DateTo.EditValue = InitialPeriodTo.Value.Date
            End If

            If InitialSupplierID > 0 Then
                SupplierID.Text = InitialSupplierID.ToString(System.Globalization.CultureInfo.InvariantCulture)
                SupplierName.Text = InitialSupplierName
            End If

            SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
            SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
            SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)

            ' An empty result is bound first, so the grid has its columns before any search runs.
            Grid.DataSource = VelratoPurchaseAnalysisService.EmptyResult()
            Dim resolvedConnection = Cs()
            Dim categories = Await Task.Run(Function() VelratoPurchaseAnalysisService.Categories(resolvedConnection))
            ' The form may have been closed while categories loaded, and touching disposed
            ' controls would fail.
            If IsDisposed Then Return

            CategoryEditor.Properties.DataSource = categories
            If categories.Rows.Count = 0 Then
                ' With no categories at all, the category editor is hidden rather than left empty.
                ReportLayoutCategoryEditor.HideToCustomization()
            End If

            ' Runs only after categories are bound, so a supplier-initiated search sees a fully
            ' set-up form.
            If InitialSupplierID > 0 Then
                BtnSearch.PerformClick()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر فتح «تحليل المشتريات».", ex,
                "FrmPurchaseAnalysis.AnalysisLoad", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            ' Close is deferred through BeginInvoke until the Load handler has returned, rather
            ' than closing the form from inside its own Load event.
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End Try
    End Sub

End Class
