' Shows an invoice movement report in a DevExpress grid, with filters for store, cost center,
' project, branch, work order and document type, and printing of the result. The Load handler
' checks the license, sets up column editors, defaults, amount summaries and dimension filters,
' then calls BtnNew_Click to reset the filters and run a first search when a document type can be
' read. Column order, default visibility, visibility rules and print widths are handed as
' callbacks to a column plan that is created once and cached in _columnPlan. Flags on UserDr
' (ShowSarPay, ChangeStore, ChangeTreeCost, StoreID, TreeCostID) decide which amount columns
' appear and which filters the user may edit. Printing builds a fresh PrintableComponentLink
' framed with title, filters and footer totals, shows it in FrmReport, then disposes it.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.Data.Filtering.Helpers
Imports Newtonsoft.Json
Imports OfficeOpenXml
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports System.Net.Mail
Imports DevExpress.Mvvm.Native
Imports DevExpress.DataProcessing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.Office.Utils
Imports System.Math
Imports DevExpress.Office.Crypto
Imports DevExpress.Office.History
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.CodeParser
Imports DevExpress.Office
Imports DevExpress.Spreadsheet
Imports DevExpress.Export.Xl
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.DataAccess.ObjectBinding
Imports DevExpress.DataAccess.BindingSource
Imports DevExpress.DataAccess
Imports DevExpress.DashboardCommon
Imports System.ComponentModel
Imports ZaldaTor

