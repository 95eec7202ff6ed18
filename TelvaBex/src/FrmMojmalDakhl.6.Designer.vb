Partial Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMojmalDakhl))
        CType(Me.ReportSectionPayment, DevExpress.XtraLayout.BaseLayoutItem).AppearanceItemCaption.Options.UseTextOptions = True
        CType(Me.ReportSectionPayment, DevExpress.XtraLayout.BaseLayoutItem).AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionPayment.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionTracking.Name = "ReportSectionTracking"
        Me.ReportSectionTracking.Text = "خيارات النشاط"
        CType(Me.ReportSectionTracking, DevExpress.XtraLayout.BaseLayoutItem).AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        CType(Me.ReportSectionTracking, DevExpress.XtraLayout.BaseLayoutItem).AppearanceItemCaption.Options.UseFont = True
        CType(Me.ReportSectionTracking, DevExpress.XtraLayout.BaseLayoutItem).AppearanceItemCaption.Options.UseTextOptions = True
        CType(Me.ReportSectionTracking, DevExpress.XtraLayout.BaseLayoutItem).AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionTracking.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionContext, Me.ReportLayoutTreeName, Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName, Me.ReportLayoutFatoraType, Me.ReportSectionPayment, Me.ReportLayoutFromDateSada, Me.ReportLayoutToDateSada, Me.ReportLayoutTreeName_Mandob, Me.ReportLayoutShippingComName, Me.ReportSectionTracking, Me.ReportLayoutGroup_Gartefen})
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.MaximumSize = New System.Drawing.Size(0, 0)
        Me.ReportFilterLayout.Size = New System.Drawing.Size(901, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        CType(Me.ReportFilterRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
        GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.OptionsView.ColumnAutoWidth = True
        CType(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).OptionsLayout.StoreVisualOptions = False
        GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        CType(GridView1.OptionsBehavior, DevExpress.XtraGrid.Views.Base.ColumnViewOptionsBehavior).Editable = False
        CType(GridView1.OptionsBehavior, DevExpress.XtraGrid.Views.Base.ColumnViewOptionsBehavior).ReadOnly = True
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 34.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutStoreName, Me.ReportLayoutFilterButton})
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        CType(Me.ReportDrawerRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        CType(Me.ReportDrawerRoot, DevExpress.XtraLayout.LayoutGroup).Size = New System.Drawing.Size(432, 375)
        Me.ReportPrimaryFilters.Location = New System.Drawing.Point(0, 0)
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 310)
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Location = New System.Drawing.Point(0, 600)
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(400, 10)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(432, 375)
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(432, 375)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(432, 32)
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.ReportDrawerTitle.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        Me.ReportResultsHost.Controls.Add(Me.ReportStatisticsHost)
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        CType(Me.ReportLayoutGroup_Gartefen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTxtItemBarcode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDateSada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDateSada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutShippingComName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName_Mandob, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFatoraType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutItemAltasnef, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutItemGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutItemCategory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutStoreName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportFilterLayout.ResumeLayout(False)
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportTotalsProfitRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportTotalsProfit.Root = Me.ReportTotalsProfitRoot
        Me.ReportTotalsProfit.Name = "ReportTotalsProfit"
        Me.ReportTotalsProfit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTotalsProfit.Size = New System.Drawing.Size(900, 34)
        Me.ReportTotalsProfit.AllowCustomization = False
        Me.ReportTotalsProfit.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportTotalsProfitRoot.Name = "ReportTotalsProfitRoot"
        Me.ReportTotalsProfitRoot.TextVisible = False
        CType(Me.ReportTotalsProfitRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        Me.ReportTotalsProfitRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 1, 1)
        CType(Me.ReportTotalsProfitRoot, DevExpress.XtraLayout.LayoutGroup).LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        CType(Me.ReportTotalsProfitRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}})
        CType(Me.ReportTotalsProfitRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Height = 100.0R}})
        Me.ReportTotalsProfit.Controls.Add(Me.TotalPay)
        Me.TotalPay.Properties.ReadOnly = True
        Me.TotalPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalPay.Name = "ReportTotalTotalPay"
        Me.ReportTotalTotalPay.Control = Me.TotalPay
        Me.ReportTotalTotalPay.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalPay.Text = "إجمالي المبيعات :"
        Me.ReportTotalTotalPay.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportTotalTotalPay.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportTotalTotalPay.TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalPay.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportTotalsProfit.Controls.Add(Me.TotalCost)
        Me.TotalCost.Properties.ReadOnly = True
        Me.TotalCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalCost.Name = "ReportTotalTotalCost"
        Me.ReportTotalTotalCost.Control = Me.TotalCost
        Me.ReportTotalTotalCost.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalCost.Text = "إجمالي التكلفة :"
        Me.ReportTotalTotalCost.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportTotalTotalCost.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportTotalTotalCost.TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalCost.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportTotalsProfit.Controls.Add(Me.TotalRebah)
        Me.TotalRebah.Properties.ReadOnly = True
        Me.TotalRebah.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalRebah.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalRebah.Name = "ReportTotalTotalRebah"
        Me.ReportTotalTotalRebah.Control = Me.TotalRebah
        Me.ReportTotalTotalRebah.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalRebah.Text = "مجمل الدخل :"
        Me.ReportTotalTotalRebah.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportTotalTotalRebah.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportTotalTotalRebah.TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalRebah.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportTotalsProfitRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportTotalTotalPay, Me.ReportTotalTotalCost, Me.ReportTotalTotalRebah})
        Me.LabelControl3.Visible = False
        Me.LabelControl13.Visible = False
        Me.LabelControl4.Visible = False
        CType(Me.ReportTotalsProfitRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsProfit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.Controls.Add(Me.ReportTotalsProfit)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.colItemName.Width = 200
        Me.colItemName.MinWidth = 150
        Me.colItemCategory.Width = 190
        Me.colItemCategory.MinWidth = 140
        Me.colItemGroup.Width = 130
        Me.colItemGroup.MinWidth = 100
        Me.colItemAltasnef.Width = 130
        Me.colItemAltasnef.MinWidth = 100
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث"
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر"
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة"
        Me.ResumeLayout(False)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
    End Sub

End Class
