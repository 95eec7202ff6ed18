' Shows one technician's wage statement for a date range, using a table loaded through a delegate
' that the host supplies. Configure stores the catalog, the wage permission and the current scope
' identity. SearchClick then loads data asynchronously, and a cancellation token plus a version
' counter make sure only the newest request reaches the grid. Every button and grid action first
' passes EnsureCurrentMarbleAuthorization; if that fails, pending work is cancelled, the data is
' dropped and the buttons are disabled. Opening accounts, invoices or journals, printing and
' registering a daily wage are handed to delegate properties.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
''' <summary>
'''كشف مصنعيات فني واحد مع تفاصيل الهوية للدخول (فاتورة أو يومية مباشرة) حسب SourceKind.
''' </summary>
Public Class FrmMarbleWorkerStatement
    ''' <summary>
    ''' Configure replaces this catalog, and a Nothing argument becomes an empty catalog, so later
    ''' lookups never dereference Nothing.
    ''' </summary>
    Private _catalog As New VelratoMarbleCatalog
    ''' <summary>
    ''' Only Configure sets this flag to True. A failed authorization check clears it, after which
    ''' every handler returns early until Configure runs again.
    ''' </summary>
    Private _authorized As Boolean
    ''' <summary>
    ''' Blocks a second lookup dialog from opening while one is open, and stops Escape from closing
    ''' the form during a lookup.
    ''' </summary>
    Private _lookupOpen As Boolean
    Private _request As System.Threading.CancellationTokenSource
    ''' <summary>
    ''' CancelRequest increments this counter, and each search captures its value. A search whose
    ''' captured value no longer matches has been superseded and must not touch the UI.
    ''' </summary>
    Private _requestVersion As Integer
    ''' <summary>
    ''' Captured in Configure. Any later difference from the workspace's current scope identity
    ''' invalidates the form.
    ''' </summary>
    Private _scope As String
    Private _closing As Boolean
    ''' <summary>
    ''' Called with the technician ID, the start date, the end date and a cancellation token. The
    ''' form owns the returned table: it disposes it when the result is stale or when the grid's
    ''' data is replaced.
    ''' </summary>
    Public Property LoadStatementAsync As Func(Of Long, DateTime, DateTime, Threading.CancellationToken, Task(Of DataTable))
    Public Property OpenTechnicianAccount As Action(Of Long)
    Public Property OpenInvoice As Action(Of Long, Long)
    Public Property OpenJournal As Action(Of Long, Long)
    ''' <summary>
    ''' A True result tells the form to reload the statement.
    ''' </summary>
    Public Property RegisterDailyWage As Func(Of Long, Boolean)
    ''' <summary>
    ''' When set, this delegate replaces the built-in grid print preview.
    ''' </summary>
    Public Property PrintStatement As Action(Of DataTable, Long, String, DateTime, DateTime)
    Public Property ReportError As Action(Of Exception)
    ''' <summary>
    ''' When set, this host check replaces the built-in CanViewWages test. It signals denial by
    ''' throwing, because the surrounding Catch treats any exception as denial.
    ''' </summary>
    Public Property RequireCurrentAuthorization As Action
    Private _shell As SilaReportShellBinder
    ''' <summary>
    ''' Re-checks the current user and scope before each UI operation.
    ''' </summary>
    Private Function EnsureCurrentMarbleAuthorization() As Boolean
        Try
            If _closing OrElse IsDisposed OrElse Disposing OrElse Not _authorized OrElse
               _scope <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then
                Throw New UnauthorizedAccessException("تغيرت جلسة كشف الفني؛ افتحه من جديد.")
            End If
            If RequireCurrentAuthorization IsNot Nothing Then
                RequireCurrentAuthorization.Invoke()
            ElseIf Not SilaMarbleRuntime.CanViewWages() Then
                Throw New UnauthorizedAccessException("لا تملك صلاحية عرض أجور الفنيين.")
            End If
            Return True
        Catch ex As Exception
            ' Any exception lands here, including one thrown by the host's check. The form then
            ' cancels the running search, disposes the shown table and disables every action, so
            ' the user must reopen it.
            CancelRequest()
            _authorized = False
            Dim oldDataTable = TryCast(GridControlStatement.DataSource, DataTable)
            GridControlStatement.DataSource = Nothing
            oldDataTable?.Dispose()
            LblTotal.Text = "أعد فتح كشف الفني بعد التحقق من الصلاحيات"
            BtnSearch.Enabled = False
            BtnPrint.Enabled = False
            BtnAccount.Enabled = False
            BtnDailyWage.Enabled = False
            ReportError?.Invoke(ex)
            Return False
        End Try
    End Function
    Public Sub New()
        InitializeComponent()
        ' The default period runs from the first day of the current month to today.
        PeriodFrom.DateTime = New Date(DateTime.Today.Year, DateTime.Today.Month, 1)
        PeriodTo.DateTime = DateTime.Today
        EnsureReportShell()
    End Sub
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            ' The Nothing check ensures the shell is bound only once.
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, PanelBottom, Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(GridControlStatement)
        End If
    End Sub
    ''' <summary>
    ''' Must run before any search. With showWages False, the wage columns are hidden and also
    ''' removed from the column customization form, so the user cannot show them again. The default
    ''' technicianTreeID of 0 preselects no one unless the catalog contains a rate with ID 0.
    ''' </summary>
    Public Sub Configure(catalog As VelratoMarbleCatalog, showWages As Boolean, Optional technicianTreeID As Long = 0)
        _catalog = If(catalog, New VelratoMarbleCatalog)
        _authorized = showWages
        _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        BtnSearch.Visible = showWages
        BtnPrint.Visible = showWages
        BtnAccount.Visible = showWages
        BtnDailyWage.Visible = showWages
        colWageRate.Visible = showWages
        colWageAmount.Visible = showWages
        colNetServiceAmount.Visible = showWages
        colWageRate.OptionsColumn.ShowInCustomizationForm = showWages
        colWageAmount.OptionsColumn.ShowInCustomizationForm = showWages
        colNetServiceAmount.OptionsColumn.ShowInCustomizationForm = showWages
        If Not showWages Then
            GridControlStatement.DataSource = Nothing
            LblTotal.Text = "لا تملك صلاحية عرض أجور الفنيين"
            Return
        End If

        LblTotal.Text = BaseTotalCaption(0D, 0)

        Dim firstWorker = _catalog.TechnicianRates.FirstOrDefault(Function(x) x.TechnicianTreeID = technicianTreeID)
        If firstWorker IsNot Nothing Then
            WorkerID.Text = firstWorker.TechnicianTreeID.ToString(CultureInfo.InvariantCulture)
            WorkerName.Text = firstWorker.TechnicianName
        End If
    End Sub
    ''' <summary>
    ''' The Delete button clears the selection; any other editor button opens the lookup.
    ''' </summary>
    Private Sub WorkerButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles WorkerName.ButtonClick
        If e.Button.Kind = ButtonPredefines.Delete Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ClearWorker()
        Else
            ChooseWorker()
        End If
    End Sub
    Private Sub ClearWorker()
        ' Cancelling first ensures a pending result for the previous technician cannot land after
        ' the clear.
        CancelRequest()
        WorkerID.Text = ""
        WorkerName.Text = ""
        GridControlStatement.DataSource = Nothing
        LblTotal.Text = BaseTotalCaption(0D, 0)
    End Sub
    Private Sub ChooseWorker()
        If _lookupOpen OrElse Not _authorized Then Return
        ' Builds the allowed IDs as distinct positive values; for example, rates for 12, 12, 0 and
        ' 7 give [12, 7].
        Dim allowedWorkers = _catalog.TechnicianRates.
            Select(Function(x) x.TechnicianTreeID).
            Where(Function(x) x > 0).Distinct().ToArray()
        If allowedWorkers.Length = 0 Then
            XtraMessageBox.Show(Me, "لا يوجد فنيو مصنعيات معرّفون بعد.", "مصنعيات الفني", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        _lookupOpen = True
        Try
            Using frm As New FrmSearchTree
                frm.AllowedAccountRoots = allowedWorkers
                frm.RequireLeafAccount = True
                ' The IDs are numbers formatted with the invariant culture, giving for example "
                ' WHERE a.TreeID IN (12,7)".
                frm.SQLConditional = " WHERE a.TreeID IN (" & String.Join(",", allowedWorkers.Select(Function(x) x.ToString(CultureInfo.InvariantCulture))) & ")"
                frm.PrepareForDialog(Nothing)
                frm.ShowDialog(Me)
                ' A result of 0 (nothing chosen) or an ID outside the allowed list is ignored.
                ' Returning inside the Using still runs the Finally that resets _lookupOpen.
                If frm.TreeID = 0 OrElse Not allowedWorkers.Contains(frm.TreeID) Then Return
                ClearWorker()
                WorkerID.Text = frm.TreeID.ToString(CultureInfo.InvariantCulture)
                WorkerName.Text = frm.TreeName
            End Using
        Finally
            _lookupOpen = False
        End Try
    End Sub
    Private Sub WorkerKeys(sender As Object, e As KeyEventArgs) Handles WorkerName.KeyDown
        ' Delete and Backspace clear the whole selection instead of editing the text. Up, Down, or
        ' Enter on an empty box opens the lookup.
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            ClearWorker()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse
            (e.KeyCode = Keys.Enter AndAlso WorkerName.Text = "") Then
            ChooseWorker()
            e.Handled = True
        End If
    End Sub
    Private Sub CancelRequest()
        ' The counter is incremented even when no request exists, so any search still awaiting its
        ' result will fail its version check.
        Threading.Interlocked.Increment(_requestVersion)
        If _request Is Nothing Then Return
        _request.Cancel()
        _request.Dispose()
        _request = Nothing
    End Sub
    ''' <summary>
    ''' A result still applies only when the form is open, no newer request exists, authorization
    ''' and scope are unchanged, and the worker box still shows the same ID.
    ''' </summary>
    Private Function IsCurrent(version As Integer, worker As Long) As Boolean
        Return Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso version = _requestVersion AndAlso
            _authorized AndAlso _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() AndAlso
            CLng(OBJ.ToDec(WorkerID.Text, Nothing)) = worker
    End Function
    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Printing needs data in the grid; without it the click does nothing.
        If Not EnsureCurrentMarbleAuthorization() OrElse Not _authorized OrElse
           GridControlStatement.DataSource Is Nothing Then Return
        If PrintStatement IsNot Nothing Then
            PrintStatement.Invoke(TryCast(GridControlStatement.DataSource, DataTable),
                    CLng(OBJ.ToDec(WorkerID.Text, Nothing)), WorkerName.Text,
                    PeriodFrom.DateTime.Date, PeriodTo.DateTime.Date)
        Else
            ' The built-in preview adds the technician and the period as filter lines; dates use
            ' the invariant yyyy-MM-dd format.
            Dim report As New VelratoReportFrameInfo With {
                .Title = SilaGridPrint.TitleFromCaption(Text),
                .PrintedBy = Convert.ToString(UserCaption),
                .PrintedAt = Now
            }
            If WorkerName.Text.Trim.Length > 0 Then
                report.FilterLines.Add("الفني: " & WorkerName.Text.Trim)
            End If
            report.FilterLines.Add("من تاريخ: " & PeriodFrom.DateTime.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            report.FilterLines.Add("إلى تاريخ: " & PeriodTo.DateTime.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))

            Dim table = TryCast(GridControlStatement.DataSource, DataTable)
            ' The total is recomputed from the table's WageAmount column, so a table without that
            ' column prints with no totals.
            If table IsNot Nothing AndAlso table.Columns.Contains("WageAmount") Then
                Dim grandTotal As Decimal
                For Each row As DataRow In table.Rows
                    grandTotal += OBJ.ToDec(row("WageAmount"), Nothing)
                Next
                report.AddTotal("إجمالي الكشف", "أجر الفني", grandTotal.ToString("n3"), Nothing)
                report.AddTotal("إجمالي الكشف", "عدد العمليات", table.Rows.Count.ToString("n0"), Nothing)
            End If
            SilaGridPrint.ShowPreview(GridControlStatement, report)
        End If
    End Sub
    Private Sub AccountClick(sender As Object, e As EventArgs) Handles BtnAccount.Click
        If Not EnsureCurrentMarbleAuthorization() Then Return
        Dim technicianID = CLng(OBJ.ToDec(WorkerID.Text, Nothing))
        If _authorized AndAlso technicianID > 0 AndAlso OpenTechnicianAccount IsNot Nothing Then
            OpenTechnicianAccount.Invoke(technicianID)
        End If
    End Sub
    ''' <summary>
    ''' For amount 1234.5 and a count of 3, the text contains "1,234.500" and "3", with number
    ''' formatting from the current culture.
    ''' </summary>
    Private Function BaseTotalCaption(amount As Decimal, operationCount As Integer) As String
        Return "إجمالي أجر الفني : " & amount.ToString("n3") & " · عدد العمليات : " & operationCount.ToString()
    End Function
    Private Sub DailyWageClick(sender As Object, e As EventArgs) Handles BtnDailyWage.Click
        If Not EnsureCurrentMarbleAuthorization() OrElse Not _authorized OrElse
           Not BtnDailyWage.Enabled OrElse RegisterDailyWage Is Nothing OrElse
           _scope <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then Return

        Dim technicianID = CLng(OBJ.ToDec(WorkerID.Text, Nothing))
        ' With no technician chosen, the lookup opens first. If it is cancelled the ID stays 0,
        ' and nothing is registered.
        If technicianID <= 0 Then
            ChooseWorker()
            technicianID = CLng(OBJ.ToDec(WorkerID.Text, Nothing))
        End If

        If technicianID > 0 Then
            Try
                ' SearchClick is an Async Sub, so the reload starts here but is not awaited.
                If RegisterDailyWage(technicianID) AndAlso Not _closing AndAlso _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then
                    SearchClick(Nothing, EventArgs.Empty)
                End If
            Catch ex As Exception
                ReportError?.Invoke(ex)
                XtraMessageBox.Show(Me, "تعذر تسجيل اليومية. راجع إعداد حساب المصروف ودفتر القيود.", "يومية الفني", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub
    Private Sub InvoiceDoubleClick(sender As Object, e As EventArgs) Handles GridControlStatement.DoubleClick
        If Not EnsureCurrentMarbleAuthorization() OrElse Not _authorized OrElse
           _scope <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then Return
        Dim row = GridViewStatement.GetFocusedDataRow
        If row Is Nothing Then Return
        ' An invoice link needs both IDs above zero, and a missing column counts as zero. Without
        ' one, the row falls back to its journal entry if that entry has both IDs.
        Dim fatoraID = If(row.Table.Columns.Contains("FatoraID"), CLng(OBJ.ToDec(row("FatoraID"), Nothing)), 0L)
        Dim sheetID = If(row.Table.Columns.Contains("SheetID"), CLng(OBJ.ToDec(row("SheetID"), Nothing)), 0L)
        If fatoraID > 0 AndAlso sheetID > 0 Then
            OpenInvoice?.Invoke(fatoraID, sheetID)
            Return
        End If

        Dim qaidID = If(row.Table.Columns.Contains("QaidID"), CLng(OBJ.ToDec(row("QaidID"), Nothing)), 0L)
        Dim vsheet = If(row.Table.Columns.Contains("JournalSheetID"), CLng(OBJ.ToDec(row("JournalSheetID"), Nothing)), 0L)
        If qaidID > 0 AndAlso vsheet > 0 Then OpenJournal?.Invoke(qaidID, vsheet)
    End Sub
    Private Sub StatementClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Setting the flag before cancelling makes any result that completes after closing get
        ' discarded.
        _closing = True
        CancelRequest()
    End Sub
    Private Sub FormKeys(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso Not _lookupOpen AndAlso VelratoEscClose.ShouldClose(Me) Then Me.Close()
    End Sub
    Private Async Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        If Not EnsureCurrentMarbleAuthorization() OrElse Not _authorized OrElse LoadStatementAsync Is Nothing Then Return
        Dim worker = CLng(OBJ.ToDec(WorkerID.Text, Nothing))
        If worker <= 0 Then
            XtraMessageBox.Show(Me, "اختر الفني أولًا.", "مصنعيات الفني",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If PeriodFrom.DateTime.Date > PeriodTo.DateTime.Date Then
            XtraMessageBox.Show(Me, "تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.", "مصنعيات الفني",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Cancelling bumps the version, and the new value is captured so this search can later
        ' tell whether it is still the latest.
        CancelRequest()
        _request = New Threading.CancellationTokenSource
        Dim version = _requestVersion
        Dim token = _request.Token
        Dim fromDate = PeriodFrom.DateTime.Date
        Dim toDate = PeriodTo.DateTime.Date
        ' The filter and all buttons stay disabled until the Finally of the newest request
        ' re-enables them.
        GroupFilter.Enabled = False
        BtnSearch.Enabled = False
        BtnPrint.Enabled = False
        BtnAccount.Enabled = False
        BtnDailyWage.Enabled = False
        Try
            Dim table = Await LoadStatementAsync(worker, fromDate, toDate, token)
            ' The first check re-runs the full authorization, which on failure also resets the
            ' form. The second rejects a result for a superseded request or a changed technician.
            ' A rejected table is disposed because no one else holds it.
            If token.IsCancellationRequested OrElse _closing OrElse IsDisposed OrElse Disposing OrElse
               Not EnsureCurrentMarbleAuthorization() Then
                table?.Dispose()
                Return
            End If
            If token.IsCancellationRequested OrElse Not IsCurrent(version, worker) Then
                table?.Dispose()
                Return
            End If
            GridViewStatement.BeginDataUpdate()
            Try
                ' The old table is disposed only after the grid points at the new one, so the grid
                ' never binds to a disposed table.
                Dim oldDataTable = TryCast(GridControlStatement.DataSource, DataTable)
                GridControlStatement.DataSource = table
                oldDataTable?.Dispose()
            Finally
                GridViewStatement.EndDataUpdate()
            End Try
            Dim grandTotal As Decimal
            If table IsNot Nothing AndAlso table.Columns.Contains("WageAmount") Then
                For Each row As DataRow In table.Rows
                    grandTotal += OBJ.ToDec(row("WageAmount"), Nothing)
                Next
            End If
            LblTotal.Text = BaseTotalCaption(grandTotal, If(table Is Nothing, 0, table.Rows.Count))
        Catch ex As OperationCanceledException
            ' latest request is responsible for releasing the busy state
        Catch ex As Exception
            ' Every error is reported, but the message box appears only when this request is still
            ' the current one.
            ReportError?.Invoke(ex)
            If IsCurrent(version, worker) Then
                XtraMessageBox.Show(Me, "تعذر تحميل كشف المصنعيات. النتائج السابقة ليست كشفًا محدثًا.",
                                    "مصنعيات الفني", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Finally
            ' Only the latest request restores the controls, so a superseded search never
            ' re-enables them while a newer load is running; the buttons follow the current
            ' authorization flag.
            If Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso version = _requestVersion Then
                GroupFilter.Enabled = True
                BtnSearch.Enabled = _authorized
                BtnPrint.Enabled = _authorized
                BtnAccount.Enabled = _authorized
                BtnDailyWage.Enabled = _authorized
            End If
        End Try
    End Sub

End Class
