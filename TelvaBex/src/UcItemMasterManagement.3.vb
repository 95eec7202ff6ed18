' A user control for maintaining item categories, code series and stores through
' VelratoItemMasterDataService. Callers set ConnectionString and the store permission and account
' properties, then call SelectSection or BeginCreate. Both switch tabs and reload through
' RefreshData, which fetches all three lists, rebinds the tree and grids, and re-focuses the
' records whose IDs were in the editor boxes. The _isBinding flag stays True for the whole reload
' and is reset in Finally, even when loading fails. On Load, restaurant printer mode is settled
' first, then data loads without restoring any selection.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex.ZaldaTor.VelratoSQL.EvnolorDbQueryManager

Partial Public Class UcItemMasterManagement
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public Property ConnectionString As String
    Public Property SaveUser As Long
    Public Property CanEditStores As Boolean
    Public Property CanDeleteStores As Boolean
    Public Property StoreAccountRequired As Boolean
    Public Property StoreAccountParentTreeID As Long
    Public Property StoreAccountGroupByType As Boolean

    Public ReadOnly Property CurrentEntryOrigin As FrmItemMasterEntryOrigin
        Get
            Return _currentEntryOrigin
        End Get
    End Property

    ''' <summary>
    ''' Category and CodeSeries both open the categories tab. Unknown values throw before any reload
    ''' happens.
    ''' </summary>
    Public Sub SelectSection(section As UcItemMasterSection)
        Select Case section
            Case UcItemMasterSection.Category
                XtraTabControlMasters.SelectedTabPage = XtraTabPageCategories
            Case UcItemMasterSection.CodeSeries
                XtraTabControlMasters.SelectedTabPage = XtraTabPageCategories
            Case UcItemMasterSection.Store
                XtraTabControlMasters.SelectedTabPage = XtraTabPageStores
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(section))
        End Select

        If Not String.IsNullOrWhiteSpace(ConnectionString) Then RefreshData()
    End Sub

    ''' <summary>
    ''' The origin is stored for CurrentEntryOrigin, and the data is reloaded before the new entry
    ''' starts. Any section other than Store or CodeSeries begins a category under parentCategoryID.
    ''' </summary>
    Public Sub BeginCreate(section As UcItemMasterSection, parentCategoryID As Long?, origin As FrmItemMasterEntryOrigin)
        _currentEntryOrigin = origin
        SelectSection(section)

        Select Case section
            Case UcItemMasterSection.Store
                BeginNewStore()
            Case UcItemMasterSection.CodeSeries
                BeginNewSeries()
            Case Else
                BeginNewCategory(parentCategoryID)
        End Select
    End Sub

    Public Sub RefreshData(Optional preserveSelection As Boolean = True)
        If String.IsNullOrWhiteSpace(ConnectionString) Then Return

        ' The IDs are read from the editor text boxes before the lists are replaced. With
        ' preserveSelection False each ID is 0, so no record is re-focused.
        Dim selectedCategoryID As Long = If(preserveSelection, ReadLong(TxtCategoryID.Text), 0)
        Dim selectedSeriesID As Long = If(preserveSelection, ReadLong(TxtSeriesID.Text), 0)
        Dim selectedStoreID As Long = If(preserveSelection, ReadLong(TxtStoreID.Text), 0)

        Try
            _isBinding = True
            _categories = VelratoItemMasterDataService.LoadCategories(ConnectionString, True)
            _series = VelratoItemMasterDataService.LoadCodeSeries(ConnectionString, True)
            _stores = VelratoItemMasterDataService.LoadStores(ConnectionString)

            ' Each control is cleared before the new list is attached, so it rebinds to the
            ' freshly loaded data.
            TreeListCategories.DataSource = Nothing
            TreeListCategories.DataSource = _categories

            GridControlSeries.DataSource = Nothing
            GridControlSeries.DataSource = _series

            GridControlStores.DataSource = Nothing
            GridControlStores.DataSource = _stores

            TreeListCategories.CollapseAll()
            RestoreCategoryFocus(selectedCategoryID)
            ' When no category ID was carried over, focus falls to the first root node in the
            ' collapsed tree.
            If selectedCategoryID <= 0 AndAlso TreeListCategories.Nodes.Count > 0 Then
                TreeListCategories.FocusedNode = TreeListCategories.Nodes(0)
                TreeListCategories.MakeNodeVisible(TreeListCategories.Nodes(0))
            End If
            RestoreGridFocus(GridViewSeries, "SeriesID", selectedSeriesID)
            RestoreGridFocus(GridViewStores, "StoreID", selectedStoreID)
            ApplyStoreAccountMode()
            ApplyStoreBranchMode()
        Catch ex As Exception
            ' The fields are assigned one by one, so a failure part way through can leave some
            ' lists already replaced.
            ShowException("تعذر تحميل تعريفات الأصناف.", ex)
        Finally
            _isBinding = False
        End Try
    End Sub

    Private Sub UcItemMasterManagement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Printer mode is decided before the first data load.
        EnsureRestaurantPrinterMode()
        If Not String.IsNullOrWhiteSpace(ConnectionString) Then
            RefreshData(False)
        End If
    End Sub

    Private Sub EnsureRestaurantPrinterMode()
        ' This guard makes the module check and the printer combo filling run only once per
        ' instance.
        If _restaurantModeApplied Then Return
        _restaurantModeApplied = True

        Try
            _restaurantMode = VelratoModuleAccessService.ScopeAvailable("Restaurant")
        Catch
            _restaurantMode = False
        End Try

        GroupControlCategoryPrinters.Visible = _restaurantMode
        TreeCategoryPrinters.Visible = _restaurantMode
        ' An index of -1 hides the printers column, while 2 shows it as the third visible column.
        TreeCategoryPrinters.VisibleIndex = If(_restaurantMode, 2, -1)

        If _restaurantMode Then
            FillPrinterCombo(CboCategoryTalabyaPrinter)
            FillPrinterCombo(CboCategoryBarPrinter)
        End If
    End Sub

End Class
