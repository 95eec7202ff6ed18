' Runs a profit report form over invoice rows: BindReportGrid loads a table into GridView1 and
' refreshes a statistics footer built from the rows that pass the grid filter.
' EnsureReportPresentation creates the filter drawer, item picker, footer presenter and number
' formatting on first use, and every path that needs them calls it first. Load checks access, sets
' up columns, resets the filters through BtnNew_Click, then builds the item filter controller and
' the column plan. Printing reuses the column plan and the footer model to build a framed,
' right-to-left print link.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BrickModel
Imports DevExpress.Utils.Export
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraLayout
Imports System.Management

Partial Public Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Report surface security"

    ''' <summary>
    ''' Amounts show only when the inventory query policy allows them and the legacy
    ''' "BarMojmalDakhl" permission grants execute; if either fails, RefreshIncomeFooter clears the
    ''' footer.
    ''' </summary>
    Private Function CanViewProfitAmounts() As Boolean
        Return SilaInventoryReportQueryPolicy.CanViewAmounts() AndAlso _
               SilaPermissionEvaluator.EvaluateLegacyPermission(
                   "BarMojmalDakhl", False).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Returns 0 when the user row, its table or the named column is missing, so callers treat an
    ''' absent setting as zero; otherwise CLng rounds the decimal half to even, e.g. 2.5 becomes 2.
    ''' </summary>
    Private Function ProfitSecurityNumber(ByVal name As String) As Long
        If UserDr Is Nothing OrElse
           UserDr.Table Is Nothing OrElse
           Not UserDr.Table.Columns.Contains(name) Then
            Return 0
        End If
        Return CLng(OBJ.ToDec(UserDr(name), Nothing))
    End Function

    ''' <summary>
    ''' Guard returns at once on a nested call made while a rebuild is in progress, and does nothing
    ''' before the form handle exists or once disposal has started.
    ''' </summary>
    Private Sub RefreshIncomeFooter()
        If _updatingIncomeFooter OrElse
           Not IsHandleCreated OrElse
           IsDisposed OrElse
           Disposing Then Return

        _updatingIncomeFooter = True
        Try
            ' Must run first so _reportFooterPresenter exists before Clear or SetModel below.
            EnsureReportPresentation()
            If Not CanViewProfitAmounts Then
                _reportFooterPresenter.Clear()
                Return
            End If

            Dim rows = New List(Of DataRow)()
            ' DataRowCount covers only rows passing the current grid filter, so the footer follows
            ' the filter; the Contains check keeps a DataRow reached twice from being counted
            ' twice.
            For rowIndex = 0 To GridView1.DataRowCount - 1
                Dim sourceRow = GridView1.GetDataRow(rowIndex)
                If sourceRow IsNot Nothing AndAlso Not rows.Contains(sourceRow) Then
                    rows.Add(sourceRow)
                End If
            Next

            Dim model As VelratoInventoryReportFooterModel =
                VelratoInventoryReportFooterModel.FromIncomeRows(rows)
            ' ProfitUnallocatedBase is counted once per sheet and invoice pair, using the first
            ' row seen. Example: three rows for sheet 4 invoice 17 carrying 12.5 each, plus one
            ' row for sheet 4 invoice 18 carrying 3, give keys "4:17" and "4:18" and a total of
            ' 15.5.
            Dim seenInvoices = New HashSet(Of String)(StringComparer.Ordinal)
            Dim invoiceLevelUnallocated As Decimal = 0D
            For Each sourceRow As DataRow In rows
                ' All three columns must exist; otherwise no row adds anything and the
                ' invoice-level line is left out.
                If sourceRow.Table.Columns.Contains("ProfitSheetID") AndAlso
                   sourceRow.Table.Columns.Contains("ProfitInvoiceID") AndAlso
                   sourceRow.Table.Columns.Contains("ProfitUnallocatedBase") Then
                    ' The colon keeps pairs such as "1"+"23" and "12"+"3" from producing the same
                    ' key.
                    Dim invoiceKey As String =
                        Convert.ToString(sourceRow("ProfitSheetID")) & ":" &
                        Convert.ToString(sourceRow("ProfitInvoiceID"))
                    If seenInvoices.Add(invoiceKey) Then
                        invoiceLevelUnallocated += _
                            VelratoInventoryReportFooterModel.ToDecimalSafe(
                                sourceRow("ProfitUnallocatedBase"))
                    End If
                End If
            Next

            ' The line appears only for a non-zero total, so positive and negative values that
            ' cancel exactly hide it.
            If invoiceLevelUnallocated <> 0D Then
                model.AddLine("على مستوى الفواتير").AddMetric(
                    "مبالغ غير موزعة على الأصناف",
                    invoiceLevelUnallocated, "N3").NumberKind =
                    VelratoNumberKind.Amount
            End If

            ' Period expenses get a metric line plus a caption-only note; the unavailable flag
            ' adds its own note instead; when both flags are false nothing is added.
            ' BuildPrintFrame later joins these caption-only lines into the print footer note.
            If _hasPeriodExpenses Then
                model.AddLine("مصروفات الفترة الأخرى").AddMetric(
                    "عدا خصومات وعمولات الفواتير",
                    _periodExpenses, "N3").NumberKind = VelratoNumberKind.Amount
                model.AddLine(
                    "مصروفات الفترة معروضة منفصلة ولم تخصم من ربح " _
                    & "الفواتير؛ لا تتبع فلاتر الأصناف")
            ElseIf _periodExpensesUnavailable Then
                model.AddLine("مصروفات الفترة غير متاحة لنطاق المخزن")
            End If

            _reportFooterPresenter.SetModel(model)
        Finally
            ' Cleared in Finally so a failed build cannot leave every later refresh blocked by the
            ' guard.
            _updatingIncomeFooter = False
        End Try
    End Sub

    ''' <summary>
    ''' Both a filter change and a row count change alter which data rows the footer covers, so each
    ''' triggers a full recompute.
    ''' </summary>
    Private Sub IncomeRowsChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles GridView1.ColumnFilterChanged, GridView1.RowCountChanged
        RefreshIncomeFooter()
    End Sub

#End Region

#Region "Report filters and lifecycle"

    Private Sub EnsureReportPresentation()
        ' Reapplied on every call, so a Gartefen visibility set during Load is reflected the next
        ' time this runs.
        ReportSectionTracking.Visibility = _
            ReportLayoutGroup_Gartefen.Visibility

        ' The item picker is attached at most once per form instance; the flag records that it has
        ' been done.
        If Not _itemPickerAttached Then
            VelratoItemPickerEditorSupport.Attach(
                ItemName, AddressOf SelectReportItem,
                AddressOf ClearReportItemSelectionFromEditor)
            _itemPickerAttached = True
        End If

        ' Each helper below is created only by the first call that finds it Nothing, so this
        ' method can run on every Shown, click, key press, reset and print.
        If _reportFilterPresentation Is Nothing Then
            _reportFilterPresentation = New SilaReportFilterPresentation(
                ReportFilterRoot, ReportDrawerRoot,
                ReportAdvancedSummary, ReportFilterDrawer,
                BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout,
                BtnSearch, Nothing)
        End If

        If _reportFooterPresenter Is Nothing Then
            _reportFooterPresenter = New VelratoInventoryReportFooterPresenter(
                GridView1, ReportStatisticsHost)
            _reportFooterPresenter.Attach(colDocumentDate)
            ' The connection string is read once so the footer snapshot and the grid hook start
            ' from the same connection; the lambdas read OBJ.SQLconn each time, so a later
            ' connection change is seen through BelongsTo and the getter.
            Dim formattingConnString As String = OBJ.SQLconn.ConnectionString
            Dim profitFooterNumbers As VelratoNumberFormat.Snapshot =
                VelratoNumberFormat.Capture(formattingConnString)
            _reportFooterPresenter.ConfigureCapturedNumbers(
                profitFooterNumbers,
                Function() profitFooterNumbers.BelongsTo(OBJ.SQLconn.ConnectionString))
            ' The dictionary maps grid field names to quantity or amount formatting; fields not
            ' listed get no number kind from this map.
            _reportNumberGrid = VelratoNumberDisplayHooks.AttachGridCaptured(
                Me, GridView1, formattingConnString,
                Function() OBJ.SQLconn.ConnectionString,
                New Dictionary(Of String, VelratoNumberKind)(
                    StringComparer.Ordinal) From {
                        {"Kmia", VelratoNumberKind.Quantity},
                        {"Sar", VelratoNumberKind.Amount},
                        {"KmiaCost", VelratoNumberKind.Amount},
                        {"MandobQema", VelratoNumberKind.Amount},
                        {"AllocatedDiscountBase", VelratoNumberKind.Amount},
                        {"Alrebah", VelratoNumberKind.Amount}},
                profitFooterNumbers, Nothing, Nothing)
        End If
    End Sub

    Private Sub ReportPresentation_Shown(ByVal sender As Object,
                                         ByVal e As EventArgs) _
        Handles Me.Shown
        ' Covers the case where no click or reset has created the helpers yet.
        EnsureReportPresentation()
    End Sub

    Private Sub BtnReportFilters_Click(ByVal sender As Object,
                                       ByVal e As EventArgs) _
        Handles BtnReportFilters.Click
        EnsureReportPresentation()
        ' Relies on EnsureReportPresentation having created _reportFilterPresentation.
        _reportFilterPresentation.ToggleDrawer()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message,
                                               ByVal keyData As Keys) _
        As Boolean
        ' Escape closes the filter drawer only when it is visible and the focused editor has no
        ' open popup, so an open dropdown takes Escape first; if TryCloseDrawer returns False the
        ' key goes on to the base handling.
        If keyData = Keys.Escape AndAlso ReportFilterDrawer.Visible Then
            Dim activePopupEditor = TryCast(ActiveControl, PopupBaseEdit)
            If activePopupEditor Is Nothing OrElse
               Not activePopupEditor.IsPopupOpen Then
                EnsureReportPresentation()
                If _reportFilterPresentation.TryCloseDrawer() Then
                    Return True
                End If
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function CurrentItemScope() As SilaItemMasterQueryFilter
        ' Group and classification stay Nothing until the item filter controller has been created
        ' in Load.
        Return New SilaItemMasterQueryFilter With {
            .ItemCategoryID = _selectedItemCategoryID,
            .ItemFilterGroupID =
                If(_itemFilterController Is Nothing, Nothing,
                   _itemFilterController.SelectedGroupID),
            .ItemFilterClassificationID =
                If(_itemFilterController Is Nothing, Nothing,
                   _itemFilterController.SelectedClassificationID)}
    End Function

    Private Sub ValidateSelectedItemScope()
        ' The revision counter rises on every call, including the ones that return early below.
        _itemSelectionRevision += 1
        ' Skipped while BtnNew_Click clears controls, before the controller exists, and while the
        ' controller is binding.
        If _resettingReportFilters OrElse
           _itemFilterController Is Nothing OrElse
           _itemFilterController.IsBinding Then
            Return
        End If

        Dim selectedItemId As Long = CLng(OBJ.ToDec(ItemID.Text, Nothing))
        ' An id of zero or below means no item is chosen and is left alone. Example: item 42 is
        ' selected, then a category change makes MatchesItem false for 42, so the selection is
        ' cleared.
        If selectedItemId <= 0 OrElse
           SilaItemMasterQueryHelper.MatchesItem(
               OBJ.SQLconn.ConnectionString, selectedItemId,
               CurrentItemScope()) Then
            Return
        End If

        ClearReportItemSelection()
    End Sub

    Private Sub BindReportGrid(ByVal table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            ' Data protection runs before binding; amount column protection runs after it, once
            ' the grid columns reflect the new source.
            SilaInventoryReportQueryPolicy.ProtectReportData(table)
            GridControl1.DataSource = table
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1)
            ' Row auto-height only while the table stays within the
            ' row limit.
            Dim rowCount As Integer =
                If(table Is Nothing, 0, table.Rows.Count)
            GridView1.OptionsView.RowAutoHeight =
                rowCount <= ReportGridAutoLayoutRowLimit
        Finally
            GridView1.EndDataUpdate()
            ' The footer refresh sits in Finally, so it runs even when binding throws.
            RefreshIncomeFooter()
        End Try
    End Sub

    ' ---- Report column choice, order and print layout ----
    Private Function ColumnPlan() As VelratoReportColumnPlan
        ' Created on the first call and reused; it receives the layout version and four callbacks
        ' for column order, default visibility, visibility rules and print widths.
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(
                Me, GridView1, _
                ProfitReportLayoutVersion, _
                AddressOf ProfitColumnOrder, _
                AddressOf ProfitDefaultsForOldLayout, _
                AddressOf EnforceProfitColumnRules, _
                AddressOf ProfitPrintWeight)
        End If
        Return _columnPlan
    End Function

    ' Default print order.
    Private Function ProfitColumnOrder() _
        As DevExpress.XtraGrid.Columns.GridColumn()
        ' Sets the default print order only; it does not change which columns are visible.
        Return New DevExpress.XtraGrid.Columns.GridColumn() {
            colDocumentDate, colProfitDocumentTypeName, colDocumentNo,
            colItemName, colCarIDNo,
            colKmia, colUnitName,
            colSar, colKmiaCost, colAlrebah}
    End Function

    ' Hides the value columns the permission hides and the car column
    ' the system settings disable.
    Private Sub EnforceProfitColumnRules()
        ' ShowSarPay = 0 hides price, cost, profit and commission
        If Not IsNothing(UserDr) AndAlso
           UserDr("ShowSarPay") = 0 Then
            For Each valueColumn In {colSar, colKmiaCost, colAlrebah _
                                    , colMandobQema}
                valueColumn.Visible = False
            Next
        End If

        ' Any value other than 1, or a missing program row, hides the car column.
        If ProgDr Is Nothing OrElse ProgDr("SystemEdit_Car") <> 1 Then
            colCarIDNo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Money columns are shown unless the user row has ShowSarPay = 0; colMandobQema is hidden by
    ''' the first loop in every case.
    ''' </summary>
    Private Sub ProfitDefaultsForOldLayout()
        ' Technical, item-master and allocation columns start hidden;
        ' the document columns start shown.
        For Each technicalColumn In {colFatoraID, colItemID, colItemCode,
                                     colItemCategory, colItemGroup,
                                     colItemAltasnef, colMandobQema,
                                     colAllocatedDiscountBase}
            technicalColumn.Visible = False
        Next

        For Each presentationColumn In {colDocumentDate,
                                        colProfitDocumentTypeName,
                                        colDocumentNo, colItemName,
                                        colKmia, colUnitName}
            presentationColumn.Visible = True
        Next

        ' Uses the same condition as EnforceProfitColumnRules, so defaults and rules agree on the
        ' car column.
        colCarIDNo.Visible = Not IsNothing(ProgDr) AndAlso
            ProgDr("SystemEdit_Car") = 1

        If IsNothing(UserDr) OrElse UserDr("ShowSarPay") <> 0 Then
            For Each moneyColumn In {colSar, colKmiaCost, colAlrebah}
                moneyColumn.Visible = True
            Next
        End If
    End Sub

    ' Relative print widths; other columns default to 90.
    Private Shared Function ProfitPrintWeight(
        ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        ' Weights are relative. Example: ItemName at 230 against a default of 90 gets about 2.5
        ' times the width of a default column.
        Select Case column.FieldName
            Case "ItemName"
                Return 230
            Case "ProfitDocumentTypeName"
                Return 130
            Case "DocumentDate", "CarIDNo"
                Return 110
            Case "DocumentNo"
                Return 90
            Case "UnitName"
                Return 70
            Case Else
                Return 90
        End Select
    End Function

    Private Sub FrmItemJard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        ' On denial the form shows a warning, closes and returns before any grid or filter setup
        ' runs.
        If Not GlobalVariables.FormAccess(CStr(Tag), False) Then
            Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
            XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Return
        End If

        GridView1.OptionsView.RowAutoHeight = True

        ' Each column gets its own memo editor and word wrap, so long text wraps within cells
        ' under RowAutoHeight.
        For Each column As GridColumn In GridView1.Columns
            Dim GColumn As GridColumn = GridView1.Columns.ColumnByName(column.Name)
            GColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap

            Dim memoedit As New RepositoryItemMemoEdit()
            GColumn.ColumnEdit = memoedit
        Next

        Dim DateColumn As GridColumn = GridView1.Columns.ColumnByName(colDocumentDate.Name)
        DateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DateColumn.DisplayFormat.FormatString = CStr(SysDateFormat)
        GridControl1.ForceInitialize()
        ' A user with a non-zero StoreID starts on that store, and ChangeStore = 0 locks the
        ' editor; BtnNew_Click restores locked store values after it clears controls.
        If Not IsNothing(UserDr) AndAlso UserDr("StoreID") <> 0 Then
            StoreID.Text = UserDr("StoreID")
            StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & CLng(UserDr("StoreID")), "StoreName")

        End If
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeStore") = 0 Then
            StoreName.Enabled = False
        Else
            StoreName.Enabled = True
        End If

        SilaDimensionUi.ApplyProjectLayoutFilter(
            ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaReportDimensions.ApplyCostCenterLayoutFilter(
            TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        ' Runs before _itemFilterController exists, so its Clear call and
        ' ValidateSelectedItemScope do nothing at this point.
        BtnNew_Click(Nothing, Nothing)
        _itemFilterController = New SilaItemFilterDimensionFilterController(
            ItemGroup, ItemAltasnef, OBJ.SQLconn.ConnectionString, True)
        _itemFilterController.Refresh()
        ItemGroup.Visible = True
        ItemAltasnef.Visible = True
        ' When the setting is on, the user may show or hide the car column; otherwise it starts
        ' hidden.
        If ProgDr("SystemEdit_Car") = 1 Then
            GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = True
        Else
            GridView1.Columns.ColumnByName(colCarIDNo.Name).Visible = False
        End If

        ' Value columns are both hidden and barred from the column chooser, so the user cannot
        ' show them again.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            For Each valueColumn As GridColumn In {
                colSar, colKmiaCost, colAlrebah, colMandobQema}
                valueColumn.Visible = False
                valueColumn.OptionsColumn.AllowShowHide = False
            Next
        End If

        ' Panel height follows the group: 230 when shown, 150 when hidden.
        ' EnsureReportPresentation copies this layout visibility into ReportSectionTracking on its
        ' next run.
        If ProgDr("SystemEdit_Gartefen") = 1 Then
            Group_Gartefen.Visible = True
            ReportLayoutGroup_Gartefen.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            SidePanelTop.Height = 230
            GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemStoreName.Name).OptionsColumn.AllowShowHide = True
        Else
            Group_Gartefen.Visible = False
            ReportLayoutGroup_Gartefen.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
            SidePanelTop.Height = 150
        End If

        ' Runs last, after every visibility rule above has been applied.
        ColumnPlan()
    End Sub

    Private Sub FrmFatora_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        ' Raising both counters marks earlier item selection and search state as superseded.
        _itemSelectionRevision += 1
        _searchVersion += 1
        _periodExpenses = 0D
        _hasPeriodExpenses = False
        _periodExpensesUnavailable = False
        Dim savedStoreID = StoreID.Text
        Dim savedStoreName = StoreName.Text
        ' Store values are captured before ClearControls and restored only when the store editor
        ' is locked.
        Dim storeLocked = Not StoreName.Enabled
        ' While this flag is set, ValidateSelectedItemScope returns early for changes caused by
        ' clearing.
        _resettingReportFilters = True
        _selectedItemCategoryID = Nothing
        OBJ.ClearControls(Me, "CLEAR")
        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
        If storeLocked Then
            StoreID.Text = savedStoreID
            StoreName.Text = savedStoreName
        End If
        _resettingReportFilters = False
        If _itemFilterController IsNot Nothing Then
            _itemFilterController.Clear()
        End If
        ' The default cost center comes from the user row; the editor is locked when cost center
        ' access is denied or ChangeTreeCost = 0.
        If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
            TreeCostID.Text = UserDr("TreeCostID")
            TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & CLng(UserDr("TreeCostID")), "TreeCostName")
        End If
        If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)

        ' Empties the grid and resets both dates to today; the footer is then cleared explicitly
        ' after EnsureReportPresentation guarantees the presenter exists.
        GridControl1.DataSource = Nothing
        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date
        FatoraType.SelectedIndex = 0
        EnsureReportPresentation()
        _reportFooterPresenter.Clear()
        ItemName.Select()
    End Sub

#End Region

#Region "Report frame and export"

    Private Function BuildPrintFrame(ByVal company As VelratoReportFrameCompany) _
        As VelratoReportFrameInfo
        EnsureReportPresentation()
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "تقرير أرباح الفواتير",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' Uses the filter title recorded for the applied search when one is set, otherwise a
        ' snapshot of the drawer's current state.
        frame.AddFilters(If(_appliedReportFilterTitle,
                            _reportFilterPresentation.Snapshot()))
        Dim footerModel As VelratoInventoryReportFooterModel = _
            _reportFooterPresenter.Model
        ' Keys take the form "line caption|metric caption" and tie footer metrics to grid field
        ' names for the printed footer.
        frame.AddFooterModel(footerModel,
            AddressOf _reportFooterPresenter.FormatMetric,
            New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                {"المبيعات والتكلفة|المبيعات", "Sar"},
                {"المبيعات والتكلفة|التكلفة", "KmiaCost"},
                {"خصومات الفواتير|العمولات", "MandobQema"},
                {"ربح الفواتير|بعد الخصم والعمولات", "Alrebah"}})
        If footerModel IsNot Nothing Then
            ' Only caption-only lines (no metrics, non-blank) form the note, trimmed and joined by
            ' two spaces; lines " A " and "B" give "A  B".
            frame.FooterNote = String.Join(
                "  ",
                footerModel.Lines _
                    .Where(Function(line) line.Metrics.Count = 0 AndAlso
                        Not String.IsNullOrWhiteSpace(line.Caption)) _
                    .Select(Function(line) line.Caption.Trim()))
        End If
        Return frame
    End Function

    Friend Function BuildPrintLink(
        Optional ByVal company As VelratoReportFrameCompany = Nothing) _
        As PrintableComponentLink
        ' Each call builds a new PrintingSystem and link around GridControl1; the caller receives
        ' the link.
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(link)
        ColumnPlan().PreparePrint(link)

        ' Right-to-left layout is set after the column plan prepares printing and before the frame
        ' is applied.
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame(company))
        ps.ExportOptions.PrintPreview.DefaultFileName = "تقرير أرباح الفواتير"
        Return link
    End Function

#End Region

End Class
