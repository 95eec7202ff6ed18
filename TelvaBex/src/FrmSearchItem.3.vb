' Drives the item search dialog's side logic: it scopes stock balances to permitted stores,
' filters and hides data by caller restrictions and medical privacy, lazily fills item images, and
' remembers search state between openings. A stock lookup scope is captured once and checked by a
' timer; when it stops matching the user, permissions or store, the grids are cleared and the
' dialog is disabled. Remembered state is kept in a shared dictionary keyed per session and
' guarded by a lock. It is read before the first load, its filter and sort are applied later from
' a pending snapshot, and the cursor is restored after that.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Globalization

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Auto row height is kept for an empty or missing table and for tables at or under the
    ''' large-grid limit, and turned off above it to keep big result sets fast.
    ''' </summary>
    Private Sub ApplyMainGridRowHeight(data As DataTable)
        GridView1.OptionsView.RowAutoHeight = data Is Nothing OrElse data.Rows.Count <= LargeSearchGridRowAutoHeightLimit
    End Sub
    Friend Property BalanceStoreID As Long

    ''' <summary>
    ''' Captures the permission scope for the store typed in StoreID and starts with balances shown
    ''' for that work store. The store name is saved so it can be restored later, and the store box
    ''' is only enabled when the scope can view all stores. The timer then keeps watching the scope.
    ''' </summary>
    Private Sub InitializeStockLookup()
        _stockLookupScope = SilaInventoryStockLookup.Capture(CLng(OBJ.ToDec(StoreID.Text, Nothing)))
        Me.BalanceStoreID = _stockLookupScope.WorkStoreID
        _workStoreName = StoreName.Text
        StoreName.Enabled = _stockLookupScope.CanViewAllStores
        _stockLookupTimer.Start()
    End Sub
    ''' <summary>
    ''' Returns False without changing anything when the lookup is stale or the store is outside the
    ''' scope. Picking the work store again brings back its original name rather than the caller's
    ''' text.
    ''' </summary>
    Friend Function SelectBalanceStoreForLookup(storeID As Long, storeName As String) As Boolean
        If Not StockLookupIsCurrent() OrElse Not _stockLookupScope.AllowsBalanceStore(storeID) Then
            Return False
        End If

        Me.BalanceStoreID = storeID
        Me.StoreName.Text = If(storeID = _stockLookupScope.WorkStoreID, _workStoreName, storeName)
        Return True
    End Function
    ''' <summary>
    ''' All four checks must hold: a scope exists, the scope still reports itself current, the
    ''' StoreID box still holds the captured work store, and the selected balance store is still
    ''' allowed.
    ''' </summary>
    Private Function StockLookupIsCurrent() As Boolean
        Return _stockLookupScope IsNot Nothing AndAlso _stockLookupScope.IsCurrent() _
            AndAlso CLng(OBJ.ToDec(StoreID.Text, Nothing)) = _stockLookupScope.WorkStoreID _
            AndAlso _stockLookupScope.AllowsBalanceStore(Me.BalanceStoreID)
    End Function
    ''' <summary>
    ''' Does nothing while the lookup is still valid. Once it is stale, it drops every grid's data,
    ''' clears the selected item, locks the store box with a notice and closes any open stock
    ''' dialog. It then stops the timer, so this runs only once per capture.
    ''' </summary>
    Private Sub StockLookupTimer_Tick(sender As Object, e As EventArgs) Handles _stockLookupTimer.Tick
        If IsFormUnavailable() OrElse Not MyBase.Visible OrElse _stockLookupScope Is Nothing OrElse StockLookupIsCurrent() Then Return

        CancelFillGridRequest()
        GridControl1.DataSource = Nothing
        GridControl2.DataSource = Nothing
        GridControl3.DataSource = Nothing
        ItemID = 0
        StoreName.Enabled = False
        StoreName.Text = "تغير المستخدم أو الصلاحيات؛ أعد فتح البحث"
        If Not _stockLookupDialog Is Nothing AndAlso Not _stockLookupDialog.IsDisposed Then
            _stockLookupDialog.DT = Nothing
            _stockLookupDialog.Close()
        End If
        _stockLookupTimer.Stop()
    End Sub
    Private Sub StockLookupDisposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _stockLookupTimer.Dispose()
        _reopenRefreshTimer.Dispose()
    End Sub
    Public Property ItemID As Int64
    Public Property AllowedItemIDs As Int64()
    ''' <summary>
    ''' A Nothing list means no restriction and returns an empty fragment. For example, {5, 0, 3, 5}
    ''' becomes " AND a.ItemID IN(3,5) ". A list with no positive IDs yields " AND 1=0 ", which
    ''' returns no rows instead of lifting the restriction.
    ''' </summary>
    Private Function AllowedItemFilter() As String
        If Me.AllowedItemIDs Is Nothing Then Return String.Empty

        Dim itemIds = Me.AllowedItemIDs.Where(Function(value) value > 0).Distinct().OrderBy(Function(value) value).ToArray()
        If itemIds.Length = 0 Then Return " AND 1=0 "

        ' Invariant culture keeps the numbers free of culture-specific formatting inside the SQL
        ' text.
        Return " AND a.ItemID IN(" & String.Join(",", itemIds.[Select](Function(value) value.ToString(CultureInfo.InvariantCulture))) & ") "
    End Function
    Private ReadOnly Property MedicalPricesRestricted As Boolean
        Get
            Return Me.MedicalRequestMode AndAlso (Me.HideFinancialValues OrElse MedicalFinancialVisibility.IsDoctorUser())
        End Get
    End Property
    ''' <summary>
    ''' The flag stops the handler from re-entering while HidePrices changes the view, since the
    ''' handler also fires on ColumnPositionChanged. Prices are hidden, and adding items is blocked,
    ''' only in medical request mode.
    ''' </summary>
    Private Sub MedicalSearchPricePrivacy(sender As Object, e As EventArgs) Handles Me.Shown, GridControl1.DataSourceChanged, GridView1.ColumnPositionChanged
        If Not Me.MedicalRequestMode OrElse Me.ApplyingMedicalPricePrivacy Then Return
        If Me.HideFinancialValues OrElse MedicalFinancialVisibility.IsDoctorUser() Then
            Me.ApplyingMedicalPricePrivacy = True
            Try
                MedicalFinancialVisibility.HidePrices(GridView1, Me.HideFinancialValues)
                BtnAddItem.Visible = False
            Finally
                Me.ApplyingMedicalPricePrivacy = False
            End Try
        End If
    End Sub
    Public Property DocumentType_Sheet As Int64
    Public Property AllowFatoraItemGroupSheet As Boolean
    Public Property SelectedItemCategoryID As Long?
        Get
            Return _selectedItemCategoryID
        End Get
        Set(value As Long?)
            ' Marking the scope as preset stops ApplyRememberedStateBeforeFirstLoad from
            ' overwriting the caller's choice with remembered values. The same applies to the
            ' group and classification setters.
            _selectedItemCategoryID = value
            _callerItemScopePreset = True
        End Set
    End Property
    Public Property SelectedItemFilterGroupID As Long?
        Get
            ' Once the filter controller exists, its live selection takes priority over the stored
            ' field.
            If _itemFilterController IsNot Nothing Then Return _itemFilterController.SelectedGroupID
            Return _selectedItemFilterGroupID
        End Get
        Set(value As Long?)
            _selectedItemFilterGroupID = value
            _callerItemScopePreset = True
            If _itemFilterController IsNot Nothing Then _itemFilterController.SelectValues(value, Nothing)
        End Set
    End Property
    Public Property SelectedItemFilterClassificationID As Long?
        Get
            If _itemFilterController IsNot Nothing Then Return _itemFilterController.SelectedClassificationID
            Return _selectedItemFilterClassificationID
        End Get
        Set(value As Long?)
            _selectedItemFilterClassificationID = value
            _callerItemScopePreset = True
            If _itemFilterController IsNot Nothing Then _itemFilterController.SelectValues(Me.SelectedItemFilterGroupID, value)
        End Set
    End Property
    Private Function IsFormUnavailable() As Boolean
        Return _isFormClosing OrElse MyBase.IsDisposed OrElse MyBase.Disposing
    End Function
    ''' <summary>
    ''' Created on first use. The image editor is attached to the column before the loader binds to
    ''' the grid.
    ''' </summary>
    Private Function EnsureItemImageViewLoader() As VelratoItemImageViewLoader
        If _itemImageViewLoader Is Nothing Then
            Me.colItemImage.ColumnEdit = BtnImageEditItemSearch
            _itemImageViewLoader = New VelratoItemImageViewLoader(
                Me.GridView1,
                Me.colItemImage,
                "ItemID",
                AddressOf ApplyLoadedItemImages,
                False)
        End If
        Return _itemImageViewLoader
    End Function

    ''' <summary>
    ''' Only cells that are still DBNull are filled, so images already present are kept.
    ''' AcceptChanges after each write leaves the loaded image from being treated as a user edit of
    ''' the row.
    ''' </summary>
    Private Sub ApplyLoadedItemImages()
        If IsFormUnavailable() OrElse _itemImageViewLoader Is Nothing Then Return

        Dim itemTable = TryCast(GridControl1.DataSource, DataTable)
        If itemTable Is Nothing OrElse Not itemTable.Columns.Contains("ItemID") OrElse Not itemTable.Columns.Contains("ItemImage") Then Return

        ' The column may arrive read-only from the data source, so it is unlocked before the image
        ' bytes are written.
        itemTable.Columns("ItemImage").ReadOnly = False
        For Each itemRow As DataRow In itemTable.Rows
            If itemRow.RowState <> DataRowState.Deleted AndAlso TypeOf itemRow("ItemImage") Is DBNull Then
                Dim imageBytes As Byte() = Nothing
                If _itemImageViewLoader.TryGetImage(CLng(OBJ.ToDec(itemRow("ItemID"), Nothing)), imageBytes) AndAlso imageBytes IsNot Nothing Then
                    itemRow("ItemImage") = imageBytes
                    itemRow.AcceptChanges()
                End If
            End If
        Next
    End Sub
    Private Sub ItemImageGridDataSourceChanged(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        EnsureItemImageViewLoader().OnDataSourceChanged()
        QueueItemImageAdjust()
    End Sub

    Private Sub ItemImageGridChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnFilterChanged, GridView1.ColumnPositionChanged, GridView1.RowCountChanged, GridView1.TopRowChanged
        QueueItemImageAdjust()
    End Sub
    ''' <summary>
    ''' Many grid events in a row collapse into one posted adjustment. The flag is cleared inside
    ''' the callback so the next burst can queue again. If BeginInvoke throws, the flag is reset so
    ''' later events are not blocked, and no handle means nothing can be posted yet.
    ''' </summary>
    Private Sub QueueItemImageAdjust()
        If _itemImageAdjustQueued OrElse IsFormUnavailable() OrElse Not MyBase.IsHandleCreated Then Return

        _itemImageAdjustQueued = True
        Try
            MyBase.BeginInvoke(Sub()
                                   _itemImageAdjustQueued = False
                                   If Not IsFormUnavailable() Then ItemImageAdjust()
                               End Sub)
        Catch
            _itemImageAdjustQueued = False
        End Try
    End Sub

    Private Sub ItemImageAdjust()
        With EnsureItemImageViewLoader()
            ' Uses the same row-count limit as ApplyMainGridRowHeight, so image row height follows
            ' the main grid's auto-height choice.
            .ApplyImageColumnRowHeight(GridView1.RowCount <= LargeSearchGridRowAutoHeightLimit)
            .RequestVisibleImages()
        End With
    End Sub
    Private Sub DetachItemImageViewLoader(sender As Object, e As EventArgs) Handles Me.Disposed
        If _itemImageViewLoader IsNot Nothing Then
            _itemImageViewLoader.Dispose()
        End If
    End Sub
    Friend Property RememberStateKey As String
    Friend Property PendingSearchText As String
    ''' <summary>
    ''' Returns Nothing, which turns remembering off, when there is no key, when the caller
    ''' restricts items, in medical mode, or without a connection. Otherwise the key combines the
    ''' caller key, permission identity, scope identity and connection string with "|". As a result,
    ''' state saved under one user, scope or database is never reused under another.
    ''' </summary>
    Private Function RememberedStateKeyForSession() As String
        If String.IsNullOrWhiteSpace(RememberStateKey) OrElse AllowedItemIDs IsNot Nothing OrElse MedicalRequestMode OrElse OBJ.SQLconn Is Nothing Then
            Return Nothing
        End If

        Return String.Join("|", {
            RememberStateKey,
            VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
            VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
            OBJ.SQLconn.ConnectionString
        })
    End Function
    Private Function FocusedSearchItemID() As Long
        If GridView1.RowCount = 0 OrElse Not GridView1.IsDataRow(GridView1.FocusedRowHandle) Then Return 0
        Return CLng(OBJ.ToDec(GridView1.GetRowCellValue(GridView1.FocusedRowHandle, colItemID), Nothing))
    End Function
    ''' <summary>
    ''' Without a key, only the restore-focus fields are cleared. Otherwise it snapshots text,
    ''' scope, filter, sort order, focused item, top row and grid focus. It also copies the focus
    ''' values into the fields RestoreSearchCursor reads. Failures are logged and do not break
    ''' closing.
    ''' </summary>
    Private Sub CaptureRememberedState()
        Dim key = RememberedStateKeyForSession()
        If key Is Nothing Then
            _restoreFocusItemID = 0
            _restoreFocusGrid = False
            Return
        End If
        Try
            Dim state = New RememberedSearchState With {
                .Text = Me.ItemName.Text,
                .CategoryID = _selectedItemCategoryID,
                .CategoryText = Me.ItemCategory.Text,
                .GroupID = Me.SelectedItemFilterGroupID,
                .ClassificationID = Me.SelectedItemFilterClassificationID,
                .FilterString = GridView1.ActiveFilterString,
                .Sort = New List(Of KeyValuePair(Of String, DevExpress.Data.ColumnSortOrder))(),
                .FocusItemID = FocusedSearchItemID(),
                .TopRowIndex = GridView1.TopRowIndex,
                .FocusGrid = GridControl1.ContainsFocus
            }
            For Each itemSort As GridColumnSortInfo In GridView1.SortInfo
                If itemSort.Column IsNot Nothing Then
                    state.Sort.Add(New KeyValuePair(Of String, DevExpress.Data.ColumnSortOrder)(itemSort.Column.FieldName, itemSort.SortOrder))
                End If
            Next
            _restoreFocusItemID = state.FocusItemID
            _restoreTopRowIndex = state.TopRowIndex
            _restoreFocusGrid = state.FocusGrid
            SyncLock RememberedStatesLock
                RememberedStates(key) = state
            End SyncLock
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchItem.CaptureRememberedState", "", Nothing)
        End Try
    End Sub
    Private Sub ApplyRememberedStateBeforeFirstLoad()
        Dim key = RememberedStateKeyForSession()
        Dim state As RememberedSearchState = Nothing
        ' Remembered state is only applied while the grid is still empty, so it never replaces
        ' results already shown.
        If key IsNot Nothing AndAlso GridView1.RowCount = 0 Then
            SyncLock RememberedStatesLock
                RememberedStates.TryGetValue(key, state)
            End SyncLock
        End If
        If state IsNot Nothing Then
            Me.ItemName.Text = If(state.Text, "")
            ' Category, group and classification come from the snapshot only when the caller did
            ' not preset them, while the search text is always restored.
            If Not _callerItemScopePreset Then
                _selectedItemCategoryID = state.CategoryID
                Me.ItemCategory.Text = If(state.CategoryID.HasValue, If(state.CategoryText, ""), "")
                _selectedItemFilterGroupID = state.GroupID
                _selectedItemFilterClassificationID = state.ClassificationID
            End If
            _restoreFocusItemID = state.FocusItemID
            _restoreTopRowIndex = state.TopRowIndex
            _restoreFocusGrid = state.FocusGrid
            ' Filter and sort cannot be applied to an unloaded grid, so they are held for
            ' ApplyPendingGridState.
            _pendingGridState = state
        End If

        ' Text handed in by the caller wins over the remembered text and cancels cursor restore,
        ' because the old focused item may not be among the new results.
        If Not String.IsNullOrEmpty(PendingSearchText) Then
            Me.ItemName.Text = PendingSearchText
            PendingSearchText = Nothing
            _restoreFocusItemID = 0
            _restoreFocusGrid = False
        End If
    End Sub
    ''' <summary>
    ''' The pending snapshot is taken and cleared first, so it is applied at most once even if this
    ''' method fails.
    ''' </summary>
    Private Sub ApplyPendingGridState()
        Dim state = _pendingGridState
        _pendingGridState = Nothing
        If state Is Nothing OrElse IsFormUnavailable() Then Return

        Try
            If Not String.IsNullOrEmpty(state.FilterString) Then GridView1.ActiveFilterString = state.FilterString
            If state.Sort IsNot Nothing AndAlso state.Sort.Count > 0 Then
                ' BeginSort and EndSort batch the changes into one re-sort. Field names that no
                ' longer match a column are skipped.
                GridView1.BeginSort()
                Try
                    GridView1.ClearSorting()
                    For Each itemSort As KeyValuePair(Of String, DevExpress.Data.ColumnSortOrder) In state.Sort
                        Dim column = GridView1.Columns.ColumnByFieldName(itemSort.Key)
                        If column IsNot Nothing Then column.SortOrder = itemSort.Value
                    Next
                Finally
                    GridView1.EndSort()
                End Try
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchItem.ApplyPendingGridState", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Scans visible rows in order for the first row with the item ID. The requested top row is
    ''' clamped to 0 through the row's index, so the row is not scrolled above view. For example,
    ''' topRowIndex 40 with the item found at position 12 sets the top row to 12.
    ''' </summary>
    Private Function FocusSearchItemRow(itemId As Long, topRowIndex As Integer, moveKeyboardFocus As Boolean) As Boolean
        If itemId <= 0 OrElse GridView1.RowCount = 0 OrElse IsFormUnavailable() Then Return False

        For i As Integer = 0 To GridView1.RowCount - 1
            Dim handle = GridView1.GetVisibleRowHandle(i)
            If GridView1.IsDataRow(handle) AndAlso CLng(OBJ.ToDec(GridView1.GetRowCellValue(handle, colItemID), Nothing)) = itemId Then
                GridView1.FocusedRowHandle = handle
                GridView1.TopRowIndex = Math.Max(0, Math.Min(topRowIndex, i))
                GridView1.MakeRowVisible(handle)
                If moveKeyboardFocus Then GridControl1.Select()
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' When the grid had focus and the row is found, keyboard focus goes to the grid. If the grid
    ''' did not have focus, the row is still highlighted without taking focus. In every other case
    ''' the search box receives focus with its text selected.
    ''' </summary>
    Private Sub RestoreSearchCursor()
        If Not _restoreFocusGrid OrElse Not FocusSearchItemRow(_restoreFocusItemID, _restoreTopRowIndex, True) Then
            If Not _restoreFocusGrid Then FocusSearchItemRow(_restoreFocusItemID, _restoreTopRowIndex, False)
            ItemName.Select()
            ItemName.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Returns True only if something was actually cleared, and only then is the remembered state
    ''' dropped.
    ''' </summary>
    Private Function ClearRememberableSearchState() As Boolean
        Dim cleared As Boolean
        Try
            If Me.ItemName.Text.Trim() <> "" Then
                Me.ItemName.Text = ""
                cleared = True
            End If
            If _selectedItemCategoryID IsNot Nothing OrElse Me.ItemCategory.Text.Trim() <> "" Then
                _selectedItemCategoryID = Nothing
                Me.ItemCategory.Text = ""
                cleared = True
            End If
            If _selectedItemFilterGroupID IsNot Nothing OrElse _selectedItemFilterClassificationID IsNot Nothing Then
                _selectedItemFilterGroupID = Nothing
                _selectedItemFilterClassificationID = Nothing
                If _itemFilterController IsNot Nothing Then
                    _itemFilterController.SelectedGroupID = Nothing
                    _itemFilterController.SelectedClassificationID = Nothing
                End If
                cleared = True
            End If
            If GridView1.ActiveFilterString <> "" Then
                GridView1.ActiveFilterString = ""
                cleared = True
            End If
        Catch
        End Try
        If cleared Then ForgetRememberedSearchState()
        Return cleared
    End Function
    Private Sub ForgetRememberedSearchState()
        _pendingGridState = Nothing
        _restoreFocusItemID = 0
        _restoreFocusGrid = False
        ' The key is built before RememberStateKey is set to Nothing, because the key depends on
        ' it and the dictionary entry could not be found afterwards.
        Dim key = RememberedStateKeyForSession()
        If key IsNot Nothing Then
            SyncLock RememberedStatesLock
                RememberedStates.Remove(key)
            End SyncLock
        End If
        RememberStateKey = Nothing
    End Sub
    ''' <summary>
    ''' Runs only after the dialog was closed. It clears request signatures and the skip marker,
    ''' bumps the request version atomically and disposes the old cancellation source, so a reopened
    ''' dialog carries no request state over from before.
    ''' </summary>
    Private Sub ResetReusableDialogState()
        If _isFormClosing Then
            _isFormClosing = False
            _fillGridRequestSignature = String.Empty
            _lastAppliedRequestSignature = String.Empty
            _pendingAutoSearchSkipSignature = String.Empty
            _pendingAutoSearchSkipUtc = Date.MinValue
            Threading.Interlocked.Increment(_fillGridRequestVersion)
            If _fillGridCTS IsNot Nothing Then
                Try : _fillGridCTS.Dispose() : Catch : End Try
                _fillGridCTS = Nothing
            End If
        End If
    End Sub
    Private Function BuildCurrentReopenRequestSignature() As String
        ' The legacy search is used when there is no settings row or the smart search flag is not
        ' 1. The "legacy" tag keeps the same WHERE text from giving the same signature in both
        ' modes.
        Dim useLegacy = (ProgDr Is Nothing OrElse OBJ.ToDec(ProgDr!ChSmartItemSearch, Nothing) <> 1)
        Dim query = BuildBatchedSearchQuery(Me.ItemName.Text, useLegacy)
        Return BuildFillGridSignature(query.WherePart, If(useLegacy, "legacy", ""))
    End Function
End Class
