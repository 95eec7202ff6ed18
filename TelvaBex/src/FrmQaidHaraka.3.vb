' Builds and prints a daily journal-movement report in a grid. On load the form checks access,
' sets every column to word-wrap, formats the date column, hides dimension and currency columns
' the user or system does not support, attaches the column plan and report shell, then resets the
' filters through BtnNew_Click. BindReportGrid loads a result table into the grid, and
' BuildPrintLink turns the same grid into a framed, right-to-left printable document. Picking an
' account fills TreeID, TreeName and MobileNo together, and deleting one clears all three.
Imports DevExpress.Printing.HTMLExportContext
Imports DevExpress.XtraEditors
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmQaidHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The report shell gets the first chance at every command key, and it is created on demand
    ''' because a key can arrive before Load has run. Only unhandled keys reach the base form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Begin/EndDataUpdate bracket the rebind, and EndDataUpdate sits in Finally so the view
    ''' resumes even if binding throws. A Nothing table counts as zero rows. Auto row height and
    ''' best-fit run only up to ReportGridAutoLayoutRowLimit rows; above it, rows keep a fixed
    ''' height and columns keep their widths, so the grid does not measure every row.
    ''' </summary>
    Private Sub BindReportGrid(table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            GridControl1.DataSource = table
            Dim rows = If(table Is Nothing, 0, table.Rows.Count)
            GridView1.OptionsView.RowAutoHeight = rows <= ReportGridAutoLayoutRowLimit
            If rows <= ReportGridAutoLayoutRowLimit Then GridView1.BestFitColumns()
        Finally
            GridView1.EndDataUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The plan is attached once and cached in _columnPlan, so Load and every print call share one
    ''' instance. It receives the column order, the old-layout defaults, the visibility rules and
    ''' the print-weight callback.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, DailyMovementLayoutVersion, AddressOf DailyMovementColumnOrder, AddressOf DailyMovementDefaultsForOldLayout, AddressOf EnforceDailyMovementColumnRules, AddressOf DailyMovementPrintWeight)
        Return _columnPlan
    End Function

    ''' <summary>
    ''' Gives the column order handed to the plan; colTreeParentName is left out of this list.
    ''' </summary>
    Private Function DailyMovementColumnOrder() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {colDocumentDate, colQaidID, colDocumentTypeName, colDocumentNo, colTreeName, colTreeCostName, colProjectName, colBranchName, colKmiaShra, colKmiaPay, colCurrName, colCurrSarf, ColNote}
    End Function

    ''' <summary>
    ''' These rules only ever hide columns: cost center when the access check fails, and both
    ''' currency columns on a single-currency system. Both assignments on the currency line belong
    ''' to the single-line If.
    ''' </summary>
    Private Sub EnforceDailyMovementColumnRules()
        If Not FormAccess("مراكز التكلفة", False) Then colTreeCostName.Visible = False
        If IsSysMultiCurr = False Then colCurrName.Visible = False : colCurrSarf.Visible = False
    End Sub

    ''' <summary>
    ''' Forces the core columns visible and the parent-account column hidden. The cost-center,
    ''' project and branch columns follow the SilaReportDimensions settings, and the currency
    ''' columns follow IsSysMultiCurr.
    ''' </summary>
    Private Sub DailyMovementDefaultsForOldLayout()
        colTreeParentName.Visible = False
        For Each column In {colDocumentDate, colQaidID, colDocumentTypeName, colDocumentNo, colTreeName, colKmiaShra, colKmiaPay, ColNote}
            column.Visible = True
        Next
        colTreeCostName.Visible = SilaReportDimensions.CostCentersVisible()
        colProjectName.Visible = SilaReportDimensions.ProjectsVisible()
        colBranchName.Visible = SilaReportDimensions.BranchesVisible()
        colCurrName.Visible = IsSysMultiCurr
        colCurrSarf.Visible = IsSysMultiCurr
    End Sub

    ''' <summary>
    ''' Weights are keyed by FieldName, not by column name, so a column bound to a field not listed
    ''' here gets the default of 90; for example, Note weighs 200 against 90 for QaidID.
    ''' </summary>
    Private Shared Function DailyMovementPrintWeight(column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Select Case column.FieldName
            Case "Note" : Return 200
            Case "TreeName" : Return 180
            Case "DocumentTypeName", "TreeCostName" : Return 120
            Case "ProjectName", "BranchName" : Return 110
            Case "DocumentDate" : Return 105
            Case "ma", "da" : Return 100
            Case "DocumentNo", "CurrSarf" : Return 100
            Case "QaidID" : Return 90
            Case "CurrName" : Return 80
            Case Else : Return 90
        End Select
    End Function

    Private Sub FrmItemJard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without access the form shows the warning, closes, and skips all remaining setup.
        If Not FormAccess(Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        GridView1.OptionsView.RowAutoHeight = True

        'wrap the text in all grid columns
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            ' Each column gets its own new memo editor so wrapped text can show inside grid cells.
            Dim namedColumn As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(col.Name)
            namedColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
            Dim editor As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
            namedColumn.ColumnEdit = editor
        Next

        With GridView1.Columns.ColumnByName(colDocumentDate.Name)
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            .DisplayFormat.FormatString = SysDateFormat
        End With

        SilaReportDimensions.ApplyWorkOrderLayoutFilter(GarmetraAmalID, GarmetraAmalName, ReportLayoutGarmetraAmalName)

        ' Hides the same columns that EnforceDailyMovementColumnRules hides, directly on the grid
        ' at load time.
        If FormAccess("مراكز التكلفة", False) = False Then
            GridView1.Columns.ColumnByName(colTreeCostName.Name).Visible = False
        End If

        If IsSysMultiCurr = False Then
            GridView1.Columns.ColumnByName(colCurrName.Name).Visible = False
            GridView1.Columns.ColumnByName(colCurrSarf.Name).Visible = False
        End If
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        ' Shows or hides the cost-center, project and branch columns by dimension settings; no
        ' columns are passed for the fourth dimension.
        SilaReportDimensions.ApplyDimensionColumns(GridView1, {colTreeCostName}, {colProjectName}, Nothing, {colBranchName})

        ' The plan and shell are set up before BtnNew_Click, so the filter reset runs with both
        ' already in place.
        ColumnPlan()
        EnsureReportShell()
        BtnNew_Click(Nothing, Nothing)
        If Not String.IsNullOrWhiteSpace(WorkspaceReportTitle) Then Me.Text = WorkspaceReportTitle.Trim()
        ' When the workspace limits the sheet scope, the sheet field becomes read-only unless the
        ' workspace allows choosing a sheet.
        If HasWorkspaceSheetScope() Then SheetName.ReadOnly = Not WorkspaceAllowSheetSelection
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' Resets every filter to its starting state, then fills in the user's default cost center
        ' when UserDr holds a nonzero TreeCostID.
        OBJ.ClearControls(Me, "CLEAR")
        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
        If Not IsNothing(UserDr) Then
            If UserDr.Item("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr.Item("TreeCostID")
                TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & UserDr.Item("TreeCostID"), "TreeCostName")
            End If
        End If
        ' The cost-center field stays editable only when the access check passes and the user may
        ' change cost centers; with no UserDr, the access check alone decides.
        If Not FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr.Item("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)

        ' Clears the previous result and the running totals, and sets both dates to today so a
        ' fresh search covers a single day.
        GridControl1.DataSource = Nothing
        SumMa = 0.0
        SumDa = 0.0
        SumMelsavel = 0.0
        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date
        BtnSearch.Select()
    End Sub


    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        ' The workspace title overrides the default title when it is not blank.
        Dim frame As New VelratoReportFrameInfo With _
        {
            .Title = If(String.IsNullOrWhiteSpace(WorkspaceReportTitle), "تقرير حركة القيود اليومية", WorkspaceReportTitle.Trim()),
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' Uses the shell's applied filter title when there is one; otherwise it captures the
        ' current filter values.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return frame
    End Function

    ''' <summary>
    ''' Each call creates a new PrintingSystem and link, so the caller owns both and must dispose
    ''' them, as BtnPrint_Click does. The column plan adjusts the link before the report frame is
    ''' applied on top.
    ''' </summary>
    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) As DevExpress.XtraPrinting.PrintableComponentLink
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem
        Dim printableComponentLink1 As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(printableComponentLink1)
        printableComponentLink1.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(printableComponentLink1)
        ColumnPlan().PreparePrint(printableComponentLink1)
        printableComponentLink1.RightToLeftLayout = True
        VelratoReportFrame.Apply(printableComponentLink1, BuildPrintFrame(company))

        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير حركة القيود اليومية"
        Return printableComponentLink1
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            ' The wait form covers document creation. It is closed inside its own Try so a failed
            ' close does not abort showing the report.
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Me, False, False, "يرجى الانتظار", "جاري تحضير التقرير...")

            Dim printableComponentLink1 = BuildPrintLink()

            Dim report As New FrmReport
            report.docViewer.DocumentSource = printableComponentLink1
            ' The document is generated after it is attached to the viewer, then the viewer is
            ' refreshed once the wait form is gone.
            printableComponentLink1.CreateDocument()

            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try

            report.docViewer.Refresh()
            report.DocumentTitel = Me.Text
            ' Passes the selected account ID and its phone number to the report form along with
            ' the title.
            report.HesabNum = TreeID.Text
            report.reciver_number = MobileNo.Text
            report.ShowDialog()
            report.Dispose()
            ' After the modal preview closes, the report form, the printing system and the link
            ' are disposed in that order.
            printableComponentLink1.PrintingSystemBase.Dispose()
            printableComponentLink1.Dispose()
        Catch ex As Exception
            ' The wait form may still be open when an error occurs, so closing it is retried here
            ' with every error swallowed before the failure is shown.
            Try
                Try
                    DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                Catch
                End Try
            Catch
            End Try
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmQaidHaraka.BtnPrint_Click", Me, "خطأ: " + ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub TreeID_KeyDown(sender As Object, e As KeyEventArgs)
        ' A non-empty ERR means the lookup failed; the form is then fully reset. On success, focus
        ' moves to the start date.
        ERR = OBJ.GetDataRowByQuery("SELECT TreeID, ItemName FROM TblItem " & "WHERE TreeID=" & OBJ.ToDec(TreeID.Text), Me)
        If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmQaidHaraka.TreeID_KeyDown", Me, MessageBoxIcon.Error) : BtnNew_Click(Nothing, Nothing) : Exit Sub
        FromDate.Select()
    End Sub

    'From Table TblTree
    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The delete button is marked first so the Click that follows it is swallowed in
        ' TreeName_Click, then it is handled as a Delete key.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim SearchTreeFrm As New FrmSearchTree
        ' Lists only accounts that are not the parent of any other account, so only leaf accounts
        ' can be picked.
        SearchTreeFrm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        SearchTreeFrm.ChildOnly = False
        SearchTreeFrm.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        If ProgDr.Item("TreeType") = 1 Then '1=مجموعات محاسبية
            SearchTreeFrm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        SearchTreeFrm.ShowDialog()
        ' A TreeID of 0 means the search was closed without a choice, so the current account is
        ' kept.
        If SearchTreeFrm.TreeID = 0 Then Exit Sub
        TreeID.Text = SearchTreeFrm.TreeID
        TreeName.Text = SearchTreeFrm.TreeName
        'GetQuery

        Dim Qu = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text)
        MobileNo.Text = OBJ.GetValue(Qu, "MobileNo")

    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        ' And binds tighter than Or, so this reads as (Enter with an empty name) or Up or Down.
        If e.KeyCode = Keys.Enter And TreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace or Delete clears the account ID, name and phone together, but only when
            ' the field is not in free-text Standard style.
            If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName.Text = "" : TreeID.Text = "" : MobileNo.Text = ""
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        ' A click that came from the delete button is consumed here; any other click opens the
        ' account search unless the field allows free typing.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName_ButtonClick(Nothing, Nothing)
    End Sub
End Class
