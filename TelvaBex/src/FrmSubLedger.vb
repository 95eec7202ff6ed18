' Loads sub-ledger data for the selected control accounts into four grids: ledger, aging, a
' reconciliation summary and a checks list. On Shown the form checks permissions and schema, loads
' the control accounts and fills the filter editors, then closes itself if any step throws.
' ShowReport copies the filter values into locals, runs the four service loads one after another
' off the UI thread, binds the results and caches the scope, end date and cost center.
' AgingBasisChanged reuses that cache to rebuild only the aging grid. The _busy flag and SetBusy
' stop a second load from starting while one is running.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmSubLedger

#Region "State"

    ''' <summary>
    ''' Control accounts loaded once on Shown; the type and account filters only narrow this list
    ''' and never reload it.
    ''' </summary>
    Private _controls As New List(Of SilaSubLedgerControl)
    ''' <summary>
    ''' Opening-balance mode passed to every report load as openFrom; FormShown replaces it with
    ''' ChartMode(), so the initial 2 only holds before then.
    ''' </summary>
    Private _chartMode As Integer = 2
    ''' <summary>
    ''' True while an async load runs; ShowReport, AgingBasisChanged, TabChanged and the cost-center
    ''' button all return early when it is set.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' When True, TreeCostName stays disabled even after SetBusy(False) re-enables the other
    ''' filters.
    ''' </summary>
    Private _costLocked As Boolean
    ''' <summary>
    ''' Inputs of the last successful report; _lastScope is Nothing before the first load and after
    ''' an empty scope, which turns off the aging-only reload.
    ''' </summary>
    Private _lastScope As List(Of SilaSubLedgerControl)
    Private _lastTo As Date
    Private _lastCost As Long

    ''' <summary>
    ''' Status texts built after each load; ShowTabStatus picks one by tab, and an empty text means
    ''' there is nothing to show yet.
    ''' </summary>
    Private _ledgerStatus As String = ""
    Private _agingStatus As String = ""

    Private _shell As SilaReportShellBinder

    ''' <summary>
    ''' Creates the binder at most once; the constructor, ProcessCmdKey and PrintActive all call
    ''' this, so _shell is never Nothing where it is used.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnShow, Commands, Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(LedgerGrid)
        End If
    End Sub

    ''' <summary>
    ''' The shell gets the first chance at each command key; only keys it does not handle reach the
    ''' base form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#End Region

#Region "Open"

    ''' <summary>
    ''' When set before the form is shown, it opens on the checks tab and loads the report at once.
    ''' </summary>
    Public Property OpenChecksFirst As Boolean

    Public Sub New()
        InitializeComponent()
        EnsureReportShell()
    End Sub

    ''' <summary>
    ''' Permission and schema failures are thrown as exceptions so the single Catch reports them and
    ''' closes the form; a form that stays open therefore has at least one control account.
    ''' </summary>
    Private Sub FormShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If Not GlobalVariables.FormAccess("الحسابات", False) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedger", True) Then
                Throw New System.UnauthorizedAccessException("ليس لديك ترخيص أو صلاحية تقرير الأستاذ المساعد.")
            End If

            If Not SilaSubLedgerSettings.SchemaReady(TelvaBexModule.OBJ.SQLconn.ConnectionString) Then
                Throw New System.InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة الأستاذ المساعد.")
            End If

            _chartMode = SilaSubLedgerControlService.ChartMode()
            _controls = SilaSubLedgerControlService.LoadControls(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            If _controls.Count = 0 Then
                Throw New System.InvalidOperationException("لا توجد حسابات إجمالية مسجلة. سجّلها من «إعداد الأستاذ المساعد».")
            End If

            ' Item 0 is the "all" entry; SelectedTypeControls and ScopeControls treat
            ' SelectedIndex <= 0 as no type filter, so it must stay first.
            TypeEditor.Properties.Items.Clear()
            TypeEditor.Properties.Items.Add("الكل")
            TypeEditor.Properties.Items.AddRange(SilaSubLedgerControlService.PresentTypeCaptions(_controls))
            TypeEditor.SelectedIndex = 0
            BindControlEditor()

            ' The party grouping option is shown only when party linking is active.
            Dim trackParty As Boolean = VelratoPartyLinkService.Active()
            ChGroupByParty.Visible = trackParty
            SilaReportDimensions.ApplyLayoutItem(ReportLayoutChGroupByParty, trackParty)

            AgingBasisEditor.SelectedIndex = 0
            ' Default period runs from January 1 of the current year to today.
            FromDate.EditValue = New Date(Date.Today.Year, 1, 1)
            ToDate.EditValue = Date.Today

            ' Pre-fills the user's default cost center only when the user record has a nonzero
            ' TreeCostID; the ID is formatted from a Long before it goes into the name lookup.
            If TelvaBexModule.UserDr IsNot Nothing AndAlso
               TelvaBexModule.UserDr.Table.Columns.Contains("TreeCostID") AndAlso
               CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("TreeCostID"), Nothing)) <> 0 Then
                TreeCostID.Text = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("TreeCostID"), Nothing)).ToString(Globalization.CultureInfo.InvariantCulture)
                TreeCostName.Text = Convert.ToString(TelvaBexModule.OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & TreeCostID.Text, "TreeCostName"))
            End If
            ' Locked when the user lacks cost-center form access or the user record has
            ' ChangeTreeCost = 0; if that column is missing, only the access check applies.
            _costLocked = Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse
                          (TelvaBexModule.UserDr IsNot Nothing AndAlso
                           TelvaBexModule.UserDr.Table.Columns.Contains("ChangeTreeCost") AndAlso
                           CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("ChangeTreeCost"), Nothing)) = 0)
            TreeCostName.Enabled = Not _costLocked
            SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)

            ' PerformClick starts the async ShowReport after all filters above are set, so the
            ' first load uses these defaults.
            If OpenChecksFirst Then
                Tabs.SelectedTabPage = CheckPage
                BtnShow.PerformClick()
            End If
        Catch ex As Exception
            ' Any setup failure is shown to the user and the form closes instead of staying open
            ' half-initialized.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSubLedger.FormShown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the full list when the type is "all" or nothing is selected, otherwise a new list
    ''' filtered by the party type mapped from the caption.
    ''' </summary>
    Private Function SelectedTypeControls() As List(Of SilaSubLedgerControl)
        Dim partyType As String

        If TypeEditor.SelectedIndex <= 0 Then
            Return _controls
        End If
        partyType = SilaSubLedgerControlService.PartyTypeFromCaption(Convert.ToString(TypeEditor.EditValue, Globalization.CultureInfo.InvariantCulture))
        Return _controls.Where(Function(c) c.PartyType = partyType).ToList()
    End Function

    ''' <summary>
    ''' Binds only TreeID and DisplayName; ScopeControls and TypeChanged compare the editor's value
    ''' against TreeID.
    ''' </summary>
    Private Sub BindControlEditor()
        ControlEditor.Properties.DataSource = SelectedTypeControls() _
            .Select(Function(c) New With {.TreeID = c.TreeID, .DisplayName = c.DisplayName}) _
            .ToList()
    End Sub

    ''' <summary>
    ''' Clears a selected account that does not belong to the new type before rebinding; otherwise
    ''' ScopeControls would combine that account with a different type and return an empty scope.
    ''' </summary>
    Private Sub TypeChanged(sender As Object, e As EventArgs) Handles TypeEditor.SelectedIndexChanged
        Dim typeControls As List(Of SilaSubLedgerControl)

        ' Does nothing while no accounts are loaded.
        If _controls Is Nothing OrElse _controls.Count = 0 Then Return
        typeControls = SelectedTypeControls()
        If ControlEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(ControlEditor.EditValue) Then
            Dim selectedId As Long = Convert.ToInt64(ControlEditor.EditValue, Globalization.CultureInfo.InvariantCulture)
            If Not typeControls.Any(Function(c) c.TreeID = selectedId) Then ControlEditor.EditValue = Nothing
        End If
        BindControlEditor()
    End Sub

