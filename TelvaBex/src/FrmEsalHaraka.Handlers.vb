' The receipt movement report's load, closing, reset, print and grid events, handled as the
' sibling movement reports handle theirs.
Partial Public Class FrmEsalHaraka

    Private Sub FrmEsalHaraka_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With GridView1.Columns.ColumnByName(colDocumentDate.Name)
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            .DisplayFormat.FormatString = SysDateFormat
        End With
        SilaReportDimensions.ApplyWorkOrderLayoutFilter(GarmetraAmalID, GarmetraAmalName, ReportLayoutGarmetraAmalName)
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaReportDimensions.ApplyDimensionColumns(GridView1, {colTreeCostName}, {colProjectName}, Nothing, {colBranchName})
        ' The plan is attached once, after the visibility rules above, and reused by printing.
        If _columnPlan Is Nothing Then _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion, Function() {colDocumentDate, colEsalID, colDocumentNo, colTreeName_ma, colTreeName_da, colTreeCostName, colProjectName, colBranchName, colEsalAlQema, colEsalAlkhasm, colUserName, colEsalNote}, Nothing)
        EnsureReportShell()
        Text = GetEffectiveReportTitle()
        If UsesWorkspaceSheetFilter() Then SheetName.ReadOnly = Not WorkspaceAllowSheetSelection
        RefreshReceiptUserScope()
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
        ' In workspace mode an empty book means all permitted books, as the book picker shows it.
        If UsesWorkspaceSheetFilter() Then SheetID.Text = String.Empty : SheetName.Text = "كل الدفاتر المسموحة"
        GridControl1.DataSource = Nothing
        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date
        BtnSearch.Select()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        EnsureReportShell()
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(ps) With {.Component = GridControl1}
        ps.Links.Add(link)
        SilaGridPrint.PrepareRightToLeft(link)
        If _columnPlan IsNot Nothing Then _columnPlan.PreparePrint(link)
        link.RightToLeftLayout = True
        Dim frame As New VelratoReportFrameInfo With {.Title = GetEffectiveReportTitle(), .BranchId = BranchID.Text, .PrintedBy = Convert.ToString(UserCaption), .PrintedAt = Now}
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        VelratoReportFrame.Apply(link, frame)
        Dim report As New FrmReport
        report.docViewer.DocumentSource = link
        link.CreateDocument()
        report.docViewer.Refresh()
        report.DocumentTitel = Text
        report.ShowDialog()
    End Sub

    Private Sub FrmEsalHaraka_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The number hook is let go at closing: a report shown as a dialog is not disposed when it
        ' closes, and the hook's shared settings handler would keep it alive. Shown attaches it again.
        If e.Cancel OrElse _receiptNumberGrid Is Nothing Then Exit Sub
        _receiptNumberGrid.Dispose()
        _receiptNumberGrid = Nothing
    End Sub

    Private Sub GridControl1_DataSourceChanged(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        ' The raw __Number_ copies feed sorting, totals and the display hook; they are never shown.
        VelratoNumberOutputOnly.HideAliases(GridView1, "__Number_EsalAlQema", "__Number_EsalAlkhasm")
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim esalID As Long = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colEsalID), Nothing))
        Dim sheetID As Integer = CInt(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing))
        ' A row without a receipt or book opens nothing.
        If esalID = 0 OrElse sheetID = 0 Then Exit Sub
        Dim formType As Integer
        Using cn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString), cmd As New SqlClient.SqlCommand("SELECT DocumentType FROM TblSheet WHERE SheetID=@SheetID", cn)
            cmd.Parameters.AddWithValue("@SheetID", sheetID)
            cn.Open()
            formType = CInt(OBJ.ToDec(cmd.ExecuteScalar(), Nothing))
        End Using
        If formType = 19 OrElse formType = 20 Then
            Dim frm As New FrmCurrencyEsal With {.DocumentType_Sheet = sheetID, .SelectedEsalID = esalID, .MinimizeBox = False}
            frm.Show(Me)
        ElseIf formType = 21 Then
            Dim frm As New FrmEsalHajez With {.DocumentType_Sheet = sheetID, .SelectedEsalID = esalID, .MinimizeBox = False}
            frm.Show(Me)
        Else
            Dim frm As New FrmEsal With {.FormType_Number = formType, .DocumentType_Sheet = sheetID, .SelectedEsalID = esalID, .MinimizeBox = False}
            frm.Show(Me)
        End If
    End Sub

End Class
