' Shows a trial balance and turns it into on-screen totals, a chart, rankings, a print preview and
' PDF or Excel files. On load the form checks access, fits itself to the screen, resets the
' filters and can preload one account. The loaded snapshot is narrowed by a saved leaf filter and
' the search text in SelectFilteredLeafRows, then bound as leaf or grouped rows in ApplyMode.
' RefreshOutputPresentation then builds an output from the rows the grid shows. Shared flags link
' the methods: _binding mutes handlers during code-driven edits, _stale marks the result invalid,
' _busy locks the editors, and _generation lets a file export notice a session change that
' happened while its dialog was open.
Imports DevExpress.Utils
Imports DevExpress.XtraDialogs
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel
Imports DevExpress.XtraBars.Docking2010.Views

Partial Public Class FrmMezanAlmoraja
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Fixture mode skips access checks, session capture and preloading entirely. Otherwise, a user
    ''' who lacks either form access or the legacy field permission gets a message and the form
    ''' closes before any setup runs.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If _fixtureMode Then Return

        If Not FormAccess(CStr(Tag), False) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("BarMezanAlmoraja", True) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("ليس لديك ترخيص أو صلاحية عرض ميزان المراجعة.", "ميزان المراجعة")
            Close()
            Return
        End If
        Dim wa = Screen.FromControl(Me).WorkingArea
        ' Clamps the form to the working area minus a margin. For example, a 1400-wide form on a
        ' 1366-wide working area becomes 1342 wide, while a smaller form keeps its size.
        Size = New Size(Math.Min(Width, wa.Width - 24), Math.Min(Height, wa.Height - 32))
        ' Sub-ledger availability is read once here, and the party option's visibility is derived
        ' from it immediately afterwards.
        _subLedgerCollapseAvailable = SilaSubLedgerSettings.IsEnabled()
        ChSubLedgerCollapse.Visible = _subLedgerCollapseAvailable
        SilaReportDimensions.ApplyLayoutItem(ReportLayoutChSubLedgerCollapse, _subLedgerCollapseAvailable)
        ApplyPartyCollapseVisibility()
        ResetFilters()
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        Call SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        ' The session key and connection string stored here are the baseline EnsureCurrentSession
        ' compares against. While the key is empty, that method accepts any session.
        _sessionKey = VelratoSessionContext.Current.CacheKey
        _loadedConnectionString = OBJ.SQLconn.ConnectionString()
        _sessionTimer.Start()
        Dim dt As DataTable
        ' A SelectedTreeID of zero or less means no preselected account, so the fields stay as
        ' ResetFilters left them.
        If SelectedTreeID <= 0 Then Return

        dt = OBJ.GetDataTable("SELECT TreeID,TreeName,TreeLevel FROM TblTree WHERE TreeID=" & SelectedTreeID)
        ' Exactly one matching row is required; zero or several rows leave the account fields
        ' empty.
        If dt Is Nothing OrElse dt.Rows.Count <> 1 Then Return

        ' _binding keeps these assignments from firing AccountingFilterChanged. The parent level
        ' is set one deeper than the account's own level, so level 2 gives 3.
        _binding = True
        TreeID.Text = SelectedTreeID.ToString
        TreeName.Text = dt.Rows(0)("TreeName")
        TreeParentLevel.Text = (CInt(dt.Rows(0)("TreeLevel")) + 1).ToString
        _binding = False
    End Sub

    ''' <summary>
    ''' Runs on load and on every toggle of the collapse checkbox. The party option appears only
    ''' when sub-ledgers are enabled, collapse is checked and party linking is active. Hiding it
    ''' also unchecks it, so it never stays checked while invisible.
    ''' </summary>
    Private Sub ApplyPartyCollapseVisibility() Handles ChSubLedgerCollapse.CheckedChanged
        Dim show = _subLedgerCollapseAvailable AndAlso ChSubLedgerCollapse.Checked AndAlso VelratoPartyLinkService.Active()
        ChSubLedgerByParty.Visible = show
        If Not show Then ChSubLedgerByParty.Checked = False
        ReportLayoutChSubLedgerByParty.Visibility = If(show, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
    End Sub

    ''' <summary>
    ''' A change to an accounting filter does not recompute anything. If a snapshot exists, the
    ''' snapshot is marked stale, the preview is dropped and the user is told to reload; without a
    ''' snapshot, only the button states are refreshed.
    ''' </summary>
    Private Sub AccountingFilterChanged(sender As Object, e As EventArgs) Handles TreeName.EditValueChanged, TreeCostName.EditValueChanged, FromDate.EditValueChanged, ToDate.EditValueChanged, ChSubLedgerCollapse.CheckedChanged
        If _binding Then Return
        If _snapshot IsNot Nothing Then
            _stale = True : ReleasePreview()
            _scopeLabel.Text = "تغيرت الفلاتر المحاسبية؛ اضغط عرض الميزان لتحديث النتيجة."
        End If
        UpdateActionState()
    End Sub

    ''' <summary>
    ''' An empty MezanType value is treated as 0 before it is cast to the display mode.
    ''' </summary>
    Private Function CurrentMode() As VelratoTrialBalanceDisplayMode
        Return CType(Convert.ToInt32(If(MezanType.EditValue, 0)), VelratoTrialBalanceDisplayMode)
    End Function

    ''' <summary>
    ''' Collects the editor values into a request. The branch ID is used only when a branch session
    ''' is active, otherwise it is 0. The main branch is looked up only for a positive branch ID.
    ''' The permission scope text is filled in only when the cost center is locked.
    ''' </summary>
    Private Function CaptureRequest() As SilaTrialBalanceRequest
        Dim projectValue = SilaDimensionTags.ToId(ProjectID.Text)
        Dim branchValue As Long = If(SilaBranchSession.Active(), SilaDimensionTags.ToId(BranchID.Text), 0)
        Return New SilaTrialBalanceRequest With {.FromDate = FromDate.DateTime.Date, .ToDate = ToDate.DateTime.Date,
            .TreeID = CLng(OBJ.ToDec(TreeID.Text, Nothing)), .ParentLevel = CInt(OBJ.ToDec(TreeParentLevel.Text, Nothing)), .TreeCostID = CLng(OBJ.ToDec(TreeCostID.Text, Nothing)),
            .TreeName = TreeName.Text, .TreeCostName = TreeCostName.Text, .PermissionScope = If(_costLocked, "مركز التكلفة محدد وفق صلاحية المستخدم", ""),
            .ProjectID = projectValue, .ProjectName = ProjectName.Text.Trim(),
            .BranchID = branchValue, .BranchName = BranchName.Text.Trim(),
            .MainBranchID = If(branchValue > 0, SilaBranchSession.MainBranchId(OBJ.SQLconn.ConnectionString()), 0)}
    End Function

    Private Sub ModeChanged(sender As Object, e As EventArgs) Handles MezanType.EditValueChanged
        If _binding Then Return
        ApplyMode()
    End Sub

    ''' <summary>
    ''' Rebuilds what the grid binds from the snapshot. Grouped mode binds group rows built from the
    ''' filtered leaves; the other modes bind a copy of the leaves. Grid filters are cleared and
    ''' reapplied inside _binding. RefreshOutputPresentation runs only after _binding is reset,
    ''' because it returns early while the flag is set.
    ''' </summary>
    Private Sub ApplyMode()
        If _snapshot Is Nothing Then Return
        _binding = True
        Try
            _filteredLeaves = SelectFilteredLeafRows()
            Dim grouped = CurrentMode() = VelratoTrialBalanceDisplayMode.Grouped
            _boundRows = If(grouped, SilaTrialBalancePresentation.GroupRows(_filteredLeaves), _filteredLeaves.Copy())
            GridView1.ActiveFilter.Clear() : GridView1.ApplyFindFilter("")
            GridControl1.DataSource = _boundRows : GridView1.ClearGrouping()
            ' Combined mode groups the leaf rows by TreeID_3 and expands every group.
            If CurrentMode() = VelratoTrialBalanceDisplayMode.Combined Then GridView1.Columns("TreeID_3").GroupIndex = 0 : GridView1.ExpandAllGroups()
            GridView1.OptionsCustomization.AllowFilter = Not grouped AndAlso Not ChFullLoadedScope.Checked
            GridView1.OptionsView.ShowAutoFilterRow = Not grouped AndAlso Not ChFullLoadedScope.Checked
            ' The saved leaf filter is put back on the grid only in leaf modes without full scope,
            ' the same condition that enables the filter row.
            If Not grouped AndAlso Not ChFullLoadedScope.Checked Then GridView1.ActiveFilterString = _leafFilter
        Finally : _binding = False : End Try
        RefreshOutputPresentation()
    End Sub

    ''' <summary>
    ''' Full scope returns the snapshot rows untouched, ignoring both the leaf filter and the
    ''' search. Otherwise the DevExpress criteria string is converted to a DataView row filter. A
    ''' non-empty search then keeps rows whose TreeNum, TreeName or TreeName_3 contains the text,
    ''' ignoring case; "cash" matches "Petty Cash".
    ''' </summary>
    Private Function SelectFilteredLeafRows() As DataTable
        Dim baseRows = _snapshot.Rows
        If ChFullLoadedScope.Checked Then Return baseRows
        If Not String.IsNullOrWhiteSpace(_leafFilter) Then
            Dim filtered = New DataView(baseRows) : filtered.RowFilter = CriteriaToWhereClauseHelper.GetDataSetWhere(CriteriaOperator.Parse(_leafFilter))
            baseRows = filtered.ToTable()
        End If
        Dim needle = SearchText.Text.Trim()
        ' With no filter and no search, the snapshot's own table is returned, so _filteredLeaves
        ' can be that same table.
        If needle.Length = 0 Then Return baseRows
        Dim result = baseRows.Clone()
        For Each row As DataRow In baseRows.Rows
            If Convert.ToString(row("TreeNum")).IndexOf(needle, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
                Convert.ToString(row("TreeName")).IndexOf(needle, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
                Convert.ToString(row("TreeName_3")).IndexOf(needle, StringComparison.CurrentCultureIgnoreCase) >= 0 Then result.ImportRow(row)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no snapshot, the result is stale, or the session check fails.
    ''' Account IDs are gathered from the bound rows the grid currently resolves to data row
    ''' handles, so the output follows the grid's own filtering. The final flag requests all loaded
    ''' rows when the caller asks for it or full scope is checked.
    ''' </summary>
    Friend Function CaptureTrialBalanceOutput(Optional useAllLoadedRows As Boolean = False) As SilaTrialBalanceOutput
        If _snapshot Is Nothing OrElse _stale Then Return Nothing
        If Not _fixtureMode AndAlso Not EnsureCurrentSession() Then Return Nothing
        Dim leafIds As New HashSet(Of Long), groupIds As New HashSet(Of Long)
        If _boundRows IsNot Nothing Then
            For i = 0 To _boundRows.Rows.Count - 1
                Dim handle = GridView1.GetRowHandle(i)
                If handle >= 0 AndAlso handle <> Integer.MinValue Then
                    Dim row = GridView1.GetDataRow(handle)
                    If row IsNot Nothing Then
                        If CurrentMode() = VelratoTrialBalanceDisplayMode.Grouped Then
                            groupIds.Add(CLng(row("TreeID_3")))
                        Else
                            leafIds.Add(CLng(row("TreeID")))
                        End If
                    End If
                End If
            Next
        End If
        ' Grouped mode collected group IDs, which are expanded here into leaf IDs. If group rows
        ' 10 and 20 are visible, every filtered leaf whose TreeID_3 is 10 or 20 is included.
        If CurrentMode() = VelratoTrialBalanceDisplayMode.Grouped Then
            For Each leaf As DataRow In _filteredLeaves.Rows
                If groupIds.Contains(CLng(leaf("TreeID_3"))) Then leafIds.Add(CLng(leaf("TreeID")))
            Next
        End If
        Dim parts As New List(Of String)
        If Not String.IsNullOrWhiteSpace(SearchText.Text) Then parts.Add("بحث: " & SearchText.Text.Trim())
        If Not String.IsNullOrWhiteSpace(_leafFilterDescription) Then parts.Add("تصفية الحسابات: " & _leafFilterDescription)
        ' The search text and the leaf filter description are joined with an Arabic semicolon to
        ' form the scope description.
        Return _snapshot.CreateOutput(CurrentMode(), leafIds, String.Join("؛ ", parts), useAllLoadedRows OrElse ChFullLoadedScope.Checked)
    End Function

    ''' <summary>
    ''' The preview is released first because it was built from the previous output. Label i shows
    ''' the pair ma1/da1, ma/da or ma2/da2. For example, debit 1,500.000 against credit 1,200.500
    ''' shows a difference of 300.500, labelled as a scope difference when the output is partial.
    ''' </summary>
    Private Sub RefreshOutputPresentation()
        If _binding OrElse _snapshot Is Nothing OrElse _stale Then Return
        ReleasePreview()
        Dim output = CaptureTrialBalanceOutput(False)
        If output Is Nothing Then Return
        Dim totals = output.Totals
        Dim debitKeys = New String() {"ma1", "ma", "ma2"}
        Dim creditKeys = New String() {"da1", "da", "da2"}
        For i = 0 To 2
            _values(i).Text = "مدين  " & totals(debitKeys(i)).ToString("n3") & Environment.NewLine & "دائن  " & totals(creditKeys(i)).ToString("n3")
            Dim difference As Decimal = totals(debitKeys(i)) - totals(creditKeys(i))
            _differences(i).Text = If(output.IsPartial, "فرق النطاق: ", "الفرق: ") & difference.ToString("n3")
        Next
        _accountsLabel.Text = output.AccountCount.ToString("n0") & " حساباً" & Environment.NewLine & output.Groups.Rows.Count.ToString("n0") & " مجموعة"
        ' The account count stored in Tag is what UpdateActionState reads to enable the output
        ' buttons.
        _accountsLabel.Tag = output.AccountCount
        _qualityLabel.Text = If(output.MissingAccountCount > 0, "حسابات مفقودة في الدليل: " & CStr(output.MissingAccountCount), "الحسابات مرتبطة بالدليل")
        ApplyResultColors(output)
        _scopeLabel.Text = If(output.AccountCount = 0, "لا توجد حسابات مطابقة. ", "") & output.ScopeText & " | تحديث: " & output.LoadedAt.ToString("HH:mm:ss")
        _scopeLabel.ToolTip = _scopeLabel.Text
        UpdateAnalysis(output)
        UpdateActionState()
    End Sub

    ''' <summary>
    ''' Adds one chart point per pair returned by PairTotals, converting the decimals to Double. It
    ''' then fills the three ranking grids with the top 10 rows by ma2, da2 and movement.
    ''' </summary>
    Private Sub UpdateAnalysis(output As SilaTrialBalanceOutput)
        DebitSeries.Points.Clear()
        CreditSeries.Points.Clear()
        For Each row As DataRow In SilaTrialBalancePresentation.PairTotals(output.Totals).Rows
            DebitSeries.Points.Add(New DevExpress.XtraCharts.SeriesPoint(CStr(row("Pair")), New Double() {Convert.ToDouble(CDec(row("Debit")))}))
            CreditSeries.Points.Add(New DevExpress.XtraCharts.SeriesPoint(CStr(row("Pair")), New Double() {Convert.ToDouble(CDec(row("Credit")))}))
        Next
        Dim rankColumns = New String() {"ma2", "da2", "movement"}
        For i = 0 To 2
            _ranks(i).DataSource = SilaTrialBalancePresentation.Rank(output.Rows, rankColumns(i), 10)
        Next
    End Sub

    ''' <summary>
    ''' Returns early when BtnSearch is Nothing. "ready" needs a current, non-stale snapshot and no
    ''' running work; output buttons also need at least one account. Search and clear are disabled
    ''' under full scope because SelectFilteredLeafRows ignores the search there.
    ''' </summary>
    Private Sub UpdateActionState()
        If BtnSearch Is Nothing Then Return
        Dim ready = Not _busy AndAlso _snapshot IsNot Nothing AndAlso Not _stale
        BtnSearch.Enabled = Not _busy
        BtnNew.Enabled = Not _busy
        For Each editor As Control In New Control() {TreeName, FromDate, ToDate, MezanType}
            editor.Enabled = Not _busy
        Next
        TreeCostName.Enabled = Not _busy AndAlso Not _costLocked
        GridControl1.Enabled = Not _busy
        SearchText.Enabled = ready AndAlso Not ChFullLoadedScope.Checked
        ChFullLoadedScope.Enabled = ready
        Dim hasRows = ready AndAlso _accountsLabel.Tag IsNot Nothing AndAlso CInt(_accountsLabel.Tag) > 0
        For Each button As SimpleButton In New SimpleButton() {BtnPreview, BtnPrint, BtnPdf, BtnExcel}
            button.Enabled = hasRows
        Next
        BtnDetails.Visible = _fixtureMode OrElse SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", True)
        ' Details are hidden without the movement permission and disabled in grouped mode, where
        ' the rows are groups, not accounts.
        BtnDetails.Enabled = hasRows AndAlso CurrentMode() <> VelratoTrialBalanceDisplayMode.Grouped AndAlso BtnDetails.Visible
        BtnClear.Enabled = ready AndAlso Not ChFullLoadedScope.Checked
        PreviewCommandsPanel.Enabled = hasRows
    End Sub

    Private Sub SearchTextChanged(sender As Object, e As EventArgs) Handles SearchText.EditValueChanged
        ' A new search re-runs ApplyMode, which refilters, rebinds and refreshes the totals.
        If _binding OrElse _snapshot Is Nothing Then Return
        ApplyMode()
    End Sub

    Private Sub OutputScopeChanged(sender As Object, e As EventArgs) Handles ChFullLoadedScope.CheckedChanged
        If _binding Then Return
        ApplyMode()
    End Sub

    ''' <summary>
    ''' Fixture mode always passes, and a disposed form otherwise fails. A changed session key or
    ''' connection, checked against the snapshot when one is loaded, invalidates the state:
    ''' _generation is bumped and busy is cleared. The method returns False so the caller never acts
    ''' on data from the old company.
    ''' </summary>
    Private Function EnsureCurrentSession() As Boolean
        If _fixtureMode OrElse IsDisposed Then Return _fixtureMode
        If String.IsNullOrEmpty(_sessionKey) Then Return True
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse _sessionKey <> VelratoSessionContext.Current.CacheKey OrElse
           If(_snapshot Is Nothing, Not String.Equals(_loadedConnectionString, OBJ.SQLconn.ConnectionString(), StringComparison.Ordinal), Not _snapshot.MatchesConnection(OBJ.SQLconn.ConnectionString())) Then
            _generation += 1 : _busy = False
            ' With no connection at all, the result is cleared and loading is disabled.
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then
                ClearResult("الجلسة غير متاحة. أعد فتح الشاشة بعد اختيار الشركة.") : BtnSearch.Enabled = False : Return False
            End If
            _sessionKey = VelratoSessionContext.Current.CacheKey
            _loadedConnectionString = OBJ.SQLconn.ConnectionString()
            ' Permission is checked again for the new session; if it is denied, the form closes.
            If Not FormAccess(CStr(Tag)) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("BarMezanAlmoraja") Then
                ClearResult("لا تتوفر صلاحية الميزان في الجلسة الحالية.") : Close() : Return False
            End If
            ' ResetFilters ends by calling ClearResult, which sets its own message; this
            ' assignment must come after it so the session-change notice is what stays shown.
            ResetFilters() : _scopeLabel.Text = "تغيرت الشركة أو الجلسة؛ أعيد ضبط الفلاتر والصلاحيات. اضغط عرض الميزان." : Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Drops the snapshot and every table derived from it, marks the result stale and resets every
    ''' label to dashes. Tag 0 leaves the output buttons disabled.
    ''' </summary>
    Private Sub ClearResult(message As String)
        _busy = False : If _detailsDialog IsNot Nothing Then _detailsDialog.Close()
        _snapshot = Nothing : _boundRows = Nothing : _filteredLeaves = Nothing : _stale = True : GridControl1.DataSource = Nothing
        ReleasePreview() : DebitSeries.Points.Clear() : CreditSeries.Points.Clear()
        For Each g In _ranks : g.DataSource = Nothing : Next
        For Each label In _values : label.Text = "مدين  —" & Environment.NewLine & "دائن  —" : Next
        For Each label In _differences : label.Text = "—" : Next
        _accountsLabel.Text = "لم يتم تحميل البيانات" : _accountsLabel.Tag = 0 : _qualityLabel.Text = "—"
        _scopeLabel.Text = message : UpdateActionState()
    End Sub

    ''' <summary>
    ''' In fixture mode, a locked cost center is kept as it was. Otherwise the user's default cost
    ''' center is loaded, and the field is locked when the user lacks cost-center form access or has
    ''' ChangeTreeCost set to 0.
    ''' </summary>
    Private Sub ResetFilters()
        Dim fixtureCostLocked = _fixtureMode AndAlso _costLocked
        Dim fixtureCostId = TreeCostID.Text, fixtureCostName = TreeCostName.Text
        _binding = True
        Try
            TreeID.Text = "0" : TreeName.Text = "" : TreeParentLevel.Text = "0" : TreeCostID.Text = "0" : TreeCostName.Text = "" : _costLocked = False
            If fixtureCostLocked Then
                TreeCostID.Text = fixtureCostId
                TreeCostName.Text = fixtureCostName
                _costLocked = True
            End If
            If Not _fixtureMode Then
                If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then
                    TreeCostID.Text = Convert.ToString(UserDr("TreeCostID")) : TreeCostName.Text = Convert.ToString(OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing), "TreeCostName"))
                End If
                _costLocked = Not FormAccess("مراكز التكلفة", False) OrElse (UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChangeTreeCost"), Nothing) = 0)
                SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
                SilaDimensionUi.ClearProject(ProjectID, ProjectName, Nothing)
                SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
            End If
            ' The period defaults to the first of the current month through today; on the 17th,
            ' that covers days 1 to 17.
            FromDate.EditValue = New Date(Date.Today.Year, Date.Today.Month, 1)
            ToDate.EditValue = Date.Today
            MezanType.EditValue = 2
            SearchText.Text = "" : _leafFilter = "" : _leafFilterDescription = "" : GridView1.ActiveFilter.Clear() : ChFullLoadedScope.Checked = False
        Finally : _binding = False : End Try
        ' All edits above happened under _binding, so no handler reacted to them; the result is
        ' cleared explicitly here instead.
        ClearResult("حدد الفترة ثم اضغط عرض الميزان") : Tabs.SelectedTabPage = BalanceTab
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        If Not _busy Then ResetFilters()
    End Sub

    ''' <summary>
    ''' Builds the report once per output and reuses it until ReleasePreview drops it. An output
    ''' with no accounts yields False, and no report is built.
    ''' </summary>
    Private Function EnsurePreview() As Boolean
        Dim output = CaptureTrialBalanceOutput(False)
        If output Is Nothing OrElse output.AccountCount = 0 Then Return False
        If _previewReport Is Nothing Then
            _previewReport = VelratoTrialBalanceOutputService.CreateReport(output)
            _previewReport.CreateDocument()
            PreviewViewer.DocumentSource = _previewReport
        End If
        Return True
    End Function

    Private Sub BtnPreview_Click(sender As Object, e As EventArgs) Handles BtnPreview.Click
        RunOutputAction(Sub()
                            If EnsurePreview() Then
                                ' Switching to the preview tab fires Tabs_SelectedPageChanged,
                                ' which logs the view itself. Logging here only when the tab was
                                ' already showing avoids a double log entry.
                                Dim alreadyShown = Tabs.SelectedTabPage Is PreviewTab
                                Tabs.SelectedTabPage = PreviewTab
                                If alreadyShown Then LogOperation("معاينة ميزان مراجعة", "عرض معاينة التقرير")
                            End If
                        End Sub)
    End Sub

    Private Sub Tabs_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        ' Tab changes made while _binding is set do not build a preview.
        If e.Page Is PreviewTab AndAlso Not _binding Then
            RunOutputAction(Sub()
                                If EnsurePreview() Then
                                    LogOperation("معاينة ميزان مراجعة", "عرض معاينة التقرير")
                                End If
                            End Sub)
        End If
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        RunOutputAction(Sub()
                            If EnsurePreview() Then
                                ' The print dialog is modal. The log entry is written after it
                                ' closes, whether or not anything was printed.
                                Using printTool As New DevExpress.XtraReports.UI.ReportPrintTool(_previewReport, False)
                                    printTool.PrintDialog()
                                End Using
                                LogOperation("طباعة ميزان مراجعة", "فتح نافذة اختيار الطابعة")
                            End If
                        End Sub)
    End Sub

    Private Sub BtnPdf_Click(sender As Object, e As EventArgs) Handles BtnPdf.Click
        RunOutputAction(Sub()
                            If EnsurePreview() Then
                                ' The generation is captured before the modal dialog. If it
                                ' changed, the result went stale, or the session no longer matches
                                ' after the dialog closes, nothing is written; Return leaves only
                                ' this lambda.
                                Dim generation = _generation
                                Using dialog As New SaveFileDialog With {.Filter = "PDF|*.pdf", .FileName = OutputFileName("pdf")}
                                    If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                                    If generation <> _generation OrElse _stale OrElse Not EnsureCurrentSession() Then Return
                                    _previewReport.ExportToPdf(dialog.FileName)
                                    LogOperation("تصدير ميزان مراجعة", "تصدير PDF")
                                End Using
                            End If
                        End Sub)
    End Sub

    Private Sub BtnExcel_Click(sender As Object, e As EventArgs) Handles BtnExcel.Click
        RunOutputAction(Sub()
                            ' Unlike the PDF export, Excel is written from the output captured
                            ' before the dialog, not from the preview report.
                            Dim output = CaptureTrialBalanceOutput(False)
                            Dim generation = _generation
                            If output Is Nothing OrElse output.AccountCount = 0 Then Return
                            Using dialog As New SaveFileDialog With {.Filter = "Excel|*.xlsx", .FileName = OutputFileName("xlsx")}
                                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                                If generation <> _generation OrElse _stale OrElse Not EnsureCurrentSession() Then Return
                                VelratoTrialBalanceOutputService.ExportExcel(output, dialog.FileName)
                                LogOperation("تصدير ميزان مراجعة", "تصدير Excel")
                            End Using
                        End Sub)
    End Sub

    ''' <summary>
    ''' Calls CaptureTrialBalanceOutput again just to learn whether the output is partial. The name
    ''' adds a partial marker in that case, followed by a yyyyMMdd-HHmm timestamp and the extension.
    ''' </summary>
    Private Function OutputFileName(extension As String) As String
        Dim output = CaptureTrialBalanceOutput(False)
        Return "ميزان مراجعة" & If(output IsNot Nothing AndAlso output.IsPartial, " جزئي", "") & "-" & Date.Now.ToString("yyyyMMdd-HHmm") & "." & extension
    End Function

    ''' <summary>
    ''' Every output action first needs a current, non-stale snapshot and no running work, then a
    ''' passing session check. Any exception is shown through the error details dialog, not thrown.
    ''' </summary>
    Private Sub RunOutputAction(action As Action)
        If _busy OrElse _stale OrElse _snapshot Is Nothing Then Return
        Try
            If EnsureCurrentSession() Then action.Invoke()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تجهيز المخرج.", ex, "FrmMezanAlmoraja.RunOutputAction", Me, "تعذر تجهيز المخرج: " & ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Sub ReleasePreview()
        ' The viewer is detached before the report is disposed, so it never points at a disposed
        ' document.
        If PreviewViewer IsNot Nothing Then PreviewViewer.DocumentSource = Nothing
        If _previewReport IsNot Nothing Then
            _previewReport.Dispose()
            _previewReport = Nothing
        End If
    End Sub

    Private Sub Grid_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' The click is forwarded only when details are enabled and a data row, not a group row,
        ' has focus.
        If BtnDetails.Enabled AndAlso GridView1.FocusedRowHandle >= 0 Then BtnDetails.PerformClick()
    End Sub

End Class
