Partial Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim ResourceManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFatoraHaraka))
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
        Me.ReportDrawerTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(ResourceManager.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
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
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(ResourceManager.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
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
        '
        'FrmFatoraHaraka
        '
        CType(Me.ReportLayoutShowDeleted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChHajezFatoraOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChWaitFatoraOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutEstehqaqSearch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutEstehqaqDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutShippingComName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName_Mandob, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDateSada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDateSada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFatoraSaarchType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFatoraType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSheetName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDocumentTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Row.Options.UseTextOptions = True
        GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnSearch
        '
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث"
        '
        'BtnNew
        '
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر"
        '
        'BtnPrint
        '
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
