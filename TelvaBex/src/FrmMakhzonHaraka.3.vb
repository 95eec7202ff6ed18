' Runs the report toolbar's overflow menu, lazily builds the filter drawer, footer statistics and
' number formatting for the grid, builds optional SQL fragments for the on-pay item filter, and
' binds result tables to the grid. Menu entries take their enabled state from the matching toolbar
' buttons and the view permissions, then call those buttons' own click handlers.
' EnsureReportPresentation must run before the filter drawer is used, so the Shown event, the
' filter button and the Escape key all call it first. Each of its parts is guarded, so repeat
' calls do nothing. The clause builders add parameters to the caller's list, so the returned SQL
' and that list must be sent together.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports VelratoBase.Utilities

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnReportMore_Click(sender As Object, e As EventArgs) Handles BtnReportMore.Click
        ' The enabled states are recomputed each time the menu opens. Each entry copies its
        ' button's state, the sales entries also need amount-view permission, and the not-sold
        ' entry needs cost-view permission.
        ReportActionBtnPrintGroupHaraka.Enabled = BtnPrintGroupHaraka.Enabled AndAlso SilaInventoryReportQueryPolicy.CanViewAmounts()
        ReportActionBtnTopItemSale.Enabled = BtnTopItemSale.Enabled AndAlso SilaInventoryReportQueryPolicy.CanViewAmounts()
        ReportActionBtnBottomItemSale.Enabled = BtnBottomItemSale.Enabled AndAlso SilaInventoryReportQueryPolicy.CanViewAmounts()
        ReportActionItemNotSale.Enabled = ItemNotSale.Enabled AndAlso SilaInventoryReportQueryPolicy.CanViewCosts()
        ReportActionBtnRefreshItemMelsavel.Enabled = BtnRefreshItemMelsavel.Enabled
        ReportActionBtnTalabyatReport.Enabled = BtnTalabyatReport.Enabled
        ' The popup opens at the button's top-right corner, converted to screen coordinates.
        ReportCommandsMenu.ShowPopup(BtnReportMore.PointToScreen(New Point(BtnReportMore.Width, 0)))
    End Sub

    Private Sub ReportCommand_ItemClick(sender As Object, e As ItemClickEventArgs) _
        Handles ReportActionBtnPrintGroupHaraka.ItemClick,
                ReportActionBtnTopItemSale.ItemClick,
                ReportActionBtnBottomItemSale.ItemClick,
                ReportActionItemNotSale.ItemClick,
                ReportActionBtnRefreshItemMelsavel.ItemClick,
                ReportActionBtnTalabyatReport.ItemClick
        ' Clicks on hidden or disabled entries are ignored, so the permission gating set when the
        ' menu opens also blocks running the command.
        If e.Item.Visibility = BarItemVisibility.Never OrElse e.Item.Enabled = False Then Exit Sub

        ' Dispatch is by the bar item's Name string, so renaming an item in the designer silently
        ' disables its case.
        Select Case e.Item.Name
            Case "ReportActionBtnPrintGroupHaraka"
                BtnPrintGroupHaraka_Click(BtnPrintGroupHaraka, EventArgs.Empty)
            Case "ReportActionBtnTopItemSale"
                BtnTopItemSale_Click(BtnTopItemSale, EventArgs.Empty)
            Case "ReportActionBtnBottomItemSale"
                ' The bottom-sales and not-sold commands share BtnTopItemSale_Click. The sender
                ' passed is the only thing that tells them apart.
                BtnTopItemSale_Click(BtnBottomItemSale, EventArgs.Empty)
            Case "ReportActionItemNotSale"
                BtnTopItemSale_Click(ItemNotSale, EventArgs.Empty)
            Case "ReportActionBtnRefreshItemMelsavel"
                BtnRefreshItemMelsavel_Click(BtnRefreshItemMelsavel, EventArgs.Empty)
            Case "ReportActionBtnTalabyatReport"
                BtnTalabyatReport_Click(BtnTalabyatReport, EventArgs.Empty)
        End Select
    End Sub

    Private Sub EnsureReportPresentation()
        ' The flag keeps the item picker from being attached twice when this method runs again.
        If Not _itemPickerAttached Then
            VelratoItemPickerEditorSupport.Attach(ItemName, AddressOf SelectReportItem, AddressOf ClearReportItemSelectionFromEditor)
            _itemPickerAttached = True
        End If

        If _reportFilterPresentation Is Nothing Then
            _reportFilterPresentation = New SilaReportFilterPresentation(ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, BtnSearch, Nothing)
        End If

        If _reportFooterPresenter Is Nothing Then
            _reportFooterPresenter = New VelratoInventoryReportFooterPresenter(GridView1, ReportStatisticsHost)
            _reportFooterPresenter.Attach(colDocumentDateTime)
            ' The number format is captured once for the current connection. The lambda rereads
            ' the live connection string on each check, so the presenter can tell when the
            ' captured settings no longer belong to it.
            Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim numberInfo = VelratoNumberFormat.Capture(connectionString)
            _reportFooterPresenter.ConfigureCapturedNumbers(numberInfo, Function() numberInfo.BelongsTo(TelvaBexModule.OBJ.SQLconn.ConnectionString))
            ' These keys map result column names to number kinds. Ordinal comparison means a
            ' column name must match in exact case to be formatted.
            _reportNumberGrid = VelratoNumberDisplayHooks.AttachGridCaptured(Me, GridView1, connectionString, Function() TelvaBexModule.OBJ.SQLconn.ConnectionString, New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
                {"KmiaShra", VelratoNumberKind.Quantity},
                {"KmiaPay", VelratoNumberKind.Quantity},
                {"Melsavel", VelratoNumberKind.Quantity},
                {"Sar", VelratoNumberKind.Price},
                {"ItemCost", VelratoNumberKind.Cost},
                {"Sum", VelratoNumberKind.Amount},
                {"ItemCostSum", VelratoNumberKind.Amount}},
                numberInfo, Nothing, Nothing)
        End If
    End Sub

    Private Sub ReportPresentation_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        EnsureReportPresentation()
    End Sub

    Private Sub BtnReportFilters_Click(sender As Object, e As EventArgs) Handles BtnReportFilters.Click
        EnsureReportPresentation()
        _reportFilterPresentation.ToggleDrawer()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape closes the drawer only when no popup editor is open, so the first Escape closes
        ' an open dropdown instead. Returning True consumes the key; otherwise normal handling
        ' continues.
        If keyData = Keys.Escape AndAlso ReportFilterDrawer.Visible Then
            Dim pickerEdit = TryCast(ActiveControl, PopupBaseEdit)
            If pickerEdit Is Nothing OrElse Not pickerEdit.IsPopupOpen Then
                EnsureReportPresentation()
                If _reportFilterPresentation.TryCloseDrawer() Then Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Without a filter controller, the group and classification stay Nothing and only the category
    ''' narrows the scope.
    ''' </summary>
    Private Function CurrentItemScope() As SilaItemMasterQueryFilter
        Return New SilaItemMasterQueryFilter With {
            .ItemCategoryID = _selectedItemCategoryID,
            .ItemFilterGroupID = If(_itemFilterController Is Nothing, Nothing, _itemFilterController.SelectedGroupID),
            .ItemFilterClassificationID = If(_itemFilterController Is Nothing, Nothing, _itemFilterController.SelectedClassificationID)}
    End Function

    Private Function SelectedItemOnPayFilter() As Integer
        ' Returns -1 (no filter) when the control is missing or index 0 is selected, 1 for index
        ' 1, and 0 for any later index. For example, index 2 gives 0.
        If ItemOnPayFilter Is Nothing OrElse ItemOnPayFilter.SelectedIndex <= 0 Then Return -1
        Return If(ItemOnPayFilter.SelectedIndex = 1, 1, 0)
    End Function

    Private Function BuildItemOnPayFilterClause(itemAlias As String, parameters As List(Of SqlParameter), parameterName As String) As String
        Dim val = SelectedItemOnPayFilter()
        If val < 0 Then Return ""
        parameters.Add(New SqlParameter(parameterName, SqlDbType.Int) With {.Value = val})
        ' ISNULL treats a NULL ItemOnPay as 0, so filtering on 0 also matches unflagged items. The
        ' alias is concatenated into the SQL rather than parameterized, so it must come from code.
        Return " AND ISNULL(" & itemAlias & ".ItemOnPay,0)=" & parameterName
    End Function

    Private Function BuildItemOnPayExistsClause(movementItemExpression As String, parameters As List(Of SqlParameter), parameterName As String) As String
        Dim val = SelectedItemOnPayFilter()
        If val < 0 Then Return ""
        parameters.Add(New SqlParameter(parameterName, SqlDbType.Int) With {.Value = val})
        ' This form suits queries that do not join the item table: it checks the movement's item
        ' through a correlated lookup on dbo.TblItem.
        Return " AND EXISTS(SELECT 1 FROM dbo.TblItem __VelratoConsignItem WHERE __VelratoConsignItem.ItemID=" & movementItemExpression &
            " AND ISNULL(__VelratoConsignItem.ItemOnPay,0)=" & parameterName & ")"
    End Function

    Private Sub ValidateSelectedItemScope()
        ' The revision is bumped before any early return, so every scope change counts even while
        ' filters are being reset or bound.
        _itemSelectionRevision += 1
        If _resettingReportFilters OrElse _itemFilterController Is Nothing OrElse _itemFilterController.IsBinding Then Return

        Dim itemIdValue = CLng(TelvaBexModule.OBJ.ToDec(ItemID.Text, Nothing))
        ' An id of zero or below means no item is selected, so there is nothing to validate.
        If itemIdValue <= 0 OrElse SilaItemMasterQueryHelper.MatchesItem(TelvaBexModule.OBJ.SQLconn.ConnectionString, itemIdValue, CurrentItemScope()) Then Return

        ' The chosen item no longer fits the current category, group or classification, so it is
        ' dropped.
        ClearReportItemSelection()
    End Sub

    Private Sub BindReportGrid(table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            If table IsNot Nothing Then
                ' ToArray takes a copy first, because removing columns while enumerating the
                ' collection would throw. Helper columns prefixed "__Velrato" never reach the
                ' grid.
                For Each column In table.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName.StartsWith("__Velrato", StringComparison.Ordinal)).ToArray()
                    table.Columns.Remove(column)
                Next
            End If

            ' Row data is protected before binding. Column protection runs after DataSource is
            ' set, because grid columns exist only once the table is bound.
            SilaInventoryReportQueryPolicy.ProtectReportData(table)
            GridControl1.DataSource = table
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1)
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1, "Sar", "Sum", "ItemCost", "ItemCostSum", "MetrSar", "KmiaEstelamQema")
            Dim rowCount = If(table Is Nothing, 0, table.Rows.Count)
            ' Automatic row height is kept only when the row count is at or below the limit. A
            ' null table counts as 0 rows, so it keeps auto height.
            GridView1.OptionsView.RowAutoHeight = rowCount <= ReportGridAutoLayoutRowLimit
        Finally
            ' EndDataUpdate sits in Finally so the grid is unlocked even when binding or
            ' protection throws.
            GridView1.EndDataUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' These properties are plain wrappers over backing fields that hold the item, tree and order
    ''' choices for other code to read.
    ''' </summary>
    Public Property SelectedItemID() As Long
        Get
            Return _SelectedItemID
        End Get
        Set(ByVal value As Long)
            _SelectedItemID = value
        End Set
    End Property
    Public Property SelectedItemName() As String
        Get
            Return _SelectedItemName
        End Get
        Set(ByVal value As String)
            _SelectedItemName = value
        End Set
    End Property
    Public Property SelectedTreeID() As Long
        Get
            Return _SelectedTreeID
        End Get
        Set(ByVal value As Long)
            _SelectedTreeID = value
        End Set
    End Property
    Public Property SelectedTreeName() As String
        Get
            Return _SelectedTreeName
        End Get
        Set(ByVal value As String)
            _SelectedTreeName = value
        End Set
    End Property
    Public Property SelectedOrderSheetID() As Long
        Get
            Return _SelectedOrderSheetID
        End Get
        Set(ByVal value As Long)
            _SelectedOrderSheetID = value
        End Set
    End Property
    Public Property SelectedOrderFatoraID() As Long
        Get
            Return _SelectedOrderFatoraID
        End Get
        Set(ByVal value As Long)
            _SelectedOrderFatoraID = value
        End Set
    End Property
    Public Property SelectedOrderCaption() As String
        Get
            Return _SelectedOrderCaption
        End Get
        Set(ByVal value As String)
            _SelectedOrderCaption = value
        End Set
    End Property
End Class
