Partial Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm


    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.colItemType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.DefultUnitID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCost = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelItemCost = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAlwasf = New DevExpress.XtraEditors.MemoEdit()
        Me.TxtItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageUnity = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageBarcode = New DevExpress.XtraTab.XtraTabPage()
        Me.UnitDefult = New DevExpress.XtraEditors.LabelControl()
        Me.BtnShorCut = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefreshItemCost = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefreshItemMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemFilterClassificationName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.XtraTabPageSetting = New DevExpress.XtraTab.XtraTabPage()
        Me.ChangeNisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl100 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemHasSlahia = New DevExpress.XtraEditors.ToggleSwitch()
        Me.GroupUnity = New DevExpress.XtraEditors.GroupControl()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.UnitSar = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl35 = New DevExpress.XtraEditors.LabelControl()
        Me.UnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnDeleteUnity = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveUnity = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupBarcode = New DevExpress.XtraEditors.GroupControl()
        Me.BtnDeleteBarcode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveBarcode = New DevExpress.XtraEditors.SimpleButton()
        Me.BarcodeUnitID = New DevExpress.XtraEditors.TextEdit()
        Me.BarcodeID = New DevExpress.XtraEditors.TextEdit()
        Me.GridControl3 = New DevExpress.XtraGrid.GridControl()
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colBarcodeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBarcodeUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBarcodeUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrintBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LabelControl32 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl36 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSlabEditor = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMarbleCatalog = New DevExpress.XtraEditors.SimpleButton()
        Me.BarcodeUnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupItem = New DevExpress.XtraEditors.GroupControl()
        Me.BtnRefreshSlahiaMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageSlahiaDate = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControl4 = New DevExpress.XtraGrid.GridControl()
        Me.GridView4 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageStore = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupStore = New DevExpress.XtraEditors.GroupControl()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.StoreName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnDeleteStore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveStore = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl5 = New DevExpress.XtraGrid.GridControl()
        Me.GridView5 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnStoreNew = New DevExpress.XtraEditors.SimpleButton()
        Me.colSlahiaStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageMoreInfo_Gartefen = New DevExpress.XtraTab.XtraTabPage()
        Me.ItemAlmaqas = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGlassColor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGlassType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCarModel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCarName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.CarCountry = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.CarColor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl28 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl29 = New DevExpress.XtraEditors.LabelControl()
        Me.CarStore = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupControl6 = New DevExpress.XtraEditors.GroupControl()
        Me.CarStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CarSaleName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CarSale = New DevExpress.XtraEditors.CheckEdit()
        Me.CarHajezName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CarHajez = New DevExpress.XtraEditors.CheckEdit()
        Me.CarYearMade = New DevExpress.XtraEditors.DateEdit()
        Me.CarMeter = New DevExpress.XtraEditors.TextEdit()
        Me.CarStoreDate = New DevExpress.XtraEditors.DateEdit()
        Me.CarSaleDate = New DevExpress.XtraEditors.DateEdit()
        Me.CarHajezDate = New DevExpress.XtraEditors.DateEdit()
        Me.BtnCompanyMessage = New DevExpress.XtraEditors.SimpleButton()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarCountry = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarMeter = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarYearMade = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarMoreInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarStoreInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarHajezInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarSaleInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarHajez = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarSale = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnItemMasrof = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl30 = New DevExpress.XtraEditors.LabelControl()
        Me.CarMasrofNote = New DevExpress.XtraEditors.TextEdit()
        Me.DefultUnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CompanyMessage = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl31 = New DevExpress.XtraEditors.LabelControl()
        Me.CarEngine = New DevExpress.XtraEditors.TextEdit()
        Me.colCarEngine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ItemHasSerialNumber = New DevExpress.XtraEditors.ToggleSwitch()
        Me.XtraTabPageSerialNumber = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControl6 = New DevExpress.XtraGrid.GridControl()
        Me.GridView6 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSerialID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGridIndex_2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSerialNumberMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnPrintSerialNumber = New DevExpress.XtraEditors.SimpleButton()
        Me.StoreTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.StoreTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl34 = New DevExpress.XtraEditors.LabelControl()
        Me.colStoreTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrintSerilaNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnImageEdit_2 = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.BtnSetItemSar = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelItemMelsavelLow = New DevExpress.XtraEditors.LabelControl()
        Me.ItemMelsavelLow = New DevExpress.XtraEditors.TextEdit()
        Me.colItemMelsavelLow = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageMoreInfo = New DevExpress.XtraTab.XtraTabPage()
        Me.ItemStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl38 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSecondName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemModel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl42 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemPartNumber = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl43 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemNote = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl40 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl39 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemMadeYear = New DevExpress.XtraEditors.DateEdit()
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabControlItem = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageMain = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageSolteNixMontajInfo = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageItemMaster = New DevExpress.XtraTab.XtraTabPage()
        Me.UcItemMasterManagement1 = New UcItemMasterManagement()
        Me.ItemTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl41 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl9 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl8 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl7 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl44 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemKham3 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemKham2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemID_2 = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName_2 = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemTadlee = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl46 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSenf = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl47 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupCysarex = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl11 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemAlertefa = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl12 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemAlard = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl13 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemAltol = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl48 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl10 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl15 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemSharehaAlard = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl16 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemSharehaAltol = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl49 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemForma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl54 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl55 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAdadInForma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl56 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemMasaha = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl57 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControlMontagPrint = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl32 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl33 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl34 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl35 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl66 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl37 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl38 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl36 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl67 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemClolorCount = New DevExpress.XtraEditors.SpinEdit()
        Me.ItemKlasheh = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl68 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemTransfer = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl70 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemTaglef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl69 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl14 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemKham2Wazn = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridView7 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumberGift = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNameGift = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKmiaGift = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl17 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemKmiaToGift = New DevExpress.XtraEditors.TextEdit()
        Me.BtnGiftNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteGift = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemKmiaGift = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchItemGift = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemIDGift = New DevExpress.XtraEditors.TextEdit()
        Me.ItemNameGift = New DevExpress.XtraEditors.ButtonEdit()
        Me.IDNumberGift = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSaveGift = New DevExpress.XtraEditors.SimpleButton()
        Me.colItemIDGift = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageItemNisba = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlItemNisba = New DevExpress.XtraGrid.GridControl()
        Me.GridViewItemNisba = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumberItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemIDItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNisbaQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeIDItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNameItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemButtonEditItemNisbaTree = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colItemNisbaKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemImageComboBoxItemNisbaKind = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.colItemNisbaCutUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNisbaCutEdges = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemImageComboBoxItemNisbaCutUnit = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.RepositoryItemImageComboBoxItemNisbaCutEdges = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.BtnSarPayLessCost = New DevExpress.XtraEditors.SimpleButton()
        Me.ChReportWithBigUnity = New DevExpress.XtraEditors.CheckEdit()
        Me.HideItem = New DevExpress.XtraEditors.ToggleSwitch()
        Me.BtnCopyFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl33 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGearBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl51 = New DevExpress.XtraEditors.LabelControl()
        Me.SmartDeviceName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupSmartDevice = New DevExpress.XtraEditors.GroupControl()
        Me.BtnSmartDeviceON = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSmartDeviceOFF = New DevExpress.XtraEditors.SimpleButton()
        Me.SmartDeviceID = New DevExpress.XtraEditors.TextEdit()
        Me.XtraTabPageDamg = New DevExpress.XtraTab.XtraTabPage()
        Me.BtnNew_Dameg = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave_Dameg = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchItem_Ori = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchItem_Dameg = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemID_Ori = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName_Ori = New DevExpress.XtraEditors.ButtonEdit()
        Me.LabelControl52 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl53 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID_Dameg = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName_Damag = New DevExpress.XtraEditors.ButtonEdit()
        Me.LabelControl58 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl59 = New DevExpress.XtraEditors.LabelControl()
        Me.BarItemJard = New DevExpress.XtraBars.BarButtonItem()
        Me.GroupControlCysarex = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl20 = New DevExpress.XtraEditors.GroupControl()
        Me.Alertefa = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl21 = New DevExpress.XtraEditors.GroupControl()
        Me.Alard = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl22 = New DevExpress.XtraEditors.GroupControl()
        Me.Altol = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl60 = New DevExpress.XtraEditors.LabelControl()
        Me.Alhozma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl61 = New DevExpress.XtraEditors.LabelControl()
        Me.colAlhozma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlertefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnNew_Barcode = New DevExpress.XtraEditors.SimpleButton()
        Me.BarcodeSale = New DevExpress.XtraEditors.TextEdit()
        Me.LabelItemLastSarShra = New DevExpress.XtraEditors.LabelControl()
        Me.ItemLastSarShra = New DevExpress.XtraEditors.TextEdit()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.colItemLastSarShra = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.Aladad = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSaveAlbaadBarcode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClearAlhozmaNo = New DevExpress.XtraEditors.SimpleButton()
        Me.colBarcodeSaleStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePaneItem = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanelRight = New DevExpress.XtraEditors.SidePanel()
        Me.BtnPrintHozmaCode = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemStopHaraka = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ChangeType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelItemSarJJ = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSarJJ = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl62 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemFilterContextMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.MenuRenameItemFilter = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuToggleItemFilter = New DevExpress.XtraBars.BarButtonItem()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RecordStatus = New SilaSaveStatusBar()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemFilterGroupName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemCode = New DevExpress.XtraEditors.TextEdit()
        Me.ItemCategoryName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemCategoryID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemFilterGroupID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemFilterClassificationID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemCodeSeriesName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemCodeSeriesID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelItemCategory = New DevExpress.XtraEditors.LabelControl()
        Me.LabelItemCodeSeries = New DevExpress.XtraEditors.LabelControl()
        Me.LabelItemCode = New DevExpress.XtraEditors.LabelControl()
        Me.LabelItemSarJ = New DevExpress.XtraEditors.LabelControl()
        Me.ItemMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSarJ = New DevExpress.XtraEditors.TextEdit()
        Me.ItemSar = New DevExpress.XtraEditors.TextEdit()
        Me.LabelItemSar = New DevExpress.XtraEditors.LabelControl()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ItemAlraqmAltejary = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControlBarcode = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemFullName = New DevExpress.XtraEditors.LabelControl()
        Me.BtnGridEdit = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageMoreInfo_Resturant = New DevExpress.XtraTab.XtraTabPage()
        Me.ItemBarPrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemTalabyaPrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemStopPay = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ItemWarning = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelItemPrinterHint = New DevExpress.XtraEditors.LabelControl()
        Me.AddItemSarNisba = New DevExpress.XtraEditors.SimpleButton()
        Me.MinusItemSarNisba = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNisbaCalc = New DevExpress.XtraEditors.SimpleButton()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageImage = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageStoreOnline = New DevExpress.XtraTab.XtraTabPage()
        Me.BtnItemFolder = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteImage = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveImage = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl5 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemImage = New DevExpress.XtraEditors.PictureEdit()
        Me.colItemImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarMakhzonHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItemHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.BtnPrev = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageMoreInfo_Car = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.CarIDNo = New DevExpress.XtraEditors.TextEdit()
        Me.CarMoreInfo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCurrID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemCurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl18 = New DevExpress.XtraEditors.GroupControl()
        Me.ItemName = New DevExpress.XtraEditors.MemoEdit()
        Me.colItemSarJJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LabelCurrName = New DevExpress.XtraEditors.LabelControl()
        Me.BtnBarcodeCreator = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.ChSelectAllItem = New DevExpress.XtraEditors.CheckEdit()
        Me.GridControl7 = New DevExpress.XtraGrid.GridControl()
        Me.XtraTabPageGift = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelMarbleWastePercent = New DevExpress.XtraEditors.LabelControl()
        Me.MarbleWastePercent = New DevExpress.XtraEditors.SpinEdit()
        Me.SpinTaqreep = New DevExpress.XtraEditors.SpinEdit()
        Me.ItemKham1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemKham1Wazn = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemKham3Wazn = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MontajColor1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MontajColor2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MontajColor3 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MontajColor4 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MontajColor5 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.colItemTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham1Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham2Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKham3Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTadlee = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSenf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlertefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSharehaAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSharehaAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMasaha = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemForma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAdadInForma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemClolorCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKlasheh = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajColor5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTaglef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemTransfer = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemType, Me.colItemAlwasf, Me.colItemMelsavel, Me.colItemCost, Me.colItemSar, Me.colItemSarJ, Me.colCarIDNo, Me.colCarColor, Me.colCarCountry, Me.colCarMeter, Me.colCarYearMade, Me.colCarMoreInfo, Me.colCarStoreInfo, Me.colCarHajezInfo, Me.colCarSaleInfo, Me.colCarStore, Me.colCarHajez, Me.colCarSale, Me.colCarEngine, Me.colDefultUnitName, Me.colItemMelsavelLow, Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemNote, Me.colItemLastSarShra, Me.colItemID, Me.colItemCode, Me.colItemCategory, Me.colItemName, Me.colItemGroup, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colItemStoreName, Me.colItemAltasnef, Me.colItemImage, Me.colItemSarJJ, Me.colItemCurrName, Me.colItemTreeName, Me.colItemKham1, Me.colItemKham2, Me.colItemKham3, Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa, Me.colItemSharehaAltol, Me.colItemSharehaAlard, Me.colItemMasaha, Me.colItemForma, Me.colItemAdadInForma, Me.colItemClolorCount, Me.colItemKlasheh, Me.colMontajColor1, Me.colMontajColor2, Me.colMontajColor3, Me.colMontajColor4, Me.colMontajColor5, Me.colItemTaglef, Me.colItemTransfer, Me.colMontajNote})
        '
        'colItemType
        '
        Me.colItemType.Caption = "نوع الصنف"
        Me.colItemType.FieldName = "ItemType"
        Me.colItemType.Name = "colItemType"
        '
        'colItemAlwasf
        '
        Me.colItemAlwasf.Caption = "الوصف"
        Me.colItemAlwasf.FieldName = "ItemAlwasf"
        Me.colItemAlwasf.Name = "colItemAlwasf"
        '
        'colItemMelsavel
        '
        Me.colItemMelsavel.Caption = "الرصيد"
        Me.colItemMelsavel.FieldName = "ItemMelsavel"
        Me.colItemMelsavel.Name = "colItemMelsavel"
        Me.colItemMelsavel.Visible = True
        Me.colItemMelsavel.VisibleIndex = 5
        '
        'colItemCost
        '
        Me.colItemCost.Caption = "سعر التكلفة"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.Name = "colItemCost"
        '
        'colItemSar
        '
        Me.colItemSar.Caption = "السعر الأول"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.Visible = True
        Me.colItemSar.VisibleIndex = 6
        '
        'colItemSarJ
        '
        Me.colItemSarJ.Caption = "السعر الثاني"
        Me.colItemSarJ.FieldName = "ItemSarJ"
        Me.colItemSarJ.Name = "colItemSarJ"
        '
        'colCarIDNo
        '
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.Name = "colCarIDNo"
        '
        'colCarColor
        '
        Me.colCarColor.Caption = "لون السيارة"
        Me.colCarColor.FieldName = "CarColor"
        Me.colCarColor.Name = "colCarColor"
        '
        'colCarCountry
        '
        Me.colCarCountry.Caption = "بلد الصنع"
        Me.colCarCountry.FieldName = "CarCountry"
        Me.colCarCountry.Name = "colCarCountry"
        '
        'colCarMeter
        '
        Me.colCarMeter.Caption = "قراءة العداد"
        Me.colCarMeter.FieldName = "CarMeter"
        Me.colCarMeter.Name = "colCarMeter"
        '
        'colCarYearMade
        '
        Me.colCarYearMade.Caption = "سنة الصنع"
        Me.colCarYearMade.FieldName = "CarYearMade"
        Me.colCarYearMade.Name = "colCarYearMade"
        '
        'colCarMoreInfo
        '
        Me.colCarMoreInfo.Caption = "بيانات إضافية"
        Me.colCarMoreInfo.FieldName = "CarMoreInfo"
        Me.colCarMoreInfo.Name = "colCarMoreInfo"
        '
        'colCarStoreInfo
        '
        Me.colCarStoreInfo.Caption = "بيانات عرض السيارة"
        Me.colCarStoreInfo.FieldName = "CarStoreInfo"
        Me.colCarStoreInfo.Name = "colCarStoreInfo"
        '
        'colCarHajezInfo
        '
        Me.colCarHajezInfo.Caption = "بيانات حجز السيارة"
        Me.colCarHajezInfo.FieldName = "CarHajezInfo"
        Me.colCarHajezInfo.Name = "colCarHajezInfo"
        '
        'colCarSaleInfo
        '
        Me.colCarSaleInfo.Caption = "بيانات بيع السيارة"
        Me.colCarSaleInfo.FieldName = "CarSaleInfo"
        Me.colCarSaleInfo.Name = "colCarSaleInfo"
        '
        'colCarStore
        '
        Me.colCarStore.FieldName = "CarStore"
        Me.colCarStore.Name = "colCarStore"
        '
        'colCarHajez
        '
        Me.colCarHajez.FieldName = "CarHajez"
        Me.colCarHajez.Name = "colCarHajez"
        '
        'colCarSale
        '
        Me.colCarSale.FieldName = "CarSale"
        Me.colCarSale.Name = "colCarSale"
        '
        'colCarEngine
        '
        Me.colCarEngine.Caption = "بيانات المحرك"
        Me.colCarEngine.FieldName = "CarEngine"
        Me.colCarEngine.Name = "colCarEngine"
        '
        'colDefultUnitName
        '
        Me.colDefultUnitName.Caption = "الوحدة"
        Me.colDefultUnitName.FieldName = "DefultUnitName"
        Me.colDefultUnitName.Name = "colDefultUnitName"
        '
        'colItemMelsavelLow
        '
        Me.colItemMelsavelLow.Caption = "حد الطلب"
        Me.colItemMelsavelLow.FieldName = "ItemMelsavelLow"
        Me.colItemMelsavelLow.Name = "colItemMelsavelLow"
        '
        'colItemPartNumber
        '
        Me.colItemPartNumber.Caption = "رقم القطعة"
        Me.colItemPartNumber.FieldName = "ItemPartNumber"
        Me.colItemPartNumber.Name = "colItemPartNumber"
        '
        'colItemModel
        '
        Me.colItemModel.Caption = "الموديل"
        Me.colItemModel.FieldName = "ItemModel"
        Me.colItemModel.Name = "colItemModel"
        '
        'colItemSecondName
        '
        Me.colItemSecondName.Caption = "الاسم التجاري"
        Me.colItemSecondName.FieldName = "ItemSecondName"
        Me.colItemSecondName.Name = "colItemSecondName"
        '
        'colItemMadeYear
        '
        Me.colItemMadeYear.Caption = "سنة الصنع"
        Me.colItemMadeYear.FieldName = "ItemMadeYear"
        Me.colItemMadeYear.Name = "colItemMadeYear"
        '
        'colItemNote
        '
        Me.colItemNote.Caption = "بيانات إضافية"
        Me.colItemNote.FieldName = "ItemNote"
        Me.colItemNote.Name = "colItemNote"
        '
        'colItemLastSarShra
        '
        Me.colItemLastSarShra.Caption = "أخر سعر شراء"
        Me.colItemLastSarShra.FieldName = "ItemLastSarShra"
        Me.colItemLastSarShra.Name = "colItemLastSarShra"
        '
        'colItemID
        '
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Name = "colItemID"
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 0
        '
        'colItemCode
        '
        Me.colItemCode.Caption = "كود الصنف"
        Me.colItemCode.FieldName = "ItemCode"
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.Visible = True
        Me.colItemCode.VisibleIndex = 1
        '
        'colItemCategory
        '
        Me.colItemCategory.Caption = "الفئة"
        Me.colItemCategory.FieldName = "ItemCategory"
        Me.colItemCategory.Name = "colItemCategory"
        Me.colItemCategory.Visible = True
        Me.colItemCategory.VisibleIndex = 3
        '
        'colItemName
        '
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 2
        '
        'colItemGroup
        '
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.Visible = True
        Me.colItemGroup.VisibleIndex = 4
        '
        'colItemAlraqmAltejary
        '
        Me.colItemAlraqmAltejary.Caption = "الرقم التجاري"
        Me.colItemAlraqmAltejary.FieldName = "ItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.Name = "colItemAlraqmAltejary"
        '
        'colItemCarName
        '
        Me.colItemCarName.Caption = "اسم السيارة"
        Me.colItemCarName.FieldName = "ItemCarName"
        Me.colItemCarName.Name = "colItemCarName"
        '
        'colItemCarModel
        '
        Me.colItemCarModel.Caption = "موديل السيارة"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.Name = "colItemCarModel"
        '
        'colItemGlassType
        '
        Me.colItemGlassType.Caption = "نوع الزجاج"
        Me.colItemGlassType.FieldName = "ItemGlassType"
        Me.colItemGlassType.Name = "colItemGlassType"
        '
        'colItemGlassColor
        '
        Me.colItemGlassColor.Caption = "لون الزجاج"
        Me.colItemGlassColor.FieldName = "ItemGlassColor"
        Me.colItemGlassColor.Name = "colItemGlassColor"
        '
        'colItemAlmaqas
        '
        Me.colItemAlmaqas.Caption = "المقاس"
        Me.colItemAlmaqas.FieldName = "ItemAlmaqas"
        Me.colItemAlmaqas.Name = "colItemAlmaqas"
        '
        'colItemStoreName
        '
        Me.colItemStoreName.Caption = "مكان التخزين"
        Me.colItemStoreName.FieldName = "ItemStoreName"
        Me.colItemStoreName.Name = "colItemStoreName"
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        '
        'colItemImage
        '
        Me.colItemImage.Caption = "صورة الصنف"
        Me.colItemImage.FieldName = "ItemImage"
        Me.colItemImage.Name = "colItemImage"
        '
        'colItemSarJJ
        '
        Me.colItemSarJJ.Caption = "السعر الثالث"
        Me.colItemSarJJ.FieldName = "ItemSarJJ"
        Me.colItemSarJJ.Name = "colItemSarJJ"
        '
        'colItemCurrName
        '
        Me.colItemCurrName.Caption = "عملة البيع"
        Me.colItemCurrName.FieldName = "ItemCurrName"
        Me.colItemCurrName.Name = "colItemCurrName"
        '
        'colItemTreeName
        '
        Me.colItemTreeName.Caption = "اسم الحساب"
        Me.colItemTreeName.FieldName = "ItemTreeName"
        Me.colItemTreeName.Name = "colItemTreeName"
        '
        'colItemKham1
        '
        Me.colItemKham1.Caption = "خام الطبقة الخارجية"
        Me.colItemKham1.FieldName = "ItemKham1"
        Me.colItemKham1.Name = "colItemKham1"
        '
        'colItemKham2
        '
        Me.colItemKham2.Caption = "خام الطبقة الداخلية"
        Me.colItemKham2.FieldName = "ItemKham2"
        Me.colItemKham2.Name = "colItemKham2"
        '
        'colItemKham3
        '
        Me.colItemKham3.Caption = "خام الزقزاق"
        Me.colItemKham3.FieldName = "ItemKham3"
        Me.colItemKham3.Name = "colItemKham3"
        '
        'colItemKham1Wazn
        '
        Me.colItemKham1Wazn.Caption = "وزن خام الطبقة الخارجية"
        Me.colItemKham1Wazn.FieldName = "ItemKham1Wazn"
        Me.colItemKham1Wazn.Name = "colItemKham1Wazn"
        '
        'colItemKham2Wazn
        '
        Me.colItemKham2Wazn.Caption = "وزن خام الطبقة الداخلية"
        Me.colItemKham2Wazn.FieldName = "ItemKham2Wazn"
        Me.colItemKham2Wazn.Name = "colItemKham2Wazn"
        '
        'colItemKham3Wazn
        '
        Me.colItemKham3Wazn.Caption = "وزن خام الزقزاق"
        Me.colItemKham3Wazn.FieldName = "ItemKham3Wazn"
        Me.colItemKham3Wazn.Name = "colItemKham3Wazn"
        '
        'colItemTadlee
        '
        Me.colItemTadlee.Caption = "التظليع"
        Me.colItemTadlee.FieldName = "ItemTadlee"
        Me.colItemTadlee.Name = "colItemTadlee"
        '
        'colItemSenf
        '
        Me.colItemSenf.Caption = "صنف المنتج"
        Me.colItemSenf.FieldName = "ItemSenf"
        Me.colItemSenf.Name = "colItemSenf"
        '
        'colItemAltol
        '
        Me.colItemAltol.Caption = "الطول"
        Me.colItemAltol.FieldName = "ItemAltol"
        Me.colItemAltol.Name = "colItemAltol"
        '
        'colItemAlard
        '
        Me.colItemAlard.Caption = "العرض"
        Me.colItemAlard.FieldName = "ItemAlard"
        Me.colItemAlard.Name = "colItemAlard"
        '
        'colItemAlertefa
        '
        Me.colItemAlertefa.Caption = "الإرتفاع"
        Me.colItemAlertefa.FieldName = "ItemAlertefa"
        Me.colItemAlertefa.Name = "colItemAlertefa"
        '
        'colItemSharehaAltol
        '
        Me.colItemSharehaAltol.Caption = "طول الشريحة"
        Me.colItemSharehaAltol.FieldName = "ItemSharehaAltol"
        Me.colItemSharehaAltol.Name = "colItemSharehaAltol"
        '
        'colItemSharehaAlard
        '
        Me.colItemSharehaAlard.Caption = "عرض الشريحة"
        Me.colItemSharehaAlard.FieldName = "ItemSharehaAlard"
        Me.colItemSharehaAlard.Name = "colItemSharehaAlard"
        '
        'colItemMasaha
        '
        Me.colItemMasaha.Caption = "المساحة"
        Me.colItemMasaha.FieldName = "ItemMasaha"
        Me.colItemMasaha.Name = "colItemMasaha"
        '
        'colItemForma
        '
        Me.colItemForma.Caption = "الفورمة"
        Me.colItemForma.FieldName = "ItemForma"
        Me.colItemForma.Name = "colItemForma"
        '
        'colItemAdadInForma
        '
        Me.colItemAdadInForma.Caption = "العدد في الفورمة"
        Me.colItemAdadInForma.FieldName = "ItemAdadInForma"
        Me.colItemAdadInForma.Name = "colItemAdadInForma"
        '
        'colItemClolorCount
        '
        Me.colItemClolorCount.Caption = "عدد ألوان الطباعة"
        Me.colItemClolorCount.FieldName = "ItemClolorCount"
        Me.colItemClolorCount.Name = "colItemClolorCount"
        '
        'colItemKlasheh
        '
        Me.colItemKlasheh.Caption = "الكلاشية"
        Me.colItemKlasheh.FieldName = "ItemKlasheh"
        Me.colItemKlasheh.Name = "colItemKlasheh"
        '
        'colMontajColor1
        '
        Me.colMontajColor1.Caption = "اللون-1"
        Me.colMontajColor1.FieldName = "MontajColor1"
        Me.colMontajColor1.Name = "colMontajColor1"
        '
        'colMontajColor2
        '
        Me.colMontajColor2.Caption = "اللون-2"
        Me.colMontajColor2.FieldName = "MontajColor2"
        Me.colMontajColor2.Name = "colMontajColor2"
        '
        'colMontajColor3
        '
        Me.colMontajColor3.Caption = "اللون-3"
        Me.colMontajColor3.FieldName = "MontajColor3"
        Me.colMontajColor3.Name = "colMontajColor3"
        '
        'colMontajColor4
        '
        Me.colMontajColor4.Caption = "اللون-4"
        Me.colMontajColor4.FieldName = "MontajColor4"
        Me.colMontajColor4.Name = "colMontajColor4"
        '
        'colMontajColor5
        '
        Me.colMontajColor5.Caption = "اللون-5"
        Me.colMontajColor5.FieldName = "MontajColor5"
        Me.colMontajColor5.Name = "colMontajColor5"
        '
        'colItemTaglef
        '
        Me.colItemTaglef.Caption = "بيانات التغليف"
        Me.colItemTaglef.FieldName = "ItemTaglef"
        Me.colItemTaglef.Name = "colItemTaglef"
        '
        'colItemTransfer
        '
        Me.colItemTransfer.Caption = "بيانات النقل"
        Me.colItemTransfer.FieldName = "ItemTransfer"
        Me.colItemTransfer.Name = "colItemTransfer"
        '
        'colMontajNote
        '
        Me.colMontajNote.Caption = "ملاحظات"
        Me.colMontajNote.FieldName = "MontajNote"
        Me.colMontajNote.Name = "colMontajNote"
        '
        'GridControl2
        '
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colUnitID, Me.colUnitName, Me.colUnitKmia, Me.colUnitSar, Me.colUnitMelsavel})
        '
        'colUnitID
        '
        Me.colUnitID.Caption = "UnitID"
        Me.colUnitID.FieldName = "UnitID"
        Me.colUnitID.Name = "colUnitID"
        '
        'colUnitName
        '
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 0
        '
        'colUnitKmia
        '
        Me.colUnitKmia.Caption = "العدد"
        Me.colUnitKmia.FieldName = "UnitKmia"
        Me.colUnitKmia.Name = "colUnitKmia"
        Me.colUnitKmia.Visible = True
        Me.colUnitKmia.VisibleIndex = 1
        '
        'colUnitSar
        '
        Me.colUnitSar.Caption = "السعر"
        Me.colUnitSar.FieldName = "UnitSar"
        Me.colUnitSar.Name = "colUnitSar"
        Me.colUnitSar.Visible = True
        Me.colUnitSar.VisibleIndex = 2
        '
        'colUnitMelsavel
        '
        Me.colUnitMelsavel.FieldName = "UnitMelsavel"
        Me.colUnitMelsavel.Name = "colUnitMelsavel"
        Me.colUnitMelsavel.Visible = True
        Me.colUnitMelsavel.VisibleIndex = 3
        '
        'GridControl3
        '
        Me.GridControl3.MainView = Me.GridView3
        Me.GridControl3.Name = "GridControl3"
        Me.GridControl3.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView3})
        '
        'GridView3
        '
        Me.GridView3.GridControl = Me.GridControl3
        Me.GridView3.Name = "GridView3"
        '
        'GridView3
        '
        Me.GridView3.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colBarcodeID, Me.colBarcodeUnitID, Me.colItemBarcode, Me.colBarcodeUnitName, Me.colPrintBarcode, Me.colBarcodeSaleStatus, Me.colAlhozma, Me.colAltol, Me.colAlard, Me.colAlertefa})
        '
        'colBarcodeID
        '
        Me.colBarcodeID.Caption = "رقم السجل"
        Me.colBarcodeID.FieldName = "BarcodeID"
        Me.colBarcodeID.Name = "colBarcodeID"
        '
        'colBarcodeUnitID
        '
        Me.colBarcodeUnitID.FieldName = "BarcodeUnitID"
        Me.colBarcodeUnitID.Name = "colBarcodeUnitID"
        '
        'colItemBarcode
        '
        Me.colItemBarcode.Caption = "الباركود"
        Me.colItemBarcode.FieldName = "ItemBarcode"
        Me.colItemBarcode.Name = "colItemBarcode"
        Me.colItemBarcode.Visible = True
        Me.colItemBarcode.VisibleIndex = 0
        '
        'colBarcodeUnitName
        '
        Me.colBarcodeUnitName.FieldName = "BarcodeUnitName"
        Me.colBarcodeUnitName.Name = "colBarcodeUnitName"
        Me.colBarcodeUnitName.Visible = True
        Me.colBarcodeUnitName.VisibleIndex = 1
        '
        'colPrintBarcode
        '
        Me.colPrintBarcode.Caption = "ملصق"
        Me.colPrintBarcode.FieldName = "PrintBarcode"
        Me.colPrintBarcode.Name = "colPrintBarcode"
        Me.colPrintBarcode.Visible = True
        Me.colPrintBarcode.VisibleIndex = 2
        '
        'colBarcodeSaleStatus
        '
        Me.colBarcodeSaleStatus.Caption = "الحالة"
        Me.colBarcodeSaleStatus.FieldName = "BarcodeSaleStatus"
        Me.colBarcodeSaleStatus.Name = "colBarcodeSaleStatus"
        Me.colBarcodeSaleStatus.Visible = True
        Me.colBarcodeSaleStatus.VisibleIndex = 3
        '
        'colAlhozma
        '
        Me.colAlhozma.Caption = "الحزمة"
        Me.colAlhozma.FieldName = "Alhozma"
        Me.colAlhozma.Name = "colAlhozma"
        Me.colAlhozma.Visible = True
        Me.colAlhozma.VisibleIndex = 4
        '
        'colAltol
        '
        Me.colAltol.Caption = "الطول (م)"
        Me.colAltol.FieldName = "Altol"
        Me.colAltol.Name = "colAltol"
        Me.colAltol.Visible = True
        Me.colAltol.VisibleIndex = 5
        '
        'colAlard
        '
        Me.colAlard.Caption = "العرض (م)"
        Me.colAlard.FieldName = "Alard"
        Me.colAlard.Name = "colAlard"
        Me.colAlard.Visible = True
        Me.colAlard.VisibleIndex = 6
        '
        'colAlertefa
        '
        Me.colAlertefa.Caption = "الإرتفاع"
        Me.colAlertefa.FieldName = "Alertefa"
        Me.colAlertefa.Name = "colAlertefa"
        Me.colAlertefa.Visible = True
        Me.colAlertefa.VisibleIndex = 7
        '
        'GridControl4
        '
        Me.GridControl4.MainView = Me.GridView4
        Me.GridControl4.Name = "GridControl4"
        Me.GridControl4.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView4})
        '
        'GridView4
        '
        Me.GridView4.GridControl = Me.GridControl4
        Me.GridView4.Name = "GridView4"
        '
        'GridView4
        '
        Me.GridView4.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colSlahiaDate, Me.colSlahiaMelsavel, Me.colSlahiaStoreName})
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.Visible = True
        Me.colIDNumber.VisibleIndex = 0
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.Caption = "الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.Visible = True
        Me.colSlahiaDate.VisibleIndex = 1
        '
        'colSlahiaMelsavel
        '
        Me.colSlahiaMelsavel.FieldName = "SlahiaMelsavel"
        Me.colSlahiaMelsavel.Name = "colSlahiaMelsavel"
        Me.colSlahiaMelsavel.Visible = True
        Me.colSlahiaMelsavel.VisibleIndex = 2
        '
        'colSlahiaStoreName
        '
        Me.colSlahiaStoreName.FieldName = "SlahiaStoreName"
        Me.colSlahiaStoreName.Name = "colSlahiaStoreName"
        Me.colSlahiaStoreName.Visible = True
        Me.colSlahiaStoreName.VisibleIndex = 3
        '
        'GridControl5
        '
        Me.GridControl5.MainView = Me.GridView5
        Me.GridControl5.Name = "GridControl5"
        Me.GridControl5.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView5})
        '
        'GridView5
        '
        Me.GridView5.GridControl = Me.GridControl5
        Me.GridView5.Name = "GridView5"
        '
        'GridView5
        '
        Me.GridView5.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStoreID, Me.colStoreName, Me.colStoreMelsavel, Me.colStoreTreeName})
        '
        'colStoreID
        '
        Me.colStoreID.Caption = "StoreID"
        Me.colStoreID.FieldName = "StoreID"
        Me.colStoreID.Name = "colStoreID"
        '
        'colStoreName
        '
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 0
        '
        'colStoreMelsavel
        '
        Me.colStoreMelsavel.FieldName = "StoreMelsavel"
        Me.colStoreMelsavel.Name = "colStoreMelsavel"
        Me.colStoreMelsavel.Visible = True
        Me.colStoreMelsavel.VisibleIndex = 1
        '
        'colStoreTreeName
        '
        Me.colStoreTreeName.FieldName = "StoreTreeName"
        Me.colStoreTreeName.Name = "colStoreTreeName"
        Me.colStoreTreeName.Visible = True
        Me.colStoreTreeName.VisibleIndex = 2
        '
        'GridControl6
        '
        Me.GridControl6.MainView = Me.GridView6
        Me.GridControl6.Name = "GridControl6"
        Me.GridControl6.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView6})
        '
        'GridView6
        '
        Me.GridView6.GridControl = Me.GridControl6
        Me.GridView6.Name = "GridView6"
        '
        'GridView6
        '
        Me.GridView6.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSerialID, Me.colGridIndex_2, Me.colSerialNumber, Me.colSerialNumberMelsavel, Me.colPrintSerilaNumber})
        '
        'colSerialID
        '
        Me.colSerialID.FieldName = "SerialID"
        Me.colSerialID.Name = "colSerialID"
        '
        'colGridIndex_2
        '
        Me.colGridIndex_2.FieldName = "GridIndex"
        Me.colGridIndex_2.Name = "colGridIndex_2"
        Me.colGridIndex_2.Visible = True
        Me.colGridIndex_2.VisibleIndex = 0
        '
        'colSerialNumber
        '
        Me.colSerialNumber.FieldName = "SerialNumber"
        Me.colSerialNumber.Name = "colSerialNumber"
        Me.colSerialNumber.Visible = True
        Me.colSerialNumber.VisibleIndex = 1
        '
        'colSerialNumberMelsavel
        '
        Me.colSerialNumberMelsavel.FieldName = "ItemMelsavel"
        Me.colSerialNumberMelsavel.Name = "colSerialNumberMelsavel"
        Me.colSerialNumberMelsavel.Visible = True
        Me.colSerialNumberMelsavel.VisibleIndex = 2
        '
        'colPrintSerilaNumber
        '
        Me.colPrintSerilaNumber.FieldName = "PrintSerilaNumber"
        Me.colPrintSerilaNumber.Name = "colPrintSerilaNumber"
        Me.colPrintSerilaNumber.Visible = True
        Me.colPrintSerilaNumber.VisibleIndex = 3
        '
        'GridControl7
        '
        Me.GridControl7.MainView = Me.GridView7
        Me.GridControl7.Name = "GridControl7"
        Me.GridControl7.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView7})
        '
        'GridView7
        '
        Me.GridView7.GridControl = Me.GridControl7
        Me.GridView7.Name = "GridView7"
        '
        'GridView7
        '
        Me.GridView7.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumberGift, Me.colItemNameGift, Me.colItemKmiaGift, Me.colItemIDGift})
        '
        'colIDNumberGift
        '
        Me.colIDNumberGift.FieldName = "IDNumber"
        Me.colIDNumberGift.Name = "colIDNumberGift"
        '
        'colItemNameGift
        '
        Me.colItemNameGift.FieldName = "ItemNameGift"
        Me.colItemNameGift.Name = "colItemNameGift"
        Me.colItemNameGift.Visible = True
        Me.colItemNameGift.VisibleIndex = 0
        '
        'colItemKmiaGift
        '
        Me.colItemKmiaGift.FieldName = "ItemKmiaGift"
        Me.colItemKmiaGift.Name = "colItemKmiaGift"
        Me.colItemKmiaGift.Visible = True
        Me.colItemKmiaGift.VisibleIndex = 1
        '
        'colItemIDGift
        '
        Me.colItemIDGift.FieldName = "ItemIDGift"
        Me.colItemIDGift.Name = "colItemIDGift"
        '
        'GridControlItemNisba
        '
        Me.GridControlItemNisba.MainView = Me.GridViewItemNisba
        Me.GridControlItemNisba.Name = "GridControlItemNisba"
        Me.GridControlItemNisba.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewItemNisba})
        '
        'GridViewItemNisba
        '
        Me.GridViewItemNisba.GridControl = Me.GridControlItemNisba
        Me.GridViewItemNisba.Name = "GridViewItemNisba"
        '
        'GridViewItemNisba
        '
        Me.GridViewItemNisba.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumberItemNisba, Me.colItemIDItemNisba, Me.colItemNisbaQema, Me.colTreeIDItemNisba, Me.colTreeNameItemNisba, Me.colItemNisbaKind, Me.colItemNisbaCutUnit, Me.colItemNisbaCutEdges})
        '
        'colIDNumberItemNisba
        '
        Me.colIDNumberItemNisba.FieldName = "IDNumber"
        Me.colIDNumberItemNisba.Name = "colIDNumberItemNisba"
        '
        'colItemIDItemNisba
        '
        Me.colItemIDItemNisba.FieldName = "ItemID"
        Me.colItemIDItemNisba.Name = "colItemIDItemNisba"
        '
        'colItemNisbaQema
        '
        Me.colItemNisbaQema.FieldName = "ItemNisbaQema"
        Me.colItemNisbaQema.Name = "colItemNisbaQema"
        Me.colItemNisbaQema.Visible = True
        Me.colItemNisbaQema.VisibleIndex = 0
        '
        'colTreeIDItemNisba
        '
        Me.colTreeIDItemNisba.FieldName = "TreeID"
        Me.colTreeIDItemNisba.Name = "colTreeIDItemNisba"
        '
        'colTreeNameItemNisba
        '
        Me.colTreeNameItemNisba.FieldName = "TreeName"
        Me.colTreeNameItemNisba.Name = "colTreeNameItemNisba"
        Me.colTreeNameItemNisba.Visible = True
        Me.colTreeNameItemNisba.VisibleIndex = 1
        '
        'colItemNisbaKind
        '
        Me.colItemNisbaKind.FieldName = "NisbaKind"
        Me.colItemNisbaKind.Name = "colItemNisbaKind"
        Me.colItemNisbaKind.Visible = True
        Me.colItemNisbaKind.VisibleIndex = 2
        '
        'colItemNisbaCutUnit
        '
        Me.colItemNisbaCutUnit.FieldName = "CutUnit"
        Me.colItemNisbaCutUnit.Name = "colItemNisbaCutUnit"
        Me.colItemNisbaCutUnit.Visible = True
        Me.colItemNisbaCutUnit.VisibleIndex = 3
        '
        'colItemNisbaCutEdges
        '
        Me.colItemNisbaCutEdges.FieldName = "CutEdges"
        Me.colItemNisbaCutEdges.Name = "colItemNisbaCutEdges"
        Me.colItemNisbaCutEdges.Visible = True
        Me.colItemNisbaCutEdges.VisibleIndex = 4
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BtnImageEdit, Me.BtnImageEdit_2})
        Me.colItemImage.ColumnEdit = Me.BtnImageEdit
        Me.GridControlItemNisba.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemButtonEditItemNisbaTree, Me.RepositoryItemImageComboBoxItemNisbaKind, Me.RepositoryItemImageComboBoxItemNisbaCutUnit, Me.RepositoryItemImageComboBoxItemNisbaCutEdges})
        Me.colTreeNameItemNisba.ColumnEdit = Me.RepositoryItemButtonEditItemNisbaTree
        Me.colItemNisbaKind.ColumnEdit = Me.RepositoryItemImageComboBoxItemNisbaKind
        Me.colItemNisbaCutUnit.ColumnEdit = Me.RepositoryItemImageComboBoxItemNisbaCutUnit
        Me.colItemNisbaCutEdges.ColumnEdit = Me.RepositoryItemImageComboBoxItemNisbaCutEdges
        Me.BtnImageEdit.Name = "BtnImageEdit"
        Me.BtnImageEdit_2.Name = "BtnImageEdit_2"
        Me.RepositoryItemButtonEditItemNisbaTree.Name = "RepositoryItemButtonEditItemNisbaTree"
        Me.RepositoryItemImageComboBoxItemNisbaKind.Name = "RepositoryItemImageComboBoxItemNisbaKind"
        Me.RepositoryItemImageComboBoxItemNisbaCutUnit.Name = "RepositoryItemImageComboBoxItemNisbaCutUnit"
        Me.RepositoryItemImageComboBoxItemNisbaCutEdges.Name = "RepositoryItemImageComboBoxItemNisbaCutEdges"
        '
        'XtraTabPageUnity
        '
        Me.UnitID.Location = New System.Drawing.Point(10, 30)
        Me.UnitID.Name = "UnitID"
        Me.UnitID.Size = New System.Drawing.Size(60, 22)
        Me.UnitID.Visible = False
        Me.LabelControl18.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl18.Text = "الوحدة"
        Me.LabelControl18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl18.Name = "LabelControl18"
        Me.UnitName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitName.Location = New System.Drawing.Point(10, 30)
        Me.UnitName.Name = "UnitName"
        Me.UnitName.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl35.Location = New System.Drawing.Point(570, 63)
        Me.LabelControl35.Text = "العدد"
        Me.LabelControl35.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl35.Name = "LabelControl35"
        Me.UnitKmia.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitKmia.Location = New System.Drawing.Point(10, 60)
        Me.UnitKmia.Name = "UnitKmia"
        Me.UnitKmia.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl19.Location = New System.Drawing.Point(570, 93)
        Me.LabelControl19.Text = "السعر"
        Me.LabelControl19.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl19.Name = "LabelControl19"
        Me.UnitSar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitSar.Location = New System.Drawing.Point(10, 90)
        Me.UnitSar.Name = "UnitSar"
        Me.UnitSar.Size = New System.Drawing.Size(550, 24)
        Me.UnitDefult.Location = New System.Drawing.Point(10, 123)
        Me.UnitDefult.Name = "UnitDefult"
        Me.BtnSaveUnity.Location = New System.Drawing.Point(10, 144)
        Me.BtnSaveUnity.Name = "BtnSaveUnity"
        Me.BtnSaveUnity.Text = "حفظ"
        Me.BtnSaveUnity.Size = New System.Drawing.Size(104, 28)
        Me.BtnDeleteUnity.Location = New System.Drawing.Point(120, 144)
        Me.BtnDeleteUnity.Name = "BtnDeleteUnity"
        Me.BtnDeleteUnity.Text = "حذف"
        Me.BtnDeleteUnity.Size = New System.Drawing.Size(104, 28)
        Me.GroupUnity.Size = New System.Drawing.Size(720, 186)
        Me.GroupUnity.Controls.Add(Me.UnitID)
        Me.GroupUnity.Controls.Add(Me.LabelControl18)
        Me.GroupUnity.Controls.Add(Me.UnitName)
        Me.GroupUnity.Controls.Add(Me.LabelControl35)
        Me.GroupUnity.Controls.Add(Me.UnitKmia)
        Me.GroupUnity.Controls.Add(Me.LabelControl19)
        Me.GroupUnity.Controls.Add(Me.UnitSar)
        Me.GroupUnity.Controls.Add(Me.UnitDefult)
        Me.GroupUnity.Controls.Add(Me.BtnSaveUnity)
        Me.GroupUnity.Controls.Add(Me.BtnDeleteUnity)
        Me.GroupUnity.Location = New System.Drawing.Point(10, 6)
        Me.GroupUnity.Name = "GroupUnity"
        Me.GridControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl2.Location = New System.Drawing.Point(10, 198)
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageUnity.Controls.Add(Me.GroupUnity)
        Me.XtraTabPageUnity.Controls.Add(Me.GridControl2)
        Me.XtraTabPageUnity.Name = "XtraTabPageUnity"
        Me.XtraTabPageUnity.Text = "الوحدات"
        '
        'XtraTabPageBarcode
        '
        Me.BarcodeID.Location = New System.Drawing.Point(10, 30)
        Me.BarcodeID.Name = "BarcodeID"
        Me.BarcodeID.Size = New System.Drawing.Size(60, 22)
        Me.BarcodeID.Visible = False
        Me.BarcodeUnitID.Location = New System.Drawing.Point(10, 30)
        Me.BarcodeUnitID.Name = "BarcodeUnitID"
        Me.BarcodeUnitID.Size = New System.Drawing.Size(60, 22)
        Me.BarcodeUnitID.Visible = False
        Me.LabelControl32.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl32.Text = "الباركود"
        Me.LabelControl32.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl32.Name = "LabelControl32"
        Me.ItemBarcode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemBarcode.Location = New System.Drawing.Point(10, 30)
        Me.ItemBarcode.Name = "ItemBarcode"
        Me.ItemBarcode.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl36.Location = New System.Drawing.Point(570, 63)
        Me.LabelControl36.Text = "الوحدة"
        Me.LabelControl36.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl36.Name = "LabelControl36"
        Me.BarcodeUnitName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BarcodeUnitName.Location = New System.Drawing.Point(10, 60)
        Me.BarcodeUnitName.Name = "BarcodeUnitName"
        Me.BarcodeUnitName.Size = New System.Drawing.Size(550, 24)
        Me.BarcodeSale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BarcodeSale.Location = New System.Drawing.Point(10, 90)
        Me.BarcodeSale.Name = "BarcodeSale"
        Me.BarcodeSale.Size = New System.Drawing.Size(550, 24)
        Me.BtnNew_Barcode.Location = New System.Drawing.Point(10, 120)
        Me.BtnNew_Barcode.Name = "BtnNew_Barcode"
        Me.BtnNew_Barcode.Text = "إنشاء"
        Me.BtnNew_Barcode.Size = New System.Drawing.Size(104, 28)
        Me.BtnSaveBarcode.Location = New System.Drawing.Point(120, 120)
        Me.BtnSaveBarcode.Name = "BtnSaveBarcode"
        Me.BtnSaveBarcode.Text = "حفظ"
        Me.BtnSaveBarcode.Size = New System.Drawing.Size(104, 28)
        Me.BtnDeleteBarcode.Location = New System.Drawing.Point(230, 120)
        Me.BtnDeleteBarcode.Name = "BtnDeleteBarcode"
        Me.BtnDeleteBarcode.Text = "حذف"
        Me.BtnDeleteBarcode.Size = New System.Drawing.Size(104, 28)
        Me.BtnBarcodeCreator.Location = New System.Drawing.Point(340, 120)
        Me.BtnBarcodeCreator.Name = "BtnBarcodeCreator"
        Me.BtnBarcodeCreator.Text = "صانع ملصقات الباركود"
        Me.BtnBarcodeCreator.Size = New System.Drawing.Size(104, 28)
        Me.GroupBarcode.Size = New System.Drawing.Size(720, 162)
        Me.GroupBarcode.Controls.Add(Me.BarcodeID)
        Me.GroupBarcode.Controls.Add(Me.BarcodeUnitID)
        Me.GroupBarcode.Controls.Add(Me.LabelControl32)
        Me.GroupBarcode.Controls.Add(Me.ItemBarcode)
        Me.GroupBarcode.Controls.Add(Me.LabelControl36)
        Me.GroupBarcode.Controls.Add(Me.BarcodeUnitName)
        Me.GroupBarcode.Controls.Add(Me.BarcodeSale)
        Me.GroupBarcode.Controls.Add(Me.BtnNew_Barcode)
        Me.GroupBarcode.Controls.Add(Me.BtnSaveBarcode)
        Me.GroupBarcode.Controls.Add(Me.BtnDeleteBarcode)
        Me.GroupBarcode.Controls.Add(Me.BtnBarcodeCreator)
        Me.GroupBarcode.Location = New System.Drawing.Point(10, 6)
        Me.GroupBarcode.Name = "GroupBarcode"
        Me.LabelControl60.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl60.Text = "الحزمة"
        Me.LabelControl60.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl60.Name = "LabelControl60"
        Me.Alhozma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Alhozma.Location = New System.Drawing.Point(10, 30)
        Me.Alhozma.Name = "Alhozma"
        Me.Alhozma.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl61.Location = New System.Drawing.Point(10, 63)
        Me.LabelControl61.Name = "LabelControl61"
        Me.Alertefa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Alertefa.Location = New System.Drawing.Point(10, 30)
        Me.Alertefa.Name = "Alertefa"
        Me.Alertefa.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl20.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl20.Controls.Add(Me.Alertefa)
        Me.GroupControl20.Location = New System.Drawing.Point(10, 84)
        Me.GroupControl20.Name = "GroupControl20"
        Me.Alard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Alard.Location = New System.Drawing.Point(10, 30)
        Me.Alard.Name = "Alard"
        Me.Alard.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl21.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl21.Controls.Add(Me.Alard)
        Me.GroupControl21.Location = New System.Drawing.Point(10, 156)
        Me.GroupControl21.Name = "GroupControl21"
        Me.Altol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Altol.Location = New System.Drawing.Point(10, 30)
        Me.Altol.Name = "Altol"
        Me.Altol.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl22.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl22.Controls.Add(Me.Altol)
        Me.GroupControl22.Location = New System.Drawing.Point(10, 228)
        Me.GroupControl22.Name = "GroupControl22"
        Me.GroupControlCysarex.Size = New System.Drawing.Size(720, 306)
        Me.GroupControlCysarex.Controls.Add(Me.LabelControl60)
        Me.GroupControlCysarex.Controls.Add(Me.Alhozma)
        Me.GroupControlCysarex.Controls.Add(Me.LabelControl61)
        Me.GroupControlCysarex.Controls.Add(Me.GroupControl20)
        Me.GroupControlCysarex.Controls.Add(Me.GroupControl21)
        Me.GroupControlCysarex.Controls.Add(Me.GroupControl22)
        Me.GroupControlCysarex.Location = New System.Drawing.Point(10, 174)
        Me.GroupControlCysarex.Name = "GroupControlCysarex"
        Me.Aladad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Aladad.Location = New System.Drawing.Point(10, 30)
        Me.Aladad.Name = "Aladad"
        Me.Aladad.Size = New System.Drawing.Size(550, 24)
        Me.BtnSaveAlbaadBarcode.Location = New System.Drawing.Point(10, 60)
        Me.BtnSaveAlbaadBarcode.Name = "BtnSaveAlbaadBarcode"
        Me.BtnSaveAlbaadBarcode.Text = "حفظ"
        Me.BtnSaveAlbaadBarcode.Size = New System.Drawing.Size(104, 28)
        Me.BtnClearAlhozmaNo.Location = New System.Drawing.Point(120, 60)
        Me.BtnClearAlhozmaNo.Name = "BtnClearAlhozmaNo"
        Me.BtnClearAlhozmaNo.Size = New System.Drawing.Size(104, 28)
        Me.BtnPrintHozmaCode.Location = New System.Drawing.Point(230, 60)
        Me.BtnPrintHozmaCode.Name = "BtnPrintHozmaCode"
        Me.BtnPrintHozmaCode.Text = "طباعة الحزمة"
        Me.BtnPrintHozmaCode.Size = New System.Drawing.Size(104, 28)
        Me.GroupControl3.Size = New System.Drawing.Size(720, 102)
        Me.GroupControl3.Controls.Add(Me.Aladad)
        Me.GroupControl3.Controls.Add(Me.BtnSaveAlbaadBarcode)
        Me.GroupControl3.Controls.Add(Me.BtnClearAlhozmaNo)
        Me.GroupControl3.Controls.Add(Me.BtnPrintHozmaCode)
        Me.GroupControl3.Location = New System.Drawing.Point(10, 486)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GridControl3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl3.Location = New System.Drawing.Point(10, 594)
        Me.GridControl3.Name = "GridControl3"
        Me.GridControl3.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageBarcode.Controls.Add(Me.GroupBarcode)
        Me.XtraTabPageBarcode.Controls.Add(Me.GroupControlCysarex)
        Me.XtraTabPageBarcode.Controls.Add(Me.GroupControl3)
        Me.XtraTabPageBarcode.Controls.Add(Me.GridControl3)
        Me.XtraTabPageBarcode.Name = "XtraTabPageBarcode"
        Me.XtraTabPageBarcode.Text = "الباركود"
        '
        'XtraTabPageSetting
        '
        Me.LabelControl100.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl100.Name = "LabelControl100"
        Me.LabelControl100.Text = "تغيير أسعار الأصناف"
        Me.LabelControl100.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChangeNisba.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChangeNisba.Location = New System.Drawing.Point(10, 6)
        Me.ChangeNisba.Name = "ChangeNisba"
        Me.ChangeNisba.Size = New System.Drawing.Size(570, 24)
        Me.ChangeType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChangeType.Location = New System.Drawing.Point(10, 36)
        Me.ChangeType.Name = "ChangeType"
        Me.ChangeType.Size = New System.Drawing.Size(570, 24)
        Me.SpinTaqreep.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpinTaqreep.Location = New System.Drawing.Point(10, 66)
        Me.SpinTaqreep.Name = "SpinTaqreep"
        Me.SpinTaqreep.Size = New System.Drawing.Size(570, 24)
        Me.ChReportWithBigUnity.Location = New System.Drawing.Point(10, 96)
        Me.ChReportWithBigUnity.Name = "ChReportWithBigUnity"
        Me.ChReportWithBigUnity.Properties.Caption = "الوحدة الكبرى"
        Me.ChReportWithBigUnity.Size = New System.Drawing.Size(720, 24)
        Me.ChSelectAllItem.Location = New System.Drawing.Point(10, 126)
        Me.ChSelectAllItem.Name = "ChSelectAllItem"
        Me.ChSelectAllItem.Properties.Caption = "عرض كل الأصناف"
        Me.ChSelectAllItem.Size = New System.Drawing.Size(720, 24)
        Me.LabelControl62.Location = New System.Drawing.Point(590, 159)
        Me.LabelControl62.Name = "LabelControl62"
        Me.MarbleWastePercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MarbleWastePercent.Location = New System.Drawing.Point(10, 156)
        Me.MarbleWastePercent.Name = "MarbleWastePercent"
        Me.MarbleWastePercent.Size = New System.Drawing.Size(570, 24)
        Me.LabelMarbleWastePercent.Location = New System.Drawing.Point(590, 159)
        Me.LabelMarbleWastePercent.Name = "LabelMarbleWastePercent"
        Me.LabelMarbleWastePercent.Text = "الهدر"
        Me.LabelMarbleWastePercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddItemSarNisba.Location = New System.Drawing.Point(10, 210)
        Me.AddItemSarNisba.Name = "AddItemSarNisba"
        Me.AddItemSarNisba.Text = "زيادة"
        Me.AddItemSarNisba.Size = New System.Drawing.Size(104, 28)
        Me.MinusItemSarNisba.Location = New System.Drawing.Point(120, 210)
        Me.MinusItemSarNisba.Name = "MinusItemSarNisba"
        Me.MinusItemSarNisba.Text = "تخفيض"
        Me.MinusItemSarNisba.Size = New System.Drawing.Size(104, 28)
        Me.BtnNisbaCalc.Location = New System.Drawing.Point(230, 210)
        Me.BtnNisbaCalc.Name = "BtnNisbaCalc"
        Me.BtnNisbaCalc.Text = "سعر الصرف"
        Me.BtnNisbaCalc.Size = New System.Drawing.Size(104, 28)
        Me.BtnSarPayLessCost.Location = New System.Drawing.Point(340, 210)
        Me.BtnSarPayLessCost.Name = "BtnSarPayLessCost"
        Me.BtnSarPayLessCost.Text = "أقل من التكلفة"
        Me.BtnSarPayLessCost.Size = New System.Drawing.Size(104, 28)
        Me.BtnShorCut.Location = New System.Drawing.Point(450, 210)
        Me.BtnShorCut.Name = "BtnShorCut"
        Me.BtnShorCut.Text = "الإختصارات"
        Me.BtnShorCut.Size = New System.Drawing.Size(104, 28)
        Me.BtnRefreshItemCost.Location = New System.Drawing.Point(560, 210)
        Me.BtnRefreshItemCost.Name = "BtnRefreshItemCost"
        Me.BtnRefreshItemCost.Text = "تحديث تكلفة الأصناف"
        Me.BtnRefreshItemCost.Size = New System.Drawing.Size(104, 28)
        Me.BtnRefreshItemMelsavel.Location = New System.Drawing.Point(10, 244)
        Me.BtnRefreshItemMelsavel.Name = "BtnRefreshItemMelsavel"
        Me.BtnRefreshItemMelsavel.Text = "تحديث أرصدة الأصناف"
        Me.BtnRefreshItemMelsavel.Size = New System.Drawing.Size(104, 28)
        Me.BtnRefreshSlahiaMelsavel.Location = New System.Drawing.Point(120, 244)
        Me.BtnRefreshSlahiaMelsavel.Name = "BtnRefreshSlahiaMelsavel"
        Me.BtnRefreshSlahiaMelsavel.Text = "تحديث رصيد صلاحيات الأصناف"
        Me.BtnRefreshSlahiaMelsavel.Size = New System.Drawing.Size(104, 28)
        Me.BtnCopyFatora.Location = New System.Drawing.Point(230, 244)
        Me.BtnCopyFatora.Name = "BtnCopyFatora"
        Me.BtnCopyFatora.Text = "نسخ"
        Me.BtnCopyFatora.Size = New System.Drawing.Size(104, 28)
        Me.BtnArsheef.Location = New System.Drawing.Point(340, 244)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.Text = "الأرشيف الإلكتروني"
        Me.BtnArsheef.Size = New System.Drawing.Size(104, 28)
        Me.BtnItemMasrof.Location = New System.Drawing.Point(450, 244)
        Me.BtnItemMasrof.Name = "BtnItemMasrof"
        Me.BtnItemMasrof.Text = "مصروفات المركبة"
        Me.BtnItemMasrof.Size = New System.Drawing.Size(104, 28)
        Me.BtnGridEdit.Location = New System.Drawing.Point(560, 244)
        Me.BtnGridEdit.Name = "BtnGridEdit"
        Me.BtnGridEdit.Size = New System.Drawing.Size(104, 28)
        Me.BtnExcel.Location = New System.Drawing.Point(10, 278)
        Me.BtnExcel.Name = "BtnExcel"
        Me.BtnExcel.Text = "الاستيراد الذكي"
        Me.BtnExcel.Size = New System.Drawing.Size(104, 28)
        Me.BtnSlabEditor.Location = New System.Drawing.Point(120, 278)
        Me.BtnSlabEditor.Name = "BtnSlabEditor"
        Me.BtnSlabEditor.Text = "ألواح الصنف"
        Me.BtnSlabEditor.Size = New System.Drawing.Size(104, 28)
        Me.BtnMarbleCatalog.Location = New System.Drawing.Point(230, 278)
        Me.BtnMarbleCatalog.Name = "BtnMarbleCatalog"
        Me.BtnMarbleCatalog.Text = "تعريف المصنعيات"
        Me.BtnMarbleCatalog.Size = New System.Drawing.Size(104, 28)
        Me.SmartDeviceID.Location = New System.Drawing.Point(10, 30)
        Me.SmartDeviceID.Name = "SmartDeviceID"
        Me.SmartDeviceID.Size = New System.Drawing.Size(60, 22)
        Me.SmartDeviceID.Visible = False
        Me.LabelControl51.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl51.Name = "LabelControl51"
        Me.SmartDeviceName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SmartDeviceName.Location = New System.Drawing.Point(10, 30)
        Me.SmartDeviceName.Name = "SmartDeviceName"
        Me.SmartDeviceName.Size = New System.Drawing.Size(550, 24)
        Me.BtnSmartDeviceON.Location = New System.Drawing.Point(10, 60)
        Me.BtnSmartDeviceON.Name = "BtnSmartDeviceON"
        Me.BtnSmartDeviceON.Text = "تشغيل"
        Me.BtnSmartDeviceON.Size = New System.Drawing.Size(104, 28)
        Me.BtnSmartDeviceOFF.Location = New System.Drawing.Point(120, 60)
        Me.BtnSmartDeviceOFF.Name = "BtnSmartDeviceOFF"
        Me.BtnSmartDeviceOFF.Text = "إيقاف تشغيل"
        Me.BtnSmartDeviceOFF.Size = New System.Drawing.Size(104, 28)
        Me.GroupSmartDevice.Size = New System.Drawing.Size(720, 102)
        Me.GroupSmartDevice.Controls.Add(Me.SmartDeviceID)
        Me.GroupSmartDevice.Controls.Add(Me.LabelControl51)
        Me.GroupSmartDevice.Controls.Add(Me.SmartDeviceName)
        Me.GroupSmartDevice.Controls.Add(Me.BtnSmartDeviceON)
        Me.GroupSmartDevice.Controls.Add(Me.BtnSmartDeviceOFF)
        Me.GroupSmartDevice.Location = New System.Drawing.Point(10, 314)
        Me.GroupSmartDevice.Name = "GroupSmartDevice"
        Me.XtraTabPageSetting.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageSetting.AutoScroll = True
        Me.XtraTabPageSetting.Controls.Add(Me.LabelControl100)
        Me.XtraTabPageSetting.Controls.Add(Me.ChangeNisba)
        Me.XtraTabPageSetting.Controls.Add(Me.ChangeType)
        Me.XtraTabPageSetting.Controls.Add(Me.SpinTaqreep)
        Me.XtraTabPageSetting.Controls.Add(Me.ChReportWithBigUnity)
        Me.XtraTabPageSetting.Controls.Add(Me.ChSelectAllItem)
        Me.XtraTabPageSetting.Controls.Add(Me.LabelControl62)
        Me.XtraTabPageSetting.Controls.Add(Me.MarbleWastePercent)
        Me.XtraTabPageSetting.Controls.Add(Me.LabelMarbleWastePercent)
        Me.XtraTabPageSetting.Controls.Add(Me.AddItemSarNisba)
        Me.XtraTabPageSetting.Controls.Add(Me.MinusItemSarNisba)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnNisbaCalc)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnSarPayLessCost)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnShorCut)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnRefreshItemCost)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnRefreshItemMelsavel)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnRefreshSlahiaMelsavel)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnCopyFatora)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnArsheef)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnItemMasrof)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnGridEdit)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnExcel)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnSlabEditor)
        Me.XtraTabPageSetting.Controls.Add(Me.BtnMarbleCatalog)
        Me.XtraTabPageSetting.Controls.Add(Me.GroupSmartDevice)
        Me.XtraTabPageSetting.Name = "XtraTabPageSetting"
        Me.XtraTabPageSetting.Text = "الإعدادات"
        '
        'XtraTabPageSlahiaDate
        '
        Me.GridControl4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl4.Location = New System.Drawing.Point(10, 6)
        Me.GridControl4.Name = "GridControl4"
        Me.GridControl4.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageSlahiaDate.Controls.Add(Me.GridControl4)
        Me.XtraTabPageSlahiaDate.Name = "XtraTabPageSlahiaDate"
        Me.XtraTabPageSlahiaDate.Text = "تواريخ الصلاحية"
        '
        'XtraTabPageStore
        '
        Me.StoreID.Location = New System.Drawing.Point(10, 30)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Size = New System.Drawing.Size(60, 22)
        Me.StoreID.Visible = False
        Me.LabelControl9.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl9.Text = "المخزن"
        Me.LabelControl9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl9.Name = "LabelControl9"
        Me.StoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StoreName.Location = New System.Drawing.Point(10, 30)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Size = New System.Drawing.Size(550, 24)
        Me.StoreTreeID.Location = New System.Drawing.Point(10, 60)
        Me.StoreTreeID.Name = "StoreTreeID"
        Me.StoreTreeID.Size = New System.Drawing.Size(60, 22)
        Me.StoreTreeID.Visible = False
        Me.LabelControl34.Location = New System.Drawing.Point(570, 63)
        Me.LabelControl34.Text = "حساب المخزن"
        Me.LabelControl34.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl34.Name = "LabelControl34"
        Me.StoreTreeName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StoreTreeName.Location = New System.Drawing.Point(10, 60)
        Me.StoreTreeName.Name = "StoreTreeName"
        Me.StoreTreeName.Size = New System.Drawing.Size(550, 24)
        Me.BtnStoreNew.Location = New System.Drawing.Point(10, 90)
        Me.BtnStoreNew.Name = "BtnStoreNew"
        Me.BtnStoreNew.Text = "إنشاء"
        Me.BtnStoreNew.Size = New System.Drawing.Size(104, 28)
        Me.BtnSaveStore.Location = New System.Drawing.Point(120, 90)
        Me.BtnSaveStore.Name = "BtnSaveStore"
        Me.BtnSaveStore.Text = "حفظ"
        Me.BtnSaveStore.Size = New System.Drawing.Size(104, 28)
        Me.BtnDeleteStore.Location = New System.Drawing.Point(230, 90)
        Me.BtnDeleteStore.Name = "BtnDeleteStore"
        Me.BtnDeleteStore.Text = "حذف"
        Me.BtnDeleteStore.Size = New System.Drawing.Size(104, 28)
        Me.GroupStore.Size = New System.Drawing.Size(720, 132)
        Me.GroupStore.Controls.Add(Me.StoreID)
        Me.GroupStore.Controls.Add(Me.LabelControl9)
        Me.GroupStore.Controls.Add(Me.StoreName)
        Me.GroupStore.Controls.Add(Me.StoreTreeID)
        Me.GroupStore.Controls.Add(Me.LabelControl34)
        Me.GroupStore.Controls.Add(Me.StoreTreeName)
        Me.GroupStore.Controls.Add(Me.BtnStoreNew)
        Me.GroupStore.Controls.Add(Me.BtnSaveStore)
        Me.GroupStore.Controls.Add(Me.BtnDeleteStore)
        Me.GroupStore.Location = New System.Drawing.Point(10, 6)
        Me.GroupStore.Name = "GroupStore"
        Me.GridControl5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl5.Location = New System.Drawing.Point(10, 144)
        Me.GridControl5.Name = "GridControl5"
        Me.GridControl5.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageStore.Controls.Add(Me.GroupStore)
        Me.XtraTabPageStore.Controls.Add(Me.GridControl5)
        Me.XtraTabPageStore.Name = "XtraTabPageStore"
        Me.XtraTabPageStore.Text = "المخازن"
        '
        'XtraTabPageSerialNumber
        '
        Me.BtnPrintSerialNumber.Location = New System.Drawing.Point(10, 6)
        Me.BtnPrintSerialNumber.Name = "BtnPrintSerialNumber"
        Me.BtnPrintSerialNumber.Text = "طباعة"
        Me.BtnPrintSerialNumber.Size = New System.Drawing.Size(104, 28)
        Me.GridControl6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl6.Location = New System.Drawing.Point(10, 42)
        Me.GridControl6.Name = "GridControl6"
        Me.GridControl6.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageSerialNumber.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageSerialNumber.Controls.Add(Me.BtnPrintSerialNumber)
        Me.XtraTabPageSerialNumber.Controls.Add(Me.GridControl6)
        Me.XtraTabPageSerialNumber.Name = "XtraTabPageSerialNumber"
        Me.XtraTabPageSerialNumber.Text = "الأرقام التسلسلية"
        '
        'XtraTabPageMoreInfo
        '
        Me.LabelControl37.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl37.Text = "مكان التخزين"
        Me.LabelControl37.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl37.Name = "LabelControl37"
        Me.ItemStoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemStoreName.Location = New System.Drawing.Point(10, 6)
        Me.ItemStoreName.Name = "ItemStoreName"
        Me.ItemStoreName.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl38.Location = New System.Drawing.Point(590, 39)
        Me.LabelControl38.Text = "الاسم التجاري"
        Me.LabelControl38.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl38.Name = "LabelControl38"
        Me.ItemSecondName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSecondName.Location = New System.Drawing.Point(10, 36)
        Me.ItemSecondName.Name = "ItemSecondName"
        Me.ItemSecondName.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl42.Location = New System.Drawing.Point(590, 69)
        Me.LabelControl42.Text = "الموديل"
        Me.LabelControl42.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl42.Name = "LabelControl42"
        Me.ItemModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemModel.Location = New System.Drawing.Point(10, 66)
        Me.ItemModel.Name = "ItemModel"
        Me.ItemModel.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl43.Location = New System.Drawing.Point(590, 99)
        Me.LabelControl43.Text = "رقم القطعة"
        Me.LabelControl43.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl43.Name = "LabelControl43"
        Me.ItemPartNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemPartNumber.Location = New System.Drawing.Point(10, 96)
        Me.ItemPartNumber.Name = "ItemPartNumber"
        Me.ItemPartNumber.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl40.Location = New System.Drawing.Point(590, 129)
        Me.LabelControl40.Text = "بيانات إضافية"
        Me.LabelControl40.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl40.Name = "LabelControl40"
        Me.ItemNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemNote.Location = New System.Drawing.Point(10, 126)
        Me.ItemNote.Name = "ItemNote"
        Me.ItemNote.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl39.Location = New System.Drawing.Point(590, 159)
        Me.LabelControl39.Text = "سنة الصنع"
        Me.LabelControl39.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl39.Name = "LabelControl39"
        Me.ItemMadeYear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemMadeYear.Location = New System.Drawing.Point(10, 156)
        Me.ItemMadeYear.Name = "ItemMadeYear"
        Me.ItemMadeYear.Size = New System.Drawing.Size(570, 24)
        Me.XtraTabPageMoreInfo.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.LabelControl37)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.ItemStoreName)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.LabelControl38)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.ItemSecondName)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.LabelControl42)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.ItemModel)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.LabelControl43)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.ItemPartNumber)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.LabelControl40)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.ItemNote)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.LabelControl39)
        Me.XtraTabPageMoreInfo.Controls.Add(Me.ItemMadeYear)
        Me.XtraTabPageMoreInfo.Name = "XtraTabPageMoreInfo"
        Me.XtraTabPageMoreInfo.Text = "بيانات إضافية"
        '
        'XtraTabPageMoreInfo_Gartefen
        '
        Me.LabelControl8.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl8.Text = "الرقم التجاري"
        Me.LabelControl8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl8.Name = "LabelControl8"
        Me.ItemAlraqmAltejary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAlraqmAltejary.Location = New System.Drawing.Point(10, 6)
        Me.ItemAlraqmAltejary.Name = "ItemAlraqmAltejary"
        Me.ItemAlraqmAltejary.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl12.Location = New System.Drawing.Point(590, 39)
        Me.LabelControl12.Text = "اسم السيارة"
        Me.LabelControl12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl12.Name = "LabelControl12"
        Me.ItemCarName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCarName.Location = New System.Drawing.Point(10, 36)
        Me.ItemCarName.Name = "ItemCarName"
        Me.ItemCarName.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl13.Location = New System.Drawing.Point(590, 69)
        Me.LabelControl13.Text = "موديل السيارة"
        Me.LabelControl13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl13.Name = "LabelControl13"
        Me.ItemCarModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCarModel.Location = New System.Drawing.Point(10, 66)
        Me.ItemCarModel.Name = "ItemCarModel"
        Me.ItemCarModel.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl14.Location = New System.Drawing.Point(590, 99)
        Me.LabelControl14.Text = "نوع الزجاج"
        Me.LabelControl14.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl14.Name = "LabelControl14"
        Me.ItemGlassType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemGlassType.Location = New System.Drawing.Point(10, 96)
        Me.ItemGlassType.Name = "ItemGlassType"
        Me.ItemGlassType.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl16.Location = New System.Drawing.Point(590, 129)
        Me.LabelControl16.Text = "لون الزجاج"
        Me.LabelControl16.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl16.Name = "LabelControl16"
        Me.ItemGlassColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemGlassColor.Location = New System.Drawing.Point(10, 126)
        Me.ItemGlassColor.Name = "ItemGlassColor"
        Me.ItemGlassColor.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl17.Location = New System.Drawing.Point(590, 159)
        Me.LabelControl17.Text = "المقاس"
        Me.LabelControl17.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl17.Name = "LabelControl17"
        Me.ItemAlmaqas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAlmaqas.Location = New System.Drawing.Point(10, 156)
        Me.ItemAlmaqas.Name = "ItemAlmaqas"
        Me.ItemAlmaqas.Size = New System.Drawing.Size(570, 24)
        Me.XtraTabPageMoreInfo_Gartefen.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.LabelControl8)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.ItemAlraqmAltejary)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.LabelControl12)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.ItemCarName)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.LabelControl13)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.ItemCarModel)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.LabelControl14)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.ItemGlassType)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.LabelControl16)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.ItemGlassColor)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.LabelControl17)
        Me.XtraTabPageMoreInfo_Gartefen.Controls.Add(Me.ItemAlmaqas)
        Me.XtraTabPageMoreInfo_Gartefen.Name = "XtraTabPageMoreInfo_Gartefen"
        Me.XtraTabPageMoreInfo_Gartefen.Text = "الزجاج"
        '
        'XtraTabPageMoreInfo_Car
        '
        Me.LabelControl24.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl24.Text = "رقم الهيكل"
        Me.LabelControl24.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl24.Name = "LabelControl24"
        Me.CarIDNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarIDNo.Location = New System.Drawing.Point(10, 6)
        Me.CarIDNo.Name = "CarIDNo"
        Me.CarIDNo.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl25.Location = New System.Drawing.Point(590, 39)
        Me.LabelControl25.Text = "بيانات إضافية"
        Me.LabelControl25.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl25.Name = "LabelControl25"
        Me.CarMoreInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarMoreInfo.Location = New System.Drawing.Point(10, 36)
        Me.CarMoreInfo.Name = "CarMoreInfo"
        Me.CarMoreInfo.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl26.Location = New System.Drawing.Point(590, 69)
        Me.LabelControl26.Text = "سنة الصنع"
        Me.LabelControl26.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl26.Name = "LabelControl26"
        Me.CarYearMade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarYearMade.Location = New System.Drawing.Point(10, 66)
        Me.CarYearMade.Name = "CarYearMade"
        Me.CarYearMade.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl27.Location = New System.Drawing.Point(590, 99)
        Me.LabelControl27.Text = "بلد الصنع"
        Me.LabelControl27.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl27.Name = "LabelControl27"
        Me.CarCountry.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarCountry.Location = New System.Drawing.Point(10, 96)
        Me.CarCountry.Name = "CarCountry"
        Me.CarCountry.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl28.Location = New System.Drawing.Point(590, 129)
        Me.LabelControl28.Text = "لون السيارة"
        Me.LabelControl28.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl28.Name = "LabelControl28"
        Me.CarColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarColor.Location = New System.Drawing.Point(10, 126)
        Me.CarColor.Name = "CarColor"
        Me.CarColor.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl29.Location = New System.Drawing.Point(590, 159)
        Me.LabelControl29.Text = "قراءة العداد"
        Me.LabelControl29.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl29.Name = "LabelControl29"
        Me.CarMeter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarMeter.Location = New System.Drawing.Point(10, 156)
        Me.CarMeter.Name = "CarMeter"
        Me.CarMeter.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl30.Location = New System.Drawing.Point(590, 189)
        Me.LabelControl30.Name = "LabelControl30"
        Me.LabelControl30.Text = "مصروفات المركبة"
        Me.LabelControl30.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarMasrofNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarMasrofNote.Location = New System.Drawing.Point(10, 186)
        Me.CarMasrofNote.Name = "CarMasrofNote"
        Me.CarMasrofNote.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl31.Location = New System.Drawing.Point(590, 219)
        Me.LabelControl31.Text = "بيانات المحرك"
        Me.LabelControl31.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl31.Name = "LabelControl31"
        Me.CarEngine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarEngine.Location = New System.Drawing.Point(10, 216)
        Me.CarEngine.Name = "CarEngine"
        Me.CarEngine.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl33.Location = New System.Drawing.Point(590, 249)
        Me.LabelControl33.Name = "LabelControl33"
        Me.LabelControl33.Text = "ناقل الحركة"
        Me.LabelControl33.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemGearBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemGearBox.Location = New System.Drawing.Point(10, 246)
        Me.ItemGearBox.Name = "ItemGearBox"
        Me.ItemGearBox.Size = New System.Drawing.Size(570, 24)
        Me.CarStore.Location = New System.Drawing.Point(10, 276)
        Me.CarStore.Name = "CarStore"
        Me.CarStore.Properties.Caption = "عرض السيارة"
        Me.CarStore.Size = New System.Drawing.Size(720, 24)
        Me.CarStoreName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarStoreName.Location = New System.Drawing.Point(10, 30)
        Me.CarStoreName.Name = "CarStoreName"
        Me.CarStoreName.Size = New System.Drawing.Size(550, 24)
        Me.CarStoreDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarStoreDate.Location = New System.Drawing.Point(10, 60)
        Me.CarStoreDate.Name = "CarStoreDate"
        Me.CarStoreDate.Size = New System.Drawing.Size(550, 24)
        Me.CarHajezName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarHajezName.Location = New System.Drawing.Point(10, 90)
        Me.CarHajezName.Name = "CarHajezName"
        Me.CarHajezName.Size = New System.Drawing.Size(550, 24)
        Me.CarHajezDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarHajezDate.Location = New System.Drawing.Point(10, 120)
        Me.CarHajezDate.Name = "CarHajezDate"
        Me.CarHajezDate.Size = New System.Drawing.Size(550, 24)
        Me.CarSaleName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarSaleName.Location = New System.Drawing.Point(10, 150)
        Me.CarSaleName.Name = "CarSaleName"
        Me.CarSaleName.Size = New System.Drawing.Size(550, 24)
        Me.CarSaleDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CarSaleDate.Location = New System.Drawing.Point(10, 180)
        Me.CarSaleDate.Name = "CarSaleDate"
        Me.CarSaleDate.Size = New System.Drawing.Size(550, 24)
        Me.CarHajez.Location = New System.Drawing.Point(10, 210)
        Me.CarHajez.Name = "CarHajez"
        Me.CarHajez.Properties.Caption = "حجز السيارة"
        Me.CarHajez.Size = New System.Drawing.Size(700, 24)
        Me.CarSale.Location = New System.Drawing.Point(10, 240)
        Me.CarSale.Name = "CarSale"
        Me.CarSale.Properties.Caption = "بيع السيارة"
        Me.CarSale.Size = New System.Drawing.Size(700, 24)
        Me.GroupControl6.Size = New System.Drawing.Size(720, 276)
        Me.GroupControl6.Controls.Add(Me.CarStoreName)
        Me.GroupControl6.Controls.Add(Me.CarStoreDate)
        Me.GroupControl6.Controls.Add(Me.CarHajezName)
        Me.GroupControl6.Controls.Add(Me.CarHajezDate)
        Me.GroupControl6.Controls.Add(Me.CarSaleName)
        Me.GroupControl6.Controls.Add(Me.CarSaleDate)
        Me.GroupControl6.Controls.Add(Me.CarHajez)
        Me.GroupControl6.Controls.Add(Me.CarSale)
        Me.GroupControl6.Location = New System.Drawing.Point(10, 306)
        Me.GroupControl6.Name = "GroupControl6"
        Me.XtraTabPageMoreInfo_Car.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl24)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarIDNo)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl25)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarMoreInfo)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl26)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarYearMade)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl27)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarCountry)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl28)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarColor)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl29)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarMeter)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl30)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarMasrofNote)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl31)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarEngine)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.LabelControl33)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.ItemGearBox)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.CarStore)
        Me.XtraTabPageMoreInfo_Car.Controls.Add(Me.GroupControl6)
        Me.XtraTabPageMoreInfo_Car.Name = "XtraTabPageMoreInfo_Car"
        Me.XtraTabPageMoreInfo_Car.Text = "السيارة"
        '
        'XtraTabPageMoreInfo_Resturant
        '
        Me.LabelControl22.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Text = "طابعة البار"
        Me.LabelControl22.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemBarPrinter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemBarPrinter.Location = New System.Drawing.Point(10, 6)
        Me.ItemBarPrinter.Name = "ItemBarPrinter"
        Me.ItemBarPrinter.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl21.Location = New System.Drawing.Point(590, 39)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Text = "طابعة الطلبية"
        Me.LabelControl21.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemTalabyaPrinter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemTalabyaPrinter.Location = New System.Drawing.Point(10, 36)
        Me.ItemTalabyaPrinter.Name = "ItemTalabyaPrinter"
        Me.ItemTalabyaPrinter.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl23.Location = New System.Drawing.Point(590, 69)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl23.Text = "تنبيه الصنف"
        Me.LabelControl23.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemWarning.Location = New System.Drawing.Point(10, 66)
        Me.ItemWarning.Name = "ItemWarning"
        Me.ItemWarning.Size = New System.Drawing.Size(570, 60)
        Me.LabelItemPrinterHint.Location = New System.Drawing.Point(10, 135)
        Me.LabelItemPrinterHint.Name = "LabelItemPrinterHint"
        Me.XtraTabPageMoreInfo_Resturant.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.LabelControl22)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.ItemBarPrinter)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.LabelControl21)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.ItemTalabyaPrinter)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.LabelControl23)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.ItemWarning)
        Me.XtraTabPageMoreInfo_Resturant.Controls.Add(Me.LabelItemPrinterHint)
        Me.XtraTabPageMoreInfo_Resturant.Name = "XtraTabPageMoreInfo_Resturant"
        Me.XtraTabPageMoreInfo_Resturant.Text = "الطابعات"
        '
        'XtraTabPageGift
        '
        Me.ItemIDGift.Location = New System.Drawing.Point(10, 30)
        Me.ItemIDGift.Name = "ItemIDGift"
        Me.ItemIDGift.Size = New System.Drawing.Size(60, 22)
        Me.ItemIDGift.Visible = False
        Me.IDNumberGift.Location = New System.Drawing.Point(10, 30)
        Me.IDNumberGift.Name = "IDNumberGift"
        Me.IDNumberGift.Size = New System.Drawing.Size(60, 22)
        Me.IDNumberGift.Visible = False
        Me.LabelControl10.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Text = "اسم الصنف"
        Me.LabelControl10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemNameGift.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemNameGift.Location = New System.Drawing.Point(10, 30)
        Me.ItemNameGift.Name = "ItemNameGift"
        Me.ItemNameGift.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl15.Location = New System.Drawing.Point(570, 63)
        Me.LabelControl15.Name = "LabelControl15"
        Me.ItemKmiaToGift.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKmiaToGift.Location = New System.Drawing.Point(10, 60)
        Me.ItemKmiaToGift.Name = "ItemKmiaToGift"
        Me.ItemKmiaToGift.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl20.Location = New System.Drawing.Point(570, 93)
        Me.LabelControl20.Name = "LabelControl20"
        Me.ItemKmiaGift.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKmiaGift.Location = New System.Drawing.Point(10, 90)
        Me.ItemKmiaGift.Name = "ItemKmiaGift"
        Me.ItemKmiaGift.Size = New System.Drawing.Size(550, 24)
        Me.BtnSearchItemGift.Location = New System.Drawing.Point(10, 120)
        Me.BtnSearchItemGift.Name = "BtnSearchItemGift"
        Me.BtnSearchItemGift.Text = "بحث الأصناف"
        Me.BtnSearchItemGift.Size = New System.Drawing.Size(104, 28)
        Me.BtnGiftNew.Location = New System.Drawing.Point(120, 120)
        Me.BtnGiftNew.Name = "BtnGiftNew"
        Me.BtnGiftNew.Text = "إنشاء"
        Me.BtnGiftNew.Size = New System.Drawing.Size(104, 28)
        Me.BtnSaveGift.Location = New System.Drawing.Point(230, 120)
        Me.BtnSaveGift.Name = "BtnSaveGift"
        Me.BtnSaveGift.Text = "حفظ"
        Me.BtnSaveGift.Size = New System.Drawing.Size(104, 28)
        Me.BtnDeleteGift.Location = New System.Drawing.Point(340, 120)
        Me.BtnDeleteGift.Name = "BtnDeleteGift"
        Me.BtnDeleteGift.Text = "حذف"
        Me.BtnDeleteGift.Size = New System.Drawing.Size(104, 28)
        Me.GroupControl17.Size = New System.Drawing.Size(720, 162)
        Me.GroupControl17.Controls.Add(Me.ItemIDGift)
        Me.GroupControl17.Controls.Add(Me.IDNumberGift)
        Me.GroupControl17.Controls.Add(Me.LabelControl10)
        Me.GroupControl17.Controls.Add(Me.ItemNameGift)
        Me.GroupControl17.Controls.Add(Me.LabelControl15)
        Me.GroupControl17.Controls.Add(Me.ItemKmiaToGift)
        Me.GroupControl17.Controls.Add(Me.LabelControl20)
        Me.GroupControl17.Controls.Add(Me.ItemKmiaGift)
        Me.GroupControl17.Controls.Add(Me.BtnSearchItemGift)
        Me.GroupControl17.Controls.Add(Me.BtnGiftNew)
        Me.GroupControl17.Controls.Add(Me.BtnSaveGift)
        Me.GroupControl17.Controls.Add(Me.BtnDeleteGift)
        Me.GroupControl17.Location = New System.Drawing.Point(10, 6)
        Me.GroupControl17.Name = "GroupControl17"
        Me.GridControl7.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl7.Location = New System.Drawing.Point(10, 174)
        Me.GridControl7.Name = "GridControl7"
        Me.GridControl7.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageGift.Controls.Add(Me.GroupControl17)
        Me.XtraTabPageGift.Controls.Add(Me.GridControl7)
        Me.XtraTabPageGift.Name = "XtraTabPageGift"
        Me.XtraTabPageGift.Text = "الهدايا"
        '
        'XtraTabPageItemNisba
        '
        Me.GridControlItemNisba.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControlItemNisba.Location = New System.Drawing.Point(10, 6)
        Me.GridControlItemNisba.Name = "GridControlItemNisba"
        Me.GridControlItemNisba.Size = New System.Drawing.Size(720, 220)
        Me.XtraTabPageItemNisba.Controls.Add(Me.GridControlItemNisba)
        Me.XtraTabPageItemNisba.Name = "XtraTabPageItemNisba"
        Me.XtraTabPageItemNisba.Text = "نسبة الصنف"
        '
        'XtraTabPageDamg
        '
        Me.LabelControl52.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl52.Name = "LabelControl52"
        Me.LabelControl52.Text = "رقم الصنف"
        Me.LabelControl52.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID_Ori.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID_Ori.Location = New System.Drawing.Point(10, 6)
        Me.ItemID_Ori.Name = "ItemID_Ori"
        Me.ItemID_Ori.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl53.Location = New System.Drawing.Point(590, 39)
        Me.LabelControl53.Name = "LabelControl53"
        Me.LabelControl53.Text = "اسم الصنف"
        Me.LabelControl53.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName_Ori.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName_Ori.Location = New System.Drawing.Point(10, 36)
        Me.ItemName_Ori.Name = "ItemName_Ori"
        Me.ItemName_Ori.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl58.Location = New System.Drawing.Point(590, 69)
        Me.LabelControl58.Name = "LabelControl58"
        Me.LabelControl58.Text = "رقم الصنف"
        Me.LabelControl58.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID_Dameg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID_Dameg.Location = New System.Drawing.Point(10, 66)
        Me.ItemID_Dameg.Name = "ItemID_Dameg"
        Me.ItemID_Dameg.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl59.Location = New System.Drawing.Point(590, 99)
        Me.LabelControl59.Name = "LabelControl59"
        Me.LabelControl59.Text = "اسم الصنف"
        Me.LabelControl59.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName_Damag.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName_Damag.Location = New System.Drawing.Point(10, 96)
        Me.ItemName_Damag.Name = "ItemName_Damag"
        Me.ItemName_Damag.Size = New System.Drawing.Size(570, 24)
        Me.BtnSearchItem_Ori.Location = New System.Drawing.Point(10, 126)
        Me.BtnSearchItem_Ori.Name = "BtnSearchItem_Ori"
        Me.BtnSearchItem_Ori.Text = "بحث الأصناف"
        Me.BtnSearchItem_Ori.Size = New System.Drawing.Size(104, 28)
        Me.BtnSearchItem_Dameg.Location = New System.Drawing.Point(120, 126)
        Me.BtnSearchItem_Dameg.Name = "BtnSearchItem_Dameg"
        Me.BtnSearchItem_Dameg.Text = "بحث الأصناف"
        Me.BtnSearchItem_Dameg.Size = New System.Drawing.Size(104, 28)
        Me.BtnNew_Dameg.Location = New System.Drawing.Point(230, 126)
        Me.BtnNew_Dameg.Name = "BtnNew_Dameg"
        Me.BtnNew_Dameg.Text = "إنشاء"
        Me.BtnNew_Dameg.Size = New System.Drawing.Size(104, 28)
        Me.BtnSave_Dameg.Location = New System.Drawing.Point(340, 126)
        Me.BtnSave_Dameg.Name = "BtnSave_Dameg"
        Me.BtnSave_Dameg.Text = "الدمج"
        Me.BtnSave_Dameg.Size = New System.Drawing.Size(104, 28)
        Me.XtraTabPageDamg.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageDamg.Controls.Add(Me.LabelControl52)
        Me.XtraTabPageDamg.Controls.Add(Me.ItemID_Ori)
        Me.XtraTabPageDamg.Controls.Add(Me.LabelControl53)
        Me.XtraTabPageDamg.Controls.Add(Me.ItemName_Ori)
        Me.XtraTabPageDamg.Controls.Add(Me.LabelControl58)
        Me.XtraTabPageDamg.Controls.Add(Me.ItemID_Dameg)
        Me.XtraTabPageDamg.Controls.Add(Me.LabelControl59)
        Me.XtraTabPageDamg.Controls.Add(Me.ItemName_Damag)
        Me.XtraTabPageDamg.Controls.Add(Me.BtnSearchItem_Ori)
        Me.XtraTabPageDamg.Controls.Add(Me.BtnSearchItem_Dameg)
        Me.XtraTabPageDamg.Controls.Add(Me.BtnNew_Dameg)
        Me.XtraTabPageDamg.Controls.Add(Me.BtnSave_Dameg)
        Me.XtraTabPageDamg.Name = "XtraTabPageDamg"
        Me.XtraTabPageDamg.Text = "دمج الصنفين"
        '
        'XtraTabPageImage
        '
        Me.BtnItemFolder.Location = New System.Drawing.Point(10, 6)
        Me.BtnItemFolder.Name = "BtnItemFolder"
        Me.BtnItemFolder.Size = New System.Drawing.Size(104, 28)
        Me.BtnSaveImage.Location = New System.Drawing.Point(120, 6)
        Me.BtnSaveImage.Name = "BtnSaveImage"
        Me.BtnSaveImage.Text = "حفظ"
        Me.BtnSaveImage.Size = New System.Drawing.Size(104, 28)
        Me.BtnDeleteImage.Location = New System.Drawing.Point(230, 6)
        Me.BtnDeleteImage.Name = "BtnDeleteImage"
        Me.BtnDeleteImage.Text = "حذف"
        Me.BtnDeleteImage.Size = New System.Drawing.Size(104, 28)
        Me.ItemImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemImage.Location = New System.Drawing.Point(10, 30)
        Me.ItemImage.Name = "ItemImage"
        Me.ItemImage.Size = New System.Drawing.Size(550, 60)
        Me.GroupControl5.Size = New System.Drawing.Size(720, 102)
        Me.GroupControl5.Controls.Add(Me.ItemImage)
        Me.GroupControl5.Location = New System.Drawing.Point(10, 42)
        Me.GroupControl5.Name = "GroupControl5"
        Me.XtraTabPageImage.Size = New System.Drawing.Size(740, 240)
        Me.XtraTabPageImage.Controls.Add(Me.BtnItemFolder)
        Me.XtraTabPageImage.Controls.Add(Me.BtnSaveImage)
        Me.XtraTabPageImage.Controls.Add(Me.BtnDeleteImage)
        Me.XtraTabPageImage.Controls.Add(Me.GroupControl5)
        Me.XtraTabPageImage.Name = "XtraTabPageImage"
        Me.XtraTabPageImage.Text = "صورة الصنف"
        '
        'XtraTabPageStoreOnline
        '
        Me.XtraTabPageStoreOnline.Name = "XtraTabPageStoreOnline"
        Me.XtraTabPageStoreOnline.Text = "المتجر"
        '
        'XtraTabPageSolteNixMontajInfo
        '
        Me.LabelControl41.Location = New System.Drawing.Point(590, 9)
        Me.LabelControl41.Text = "اسم الحساب"
        Me.LabelControl41.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl41.Name = "LabelControl41"
        Me.ItemTreeName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemTreeName.Location = New System.Drawing.Point(10, 6)
        Me.ItemTreeName.Name = "ItemTreeName"
        Me.ItemTreeName.Size = New System.Drawing.Size(570, 24)
        Me.ItemTreeID.Location = New System.Drawing.Point(10, 36)
        Me.ItemTreeID.Name = "ItemTreeID"
        Me.ItemTreeID.Size = New System.Drawing.Size(60, 22)
        Me.ItemTreeID.Visible = False
        Me.ItemID_2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID_2.Location = New System.Drawing.Point(10, 36)
        Me.ItemID_2.Name = "ItemID_2"
        Me.ItemID_2.Size = New System.Drawing.Size(570, 24)
        Me.ItemName_2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName_2.Location = New System.Drawing.Point(10, 66)
        Me.ItemName_2.Name = "ItemName_2"
        Me.ItemName_2.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl45.Location = New System.Drawing.Point(590, 99)
        Me.LabelControl45.Text = "التظليع"
        Me.LabelControl45.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl45.Name = "LabelControl45"
        Me.ItemTadlee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemTadlee.Location = New System.Drawing.Point(10, 96)
        Me.ItemTadlee.Name = "ItemTadlee"
        Me.ItemTadlee.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl46.Location = New System.Drawing.Point(590, 129)
        Me.LabelControl46.Text = "صنف المنتج"
        Me.LabelControl46.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl46.Name = "LabelControl46"
        Me.ItemSenf.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSenf.Location = New System.Drawing.Point(10, 126)
        Me.ItemSenf.Name = "ItemSenf"
        Me.ItemSenf.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl47.Location = New System.Drawing.Point(590, 159)
        Me.LabelControl47.Text = "الفورمة"
        Me.LabelControl47.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl47.Name = "LabelControl47"
        Me.ItemForma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemForma.Location = New System.Drawing.Point(10, 156)
        Me.ItemForma.Name = "ItemForma"
        Me.ItemForma.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl54.Location = New System.Drawing.Point(590, 189)
        Me.LabelControl54.Text = "العدد في الفورمة"
        Me.LabelControl54.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl54.Name = "LabelControl54"
        Me.ItemAdadInForma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAdadInForma.Location = New System.Drawing.Point(10, 186)
        Me.ItemAdadInForma.Name = "ItemAdadInForma"
        Me.ItemAdadInForma.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl56.Location = New System.Drawing.Point(590, 219)
        Me.LabelControl56.Text = "المساحة"
        Me.LabelControl56.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl56.Name = "LabelControl56"
        Me.ItemMasaha.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemMasaha.Location = New System.Drawing.Point(10, 216)
        Me.ItemMasaha.Name = "ItemMasaha"
        Me.ItemMasaha.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl57.Location = New System.Drawing.Point(10, 249)
        Me.LabelControl57.Name = "LabelControl57"
        Me.LabelControl55.Location = New System.Drawing.Point(10, 273)
        Me.LabelControl55.Name = "LabelControl55"
        Me.ItemKham1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKham1.Location = New System.Drawing.Point(10, 30)
        Me.ItemKham1.Name = "ItemKham1"
        Me.ItemKham1.Size = New System.Drawing.Size(550, 24)
        Me.GroupControl7.Size = New System.Drawing.Size(720, 66)
        Me.GroupControl7.Controls.Add(Me.ItemKham1)
        Me.GroupControl7.Location = New System.Drawing.Point(10, 294)
        Me.GroupControl7.Name = "GroupControl7"
        Me.ItemKham2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKham2.Location = New System.Drawing.Point(10, 30)
        Me.ItemKham2.Name = "ItemKham2"
        Me.ItemKham2.Size = New System.Drawing.Size(550, 24)
        Me.GroupControl8.Size = New System.Drawing.Size(720, 66)
        Me.GroupControl8.Controls.Add(Me.ItemKham2)
        Me.GroupControl8.Location = New System.Drawing.Point(10, 366)
        Me.GroupControl8.Name = "GroupControl8"
        Me.LabelControl44.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl44.Text = "خام الزقزاق"
        Me.LabelControl44.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl44.Name = "LabelControl44"
        Me.ItemKham3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKham3.Location = New System.Drawing.Point(10, 30)
        Me.ItemKham3.Name = "ItemKham3"
        Me.ItemKham3.Size = New System.Drawing.Size(550, 24)
        Me.GroupControl9.Size = New System.Drawing.Size(720, 66)
        Me.GroupControl9.Controls.Add(Me.LabelControl44)
        Me.GroupControl9.Controls.Add(Me.ItemKham3)
        Me.GroupControl9.Location = New System.Drawing.Point(10, 438)
        Me.GroupControl9.Name = "GroupControl9"
        Me.ItemKham1Wazn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKham1Wazn.Location = New System.Drawing.Point(10, 30)
        Me.ItemKham1Wazn.Name = "ItemKham1Wazn"
        Me.ItemKham1Wazn.Size = New System.Drawing.Size(550, 24)
        Me.ItemKham2Wazn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKham2Wazn.Location = New System.Drawing.Point(10, 60)
        Me.ItemKham2Wazn.Name = "ItemKham2Wazn"
        Me.ItemKham2Wazn.Size = New System.Drawing.Size(550, 24)
        Me.ItemKham3Wazn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKham3Wazn.Location = New System.Drawing.Point(10, 90)
        Me.ItemKham3Wazn.Name = "ItemKham3Wazn"
        Me.ItemKham3Wazn.Size = New System.Drawing.Size(550, 24)
        Me.GroupControl14.Size = New System.Drawing.Size(720, 126)
        Me.GroupControl14.Controls.Add(Me.ItemKham1Wazn)
        Me.GroupControl14.Controls.Add(Me.ItemKham2Wazn)
        Me.GroupControl14.Controls.Add(Me.ItemKham3Wazn)
        Me.GroupControl14.Location = New System.Drawing.Point(10, 510)
        Me.GroupControl14.Name = "GroupControl14"
        Me.LabelControl48.Location = New System.Drawing.Point(10, 33)
        Me.LabelControl48.Name = "LabelControl48"
        Me.ItemAlertefa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAlertefa.Location = New System.Drawing.Point(10, 30)
        Me.ItemAlertefa.Name = "ItemAlertefa"
        Me.ItemAlertefa.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl11.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl11.Controls.Add(Me.ItemAlertefa)
        Me.GroupControl11.Location = New System.Drawing.Point(10, 54)
        Me.GroupControl11.Name = "GroupControl11"
        Me.ItemAlard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAlard.Location = New System.Drawing.Point(10, 30)
        Me.ItemAlard.Name = "ItemAlard"
        Me.ItemAlard.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl12.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl12.Controls.Add(Me.ItemAlard)
        Me.GroupControl12.Location = New System.Drawing.Point(10, 126)
        Me.GroupControl12.Name = "GroupControl12"
        Me.ItemAltol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAltol.Location = New System.Drawing.Point(10, 30)
        Me.ItemAltol.Name = "ItemAltol"
        Me.ItemAltol.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl13.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl13.Controls.Add(Me.ItemAltol)
        Me.GroupControl13.Location = New System.Drawing.Point(10, 198)
        Me.GroupControl13.Name = "GroupControl13"
        Me.GroupCysarex.Size = New System.Drawing.Size(720, 276)
        Me.GroupCysarex.Controls.Add(Me.LabelControl48)
        Me.GroupCysarex.Controls.Add(Me.GroupControl11)
        Me.GroupCysarex.Controls.Add(Me.GroupControl12)
        Me.GroupCysarex.Controls.Add(Me.GroupControl13)
        Me.GroupCysarex.Location = New System.Drawing.Point(10, 642)
        Me.GroupCysarex.Name = "GroupCysarex"
        Me.LabelControl49.Location = New System.Drawing.Point(10, 33)
        Me.LabelControl49.Name = "LabelControl49"
        Me.ItemSharehaAlard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSharehaAlard.Location = New System.Drawing.Point(10, 30)
        Me.ItemSharehaAlard.Name = "ItemSharehaAlard"
        Me.ItemSharehaAlard.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl15.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl15.Controls.Add(Me.ItemSharehaAlard)
        Me.GroupControl15.Location = New System.Drawing.Point(10, 54)
        Me.GroupControl15.Name = "GroupControl15"
        Me.ItemSharehaAltol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSharehaAltol.Location = New System.Drawing.Point(10, 30)
        Me.ItemSharehaAltol.Name = "ItemSharehaAltol"
        Me.ItemSharehaAltol.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl16.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl16.Controls.Add(Me.ItemSharehaAltol)
        Me.GroupControl16.Location = New System.Drawing.Point(10, 126)
        Me.GroupControl16.Name = "GroupControl16"
        Me.GroupControl10.Size = New System.Drawing.Size(720, 204)
        Me.GroupControl10.Controls.Add(Me.LabelControl49)
        Me.GroupControl10.Controls.Add(Me.GroupControl15)
        Me.GroupControl10.Controls.Add(Me.GroupControl16)
        Me.GroupControl10.Location = New System.Drawing.Point(10, 924)
        Me.GroupControl10.Name = "GroupControl10"
        Me.LabelControl66.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl66.Text = "عدد ألوان الطباعة"
        Me.LabelControl66.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl66.Name = "LabelControl66"
        Me.ItemClolorCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemClolorCount.Location = New System.Drawing.Point(10, 30)
        Me.ItemClolorCount.Name = "ItemClolorCount"
        Me.ItemClolorCount.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl67.Location = New System.Drawing.Point(570, 63)
        Me.LabelControl67.Text = "الكلاشية"
        Me.LabelControl67.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl67.Name = "LabelControl67"
        Me.ItemKlasheh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemKlasheh.Location = New System.Drawing.Point(10, 60)
        Me.ItemKlasheh.Name = "ItemKlasheh"
        Me.ItemKlasheh.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl68.Location = New System.Drawing.Point(570, 93)
        Me.LabelControl68.Text = "بيانات التغليف"
        Me.LabelControl68.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl68.Name = "LabelControl68"
        Me.ItemTaglef.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemTaglef.Location = New System.Drawing.Point(10, 90)
        Me.ItemTaglef.Name = "ItemTaglef"
        Me.ItemTaglef.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl69.Location = New System.Drawing.Point(570, 123)
        Me.LabelControl69.Text = "بيانات النقل"
        Me.LabelControl69.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl69.Name = "LabelControl69"
        Me.ItemTransfer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemTransfer.Location = New System.Drawing.Point(10, 120)
        Me.ItemTransfer.Name = "ItemTransfer"
        Me.ItemTransfer.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl70.Location = New System.Drawing.Point(10, 153)
        Me.LabelControl70.Name = "LabelControl70"
        Me.MontajColor1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MontajColor1.Location = New System.Drawing.Point(10, 30)
        Me.MontajColor1.Name = "MontajColor1"
        Me.MontajColor1.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl32.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl32.Controls.Add(Me.MontajColor1)
        Me.GroupControl32.Location = New System.Drawing.Point(10, 174)
        Me.GroupControl32.Name = "GroupControl32"
        Me.MontajColor2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MontajColor2.Location = New System.Drawing.Point(10, 30)
        Me.MontajColor2.Name = "MontajColor2"
        Me.MontajColor2.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl33.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl33.Controls.Add(Me.MontajColor2)
        Me.GroupControl33.Location = New System.Drawing.Point(10, 246)
        Me.GroupControl33.Name = "GroupControl33"
        Me.MontajColor3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MontajColor3.Location = New System.Drawing.Point(10, 30)
        Me.MontajColor3.Name = "MontajColor3"
        Me.MontajColor3.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl34.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl34.Controls.Add(Me.MontajColor3)
        Me.GroupControl34.Location = New System.Drawing.Point(10, 318)
        Me.GroupControl34.Name = "GroupControl34"
        Me.MontajColor4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MontajColor4.Location = New System.Drawing.Point(10, 30)
        Me.MontajColor4.Name = "MontajColor4"
        Me.MontajColor4.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl35.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl35.Controls.Add(Me.MontajColor4)
        Me.GroupControl35.Location = New System.Drawing.Point(10, 390)
        Me.GroupControl35.Name = "GroupControl35"
        Me.MontajColor5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MontajColor5.Location = New System.Drawing.Point(10, 30)
        Me.MontajColor5.Name = "MontajColor5"
        Me.MontajColor5.Size = New System.Drawing.Size(530, 24)
        Me.GroupControl36.Size = New System.Drawing.Size(700, 66)
        Me.GroupControl36.Controls.Add(Me.MontajColor5)
        Me.GroupControl36.Location = New System.Drawing.Point(10, 462)
        Me.GroupControl36.Name = "GroupControl36"
        Me.GroupControl37.Location = New System.Drawing.Point(10, 534)
        Me.GroupControl37.Name = "GroupControl37"
        Me.GroupControl37.Size = New System.Drawing.Size(700, 36)
        Me.GroupControl38.Location = New System.Drawing.Point(10, 576)
        Me.GroupControl38.Name = "GroupControl38"
        Me.GroupControl38.Size = New System.Drawing.Size(700, 36)
        Me.GroupControlMontagPrint.Size = New System.Drawing.Size(720, 624)
        Me.GroupControlMontagPrint.Controls.Add(Me.LabelControl66)
        Me.GroupControlMontagPrint.Controls.Add(Me.ItemClolorCount)
        Me.GroupControlMontagPrint.Controls.Add(Me.LabelControl67)
        Me.GroupControlMontagPrint.Controls.Add(Me.ItemKlasheh)
        Me.GroupControlMontagPrint.Controls.Add(Me.LabelControl68)
        Me.GroupControlMontagPrint.Controls.Add(Me.ItemTaglef)
        Me.GroupControlMontagPrint.Controls.Add(Me.LabelControl69)
        Me.GroupControlMontagPrint.Controls.Add(Me.ItemTransfer)
        Me.GroupControlMontagPrint.Controls.Add(Me.LabelControl70)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl32)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl33)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl34)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl35)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl36)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl37)
        Me.GroupControlMontagPrint.Controls.Add(Me.GroupControl38)
        Me.GroupControlMontagPrint.Location = New System.Drawing.Point(10, 1134)
        Me.GroupControlMontagPrint.Name = "GroupControlMontagPrint"
        Me.XtraTabPageSolteNixMontajInfo.Size = New System.Drawing.Size(740, 680)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl41)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemTreeName)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemTreeID)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemID_2)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemName_2)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl45)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemTadlee)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl46)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemSenf)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl47)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemForma)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl54)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemAdadInForma)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl56)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.ItemMasaha)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl57)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.LabelControl55)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupControl7)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupControl8)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupControl9)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupControl14)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupCysarex)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupControl10)
        Me.XtraTabPageSolteNixMontajInfo.Controls.Add(Me.GroupControlMontagPrint)
        Me.XtraTabPageSolteNixMontajInfo.Name = "XtraTabPageSolteNixMontajInfo"
        Me.XtraTabPageSolteNixMontajInfo.Text = "منتج"
        '
        'XtraTabPageMain
        '
        Me.LabelControl1.Location = New System.Drawing.Point(590, 33)
        Me.LabelControl1.Text = "رقم الصنف"
        Me.LabelControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl1.Name = "LabelControl1"
        Me.ItemID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemID.Location = New System.Drawing.Point(10, 30)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Tag = "CLEAR"
        Me.ItemID.Size = New System.Drawing.Size(570, 24)
        Me.LabelItemCode.Location = New System.Drawing.Point(590, 63)
        Me.LabelItemCode.Text = "كود الصنف"
        Me.LabelItemCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemCode.Name = "LabelItemCode"
        Me.ItemCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCode.Location = New System.Drawing.Point(10, 60)
        Me.ItemCode.Name = "ItemCode"
        Me.ItemCode.Tag = "CLEAR"
        Me.ItemCode.Size = New System.Drawing.Size(570, 24)
        Me.LabelItemCodeSeries.Location = New System.Drawing.Point(590, 93)
        Me.LabelItemCodeSeries.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemCodeSeries.Name = "LabelItemCodeSeries"
        Me.LabelItemCodeSeries.Text = "تسلسل الأرقام"
        Me.ItemCodeSeriesName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCodeSeriesName.Location = New System.Drawing.Point(10, 90)
        Me.ItemCodeSeriesName.Name = "ItemCodeSeriesName"
        Me.ItemCodeSeriesName.Tag = "CLEAR"
        Me.ItemCodeSeriesName.Size = New System.Drawing.Size(570, 24)
        Me.ItemCodeSeriesID.Location = New System.Drawing.Point(10, 120)
        Me.ItemCodeSeriesID.Name = "ItemCodeSeriesID"
        Me.ItemCodeSeriesID.Tag = "CLEAR"
        Me.ItemCodeSeriesID.Size = New System.Drawing.Size(60, 22)
        Me.ItemCodeSeriesID.Visible = False
        Me.LabelItemCategory.Location = New System.Drawing.Point(590, 123)
        Me.LabelItemCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemCategory.Name = "LabelItemCategory"
        Me.LabelItemCategory.Text = "الفئة"
        Me.ItemCategoryName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCategoryName.Location = New System.Drawing.Point(10, 120)
        Me.ItemCategoryName.Name = "ItemCategoryName"
        Me.ItemCategoryName.Tag = "CLEAR"
        Me.ItemCategoryName.Size = New System.Drawing.Size(570, 24)
        Me.ItemCategoryID.Location = New System.Drawing.Point(10, 150)
        Me.ItemCategoryID.Name = "ItemCategoryID"
        Me.ItemCategoryID.Tag = "CLEAR"
        Me.ItemCategoryID.Size = New System.Drawing.Size(60, 22)
        Me.ItemCategoryID.Visible = False
        Me.LabelControl7.Location = New System.Drawing.Point(590, 153)
        Me.LabelControl7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Text = "المجموعة"
        Me.ItemFilterGroupName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemFilterGroupName.Location = New System.Drawing.Point(10, 150)
        Me.ItemFilterGroupName.Name = "ItemFilterGroupName"
        Me.ItemFilterGroupName.Tag = "CLEAR"
        Me.ItemFilterGroupName.Size = New System.Drawing.Size(570, 24)
        Me.ItemFilterGroupID.Location = New System.Drawing.Point(10, 180)
        Me.ItemFilterGroupID.Name = "ItemFilterGroupID"
        Me.ItemFilterGroupID.Tag = "CLEAR"
        Me.ItemFilterGroupID.Size = New System.Drawing.Size(60, 22)
        Me.ItemFilterGroupID.Visible = False
        Me.ItemFilterClassificationName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemFilterClassificationName.Location = New System.Drawing.Point(10, 180)
        Me.ItemFilterClassificationName.Name = "ItemFilterClassificationName"
        Me.ItemFilterClassificationName.Tag = "CLEAR"
        Me.ItemFilterClassificationName.Size = New System.Drawing.Size(570, 24)
        Me.ItemFilterClassificationID.Location = New System.Drawing.Point(10, 210)
        Me.ItemFilterClassificationID.Name = "ItemFilterClassificationID"
        Me.ItemFilterClassificationID.Tag = "CLEAR"
        Me.ItemFilterClassificationID.Size = New System.Drawing.Size(60, 22)
        Me.ItemFilterClassificationID.Visible = False
        Me.LabelControl5.Location = New System.Drawing.Point(590, 213)
        Me.LabelControl5.Text = "نوع الصنف"
        Me.LabelControl5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl5.Name = "LabelControl5"
        Me.ItemType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemType.Location = New System.Drawing.Point(10, 210)
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Tag = "CLEAR"
        Me.ItemType.Properties.Items.AddRange(New Object() {"صنف", "خدمة", "مواد خام", "منتج", "إضافات"})
        Me.ItemType.Size = New System.Drawing.Size(570, 24)
        Me.LabelControl2.Location = New System.Drawing.Point(590, 243)
        Me.LabelControl2.Text = "الوحدة"
        Me.LabelControl2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl2.Name = "LabelControl2"
        Me.DefultUnitName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DefultUnitName.Location = New System.Drawing.Point(10, 240)
        Me.DefultUnitName.Name = "DefultUnitName"
        Me.DefultUnitName.Tag = "CLEAR"
        Me.DefultUnitName.Size = New System.Drawing.Size(570, 24)
        Me.DefultUnitID.Location = New System.Drawing.Point(10, 270)
        Me.DefultUnitID.Name = "DefultUnitID"
        Me.DefultUnitID.Tag = "CLEAR"
        Me.DefultUnitID.Size = New System.Drawing.Size(60, 22)
        Me.DefultUnitID.Visible = False
        Me.LabelCurrName.Location = New System.Drawing.Point(590, 273)
        Me.LabelCurrName.Name = "LabelCurrName"
        Me.ItemCurrName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCurrName.Location = New System.Drawing.Point(10, 270)
        Me.ItemCurrName.Name = "ItemCurrName"
        Me.ItemCurrName.Tag = "CLEAR"
        Me.ItemCurrName.Size = New System.Drawing.Size(570, 24)
        Me.ItemCurrID.Location = New System.Drawing.Point(10, 300)
        Me.ItemCurrID.Name = "ItemCurrID"
        Me.ItemCurrID.Tag = "CLEAR"
        Me.ItemCurrID.Size = New System.Drawing.Size(60, 22)
        Me.ItemCurrID.Visible = False
        Me.ItemFullName.Location = New System.Drawing.Point(10, 303)
        Me.ItemFullName.Name = "ItemFullName"
        Me.CompanyMessage.Location = New System.Drawing.Point(10, 327)
        Me.CompanyMessage.Name = "CompanyMessage"
        Me.BtnCompanyMessage.Location = New System.Drawing.Point(10, 348)
        Me.BtnCompanyMessage.Name = "BtnCompanyMessage"
        Me.BtnCompanyMessage.Size = New System.Drawing.Size(104, 28)
        Me.ItemName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemName.Location = New System.Drawing.Point(10, 30)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Tag = "CLEAR"
        Me.ItemName.Size = New System.Drawing.Size(550, 60)
        Me.GroupControl18.Size = New System.Drawing.Size(720, 102)
        Me.GroupControl18.Controls.Add(Me.ItemName)
        Me.GroupControl18.Location = New System.Drawing.Point(10, 384)
        Me.GroupControl18.Name = "GroupControl18"
        Me.GroupControl18.Text = "اسم الصنف"
        Me.LabelItemCost.Location = New System.Drawing.Point(570, 33)
        Me.LabelItemCost.Text = "سعر التكلفة"
        Me.LabelItemCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemCost.Name = "LabelItemCost"
        Me.ItemCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemCost.Location = New System.Drawing.Point(10, 30)
        Me.ItemCost.Name = "ItemCost"
        Me.ItemCost.Tag = "CLEAR"
        Me.ItemCost.Size = New System.Drawing.Size(550, 24)
        Me.LabelItemSar.Location = New System.Drawing.Point(570, 63)
        Me.LabelItemSar.Text = "السعر الأول"
        Me.LabelItemSar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemSar.Name = "LabelItemSar"
        Me.ItemSar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSar.Location = New System.Drawing.Point(10, 60)
        Me.ItemSar.Name = "ItemSar"
        Me.ItemSar.Tag = "CLEAR"
        Me.ItemSar.Size = New System.Drawing.Size(550, 24)
        Me.LabelItemSarJ.Location = New System.Drawing.Point(570, 93)
        Me.LabelItemSarJ.Text = "السعر الثاني"
        Me.LabelItemSarJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemSarJ.Name = "LabelItemSarJ"
        Me.ItemSarJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSarJ.Location = New System.Drawing.Point(10, 90)
        Me.ItemSarJ.Name = "ItemSarJ"
        Me.ItemSarJ.Tag = "CLEAR"
        Me.ItemSarJ.Size = New System.Drawing.Size(550, 24)
        Me.LabelItemSarJJ.Location = New System.Drawing.Point(570, 123)
        Me.LabelItemSarJJ.Text = "السعر الثالث"
        Me.LabelItemSarJJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemSarJJ.Name = "LabelItemSarJJ"
        Me.ItemSarJJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSarJJ.Location = New System.Drawing.Point(10, 120)
        Me.ItemSarJJ.Name = "ItemSarJJ"
        Me.ItemSarJJ.Tag = "CLEAR"
        Me.ItemSarJJ.Size = New System.Drawing.Size(550, 24)
        Me.LabelItemLastSarShra.Location = New System.Drawing.Point(570, 153)
        Me.LabelItemLastSarShra.Text = "أخر سعر شراء"
        Me.LabelItemLastSarShra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemLastSarShra.Name = "LabelItemLastSarShra"
        Me.ItemLastSarShra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemLastSarShra.Location = New System.Drawing.Point(10, 150)
        Me.ItemLastSarShra.Name = "ItemLastSarShra"
        Me.ItemLastSarShra.Tag = "CLEAR"
        Me.ItemLastSarShra.Size = New System.Drawing.Size(550, 24)
        Me.BtnSetItemSar.Location = New System.Drawing.Point(10, 180)
        Me.BtnSetItemSar.Name = "BtnSetItemSar"
        Me.BtnSetItemSar.Size = New System.Drawing.Size(104, 28)
        Me.GroupControl2.Size = New System.Drawing.Size(720, 222)
        Me.GroupControl2.Controls.Add(Me.LabelItemCost)
        Me.GroupControl2.Controls.Add(Me.ItemCost)
        Me.GroupControl2.Controls.Add(Me.LabelItemSar)
        Me.GroupControl2.Controls.Add(Me.ItemSar)
        Me.GroupControl2.Controls.Add(Me.LabelItemSarJ)
        Me.GroupControl2.Controls.Add(Me.ItemSarJ)
        Me.GroupControl2.Controls.Add(Me.LabelItemSarJJ)
        Me.GroupControl2.Controls.Add(Me.ItemSarJJ)
        Me.GroupControl2.Controls.Add(Me.LabelItemLastSarShra)
        Me.GroupControl2.Controls.Add(Me.ItemLastSarShra)
        Me.GroupControl2.Controls.Add(Me.BtnSetItemSar)
        Me.GroupControl2.Location = New System.Drawing.Point(10, 492)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Text = "الأسعار"
        Me.LabelControl11.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl11.Text = "الرصيد"
        Me.LabelControl11.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl11.Name = "LabelControl11"
        Me.ItemMelsavel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemMelsavel.Location = New System.Drawing.Point(10, 30)
        Me.ItemMelsavel.Name = "ItemMelsavel"
        Me.ItemMelsavel.Tag = "CLEAR"
        Me.ItemMelsavel.Size = New System.Drawing.Size(550, 24)
        Me.LabelItemMelsavelLow.Location = New System.Drawing.Point(570, 63)
        Me.LabelItemMelsavelLow.Name = "LabelItemMelsavelLow"
        Me.ItemMelsavelLow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemMelsavelLow.Location = New System.Drawing.Point(10, 60)
        Me.ItemMelsavelLow.Name = "ItemMelsavelLow"
        Me.ItemMelsavelLow.Tag = "CLEAR"
        Me.ItemMelsavelLow.Size = New System.Drawing.Size(550, 24)
        Me.LabelControl4.Location = New System.Drawing.Point(570, 93)
        Me.LabelControl4.Text = "الوصف"
        Me.LabelControl4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl4.Name = "LabelControl4"
        Me.ItemAlwasf.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemAlwasf.Location = New System.Drawing.Point(10, 90)
        Me.ItemAlwasf.Name = "ItemAlwasf"
        Me.ItemAlwasf.Tag = "CLEAR"
        Me.ItemAlwasf.Size = New System.Drawing.Size(550, 60)
        Me.ItemHasSlahia.Location = New System.Drawing.Point(10, 156)
        Me.ItemHasSlahia.Name = "ItemHasSlahia"
        Me.ItemHasSlahia.Properties.OnText = "يتبع الصلاحية"
        Me.ItemHasSlahia.Properties.OffText = "يتبع الصلاحية"
        Me.ItemHasSlahia.Tag = "CLEAR"
        Me.ItemHasSlahia.Size = New System.Drawing.Size(700, 24)
        Me.ItemHasSerialNumber.Location = New System.Drawing.Point(10, 186)
        Me.ItemHasSerialNumber.Name = "ItemHasSerialNumber"
        Me.ItemHasSerialNumber.Properties.OnText = "له رقم تسلسلي"
        Me.ItemHasSerialNumber.Properties.OffText = "له رقم تسلسلي"
        Me.ItemHasSerialNumber.Tag = "CLEAR"
        Me.ItemHasSerialNumber.Size = New System.Drawing.Size(700, 24)
        Me.ItemStopPay.Location = New System.Drawing.Point(10, 216)
        Me.ItemStopPay.Name = "ItemStopPay"
        Me.ItemStopPay.Properties.OnText = "إيقاف البيع"
        Me.ItemStopPay.Properties.OffText = "إيقاف البيع"
        Me.ItemStopPay.Tag = "CLEAR"
        Me.ItemStopPay.Size = New System.Drawing.Size(700, 24)
        Me.ItemStopHaraka.Location = New System.Drawing.Point(10, 246)
        Me.ItemStopHaraka.Name = "ItemStopHaraka"
        Me.ItemStopHaraka.Properties.OnText = "إيقاف حركة الصنف"
        Me.ItemStopHaraka.Properties.OffText = "إيقاف حركة الصنف"
        Me.ItemStopHaraka.Tag = "CLEAR"
        Me.ItemStopHaraka.Size = New System.Drawing.Size(700, 24)
        Me.HideItem.Location = New System.Drawing.Point(10, 276)
        Me.HideItem.Name = "HideItem"
        Me.HideItem.Properties.OnText = "مخفي"
        Me.HideItem.Properties.OffText = "مخفي"
        Me.HideItem.Tag = "CLEAR"
        Me.HideItem.Size = New System.Drawing.Size(700, 24)
        Me.GroupControl4.Size = New System.Drawing.Size(720, 312)
        Me.GroupControl4.Controls.Add(Me.LabelControl11)
        Me.GroupControl4.Controls.Add(Me.ItemMelsavel)
        Me.GroupControl4.Controls.Add(Me.LabelItemMelsavelLow)
        Me.GroupControl4.Controls.Add(Me.ItemMelsavelLow)
        Me.GroupControl4.Controls.Add(Me.LabelControl4)
        Me.GroupControl4.Controls.Add(Me.ItemAlwasf)
        Me.GroupControl4.Controls.Add(Me.ItemHasSlahia)
        Me.GroupControl4.Controls.Add(Me.ItemHasSerialNumber)
        Me.GroupControl4.Controls.Add(Me.ItemStopPay)
        Me.GroupControl4.Controls.Add(Me.ItemStopHaraka)
        Me.GroupControl4.Controls.Add(Me.HideItem)
        Me.GroupControl4.Location = New System.Drawing.Point(10, 720)
        Me.GroupControl4.Name = "GroupControl4"
        Me.LabelControl3.Location = New System.Drawing.Point(570, 33)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Text = "الباركود"
        Me.LabelControl3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtItemBarcode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtItemBarcode.Location = New System.Drawing.Point(10, 30)
        Me.TxtItemBarcode.Name = "TxtItemBarcode"
        Me.TxtItemBarcode.Size = New System.Drawing.Size(550, 24)
        Me.GroupControlBarcode.Size = New System.Drawing.Size(720, 66)
        Me.GroupControlBarcode.Controls.Add(Me.LabelControl3)
        Me.GroupControlBarcode.Controls.Add(Me.TxtItemBarcode)
        Me.GroupControlBarcode.Location = New System.Drawing.Point(10, 1038)
        Me.GroupControlBarcode.Name = "GroupControlBarcode"
        Me.GroupItem.Size = New System.Drawing.Size(760, 380)
        Me.GroupItem.Controls.Add(Me.LabelControl1)
        Me.GroupItem.Controls.Add(Me.ItemID)
        Me.GroupItem.Controls.Add(Me.LabelItemCode)
        Me.GroupItem.Controls.Add(Me.ItemCode)
        Me.GroupItem.Controls.Add(Me.LabelItemCodeSeries)
        Me.GroupItem.Controls.Add(Me.ItemCodeSeriesName)
        Me.GroupItem.Controls.Add(Me.ItemCodeSeriesID)
        Me.GroupItem.Controls.Add(Me.LabelItemCategory)
        Me.GroupItem.Controls.Add(Me.ItemCategoryName)
        Me.GroupItem.Controls.Add(Me.ItemCategoryID)
        Me.GroupItem.Controls.Add(Me.LabelControl7)
        Me.GroupItem.Controls.Add(Me.ItemFilterGroupName)
        Me.GroupItem.Controls.Add(Me.ItemFilterGroupID)
        Me.GroupItem.Controls.Add(Me.ItemFilterClassificationName)
        Me.GroupItem.Controls.Add(Me.ItemFilterClassificationID)
        Me.GroupItem.Controls.Add(Me.LabelControl5)
        Me.GroupItem.Controls.Add(Me.ItemType)
        Me.GroupItem.Controls.Add(Me.LabelControl2)
        Me.GroupItem.Controls.Add(Me.DefultUnitName)
        Me.GroupItem.Controls.Add(Me.DefultUnitID)
        Me.GroupItem.Controls.Add(Me.LabelCurrName)
        Me.GroupItem.Controls.Add(Me.ItemCurrName)
        Me.GroupItem.Controls.Add(Me.ItemCurrID)
        Me.GroupItem.Controls.Add(Me.ItemFullName)
        Me.GroupItem.Controls.Add(Me.CompanyMessage)
        Me.GroupItem.Controls.Add(Me.BtnCompanyMessage)
        Me.GroupItem.Controls.Add(Me.GroupControl18)
        Me.GroupItem.Controls.Add(Me.GroupControl2)
        Me.GroupItem.Controls.Add(Me.GroupControl4)
        Me.GroupItem.Controls.Add(Me.GroupControlBarcode)
        Me.GroupItem.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupItem.AutoScroll = True
        Me.GroupItem.Name = "GroupItem"
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageUnity, Me.XtraTabPageBarcode, Me.XtraTabPageSetting, Me.XtraTabPageSlahiaDate, Me.XtraTabPageStore, Me.XtraTabPageSerialNumber, Me.XtraTabPageMoreInfo, Me.XtraTabPageMoreInfo_Gartefen, Me.XtraTabPageMoreInfo_Car, Me.XtraTabPageMoreInfo_Resturant, Me.XtraTabPageGift, Me.XtraTabPageItemNisba, Me.XtraTabPageDamg, Me.XtraTabPageImage, Me.XtraTabPageStoreOnline})
        Me.XtraTabPageMain.Controls.Add(Me.XtraTabControl1)
        Me.XtraTabPageMain.Controls.Add(Me.GroupItem)
        Me.XtraTabPageMain.Name = "XtraTabPageMain"
        Me.XtraTabPageMain.Text = "بطاقة الصنف"
        '
        'XtraTabPageItemMaster
        '
        Me.UcItemMasterManagement1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcItemMasterManagement1.Name = "UcItemMasterManagement1"
        Me.XtraTabPageItemMaster.Controls.Add(Me.UcItemMasterManagement1)
        Me.XtraTabPageItemMaster.Name = "XtraTabPageItemMaster"
        Me.XtraTabPageItemMaster.Text = "تعريفات الأصناف"
        '
        'XtraTabControlItem
        '
        Me.XtraTabControlItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControlItem.Name = "XtraTabControlItem"
        Me.XtraTabControlItem.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageMain, Me.XtraTabPageSolteNixMontajInfo, Me.XtraTabPageItemMaster})
        '
        'GroupControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Name = "GridControl1"
        Me.GroupControl1.Controls.Add(Me.GridControl1)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Name = "GroupControl1"
        '
        'SidePaneItem
        '
        Me.SidePaneItem.Size = New System.Drawing.Size(360, 640)
        Me.SidePaneItem.Controls.Add(Me.GroupControl1)
        Me.SidePaneItem.Controls.Add(Me.SidePanelRight)
        Me.SidePaneItem.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePaneItem.Name = "SidePaneItem"
        '
        'SidePanelRight
        '
        Me.SidePanelRight.Size = New System.Drawing.Size(360, 36)
        Me.SidePanelRight.Controls.Add(Me.BtnNext)
        Me.SidePanelRight.Controls.Add(Me.BtnPrev)
        Me.SidePanelRight.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanelRight.Name = "SidePanelRight"
        Me.BtnPrev.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.Text = "السابق"
        Me.BtnPrev.Size = New System.Drawing.Size(90, 36)
        Me.BtnNext.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.Text = "التالي"
        Me.BtnNext.Size = New System.Drawing.Size(90, 36)
        '
        'PanelControl1
        '
        Me.PanelControl1.Size = New System.Drawing.Size(1120, 45)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Name = "PanelControl1"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(110, 41)
        Me.BtnSave.Text = "حفظ"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(110, 41)
        Me.BtnDelete.Text = "حذف (Delete)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Text = "إنشاء"
        Me.BtnNew.Size = New System.Drawing.Size(110, 41)
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New System.Drawing.Size(110, 41)
        Me.BtnPrint.Text = "طباعة"
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.Del.Name = "Del"
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.SaveUser.Name = "SaveUser"
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.SaveTime.Name = "SaveTime"
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.SaveDate.Name = "SaveDate"
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.Visible = False
        '
        'RecordStatus
        '
        Me.RecordStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RecordStatus.Name = "RecordStatus"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarItemJard, Me.BarMakhzonHaraka, Me.BarItemHaraka, Me.MenuRenameItemFilter, Me.MenuToggleItemFilter})
        Me.BarManager1.MaxItemId = 5
        Me.BarManager1.SetPopupContextMenu(Me.GridControl1, Me.PopupMenu1)
        '
        'BarItemJard
        '
        Me.BarItemJard.Caption = "تسويات جردية"
        Me.BarItemJard.Id = 0
        Me.BarItemJard.Name = "BarItemJard"
        '
        'BarMakhzonHaraka
        '
        Me.BarMakhzonHaraka.Caption = "حـركـة الـمـخـزون"
        Me.BarMakhzonHaraka.Id = 1
        Me.BarMakhzonHaraka.Name = "BarMakhzonHaraka"
        '
        'BarItemHaraka
        '
        Me.BarItemHaraka.Caption = "حـركـة صـنـف"
        Me.BarItemHaraka.Id = 2
        Me.BarItemHaraka.Name = "BarItemHaraka"
        '
        'MenuRenameItemFilter
        '
        Me.MenuRenameItemFilter.Id = 3
        Me.MenuRenameItemFilter.Name = "MenuRenameItemFilter"
        Me.MenuRenameItemFilter.Caption = "إعادة التسمية"
        '
        'MenuToggleItemFilter
        '
        Me.MenuToggleItemFilter.Id = 4
        Me.MenuToggleItemFilter.Name = "MenuToggleItemFilter"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Manager = Me.BarManager1
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Manager = Me.BarManager1
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Manager = Me.BarManager1
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Manager = Me.BarManager1
        '
        'PopupMenu1
        '
        Me.PopupMenu1.ItemLinks.Add(Me.BarItemJard)
        Me.PopupMenu1.ItemLinks.Add(Me.BarMakhzonHaraka)
        Me.PopupMenu1.ItemLinks.Add(Me.BarItemHaraka)
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'ItemFilterContextMenu
        '
        Me.ItemFilterContextMenu.ItemLinks.Add(Me.MenuRenameItemFilter)
        Me.ItemFilterContextMenu.ItemLinks.Add(Me.MenuToggleItemFilter)
        Me.ItemFilterContextMenu.Manager = Me.BarManager1
        Me.ItemFilterContextMenu.Name = "ItemFilterContextMenu"
        '
        'TxtItemBarcode
        '
        Me.TxtItemBarcode.Tag = "CLEAR"
        '
        'FrmItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1120, 760)
        Me.Controls.Add(Me.XtraTabControlItem)
        Me.Controls.Add(Me.SidePaneItem)
        Me.Controls.Add(Me.RecordStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.KeyPreview = True
        Me.Name = "FrmItem"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Tag = "المخزون"
        Me.Text = "بطاقة الصنف"
        Me.ResumeLayout(False)
    End Sub

End Class
