' Handles the item search form's category and filter pickers, its grid row clicks and the
' per-store stock balance view. Category, group and classification changes copy the chosen IDs
' into the form's selection fields and then call ReloadCurrentItemFiltersAsync, so a reload always
' sees the new values. Group changes run under a cancellation source kept in
' _itemFilterSelectionCTS. The balance command captures _stockLookupScope before its query and
' checks it again afterwards, so a result from a scope replaced in the meantime is dropped.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports System.Threading
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub GridView2_RowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridView2.RowClick
        ' Only yields to the message loop; the click has no other effect here.
        Await Task.Yield()
    End Sub
    Private Async Sub ItemCategory_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCategory.ButtonClick
        ' The delete button clears both the text and the ID before reloading, so the reload runs
        ' with no category filter.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemCategory.Text = ""
            _selectedItemCategoryID = Nothing
            Await ReloadCurrentItemFiltersAsync()
        Else
            ' The current ID is passed in so the selector can start from it; state changes only
            ' when the user confirms a choice.
            Dim selection = FrmItemCategoryTreeSelector.SelectCategory(
                Me,
                OBJ.SQLconn.ConnectionString,
                _selectedItemCategoryID,
                True,
                "ItemSearch",
                False,
                0L)
            If selection.WasSelected Then
                ItemCategory.Text = selection.DisplayPath
                _selectedItemCategoryID = selection.CategoryID
                Await ReloadCurrentItemFiltersAsync()
            End If
        End If
    End Sub
    Private Async Sub ItemFilterGroup_EditValueChanged(sender As Object, e As EventArgs) Handles ItemFilterGroup.EditValueChanged
        Dim selectionTimeout As CancellationTokenSource = Nothing

        ' Value changes raised while the controller is binding are ignored, so filling the editors
        ' in code does not start reloads.
        If _itemFilterController Is Nothing OrElse _itemFilterController.IsBinding Then
            Return
        End If

        selectionTimeout = New CancellationTokenSource()
        ' The source is published so other code can cancel this group change while it is awaited.
        _itemFilterSelectionCTS = selectionTimeout
        Try
            Try
                Await _itemFilterController.GroupChangedAsync(selectionTimeout.Token)
                ' After the await the change may be stale or the form closing, so neither the
                ' fields nor the grid are touched then.
                If selectionTimeout.IsCancellationRequested OrElse IsFormUnavailable() Then
                    Return
                End If

                ' Both IDs are read back from the controller after the group change.
                _selectedItemFilterGroupID = _itemFilterController.SelectedGroupID
                _selectedItemFilterClassificationID = _itemFilterController.SelectedClassificationID

                If FormLoadOk Then
                    Await ReloadCurrentItemFiltersAsync()
                End If
            Catch ex As OperationCanceledException When selectionTimeout.IsCancellationRequested
            End Try
        Finally
            ' The field is cleared only if it still holds this call's source, so a newer change's
            ' source stays in place.
            If Object.ReferenceEquals(_itemFilterSelectionCTS, selectionTimeout) Then
                _itemFilterSelectionCTS = Nothing
            End If

            selectionTimeout.Dispose()
        End Try
    End Sub
    Private Async Sub ItemFilterClassification_EditValueChanged(sender As Object, e As EventArgs) Handles ItemFilterClassification.EditValueChanged
        If _itemFilterController Is Nothing OrElse _itemFilterController.IsBinding Then
            Return
        End If

        _itemFilterController.ClassificationChanged()
        ' Read after ClassificationChanged so the field matches the controller before reloading.
        _selectedItemFilterClassificationID = _itemFilterController.SelectedClassificationID

        If FormLoadOk Then
            Await ReloadCurrentItemFiltersAsync()
        End If
    End Sub
    Private Async Sub GridView3_RowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridView3.RowClick
        Await Task.Yield()
    End Sub
    Private Async Sub BarShowMelsavel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowMelsavel.ItemClick
        ' The command does nothing while medical prices are restricted.
        If MedicalPricesRestricted Then
            Return
        End If

        Try
            ' A missing focused row or an item ID of zero ends the command silently.
            If IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) OrElse OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing) = 0 Then
                Return
            End If

            Dim ItemID As Object
            Dim DT As DataTable
            ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing)
            If Not StockLookupIsCurrent() Then
                Return
            End If

            ' Captured so the check after the query can spot a scope replaced during the await.
            Dim CurrentStockLookup = _stockLookupScope
            Using dialog As New FrmSearch()
                _stockLookupDialog = dialog
                DT = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(CurrentStockLookup.BalanceQuery(CLng(ItemID)), 30, CancellationToken.None)
                ' A result from an older scope or a closing form is discarded without showing the
                ' dialog.
                If Not StockLookupIsCurrent() OrElse CurrentStockLookup IsNot _stockLookupScope OrElse IsFormUnavailable() Then
                    dialog.Dispose()
                    Return
                End If

                If DT Is Nothing Then
                    Return
                End If
                ' The VB For bound is evaluated once, so appended rows are not visited again. With
                ' two stores that both have non-zero values, four rows are added and only the
                ' first two are scanned.
                For I As Integer = 0 To DT.Rows.Count - 1
                    Dim R As DataRow = DT.Rows(I)
                    ' Each extra row puts a label with the store name from Col5 in the third
                    ' column and the quantity in the fourth, with zeros elsewhere.
                    If OBJ.ToDec(R("StoreMelsavelHajez"), Nothing) <> 0 Then DT.Rows.Add(0, 0, "بضاعة محجوزة - " & CStr(R("Col5")), R("StoreMelsavelHajez"), 0, 0)
                    If OBJ.ToDec(R("StoreMelsavelTempShra"), Nothing) <> 0 Then DT.Rows.Add(0, 0, "بضاعة في الطريق - " & CStr(R("Col5")), R("StoreMelsavelTempShra"), 0, 0)
                Next
                ' Removed only after the loop, because the loop reads these columns.
                DT.Columns.Remove("StoreMelsavelHajez")
                DT.Columns.Remove("StoreMelsavelTempShra")
                dialog.DT = DT
                ' Col5 is shown as the store name, and Name as the balance column pinned to the
                ' right.
                dialog.GridView1.Columns.ColumnByName("colCol5").Visible = True
                dialog.GridView1.Columns.ColumnByName("colCol5").Caption = "اسـم المخزن"
                dialog.GridView1.Columns.ColumnByName("colCol5").MinWidth = LargeSearchGridRowAutoHeightLimit
                dialog.GridView1.Columns.ColumnByName("colName").Caption = "رصيد المخزن"
                dialog.GridView1.Columns.ColumnByName("colName").MinWidth = 100
                dialog.GridView1.Columns.ColumnByName("colName").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
                dialog.GridView1.BestFitColumns()
                dialog.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' Any failure is reported through the shared error dialog with a generic message and
            ' the exception details.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarShowMelsavel_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
End Class
