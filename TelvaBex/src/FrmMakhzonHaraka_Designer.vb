Partial Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMakhzonHaraka))
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.BtnReportMore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnManufacturingDemand = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportCommandsManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.ReportCommandsMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ReportActionBtnPrintGroupHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnTopItemSale = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnBottomItemSale = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionItemNotSale = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnRefreshItemMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnTalabyatReport = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportTotalsCost = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportTotalsCostRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportTotalTotalKmiaShra_CostQema = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalKmiaPay_CostQema = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalAlfarq_CostQema = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalsValue = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportTotalsValueRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportTotalTotalKmiaShra_Qema = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalKmiaPay_Qema = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalAlfarq_Qema = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalsQuantity = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportTotalsQuantityRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportTotalTotalKmiaShra = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalKmiaPay = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalAlfarq = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportSectionState = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionTracking = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionPayment = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionContext = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutStoreName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemCategory = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemGroup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemAltasnef = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutDocumentTypeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSheetName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFatoraType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromDateSada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDateSada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeName_Mandob = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShippingComName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutGarmetraAmalName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSlahiaDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTxtItemBarcode = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChWaitHarakaOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChHajezHarakaOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChReportWithBigUnity = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemOnPayFilter = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemOnPayFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.ChReportWithBigUnity = New DevExpress.XtraEditors.CheckEdit()
        Me.BtnSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDateSada = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDateSada = New DevExpress.XtraEditors.DateEdit()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.ShippingComID = New DevExpress.XtraEditors.TextEdit()
        Me.SlahiaDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShippingComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_Mandob = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Mandob = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl31 = New DevExpress.XtraEditors.LabelControl()
        Me.ChHajezHarakaOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ChWaitHarakaOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.SheetID = New DevExpress.XtraEditors.TextEdit()
        Me.SheetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TxtItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.DocumentTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelItemFilterGroup = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.ReportStatisticsHost = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentDateTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCorrectionNominalDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCorrectionEffectiveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFormType_Number = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardStoreNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCardTradeNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemOnPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategoryID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroupID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemClassificationID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaShra = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCostSum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraDetailsNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSilaMfgStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LblLastManufactured = New DevExpress.XtraEditors.LabelControl()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarCountry = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarMeter = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarYearMade = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarMoreInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarStoreInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarHajezInfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarSaleInfo = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.colTotalMasaha = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMetrSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalItemKham1Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalItemKham2Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalItemKham3Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalItemKhamWazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaSarf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaInStore = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaEstelamTaht = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaEstelam = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaMotabaqya = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaIsPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaNotIsPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaEstelamQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemBayan = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnRefreshItemMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnTalabyatReport = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemNotSale = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnBottomItemSale = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnTopItemSale = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintGroupHaraka = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.TotalAlfarq_CostQema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalKmiaShra_CostQema = New DevExpress.XtraEditors.TextEdit()
        Me.TotalKmiaPay_CostQema = New DevExpress.XtraEditors.TextEdit()
        Me.GroupSumQema = New DevExpress.XtraEditors.GroupControl()
        Me.TotalAlfarq_Qema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalKmiaShra_Qema = New DevExpress.XtraEditors.TextEdit()
        Me.TotalKmiaPay_Qema = New DevExpress.XtraEditors.TextEdit()
        Me.TotalAlfarq = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalKmiaPay = New DevExpress.XtraEditors.TextEdit()
        Me.TotalKmiaShra = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.ChReportWithBigUnity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDateSada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDateSada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShippingComID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShippingComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHajezHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemOnPayFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.TotalAlfarq_CostQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaShra_CostQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaPay_CostQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupSumQema, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSumQema.SuspendLayout()
        CType(Me.TotalAlfarq_Qema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaShra_Qema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaPay_Qema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAlfarq.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaShra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(932, 256)
        Me.SidePanelTop.TabIndex = 7
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl3)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(932, 256)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الـصنف"
        '
        'GroupControl3
        '
        Me.GroupControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl3.Controls.Add(Me.LabelControl18)
        Me.GroupControl3.Controls.Add(Me.LabelControl19)
        Me.GroupControl3.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl3.Controls.Add(Me.LabelControl37)
        Me.GroupControl3.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl3.Controls.Add(Me.LabelControl11)
        Me.GroupControl3.Controls.Add(Me.ShippingComID)
        Me.GroupControl3.Controls.Add(Me.LabelControl17)
        Me.GroupControl3.Controls.Add(Me.TreeID_Mandob)
        Me.GroupControl3.Controls.Add(Me.LabelControl31)
        Me.GroupControl3.Controls.Add(Me.LabelControl1)
        Me.GroupControl3.Controls.Add(Me.LabelControl5)
        Me.GroupControl3.Controls.Add(Me.SheetID)
        Me.GroupControl3.Controls.Add(Me.TreeCostID)
        Me.GroupControl3.Controls.Add(Me.ProjectID)
        Me.GroupControl3.Controls.Add(Me.BranchID)
        Me.GroupControl3.Controls.Add(Me.ItemID)
        Me.GroupControl3.Controls.Add(Me.LabelControl7)
        Me.GroupControl3.Controls.Add(Me.LabelControl27)
        Me.GroupControl3.Controls.Add(Me.LabelControl26)
        Me.GroupControl3.Controls.Add(Me.LabelControl2)
        Me.GroupControl3.Controls.Add(Me.LabelControl4)
        Me.GroupControl3.Controls.Add(Me.LabelControl16)
        Me.GroupControl3.Controls.Add(Me.LabelControl8)
        Me.GroupControl3.Controls.Add(Me.StoreID)
        Me.GroupControl3.Controls.Add(Me.LabelItemFilterGroup)
        Me.GroupControl3.Controls.Add(Me.LabelControl9)
        Me.GroupControl3.Controls.Add(Me.TreeID)
        Me.GroupControl3.Controls.Add(Me.LabelControl3)
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl3.Location = New System.Drawing.Point(250, 22)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.ShowCaption = False
        Me.GroupControl3.Size = New System.Drawing.Size(680, 232)
        Me.GroupControl3.TabIndex = 172
        '
        'ChReportWithBigUnity
        '
        Me.ChReportWithBigUnity.EnterMoveNextControl = True
        Me.ChReportWithBigUnity.Location = New System.Drawing.Point(679, 13)
        Me.ChReportWithBigUnity.Name = "ChReportWithBigUnity"
        Me.ChReportWithBigUnity.Properties.AutoWidth = True
        Me.ChReportWithBigUnity.Properties.Caption = ""
        Me.ChReportWithBigUnity.Size = New System.Drawing.Size(20, 20)
        Me.ChReportWithBigUnity.TabIndex = 167
        Me.ChReportWithBigUnity.ToolTip = "عرض التقرير بالوحدة الكبري"
        Me.ChReportWithBigUnity.Visible = False
        '
        'BtnSearchItem
        '
        Me.BtnSearchItem.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchItem.Appearance.Options.UseFont = True
        Me.BtnSearchItem.ImageOptions.Image = CType(resources.GetObject("BtnSearchItem.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchItem.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearchItem.Location = New System.Drawing.Point(225, 13)
        Me.BtnSearchItem.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchItem.Name = "BtnSearchItem"
        Me.BtnSearchItem.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchItem.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchItem.Size = New System.Drawing.Size(20, 20)
        Me.BtnSearchItem.TabIndex = 1
        Me.BtnSearchItem.TabStop = False
        Me.BtnSearchItem.ToolTip = "البحث عـن صنـف"
        '
        'LabelControl18
        '
        Me.LabelControl18.Location = New System.Drawing.Point(375, 107)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl18.TabIndex = 59
        Me.LabelControl18.Text = "تاريخ السداد من :"
        '
        'FromDateSada
        '
        Me.FromDateSada.EditValue = Nothing
        Me.FromDateSada.EnterMoveNextControl = True
        Me.FromDateSada.Location = New System.Drawing.Point(225, 102)
        Me.FromDateSada.Name = "FromDateSada"
        Me.FromDateSada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDateSada.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDateSada.Size = New System.Drawing.Size(145, 22)
        Me.FromDateSada.TabIndex = 60
        Me.FromDateSada.TabStop = False
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(595, 107)
        Me.LabelControl19.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(22, 13)
        Me.LabelControl19.TabIndex = 61
        Me.LabelControl19.Text = "إلى :"
        '
        'ToDateSada
        '
        Me.ToDateSada.EditValue = Nothing
        Me.ToDateSada.EnterMoveNextControl = True
        Me.ToDateSada.Location = New System.Drawing.Point(445, 102)
        Me.ToDateSada.Name = "ToDateSada"
        Me.ToDateSada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDateSada.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDateSada.Size = New System.Drawing.Size(145, 22)
        Me.ToDateSada.TabIndex = 62
        Me.ToDateSada.TabStop = False
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(825, 132)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 58
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(155, 167)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 55
        Me.LabelControl37.Text = "أمــر الـعمـــل :"
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(837, 132)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 56
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(5, 162)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(145, 22)
        Me.GarmetraAmalName.TabIndex = 57
        Me.GarmetraAmalName.Tag = ""
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(155, 107)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl11.TabIndex = 20
        Me.LabelControl11.Text = "الصلاحية :"
        '
        'ShippingComID
        '
        Me.ShippingComID.EnterMoveNextControl = True
        Me.ShippingComID.Location = New System.Drawing.Point(589, 102)
        Me.ShippingComID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShippingComID.Name = "ShippingComID"
        Me.ShippingComID.Properties.ReadOnly = True
        Me.ShippingComID.Size = New System.Drawing.Size(12, 22)
        Me.ShippingComID.TabIndex = 32
        Me.ShippingComID.TabStop = False
        Me.ShippingComID.ToolTip = "رقم العملية"
        Me.ShippingComID.Visible = False
        '
        'SlahiaDate
        '
        Me.SlahiaDate.EnterMoveNextControl = True
        Me.SlahiaDate.Location = New System.Drawing.Point(5, 102)
        Me.SlahiaDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SlahiaDate.Name = "SlahiaDate"
        Me.SlahiaDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SlahiaDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SlahiaDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SlahiaDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.SlahiaDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SlahiaDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SlahiaDate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SlahiaDate.Size = New System.Drawing.Size(145, 22)
        Me.SlahiaDate.TabIndex = 21
        Me.SlahiaDate.TabStop = False
        Me.SlahiaDate.Tag = "SkipDirtyEvent"
        '
        'ShippingComName
        '
        Me.ShippingComName.Location = New System.Drawing.Point(5, 132)
        Me.ShippingComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShippingComName.Name = "ShippingComName"
        Me.ShippingComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ShippingComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShippingComName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShippingComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.ShippingComName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ShippingComName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShippingComName.Size = New System.Drawing.Size(145, 22)
        Me.ShippingComName.TabIndex = 33
        Me.ShippingComName.TabStop = False
        Me.ShippingComName.Tag = "*"
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(155, 137)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl17.TabIndex = 31
        Me.LabelControl17.Text = "التوصيـل :"
        '
        'TreeID_Mandob
        '
        Me.TreeID_Mandob.EnterMoveNextControl = True
        Me.TreeID_Mandob.Location = New System.Drawing.Point(589, 132)
        Me.TreeID_Mandob.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Mandob.Name = "TreeID_Mandob"
        Me.TreeID_Mandob.Properties.ReadOnly = True
        Me.TreeID_Mandob.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_Mandob.TabIndex = 35
        Me.TreeID_Mandob.TabStop = False
        Me.TreeID_Mandob.ToolTip = "رقم العملية"
        Me.TreeID_Mandob.Visible = False
        '
        'TreeName_Mandob
        '
        Me.TreeName_Mandob.Location = New System.Drawing.Point(445, 132)
        Me.TreeName_Mandob.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Mandob.Name = "TreeName_Mandob"
        Me.TreeName_Mandob.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Mandob.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.TreeName_Mandob.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Mandob.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Mandob.Size = New System.Drawing.Size(145, 22)
        Me.TreeName_Mandob.TabIndex = 36
        Me.TreeName_Mandob.TabStop = False
        Me.TreeName_Mandob.Tag = "*"
        '
        'LabelControl31
        '
        Me.LabelControl31.Location = New System.Drawing.Point(595, 137)
        Me.LabelControl31.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl31.Name = "LabelControl31"
        Me.LabelControl31.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl31.TabIndex = 34
        Me.LabelControl31.Text = "المندوب :"
        '
        'ChHajezHarakaOnly
        '
        Me.ChHajezHarakaOnly.Location = New System.Drawing.Point(445, 162)
        Me.ChHajezHarakaOnly.Name = "ChHajezHarakaOnly"
        Me.ChHajezHarakaOnly.Properties.AutoWidth = True
        Me.ChHajezHarakaOnly.Properties.OffText = "الحـركـة المحجوزة"
        Me.ChHajezHarakaOnly.Properties.OnText = "الحـركـة المحجوزة"
        Me.ChHajezHarakaOnly.Size = New System.Drawing.Size(134, 24)
        Me.ChHajezHarakaOnly.TabIndex = 38
        Me.ChHajezHarakaOnly.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(595, 17)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم الباركود :"
        '
        'ChWaitHarakaOnly
        '
        Me.ChWaitHarakaOnly.Location = New System.Drawing.Point(225, 162)
        Me.ChWaitHarakaOnly.Name = "ChWaitHarakaOnly"
        Me.ChWaitHarakaOnly.Properties.AutoWidth = True
        Me.ChWaitHarakaOnly.Properties.OffText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Properties.OnText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Size = New System.Drawing.Size(128, 24)
        Me.ChWaitHarakaOnly.TabIndex = 37
        Me.ChWaitHarakaOnly.TabStop = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(375, 17)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 2
        Me.LabelControl5.Text = "اسم الصنف :"
        '
        'SheetID
        '
        Me.SheetID.Location = New System.Drawing.Point(457, 71)
        Me.SheetID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SheetID.Name = "SheetID"
        Me.SheetID.Properties.ReadOnly = True
        Me.SheetID.Size = New System.Drawing.Size(12, 22)
        Me.SheetID.TabIndex = 24
        Me.SheetID.TabStop = False
        Me.SheetID.Tag = "CLEAR"
        Me.SheetID.Visible = False
        '
        'SheetName
        '
        Me.SheetName.EditValue = ""
        Me.SheetName.Location = New System.Drawing.Point(445, 71)
        Me.SheetName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SheetName.Name = "SheetName"
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SheetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.SheetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SheetName.Size = New System.Drawing.Size(70, 22)
        Me.SheetName.TabIndex = 25
        Me.SheetName.TabStop = False
        Me.SheetName.Tag = ""
        '
        'TxtItemBarcode
        '
        Me.TxtItemBarcode.EditValue = "البحث برقم الباركود ..."
        Me.TxtItemBarcode.EnterMoveNextControl = True
        Me.TxtItemBarcode.Location = New System.Drawing.Point(445, 12)
        Me.TxtItemBarcode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtItemBarcode.Name = "TxtItemBarcode"
        Me.TxtItemBarcode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtItemBarcode.Properties.ReadOnly = True
        Me.TxtItemBarcode.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TxtItemBarcode.Size = New System.Drawing.Size(145, 22)
        Me.TxtItemBarcode.TabIndex = 0
        Me.TxtItemBarcode.TabStop = False
        Me.TxtItemBarcode.Tag = "CLEAR"
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(237, 71)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        '
        'ProjectID
        '
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(237, 71)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
        InitializeComponentPart6()
        InitializeComponentPart7()
    End Sub

End Class
