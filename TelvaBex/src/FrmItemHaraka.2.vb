' Runs an item movement report: a grid of movement rows (document, store, unit, quantity columns)
' filtered by item, category, group, classification, store, branch, cost center and date range,
' with a statistics footer and a right-to-left print. The filter drawer, footer presenter and grid
' number hooks are created lazily by EnsureReportPresentation, which each handler that uses them
' calls first, so it runs on load, Shown, key, click, reset, row-count and print paths. Load
' checks access, sets up columns, seeds store and cost center from UserDr, resets through
' BtnNew_Click, then may search at once for an item handed in by the caller. Changing any item
' dimension re-checks the selected item and clears it when it no longer fits the filter.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports ZaldaTor
Partial Public Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Idempotent: each part is guarded by a flag or a Nothing check, so repeated calls only create
    ''' and attach things once.
    ''' </summary>
    Private Sub EnsureReportPresentation()
        If Not _itemPickerAttached Then
            ' The flag keeps the picker from being attached twice.
            VelratoItemPickerEditorSupport.Attach(ItemName, AddressOf SelectReportItem, AddressOf ClearReportItemSelectionFromEditor)
            _itemPickerAttached = True
        End If

        If _reportFilterPresentation Is Nothing Then
            _reportFilterPresentation = New SilaReportFilterPresentation(ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, BtnSearch, Nothing)
        End If

        If _reportFooterPresenter Is Nothing Then
            _reportFooterPresenter = New VelratoInventoryReportFooterPresenter(GridView1, ReportStatisticsHost)
            _reportFooterPresenter.Attach(colDocumentDate)
            ' The number format is captured once from the connection string. The same
            ' CapturedNumbers value goes to the footer presenter and to the grid hooks, so both
            ' show numbers the same way; the predicate closes over that same variable.
            Dim ConnectionText As String = OBJ.SQLconn.ConnectionString
            Dim CapturedNumbers = Global.TelvaBex.VelratoNumberFormat.Capture(ConnectionText)
            _reportFooterPresenter.ConfigureCapturedNumbers(CapturedNumbers, Function() CapturedNumbers IsNot Nothing)

            ' Field names are matched ordinally, so keys must match the grid FieldName exactly in
            ' case. ConnectionText is fixed at attach time, while the lambda reads the connection
            ' string fresh on each call.
            _reportNumberGrid = Global.TelvaBex.VelratoNumberDisplayHooks.AttachGridCaptured(
                Me,
                GridView1,
                ConnectionText,
                Function() OBJ.SQLconn.ConnectionString,
                New Dictionary(Of String, TelvaBex.VelratoNumberKind)(StringComparer.Ordinal) From {
                    {"KmiaShra", TelvaBex.VelratoNumberKind.Quantity},
                    {"KmiaPay", TelvaBex.VelratoNumberKind.Quantity},
                    {"Melsavel", TelvaBex.VelratoNumberKind.Quantity}
                },
                CapturedNumbers,
                Nothing,
                Nothing)
        End If
    End Sub

    Private Sub ReportPresentation_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        EnsureReportPresentation()
    End Sub

    Private Sub BtnReportFilters_Click(sender As Object, e As EventArgs) Handles BtnReportFilters.Click
        EnsureReportPresentation()
        ' Ensure runs first so the drawer presenter is never Nothing, whatever the event order.
        _reportFilterPresentation.ToggleDrawer()
    End Sub

    ''' <summary>
    ''' Escape closes the filter drawer only while it is visible and the focused popup editor, if
    ''' any, has no open dropdown, so a first Escape closes the dropdown instead. Returning True
    ''' consumes the key; otherwise normal handling continues.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim activeEditor = TryCast(ActiveControl, PopupBaseEdit)
        If keyData = Keys.Escape AndAlso ReportFilterDrawer.Visible AndAlso
           (activeEditor Is Nothing OrElse Not activeEditor.IsPopupOpen) Then
            EnsureReportPresentation()
            If _reportFilterPresentation.TryCloseDrawer() Then Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Set by the caller before the form loads; Load reads them, starts a search and resets them to
    ''' 0 and empty.
    ''' </summary>
    Public Property SelectedItemID As Long
    Public Property SelectedItemName As String
    Public Property SelectedSerialNumber As String

    ''' <summary>
    ''' Before Load creates the filter controller, group and classification are left as Nothing and
    ''' only the category applies.
    ''' </summary>
    Private Function CurrentItemFilter() As SilaItemMasterQueryFilter
        Return New SilaItemMasterQueryFilter With {
            .ItemCategoryID = _selectedItemCategoryID,
            .ItemFilterGroupID = If(_itemFilterController Is Nothing, Nothing, _itemFilterController.SelectedGroupID),
            .ItemFilterClassificationID = If(_itemFilterController Is Nothing, Nothing, _itemFilterController.SelectedClassificationID)
        }
    End Function

    ''' <summary>
    ''' Bumps _itemSelectionRevision on every call, including early returns. An ItemID that converts
    ''' to 0 or less yields True, unless requireItem is set, in which case a message is shown and
    ''' False is returned. A positive ID is checked against the database with the current filter; a
    ''' mismatch clears the item selection and returns False.
    ''' </summary>
    Private Function ValidateSelectedItemScope(Optional requireItem As Boolean = False) As Boolean
        _itemSelectionRevision += 1
        Dim currentItemID As Long = CLng(OBJ.ToDec(ItemID.Text, Nothing))
        If currentItemID <= 0 Then
            If requireItem Then XtraMessageBox.Show("اختر الصنف أولاً.", "حركة صنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Not requireItem
        End If

        If SilaItemMasterQueryHelper.MatchesItem(OBJ.SQLconn.ConnectionString, currentItemID, CurrentItemFilter()) Then
            Return True
        End If

        ClearReportItemSelection()
        Return False
    End Function

    Private Sub ReportItemCategory_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ReportItemCategory.ButtonClick
        ' The delete button clears the category, and the scope check then runs against the
        ' remaining filters.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            _selectedItemCategoryID = Nothing
            ReportItemCategory.Text = ""
        Else
            Dim Category = FrmItemCategoryTreeSelector.SelectCategory(Me, OBJ.SQLconn.ConnectionString, _selectedItemCategoryID, True, "ItemMovementFilter", False, 0L)
            ' Cancelling the selector returns before revalidation, leaving the selection
            ' unchanged.
            If Not Category.WasSelected Then Return
            _selectedItemCategoryID = Category.CategoryID : ReportItemCategory.Text = Category.DisplayPath
        End If
        ValidateSelectedItemScope()
    End Sub

    Private Sub ReportDimensionChanged(sender As Object, e As EventArgs) Handles ReportItemGroup.EditValueChanged, ReportItemClassification.EditValueChanged
        ' IsBinding skips events raised while the controller fills the editors itself, so its own
        ' loading does not trigger group or classification logic or a revalidation.
        If _itemFilterController Is Nothing OrElse _itemFilterController.IsBinding Then Return
        If sender Is ReportItemGroup Then
            _itemFilterController.GroupChanged()
        Else
            _itemFilterController.ClassificationChanged()
        End If
        ValidateSelectedItemScope()
    End Sub

    Private Sub ReportDimensionButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ReportItemGroup.ButtonClick, ReportItemClassification.ButtonClick
        If _itemFilterController Is Nothing Then Return
        If sender Is ReportItemGroup Then
            _itemFilterController.HandleGroupButtonClick(e)
        Else
            _itemFilterController.HandleClassificationButtonClick(e)
        End If
        ValidateSelectedItemScope()
    End Sub

    Private Sub BindReportGrid(table As DataTable)
        ' Begin/EndDataUpdate sit in Try/Finally so the view always resumes updating, even if
        ' protection or binding throws.
        GridView1.BeginDataUpdate()
        Try
            ' Data is protected before binding; amount columns are protected on the view after the
            ' new source is bound.
            SilaInventoryReportQueryPolicy.ProtectReportData(table)
            GridControl1.DataSource = table

            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1)
            ' A Nothing table counts as 0 rows, so auto row height stays on; only tables with more
            ' rows than ReportGridAutoLayoutRowLimit switch it off.
            Dim RowCount As Integer = If(table Is Nothing, 0, table.Rows.Count)
            GridView1.OptionsView.RowAutoHeight = RowCount <= ReportGridAutoLayoutRowLimit
        Finally
            GridView1.EndDataUpdate()
        End Try
    End Sub

    Private Function ColumnPlan() As VelratoReportColumnPlan
        ' Built once and cached in _columnPlan. The layout version and four callbacks decide
        ' order, old-layout defaults, forced rules and print widths.
        If _columnPlan Is Nothing Then _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ItemMovementLayoutVersion, AddressOf ItemMovementColumnOrder, AddressOf ItemMovementDefaultsForOldLayout, AddressOf EnforceItemMovementColumnRules, AddressOf ItemMovementPrintWeight)
        Return _columnPlan
    End Function

    Private Function ItemMovementColumnOrder() As GridColumn()
        ' colFatoraID and colDocumentType are not in this order list.
        Return {
            colDocumentDate,
            colDocumentTypeName,
            colDocumentNo,
            colTreeName,
            colStoreName,
            colUnitName,
            colSlahiaDate,
            colKmiaShra,
            colKmiaPay,
            colMelsavel,
            colItemHarak
        }
    End Function

    Private Sub EnforceItemMovementColumnRules()
        ' Can only hide the expiry column, never show it; visibility in that case comes from the
        ' saved layout or from the defaults below.
        If Not IsSlahiaForm Then colSlahiaDate.Visible = False
    End Sub

    Private Sub ItemMovementDefaultsForOldLayout()
        ' Used for layouts treated as old: three columns hidden, nine shown, and the Slahia column
        ' follows IsSlahiaForm. colItemHarak is ordered but hidden by default.
        For Each column As GridColumn In {colFatoraID, colDocumentType, colItemHarak}
            column.Visible = False
        Next

        For Each column As GridColumn In {
            colDocumentDate,
            colDocumentTypeName,
            colDocumentNo,
            colTreeName,
            colStoreName,
            colUnitName,
            colKmiaShra,
            colKmiaPay,
            colMelsavel
        }
            column.Visible = True
        Next

        colSlahiaDate.Visible = IsSlahiaForm
    End Sub

    Private Shared Function ItemMovementPrintWeight(column As GridColumn) As Integer
        ' Relative print weights keyed by FieldName: TreeName gets 230 against 70 for UnitName,
        ' and any field not listed gets 90.
        Select Case column.FieldName
            Case "TreeName" : Return 230
            Case "DocumentTypeName" : Return 140
            Case "StoreName", "DocumentDate", "SlahiaDate" : Return 120
            Case "DocumentNo" : Return 100
            Case "UnitName" : Return 70
            Case "KmiaShra", "KmiaPay", "Melsavel", "ItemHarak" : Return 80
            Case Else : Return 90
        End Select
    End Function


    Private Sub FrmItemJard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without access the form closes and Load stops before any setup.
        If Not FormAccess(Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If
        ' جميع الاعمدة نص متعدد الاسطر
        GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets its own RepositoryItemMemoEdit and word wrap, so cell text spans
        ' several lines.
        For Each GridColomn As GridColumn In GridView1.Columns
            Dim Column = GridView1.Columns.ColumnByName(GridColomn.Name)
            Column.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap

            Dim MultiLine As RepositoryItemMemoEdit = New RepositoryItemMemoEdit
            Column.ColumnEdit = MultiLine
        Next

        ' Both date columns use SysDateFormat.
        Dim DateColumn = GridView1.Columns.ColumnByName(colDocumentDate.Name)
        DateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DateColumn.DisplayFormat.FormatString = SysDateFormat
        GridView1.Columns.ColumnByName(colSlahiaDate.Name).DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime : GridView1.Columns.ColumnByName(colSlahiaDate.Name).DisplayFormat.FormatString = SysDateFormat


        ' A nonzero StoreID on the user row preselects that store and looks up its name.
        If Not IsNothing(UserDr) Then
            If UserDr("StoreID") <> 0 Then
                StoreID.Text = UserDr("StoreID")
                StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & UserDr("StoreID"), "StoreName")
            End If
        End If

        'سماح او منع تعديل المخزن (المنع تجاهل ان يكون المخزن موجود في كرت المستخدم)
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeStore") = 0 Then StoreName.Enabled = False Else StoreName.Enabled = True

        ' The controller must exist before BtnNew_Click, which clears it only when it is not
        ' Nothing.
        _itemFilterController = New SilaItemFilterDimensionFilterController(ReportItemGroup, ReportItemClassification, OBJ.SQLconn.ConnectionString, True)
        _itemFilterController.Refresh()
        Global.TelvaBex.SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        Global.TelvaBex.SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        Global.TelvaBex.SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        ' The reset also calls EnsureReportPresentation, so presentation objects exist before
        ' Shown.
        BtnNew_Click(Nothing, Nothing)


        ' IsSlahiaForm is set before ColumnPlan() because the plan callbacks read it.
        IsSlahiaForm = FormAccess("تواريخ الصلاحية", False)
        GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible = IsSlahiaForm = True
        ColumnPlan()

        If ProgDr("ShowAlbaad") = 1 Then LabelAlhozma.Visible = True : Alhozma.Visible = True


        ' With an ID of 15 and a serial, the first block searches and resets the ID to 0, so the
        ' second block is skipped; with an ID and an empty serial, only the second block runs.
        If SelectedItemID <> 0 And SelectedSerialNumber <> "" Then
            ItemID.Text = SelectedItemID : ItemName.Text = SelectedItemName : SerialNumber.Text = SelectedSerialNumber
            BtnSearch_Click(Nothing, Nothing)
            SelectedItemID = 0 : SelectedItemName = "" : SelectedSerialNumber = ""
        End If


        If SelectedItemID <> 0 Then 'Called From Items Data
            ItemID.Text = SelectedItemID : ItemName.Text = SelectedItemName
            BtnSearch_Click(Nothing, Nothing)
            SelectedItemID = 0 : SelectedItemName = "" '...Clear
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' Store values are saved before ClearControls wipes the form, so a locked store is
        ' restored while an editable one is cleared.
        _itemSelectionRevision += 1
        Dim CurrentStoreID = StoreID.Text
        Dim CurrentStoreName = StoreName.Text
        Dim StoreEnabled = StoreName.Enabled

        _selectedItemCategoryID = Nothing
        _selectedItemCategoryID = Nothing
        If _itemFilterController IsNot Nothing Then _itemFilterController.Clear()
        OBJ.ClearControls(Me, "CLEAR")
        Global.TelvaBex.SilaDimensionUi.ResetReportBranch(BranchID, BranchName)

        If StoreEnabled = False Then : StoreID.Text = CurrentStoreID : StoreName.Text = CurrentStoreName : End If
        If Not IsNothing(UserDr) Then
            If UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID") : TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & UserDr("TreeCostID"), "TreeCostName")
            End If
        End If

        'سماح او منع تعديل مركز التكلفة
        If FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then : TreeCostName.Enabled = False : Else : TreeCostName.Enabled = True : End If
        ' The cost-center filter reset runs after the user-row default and the enable rule are
        ' applied.
        TelvaBex.SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)

        GridControl1.DataSource = Nothing
        ' The default range runs from the fiscal year start, taken from ProgDr, to today.
        FromDate.EditValue = SilaInventoryReportDateDefaults.FiscalYearStart(ProgDr, Today)
        ToDate.EditValue = Today
        EnsureReportPresentation()
        ' Safe to call directly because EnsureReportPresentation above guarantees the presenter
        ' exists.
        _reportFooterPresenter.Clear()
        ItemName.Select()
    End Sub

    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportPresentation()
        Dim Frame As New VelratoReportFrameInfo With {
            .Title = "تقرير حركة صنف",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' A title saved from the last applied search wins; when it is Nothing, the drawer's
        ' current snapshot is printed.
        Frame.AddFilters(If(_appliedReportFilterTitle, _reportFilterPresentation.Snapshot()))
        ' The dictionary maps footer labels to grid field names for the printed footer.
        Frame.AddFooterModel(_reportFooterPresenter.Model,
                             AddressOf _reportFooterPresenter.FormatMetric,
                             New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                                 {"الكمية|الوارد", "KmiaShra"},
                                 {"الكمية|الصادر", "KmiaPay"}
                             })
        Return Frame
    End Function

    ''' <summary>
    ''' Each call makes a new PrintingSystem owned by the link; the caller must dispose both, as
    ''' BtnPrint_Click does.
    ''' </summary>
    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) As PrintableComponentLink
        Dim PrintingSystem As New PrintingSystem
        Dim Link As New PrintableComponentLink(PrintingSystem)
        PrintingSystem.Links.Add(Link)
        Link.Component = GridControl1
        Global.TelvaBex.SilaGridPrint.PrepareRightToLeft(Link)
        ColumnPlan().PreparePrint(Link)
        Link.RightToLeftLayout = True
        VelratoReportFrame.Apply(Link, BuildPrintFrame(company))
        PrintingSystem.ExportOptions.PrintPreview.DefaultFileName = "تقرير حركة صنف"
        Return Link
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim Link As PrintableComponentLink = BuildPrintLink()
        FrmReport.docViewer.DocumentSource = Link
        FrmReport.docViewer.Refresh()
        ' The document is created after the viewer is bound to the link, then the viewer is
        ' refreshed to show it.
        Link.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Text : FrmReport.DocumentNo = "" : FrmReport.HesabNum = "" : FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        FrmReport.docViewer.DocumentSource = Nothing
        ' The printing system is captured before the link is disposed so that it can still be
        ' disposed afterwards.
        Dim LinkPrintingSystem = Link.PrintingSystem
        Link.Dispose()
        LinkPrintingSystem.Dispose()

        ' Every print is logged to the user history with the item ID, name and time.
        Dim UserMsg As String = "طباعة [ " + Text + " ]  للصنف: [ " & ItemID.Text & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
        SetUserHistory(0, 0, "طباعة تقرير", UserMsg)
    End Sub

    ''' <summary>
    ''' Runs on both row-count and column-filter changes, so footer totals always follow the rows
    ''' visible after filtering; zero data rows clears the footer.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged, GridView1.ColumnFilterChanged
        EnsureReportPresentation()
        If GridView1.DataRowCount > 0 Then
            _reportFooterPresenter.SetModel(VelratoInventoryReportFooterModel.FromItemMovementRows(
                SilaInventoryReportQueryPolicy.EnumerateFilteredRows(GridView1)))
        Else
            _reportFooterPresenter.Clear()
        End If
    End Sub

    Private Sub ClearReportItemResults()
        ' Bumps _searchVersion and drops the saved filter title, so the next print uses the drawer
        ' snapshot. The Nothing checks allow calling this before the grid or presenter exist.
        _searchVersion += 1 : _appliedReportFilterTitle = Nothing
        If GridControl1 IsNot Nothing Then GridControl1.DataSource = Nothing
        If _reportFooterPresenter IsNot Nothing Then _reportFooterPresenter.Clear()
    End Sub

End Class
