Partial Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Me.TotalKmiaPay_CostQema.Properties.ReadOnly = True
        Me.TotalKmiaPay_CostQema.Size = New System.Drawing.Size(175, 22)
        Me.TotalKmiaPay_CostQema.TabIndex = 60
        Me.TotalKmiaPay_CostQema.TabStop = False
        Me.GroupSumQema.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupSumQema.Controls.Add(Me.TotalAlfarq_Qema)
        Me.GroupSumQema.Controls.Add(Me.LabelControl13)
        Me.GroupSumQema.Controls.Add(Me.LabelControl15)
        Me.GroupSumQema.Controls.Add(Me.LabelControl14)
        Me.GroupSumQema.Controls.Add(Me.TotalKmiaShra_Qema)
        Me.GroupSumQema.Controls.Add(Me.TotalKmiaPay_Qema)
        Me.GroupSumQema.Location = New System.Drawing.Point(0, 34)
        Me.GroupSumQema.Name = "GroupSumQema"
        Me.GroupSumQema.ShowCaption = False
        Me.GroupSumQema.Size = New System.Drawing.Size(932, 32)
        Me.GroupSumQema.TabIndex = 25
        Me.GroupSumQema.Text = "GroupControl4"
        Me.TotalAlfarq_Qema.EditValue = ""
        Me.TotalAlfarq_Qema.Location = New System.Drawing.Point(14, 5)
        Me.TotalAlfarq_Qema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalAlfarq_Qema.Name = "TotalAlfarq_Qema"
        Me.TotalAlfarq_Qema.Properties.Appearance.Options.UseFont = True
        Me.TotalAlfarq_Qema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq_Qema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAlfarq_Qema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAlfarq_Qema.Properties.DisplayFormat.FormatString = "d"
        Me.TotalAlfarq_Qema.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq_Qema.Properties.EditFormat.FormatString = "d"
        Me.TotalAlfarq_Qema.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq_Qema.Properties.ReadOnly = True
        Me.TotalAlfarq_Qema.Size = New System.Drawing.Size(169, 22)
        Me.TotalAlfarq_Qema.TabIndex = 64
        Me.TotalAlfarq_Qema.TabStop = False
        Me.LabelControl13.Appearance.Options.UseFont = True
        Me.LabelControl13.Location = New System.Drawing.Point(188, 10)
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl13.TabIndex = 65
        Me.LabelControl13.Text = "قيمة الـفـرق :"
        Me.LabelControl15.Appearance.Options.UseFont = True
        Me.LabelControl15.Location = New System.Drawing.Point(477, 10)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(98, 13)
        Me.LabelControl15.TabIndex = 61
        Me.LabelControl15.Text = "إجـمالي قيمة الـصادر:"
        Me.LabelControl14.Appearance.Options.UseFont = True
        Me.LabelControl14.Location = New System.Drawing.Point(794, 10)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl14.TabIndex = 63
        Me.LabelControl14.Text = "إجـمالي قيمة الـوارد :"
        Me.TotalKmiaShra_Qema.EditValue = ""
        Me.TotalKmiaShra_Qema.Location = New System.Drawing.Point(614, 5)
        Me.TotalKmiaShra_Qema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaShra_Qema.Name = "TotalKmiaShra_Qema"
        Me.TotalKmiaShra_Qema.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaShra_Qema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra_Qema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaShra_Qema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaShra_Qema.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaShra_Qema.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra_Qema.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaShra_Qema.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra_Qema.Properties.ReadOnly = True
        Me.TotalKmiaShra_Qema.Size = New System.Drawing.Size(175, 22)
        Me.TotalKmiaShra_Qema.TabIndex = 62
        Me.TotalKmiaShra_Qema.TabStop = False
        Me.TotalKmiaPay_Qema.EditValue = ""
        Me.TotalKmiaPay_Qema.Location = New System.Drawing.Point(297, 5)
        Me.TotalKmiaPay_Qema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaPay_Qema.Name = "TotalKmiaPay_Qema"
        Me.TotalKmiaPay_Qema.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaPay_Qema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay_Qema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaPay_Qema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaPay_Qema.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaPay_Qema.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay_Qema.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaPay_Qema.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay_Qema.Properties.ReadOnly = True
        Me.TotalKmiaPay_Qema.Size = New System.Drawing.Size(175, 22)
        Me.TotalKmiaPay_Qema.TabIndex = 60
        Me.TotalKmiaPay_Qema.TabStop = False
        Me.TotalAlfarq.EditValue = ""
        Me.TotalAlfarq.Location = New System.Drawing.Point(14, 8)
        Me.TotalAlfarq.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalAlfarq.Name = "TotalAlfarq"
        Me.TotalAlfarq.Properties.Appearance.Options.UseFont = True
        Me.TotalAlfarq.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAlfarq.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAlfarq.Properties.DisplayFormat.FormatString = "d"
        Me.TotalAlfarq.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq.Properties.EditFormat.FormatString = "d"
        Me.TotalAlfarq.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq.Properties.ReadOnly = True
        Me.TotalAlfarq.Size = New System.Drawing.Size(169, 22)
        Me.TotalAlfarq.TabIndex = 58
        Me.TotalAlfarq.TabStop = False
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(188, 13)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl6.TabIndex = 59
        Me.LabelControl6.Text = "الــفـــــــــــرق :"
        Me.LabelControl10.Appearance.Options.UseFont = True
        Me.LabelControl10.Location = New System.Drawing.Point(794, 13)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(92, 13)
        Me.LabelControl10.TabIndex = 57
        Me.LabelControl10.Text = "إجــــمـــالـــــي الـوارد :"
        Me.TotalKmiaPay.EditValue = ""
        Me.TotalKmiaPay.Location = New System.Drawing.Point(297, 8)
        Me.TotalKmiaPay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaPay.Name = "TotalKmiaPay"
        Me.TotalKmiaPay.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaPay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaPay.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaPay.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaPay.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay.Properties.ReadOnly = True
        Me.TotalKmiaPay.Size = New System.Drawing.Size(175, 22)
        Me.TotalKmiaPay.TabIndex = 54
        Me.TotalKmiaPay.TabStop = False
        Me.TotalKmiaShra.EditValue = ""
        Me.TotalKmiaShra.Location = New System.Drawing.Point(614, 8)
        Me.TotalKmiaShra.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaShra.Name = "TotalKmiaShra"
        Me.TotalKmiaShra.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaShra.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaShra.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaShra.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaShra.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaShra.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra.Properties.ReadOnly = True
        Me.TotalKmiaShra.Size = New System.Drawing.Size(175, 22)
        Me.TotalKmiaShra.TabIndex = 56
        Me.TotalKmiaShra.TabStop = False
        Me.LabelControl12.Appearance.Options.UseFont = True
        Me.LabelControl12.Location = New System.Drawing.Point(477, 13)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl12.TabIndex = 55
        Me.LabelControl12.Text = "إجــــمـــالـــــي الـصادر:"
        '
        'FrmMakhzonHaraka
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(840, 540)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.PanelControl1)
        Me.SidePanel1.Visible = False
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanel1.Size = New System.Drawing.Size(1, 1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmMakhzonHaraka"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "المخزون"
        Me.Text = "تقرير حركـة المخزون"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.ChReportWithBigUnity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDateSada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDateSada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShippingComID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShippingComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHajezHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemOnPayFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        Me.GroupControl4.PerformLayout()
        CType(Me.TotalAlfarq_CostQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaShra_CostQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaPay_CostQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupSumQema, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSumQema.ResumeLayout(False)
        Me.GroupSumQema.PerformLayout()
        CType(Me.TotalAlfarq_Qema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaShra_Qema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaPay_Qema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalAlfarq.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaShra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutStoreName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemCategory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemAltasnef, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutDocumentTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSheetName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFatoraType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDateSada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDateSada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeName_Mandob, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutShippingComName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSlahiaDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTxtItemBarcode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChHajezHarakaOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChReportWithBigUnity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportLayoutDocumentTypeName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportPrimaryFilters.Text = "تعريف الصنف"
        Me.ReportLayoutSheetName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutFatoraType.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutFromDateSada.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutToDateSada.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutShippingComName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutSlahiaDate.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutChHajezHarakaOnly.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutChReportWithBigUnity.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportAdvancedFilters.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.BtnSearchItem.Visible = False
        Me.BtnSearchItem.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnSearchItem.ToolTip = "اختيار الصنف ضمن الفلاتر"
        Me.BtnSearchItem.TabStop = False
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.Location = New System.Drawing.Point(0, 0)
        Me.ReportPrimaryFilters.Size = New System.Drawing.Size(416, 240)
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.TabIndex = 0
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.FromDate.TabStop = True
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDate.ToolTip = "من تاريخ"
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.TabIndex = 1
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ToDate.TabStop = True
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ReportFilterLayout.Controls.Add(Me.StoreName)
        Me.StoreName.Dock = System.Windows.Forms.DockStyle.None
        Me.StoreName.TabIndex = 2
        Me.ReportLayoutStoreName.Name = "ReportLayoutStoreName"
        Me.ReportLayoutStoreName.Control = Me.StoreName
        Me.StoreName.TabStop = True
        Me.ReportLayoutStoreName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutStoreName.Text = "المخزن :"
        Me.ReportLayoutStoreName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutStoreName.TextToControlDistance = 6
        Me.ReportLayoutStoreName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutStoreName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutStoreName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutStoreName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutStoreName.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutStoreName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutStoreName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportLayoutStoreName.OptionsTableLayoutItem.RowIndex = 0
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.ToolTip = "المخزن"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemName)
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemName.TabIndex = 1
        Me.ReportLayoutItemName.Name = "ReportLayoutItemName"
        Me.ReportLayoutItemName.Control = Me.ItemName
        Me.ItemName.TabStop = True
        Me.ReportLayoutItemName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.Text = "الصنف :"
        Me.ReportLayoutItemName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutItemName.TextToControlDistance = 6
        Me.ReportLayoutItemName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.ToolTip = "الصنف"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemCategory)
        Me.ItemCategory.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemCategory.TabIndex = 2
        Me.ReportLayoutItemCategory.Name = "ReportLayoutItemCategory"
        Me.ReportLayoutItemCategory.Control = Me.ItemCategory
        Me.ItemCategory.TabStop = True
        Me.ReportLayoutItemCategory.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemCategory.Text = "الفئة :"
        Me.ReportLayoutItemCategory.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutItemCategory.TextToControlDistance = 6
        Me.ReportLayoutItemCategory.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemCategory.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemCategory.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemCategory.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemCategory.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemCategory.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemCategory.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCategory.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemCategory.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemCategory.ToolTip = "الفئة"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemGroup)
        Me.ItemGroup.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemGroup.TabIndex = 3
        Me.ReportLayoutItemGroup.Name = "ReportLayoutItemGroup"
        Me.ReportLayoutItemGroup.Control = Me.ItemGroup
        Me.ItemGroup.TabStop = True
        Me.ReportLayoutItemGroup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemGroup.Text = "المجموعة :"
        Me.ReportLayoutItemGroup.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutItemGroup.TextToControlDistance = 6
        Me.ReportLayoutItemGroup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemGroup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemGroup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemGroup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemGroup.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGroup.ToolTip = "المجموعة"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemAltasnef)
        Me.ItemAltasnef.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemAltasnef.TabIndex = 4
        Me.ReportLayoutItemAltasnef.Name = "ReportLayoutItemAltasnef"
        Me.ReportLayoutItemAltasnef.Control = Me.ItemAltasnef
        Me.ItemAltasnef.TabStop = True
        Me.ReportLayoutItemAltasnef.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemAltasnef.Text = "التصنيف :"
        Me.ReportLayoutItemAltasnef.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutItemAltasnef.TextToControlDistance = 6
        Me.ReportLayoutItemAltasnef.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemAltasnef.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemAltasnef.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemAltasnef.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemAltasnef.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemAltasnef.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemAltasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAltasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemAltasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAltasnef.ToolTip = "التصنيف"
        Me.ReportDrawerLayout.Controls.Add(Me.DocumentTypeName)
        Me.DocumentTypeName.Dock = System.Windows.Forms.DockStyle.None
        Me.DocumentTypeName.TabIndex = 5
        Me.ReportLayoutDocumentTypeName.Name = "ReportLayoutDocumentTypeName"
        Me.ReportLayoutDocumentTypeName.Control = Me.DocumentTypeName
        Me.DocumentTypeName.TabStop = True
        Me.ReportLayoutDocumentTypeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDocumentTypeName.Text = "نوع المستند :"
        Me.ReportLayoutDocumentTypeName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutDocumentTypeName.TextToControlDistance = 6
        Me.ReportLayoutDocumentTypeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutDocumentTypeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutDocumentTypeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDocumentTypeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutDocumentTypeName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutDocumentTypeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutDocumentTypeName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutDocumentTypeName.OptionsTableLayoutItem.RowIndex = 3
        Me.DocumentTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentTypeName.ToolTip = "نوع المستند"
        Me.ReportDrawerLayout.Controls.Add(Me.TreeName)
        Me.TreeName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeName.TabIndex = 7
        Me.ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        Me.ReportLayoutTreeName.Control = Me.TreeName
        Me.TreeName.TabStop = True
        Me.ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Text = "الحساب :"
        Me.ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeName.TextToControlDistance = 6
        Me.ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 3
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.ToolTip = "الحساب"
        Me.ReportLayoutTxtItemBarcode.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTxtItemBarcode.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutTxtItemBarcode.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutItemName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutItemName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutItemName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutItemCategory.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutItemCategory.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutItemCategory.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutItemGroup.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutItemGroup.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutItemGroup.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutItemAltasnef.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutItemAltasnef.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutItemAltasnef.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTxtItemBarcode, Me.ReportLayoutItemCategory, Me.ReportLayoutItemGroup, Me.ReportLayoutItemAltasnef})
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 156)
        Me.ReportAdvancedFilters.Size = New System.Drawing.Size(416, 396)
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}})
    End Sub

End Class
