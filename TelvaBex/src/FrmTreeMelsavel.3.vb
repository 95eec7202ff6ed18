' Builds an account-balance report form: it gathers filter inputs, links any shown result to a
' snapshot key of those inputs, and drops the result whenever a filter, the work branch or the
' report's own state changes. Form_Load checks access, sets up the grid and filters, and
' subscribes to the shared work-branch event. It then resets through BtnNew_Click and can run a
' search straight away for a preset account. ClearBalanceReport resets _balanceReport,
' _balanceFilterKey, the version counter and the three sums together. Printing goes through
' BalanceOutputIsCurrent, which is checked both before and after the document is built.
' Double-clicking a row opens FrmTreeHaraka for that account.
Imports DevExpress.XtraBars
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Printing
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports System.Management

Partial Public Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Check Form Access
        If GlobalVariables.FormAccess(Me.Tag, False) = False Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If


        GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets its own memo editor and word wrap, so long names grow the row height
        ' (RowRowAutoHeight) instead of being cut off.
        For Each col As GridColumn In GridView1.Columns
            Dim actualCol As GridColumn = GridView1.Columns.ColumnByName(col.Name)
            actualCol.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
            Dim memoEdit As New RepositoryItemMemoEdit
            actualCol.ColumnEdit = memoEdit
        Next
        GridView1.Columns.ColumnByName(ColMelsavelMa.Name).Visible = False
        GridView1.Columns.ColumnByName(ColMelsavelDa.Name).Visible = False
        ' TreeType 1 hides the parent-name column; BtnNew_Click also uses TreeType 1 to pick
        ' parent level 1 instead of 3.
        If ProgDr("TreeType") = 1 Then GridView1.Columns.ColumnByName(colTreeParentName.Name).Visible = False

        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        InitializeBalanceBranchFilter()
        ' The flag set next records that the handler is attached, so the Disposed handler removes
        ' it only when it was added.
        AddHandler SilaBranchSession.WorkBranchChanged, AddressOf BalanceWorkBranchChanged
        _balanceBranchHook = True
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)

        EnforceBalanceColumnRules()
        ColumnPlan()
        EnsureReportShell()
        ' The reset runs before the optional search, so a preset SelectedTreeID is loaded into
        ' TreeID, TreeName and the levels first.
        BtnNew_Click(Nothing, Nothing)
        ' A nonzero SelectedTreeID together with MinimizeBox False (the pair GridView1_DoubleClick
        ' sets on FrmTreeHaraka) starts a search at once. SelectedTreeID is then zeroed so a later
        ' New click does not refill the same account.
        If SelectedTreeID <> 0 And Not MinimizeBox Then
            BtnSearch_Click(Nothing, Nothing)
            SelectedTreeID = 0
        End If

    End Sub

    Private Sub InitializeBalanceBranchFilter()
        ' enabled starts from the wiring result, then is narrowed by the real branch count. With
        ' zero branches the branch box and its layout item are hidden. With exactly one they stay
        ' visible but read-only, with a tooltip.
        Dim enabled = SilaDimensionUi.WireBranchFilter(BranchID, BranchName, LabelBranch)
        Dim singleBranch = False
        SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName)
        If enabled Then
            Using branches = SilaBranchSession.AvailableBranches(OBJ.SQLconn.ConnectionString)
                singleBranch = branches.Rows.Count = 1
                enabled = branches.Rows.Count >= 1
            End Using
        End If
        BranchName.Visible = enabled
        BranchName.Properties.ReadOnly = singleBranch
        If singleBranch Then
            BranchName.ToolTip = "أنت مربوط بفرع واحد، فيظهر الكشف لهذا الفرع. الكشف الشامل لمن مُنح أكثر من فرع في بطاقة المستخدم."
        End If
        ReportLayoutBranchName.Visibility = If(enabled, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
    End Sub

    Private Sub BalanceWorkBranchChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The branch event can arrive after the form is gone or from another thread. The handler
        ' exits once disposed, and otherwise re-posts itself to the UI thread with BeginInvoke
        ' before touching controls.
        If IsDisposed OrElse Disposing Then Return
        If InvokeRequired Then
            BeginInvoke(New System.Action(Of Object, System.EventArgs)(AddressOf BalanceWorkBranchChanged), sender, e)
            Return
        End If

        ' The old result belongs to the previous branch, so it is cleared before the branch filter
        ' is rebuilt.
        ClearBalanceReport()
        InitializeBalanceBranchFilter()
    End Sub

    Private Sub BalanceReportDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Detaches from the shared branch event, then increments the version counter as
        ' ClearBalanceReport does, so a version taken before disposal no longer matches.
        If _balanceBranchHook Then RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf BalanceWorkBranchChanged
        _balanceBranchHook = False
        _balanceSearchVersion += 1
    End Sub

    ''' <summary>
    ''' Joins every filter input, including the display names, into one "|"-separated string.
    ''' Comparing it with _balanceFilterKey catches changes to controls that BalanceFiltersChanged
    ''' does not handle, such as BranchName or TreeName. Dates use the invariant culture, so the key
    ''' does not depend on UI culture formatting.
    ''' </summary>
    Private Function BalanceFilterKey() As String
        Return String.Join("|", {
            TreeID.Text, TreeParentLevel.Text, TreeLevel.Text, BranchID.Text, TreeCostID.Text, ProjectID.Text,
            CurrID.Text, TreeGroup.Text, DayNumber.Text,
            Convert.ToString(FromDate.EditValue, System.Globalization.CultureInfo.InvariantCulture),
            Convert.ToString(ToDate.EditValue, System.Globalization.CultureInfo.InvariantCulture),
            HesabType.SelectedIndex.ToString(), ShowZeroMelsavel.Checked.ToString(),
            TreeName.Text, CurrName.Text, TreeCostName.Text, ProjectName.Text, BranchName.Text})
    End Function

    Private Sub ClearBalanceReport()
        ' Bumping the version, emptying the key and dropping the report and sums together keep
        ' BalanceOutputIsCurrent false until a new search sets them again.
        _balanceSearchVersion += 1
        _balanceFilterKey = ""
        _balanceReport = Nothing
        SumTreeMelsavel = Nothing
        SumMelsavelMa = Nothing
        SumMelsavelDa = Nothing
        ' The Nothing checks let this run even when these controls are not set.
        If GridControl1 IsNot Nothing Then GridControl1.DataSource = Nothing
        If GridView1 IsNot Nothing Then GridView1.ViewCaption = "أعد البحث لعرض الأرصدة"
        If BtnPrint IsNot Nothing Then BtnPrint.Enabled = False
    End Sub

    Private Sub BalanceFiltersChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ToDate.EditValueChanged, FromDate.EditValueChanged, TreeID.TextChanged, TreeParentLevel.TextChanged, TreeLevel.TextChanged, HesabType.SelectedIndexChanged, ShowZeroMelsavel.CheckedChanged, DayNumber.TextChanged, CurrID.TextChanged, TreeGroup.TextChanged, TreeCostID.TextChanged, BranchID.TextChanged, ProjectID.TextChanged
        ' Clears only when something is shown or keyed, so repeated edits on an already-empty form
        ' do not keep bumping the version.
        If _balanceReport IsNot Nothing OrElse _balanceFilterKey <> "" Then ClearBalanceReport()
    End Sub

    Private Function BalanceOutputIsCurrent() As Boolean
        ' The result counts as current only if a report exists, the filters still produce the
        ' stored key, and SilaScopedAccountBalance still accepts the report. Any failure clears
        ' the display, so callers only need the return value.
        If _balanceReport Is Nothing OrElse _balanceFilterKey <> BalanceFilterKey() OrElse
           Not SilaScopedAccountBalance.IsAccountReportCurrent(_balanceReport) Then
            ClearBalanceReport()
            Return False
        End If
        Return True
    End Function

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnNew.Click

        ' Order matters: controls are cleared first, then the report state, branch and cost-centre
        ' defaults are reapplied on top.
        OBJ.ClearControls(Me, "CLEAR")
        ClearBalanceReport()
        SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName)
        ' A user tied to a cost centre (UserCostCentreFilter not 0) gets it prefilled by ID and by
        ' the name looked up in TblTreeCost.
        If Not IsNothing(UserDr) AndAlso SilaBranchSession.UserCostCentreFilter <> 0 Then
            TreeCostID.Text = SilaBranchSession.UserCostCentreFilter
            TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & SilaBranchSession.UserCostCentreFilter, "TreeCostName")
        End If


        ' The cost-centre picker is disabled when the user lacks access to the cost-centre form or
        ' their ChangeTreeCost flag is 0.
        If GlobalVariables.FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
        HesabType.SelectedIndex = 0
        GridView1.Columns.ColumnByName(ColMelsavelMa.Name).Visible = False
        GridView1.Columns.ColumnByName(ColMelsavelDa.Name).Visible = False

        GridControl1.DataSource = Nothing
        SumTreeMelsavel = Nothing
        SumMelsavelMa = Nothing
        SumMelsavelDa = Nothing
        ShowZeroMelsavel.Checked = True

        TreeName.Select()
        If SelectedTreeID <> 0 Then
            TreeID.Text = SelectedTreeID
            TreeName.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & SelectedTreeID, "TreeName")
            ' Worked example: TreeType 1 gives TreeParentLevel 1 and TreeLevel 2. Any other type
            ' gives 3 and 4.
            If ProgDr("TreeType") = 1 Then TreeParentLevel.Text = 1 Else TreeParentLevel.Text = 3
            TreeLevel.Text = OBJ.ToDec(TreeParentLevel.Text) + 1
        End If
    End Sub

    Private Function BuildPrintFrame(ByVal company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "تقرير أرصدة الحسابات",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' The scope lines collected for the current result become the filter header on the
        ' printout.
        frame.FilterLines.AddRange(_balanceScopeLines)
        If SumTreeMelsavel.HasValue Then
            ' The balance total is printed whenever SumTreeMelsavel has a value. The debit and
            ' credit totals also need _balanceAging and both sums. "n3" gives three decimals with
            ' group separators, e.g. 1234.5 becomes 1,234.500 in the current culture.
            frame.AddTotal("إجمالي الحسابات المعروضة", "الرصيد", SumTreeMelsavel.Value.ToString("n3"), "TreeMelsavel")
            If _balanceAging AndAlso SumMelsavelMa.HasValue AndAlso SumMelsavelDa.HasValue Then
                frame.AddTotal("إجمالي الحسابات المعروضة", "مدين", SumMelsavelMa.Value.ToString("n3"), "MelsavelMa")
                frame.AddTotal("إجمالي الحسابات المعروضة", "دائن", SumMelsavelDa.Value.ToString("n3"), "MelsavelDa")
            End If
        End If
        Return frame
    End Function

    Friend Function BuildPrintLink(Optional ByVal company As VelratoReportFrameCompany = Nothing) As PrintableComponentLink
        ' Each call makes its own PrintingSystem that owns the returned link. Whoever takes the
        ' link must dispose both, as CreateScopedBalancePrintLink and BtnPrint_Click do.
        Dim ps As New PrintingSystem
        Dim printableComponentLink1 As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(printableComponentLink1)
        printableComponentLink1.Component = GridControl1
        ' Right-to-left preparation and the column plan are applied before the frame, so the
        ' header and totals are added to the layout already set for the grid.
        SilaGridPrint.PrepareRightToLeft(printableComponentLink1)
        ColumnPlan().PreparePrint(printableComponentLink1)
        printableComponentLink1.RightToLeftLayout = True
        VelratoReportFrame.Apply(printableComponentLink1, BuildPrintFrame(company))
        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير أرصدة الحسابات"
        Return printableComponentLink1
    End Function

    Private Function CreateScopedBalancePrintLink() As PrintableComponentLink
        If Not BalanceOutputIsCurrent() Then Throw New InvalidOperationException("أعد البحث قبل الطباعة.")

        ' When the report is complete, the printed totals are summed from the rows the grid shows
        ' (DataRowCount), so grid filtering is reflected. Otherwise the sums already set are kept.
        If _balanceReport.AllComplete Then
            Dim rows As New List(Of DataRow)
            For i = 0 To GridView1.DataRowCount - 1
                Dim row = GridView1.GetDataRow(i)
                If row IsNot Nothing Then rows.Add(row)
            Next
            SumTreeMelsavel = rows.Sum(Function(row) CDec(row("TreeMelsavel")))
            SumMelsavelMa = rows.Sum(Function(row) CDec(row("MelsavelMa")))
            SumMelsavelDa = rows.Sum(Function(row) CDec(row("MelsavelDa")))
        End If

        Dim printableComponentLink1 = BuildPrintLink()
        Try
            ' The view caption is hidden only while the document is built and restored in Finally,
            ' so the on-screen caption survives a failed build.
            Dim hadViewCaption As Boolean = GridView1.OptionsView.ShowViewCaption
            Try
                GridView1.OptionsView.ShowViewCaption = False
                printableComponentLink1.CreateDocument()
            Finally
                GridView1.OptionsView.ShowViewCaption = hadViewCaption
            End Try
            ' Checked again after building, because the report or filters may have changed during
            ' document creation. A stale document is thrown away, not shown.
            If Not BalanceOutputIsCurrent() Then
                Throw New InvalidOperationException("تغيرت بيانات التقرير. أعد البحث.")
            End If
            Return printableComponentLink1
        Catch
            ' On any failure the link and its PrintingSystem are disposed before rethrowing, since
            ' no caller will receive them.
            Dim ps = printableComponentLink1.PrintingSystemBase
            printableComponentLink1.Dispose()
            If ps IsNot Nothing Then ps.Dispose()
            Throw
        End Try
    End Function

    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' A stale result returns quietly; BalanceOutputIsCurrent has already cleared the grid and
        ' set the caption asking for a new search.
        If Not BalanceOutputIsCurrent() Then Return
        Dim printableComponentLink1 = CreateScopedBalancePrintLink()
        Try
            FrmReport.docViewer.DocumentSource = printableComponentLink1
            FrmReport.docViewer.Refresh()
            FrmReport.DocumentTitel = Me.Text
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = ""
            FrmReport.reciver_number = ""
            FrmReport.ShowDialog()
        Finally
            ' Runs after the modal preview closes, even on error: the viewer is detached first,
            ' then the link and its PrintingSystem are disposed.
            FrmReport.docViewer.DocumentSource = Nothing
            Dim ps = printableComponentLink1.PrintingSystemBase
            printableComponentLink1.Dispose()
            If ps IsNot Nothing Then ps.Dispose()
        End Try
        ' The print is logged with the current scope caption only when the preview completed
        ' without an exception.
        TelvaBexModule.SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] ضمن [ " & _balanceScopeCaption & " ]")
    End Sub

    Private Sub TreeID_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ERR = OBJ.GetDataRowByQuery("SELECT TreeID, ItemName FROM TblItem WHERE TreeID=" & OBJ.ToDec(TreeID.Text), Me)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTreeMelsavel.TreeID_KeyDown", Me, MessageBoxIcon.Error)
            BtnNew_Click(Nothing, Nothing)
            Exit Sub
        Else
            FromDate.Select()
        End If
    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The delete button reuses the Delete-key path to clear the account, and marks the click
        ' so the Click handler that follows does not open the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim FrmSearchTree As New FrmSearchTree
        Dim SQLitem As String
        ' Lists only accounts that are the parent of some other account. The parent name falls
        ' back to the account's own name when there is no parent row.
        SQLitem = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID IN (SELECT TreeParentID FROM TblTree) "
        FrmSearchTree.SQLQuery = SQLitem
        FrmSearchTree.ShowDialog()
        If FrmSearchTree.TreeID <> 0 Then
            TreeID.Text = FrmSearchTree.TreeID
            TreeName.Text = FrmSearchTree.TreeName
            TreeParentID.Text = FrmSearchTree.TreeID
            TreeParentNum.Text = FrmSearchTree.TreeNum
            ' The chosen account becomes the parent and the levels count down from it. Example: a
            ' chosen account at level 2 gives TreeParentLevel 3 and TreeLevel 4.
            TreeParentLevel.Text = FrmSearchTree.TreeLevel + 1
            TreeLevel.Text = OBJ.ToDec(TreeParentLevel.Text) + 1
        End If
    End Sub

    Private Sub TreeName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName.KeyDown
        ' Enter on an empty box, or Up/Down, opens the picker. Back or Delete clears both name and
        ' ID only when the editor is not in free-text (Standard) style.
        If (e.KeyCode = Keys.Enter And TreeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso (TreeName.Properties.TextEditStyle <> TextEditStyles.Standard) Then
            TreeName.Text = ""
            TreeID.Text = ""
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        ' Swallows the Click that follows a delete-button press, so clearing does not reopen the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If (TreeName.Properties.TextEditStyle <> TextEditStyles.Standard) Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' A read-only cost-centre box never opens the picker. The delete button above is still
        ' processed before this check.
        If TreeCostName.ReadOnly = True Then Exit Sub
        Dim FrmSearch As New FrmSearch
        Dim SQLitem As String
        Dim STR As String = ""


        ' Users whose ShowHideTree flag is 0 are not offered cost centres marked HideTreeCost.
        ' Deleted rows (Del = 1) are always excluded.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowHideTree") = 0 Then STR = " AND HideTreeCost=0 "
        ' Columns are aliased to i, no and name, the shape FrmSearch reads back as ReturnedNo and
        ' ReturnedName.
        SQLitem = "SELECT TreeCostID AS i, TreeCostID AS no, TreeCostName AS name FROM TblTreeCost WHERE Del<>1 " & STR & ""
        FrmSearch.Query = SQLitem

        FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "مركز التكلفة"
        FrmSearch.ShowDialog()
        If FrmSearch.ReturnedNo <> 0 Then
            TreeCostID.Text = FrmSearch.ReturnedNo
            TreeCostName.Text = FrmSearch.ReturnedName
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeCostName.KeyDown
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso (TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard) Then
            TreeCostName.Text = ""
            TreeCostID.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If (TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard) Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        Try
            Dim SelectedNO As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colTreeID))
            Dim SelectedName As String = GridView1.GetFocusedRowCellDisplayText(colTreeName)
            ' Rows with no account number (value 0) do nothing.
            If SelectedNO = 0 Then Exit Sub
            Dim FrmTreeHaraka As New FrmTreeHaraka
            FrmTreeHaraka.SelectedTreeID = SelectedNO
            FrmTreeHaraka.SelectedTreeName = SelectedName
            ' MinimizeBox False plus SelectedTreeID is the same pair this form's Form_Load reads
            ' to start a search on open. FrmTreeHaraka is shown non-modally and owned by this
            ' form.
            FrmTreeHaraka.MinimizeBox = False
            FrmTreeHaraka.Show(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTreeMelsavel.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub DayNumber_EditValueChanged(sender As Object, e As EventArgs) Handles DayNumber.EditValueChanged
        ' Clearing the day count clears both dates.
        If DayNumber.Text.Trim = "" Then
            FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
            Exit Sub
        End If
        ' Every branch here sets FromDate to 1 January of the current year, and only when it is
        ' empty.
        If ProgDr("YearStartDate") <> Nothing AndAlso IsDate(ProgDr("YearStartDate")) Then
            If FromDate.EditValue = Nothing Then FromDate.EditValue = New Date(Now.Year, 1, 1)
        Else
            If FromDate.EditValue = Nothing Then FromDate.EditValue = New Date(Now.Year, 1, 1)
        End If
        If FromDate.EditValue = Nothing Then FromDate.EditValue = New Date(Now.Year, 1, 1)
        ' ToDate is the current date and time minus the day count. Example: 30 gives 30 days
        ' before now, time of day included. Setting either date also fires BalanceFiltersChanged
        ' and clears any shown result.
        ToDate.EditValue = Now.AddDays(OBJ.ToDec(DayNumber.Text) * -1)

    End Sub

    Private Sub DayNumber_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DayNumber.KeyPress
        OBJ.AllowDicemal(DayNumber, e)
    End Sub

    ''' <summary>
    ''' Each wheel notch moves the focused row by one, stopping at the first and last rows. Marking
    ''' the event handled suppresses the grid's normal scrolling.
    ''' </summary>
    Private Sub GridView1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentIndex As Integer = GridView1.FocusedRowHandle
            ' Check the direction of the mouse wheel scroll
            If e.Delta > 0 Then
                ' Scrolled up
                If currentIndex > 0 Then
                    GridView1.FocusedRowHandle = currentIndex - 1
                End If
            Else
                ' Scrolled down
                If currentIndex < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = currentIndex + 1
                End If
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True ' Prevents default scrolling behavior
        End If
    End Sub

End Class
