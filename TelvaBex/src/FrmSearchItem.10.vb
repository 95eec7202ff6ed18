' Drives the item search grid on this form. SearchItem builds a query from the typed item name,
' drops repeated automatic searches by comparing request signatures, and passes the WHERE text and
' barcode joins to RunFillGridRequestAsync. The balance-store handlers pick or reset the store
' whose stock is shown, and each change reloads the grid with an empty filter. Adding an item
' opens the item editor, clears the lookup cache, rebuilds the group and classification filter
' lookups, then searches again. Most steps after an await re-check IsFormUnavailable, because the
' form may close while work is pending.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports ZaldaTor.Core
Imports System.Threading
Partial Public Class FrmSearchItem
    Inherits XtraForm

    ''' <summary>
    ''' Column names are ensured first so the query builders below can rely on them. A cancellation
    ''' exits silently, and other failures are reported only while the form is still usable.
    ''' </summary>
    Private Async Sub SearchItem(Optional isAutoSearch As Boolean = False)
        Try
            Await EnsureTblItemColumnNamesAsync(CancellationToken.None)
        Catch ex As OperationCanceledException
            Exit Sub
        Catch ex As Exception
            If Not IsFormUnavailable() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.SearchItem", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End If
            Exit Sub
        End Try
        If IsFormUnavailable() Then Exit Sub

        ' The ChSmartItemSearch setting chooses the mode: 0 is the legacy path, which passes True
        ' to BuildBatchedSearchQuery and tags the request "legacy"; 1 is the smart path, with
        ' False and an empty tag. Any other value runs no search but still updates the language
        ' button.
        If OBJ.ToDec(ProgDr("ChSmartItemSearch")) = 0 Then
            If ItemName.Text.Trim() <> "" Then
                Dim legacyQuery As ItemSearchQuery = BuildBatchedSearchQuery(ItemName.Text, True)
                Dim legacyWherePart As String = legacyQuery.WherePart
                Dim legacySignature As String = BuildFillGridSignature(legacyWherePart, "legacy")
                ' An automatic search is dropped when its signature matches one marked pending by
                ' a manual search, or the last applied request, so the same text does not reload
                ' the grid twice. A manual search instead marks its signature so that the
                ' automatic search that follows is skipped.
                If isAutoSearch Then
                    If ShouldSkipPendingAutoSearch(legacySignature) Then Exit Sub
                    If String.Equals(legacySignature, _lastAppliedRequestSignature, StringComparison.Ordinal) Then Exit Sub
                Else
                    MarkPendingAutoSearchSkip(legacySignature)
                End If
                Await RunFillGridRequestAsync(legacyWherePart, "legacy", Nothing, legacySignature, legacyQuery.BarcodeJoins)
            Else
                ' An empty name in legacy mode loads the grid with no filter and no signature.
                Await RunFillGridRequestAsync("", "legacy", Nothing, Nothing, "")
            End If
        ElseIf OBJ.ToDec(ProgDr("ChSmartItemSearch")) = 1 Then
            Try
                If IsFormUnavailable() Then Exit Sub
                Dim smartQuery As ItemSearchQuery = BuildBatchedSearchQuery(ItemName.Text, False)
                Dim smartWherePart As String = smartQuery.WherePart
                Dim smartSignature As String = BuildFillGridSignature(smartWherePart, "")
                If isAutoSearch Then
                    If ShouldSkipPendingAutoSearch(smartSignature) Then Exit Sub
                    If String.Equals(smartSignature, _lastAppliedRequestSignature, StringComparison.Ordinal) Then Exit Sub
                Else
                    MarkPendingAutoSearchSkip(smartSignature)
                End If
                Await RunFillGridRequestAsync(smartWherePart, "", Nothing, smartSignature, smartQuery.BarcodeJoins)
                If Not IsFormUnavailable() Then
                    UpdateLanguageButtonText()
                End If
            Catch ex As OperationCanceledException
            Catch ex As Exception
                If Not IsFormUnavailable() Then
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.SearchItem", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                End If
            End Try
        End If
        ' Shows the current keyboard input language as its two-letter code, for example "ar" for
        ' Arabic.
        BtnLanguage.Text = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
    End Sub
    Private Async Sub StoreName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles StoreName.ButtonClick
        ' A store can be chosen only while the stock lookup scope is current and allows viewing
        ' all stores. The delete button restores the work store instead of opening the picker.
        If Not StockLookupIsCurrent() OrElse Not _stockLookupScope.CanViewAllStores Then Exit Sub
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ResetBalanceStore()
            Exit Sub
        End If
        If DirectCast(Me.StoreName, BaseEdit).ReadOnly Then Exit Sub
        ' The scope is captured before the modal dialog opens, so a selection is discarded if the
        ' scope was replaced while the dialog was open.
        Dim stockLookupScope = _stockLookupScope
        Using I As New FrmSearch
            _stockLookupDialog = I
            Dim SQL As String = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE StoreID>0"
            I.Query = SQL
            I.GridView1.Columns.ColumnByName("colName").Caption = "مخزن عرض الرصيد"
            I.ShowDialog(Me)
            If StockLookupIsCurrent() AndAlso stockLookupScope Is _stockLookupScope AndAlso
               I.ReturnedNo > 0 Then
                ' The grid reloads only when SelectBalanceStoreForLookup accepts the chosen store.
                If Not SelectBalanceStoreForLookup(I.ReturnedNo, I.ReturnedName) Then Exit Sub
                Await RunFillGridRequestAsync("", "", Nothing, Nothing, "")
            End If
        End Using
    End Sub
    Private Async Sub ResetBalanceStore()
        ' Falls back to the work store ID held in the current scope and its stored name.
        If Not StockLookupIsCurrent() OrElse Not SelectBalanceStoreForLookup(_stockLookupScope.WorkStoreID, _workStoreName) Then Exit Sub
        Await RunFillGridRequestAsync("", "", Nothing, Nothing, "")
    End Sub

    Private Async Sub StoreID_TextChanged(sender As Object, e As EventArgs) Handles StoreID.TextChanged
        If Not FormLoadOk OrElse IsFormUnavailable() OrElse Not Visible Then Exit Sub
        ' When the lookup scope is stale, the stock lookup timer handler runs at once instead of
        ' the grid reloading.
        If Not StockLookupIsCurrent() Then
            StockLookupTimer_Tick(Nothing, EventArgs.Empty)
            Exit Sub
        End If
        Await RunFillGridRequestAsync("", "", Nothing, Nothing, "")
    End Sub
    Private Async Sub BtnAddItem_Click(sender As Object, e As EventArgs) Handles BtnAddItem.Click
        If MedicalPricesRestricted Then Exit Sub

        ' A user row whose BarItem permission is 0 is refused; with no user row, adding is
        ' allowed.
        If Not IsNothing(UserDr) AndAlso UserDr("BarItem") = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim frmNewItem = New FrmItem With {
            .TempItemName = ItemName.Text.Trim(),
            .MinimizeBox = False
        }
        ' The dialog is modal, so the cache clear and lookup reload below run only after the item
        ' editor closes, letting a new item's group or classification appear in the filters.
        frmNewItem.ShowDialog()
        frmNewItem.Dispose()
        ClearSearchLookupCache()
        Await ReloadItemFilterLookupsAsync()
        If Not IsFormUnavailable() Then
            ItemName.Select()
            ItemName.SelectAll()
            ' Re-runs a manual search with the same text, which may now match the new item.
            SearchItem()
        End If
    End Sub

    Private Async Function ReloadItemFilterLookupsAsync() As Task
        If IsFormUnavailable() Then Exit Function

        ' A fresh controller is built on the current connection and seeded with the stored group
        ' and classification selections. The loaded flag stays False until RefreshAsync finishes.
        Dim currentConnectionString = OBJ.SQLconn.ConnectionString
        Dim itemFilterController As New SilaItemFilterDimensionFilterController(ItemFilterGroup, ItemFilterClassification, currentConnectionString, True)
        itemFilterController.SelectedGroupID = _selectedItemFilterGroupID
        itemFilterController.SelectedClassificationID = _selectedItemFilterClassificationID
        _itemFilterController = itemFilterController
        _itemFilterLookupConnectionString = currentConnectionString
        _itemFilterLookupsLoaded = False

        ' The token source is kept in a field so other code can cancel it. A cancellation
        ' requested through this source is ignored, while a cancellation from elsewhere falls to
        ' the general handler and is reported.
        Dim selectionCTS As New CancellationTokenSource()
        _itemFilterSelectionCTS = selectionCTS
        Try
            Await itemFilterController.RefreshAsync(selectionCTS.Token)
            _itemFilterLookupsLoaded = True
        Catch ex As OperationCanceledException When selectionCTS.IsCancellationRequested
            'Ignore a cancelled lookup refresh.
            Exit Function
        Catch ex As Exception
            If Not IsFormUnavailable() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, NameOf(FrmSearchItem) & "." & NameOf(ReloadItemFilterLookupsAsync), Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End If
        Finally
            ' The field is cleared only if a newer reload has not already replaced it; this source
            ' is disposed either way.
            If ReferenceEquals(_itemFilterSelectionCTS, selectionCTS) Then
                _itemFilterSelectionCTS = Nothing
            End If
            selectionCTS.Dispose()
        End Try

        ' Selections are copied back only when no newer reload has replaced the controller, so a
        ' stale refresh cannot overwrite newer choices.
        If ReferenceEquals(_itemFilterController, itemFilterController) Then
            _selectedItemFilterGroupID = itemFilterController.SelectedGroupID
            _selectedItemFilterClassificationID = itemFilterController.SelectedClassificationID
        End If
    End Function

End Class