Partial Public Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Binds a result table inside BeginDataUpdate/EndDataUpdate so the grid redraws once; the
    ''' Finally block ends the update even if the protection policy or binding throws, so the view
    ''' is never left frozen.
    ''' </summary>
    Private Sub BindReportGrid(ByVal table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            SilaInventoryReportQueryPolicy.ProtectReportData(table)
            GridControl1.DataSource = table
            ' Protection runs twice: once with the policy's own column choice, then with the
            ' invoice money fields named explicitly, including the agent value, paid and remaining
            ' amounts.
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1)
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1, "FatoraTotal", "FatoraAlkhasm", "FatoraAlsafy", "FatoraRebah", "MandobQema", "FatoraAlmadfo", "FatoraAlbaqy")
            ' A Nothing table counts as zero rows, so auto height stays on; a table with more rows
            ' than ReportGridAutoLayoutRowLimit turns it off to keep large results fast to lay
            ' out.
            Dim rowCount As Integer = If(table Is Nothing, 0, table.Rows.Count)
            GridView1.OptionsView.RowAutoHeight = rowCount <= ReportGridAutoLayoutRowLimit
        Finally
            GridView1.EndDataUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The version key handed to the column plan changes with the manufacturing selection state, so
    ''' the plan receives a different key in each mode.
    ''' </summary>
    Private ReadOnly Property InvoiceMovementLayoutVersion() As String
        Get
            Return If(VelratoManufacturingDemandGridSupport.SelectionActive(), "S-C1552", "S-C1486")
        End Get
    End Property

    ''' <summary>
    ''' Attach runs only on the first call; later calls return the cached plan. Load calls this
    ''' after every column visibility setting is in place.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, InvoiceMovementLayoutVersion, AddressOf InvoiceMovementColumnOrder, AddressOf InvoiceMovementDefaultsForOldLayout, AddressOf EnforceInvoiceMovementColumnRules, AddressOf InvoiceMovementPrintWeight)
        Return _columnPlan
    End Function

    ''' <summary>
    ''' The order the column plan arranges; colFatoraID, colMandobQema and colEstehqaqDate are not
    ''' in the list.
    ''' </summary>
    Private Function InvoiceMovementColumnOrder() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {colDocumentDateTime, colDocumentTypeName, colDocumentNo, colSilaMfgStatus, colTreeName, colProjectName, colBranchName, colTreeCostName, colFatoraTotal, colFatoraAlkhasm, colFatoraAlsafy, colFatoraAlmadfo, colFatoraAlbaqy, colDaysOverdue, colSadadType, colFatoraRebah, colUserName, colFatoraNote}
    End Function

    ''' <summary>
    ''' These rules only hide columns and never show them. Amount columns are hidden when the user
    ''' has ShowSarPay = 0; with no UserDr they are left as they are. Dimension columns and the
    ''' manufacturing status column are hidden when their feature is off.
    ''' </summary>
    Private Sub EnforceInvoiceMovementColumnRules()
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            For Each column In {colFatoraTotal, colFatoraAlkhasm, colFatoraAlsafy, colFatoraRebah, colMandobQema}
                column.Visible = False
            Next
        End If

        If Not SilaReportDimensions.ProjectsVisible() Then colProjectName.Visible = False
        If Not SilaReportDimensions.BranchesVisible() Then colBranchName.Visible = False
        If Not SilaReportDimensions.CostCentersVisible() Then colTreeCostName.Visible = False
        If Not VelratoManufacturingDemandGridSupport.SelectionActive() Then colSilaMfgStatus.Visible = False
    End Sub

    ''' <summary>
    ''' Default visibility for a layout without a saved version: the ID, agent value, due date, cost
    ''' center and days overdue columns start hidden, even when cost centers are enabled, and the
    ''' core document columns start shown.
    ''' </summary>
    Private Sub InvoiceMovementDefaultsForOldLayout()
        For Each column In {colFatoraID, colMandobQema, colEstehqaqDate, colTreeCostName, colDaysOverdue}
            column.Visible = False
        Next

        For Each column In {colDocumentDateTime, colDocumentTypeName, colDocumentNo, colTreeName, colFatoraAlmadfo, colFatoraAlbaqy, colSadadType, colUserName, colFatoraNote}
            column.Visible = True
        Next

        colProjectName.Visible = SilaReportDimensions.ProjectsVisible()
        colBranchName.Visible = SilaReportDimensions.BranchesVisible()
        colSilaMfgStatus.Visible = VelratoManufacturingDemandGridSupport.SelectionActive()

        ' Amount columns are shown when there is no user row or when ShowSarPay is non-zero, which
        ' is the opposite of the test in EnforceInvoiceMovementColumnRules.
        If IsNothing(UserDr) OrElse UserDr("ShowSarPay") <> 0 Then
            For Each column In {colFatoraTotal, colFatoraAlkhasm, colFatoraAlsafy, colFatoraRebah}
                column.Visible = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Relative print widths keyed by field name, so they also apply to columns not in the order
    ''' list; any unlisted field gets 80. For example, TreeName at 140 prints a little under twice
    ''' as wide as a default column.
    ''' </summary>
    Private Shared Function InvoiceMovementPrintWeight(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Select Case column.FieldName
            Case "TreeName" : Return 140
            Case "FatoraNote" : Return 85
            Case "DocumentDateTime" : Return 110
            Case "DocumentTypeName", "DocumentNo" : Return 95
            Case "SadadType" : Return 85
            Case "FatoraRebah" : Return 90
            Case "UserName", "ProjectName", "BranchName", "TreeCostName" : Return 75
            Case "FatoraAlkhasm" : Return 70
            Case Else : Return 80
        End Select
    End Function



    Private Sub FrmFatoraHaraka_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without license access the form shows a warning and closes before any grid or filter
        ' setup runs.
        If FormAccess(Tag, False) = False Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Exit Sub
        End If

        GridView1.OptionsView.RowAutoHeight = True
        ' Every column gets word wrap and its own new memo editor, so long names and notes wrap
        ' inside cells together with RowAutoHeight.
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            Dim Col1 As DevExpress.XtraGrid.Columns.GridColumn
            Col1 = GridView1.Columns.ColumnByName(col.Name)
            Col1.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            Dim riMemo As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
            Col1.ColumnEdit = riMemo
        Next


        ' The document date column then swaps its memo editor for a date editor showing
        ' year-month-day and hour:minute. The editor is registered in the grid's RepositoryItems
        ' before it is assigned.
        Dim riDateEdit = New RepositoryItemDateEdit()
        riDateEdit.Mask.EditMask = "yyyy-MM-dd HH:mm"
        riDateEdit.Mask.UseMaskAsDisplayFormat = True
        riDateEdit.CalendarTimeEditing = True
        riDateEdit.CalendarView = DevExpress.XtraEditors.Repository.CalendarView.Classic
        riDateEdit.VistaDisplayMode = False
        riDateEdit.CalendarTimeProperties.Mask.EditMask = "HH:mm"
        riDateEdit.CalendarTimeProperties.EditMask = "HH:mm"
        GridControl1.RepositoryItems.Add(riDateEdit)
        GridView1.Columns(colDocumentDateTime.FieldName).ColumnEdit = riDateEdit
        GridView1.Columns(colDocumentDateTime.FieldName).DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        GridView1.Columns(colDocumentDateTime.FieldName).DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        ' Forces the grid to initialize so the ColumnByName lookups below find the created
        ' columns.
        GridControl1.ForceInitialize()

        ' A non-zero StoreID on the user row preselects that store. A value of 0 means no default
        ' store, so the store filter stays empty.
        If Not IsNothing(UserDr) AndAlso (UserDr("StoreID") <> 0) Then
            StoreID.Text = UserDr("StoreID")
            StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & CLng(UserDr("StoreID")), "StoreName")
        End If

        ' ChangeStore = 0 locks the store editor. BtnNew_Click treats a disabled store editor as a
        ' signal to restore the store after clearing.
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeStore") = 0 Then
            StoreName.Enabled = False
        Else
            StoreName.Enabled = True
        End If

        SilaReportDimensions.ApplyWorkOrderLayoutFilter(GarmetraAmalID, GarmetraAmalName, ReportLayoutGarmetraAmalName)

        ' Users with ShowSarPay = 0 lose the amount columns and cannot bring them back from the
        ' column chooser.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            GridView1.Columns.ColumnByName(colFatoraTotal.Name).Visible = False
            GridView1.Columns.ColumnByName(colFatoraAlkhasm.Name).Visible = False
            GridView1.Columns.ColumnByName(colFatoraAlsafy.Name).Visible = False
            GridView1.Columns.ColumnByName(colFatoraRebah.Name).Visible = False
            GridView1.Columns.ColumnByName(colMandobQema.Name).Visible = False
            GridView1.Columns.ColumnByName(colFatoraTotal.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colFatoraAlkhasm.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colFatoraAlsafy.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colFatoraRebah.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colMandobQema.Name).OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colFatoraTotal.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colFatoraAlkhasm.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colFatoraAlsafy.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colFatoraRebah.Name).OptionsColumn.AllowShowHide = True
            GridView1.GroupSummary.Add(DevExpress.Data.SummaryItemType.Sum, "FatoraTotal", GridView1.Columns("FatoraTotal"))
            GridView1.GroupSummary.Add(DevExpress.Data.SummaryItemType.Sum, "FatoraAlkhasm", GridView1.Columns("FatoraAlkhasm"))
            GridView1.GroupSummary.Add(DevExpress.Data.SummaryItemType.Sum, "FatoraAlsafy", GridView1.Columns("FatoraAlsafy"))
            GridView1.GroupSummary.Add(DevExpress.Data.SummaryItemType.Sum, "FatoraRebah", GridView1.Columns("FatoraRebah"))

            ' Group summaries are rebuilt from an empty list, so each of the four money columns
            ' ends with one captioned sum item defined below.
            GridView1.GroupSummary.Clear()

            ' إنشاء كائن لتلخيص المجموعة المطلوب
            Dim gridSum = New DevExpress.XtraGrid.GridGroupSummaryItem()
            gridSum.FieldName = "FatoraTotal" ' تحديد العمود الذي سيتم جمع قيمه
            gridSum.SummaryType = DevExpress.Data.SummaryItemType.Sum ' تحديد نوع التلخيص (جمع)
            ' The n3 format shows the group total with three decimals after the caption.
            gridSum.DisplayFormat = "  الإجمالي: {0:n3}"

            ' إضافة عنصر التلخيص إلى ملخصات المجموعات
            Me.GridView1.GroupSummary.Add(gridSum)

            ' إنشاء كائن لتلخيص المجموعة المطلوب
            Dim gridSum1 = New DevExpress.XtraGrid.GridGroupSummaryItem()
            gridSum1.FieldName = "FatoraAlkhasm" ' تحديد العمود الذي سيتم جمع قيمه
            gridSum1.SummaryType = DevExpress.Data.SummaryItemType.Sum ' تحديد نوع التلخيص (جمع)
            gridSum1.DisplayFormat = "  الخصم: {0:n3}"

            ' إضافة عنصر التلخيص إلى ملخصات المجموعات
            Me.GridView1.GroupSummary.Add(gridSum1)

            ' إنشاء كائن لتلخيص المجموعة المطلوب
            Dim gridSum2 = New DevExpress.XtraGrid.GridGroupSummaryItem()
            gridSum2.FieldName = "FatoraAlsafy" ' تحديد العمود الذي سيتم جمع قيمه
            gridSum2.SummaryType = DevExpress.Data.SummaryItemType.Sum ' تحديد نوع التلخيص (جمع)
            gridSum2.DisplayFormat = "  الصافي: {0:n3}"

            ' إضافة عنصر التلخيص إلى ملخصات المجموعات
            Me.GridView1.GroupSummary.Add(gridSum2)

            ' إنشاء كائن لتلخيص المجموعة المطلوب
            Dim gridSum3 = New DevExpress.XtraGrid.GridGroupSummaryItem()
            gridSum3.FieldName = "FatoraRebah" ' تحديد العمود الذي سيتم جمع قيمه
            gridSum3.SummaryType = DevExpress.Data.SummaryItemType.Sum ' تحديد نوع التلخيص (جمع)
            gridSum3.DisplayFormat = "  هامش الربح: {0:n3}"

            ' إضافة عنصر التلخيص إلى ملخصات المجموعات
            Me.GridView1.GroupSummary.Add(gridSum3)
        End If
        ' Project, branch and cost center filters are configured after the summaries, and the
        ' dimension columns are tied to their feature settings.
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        SilaReportDimensions.ApplyDimensionColumns(GridView1, {colTreeCostName}, {colProjectName}, Nothing, {colBranchName})

        ' The manufacturing status column is both visible and available in the column chooser only
        ' while the manufacturing selection is active.
        Dim sharedColumnSelection = VelratoManufacturingDemandGridSupport.SelectionActive()
        colSilaMfgStatus.OptionsColumn.AllowShowHide = sharedColumnSelection
        colSilaMfgStatus.Visible = sharedColumnSelection
        ' Creating the plan here applies the saved or default layout on top of all the visibility
        ' settings made above.
        ColumnPlan()

        ' Resets the filters to their defaults, which may also run the first search.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub FrmFatora_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing


    End Sub

    ''' <summary>
    ''' Succeeds when a positive sheet ID is entered, leaving documentType at 0, or when the
    ''' selected list item yields a document type. Otherwise it tells the user to pick one, focuses
    ''' the list and returns False.
    ''' </summary>
    Private Function TryCaptureDocumentScope(ByRef documentType As Integer) As Boolean
        documentType = 0

        If OBJ.ToDec(SheetID.Text, Nothing) > 0 Then Return True
        If SilaInventoryReportQueryPolicy.TryReadDocumentTypeValue(DocumentTypeName.SelectedItem, documentType) Then Return True

        XtraMessageBox.Show("اختر نوع المستند أو دفترًا قبل البحث. إذا كانت قائمة الأنواع فارغة، أعد فتح التقرير بعد التحقق من الاتصال.", "فلاتر التقرير", MessageBoxButtons.OK, MessageBoxIcon.Information)
        DocumentTypeName.Select()
        Return False
    End Function


    ''' <summary>
    ''' ClearControls wipes every input, so the store is captured first and put back when its editor
    ''' is locked, keeping users who may not change store on their assigned store.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Dim savedStoreId As String = StoreID.Text
        Dim storeCaption As String = StoreName.Text
        Dim preserveStore = Not StoreName.Enabled
        OBJ.ClearControls(Me, "CLEAR")

        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
        If preserveStore Then
            StoreID.Text = savedStoreId
            StoreName.Text = storeCaption
        End If

        ' Like the store, a non-zero TreeCostID on the user row presets the cost center.
        If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
            TreeCostID.Text = UserDr("TreeCostID")
            TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & CLng(UserDr("TreeCostID")), "TreeCostName")
        End If

        ' The cost center stays editable only with cost center access and when ChangeTreeCost is
        ' not 0. With access and no user row, it is enabled.
        If FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If


        ' The cost center filter is reset after the default is assigned, so the reset sees the
        ' user's cost center.
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)

        GridControl1.DataSource = Nothing

        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date
        EstehqaqDate.EditValue = Now
        RefreshDocumentUserScope()
        ' Document types 7, 8, 9, 11, 12, 19, 20 and 21 are excluded, along with any types the
        ' workflow settings hide, and the list is sorted by type number.
        Dim docQ As String = "SELECT * FROM TblDocumentType WHERE DocumentType<>7 AND DocumentType<>8 AND DocumentType<>9 AND DocumentType<>11 AND DocumentType<>12 AND DocumentType<>19 AND DocumentType<>20 AND DocumentType<>21" & VelratoOrderWorkflowSettings.HiddenDocumentTypeFilter("DocumentType", "AND") & "ORDER BY DocumentType"
        Dim documentTypeLoadError As String = Nothing
        Try
            ' FillDxList reports failure as a returned message, and a thrown exception goes
            ' through the same path, so the list ends empty with nothing selected and one warning
            ' is shown.
            documentTypeLoadError = OBJ.FillDxList(DocumentTypeName, docQ, "DocumentTypeName", "DocumentType")
        Catch ex As Exception
            documentTypeLoadError = ex.Message
        End Try
        If Not String.IsNullOrWhiteSpace(documentTypeLoadError) Then
            DocumentTypeName.Properties.Items.Clear()
            DocumentTypeName.SelectedIndex = -1
            XtraMessageBox.Show("تعذر تحميل أنواع المستندات. تحقق من الاتصال ثم أعد فتح التقرير.", "فلاتر التقرير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Dim searchDocumentTypeReady As Boolean
        Dim documentTypeValue As Integer
        ' A positive WorkspaceDocumentType selects the matching list entry and then clears the
        ' workspace sheet selection. Otherwise the first entry is chosen, or none when the list is
        ' empty.
        If WorkspaceDocumentType > 0 Then
            searchDocumentTypeReady = SelectWorkspaceDocumentType()
            ClearWorkspaceSheetSelection()
        Else
            DocumentTypeName.SelectedIndex = If(DocumentTypeName.Properties.Items.Count > 0, 0, -1)
            searchDocumentTypeReady = SilaInventoryReportQueryPolicy.TryReadDocumentTypeValue(DocumentTypeName.SelectedItem, documentTypeValue)
        End If
        FatoraType.SelectedIndex = 0
        EnsureReportPresentation()
        _reportFooterPresenter.Clear()
        ' The first search runs only when a document type was actually read, so an empty or failed
        ' list never triggers a search.
        If searchDocumentTypeReady Then BtnSearch_Click(Nothing, Nothing)
        TreeName.Select()
    End Sub

    ''' <summary>
    ''' Scans the list for the first entry whose type equals WorkspaceDocumentType, selects it, and
    ''' reads the selected item back to confirm. Returns False when the type is not positive, the
    ''' list is empty or no entry matches.
    ''' </summary>
    Private Function SelectWorkspaceDocumentType() As Boolean
        If WorkspaceDocumentType <= 0 OrElse DocumentTypeName.Properties.Items.Count = 0 Then Return False

        For index = 0 To DocumentTypeName.Properties.Items.Count - 1
            Dim itemDocumentType As Integer
            If SilaInventoryReportQueryPolicy.TryReadDocumentTypeValue(DocumentTypeName.Properties.Items(index), itemDocumentType) AndAlso itemDocumentType = WorkspaceDocumentType Then
                DocumentTypeName.SelectedIndex = index
                Return SilaInventoryReportQueryPolicy.TryReadDocumentTypeValue(DocumentTypeName.SelectedItem, itemDocumentType) AndAlso itemDocumentType = WorkspaceDocumentType
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds the print header and footer. The filter text comes from _appliedReportFilterTitle, or
    ''' from a snapshot of the current filter controls when that is Nothing.
    ''' </summary>
    Private Function BuildPrintFrame(ByVal company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportPresentation()
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "تقرير حركة الفواتير",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company}
        frame.AddFilters(If(_appliedReportFilterTitle, _reportFilterPresentation.Snapshot()))
        ' Maps each footer metric line to its grid field, so the four totals print under the
        ' matching columns.
        frame.AddFooterModel(_reportFooterPresenter.Model, AddressOf _reportFooterPresenter.FormatMetric, New Dictionary(Of String, String)(StringComparer.Ordinal) From {{"الإجماليات|الإجمالي", "FatoraTotal"}, {"الإجماليات|الخصم", "FatoraAlkhasm"}, {"الإجماليات|الصافي", "FatoraAlsafy"}, {"الإجماليات|الربح", "FatoraRebah"}})
        ' Renames the footer line label for print only; the on-screen footer model keeps its own
        ' label.
        For Each footerTotal In frame.Totals
            If footerTotal.Line = "الإجماليات" Then footerTotal.Line = "المجموع"
        Next
        Return frame
    End Function

    ''' <summary>
    ''' Each call creates a new PrintingSystem and link, which the caller must dispose. Groups print
    ''' collapsed, the layout is right to left, and column widths come from the plan's print
    ''' weights.
    ''' </summary>
    Friend Function BuildPrintLink(Optional ByVal company As VelratoReportFrameCompany = Nothing) As DevExpress.XtraPrinting.PrintableComponentLink
        GridView1.OptionsPrint.ExpandAllGroups = False
        Dim system As New DevExpress.XtraPrinting.PrintingSystem
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(system)
        system.Links.Add(link)
        link.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(link)
        ColumnPlan().PreparePrint(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame(company))
        system.ExportOptions.PrintPreview.DefaultFileName = "تقرير حركة الفواتير"
        Return link
    End Function

    ''' <summary>
    ''' The document is generated after the link is assigned to the viewer, and the viewer is
    ''' refreshed on both sides of generation. ShowDialog blocks until the preview closes.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim printableLink = BuildPrintLink()
        FrmReport.docViewer.DocumentSource = printableLink
        FrmReport.docViewer.Refresh()
        printableLink.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' The viewer is detached before the link and then its printing system are disposed, so the
        ' shared FrmReport keeps no reference to disposed objects. The print is then recorded in
        ' the user history.
        FrmReport.docViewer.DocumentSource = Nothing
        Dim printSystem = printableLink.PrintingSystem
        printableLink.Dispose()
        printSystem.Dispose()
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
End Class
