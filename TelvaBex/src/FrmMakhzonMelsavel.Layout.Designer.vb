Partial Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.CarMeter = New DevExpress.XtraEditors.TextEdit()
        Me.CarMoreInfo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        Me.CarSale = New DevExpress.XtraEditors.CheckEdit()
        Me.CarHajez = New DevExpress.XtraEditors.CheckEdit()
        Me.CarStore = New DevExpress.XtraEditors.CheckEdit()
        Me.CarIDNo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CarYearMade = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RealItemOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarMakhzonHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItemHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.colCarEngine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMelsavelLow = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.colKmiaMatloba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.BarBarcodeCreator = New DevExpress.XtraBars.BarButtonItem()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarItemJard = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportExpiryLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportExpiryRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportExpiryFrom = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportExpiryTo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportBalanceCondition = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.BtnReportMore = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportCommandsManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.ReportCommandsMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ReportActionBtnRefreshItemMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnRefreshItemCost = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnRefreshSlahiaMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportSectionBalance = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutStoreName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutReportType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCmbItemMelsavel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemCategory = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemGroup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemAltasnef = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTxtItemMelsavel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutGroupSlahiaDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutXtraTabControl1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.colCardItemOnPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemFullName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemHasSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemImageThumb = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReportIndustryGlassLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportIndustryGlassRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportIndustryGlassItemAlraqmAltejary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryGlassItemCarName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryGlassItemCarModel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryGlassItemGlassType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ItemStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAlmaqas = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemGlassColor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGlassType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemCarModel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCarName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemAlraqmAltejary = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemJardKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.colStoreMelsavelHajez = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage_Gartefen = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage_Car = New DevExpress.XtraTab.XtraTabPage()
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
        Me.CarCountry = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CarColor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl28 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl29 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.ReportStatisticsHost = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategoryID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroupID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemClassificationID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLastStorePurchaseCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnRefreshItemCost = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefreshItemMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefreshSlahiaMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupSlahiaDate = New DevExpress.XtraEditors.GroupControl()
        Me.FromSlahiaDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToSlahiaDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ItemAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelItemFilterGroup = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.TxtItemMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.CmbItemMelsavel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.ReportIndustryGlassItemGlassColor = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryGlassItemAlmaqas = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryGlassItemStoreName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportIndustryCarRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportIndustryCarCarIDNo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarColor = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarCountry = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarYearMade = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarMeter = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarMoreInfo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarStore = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarHajez = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportIndustryCarCarSale = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportExpiryLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportIndustryGlassLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportIndustryCarLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportCommandsManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportCommandsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerHeaderLayout.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        Me.PanelControl1.SuspendLayout()
        Me.SidePanelTop.SuspendLayout()
        Me.GroupControl1.SuspendLayout()
        Me.GroupSlahiaDate.SuspendLayout()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage_Gartefen.SuspendLayout()
        Me.XtraTabPage_Car.SuspendLayout()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportExpiryLayout.SuspendLayout()
        Me.ReportIndustryGlassLayout.SuspendLayout()
        Me.ReportIndustryCarLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.AllowCustomization = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.Size = New System.Drawing.Size(1000, 82)
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutStoreName, Me.ReportLayoutReportType, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Flow
        '
        'ReportLayoutStoreName
        '
        Me.ReportFilterLayout.Controls.Add(Me.StoreName)
        Me.ReportLayoutStoreName.Control = Me.StoreName
        Me.ReportLayoutStoreName.Name = "ReportLayoutStoreName"
        Me.ReportLayoutStoreName.Text = "المخزن :"
        Me.StoreName.Name = "StoreName"
        '
        'ReportLayoutReportType
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportType)
        Me.ReportLayoutReportType.Control = Me.ReportType
        Me.ReportLayoutReportType.Name = "ReportLayoutReportType"
        Me.ReportLayoutReportType.Text = "التقرير :"
        Me.ReportType.Name = "ReportType"
        Me.ReportType.Properties.Items.AddRange(New Object() {"التكلفة", "السعر الأول", "السعر الثاني", "السعر الثالث"})
        Me.ReportType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ReportLayoutFilterButton
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        '
        'ReportLayoutSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        Me.ReportResultsHost.Controls.Add(Me.ReportStatisticsHost)
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Name = "ReportResultsHost"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BtnImageEdit})
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsSelection.MultiSelect = True
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCarEngine, Me.colDefultUnitName, Me.colItemMelsavelLow, Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemNote, Me.colTreeName, Me.colItemKham1, Me.colItemKham2, Me.colItemKham3, Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa, Me.colItemSharehaAltol, Me.colItemSharehaAlard, Me.colItemMasaha, Me.colItemForma, Me.colItemAdadInForma, Me.colItemClolorCount, Me.colItemKlasheh, Me.colMontajColor1, Me.colMontajColor2, Me.colMontajColor3, Me.colMontajColor4, Me.colMontajColor5, Me.colItemTaglef, Me.colItemTransfer, Me.colMontajNote, Me.colKmiaMatloba, Me.colDefultItemBarcode, Me.colIDNumber, Me.colItemSarJJ, Me.colItemCurrName, Me.colItemType, Me.colCardItemOnPay, Me.colItemFullName, Me.colItemHasSerialNumber, Me.colItemImageThumb, Me.colStoreName, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colItemStoreName, Me.colItemJardKmia, Me.colStoreMelsavelHajez, Me.colCarIDNo, Me.colCarColor, Me.colCarCountry, Me.colCarMeter, Me.colCarYearMade, Me.colCarMoreInfo, Me.colCarStoreInfo, Me.colCarHajezInfo, Me.colCarSaleInfo, Me.colCarStore, Me.colCarHajez, Me.colCarSale, Me.colItemID, Me.colItemCode, Me.colItemCategory, Me.colItemAltasnef, Me.colItemCategoryID, Me.colItemGroupID, Me.colItemClassificationID, Me.colItemName, Me.colItemGroup, Me.colItemAlwasf, Me.colItemMelsavel, Me.colItemCost, Me.colLastStorePurchaseCost, Me.colItemSar, Me.colItemSarJ, Me.colItemQema, Me.colSlahiaDate})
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
        Me.colDefultUnitName.Visible = True
        Me.colDefultUnitName.VisibleIndex = 5
        '
        'colItemMelsavelLow
        '
        Me.colItemMelsavelLow.Caption = "حد الطلب"
        Me.colItemMelsavelLow.FieldName = "ItemMelsavelLow"
        Me.colItemMelsavelLow.Name = "colItemMelsavelLow"
        Me.colItemMelsavelLow.Visible = True
        Me.colItemMelsavelLow.VisibleIndex = 7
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
        'colTreeName
        '
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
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
        'colKmiaMatloba
        '
        Me.colKmiaMatloba.FieldName = "KmiaMatloba"
        Me.colKmiaMatloba.Name = "colKmiaMatloba"
        Me.colKmiaMatloba.Caption = "الكمية المطلوبة"
        Me.colKmiaMatloba.Visible = True
        Me.colKmiaMatloba.VisibleIndex = 8
        '
        'colDefultItemBarcode
        '
        Me.colDefultItemBarcode.Caption = "الباركود"
        Me.colDefultItemBarcode.FieldName = "DefultItemBarcode"
        Me.colDefultItemBarcode.Name = "colDefultItemBarcode"
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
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
        'colItemType
        '
        Me.colItemType.Caption = "نوع الصنف"
        Me.colItemType.FieldName = "ItemType"
        Me.colItemType.Name = "colItemType"
        '
        'colCardItemOnPay
        '
        Me.colCardItemOnPay.Caption = "هذا الصنف على المبيع"
        Me.colCardItemOnPay.FieldName = "ItemOnPay"
        Me.colCardItemOnPay.Name = "colCardItemOnPay"
        '
        'colItemFullName
        '
        Me.colItemFullName.Caption = "الاسم الكامل"
        Me.colItemFullName.FieldName = "ItemFullName"
        Me.colItemFullName.Name = "colItemFullName"
        '
        'colItemHasSerialNumber
        '
        Me.colItemHasSerialNumber.Caption = "له رقم تسلسلي"
        Me.colItemHasSerialNumber.FieldName = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.Name = "colItemHasSerialNumber"
        '
        'colItemImageThumb
        '
        Me.colItemImageThumb.FieldName = "ItemImageThumb"
        Me.colItemImageThumb.Name = "colItemImageThumb"
        '
        'colStoreName
        '
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 4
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
        'colItemJardKmia
        '
        Me.colItemJardKmia.Caption = "كمية الجرد"
        Me.colItemJardKmia.FieldName = "ItemJardKmia"
        Me.colItemJardKmia.Name = "colItemJardKmia"
        '
        'colStoreMelsavelHajez
        '
        Me.colStoreMelsavelHajez.Caption = "المحجوز"
        Me.colStoreMelsavelHajez.FieldName = "StoreMelsavelHajez"
        Me.colStoreMelsavelHajez.Name = "colStoreMelsavelHajez"
        '
        'colCarIDNo
        '
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.Name = "colCarIDNo"
        Me.colCarIDNo.Visible = True
        Me.colCarIDNo.VisibleIndex = 2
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
        '
        'colItemCategory
        '
        Me.colItemCategory.Caption = "الفئة"
        Me.colItemCategory.FieldName = "ItemCategory"
        Me.colItemCategory.Name = "colItemCategory"
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        '
        'colItemCategoryID
        '
        Me.colItemCategoryID.Caption = "رقم فئة الصنف"
        Me.colItemCategoryID.FieldName = "ItemCategoryID"
        Me.colItemCategoryID.Name = "colItemCategoryID"
        '
        'colItemGroupID
        '
        Me.colItemGroupID.Caption = "رقم مجموعة الصنف"
        Me.colItemGroupID.FieldName = "ItemFilterGroupID"
        Me.colItemGroupID.Name = "colItemGroupID"
        '
        'colItemClassificationID
        '
        Me.colItemClassificationID.Caption = "رقم تصنيف الصنف"
        Me.colItemClassificationID.FieldName = "ItemFilterClassificationID"
        Me.colItemClassificationID.Name = "colItemClassificationID"
        '
        'colItemName
        '
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        '
        'colItemGroup
        '
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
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
        Me.colItemMelsavel.VisibleIndex = 6
        '
        'colItemCost
        '
        Me.colItemCost.Caption = "سعر التكلفة"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.Name = "colItemCost"
        Me.colItemCost.Visible = True
        Me.colItemCost.VisibleIndex = 9
        '
        'colLastStorePurchaseCost
        '
        Me.colLastStorePurchaseCost.FieldName = "LastStorePurchaseCost"
        Me.colLastStorePurchaseCost.Name = "colLastStorePurchaseCost"
        Me.colLastStorePurchaseCost.Visible = True
        Me.colLastStorePurchaseCost.VisibleIndex = 10
        '
        'colItemSar
        '
        Me.colItemSar.Caption = "السعر الأول"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        '
        'colItemSarJ
        '
        Me.colItemSarJ.Caption = "السعر الثاني"
        Me.colItemSarJ.FieldName = "ItemSarJ"
        Me.colItemSarJ.Name = "colItemSarJ"
        '
        'colItemQema
        '
        Me.colItemQema.Caption = "القيمة"
        Me.colItemQema.FieldName = "ItemQema"
        Me.colItemQema.Name = "colItemQema"
        Me.colItemQema.Visible = True
        Me.colItemQema.VisibleIndex = 11
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.Caption = "الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.Visible = True
        Me.colSlahiaDate.VisibleIndex = 3
        Me.colItemImageThumb.ColumnEdit = Me.BtnImageEdit
        Me.colItemImageThumb.UnboundType = DevExpress.Data.UnboundColumnType.Object
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'ReportStatisticsHost
        '
        Me.ReportStatisticsHost.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReportStatisticsHost.Name = "ReportStatisticsHost"
        Me.ReportStatisticsHost.Size = New System.Drawing.Size(1000, 56)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 400)
        Me.ReportFilterDrawer.Visible = False
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(384, 32)
        '
        'ReportDrawerHeaderLayout
        '
        Me.ReportDrawerHeaderLayout.ColumnCount = 2
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        '
        'BtnPinReportFilters
        '
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        '
        'ReportDrawerLayout
        '
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(368, 620)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportBalanceCondition, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutItemCategory, Me.ReportLayoutItemGroup, Me.ReportLayoutItemAltasnef})
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "تعريف الصنف"
        '
        'ReportLayoutItemCategory
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ItemCategory)
        Me.ReportLayoutItemCategory.Control = Me.ItemCategory
        Me.ReportLayoutItemCategory.Name = "ReportLayoutItemCategory"
        Me.ReportLayoutItemCategory.Text = "الفئة :"
        Me.ItemCategory.Name = "ItemCategory"
        '
        'ReportLayoutItemGroup
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ItemGroup)
        Me.ReportLayoutItemGroup.Control = Me.ItemGroup
        Me.ReportLayoutItemGroup.Name = "ReportLayoutItemGroup"
        Me.ReportLayoutItemGroup.Text = "المجموعة :"
        Me.ItemGroup.Name = "ItemGroup"
        '
        'ReportLayoutItemAltasnef
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ItemAltasnef)
        Me.ReportLayoutItemAltasnef.Control = Me.ItemAltasnef
        Me.ReportLayoutItemAltasnef.Name = "ReportLayoutItemAltasnef"
        Me.ReportLayoutItemAltasnef.Text = "التصنيف :"
        Me.ItemAltasnef.Name = "ItemAltasnef"
        '
        'ReportBalanceCondition
        '
        Me.ReportBalanceCondition.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionBalance, Me.ReportLayoutCmbItemMelsavel, Me.ReportLayoutTxtItemMelsavel})
        Me.ReportBalanceCondition.Name = "ReportBalanceCondition"
        Me.ReportBalanceCondition.TextVisible = False
        '
        'ReportSectionBalance
        '
        Me.ReportSectionBalance.Name = "ReportSectionBalance"
        Me.ReportSectionBalance.Text = "الرصيد"
        '
        'ReportLayoutCmbItemMelsavel
        '
        Me.ReportDrawerLayout.Controls.Add(Me.CmbItemMelsavel)
        Me.ReportLayoutCmbItemMelsavel.Control = Me.CmbItemMelsavel
        Me.ReportLayoutCmbItemMelsavel.Name = "ReportLayoutCmbItemMelsavel"
        Me.ReportLayoutCmbItemMelsavel.TextVisible = False
        Me.CmbItemMelsavel.Name = "CmbItemMelsavel"
        Me.CmbItemMelsavel.Properties.Items.AddRange(New Object() {"الكل", "الرصيد أكبر من صفر", "الرصيد أقل من صفر", "الرصيد يساوي صفر", "أكبر من", "أكبر من أو يساوي", "أقل من", "أقل من أو يساوي", "عند حد الطلب أو أقل"})
        Me.CmbItemMelsavel.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ReportLayoutTxtItemMelsavel
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TxtItemMelsavel)
        Me.ReportLayoutTxtItemMelsavel.Control = Me.TxtItemMelsavel
        Me.ReportLayoutTxtItemMelsavel.Name = "ReportLayoutTxtItemMelsavel"
        Me.ReportLayoutTxtItemMelsavel.Text = "الرصيد :"
        Me.TxtItemMelsavel.Name = "TxtItemMelsavel"
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutGroupSlahiaDate, Me.ReportLayoutXtraTabControl1})
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        '
        'ReportLayoutGroupSlahiaDate
        '
        Me.ReportDrawerLayout.Controls.Add(Me.GroupSlahiaDate)
        Me.ReportLayoutGroupSlahiaDate.Control = Me.GroupSlahiaDate
        Me.ReportLayoutGroupSlahiaDate.Name = "ReportLayoutGroupSlahiaDate"
        Me.ReportLayoutGroupSlahiaDate.TextVisible = False
        Me.GroupSlahiaDate.Name = "GroupSlahiaDate"
        Me.GroupSlahiaDate.Text = "تواريخ الصلاحية"
        Me.GroupSlahiaDate.Controls.Add(Me.ReportExpiryLayout)
        Me.GroupSlahiaDate.Size = New System.Drawing.Size(340, 100)
        '
        'ReportLayoutXtraTabControl1
        '
        Me.ReportDrawerLayout.Controls.Add(Me.XtraTabControl1)
        Me.ReportLayoutXtraTabControl1.Control = Me.XtraTabControl1
        Me.ReportLayoutXtraTabControl1.Name = "ReportLayoutXtraTabControl1"
        Me.ReportLayoutXtraTabControl1.TextVisible = False
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.Size = New System.Drawing.Size(340, 300)
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage_Gartefen, Me.XtraTabPage_Car})
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        '
        'ReportExpiryLayout
        '
        Me.ReportExpiryLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportExpiryLayout.Name = "ReportExpiryLayout"
        Me.ReportExpiryLayout.Root = Me.ReportExpiryRoot
        '
        'ReportExpiryRoot
        '
        Me.ReportExpiryRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportExpiryFrom, Me.ReportExpiryTo})
        Me.ReportExpiryRoot.Name = "ReportExpiryRoot"
        Me.ReportExpiryRoot.TextVisible = False
        Me.ReportExpiryRoot.GroupBordersVisible = False
        '
        'ReportExpiryFrom
        '
        Me.ReportExpiryLayout.Controls.Add(Me.FromSlahiaDate)
        Me.ReportExpiryFrom.Control = Me.FromSlahiaDate
        Me.ReportExpiryFrom.Name = "ReportExpiryFrom"
        Me.ReportExpiryFrom.Text = "من تاريخ :"
        Me.FromSlahiaDate.Name = "FromSlahiaDate"
        '
        'ReportExpiryTo
        '
        Me.ReportExpiryLayout.Controls.Add(Me.ToSlahiaDate)
        Me.ReportExpiryTo.Control = Me.ToSlahiaDate
        Me.ReportExpiryTo.Name = "ReportExpiryTo"
        Me.ReportExpiryTo.Text = "إلى تاريخ :"
        Me.ToSlahiaDate.Name = "ToSlahiaDate"
        '
        'XtraTabPage_Gartefen
        '
        Me.XtraTabPage_Gartefen.Controls.Add(Me.ReportIndustryGlassLayout)
        Me.XtraTabPage_Gartefen.Name = "XtraTabPage_Gartefen"
        Me.XtraTabPage_Gartefen.Text = "الزجاج"
        '
        'ReportIndustryGlassLayout
        '
        Me.ReportIndustryGlassLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportIndustryGlassLayout.Name = "ReportIndustryGlassLayout"
        Me.ReportIndustryGlassLayout.Root = Me.ReportIndustryGlassRoot
        '
        'ReportIndustryGlassRoot
        '
        Me.ReportIndustryGlassRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportIndustryGlassItemAlraqmAltejary, Me.ReportIndustryGlassItemCarName, Me.ReportIndustryGlassItemCarModel, Me.ReportIndustryGlassItemGlassType, Me.ReportIndustryGlassItemGlassColor, Me.ReportIndustryGlassItemAlmaqas, Me.ReportIndustryGlassItemStoreName})
        Me.ReportIndustryGlassRoot.Name = "ReportIndustryGlassRoot"
        Me.ReportIndustryGlassRoot.TextVisible = False
        Me.ReportIndustryGlassRoot.GroupBordersVisible = False
        '
        'ReportIndustryGlassItemAlraqmAltejary
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemAlraqmAltejary)
        Me.ReportIndustryGlassItemAlraqmAltejary.Control = Me.ItemAlraqmAltejary
        Me.ReportIndustryGlassItemAlraqmAltejary.Name = "ReportIndustryGlassItemAlraqmAltejary"
        Me.ReportIndustryGlassItemAlraqmAltejary.Text = "الرقم التجاري :"
        Me.ItemAlraqmAltejary.Name = "ItemAlraqmAltejary"
        '
        'ReportIndustryGlassItemCarName
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemCarName)
        Me.ReportIndustryGlassItemCarName.Control = Me.ItemCarName
        Me.ReportIndustryGlassItemCarName.Name = "ReportIndustryGlassItemCarName"
        Me.ReportIndustryGlassItemCarName.Text = "اسم السيارة :"
        Me.ItemCarName.Name = "ItemCarName"
        '
        'ReportIndustryGlassItemCarModel
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemCarModel)
        Me.ReportIndustryGlassItemCarModel.Control = Me.ItemCarModel
        Me.ReportIndustryGlassItemCarModel.Name = "ReportIndustryGlassItemCarModel"
        Me.ReportIndustryGlassItemCarModel.Text = "موديل السيارة :"
        Me.ItemCarModel.Name = "ItemCarModel"
        '
        'ReportIndustryGlassItemGlassType
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemGlassType)
        Me.ReportIndustryGlassItemGlassType.Control = Me.ItemGlassType
        Me.ReportIndustryGlassItemGlassType.Name = "ReportIndustryGlassItemGlassType"
        Me.ReportIndustryGlassItemGlassType.Text = "نوع الزجاج :"
        Me.ItemGlassType.Name = "ItemGlassType"
        '
        'ReportIndustryGlassItemGlassColor
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemGlassColor)
        Me.ReportIndustryGlassItemGlassColor.Control = Me.ItemGlassColor
        Me.ReportIndustryGlassItemGlassColor.Name = "ReportIndustryGlassItemGlassColor"
        Me.ReportIndustryGlassItemGlassColor.Text = "لون الزجاج :"
        Me.ItemGlassColor.Name = "ItemGlassColor"
        '
        'ReportIndustryGlassItemAlmaqas
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemAlmaqas)
        Me.ReportIndustryGlassItemAlmaqas.Control = Me.ItemAlmaqas
        Me.ReportIndustryGlassItemAlmaqas.Name = "ReportIndustryGlassItemAlmaqas"
        Me.ReportIndustryGlassItemAlmaqas.Text = "المقاس :"
        Me.ItemAlmaqas.Name = "ItemAlmaqas"
        '
        'ReportIndustryGlassItemStoreName
        '
        Me.ReportIndustryGlassLayout.Controls.Add(Me.ItemStoreName)
        Me.ReportIndustryGlassItemStoreName.Control = Me.ItemStoreName
        Me.ReportIndustryGlassItemStoreName.Name = "ReportIndustryGlassItemStoreName"
        Me.ReportIndustryGlassItemStoreName.Text = "مكان التخزين :"
        Me.ItemStoreName.Name = "ItemStoreName"
        '
        'XtraTabPage_Car
        '
        Me.XtraTabPage_Car.Controls.Add(Me.ReportIndustryCarLayout)
        Me.XtraTabPage_Car.Name = "XtraTabPage_Car"
        Me.XtraTabPage_Car.Text = "السيارة"
        '
        'ReportIndustryCarLayout
        '
        Me.ReportIndustryCarLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportIndustryCarLayout.Name = "ReportIndustryCarLayout"
        Me.ReportIndustryCarLayout.Root = Me.ReportIndustryCarRoot
        '
        'ReportIndustryCarRoot
        '
        Me.ReportIndustryCarRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportIndustryCarCarIDNo, Me.ReportIndustryCarCarColor, Me.ReportIndustryCarCarCountry, Me.ReportIndustryCarCarYearMade, Me.ReportIndustryCarCarMeter, Me.ReportIndustryCarCarMoreInfo, Me.ReportIndustryCarCarStore, Me.ReportIndustryCarCarHajez, Me.ReportIndustryCarCarSale})
        Me.ReportIndustryCarRoot.Name = "ReportIndustryCarRoot"
        Me.ReportIndustryCarRoot.TextVisible = False
        Me.ReportIndustryCarRoot.GroupBordersVisible = False
        '
        'ReportIndustryCarCarIDNo
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarIDNo)
        Me.ReportIndustryCarCarIDNo.Control = Me.CarIDNo
        Me.ReportIndustryCarCarIDNo.Name = "ReportIndustryCarCarIDNo"
        Me.ReportIndustryCarCarIDNo.Text = "رقم الهيكل :"
        Me.CarIDNo.Name = "CarIDNo"
        '
        'ReportIndustryCarCarColor
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarColor)
        Me.ReportIndustryCarCarColor.Control = Me.CarColor
        Me.ReportIndustryCarCarColor.Name = "ReportIndustryCarCarColor"
        Me.ReportIndustryCarCarColor.Text = "لون السيارة :"
        Me.CarColor.Name = "CarColor"
        '
        'ReportIndustryCarCarCountry
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarCountry)
        Me.ReportIndustryCarCarCountry.Control = Me.CarCountry
        Me.ReportIndustryCarCarCountry.Name = "ReportIndustryCarCarCountry"
        Me.ReportIndustryCarCarCountry.Text = "بلد الصنع :"
        Me.CarCountry.Name = "CarCountry"
        '
        'ReportIndustryCarCarYearMade
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarYearMade)
        Me.ReportIndustryCarCarYearMade.Control = Me.CarYearMade
        Me.ReportIndustryCarCarYearMade.Name = "ReportIndustryCarCarYearMade"
        Me.ReportIndustryCarCarYearMade.Text = "سنة الصنع :"
        Me.CarYearMade.Name = "CarYearMade"
        '
        'ReportIndustryCarCarMeter
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarMeter)
        Me.ReportIndustryCarCarMeter.Control = Me.CarMeter
        Me.ReportIndustryCarCarMeter.Name = "ReportIndustryCarCarMeter"
        Me.ReportIndustryCarCarMeter.Text = "قراءة العداد :"
        Me.CarMeter.Name = "CarMeter"
        '
        'ReportIndustryCarCarMoreInfo
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarMoreInfo)
        Me.ReportIndustryCarCarMoreInfo.Control = Me.CarMoreInfo
        Me.ReportIndustryCarCarMoreInfo.Name = "ReportIndustryCarCarMoreInfo"
        Me.ReportIndustryCarCarMoreInfo.Text = "بيانات إضافية :"
        Me.CarMoreInfo.Name = "CarMoreInfo"
        '
        'ReportIndustryCarCarStore
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarStore)
        Me.ReportIndustryCarCarStore.Control = Me.CarStore
        Me.ReportIndustryCarCarStore.Name = "ReportIndustryCarCarStore"
        Me.ReportIndustryCarCarStore.TextVisible = False
        Me.CarStore.Name = "CarStore"
        Me.CarStore.Properties.Caption = "عرض السيارة"
        '
        'ReportIndustryCarCarHajez
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarHajez)
        Me.ReportIndustryCarCarHajez.Control = Me.CarHajez
        Me.ReportIndustryCarCarHajez.Name = "ReportIndustryCarCarHajez"
        Me.ReportIndustryCarCarHajez.TextVisible = False
        Me.CarHajez.Name = "CarHajez"
        Me.CarHajez.Properties.Caption = "حجز السيارة"
        '
        'ReportIndustryCarCarSale
        '
        Me.ReportIndustryCarLayout.Controls.Add(Me.CarSale)
        Me.ReportIndustryCarCarSale.Control = Me.CarSale
        Me.ReportIndustryCarCarSale.Name = "ReportIndustryCarCarSale"
        Me.ReportIndustryCarCarSale.TextVisible = False
        Me.CarSale.Name = "CarSale"
        Me.CarSale.Properties.Caption = "بيع السيارة"
        Me.CarStore.Properties.AllowGrayed = True
        Me.CarHajez.Properties.AllowGrayed = True
        Me.CarSale.Properties.AllowGrayed = True
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnReportMore)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSearch)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1000, 45)
        '
        'BtnSearch
        '
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.Text = "بحث"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.Text = "مسح الفلاتر"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.Text = "طباعة"
        '
        'BtnReportMore
        '
        Me.BtnReportMore.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnReportMore.Name = "BtnReportMore"
        Me.BtnReportMore.Size = New System.Drawing.Size(96, 41)
        Me.BtnReportMore.Text = "المزيد"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Controls.Add(Me.GroupControl3)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(1000, 90)
        Me.SidePanelTop.Visible = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.BtnRefreshItemMelsavel)
        Me.GroupControl1.Controls.Add(Me.BtnRefreshItemCost)
        Me.GroupControl1.Controls.Add(Me.BtnRefreshSlahiaMelsavel)
        Me.GroupControl1.Controls.Add(Me.RealItemOnly)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Text = "بيانات الـصنف"
        '
        'StoreID
        '
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Visible = False
        '
        'BtnRefreshItemMelsavel
        '
        Me.BtnRefreshItemMelsavel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefreshItemMelsavel.Name = "BtnRefreshItemMelsavel"
        '
        'BtnRefreshItemCost
        '
        Me.BtnRefreshItemCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefreshItemCost.Name = "BtnRefreshItemCost"
        Me.BtnRefreshItemCost.Text = "تحديث تكلفة الأصناف"
        '
        'BtnRefreshSlahiaMelsavel
        '
        Me.BtnRefreshSlahiaMelsavel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefreshSlahiaMelsavel.Name = "BtnRefreshSlahiaMelsavel"
        Me.BtnRefreshSlahiaMelsavel.Text = "تحديث رصيد صلاحيات الأصناف"
        Me.BtnRefreshItemMelsavel.Text = "تحديث أرصدة الأصناف"
        '
        'RealItemOnly
        '
        Me.RealItemOnly.Name = "RealItemOnly"
        '
        'GroupControl3
        '
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Text = "لوحـة الأرقـــام"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarBarcodeCreator, Me.BarItem, Me.BarItemHaraka, Me.BarMakhzonHaraka, Me.BarItemJard})
        Me.BarManager1.MaxItemId = 5
        Me.BarManager1.SetPopupContextMenu(Me.GridControl1, Me.PopupMenu1)
        '
        'BarBarcodeCreator
        '
        Me.BarBarcodeCreator.Caption = "صانع الأكواد"
        Me.BarBarcodeCreator.Id = 0
        Me.BarBarcodeCreator.Name = "BarBarcodeCreator"
        '
        'BarItem
        '
        Me.BarItem.Caption = "بطاقة الصنف"
        Me.BarItem.Id = 1
        Me.BarItem.Name = "BarItem"
        '
        'BarItemHaraka
        '
        Me.BarItemHaraka.Caption = "حـركـة صـنـف"
        Me.BarItemHaraka.Id = 2
        Me.BarItemHaraka.Name = "BarItemHaraka"
        '
        'BarMakhzonHaraka
        '
        Me.BarMakhzonHaraka.Caption = "حـركـة الـمـخـزون"
        Me.BarMakhzonHaraka.Id = 3
        Me.BarMakhzonHaraka.Name = "BarMakhzonHaraka"
        '
        'BarItemJard
        '
        Me.BarItemJard.Caption = "تسويات جردية"
        Me.BarItemJard.Id = 4
        Me.BarItemJard.Name = "BarItemJard"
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
        Me.PopupMenu1.ItemLinks.Add(Me.BarBarcodeCreator)
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'ReportCommandsManager
        '
        Me.ReportCommandsManager.Form = Me
        Me.ReportCommandsManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ReportActionBtnRefreshItemMelsavel, Me.ReportActionBtnRefreshItemCost, Me.ReportActionBtnRefreshSlahiaMelsavel})
        Me.ReportCommandsManager.MaxItemId = 3
        '
        'ReportActionBtnRefreshItemMelsavel
        '
        Me.ReportActionBtnRefreshItemMelsavel.Caption = "تحديث أرصدة الأصناف"
        Me.ReportActionBtnRefreshItemMelsavel.Id = 0
        Me.ReportActionBtnRefreshItemMelsavel.Name = "ReportActionBtnRefreshItemMelsavel"
        '
        'ReportActionBtnRefreshItemCost
        '
        Me.ReportActionBtnRefreshItemCost.Id = 1
        Me.ReportActionBtnRefreshItemCost.Name = "ReportActionBtnRefreshItemCost"
        Me.ReportActionBtnRefreshItemCost.Caption = "تحديث تكلفة الأصناف"
        '
        'ReportActionBtnRefreshSlahiaMelsavel
        '
        Me.ReportActionBtnRefreshSlahiaMelsavel.Id = 2
        Me.ReportActionBtnRefreshSlahiaMelsavel.Name = "ReportActionBtnRefreshSlahiaMelsavel"
        Me.ReportActionBtnRefreshSlahiaMelsavel.Caption = "تحديث رصيد صلاحيات الأصناف"
        '
        'ReportCommandsMenu
        '
        Me.ReportCommandsMenu.ItemLinks.Add(Me.ReportActionBtnRefreshItemMelsavel)
        Me.ReportCommandsMenu.ItemLinks.Add(Me.ReportActionBtnRefreshItemCost)
        Me.ReportCommandsMenu.ItemLinks.Add(Me.ReportActionBtnRefreshSlahiaMelsavel)
        Me.ReportCommandsMenu.Manager = Me.ReportCommandsManager
        Me.ReportCommandsMenu.Name = "ReportCommandsMenu"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'FrmMakhzonMelsavel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.KeyPreview = True
        Me.Name = "FrmMakhzonMelsavel"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Tag = "المخزون"
        Me.Text = "أرصدة المخزون"
        CType(Me.ReportCommandsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportCommandsManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportIndustryCarLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportIndustryGlassLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportExpiryLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportIndustryCarLayout.ResumeLayout(False)
        Me.ReportIndustryGlassLayout.ResumeLayout(False)
        Me.ReportExpiryLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.XtraTabPage_Car.ResumeLayout(False)
        Me.XtraTabPage_Gartefen.ResumeLayout(False)
        Me.XtraTabControl1.ResumeLayout(False)
        Me.GroupSlahiaDate.ResumeLayout(False)
        Me.GroupControl1.ResumeLayout(False)
        Me.SidePanelTop.ResumeLayout(False)
        Me.PanelControl1.ResumeLayout(False)
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeaderLayout.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
