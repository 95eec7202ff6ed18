Partial Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMojmalDakhl))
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
        Me.ReportTotalsProfit = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportTotalsProfitRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportTotalTotalPay = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalCost = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalRebah = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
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
        Me.ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFatoraType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeName_Mandob = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShippingComName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromDateSada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDateSada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTxtItemBarcode = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutGroup_Gartefen = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportActivityRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportActivityItemAlraqmAltejary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityItemCarName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityItemCarModel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityItemGlassType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityItemGlassColor = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityItemAlmaqas = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportActivityItemStoreName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDateSada = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDateSada = New DevExpress.XtraEditors.DateEdit()
        Me.ShippingComID = New DevExpress.XtraEditors.TextEdit()
        Me.ShippingComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_Mandob = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Mandob = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl31 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Group_Gartefen = New DevExpress.XtraEditors.GroupControl()
        Me.ItemStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAlmaqas = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemGlassColor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGlassType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemCarModel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCarName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemAlraqmAltejary = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelItemFilterGroup = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.ReportStatisticsHost = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategoryID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroupID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemClassificationID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMandobQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAllocatedDiscountBase = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProfitDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlrebah = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalCost = New DevExpress.XtraEditors.TextEdit()
        Me.TotalRebah = New DevExpress.XtraEditors.TextEdit()
        Me.TotalPay = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.FromDateSada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDateSada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShippingComID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShippingComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_Gartefen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_Gartefen.SuspendLayout()
        CType(Me.ItemStoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAlmaqas.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGlassColor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGlassType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCarModel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCarName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAlraqmAltejary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TotalCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalRebah.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSearch)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 495)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(901, 45)
        Me.PanelControl1.TabIndex = 1
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 0)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSearch, 2)
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(746, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.TabIndex = 5
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(797, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.TabIndex = 4
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSearch
        '
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.Location = New System.Drawing.Point(848, 2)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.TabIndex = 0
        Me.BtnSearch.ToolTip = "البـحـث (F11)"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(901, 230)
        Me.SidePanelTop.TabIndex = 7
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LabelControl21)
        Me.GroupControl1.Controls.Add(Me.LabelControl22)
        Me.GroupControl1.Controls.Add(Me.ShippingComID)
        Me.GroupControl1.Controls.Add(Me.LabelControl19)
        Me.GroupControl1.Controls.Add(Me.TreeID_Mandob)
        Me.GroupControl1.Controls.Add(Me.LabelControl31)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.BranchID)
        Me.GroupControl1.Controls.Add(Me.LabelControl27)
        Me.GroupControl1.Controls.Add(Me.LabelControl26)
        Me.GroupControl1.Controls.Add(Me.TreeID)
        Me.GroupControl1.Controls.Add(Me.LabelControl18)
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.LabelControl16)
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.LabelItemFilterGroup)
        Me.GroupControl1.Controls.Add(Me.LabelControl9)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.ItemID)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        For Each ctrl As Control In Me.GroupControl1.Controls
            ctrl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Next
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(221, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(680, 230)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الـصنف"
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(595, 157)
        Me.LabelControl21.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl21.TabIndex = 183
        Me.LabelControl21.Text = "تاريخ السداد من :"
        '
        'FromDateSada
        '
        Me.FromDateSada.EditValue = Nothing
        Me.FromDateSada.EnterMoveNextControl = True
        Me.FromDateSada.Location = New System.Drawing.Point(445, 152)
        Me.FromDateSada.Name = "FromDateSada"
        Me.FromDateSada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDateSada.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDateSada.Size = New System.Drawing.Size(145, 22)
        Me.FromDateSada.TabIndex = 184
        Me.FromDateSada.TabStop = False
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(155, 189)
        Me.LabelControl22.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(22, 13)
        Me.LabelControl22.TabIndex = 185
        Me.LabelControl22.Text = "إلى :"
        '
        'ToDateSada
        '
        Me.ToDateSada.EditValue = Nothing
        Me.ToDateSada.EnterMoveNextControl = True
        Me.ToDateSada.Location = New System.Drawing.Point(5, 184)
        Me.ToDateSada.Name = "ToDateSada"
        Me.ToDateSada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDateSada.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDateSada.Size = New System.Drawing.Size(145, 22)
        Me.ToDateSada.TabIndex = 186
        Me.ToDateSada.TabStop = False
        '
        'ShippingComID
        '
        Me.ShippingComID.EnterMoveNextControl = True
        Me.ShippingComID.Location = New System.Drawing.Point(140, 120)
        Me.ShippingComID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShippingComID.Name = "ShippingComID"
        Me.ShippingComID.Properties.ReadOnly = True
        Me.ShippingComID.Size = New System.Drawing.Size(12, 22)
        Me.ShippingComID.TabIndex = 29
        Me.ShippingComID.TabStop = False
        Me.ShippingComID.ToolTip = "رقم العملية"
        Me.ShippingComID.Visible = False
        '
        'ShippingComName
        '
        Me.ShippingComName.Location = New System.Drawing.Point(445, 120)
        Me.ShippingComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShippingComName.Name = "ShippingComName"
        Me.ShippingComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ShippingComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShippingComName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShippingComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.ShippingComName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ShippingComName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShippingComName.Size = New System.Drawing.Size(145, 22)
        Me.ShippingComName.TabIndex = 10
        Me.ShippingComName.TabStop = False
        Me.ShippingComName.Tag = "*"
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(595, 125)
        Me.LabelControl19.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl19.TabIndex = 28
        Me.LabelControl19.Text = "التوصيـل :"
        '
        'TreeID_Mandob
        '
        Me.TreeID_Mandob.EnterMoveNextControl = True
        Me.TreeID_Mandob.Location = New System.Drawing.Point(457, 120)
        Me.TreeID_Mandob.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Mandob.Name = "TreeID_Mandob"
        Me.TreeID_Mandob.Properties.ReadOnly = True
        Me.TreeID_Mandob.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_Mandob.TabIndex = 182
        Me.TreeID_Mandob.TabStop = False
        Me.TreeID_Mandob.ToolTip = "رقم العملية"
        Me.TreeID_Mandob.Visible = False
        '
        'TreeName_Mandob
        '
        Me.TreeName_Mandob.Location = New System.Drawing.Point(5, 152)
        Me.TreeName_Mandob.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Mandob.Name = "TreeName_Mandob"
        Me.TreeName_Mandob.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Mandob.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeName_Mandob.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Mandob.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Mandob.Size = New System.Drawing.Size(365, 22)
        Me.TreeName_Mandob.TabIndex = 11
        Me.TreeName_Mandob.TabStop = False
        Me.TreeName_Mandob.Tag = "*"
        '
        'LabelControl31
        '
        Me.LabelControl31.Location = New System.Drawing.Point(375, 157)
        Me.LabelControl31.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl31.Name = "LabelControl31"
        Me.LabelControl31.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl31.TabIndex = 181
        Me.LabelControl31.Text = "المندوب :"
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(457, 88)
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
        Me.ProjectID.Location = New System.Drawing.Point(457, 88)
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
        Me.TreeCostID.Location = New System.Drawing.Point(457, 88)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 23
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(445, 88)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(145, 22)
        Me.TreeCostName.TabIndex = 8
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(595, 93)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 22
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'LabelControl26
        '
        Me.LabelControl26.Location = New System.Drawing.Point(375, 61)
        Me.LabelControl26.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl26.TabIndex = 15
        Me.LabelControl26.Text = "حالة الفاتورة :"
        '
        'FatoraType
        '
        Me.FatoraType.EditValue = "الكــل"
        Me.FatoraType.Location = New System.Drawing.Point(225, 56)
        Me.FatoraType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FatoraType.Properties.Items.AddRange(New Object() {"الكــل", "خالص", "غير خالص", "فاتورة حجز"})
        Me.FatoraType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FatoraType.Size = New System.Drawing.Size(145, 22)
        Me.FatoraType.TabIndex = 5
        Me.FatoraType.TabStop = False
        Me.FatoraType.Tag = "index"
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(790, 88)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 22)
        Me.TreeID.TabIndex = 20
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        '
        'LabelControl18
        '
        Me.LabelControl18.Location = New System.Drawing.Point(375, 125)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl18.TabIndex = 19
        Me.LabelControl18.Text = "اسم الحساب :"
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(5, 120)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(365, 22)
        Me.TreeName.TabIndex = 7
        Me.TreeName.TabStop = False
        Me.TreeName.Tag = "*"
        '
        'StoreID
        '
        Me.StoreID.Location = New System.Drawing.Point(140, 88)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 26
        Me.StoreID.TabStop = False
        Me.StoreID.Tag = "CLEAR"
        Me.StoreID.Visible = False
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(375, 93)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl16.TabIndex = 25
        Me.LabelControl16.Text = "المخزن :"
        '
        'StoreName
        '
        Me.StoreName.EnterMoveNextControl = True
        Me.StoreName.Location = New System.Drawing.Point(225, 88)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Size = New System.Drawing.Size(145, 22)
        Me.StoreName.TabIndex = 9
        Me.StoreName.Tag = "CLEAR"
        '
        'Group_Gartefen
        '
        Me.Group_Gartefen.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_Gartefen.Controls.Add(Me.ItemStoreName)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl20)
        Me.Group_Gartefen.Controls.Add(Me.ItemAlmaqas)
        Me.Group_Gartefen.Controls.Add(Me.ItemGlassColor)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl10)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl14)
        Me.Group_Gartefen.Controls.Add(Me.ItemGlassType)
        Me.Group_Gartefen.Controls.Add(Me.ItemCarModel)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl11)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl12)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl17)
        Me.Group_Gartefen.Controls.Add(Me.ItemCarName)
        Me.Group_Gartefen.Controls.Add(Me.ItemAlraqmAltejary)
        Me.Group_Gartefen.Controls.Add(Me.LabelControl15)
        Me.Group_Gartefen.Location = New System.Drawing.Point(0, 152)
        Me.Group_Gartefen.Name = "Group_Gartefen"
        Me.Group_Gartefen.ShowCaption = False
        Me.Group_Gartefen.Size = New System.Drawing.Size(674, 72)
        Me.Group_Gartefen.TabIndex = 28
        Me.Group_Gartefen.Visible = False
        '
        'ItemStoreName
        '
        Me.ItemStoreName.EnterMoveNextControl = True
        Me.ItemStoreName.Location = New System.Drawing.Point(500, 39)
        Me.ItemStoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemStoreName.Name = "ItemStoreName"
        Me.ItemStoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemStoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemStoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemStoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemStoreName.Size = New System.Drawing.Size(95, 22)
        Me.ItemStoreName.TabIndex = 4
        Me.ItemStoreName.Tag = "مكان التخزين"
        '
        'LabelControl20
        '
        Me.LabelControl20.Location = New System.Drawing.Point(600, 44)
        Me.LabelControl20.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl20.TabIndex = 8
        Me.LabelControl20.Text = "مكان التخزين :"
        '
        'ItemAlmaqas
        '
        Me.ItemAlmaqas.EnterMoveNextControl = True
        Me.ItemAlmaqas.Location = New System.Drawing.Point(5, 38)
        Me.ItemAlmaqas.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemAlmaqas.Name = "ItemAlmaqas"
        Me.ItemAlmaqas.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAlmaqas.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemAlmaqas.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAlmaqas.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemAlmaqas.Size = New System.Drawing.Size(95, 22)
        Me.ItemAlmaqas.TabIndex = 6
        Me.ItemAlmaqas.Tag = "المقـاس"
        '
        'ItemGlassColor
        '
        Me.ItemGlassColor.EnterMoveNextControl = True
        Me.ItemGlassColor.Location = New System.Drawing.Point(170, 38)
        Me.ItemGlassColor.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemGlassColor.Name = "ItemGlassColor"
        Me.ItemGlassColor.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGlassColor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGlassColor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGlassColor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemGlassColor.Size = New System.Drawing.Size(95, 22)
        Me.ItemGlassColor.TabIndex = 5
        Me.ItemGlassColor.Tag = "لون الزجاج"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(105, 43)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl10.TabIndex = 12
        Me.LabelControl10.Text = "المقـاس :"
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(270, 43)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl14.TabIndex = 10
        Me.LabelControl14.Text = "لون الزجاج :"
        '
        'ItemGlassType
        '
        Me.ItemGlassType.EnterMoveNextControl = True
        Me.ItemGlassType.Location = New System.Drawing.Point(335, 38)
        Me.ItemGlassType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemGlassType.Name = "ItemGlassType"
        Me.ItemGlassType.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGlassType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGlassType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGlassType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemGlassType.Size = New System.Drawing.Size(95, 22)
        Me.ItemGlassType.TabIndex = 3
        Me.ItemGlassType.Tag = "نوع الزجاج"
        '
        'ItemCarModel
        '
        Me.ItemCarModel.EnterMoveNextControl = True
        Me.ItemCarModel.Location = New System.Drawing.Point(5, 6)
        Me.ItemCarModel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemCarModel.Name = "ItemCarModel"
        Me.ItemCarModel.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCarModel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemCarModel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
        End Sub
    End Class
