' Gates cost display and item child-row edits on the current user's rights, builds the post-save
' callback that recomputes prices inside the item's own transaction, and keeps the item-master
' lookups and their editors in step. RefreshItemMasterLookups fills the shared category, series
' and filter-group lists, and the combo rebuilds and name resolution then read those lists, so the
' lookups must be loaded before IDs are turned into names. Rebuilds run with
' _refreshingItemFilterEditors raised. The _original* IDs keep an item's inactive group or
' classification selectable.
Imports System.Data.SqlClient

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Shared Function CanRunItemCostRepair() As Boolean
        ' True only when the user may view costs and also holds the non-delete edit right checked
        ' by IsItemChildMutationAllowed; failing either denies the repair.
        Return SilaInventoryReportQueryPolicy.CanViewCosts() AndAlso IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, False)
    End Function

    Private Sub ProtectItemColumns(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged, GridView1.ColumnPositionChanged, Me.Shown
        ' Three events share this handler. The flag makes any of them raised by the changes below
        ' return at once instead of re-entering.
        If _protectingItemColumns Then Exit Sub
        _protectingItemColumns = True
        Try
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1)
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView2)
            ' These cost and last-sale-price editors are only ever hidden here, never shown again,
            ' so once hidden they stay hidden while the form is open.
            If Not SilaInventoryReportQueryPolicy.CanViewCosts() Then
                ItemCost.Visible = False
                LabelItemCost.Visible = False
                ItemLastSarShra.Visible = False
                LabelItemLastSarShra.Visible = False
            End If
        Finally
            ' Reset in Finally so a throw from ProtectAmountColumns cannot leave the guard set,
            ' which would make every later event skip the protection.
            _protectingItemColumns = False
        End Try
    End Sub

    ' This factory creates a small parameterized closure so the save path can refresh the
    ' sale price and optionally cascade a base-price change to derived unit rows.
    Private Function ItemUpdateSaveHook(oldSalePrice As Decimal,
                                        updateExtraUnits As Boolean) As Action(Of SqlConnection, SqlTransaction, Long)
        ' The store hook, the unit name and the price are read when the hook is built, not when
        ' the save runs. The store hook runs first inside the callback.
        Dim storeHook As Action(Of SqlConnection, SqlTransaction, Long) = StoreSaveHook()
        Dim unitName As String = DefultUnitName.Text.Trim()
        Dim salePrice As Decimal = CDec(OBJ.ToDec(ItemSar.Text, Nothing))
        ' This local durable callback captures the edited values and shares the active item
        ' transaction instead of reading from mutable form state outside the save unit of work.
        Return Sub(liveConnection, transaction, savedItemID)
                   ' When StoreSaveHook returned Nothing the null-conditional call skips it and
                   ' the price steps still run.
                   storeHook?.Invoke(liveConnection, transaction, savedItemID)
                   ' The update changes no value but is still a write in the shared transaction,
                   ' so the item row is written in it before the prices are recomputed.
                   CT("UPDATE dbo.TblItem SET ItemID=ItemID WHERE ItemID=@itm", liveConnection, transaction, New SqlParameter("@itm", SqlDbType.BigInt) With {.Value = savedItemID})
                   ' The base price that RefreshSalePrice returns is the value cascaded below.
                   ' Both steps use the caller's connection and transaction, so they belong to the
                   ' same unit of work as the item save.
                   Dim newBasePrice As Decimal = FrmItemMasterUiLogic.RefreshSalePrice(liveConnection, transaction, savedItemID)
                   ' Derived unit rows change only when the caller asked for it. They use the
                   ' default unit name captured when the hook was built.
                   If updateExtraUnits Then
                       FrmItemMasterUiLogic.CascadeBasePriceToUnits(liveConnection, transaction, savedItemID, unitName, newBasePrice)
                   End If
               End Sub
    End Function

    ''' <summary>
    ''' True when another unit row of the same item already has the trimmed unit name. The row whose
    ''' ID is passed is excluded, so an edited unit is not matched against itself.
    ''' </summary>
    Private Function HasDuplicateUnitName(excludedUnitID As Long) As Boolean
        Dim query As String = "SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=@item AND UnitName=@name AND UnitID<>@excluded"
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@item", SqlDbType.BigInt) With {.Value = CLng(OBJ.ToDec(ItemID.Text, Nothing))},
            New SqlParameter("@name", SqlDbType.NVarChar, -1) With {.Value = UnitName.Text.Trim()},
            New SqlParameter("@excluded", SqlDbType.BigInt) With {.Value = excludedUnitID}
        }
        Return VelratoReadOnlyDataLoader.ExecuteDataTable(query, parameters, 30).Rows.Count > 0
    End Function

    ''' <summary>
    ''' A negative user number is always refused. When the rights row, its table, the column or its
    ''' value is missing, only user 0 passes. Otherwise the column decides for every user, user 0
    ''' included, so a stored 0 refuses user 0 as well.
    ''' </summary>
    Friend Shared Function IsItemChildMutationAllowed(userNumber As Long,
                                                      security As DataRow,
                                                      deleting As Boolean) As Boolean
        If userNumber < 0 Then Return False

        ' Deleting checks ChDeleteHaraka; every other change checks ChEditHaraka.
        Dim permissionColumn As String = If(deleting, "ChDeleteHaraka", "ChEditHaraka")
        If security Is Nothing OrElse security.Table Is Nothing OrElse
           Not security.Table.Columns.Contains(permissionColumn) OrElse security.IsNull(permissionColumn) Then
            ' For example, user 0 with no rights row is allowed, while user 3 with no rights row
            ' is refused.
            Return userNumber = 0
        End If

        Dim permission As Decimal
        ' A bit column reads as a Boolean. Any other non-zero value that parses grants the right,
        ' negative values included; text that does not parse denies it.
        If TypeOf security(permissionColumn) Is Boolean Then Return CBool(security(permissionColumn))
        ' Convert.ToString followed by Decimal.TryParse parses with the current culture. For
        ' example, "1" grants, "0" denies and "abc" denies.
        Return Decimal.TryParse(
            Convert.ToString(security(permissionColumn)),
            permission) AndAlso permission <> 0D
    End Function

    Private Function AllowItemChildMutation(deleting As Boolean) As Boolean
        ' The branch-database check runs before the permission check. A refused seeded card
        ' returns False without the permission message below.
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseSeededCard(Me, SilaBranchCard.Item, CLng(OBJ.ToDec(ItemID.Text, Nothing))) Then
            Return False
        End If
        If IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
                                      UserDr, deleting) Then
            Return True
        End If
        ' The message names the right that failed: delete for deletions, item-data edit otherwise.
        DevExpress.XtraEditors.XtraMessageBox.Show("ليس لديك صلاحية " & If(deleting, "الحذف.", "تعديل بيانات الصنف."),
                                                   "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    Private Sub EnsureItemPickerEditors()
        ' Each of the three name editors gets a search action and a clear action. Every action
        ' first checks its own search button's Enabled, so an editor whose picker is disabled
        ' ignores both.
        VelratoItemPickerEditorSupport.Attach(
            ItemNameGift,
            Sub()
                If BtnSearchItemGift.Enabled Then BtnSearchItemGift_Click(BtnSearchItemGift, EventArgs.Empty)
            End Sub,
            AddressOf ClearGiftItemPicker)

        VelratoItemPickerEditorSupport.Attach(
            ItemName_Damag,
            Sub()
                ' The damage and original pickers pick through SelectMergeItem and clear only
                ' their ID and name editors. The gift picker uses its own search click and clear
                ' routine.
                If BtnSearchItem_Dameg.Enabled Then SelectMergeItem(ItemID_Dameg, ItemName_Damag)
            End Sub,
            Sub()
                If BtnSearchItem_Dameg.Enabled Then
                    ItemID_Dameg.EditValue = Nothing
                    ItemName_Damag.EditValue = Nothing
                End If
            End Sub)

        VelratoItemPickerEditorSupport.Attach(
            ItemName_Ori,
            Sub()
                If BtnSearchItem_Ori.Enabled Then SelectMergeItem(ItemID_Ori, ItemName_Ori)
            End Sub,
            Sub()
                If BtnSearchItem_Ori.Enabled Then
                    ItemID_Ori.EditValue = Nothing
                    ItemName_Ori.EditValue = Nothing
                End If
            End Sub)
    End Sub

    Private Sub ClearGiftItemPicker()
        ' Nothing is cleared while the gift search button is disabled, which matches the guard on
        ' the gift search action.
        If Not BtnSearchItemGift.Enabled Then Return
        IDNumberGift.EditValue = Nothing
        ItemIDGift.EditValue = Nothing
        ItemNameGift.EditValue = Nothing
        ItemKmiaGift.EditValue = Nothing
        ' The quantity goes back to the value kept in Tag. For example, a Tag of 5 shows "5", and
        ' a Tag that converts to 0 leaves the editor empty.
        ItemKmiaToGift.Text = If(OBJ.ToDec(ItemKmiaToGift.Tag, Nothing) = 0, "", Convert.ToString(ItemKmiaToGift.Tag))
        ' Focus returns to the gift name editor so the user can pick again at once.
        ItemNameGift.Select()
    End Sub

    Public Property SelectedItemID() As Long

#Region " Item Master Shared State "

    ''' <summary>
    ''' Holds how the master-management shortcut was entered: the origin, the requested section, the
    ''' page to return to and the editor that started it. BeginMasterCreation fills it.
    ''' </summary>
    Private Class ItemMasterEntryContext
        Public Property Origin As FrmItemMasterEntryOrigin
        Public Property RequestedSection As UcItemMasterSection
        Public Property ReturnPage As DevExpress.XtraTab.XtraTabPage
        Public Property SourceEditor As DevExpress.XtraEditors.BaseEdit
    End Class

    ' The filter-classification combo is rebuilt whenever its filter group selection changes
    ' so the list stays in sync with the active group.  Two bookkeeping values survive
    ' across rebuilds to avoid redundant loads:
    '
    '   _itemFilterClassificationsSkipArmed   True right after the classification list was
    '       loaded; the next rebuild for the same group reuses the loaded list and clears
    '       the flag, so the rebuild after that loads again.
    '
    '   _itemFilterClassificationsLastGroupID   The filter-group ID that was in effect when
    '       the classification list was last loaded.  Used as the key that decides whether
    '       the skip-armed guard applies to the incoming group value.
    '
    Private ReadOnly Property ItemMasterConnectionString As String
        Get
            ' An empty string means no usable connection. RefreshItemMasterLookups turns that into
            ' an InvalidOperationException.
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return ""
            Return If(OBJ.SQLconn.ConnectionString, "").Trim()
        End Get
    End Property

    Private Sub RefreshItemMasterLookups()
        Dim connectionString As String = ItemMasterConnectionString
        If connectionString = "" Then
            Throw New InvalidOperationException("اتصال قاعدة البيانات غير متاح.")
        End If
        ' The three lists are replaced in turn. If one load throws, the lists before it are
        ' already new and the combos are not rebuilt.
        _itemMasterCategories = VelratoItemMasterDataService.LoadCategories(connectionString, True)
        _itemMasterSeries = VelratoItemMasterDataService.LoadCodeSeries(connectionString, True)
        _itemFilterGroups = SilaItemFilterDimensionService.LoadGroups(connectionString, True)
        ' The previous flag value is restored rather than set to False, so a caller that had
        ' already raised the flag keeps it raised after this returns.
        Dim wasRefreshing As Boolean = _refreshingItemFilterEditors
        Try
            _refreshingItemFilterEditors = True
            RefreshFilterGroupItems()
            ' Disarming the skip forces the classifications to reload from the new data even when
            ' the selected group has not changed.
            _itemFilterClassificationsSkipArmed = False
            RefreshFilterClassificationItems(NullableMasterID(ItemFilterGroupID))
        Finally
            _refreshingItemFilterEditors = wasRefreshing
        End Try
    End Sub

    ''' <summary>
    ''' The combo lists active groups, plus the item's original group even when that group is
    ''' inactive, so an existing item can still show it.
    ''' </summary>
    Private Sub RefreshFilterGroupItems()
        Dim selectedName As String = ItemFilterGroupName.Text
        ItemFilterGroupName.Properties.Items.Clear()
        For Each itemGroup As VelratoItemFilterGroupLookup In _itemFilterGroups
            If itemGroup.IsActive OrElse
               (_originalItemFilterGroupID.HasValue AndAlso itemGroup.FilterGroupID = _originalItemFilterGroupID.Value) Then
                ItemFilterGroupName.Properties.Items.Add(itemGroup.GroupName)
            End If
        Next
        ' The text captured before Items.Clear is put back, so a rebuild never changes what the
        ' user sees selected.
        ItemFilterGroupName.Text = selectedName
    End Sub

    Private Sub RefreshFilterClassificationItems(filterGroupID As Long?)
        Dim selectedName As String = ItemFilterClassificationName.Text
        ' NullableIDsEqual treats two Nothing values as equal, so a form with no group also reuses
        ' a just-loaded list. For example, a load for group 7 is reused by the next call for 7,
        ' but a call for 8 loads again.
        If _itemFilterClassificationsSkipArmed AndAlso NullableIDsEqual(_itemFilterClassificationsLastGroupID, filterGroupID) Then
            _itemFilterClassificationsSkipArmed = False
        Else
            _itemFilterClassifications = New List(Of VelratoItemFilterClassificationLookup)()
            _itemFilterClassifications = SilaItemFilterDimensionService.LoadClassifications(
                ItemMasterConnectionString, filterGroupID, True)
            _itemFilterClassificationsLastGroupID = filterGroupID
            _itemFilterClassificationsSkipArmed = True
        End If
        ItemFilterClassificationName.Properties.Items.Clear()
        ' The same active-or-original rule as for groups decides which classifications appear.
        For Each classification As VelratoItemFilterClassificationLookup In _itemFilterClassifications
            If classification.IsActive OrElse
               (_originalItemFilterClassificationID.HasValue AndAlso
                classification.FilterClassificationID = _originalItemFilterClassificationID.Value) Then
                ItemFilterClassificationName.Properties.Items.Add(classification.ClassificationName)
            End If
        Next
        ItemFilterClassificationName.Text = selectedName
    End Sub

    Private Sub ApplyNewItemMasterDefaults()
        ' Lookups are reloaded first so the default series comes from current data.
        RefreshItemMasterLookups()
        Dim defaultSeriesID As Long = 0
        ' Among series that are both default and active, the lowest SeriesID wins. For example,
        ' active defaults 12 and 5 and an inactive default 3 give 5.
        For Each series As VelratoItemCodeSeriesLookup In _itemMasterSeries
            If series.IsDefault AndAlso series.IsActive AndAlso
               (defaultSeriesID = 0 OrElse series.SeriesID < defaultSeriesID) Then defaultSeriesID = series.SeriesID
        Next
        ' The UI never fabricates a root series.  When the data source has not migrated a
        ' canonical active default, new-item creation must remain unavailable.
        If defaultSeriesID = 0 Then Throw New InvalidOperationException("ITEM_MASTER_DEFAULT_SERIES_MISSING_OR_INACTIVE")
        ' The new-item state supplies the category, the series and the starting code. The filter
        ' fields and original IDs are then cleared so an inactive group or classification from the
        ' previous item is no longer kept in the lists.
        Dim state As FrmItemMasterSelectionState = FrmItemMasterUiLogic.CreateNewItemState(defaultSeriesID)
        ItemCategoryID.Text = If(state.ItemCategoryID.HasValue, state.ItemCategoryID.Value.ToString(), "")
        ItemCodeSeriesID.Text = state.ItemCodeSeriesID.ToString()
        ItemCode.Text = state.ItemCode
        ItemFilterGroupID.Text = ""
        ItemFilterGroupName.Text = ""
        ItemFilterClassificationID.Text = ""
        ItemFilterClassificationName.Text = ""
        _originalItemFilterGroupID = Nothing
        _originalItemFilterClassificationID = Nothing
        RefreshCurrentItemMasterNames()
    End Sub

    ''' <summary>
    ''' Turns the stored IDs into names: the category path first, then the code series, then the
    ''' filter group. The classification comes last because its list depends on the group.
    ''' </summary>
    Private Sub RefreshCurrentItemMasterNames()
        ItemCategoryName.Text = ""
        For Each category As VelratoItemCategoryLookup In _itemMasterCategories
            If category.CategoryID = CLng(OBJ.ToDec(ItemCategoryID.Text, Nothing)) Then
                ItemCategoryName.Text = FrmItemMasterUiLogic.DisplayLookupName(category.DisplayPath, category.IsActive)
                Exit For
            End If
        Next
        RefreshEffectiveCodeSeries()
        Try
            _refreshingItemFilterEditors = True
            Dim groupID As Long? = NullableMasterID(ItemFilterGroupID)
            ItemFilterGroupName.Text = ""
            For Each filterGroup As VelratoItemFilterGroupLookup In _itemFilterGroups
                If groupID.HasValue AndAlso filterGroup.FilterGroupID = groupID.Value Then
                    ItemFilterGroupName.Text = filterGroup.GroupName
                    Exit For
                End If
            Next
            ' The classification list is rebuilt for the resolved group before the classification
            ' ID is searched, since a different group has a different list.
            RefreshFilterClassificationItems(groupID)
            Dim classificationID As Long? = NullableMasterID(ItemFilterClassificationID)
            ItemFilterClassificationName.Text = ""
            For Each classification As VelratoItemFilterClassificationLookup In _itemFilterClassifications
                If classificationID.HasValue AndAlso classification.FilterClassificationID = classificationID.Value Then
                    ItemFilterClassificationName.Text = classification.ClassificationName
                    ' Exit Sub inside the Try still runs the Finally, so the flag is cleared on
                    ' this path too.
                    Exit Sub
                End If
            Next
        Finally
            ' Unlike RefreshItemMasterLookups, this always resets the flag to False rather than
            ' restoring the value it had on entry.
            _refreshingItemFilterEditors = False
        End Try
    End Sub

    Private Function NullableMasterID(editor As DevExpress.XtraEditors.TextEdit) As Long?
        ' Zero or negative IDs become Nothing. For example, "0" gives Nothing and "15" gives 15.
        Dim id As Long = CLng(OBJ.ToDec(editor.Text, Nothing))
        If id <= 0 Then Return Nothing
        Return id
    End Function

    Private Shared Function NullableIDsEqual(leftID As Long?, rightID As Long?) As Boolean
        ' One side set and the other Nothing is unequal. For example, (Nothing, 4) gives False,
        ' (Nothing, Nothing) gives True and (4, 4) gives True.
        If leftID.HasValue <> rightID.HasValue Then Return False
        Return Not leftID.HasValue OrElse leftID.Value = rightID.Value
    End Function

    Private Sub RefreshEffectiveCodeSeries()
        ' The series comes from the selected category through ResolveEffectiveSeries. When none
        ' resolves, the series ID and name are cleared.
        Dim series As VelratoItemCodeSeriesLookup =
            FrmItemMasterUiLogic.ResolveEffectiveSeries(_itemMasterCategories, _itemMasterSeries,
                                                       NullableMasterID(ItemCategoryID))
        ItemCodeSeriesID.Text = If(series Is Nothing, "", series.SeriesID.ToString())
        ItemCodeSeriesName.Text = If(series Is Nothing, "", series.SeriesName)
        ' The automatic-code prompt appears only while creating, meaning the item ID is 0, and
        ' only when a series resolved. Otherwise the prompt is empty.
        Dim creating As Boolean = OBJ.ToDec(ItemID.Text, Nothing) = 0
        ItemCode.Properties.NullValuePrompt = If(creating AndAlso series IsNot Nothing,
                                                 "تلقائي: " & FrmItemMasterUiLogic.SeriesPreviewText(series), "")
    End Sub

    Private Sub ItemCategoryID_EditValueChanged(sender As Object, e As EventArgs) Handles ItemCategoryID.EditValueChanged
        RefreshEffectiveCodeSeries()
    End Sub

    Private Function FindSelectedSeries() As VelratoItemCodeSeriesLookup
        ' Returns the first loaded series with the same ID as the series editor, or Nothing when
        ' none matches.
        Dim selectedSeriesID As Long = CLng(OBJ.ToDec(ItemCodeSeriesID.Text, Nothing))
        For Each series As VelratoItemCodeSeriesLookup In _itemMasterSeries
            If series.SeriesID = selectedSeriesID Then Return series
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Columns i, no, name and Col5 form the shape the search form's DT is given. i is always 0,
    ''' and only active entries are added. An unknown kind gives a table with the columns but no
    ''' rows.
    ''' </summary>
    Private Function BuildMasterSearchTable(kind As String) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("i", GetType(Integer))
        table.Columns.Add("no", GetType(Long))
        table.Columns.Add("name", GetType(String))
        table.Columns.Add("Col5", GetType(String))
        Select Case kind
            Case "Category"
                For Each category As VelratoItemCategoryLookup In _itemMasterCategories
                    If category.IsActive Then table.Rows.Add(0, category.CategoryID, category.DisplayPath, category.CategoryCode)
                Next
            Case "Series"
                For Each series As VelratoItemCodeSeriesLookup In _itemMasterSeries
                    If series.IsActive Then table.Rows.Add(0, series.SeriesID, series.SeriesName, series.SeriesCode)
                Next
        End Select
        Return table
    End Function

    Private Function ShowMasterSearch(kind As String, caption As String) As FrmSearch
        ' Lookups are reloaded before every search. The form is returned after the dialog closes
        ' so the caller can read what was chosen.
        RefreshItemMasterLookups()
        Dim search As New FrmSearch()
        search.DT = BuildMasterSearchTable(kind)
        search.GridView1.Columns.ColumnByName("colName").Caption = caption
        search.ShowDialog(Me)
        Return search
    End Function

    ' A picker may create a dependency only for a zero-id item.
    Private Sub BeginMasterCreation(section As UcItemMasterSection,
                                    parentCategoryID As Long?,
                                    origin As FrmItemMasterEntryOrigin,
                                    sourceEditor As DevExpress.XtraEditors.BaseEdit)
        ' Creating means the item ID is 0. CanBeginManagementShortcut decides from that and the
        ' origin whether the shortcut may open.
        Dim creating As Boolean = OBJ.ToDec(ItemID.Text, Nothing) = 0
        If Not FrmItemMasterUiLogic.CanBeginManagementShortcut(origin, creating) Then Exit Sub
        ' The page to return to is the current page, unless the master page is already open. In
        ' that case it is the last item page, or the main page when none was recorded.
        Dim returnPage As DevExpress.XtraTab.XtraTabPage = If(XtraTabControlItem.SelectedTabPage IsNot XtraTabPageItemMaster,
                                                               XtraTabControlItem.SelectedTabPage,
                                                               If(_lastItemPage, XtraTabPageMain))
        _itemMasterContext = New ItemMasterEntryContext() With {
            .Origin = origin,
            .RequestedSection = section,
            .ReturnPage = If(returnPage, XtraTabPageMain),
            .SourceEditor = sourceEditor
        }
        ' The management control gets its connection, user and options before the tab switch and
        ' BeginCreate, so it starts with them in place.
        UcItemMasterManagement1.ConnectionString = ItemMasterConnectionString
        UcItemMasterManagement1.SaveUser = CLng(OBJ.ToDec(User, Nothing))
        ApplyItemMasterHostOptions()
        XtraTabControlItem.SelectedTabPage = XtraTabPageItemMaster
        UcItemMasterManagement1.BeginCreate(section, parentCategoryID, origin)
    End Sub

    Private Sub ApplyItemMasterHostOptions()
        Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' Store edit and delete rights reuse the same rules as item child rows, with the delete
        ' flag set only for deletions.
        UcItemMasterManagement1.CanEditStores = IsItemChildMutationAllowed(userNumber, UserDr, False)
        UcItemMasterManagement1.CanDeleteStores = IsItemChildMutationAllowed(userNumber, UserDr, True)
        ' Each option is on only when its program flag equals exactly 1. For example, TreeJardType
        ' 2 leaves the store account not required.
        UcItemMasterManagement1.StoreAccountRequired = ReadProgFlag("TreeJardType") = 1D
        UcItemMasterManagement1.StoreAccountGroupByType = ReadProgFlag("TreeType") = 1D
        Dim parentTreeID As Long = 0
        Try
            ' A missing column, a null value or a conversion failure leaves the parent tree ID at
            ' 0.
            If TreeDr IsNot Nothing AndAlso TreeDr.Table IsNot Nothing AndAlso
               TreeDr.Table.Columns.Contains("TreeID_Makhzon") AndAlso Not TreeDr.IsNull("TreeID_Makhzon") Then
                parentTreeID = CLng(OBJ.ToDec(TreeDr("TreeID_Makhzon"), Nothing))
            End If
        Catch
            parentTreeID = 0
        End Try
        UcItemMasterManagement1.StoreAccountParentTreeID = parentTreeID
        ApplyMarbleWastePercentField()
    End Sub

    ''' <summary>
    ''' Returns 0 when the settings row or column is missing, the value is null or the conversion
    ''' throws, so every flag read through it then counts as off.
    ''' </summary>
    Private Shared Function ReadProgFlag(columnName As String) As Decimal
        Try
            If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing OrElse
               Not ProgDr.Table.Columns.Contains(columnName) OrElse ProgDr.IsNull(columnName) Then
                Return 0D
            End If
            Return CDec(OBJ.ToDec(ProgDr(columnName), Nothing))
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' These IDs are what the combo rebuilds use to keep an inactive original selection listed.
    ''' </summary>
    Private Sub RememberOriginalItemMasterSelection()
        _originalItemCategoryID = NullableMasterID(ItemCategoryID)
        _originalItemFilterGroupID = NullableMasterID(ItemFilterGroupID)
        _originalItemFilterClassificationID = NullableMasterID(ItemFilterClassificationID)
    End Sub

    Private Function FindFilterGroupByName(name As String) As VelratoItemFilterGroupLookup
        For Each filterGroup In _itemFilterGroups
            ' The comparison is trimmed and case-insensitive under the current culture, and a
            ' Nothing name is compared as empty. When two groups share a name, the first in list
            ' order is returned.
            If filterGroup.GroupName.Trim().Equals(If(name, "").Trim(),
                                                   StringComparison.CurrentCultureIgnoreCase) Then
                Return filterGroup
            End If
        Next
        Return Nothing
    End Function

#End Region

End Class
