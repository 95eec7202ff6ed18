' Prepares the item search form when it loads, and reloads its rows when it is reopened. The load
' handler starts a cancellation source for this load and begins warming up the item column names.
' It sets word wrap and column visibility from the user and program rows, then builds or reuses
' the group/classification filter controller, keyed on the connection string. The lookup refresh
' is awaited together with, or before, the first grid fill. After that, any pending grid state is
' restored and FormLoadOk is set.
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSearchItem
    Inherits XtraForm

    Private Async Sub FrmSearchItem_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' FormLoadOk stays False until the last line, so a load that returns early on cancellation
        ' leaves it False.
        FormLoadOk = False
        _itemFilterLoadCTS = New Threading.CancellationTokenSource()
        ' The token is copied into a local so the tasks and the catch filter still refer to this
        ' load's token after the field is disposed and cleared in Finally.
        Dim itemFilterCancellationToken = _itemFilterLoadCTS.Token
        If GridView1.RowCount = 0 Then
            ' The warm-up runs only for an empty grid, and its task is kept in the field without
            ' being awaited here.
            _itemColumnWarmupTask = EnsureTblItemColumnNamesAsync(itemFilterCancellationToken)
        End If

        SidePanel1.Visible = False
        GridControl2.Visible = False
        GridControl3.Visible = False
        GridView1.OptionsView.RowAutoHeight = True

        ' One memo editor is shared by every wrapped column and registered with GridControl1
        ' before columns point at it.
        Dim ItemDesc As New RepositoryItemMemoEdit
        GridControl1.RepositoryItems.Add(ItemDesc)

        For Each colume As GridColumn In GridView1.Columns
            ' The image column is skipped so its editor and wrapping are never changed here.
            If colume.Name = colItemImage.Name Then Continue For

            Dim col = GridView1.Columns.ColumnByName(colume.Name)
            If ShouldWrapSearchColumn(col) Then
                col.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                col.ColumnEdit = ItemDesc
            Else
                col.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
                col.ColumnEdit = Nothing
            End If
        Next

        GridControl1.ForceInitialize()

        ' With no UserDr row this goes to the Else branch, which only lets the user show or hide
        ' the cost columns and does not make them visible.
        If IsNothing(UserDr) = False AndAlso UserDr("BarMojmalDakhl") = 0 Then
            GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colItemLastSarShra.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemLastSarShra.Name).OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemLastSarShra.Name).OptionsColumn.AllowShowHide = True
        End If

        ' The three price columns follow the same rule as the cost columns above: a zero
        ' ShowSarPay hides them and removes them from the column chooser.
        If IsNothing(UserDr) = False AndAlso UserDr("ShowSarPay") = 0 Then
            GridView1.Columns.ColumnByName(colItemSar.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSar.Name).OptionsColumn.AllowShowHide = False

            GridView1.Columns.ColumnByName(colItemSarJ.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSarJ.Name).OptionsColumn.AllowShowHide = False

            GridView1.Columns.ColumnByName(colItemSarJJ.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSarJJ.Name).OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colItemSar.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarJ.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarJJ.Name).OptionsColumn.AllowShowHide = True

        End If

        ' When this flag is not 1 nothing is changed, so these columns keep their designer
        ' settings. When it is 1, only the glass type and car name columns are forced visible.
        If ProgDr("SystemEdit_Gartefen") = 1 Then
            GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemStoreName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassType.Name).Visible = True
            GridView1.Columns.ColumnByName(colItemCarName.Name).Visible = True
        End If

        If ProgDr("SystemEdit_Car") = 1 Then
            GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarCountry.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMeter.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarYearMade.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarStoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarHajezInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarSaleInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarEngine.Name).OptionsColumn.AllowShowHide = True

            ' The description column is hidden, and the car ID column is placed right after the
            ' item name. For example, item name at VisibleIndex 2 puts car ID at 3.
            GridView1.Columns.ColumnByName(colItemAlwasf.Name).Visible = False
            GridView1.Columns.ColumnByName(colCarIDNo.Name).Visible = True
            GridView1.Columns.ColumnByName(colCarIDNo.Name).Width = 150
            GridView1.Columns.ColumnByName(colCarIDNo.Name).VisibleIndex = GridView1.Columns.ColumnByName(colItemName.Name).VisibleIndex + 1
        End If

        If ProgDr("SystemEdit_PelteZa") = 1 Then
            GridView1.Columns.ColumnByName(colItemTreeName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTadlee.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSenf.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAltol.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlard.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlertefa.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSharehaAltol.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSharehaAlard.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemForma.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAdadInForma.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemMasaha.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajNote.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemClolorCount.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKlasheh.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor4.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor5.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTaglef.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTransfer.Name).OptionsColumn.AllowShowHide = True
        End If

        ' Buffered firing holds EditValueChanged until typing pauses for
        ' SearchTypingDelayMilliseconds, so each keystroke does not trigger a search.
        ItemName.Properties.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered
        ItemName.Properties.EditValueChangedDelay = SearchTypingDelayMilliseconds

        ' The user's store is filled in only when the StoreID box converts to 0 and the user row
        ' has a nonzero StoreID. The store name query result is cached under "Static.StoreName|"
        ' followed by the store ID.
        If OBJ.ToDec(StoreID.Text, Nothing) = 0 AndAlso IsNothing(UserDr) = False AndAlso UserDr("StoreID") <> 0 Then
            StoreID.Text = UserDr("StoreID")
            StoreName.Text = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("Static.StoreName|" & OBJ.ToDec(UserDr("StoreID"), Nothing),
                "SELECT StoreName FROM TblStore WHERE StoreID=" & OBJ.ToDec(UserDr("StoreID"), Nothing), 30))
        End If

        InitializeStockLookup()
        ApplyRememberedStateBeforeFirstLoad()
        ' Previous grid state is restored only into an empty grid, and only when a pending state
        ' or typed search text exists.
        Dim shouldRestorePreviousGridState As Boolean =
            GridView1.RowCount = 0 AndAlso (_pendingGridState IsNot Nothing OrElse ItemName.Text.Trim().Length > 0)
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        ' The controller is reused only when it exists, its lookups finished loading before, and
        ' the connection string is exactly equal under an ordinal comparison.
        Dim canReuseItemFilterController As Boolean =
            _itemFilterLookupsLoaded AndAlso
            _itemFilterController IsNot Nothing AndAlso
            String.Equals(_itemFilterLookupConnectionString, connectionString, StringComparison.Ordinal)

        If Not canReuseItemFilterController Then
            _itemFilterController = New SilaItemFilterDimensionFilterController(ItemFilterGroup, ItemFilterClassification, connectionString, True)
            _itemFilterController.SelectedGroupID = _selectedItemFilterGroupID
            _itemFilterController.SelectedClassificationID = _selectedItemFilterClassificationID
            _itemFilterLookupConnectionString = connectionString
            ' The loaded flag is cleared so that, if the refresh below fails, the next load builds
            ' the controller again.
            _itemFilterLookupsLoaded = False
        End If

        Try
            ' A reused controller gets an already completed task, so the awaits below do not
            ' refetch its lookups.
            Dim itemFilterRefreshTask As Task =
                If(canReuseItemFilterController, Task.CompletedTask, _itemFilterController.RefreshAsync(itemFilterCancellationToken))
            If GridView1.RowCount = 0 Then
                ' Without a selected group or classification, the lookup refresh and the grid fill
                ' run at the same time. With a selection, the lookups finish first and the fill
                ' starts only after them.
                If Not _selectedItemFilterGroupID.HasValue AndAlso Not _selectedItemFilterClassificationID.HasValue Then
                    Dim itemDataTask As Task =
                        If(shouldRestorePreviousGridState, ReloadCurrentItemFiltersAsync(), RunFillGridRequestAsync("", "", Nothing, Nothing, ""))
                    Await Task.WhenAll(itemFilterRefreshTask, itemDataTask)
                Else
                    Await itemFilterRefreshTask
                    Await If(shouldRestorePreviousGridState, ReloadCurrentItemFiltersAsync(), RunFillGridRequestAsync("", "", Nothing, Nothing, ""))
                End If
            Else
                ' A grid that already has rows only awaits the lookup refresh and is not refilled.
                Await itemFilterRefreshTask
            End If
            ' This is reached only after every awaited task has finished without an exception.
            _itemFilterLookupsLoaded = True
        Catch ex As OperationCanceledException When itemFilterCancellationToken.IsCancellationRequested
            Return
        Catch ex As Exception
            ' After logging, the method keeps going, so the form still finishes setup and
            ' FormLoadOk becomes True. _itemFilterLookupsLoaded keeps its earlier value.
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchItem.FrmSearchItem_Load", "", Nothing)
        Finally
            ' Finally also runs on the early return, so the source is disposed and cleared on
            ' every exit from the Try.
            If _itemFilterLoadCTS IsNot Nothing Then
                _itemFilterLoadCTS.Dispose()
                _itemFilterLoadCTS = Nothing
            End If
        End Try

        BtnLanguage.Text = "Ar"
        ItemID = 0
        ' The pending state is applied only if IsFormUnavailable returns False. It is then cleared
        ' in every case, so it is used at most once.
        If shouldRestorePreviousGridState AndAlso Not IsFormUnavailable() Then
            ApplyPendingGridState()
            RestoreSearchCursor()
        End If
        _pendingGridState = Nothing

        FormLoadOk = True
    End Sub

    ''' <summary>
    ''' Reloads the grid with the current filters. A cancellation is silently ignored, and any other
    ''' failure is passed to the diagnostics capture.
    ''' </summary>
    Private Async Sub RefreshRowsAfterReopen()
        Try
            Await ReloadCurrentItemFiltersAsync()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchItem.RefreshRowsAfterReopen", "", Nothing)
        End Try
    End Sub
End Class