#End Region

#Region "Filters"

    ''' <summary>
    ''' Applies the account and type filters together. Example: account 5 of type A is selected and
    ''' type B is chosen, so the result is empty and ShowReport reports that no accounts match.
    ''' </summary>
    Private Function ScopeControls() As List(Of SilaSubLedgerControl)
        Dim result As IEnumerable(Of SilaSubLedgerControl) = _controls
        Dim typeCaption As String

        If ControlEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(ControlEditor.EditValue) Then
            Dim selectedId As Long = Convert.ToInt64(ControlEditor.EditValue, Globalization.CultureInfo.InvariantCulture)
            result = result.Where(Function(c) c.TreeID = selectedId)
        End If
        typeCaption = If(TypeEditor.SelectedIndex <= 0, "", Convert.ToString(TypeEditor.EditValue, Globalization.CultureInfo.InvariantCulture))
        If typeCaption <> "" Then
            Dim partyType As String = SilaSubLedgerControlService.PartyTypeFromCaption(typeCaption)
            result = result.Where(Function(c) c.PartyType = partyType)
        End If
        Return result.ToList()
    End Function

    ''' <summary>
    ''' Editor index 1 maps to basis 1; every other index, including -1, maps to 0.
    ''' </summary>
    Private Function AgingBasis() As Integer
        Return If(AgingBasisEditor.SelectedIndex = 1, 1, 0)
    End Function

#End Region

#Region "Grids"

    ''' <summary>
    ''' Attaches party columns when linking is active, binds the table, applies grouping and then
    ''' forces a resize so auto width is recalculated for the new columns.
    ''' </summary>
    Private Sub BindAging(aging As DataTable)
        If VelratoPartyLinkService.Active() Then
            SilaSubLedgerReportService.AttachPartyColumns(aging, VelratoPartyLinkService.LeafOwnerMap(TelvaBexModule.OBJ.SQLconn.ConnectionString))
        End If
        AgingGrid.DataSource = aging
        ApplyPartyGrouping(AgingView)
        AgingView.ExpandAllGroups()
        AgingGridResize(AgingGrid, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Turns auto width on only when the grid is wide enough for every visible column at its
    ''' MinWidth plus the scroll bar and 6 pixels. Example: five columns at MinWidth 95 and a
    ''' 17-pixel scroll bar need 475+17+6 = 498 pixels; below that, columns keep their widths and
    ''' the grid scrolls.
    ''' </summary>
    Private Sub AgingGridResize(sender As Object, e As EventArgs) Handles AgingGrid.Resize
        If AgingView Is Nothing OrElse AgingGrid Is Nothing Then Return
        Dim totalWidth As Integer = (From c As DevExpress.XtraGrid.Columns.GridColumn In AgingView.VisibleColumns Select c.MinWidth).Sum() + SystemInformation.VerticalScrollBarWidth + 6
        Dim fit As Boolean = AgingGrid.ClientSize.Width >= totalWidth
        ' Assigned only when the value differs from the current setting.
        If AgingView.OptionsView.ColumnAutoWidth <> fit Then
            AgingView.OptionsView.ColumnAutoWidth = fit
        End If
    End Sub

    ''' <summary>
    ''' Counts all rows, rows whose D180 plus Over180 is positive, and rows with positive OverLimit.
    ''' Each row needs non-null values in those three columns for the conversions to succeed. The
    ''' credit-limit clause is added only when its count is above zero.
    ''' </summary>
    Private Shared Function AgingStatus(aging As DataTable, toValue As Date) As String
        Dim rows = aging.AsEnumerable().ToList()
        Dim overdue = rows.Where(Function(r) Convert.ToDecimal(r("D180"), Globalization.CultureInfo.InvariantCulture) + Convert.ToDecimal(r("Over180"), Globalization.CultureInfo.InvariantCulture) > 0).Count()
        Dim overCredit = rows.Where(Function(r) Convert.ToDecimal(r("OverLimit"), Globalization.CultureInfo.InvariantCulture) > 0).Count()

        Return "أعمار الديون حتى " & toValue.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ": حسابات برصيد مفتوح " & rows.Count.ToString("n0", Globalization.CultureInfo.CurrentCulture) &
               "، منها بديون أقدم من 90 يومًا " & overdue.ToString("n0", Globalization.CultureInfo.CurrentCulture) &
               If(overCredit > 0, "، وتجاوزت الحد الائتماني " & overCredit.ToString("n0", Globalization.CultureInfo.CurrentCulture), "") & "."
    End Function

    ''' <summary>
    ''' Leaves the current label text alone when the chosen status is empty, so a loading or error
    ''' message stays visible; every tab except aging shows the ledger status.
    ''' </summary>
    Private Sub ShowTabStatus()
        Dim status = If(Tabs.SelectedTabPage Is AgingPage, _agingStatus, _ledgerStatus)
        If status <> "" Then StatusLabel.Text = status
    End Sub

    ''' <summary>
    ''' Skipped during a load so the loading message is not overwritten.
    ''' </summary>
    Private Sub TabChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        If _busy Then Return
        ShowTabStatus()
    End Sub

#End Region

#Region "Grouping"

    ''' <summary>
    ''' With party grouping, rows group by PartyName and then ControlName; without it, PartyName is
    ''' hidden and ungrouped and ControlName is the only group level. The view must contain both
    ''' columns.
    ''' </summary>
    Private Sub ApplyPartyGrouping(view As GridView)
        Dim trackParty As Boolean = ChGroupByParty.Checked AndAlso VelratoPartyLinkService.Active()
        Dim partyColumn = view.Columns.ColumnByFieldName("PartyName")
        partyColumn.GroupIndex = If(trackParty, 0, -1)
        partyColumn.Visible = trackParty
        view.Columns.ColumnByFieldName("ControlName").GroupIndex = If(trackParty, 1, 0)
        view.ExpandAllGroups()
    End Sub

    ''' <summary>
    ''' Regroups both grids in place without reloading data.
    ''' </summary>
    Private Sub GroupByPartyChanged(sender As Object, e As EventArgs) Handles ChGroupByParty.CheckedChanged
        ApplyPartyGrouping(LedgerView)
        ApplyPartyGrouping(AgingView)
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' TreeCostName is handled separately so that unlocking after a load never enables it for a
    ''' locked user.
    ''' </summary>
    Private Sub SetBusy(busy As Boolean)
        For Each ctl As System.Windows.Forms.Control In New System.Windows.Forms.Control() {BtnShow, BtnStatement, BtnPrint, BtnExcel,
                         ControlEditor, TypeEditor, FromDate, ToDate, AgingBasisEditor, ChGroupByParty}
            ctl.Enabled = Not busy
        Next
        TreeCostName.Enabled = Not busy AndAlso Not _costLocked
    End Sub

    ''' <summary>
    ''' Any tab other than checks or aging maps to the ledger grid.
    ''' </summary>
    Private Function ActiveGrid() As DevExpress.XtraGrid.GridControl
        If Tabs.SelectedTabPage Is CheckPage Then Return ChecksGrid
        If Tabs.SelectedTabPage Is AgingPage Then Return AgingGrid
        Return LedgerGrid
    End Function

    ''' <summary>
    ''' Opens the movement form for the focused row's TreeID; the row's table must have a TreeID
    ''' column, and a TreeID of 0 or less does nothing. Permission is checked each time the form is
    ''' opened.
    ''' </summary>
    Private Sub OpenStatement(sender As Object, e As EventArgs) Handles BtnStatement.Click
        Dim view As GridView = If(Tabs.SelectedTabPage Is CheckPage, ChecksView,
                              If(Tabs.SelectedTabPage Is AgingPage, AgingView, LedgerView))
        Dim dr = view.GetFocusedDataRow()
        Dim treeId As Long

        If dr Is Nothing Then
            StatusLabel.Text = "اختر حسابًا من الشبكة أولًا."
            Return
        End If

        treeId = Convert.ToInt64(dr("TreeID"), Globalization.CultureInfo.InvariantCulture)
        If treeId > 0 Then
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", True) Then
                XtraMessageBox.Show(Me, "عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Using frm As New FrmTreeHaraka()
                frm.SelectedTreeID = treeId
                frm.MinimizeBox = False
                frm.ShowDialog(Me)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Negative row handles, such as group rows, are ignored, so only data rows open a statement.
    ''' </summary>
    Private Sub LedgerDoubleClick(sender As Object, e As EventArgs) Handles LedgerView.DoubleClick, AgingView.DoubleClick
        If DirectCast(sender, GridView).FocusedRowHandle < 0 Then Return
        BtnStatement.PerformClick()
    End Sub

    ''' <summary>
    ''' Refuses to print before a report is bound. The filter lines come from the shell's applied
    ''' filter title when there is one, otherwise from a fresh capture. The aging tab adds its basis
    ''' line, and the history entry is written after the preview.
    ''' </summary>
    Private Sub PrintActive(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim grid = ActiveGrid()
        Dim info As VelratoReportFrameInfo

        If grid.DataSource Is Nothing Then
            StatusLabel.Text = "اعرض التقرير أولًا."
            Return
        End If
        info = New VelratoReportFrameInfo With {
            .Title = "دفتر الأستاذ المساعد - " & SilaGridPrint.TitleFromCaption(Tabs.SelectedTabPage.Text),
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now
        }
        EnsureReportShell()
        info.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        If Tabs.SelectedTabPage Is AgingPage Then info.FilterLines.Add("أساس العمر: " & AgingBasisEditor.Text.Trim())
        SilaGridPrint.ShowPreview(grid, info)
        TelvaBexModule.SetUserHistory(0, 0, "طباعة دفتر الأستاذ المساعد", Tabs.SelectedTabPage.Text)
    End Sub

    ''' <summary>
    ''' The file name combines the tab caption with the current timestamp; history is logged only
    ''' when the user confirms the save.
    ''' </summary>
    Private Sub ExportActive(sender As Object, e As EventArgs) Handles BtnExcel.Click
        Dim grid = ActiveGrid()
        If grid.DataSource Is Nothing Then
            StatusLabel.Text = "اعرض التقرير أولًا."
            Return
        End If
        Using save As New SaveFileDialog() With {.Filter = "Excel|*.xlsx", .FileName = "دفتر الأستاذ المساعد-" & Tabs.SelectedTabPage.Text & "-" & Date.Now.ToString("yyyyMMdd-HHmm", Globalization.CultureInfo.InvariantCulture) & ".xlsx"}
            If save.ShowDialog(Me) = DialogResult.OK Then
                grid.ExportToXlsx(save.FileName)
                StatusLabel.Text = "صُدّر الملف: " & save.FileName
                TelvaBexModule.SetUserHistory(0, 0, "تصدير دفتر الأستاذ المساعد", Tabs.SelectedTabPage.Text)
            End If
        End Using
    End Sub

#End Region

#Region "Dialogs"

    ''' <summary>
    ''' The Delete button clears the account filter, widening the scope to every account of the
    ''' chosen type.
    ''' </summary>
    Private Sub ControlEditorButton(sender As Object, e As ButtonPressedEventArgs) Handles ControlEditor.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then ControlEditor.EditValue = Nothing
    End Sub

    ''' <summary>
    ''' Clearing sets the ID to "0", which ShowReport reads as no cost-center filter. A picker
    ''' result of 0 leaves the current selection unchanged.
    ''' </summary>
    Private Sub TreeCostNameButton(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If _busy OrElse _costLocked Then Return
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            TreeCostID.Text = "0"
            TreeCostName.Text = ""
        Else
            Using frm As New FrmTreeCost
                frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
                frm.ShowDialog(Me)
                If frm.ReturnedNo = 0 Then Exit Sub
                TreeCostID.Text = frm.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
                TreeCostName.Text = frm.ReturnedName
            End Using
        End If
    End Sub

    ''' <summary>
    ''' F11 runs the report only while BtnShow is enabled, which is false during a load.
    ''' </summary>
    Private Sub FormKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F11 AndAlso BtnShow.Enabled Then
            BtnShow.PerformClick()
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub CloseForm(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

#End Region

#Region "Load"

    ''' <summary>
    ''' Validates the period and builds the scope, then copies every input into locals on the UI
    ''' thread, because the Task.Run lambdas run off that thread. The four loads are awaited in
    ''' turn, so they run one after another rather than in parallel.
    ''' </summary>
    Private Async Sub ShowReport(sender As Object, e As EventArgs) Handles BtnShow.Click
        If _busy Then Return

        If FromDate.EditValue Is Nothing OrElse ToDate.EditValue Is Nothing OrElse FromDate.DateTime.Date > ToDate.DateTime.Date Then
            StatusLabel.Text = "حدد فترة صحيحة."
            Return
        End If

        ' An empty scope clears every grid and _lastScope, so an aging-basis change cannot reload
        ' with an outdated scope.
        Dim scope = ScopeControls()
        If scope.Count = 0 Then
            StatusLabel.Text = "لا توجد حسابات إجمالية مطابقة للنطاق."
            LedgerGrid.DataSource = Nothing
            AgingGrid.DataSource = Nothing
            SummaryGrid.DataSource = Nothing
            ChecksGrid.DataSource = Nothing
            _lastScope = Nothing
            Return
        End If

        Dim source As String = VelratoDocumentClassificationRuntime.DisplaySource(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        Dim dateFrom As Date = FromDate.DateTime.Date
        Dim asOf As Date = ToDate.DateTime.Date
        ' A cost center of 0 means no cost-center filter; the status text and the aging reload
        ' both carry this value.
        Dim treeCost As Long = CLng(TelvaBexModule.OBJ.ToDec(TreeCostID.Text, Nothing))
        Dim openFrom As Integer = _chartMode
        Dim basis As Integer = AgingBasis()

        _busy = True
        SetBusy(True)
        StatusLabel.Text = "جارٍ تحميل الأستاذ المساعد…"

        Try
            Dim ledger As DataTable = Await System.Threading.Tasks.Task.Run(Function() SilaSubLedgerReportService.LoadLedger(source, scope, openFrom, dateFrom, asOf, treeCost))
            Dim aging As DataTable = Await System.Threading.Tasks.Task.Run(Function() SilaSubLedgerReportService.LoadAging(source, scope, openFrom, asOf, basis, treeCost))
            Dim summary As DataTable = Await System.Threading.Tasks.Task.Run(Function() SilaSubLedgerReportService.LoadSummary(source, scope, openFrom, asOf))
            Dim checks As DataTable = Await System.Threading.Tasks.Task.Run(Function() SilaSubLedgerReportService.LoadChecks(source, scope, openFrom, asOf))
            ' If the form closed during the loads, Return still runs Finally, which resets _busy
            ' and skips SetBusy.
            If IsDisposed Then Return

            If VelratoPartyLinkService.Active() Then
                SilaSubLedgerReportService.AttachPartyColumns(ledger, VelratoPartyLinkService.LeafOwnerMap(source))
            End If
            LedgerGrid.DataSource = ledger
            ApplyPartyGrouping(LedgerView)
            LedgerView.ExpandAllGroups()

            BindAging(aging)
            SummaryGrid.DataSource = summary
            ChecksGrid.DataSource = checks

            ' Cached only after a successful load, so AgingBasisChanged uses the inputs the grids
            ' actually show; later filter edits have no effect until Show runs again.
            _lastScope = scope
            _lastTo = asOf
            _lastCost = treeCost

            ' Counts summary rows with a nonzero Difference. Example: three control accounts with
            ' one off by 0.5 gives mismatch = 1, and the status points the user to the
            ' reconciliation tab.
            Dim mismatch As Integer = summary.AsEnumerable().Count(Function(r) Convert.ToDecimal(r("Difference"), Globalization.CultureInfo.InvariantCulture) <> 0)
            _ledgerStatus = "الحسابات التحليلية: " & ledger.Rows.Count.ToString("n0", Globalization.CultureInfo.CurrentCulture) &
                            "، والحسابات الإجمالية: " & scope.Count & If(treeCost <> 0, " (مركز تكلفة محدد)", "") & ". " &
                            If(mismatch = 0, "المطابقة سليمة: رصيد كل حساب إجمالي يساوي مجموع حساباته التحليلية حتى " & asOf.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ".",
                               "يوجد فرق في " & mismatch & " حساب إجمالي؛ راجع تبويب «المطابقة».") &
                            If(checks.Rows.Count > 0, " بنود للمراجعة: " & checks.Rows.Count & ".", "")
            _agingStatus = AgingStatus(aging, asOf)
            ShowTabStatus()
            TelvaBexModule.SetUserHistory(0, 0, "عرض دفتر الأستاذ المساعد", dateFrom.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " - " & asOf.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " | حسابات: " & scope.Count)
        Catch ex As Exception
            ' Errors appear in the status label instead of a dialog; the check skips the label if
            ' the form is already disposed.
            If Not IsDisposed Then StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSubLedger.ShowReport", "تعذر تحميل التقرير: " & ex.Message)
        Finally
            ' Runs on every exit path, including the early Return after disposal.
            _busy = False
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds only the aging grid with the new basis, using the scope, date and cost center from
    ''' the last successful Show. It does nothing before the first load, which also covers the
    ''' SelectedIndex = 0 assignment in FormShown.
    ''' </summary>
    Private Async Sub AgingBasisChanged(sender As Object, e As EventArgs) Handles AgingBasisEditor.SelectedIndexChanged
        If _busy OrElse _lastScope Is Nothing Then Return

        Dim source As String = VelratoDocumentClassificationRuntime.DisplaySource(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        ' Copied into locals on the UI thread so the background lambda does not read form fields.
        Dim scopeSnapshot = _lastScope
        Dim asOfSnapshot As Date = _lastTo
        Dim costSnapshot As Long = _lastCost
        Dim openFrom As Integer = _chartMode
        Dim basis As Integer = AgingBasis()

        _busy = True
        SetBusy(True)
        StatusLabel.Text = "جارٍ حساب أعمار الديون…"

        Try
            Dim aging As DataTable = Await System.Threading.Tasks.Task.Run(Function() SilaSubLedgerReportService.LoadAging(source, scopeSnapshot, openFrom, asOfSnapshot, basis, costSnapshot))
            If IsDisposed Then Return
            BindAging(aging)
            _agingStatus = AgingStatus(aging, asOfSnapshot)
            StatusLabel.Text = _agingStatus
        Catch ex As Exception
            If Not IsDisposed Then StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSubLedger.AgingBasisChanged", "تعذر حساب أعمار الديون: " & ex.Message)
        Finally
            _busy = False
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

#End Region

#Region "Layout helpers"

    ''' <summary>
    ''' Reads the resource string as UTF-8 SVG markup.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Fixed padding and a bold 9.5-point caption font for every group box.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Read-only views with no group panel or indicator and no user grouping; grouping is set only
    ''' through ApplyPartyGrouping.
    ''' </summary>
    Private Shared Sub ConfigureReadOnlyView(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsCustomization.AllowGroup = False
        view.RowHeight = 26
    End Sub

    ''' <summary>
    ''' Visible columns get VisibleIndex = current column count, which keeps them in the order they
    ''' were added, plus a width and MinWidth; AgingGridResize sums those MinWidth values. Hidden
    ''' columns get neither and stay out of the customization form.
    ''' </summary>
    Private Shared Sub AddColumn(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal name As String, ByVal field As String, ByVal caption As String, ByVal width As Integer, ByVal minWidth As Integer, ByVal visible As Boolean)
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = name,
            .FieldName = field,
            .Caption = caption,
            .Visible = visible
        }
        If visible Then
            column.VisibleIndex = view.Columns.Count
            column.Width = width
            column.MinWidth = minWidth
        End If
        column.OptionsColumn.ShowInCustomizationForm = visible
        view.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Amount columns use width 105, MinWidth 95, three decimals, and a sum in both the footer and
    ''' each group. The column is looked up again by field name, so field names must be unique
    ''' within a view.
    ''' </summary>
    Private Shared Sub AddAmountColumn(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal name As String, ByVal field As String, ByVal caption As String)
        AddColumn(view, name, field, caption, 105, 95, True)
        Dim column As DevExpress.XtraGrid.Columns.GridColumn = view.Columns.ColumnByFieldName(field)
        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        column.DisplayFormat.FormatString = "n3"
        column.Summary.Add(DevExpress.Data.SummaryItemType.Sum, field, "{0:n3}")
        view.GroupSummary.Add(New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, field, column, "{0:n3}"))
    End Sub

    ''' <summary>
    ''' Centers text in the view-level appearances and in every existing column, so it must run
    ''' after the columns are added.
    ''' </summary>
    Private Shared Sub CenterGrid(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel, view.Appearance.GroupRow, view.Appearance.GroupFooter}
            With appearance
                .Options.UseTextOptions = True
                .TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                .TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End With
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                With appearance
                    .Options.UseTextOptions = True
                    .TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    .TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                End With
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every command button gets a height of 41, a light paint style and a 20x20 centered SVG icon
    ''' loaded from the given resource key.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
    End Sub

#End Region

End Class
