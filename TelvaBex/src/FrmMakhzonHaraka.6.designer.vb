Partial Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart7()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMakhzonHaraka))
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0!}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 20.0!}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0!}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 35.0!}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 110.0!}})
        CType(Me.ReportQuickFilters, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0!}})
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutStoreName, Me.ReportLayoutItemName, Me.ReportLayoutFilterButton})
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        CType(Me.ReportLayoutFilterButton, DevExpress.XtraLayout.BaseLayoutItem).TextVisible = False
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 4
        '
        'ReportLayoutItemName
        '
        CType(Me.ReportLayoutItemName, DevExpress.XtraLayout.BaseLayoutItem).OptionsTableLayoutItem.ColumnIndex = 3
        CType(Me.ReportLayoutItemName, DevExpress.XtraLayout.BaseLayoutItem).OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutItemName.Text = "الصنف"
        CType(Me.ReportLayoutFilterButton, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        CType(Me.ReportDrawerRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        CType(Me.ReportDrawerRoot, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        CType(Me.ReportDrawerRoot, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        CType(Me.ReportDrawerRoot, DevExpress.XtraLayout.LayoutGroup).Size = New System.Drawing.Size(432, 345)
        CType(Me.ReportPrimaryFilters, DevExpress.XtraLayout.BaseLayoutItem).Location = New System.Drawing.Point(0, 0)
        CType(Me.ReportAdvancedFilters, DevExpress.XtraLayout.BaseLayoutItem).Location = New System.Drawing.Point(0, 310)
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        CType(Me.ReportDrawerSpace, DevExpress.XtraLayout.BaseLayoutItem).Location = New System.Drawing.Point(0, 600)
        CType(Me.ReportDrawerSpace, DevExpress.XtraLayout.BaseLayoutItem).Size = New System.Drawing.Size(400, 10)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
        '
        'ReportDrawerLayout
        '
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(432, 345)
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(432, 345)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(432, 32)
        '
        'ReportDrawerTitle
        '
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
        '
        'BtnReportFilters
        '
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
        '
        'BtnPinReportFilters
        '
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
        '
        'ReportDrawerHeaderLayout
        '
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
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        Me.ReportResultsHost.Controls.Add(Me.LblLastManufactured)
        Me.ReportResultsHost.Controls.Add(Me.ReportStatisticsHost)
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        CType(Me.ReportLayoutChReportWithBigUnity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChHajezHarakaOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTxtItemBarcode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSlahiaDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutShippingComName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName_Mandob, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDateSada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDateSada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFatoraType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSheetName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDocumentTypeName, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.ReportTotalsQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportTotalsQuantityRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportTotalsQuantity.Root = Me.ReportTotalsQuantityRoot
        Me.ReportTotalsQuantity.Name = "ReportTotalsQuantity"
        Me.ReportTotalsQuantity.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportTotalsQuantity.Size = New System.Drawing.Size(900, 34)
        Me.ReportTotalsQuantity.AllowCustomization = False
        Me.ReportTotalsQuantity.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportTotalsQuantityRoot.Name = "ReportTotalsQuantityRoot"
        CType(Me.ReportTotalsQuantityRoot, DevExpress.XtraLayout.BaseLayoutItem).TextVisible = False
        CType(Me.ReportTotalsQuantityRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        CType(Me.ReportTotalsQuantityRoot, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 1, 1)
        CType(Me.ReportTotalsQuantityRoot, DevExpress.XtraLayout.LayoutGroup).LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        CType(Me.ReportTotalsQuantityRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R},
                                                                                                                                New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R},
                                                                                                                                New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}})
        CType(Me.ReportTotalsQuantityRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Height = 100.0R}})
        Me.ReportTotalsQuantity.Controls.Add(Me.TotalKmiaShra)
        Me.TotalKmiaShra.Properties.ReadOnly = True
        Me.TotalKmiaShra.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaShra.Name = "ReportTotalTotalKmiaShra"
        Me.ReportTotalTotalKmiaShra.Control = Me.TotalKmiaShra
        Me.ReportTotalTotalKmiaShra.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaShra.Text = "إجمالي الوارد :"
        CType(Me.ReportTotalTotalKmiaShra, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalKmiaShra.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalKmiaShra, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaShra.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportTotalsQuantity.Controls.Add(Me.TotalKmiaPay)
        Me.TotalKmiaPay.Properties.ReadOnly = True
        Me.TotalKmiaPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaPay.Name = "ReportTotalTotalKmiaPay"
        Me.ReportTotalTotalKmiaPay.Control = Me.TotalKmiaPay
        Me.ReportTotalTotalKmiaPay.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaPay.Text = "إجمالي الصادر :"
        CType(Me.ReportTotalTotalKmiaPay, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalKmiaPay.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalKmiaPay, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaPay.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportTotalsQuantity.Controls.Add(Me.TotalAlfarq)
        Me.TotalAlfarq.Properties.ReadOnly = True
        Me.TotalAlfarq.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalAlfarq.Name = "ReportTotalTotalAlfarq"
        Me.ReportTotalTotalAlfarq.Control = Me.TotalAlfarq
        Me.ReportTotalTotalAlfarq.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalAlfarq.Text = "الفرق :"
        CType(Me.ReportTotalTotalAlfarq, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalAlfarq.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalAlfarq, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalAlfarq.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportTotalsQuantityRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportTotalTotalKmiaShra, Me.ReportTotalTotalKmiaPay, Me.ReportTotalTotalAlfarq})
        Me.LabelControl6.Visible = False
        Me.LabelControl10.Visible = False
        Me.LabelControl12.Visible = False
        CType(Me.ReportTotalsQuantityRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.Controls.Add(Me.ReportTotalsQuantity)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        CType(Me.ReportTotalsValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportTotalsValueRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportTotalsValue.Root = Me.ReportTotalsValueRoot
        Me.ReportTotalsValue.Name = "ReportTotalsValue"
        Me.ReportTotalsValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTotalsValue.Size = New System.Drawing.Size(900, 34)
        Me.ReportTotalsValue.AllowCustomization = False
        Me.ReportTotalsValue.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportTotalsValueRoot.Name = "ReportTotalsValueRoot"
        CType(Me.ReportTotalsValueRoot, DevExpress.XtraLayout.BaseLayoutItem).TextVisible = False
        CType(Me.ReportTotalsValueRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        CType(Me.ReportTotalsValueRoot, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 1, 1)
        CType(Me.ReportTotalsValueRoot, DevExpress.XtraLayout.LayoutGroup).LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        CType(Me.ReportTotalsValueRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R},
                                                                                                                             New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R},
                                                                                                                             New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}})
        CType(Me.ReportTotalsValueRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Height = 100.0R}})
        Me.ReportTotalsValue.Controls.Add(Me.TotalKmiaShra_Qema)
        Me.TotalKmiaShra_Qema.Properties.ReadOnly = True
        Me.TotalKmiaShra_Qema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra_Qema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaShra_Qema.Name = "ReportTotalTotalKmiaShra_Qema"
        Me.ReportTotalTotalKmiaShra_Qema.Control = Me.TotalKmiaShra_Qema
        Me.ReportTotalTotalKmiaShra_Qema.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaShra_Qema.Text = "قيمة الوارد :"
        CType(Me.ReportTotalTotalKmiaShra_Qema, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalKmiaShra_Qema.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalKmiaShra_Qema, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaShra_Qema.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportTotalsValue.Controls.Add(Me.TotalKmiaPay_Qema)
        Me.TotalKmiaPay_Qema.Properties.ReadOnly = True
        Me.TotalKmiaPay_Qema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay_Qema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaPay_Qema.Name = "ReportTotalTotalKmiaPay_Qema"
        Me.ReportTotalTotalKmiaPay_Qema.Control = Me.TotalKmiaPay_Qema
        Me.ReportTotalTotalKmiaPay_Qema.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaPay_Qema.Text = "قيمة الصادر :"
        CType(Me.ReportTotalTotalKmiaPay_Qema, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalKmiaPay_Qema.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalKmiaPay_Qema, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaPay_Qema.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportTotalsValue.Controls.Add(Me.TotalAlfarq_Qema)
        Me.TotalAlfarq_Qema.Properties.ReadOnly = True
        Me.TotalAlfarq_Qema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq_Qema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalAlfarq_Qema.Name = "ReportTotalTotalAlfarq_Qema"
        Me.ReportTotalTotalAlfarq_Qema.Control = Me.TotalAlfarq_Qema
        Me.ReportTotalTotalAlfarq_Qema.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalAlfarq_Qema.Text = "فرق القيمة :"
        CType(Me.ReportTotalTotalAlfarq_Qema, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalAlfarq_Qema.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalAlfarq_Qema, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalAlfarq_Qema.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportTotalsValueRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportTotalTotalKmiaShra_Qema, Me.ReportTotalTotalKmiaPay_Qema, Me.ReportTotalTotalAlfarq_Qema})
        Me.LabelControl13.Visible = False
        Me.LabelControl15.Visible = False
        Me.LabelControl14.Visible = False
        CType(Me.ReportTotalsValueRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSumQema.Controls.Add(Me.ReportTotalsValue)
        CType(Me.ReportTotalsCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportTotalsCostRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportTotalsCost.Root = Me.ReportTotalsCostRoot
        Me.ReportTotalsCost.Name = "ReportTotalsCost"
        Me.ReportTotalsCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTotalsCost.Size = New System.Drawing.Size(900, 34)
        Me.ReportTotalsCost.AllowCustomization = False
        Me.ReportTotalsCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportTotalsCostRoot.Name = "ReportTotalsCostRoot"
        CType(Me.ReportTotalsCostRoot, DevExpress.XtraLayout.BaseLayoutItem).TextVisible = False
        CType(Me.ReportTotalsCostRoot, DevExpress.XtraLayout.LayoutGroup).GroupBordersVisible = False
        CType(Me.ReportTotalsCostRoot, DevExpress.XtraLayout.BaseLayoutItem).Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 1, 1)
        CType(Me.ReportTotalsCostRoot, DevExpress.XtraLayout.LayoutGroup).LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        CType(Me.ReportTotalsCostRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R},
                                                                                                                              New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R},
                                                                                                                              New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}})
        CType(Me.ReportTotalsCostRoot, DevExpress.XtraLayout.LayoutGroup).OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Height = 100.0R}})
        Me.ReportTotalsCost.Controls.Add(Me.TotalKmiaShra_CostQema)
        Me.TotalKmiaShra_CostQema.Properties.ReadOnly = True
        Me.TotalKmiaShra_CostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra_CostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaShra_CostQema.Name = "ReportTotalTotalKmiaShra_CostQema"
        Me.ReportTotalTotalKmiaShra_CostQema.Control = Me.TotalKmiaShra_CostQema
        Me.ReportTotalTotalKmiaShra_CostQema.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaShra_CostQema.Text = "تكلفة الوارد :"
        CType(Me.ReportTotalTotalKmiaShra_CostQema, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalKmiaShra_CostQema.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalKmiaShra_CostQema, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaShra_CostQema.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportTotalsCost.Controls.Add(Me.TotalKmiaPay_CostQema)
        Me.TotalKmiaPay_CostQema.Properties.ReadOnly = True
        Me.TotalKmiaPay_CostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay_CostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaPay_CostQema.Name = "ReportTotalTotalKmiaPay_CostQema"
        Me.ReportTotalTotalKmiaPay_CostQema.Control = Me.TotalKmiaPay_CostQema
        Me.ReportTotalTotalKmiaPay_CostQema.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaPay_CostQema.Text = "تكلفة الصادر :"
        CType(Me.ReportTotalTotalKmiaPay_CostQema, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalKmiaPay_CostQema.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalKmiaPay_CostQema, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaPay_CostQema.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportTotalsCost.Controls.Add(Me.TotalAlfarq_CostQema)
        Me.TotalAlfarq_CostQema.Properties.ReadOnly = True
        Me.TotalAlfarq_CostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq_CostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalAlfarq_CostQema.Name = "ReportTotalTotalAlfarq_CostQema"
        Me.ReportTotalTotalAlfarq_CostQema.Control = Me.TotalAlfarq_CostQema
        Me.ReportTotalTotalAlfarq_CostQema.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalAlfarq_CostQema.Text = "فرق التكلفة :"
        CType(Me.ReportTotalTotalAlfarq_CostQema, DevExpress.XtraLayout.BaseLayoutItem).TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportTotalTotalAlfarq_CostQema.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        CType(Me.ReportTotalTotalAlfarq_CostQema, DevExpress.XtraLayout.BaseLayoutItem).TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalAlfarq_CostQema.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportTotalsCostRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportTotalTotalKmiaShra_CostQema, Me.ReportTotalTotalKmiaPay_CostQema, Me.ReportTotalTotalAlfarq_CostQema})
        Me.LabelControl20.Visible = False
        Me.LabelControl21.Visible = False
        Me.LabelControl22.Visible = False
        CType(Me.ReportTotalsCostRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsCost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.Controls.Add(Me.ReportTotalsCost)
        Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl4.Height = 34
        Me.GroupSumQema.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupSumQema.Height = 34
        Me.SidePanel1.Height = 105
        '
        'FrmMakhzonHaraka
        '
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.ReportCommandsManager.Form = Me
        Me.ReportCommandsManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ReportActionBtnPrintGroupHaraka, Me.ReportActionBtnTopItemSale, Me.ReportActionBtnBottomItemSale, Me.ReportActionItemNotSale, Me.ReportActionBtnRefreshItemMelsavel, Me.ReportActionBtnTalabyatReport})
        Me.ReportCommandsManager.MaxItemId = 6
        CType(Me.ReportCommandsMenu, DevExpress.XtraBars.PopupMenuBase).Manager = Me.ReportCommandsManager
        CType(Me.ReportCommandsMenu, DevExpress.XtraBars.PopupMenuBase).Name = "ReportCommandsMenu"
        CType(Me.ReportCommandsMenu, DevExpress.XtraBars.PopupMenuBase).AddItems(New DevExpress.XtraBars.BarItem() {Me.ReportActionBtnPrintGroupHaraka, Me.ReportActionBtnTopItemSale, Me.ReportActionBtnBottomItemSale, Me.ReportActionItemNotSale, Me.ReportActionBtnRefreshItemMelsavel, Me.ReportActionBtnTalabyatReport})
        Me.BtnReportMore.Name = "BtnReportMore"
        Me.BtnReportMore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportMore.Size = New System.Drawing.Size(98, 41)
        Me.BtnReportMore.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnReportMore.ToolTip = "أوامر التقرير الإضافية"
        Me.BtnReportMore.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnReportMore.ImageOptions.SvgImage = CType(resources.GetObject("ReportMoreImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportMore.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportMore.Text = "المزيد"
        Me.BtnReportMore.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportMore.ImageOptions.ImageToTextIndent = 6
        '
        'BtnManufacturingDemand
        '
        Me.BtnManufacturingDemand.Name = "BtnManufacturingDemand"
        Me.BtnManufacturingDemand.Text = "مذكرة تصنيع مجمعة"
        Me.BtnManufacturingDemand.ToolTip = "إنشاء مسودة تصنيع من الحركات المحددة"
        Me.BtnManufacturingDemand.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnManufacturingDemand.Size = New System.Drawing.Size(212, 41)
        Me.BtnManufacturingDemand.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnManufacturingDemand.Visible = False
        Me.BtnManufacturingDemand.Enabled = False
        Me.BtnManufacturingDemand.ImageOptions.SvgImage = CType(resources.GetObject("ManufacturingDemandImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnManufacturingDemand.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnManufacturingDemand.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnManufacturingDemand.ImageOptions.ImageToTextIndent = 6
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnManufacturingDemand, 0)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnReportMore, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 3)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSearch, 4)
        Me.BtnPrintGroupHaraka.Visible = False
        Me.BtnPrintGroupHaraka.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnPrintGroupHaraka.Name = "ReportActionBtnPrintGroupHaraka"
        Me.ReportActionBtnPrintGroupHaraka.Caption = "طباعة حركة مجمعة"
        Me.ReportActionBtnPrintGroupHaraka.Id = 0
        Me.ReportActionBtnPrintGroupHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrintGroupHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnPrintGroupHaraka.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnTopItemSale.Visible = False
        Me.BtnTopItemSale.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnTopItemSale.Name = "ReportActionBtnTopItemSale"
        Me.ReportActionBtnTopItemSale.Caption = "الأصناف الأكثر مبيعاً"
        Me.ReportActionBtnTopItemSale.Id = 1
        Me.ReportActionBtnTopItemSale.ImageOptions.SvgImage = CType(resources.GetObject("BtnTopItemSale.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnTopItemSale.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnBottomItemSale.Visible = False
        Me.BtnBottomItemSale.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnBottomItemSale.Name = "ReportActionBtnBottomItemSale"
        Me.ReportActionBtnBottomItemSale.Caption = "الأصناف الأقل مبيعاً"
        Me.ReportActionBtnBottomItemSale.Id = 2
        Me.ReportActionBtnBottomItemSale.ImageOptions.SvgImage = CType(resources.GetObject("BtnBottomItemSale.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnBottomItemSale.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ItemNotSale.Visible = False
        Me.ItemNotSale.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionItemNotSale.Name = "ReportActionItemNotSale"
        Me.ReportActionItemNotSale.Caption = "الأصناف غير المباعة"
        Me.ReportActionItemNotSale.Id = 3
        Me.ReportActionItemNotSale.ImageOptions.SvgImage = CType(resources.GetObject("ItemNotSale.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionItemNotSale.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnRefreshItemMelsavel.Visible = False
        Me.BtnRefreshItemMelsavel.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnRefreshItemMelsavel.Name = "ReportActionBtnRefreshItemMelsavel"
        Me.ReportActionBtnRefreshItemMelsavel.Caption = "تحديث أرصدة الأصناف"
        Me.ReportActionBtnRefreshItemMelsavel.Id = 4
        Me.ReportActionBtnRefreshItemMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefreshItemMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnRefreshItemMelsavel.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnTalabyatReport.Visible = False
        Me.BtnTalabyatReport.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnTalabyatReport.Name = "ReportActionBtnTalabyatReport"
        Me.ReportActionBtnTalabyatReport.Caption = "تقرير الطلبيات"
        Me.ReportActionBtnTalabyatReport.Id = 5
        Me.ReportActionBtnTalabyatReport.ImageOptions.SvgImage = CType(resources.GetObject("BtnTalabyatReport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnTalabyatReport.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ReportActionBtnTalabyatReport.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.colItemName.Width = ReportGridAutoLayoutRowLimit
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
