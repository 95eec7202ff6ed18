Partial Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFatoraHaraka))
        colShippingRajaa.AppearanceHeader.Options.UseTextOptions = True
        colShippingRajaa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colShippingRajaa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colShippingRajaa.Caption = "الراجع"
        colShippingRajaa.FieldName = "ShippingRajaa"
        colShippingRajaa.MinWidth = 90
        colShippingRajaa.Name = "colShippingRajaa"
        colShippingRajaa.OptionsColumn.AllowFocus = False
        colShippingRajaa.OptionsColumn.ReadOnly = True
        colShippingNote.AppearanceCell.Options.UseTextOptions = True
        colShippingNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colShippingNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colShippingNote.AppearanceHeader.Options.UseTextOptions = True
        colShippingNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colShippingNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colShippingNote.Caption = "ملاحظات الشحنة"
        colShippingNote.FieldName = "ShippingNote"
        colShippingNote.MinWidth = 90
        colShippingNote.Name = "colShippingNote"
        colShippingNote.OptionsColumn.AllowFocus = False
        colShippingNote.OptionsColumn.ReadOnly = True
        '
        'PanelControl1
        '
        PanelControl1.Controls.Add(GroupInVisibleField)
        PanelControl1.Controls.Add(BtnPrint)
        PanelControl1.Controls.Add(BtnNew)
        PanelControl1.Controls.Add(BtnSearch)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.Location = New Point(0, 495)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(936, 45)
        PanelControl1.TabIndex = 2
        PanelControl1.Controls.SetChildIndex(GroupInVisibleField, 0)
        PanelControl1.Controls.SetChildIndex(BtnPrint, 1)
        PanelControl1.Controls.SetChildIndex(BtnNew, 2)
        PanelControl1.Controls.SetChildIndex(BtnSearch, 3)
        '
        'GroupInVisibleField
        '
        GroupInVisibleField.Controls.Add(MobileNo)
        GroupInVisibleField.Controls.Add(TreeMelsavel)
        GroupInVisibleField.Dock = DockStyle.Left
        GroupInVisibleField.Location = New Point(2, 2)
        GroupInVisibleField.Name = "GroupInVisibleField"
        GroupInVisibleField.ShowCaption = False
        GroupInVisibleField.Size = New Size(71, 41)
        GroupInVisibleField.TabIndex = 9
        GroupInVisibleField.Visible = False
        '
        'MobileNo
        '
        MobileNo.AutoSize = True
        MobileNo.Location = New Point(6, 26)
        MobileNo.Margin = New Padding(4, 0, 4, 0)
        MobileNo.Name = "MobileNo"
        MobileNo.Size = New Size(58, 13)
        MobileNo.TabIndex = 28
        MobileNo.Tag = ""
        MobileNo.Text = "MobileNo"
        '
        'TreeMelsavel
        '
        TreeMelsavel.Location = New Point(10, 7)
        TreeMelsavel.Margin = New Padding(9, 8, 9, 8)
        TreeMelsavel.Name = "TreeMelsavel"
        TreeMelsavel.Size = New Size(51, 13)
        TreeMelsavel.TabIndex = 4
        TreeMelsavel.Text = "TreeMelsavel"
        '
        'BtnPrint
        '
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(781, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(96, 41)
        BtnPrint.TabIndex = 2
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        BtnNew.Dock = DockStyle.Right
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNew.Location = New Point(832, 2)
        BtnNew.Name = "BtnNew"
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.Size = New Size(126, 41)
        BtnNew.TabIndex = 1
        BtnNew.TabStop = False
        BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSearch
        '
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearch.Location = New Point(883, 2)
        BtnSearch.Name = "BtnSearch"
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.Size = New Size(90, 41)
        BtnSearch.TabIndex = 0
        BtnSearch.ToolTip = "البـحـث (F11)"
        '
        'SidePanel1
        '
        SidePanel1.BorderThickness = 0
        SidePanel1.Controls.Add(GroupControl2)
        SidePanel1.Dock = DockStyle.Bottom
        SidePanel1.Location = New Point(0, 487)
        SidePanel1.Margin = New Padding(3, 2, 3, 2)
        SidePanel1.Name = "SidePanel1"
        SidePanel1.Size = New Size(936, 75)
        SidePanel1.TabIndex = 23
        SidePanel1.Visible = False
        '
        'GroupControl2
        '
        GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        GroupControl2.Controls.Add(TotalFatoraRebah)
        GroupControl2.Controls.Add(LabelControl9)
        GroupControl2.Controls.Add(TotalAlsafy)
        GroupControl2.Controls.Add(LabelControl3)
        GroupControl2.Controls.Add(LabelControl4)
        GroupControl2.Controls.Add(TotalAlkhasm)
        GroupControl2.Controls.Add(TotalTotal)
        GroupControl2.Controls.Add(LabelControl8)
        GroupControl2.Dock = DockStyle.Right
        GroupControl2.Location = New Point(0, 0)
        GroupControl2.Margin = New Padding(3, 2, 3, 2)
        GroupControl2.Name = "GroupControl2"
        GroupControl2.ShowCaption = False
        GroupControl2.Size = New Size(936, 75)
        GroupControl2.TabIndex = 2
        GroupControl2.Text = "الـبـحـث"
        '
        'TotalFatoraRebah
        '
        TotalFatoraRebah.EditValue = ""
        TotalFatoraRebah.Location = New Point(13, 42)
        TotalFatoraRebah.Margin = New Padding(3, 2, 3, 2)
        TotalFatoraRebah.Name = "TotalFatoraRebah"
        TotalFatoraRebah.Properties.Appearance.Options.UseFont = True
        TotalFatoraRebah.Properties.Appearance.Options.UseTextOptions = True
        TotalFatoraRebah.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TotalFatoraRebah.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TotalFatoraRebah.Properties.DisplayFormat.FormatString = "d"
        TotalFatoraRebah.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalFatoraRebah.Properties.EditFormat.FormatString = "d"
        TotalFatoraRebah.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalFatoraRebah.Properties.ReadOnly = True
        TotalFatoraRebah.Size = New Size(353, 22)
        TotalFatoraRebah.TabIndex = 60
        '
        'LabelControl9
        '
        LabelControl9.Appearance.Options.UseFont = True
        LabelControl9.Location = New Point(371, 47)
        LabelControl9.Margin = New Padding(3, 2, 3, 2)
        LabelControl9.Name = "LabelControl9"
        LabelControl9.Size = New Size(90, 13)
        LabelControl9.TabIndex = 61
        LabelControl9.Text = "هامش الربح الفترة :"
        '
        'TotalAlsafy
        '
        TotalAlsafy.EditValue = ""
        TotalAlsafy.Location = New Point(13, 12)
        TotalAlsafy.Margin = New Padding(3, 2, 3, 2)
        TotalAlsafy.Name = "TotalAlsafy"
        TotalAlsafy.Properties.Appearance.Options.UseFont = True
        TotalAlsafy.Properties.Appearance.Options.UseTextOptions = True
        TotalAlsafy.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TotalAlsafy.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TotalAlsafy.Properties.DisplayFormat.FormatString = "d"
        TotalAlsafy.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalAlsafy.Properties.EditFormat.FormatString = "d"
        TotalAlsafy.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalAlsafy.Properties.ReadOnly = True
        TotalAlsafy.Size = New Size(353, 22)
        TotalAlsafy.TabIndex = 58
        '
        'LabelControl3
        '
        LabelControl3.Appearance.Options.UseFont = True
        LabelControl3.Location = New Point(371, 17)
        LabelControl3.Margin = New Padding(3, 2, 3, 2)
        LabelControl3.Name = "LabelControl3"
        LabelControl3.Size = New Size(90, 13)
        LabelControl3.TabIndex = 59
        LabelControl3.Text = "الصافي في الفترة :"
        '
        'LabelControl4
        '
        LabelControl4.Appearance.Options.UseFont = True
        LabelControl4.Location = New Point(835, 17)
        LabelControl4.Margin = New Padding(3, 2, 3, 2)
        LabelControl4.Name = "LabelControl4"
        LabelControl4.Size = New Size(92, 13)
        LabelControl4.TabIndex = 57
        LabelControl4.Text = "الإجمالي في الفترة :"
        '
        'TotalAlkhasm
        '
        TotalAlkhasm.EditValue = ""
        TotalAlkhasm.Location = New Point(467, 42)
        TotalAlkhasm.Margin = New Padding(3, 2, 3, 2)
        TotalAlkhasm.Name = "TotalAlkhasm"
        TotalAlkhasm.Properties.Appearance.Options.UseFont = True
        TotalAlkhasm.Properties.Appearance.Options.UseTextOptions = True
        TotalAlkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TotalAlkhasm.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TotalAlkhasm.Properties.DisplayFormat.FormatString = "d"
        TotalAlkhasm.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalAlkhasm.Properties.EditFormat.FormatString = "d"
        TotalAlkhasm.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalAlkhasm.Properties.ReadOnly = True
        TotalAlkhasm.Size = New Size(363, 22)
        TotalAlkhasm.TabIndex = 54
        '
        'TotalTotal
        '
        TotalTotal.EditValue = ""
        TotalTotal.Location = New Point(467, 12)
        TotalTotal.Margin = New Padding(3, 2, 3, 2)
        TotalTotal.Name = "TotalTotal"
        TotalTotal.Properties.Appearance.Options.UseFont = True
        TotalTotal.Properties.Appearance.Options.UseTextOptions = True
        TotalTotal.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TotalTotal.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TotalTotal.Properties.DisplayFormat.FormatString = "d"
        TotalTotal.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalTotal.Properties.EditFormat.FormatString = "d"
        TotalTotal.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TotalTotal.Properties.ReadOnly = True
        TotalTotal.Size = New Size(363, 22)
        TotalTotal.TabIndex = 56
        '
        'LabelControl8
        '
        LabelControl8.Appearance.Options.UseFont = True
        LabelControl8.Location = New Point(835, 47)
        LabelControl8.Margin = New Padding(3, 2, 3, 2)
        LabelControl8.Name = "LabelControl8"
        LabelControl8.Size = New Size(84, 13)
        LabelControl8.TabIndex = 55
        LabelControl8.Text = "الخصم في الفترة :"
        '
        'SidePanelTop
        '
        SidePanelTop.BorderThickness = 0
        SidePanelTop.Controls.Add(GroupControl1)
        SidePanelTop.Dock = DockStyle.Top
        SidePanelTop.Location = New Point(0, 0)
        SidePanelTop.Margin = New Padding(3, 2, 3, 2)
        SidePanelTop.Name = "SidePanelTop"
        SidePanelTop.Size = New Size(936, 200)
        SidePanelTop.TabIndex = 25
        '
        'FrmFatoraHaraka
        '
        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(840, 540)
        Controls.Add(GridControl1)
        Controls.Add(PanelControl1)
        Controls.Add(SidePanelTop)
        SidePanel1.Visible = False
        SidePanel1.Dock = DockStyle.None
        SidePanel1.Size = New Size(1, 1)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmFatoraHaraka"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        StartPosition = FormStartPosition.CenterScreen
        Tag = "الفواتير"
        Text = "تقرير حركة الفواتير"
        CType(BtnImageEdit, ComponentModel.ISupportInitialize).EndInit()
        CType(GroupControl1, ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        GroupControl1.PerformLayout()
        CType(EstehqaqSearch.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDateSada.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDateSada.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDateSada.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDateSada.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(EstehqaqDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(EstehqaqDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalState.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ShowDeleted.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ChHajezFatoraOnly.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ShippingComID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ChWaitFatoraOnly.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ShippingComName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID_Mandob.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName_Mandob.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(EstehqaqDay.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SheetID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SheetName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(FatoraType.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(StoreID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(StoreName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DocumentTypeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(FatoraSaarchType.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        CType(GroupInVisibleField, ComponentModel.ISupportInitialize).EndInit()
        GroupInVisibleField.ResumeLayout(False)
        GroupInVisibleField.PerformLayout()
        SidePanel1.ResumeLayout(False)
        CType(GroupControl2, ComponentModel.ISupportInitialize).EndInit()
        GroupControl2.ResumeLayout(False)
        GroupControl2.PerformLayout()
        CType(TotalFatoraRebah.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TotalAlsafy.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TotalAlkhasm.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TotalTotal.Properties, ComponentModel.ISupportInitialize).EndInit()
        SidePanelTop.ResumeLayout(False)
        CType(ReportResultsHost, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterDrawer, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerHeader, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportQuickFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFilterButton, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerSpace, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportPrimaryFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportAdvancedFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutStoreName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutDocumentTypeName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSheetName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFatoraType, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFatoraSaarchType, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeCostName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutProjectName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromDateSada, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToDateSada, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeName_Mandob, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutShippingComName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutGarmetraAmalName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutEstehqaqDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutEstehqaqSearch, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChWaitFatoraOnly, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChHajezFatoraOnly, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutShowDeleted, ComponentModel.ISupportInitialize).BeginInit()
        '
        'ReportLayoutTreeName
        '
        ReportLayoutTreeName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutDocumentTypeName
        '
        ReportLayoutDocumentTypeName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutSheetName
        '
        ReportLayoutSheetName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutFatoraType
        '
        ReportLayoutFatoraType.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutFatoraSaarchType
        '
        ReportLayoutFatoraSaarchType.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutTreeCostName
        '
        ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutProjectName
        '
        ReportLayoutProjectName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutBranchName
        '
        ReportLayoutBranchName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportPrimaryFilters
        '
        ReportPrimaryFilters.Text = "سياق الفاتورة"
        '
        'ReportLayoutFromDateSada
        '
        ReportLayoutFromDateSada.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutToDateSada
        '
        ReportLayoutToDateSada.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutTreeName_Mandob
        '
        ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutShippingComName
        '
        ReportLayoutShippingComName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutGarmetraAmalName
        '
        ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutEstehqaqDate
        '
        ReportLayoutEstehqaqDate.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutEstehqaqSearch
        '
        ReportLayoutEstehqaqSearch.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutChWaitFatoraOnly
        '
        ReportLayoutChWaitFatoraOnly.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutChHajezFatoraOnly
        '
        ReportLayoutChHajezFatoraOnly.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportLayoutShowDeleted
        '
        ReportLayoutShowDeleted.OptionsTableLayoutItem.ColumnSpan = 1
        '
        'ReportAdvancedFilters
        '
        ReportAdvancedFilters.TextVisible = True
        ReportAdvancedFilters.GroupBordersVisible = True

        ReportFilterLayout.SuspendLayout()
        ReportFilterLayout.Root = ReportFilterRoot
        ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False

        ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {
    New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100R}
})
        ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {
    New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40R},
    New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22R}
})

        ReportPrimaryFilters.OptionsTableLayoutItem.RowIndex = 0
        ReportAdvancedFilters.OptionsTableLayoutItem.RowIndex = 1
        ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)

        ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportPrimaryFilters.Location = New Point(0, 0)
        ReportPrimaryFilters.Size = New Size(416, 188)

        ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {
    New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50R},
    New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50R}
})

        ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {
    New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R},
    New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R},
    New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R}
})

        ReportPrimaryFilters.TextVisible = True
        ReportPrimaryFilters.GroupBordersVisible = True

        ' From Date
        ReportFilterLayout.Controls.Add(FromDate)
        FromDate.Dock = System.Windows.Forms.DockStyle.None
        FromDate.TabIndex = 0

        ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        ReportLayoutFromDate.Control = FromDate
        FromDate.TabStop = True
        ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Text = "من تاريخ :"
        ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFromDate.TextToControlDistance = 6
        ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0

        FromDate.Properties.Appearance.Options.UseTextOptions = True
        FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        FromDate.ToolTip = "من تاريخ"

        ' To Date
        ReportFilterLayout.Controls.Add(ToDate)
        ToDate.Dock = System.Windows.Forms.DockStyle.None
        ToDate.TabIndex = 1

        ReportLayoutToDate.Name = "ReportLayoutToDate"
        ReportLayoutToDate.Control = ToDate
        ToDate.TabStop = True
        ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Text = "إلى تاريخ :"
        ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutToDate.TextToControlDistance = 6
        ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0

        ToDate.Properties.Appearance.Options.UseTextOptions = True
        ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ToDate.ToolTip = "إلى تاريخ"

        ' Store Name
        ReportFilterLayout.Controls.Add(StoreName)
        StoreName.Dock = System.Windows.Forms.DockStyle.None
        StoreName.TabIndex = 2

        ReportLayoutStoreName.Name = "ReportLayoutStoreName"
        ReportLayoutStoreName.Control = StoreName
        StoreName.TabStop = True
        ReportLayoutStoreName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutStoreName.Text = "المخزن :"
        ReportLayoutStoreName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutStoreName.TextToControlDistance = 6
        ReportLayoutStoreName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutStoreName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutStoreName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutStoreName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutStoreName.TextSize = New System.Drawing.Size(68, 18)
        ReportLayoutStoreName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutStoreName.OptionsTableLayoutItem.ColumnIndex = 2
        ReportLayoutStoreName.OptionsTableLayoutItem.RowIndex = 0

        StoreName.Properties.Appearance.Options.UseTextOptions = True
        StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StoreName.ToolTip = "المخزن"

        ' Tree Name (الحساب)
        ReportDrawerLayout.Controls.Add(TreeName)
        TreeName.Dock = System.Windows.Forms.DockStyle.None
        TreeName.TabIndex = 0

        ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        ReportLayoutTreeName.Control = TreeName
        TreeName.TabStop = True
        ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.Text = "الحساب :"
        ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutTreeName.TextToControlDistance = 6
        ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutTreeName.TextSize = New System.Drawing.Size(88, 18)
        ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 0

        TreeName.Properties.Appearance.Options.UseTextOptions = True
        TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeName.ToolTip = "الحساب"

        ' Document Type Name
        ReportDrawerLayout.Controls.Add(DocumentTypeName)
        DocumentTypeName.Dock = System.Windows.Forms.DockStyle.None
        DocumentTypeName.TabIndex = 1

        ReportLayoutDocumentTypeName.Name = "ReportLayoutDocumentTypeName"
        ReportLayoutDocumentTypeName.Control = DocumentTypeName
        DocumentTypeName.TabStop = True
        ReportLayoutDocumentTypeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDocumentTypeName.Text = "نوع المستند :"
        ReportLayoutDocumentTypeName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutDocumentTypeName.TextToControlDistance = 6
        ReportLayoutDocumentTypeName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutDocumentTypeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutDocumentTypeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutDocumentTypeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutDocumentTypeName.TextSize = New System.Drawing.Size(88, 18)
        ReportLayoutDocumentTypeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutDocumentTypeName.OptionsTableLayoutItem.ColumnIndex = 1
        ReportLayoutDocumentTypeName.OptionsTableLayoutItem.RowIndex = 0

        DocumentTypeName.Properties.Appearance.Options.UseTextOptions = True
        DocumentTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DocumentTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DocumentTypeName.ToolTip = "نوع المستند"

        ' Sheet Name
        ReportDrawerLayout.Controls.Add(SheetName)
        SheetName.Dock = System.Windows.Forms.DockStyle.None
        SheetName.TabIndex = 2

        ReportLayoutSheetName.Name = "ReportLayoutSheetName"
        ReportLayoutSheetName.Control = SheetName
        SheetName.TabStop = True
        ReportLayoutSheetName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutSheetName.Text = "الدفتر :"
        ReportLayoutSheetName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutSheetName.TextToControlDistance = 6
        ReportLayoutSheetName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutSheetName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutSheetName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutSheetName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutSheetName.TextSize = New System.Drawing.Size(88, 18)
        ReportLayoutSheetName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutSheetName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutSheetName.OptionsTableLayoutItem.RowIndex = 1

        SheetName.Properties.Appearance.Options.UseTextOptions = True
        SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        SheetName.ToolTip = "الدفتر"

        ' Fatora Type
        ReportDrawerLayout.Controls.Add(FatoraType)
        FatoraType.Dock = System.Windows.Forms.DockStyle.None
        FatoraType.TabIndex = 3

        ReportLayoutFatoraType.Name = "ReportLayoutFatoraType"
        ReportLayoutFatoraType.Control = FatoraType
        FatoraType.TabStop = True
        ReportLayoutFatoraType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFatoraType.Text = "طريقة الدفع :"
        ReportLayoutFatoraType.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFatoraType.TextToControlDistance = 6
        ReportLayoutFatoraType.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFatoraType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFatoraType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFatoraType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutFatoraType.TextSize = New System.Drawing.Size(88, 18)
        ReportLayoutFatoraType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFatoraType.OptionsTableLayoutItem.ColumnIndex = 1
        ReportLayoutFatoraType.OptionsTableLayoutItem.RowIndex = 1

        FatoraType.Properties.Appearance.Options.UseTextOptions = True
        FatoraType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        FatoraType.ToolTip = "طريقة الدفع"

        ' Fatora Saarch Type
        ReportDrawerLayout.Controls.Add(FatoraSaarchType)
        FatoraSaarchType.Dock = System.Windows.Forms.DockStyle.None
        FatoraSaarchType.TabIndex = 4

        ReportLayoutFatoraSaarchType.Name = "ReportLayoutFatoraSaarchType"
        ReportLayoutFatoraSaarchType.Control = FatoraSaarchType
        FatoraSaarchType.TabStop = True
        ReportLayoutFatoraSaarchType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFatoraSaarchType.Text = "نطاق العرض :"
        ReportLayoutFatoraSaarchType.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFatoraSaarchType.TextToControlDistance = 6
        ReportLayoutFatoraSaarchType.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFatoraSaarchType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFatoraSaarchType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFatoraSaarchType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutFatoraSaarchType.TextSize = New System.Drawing.Size(88, 18)
        ReportLayoutFatoraSaarchType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFatoraSaarchType.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutFatoraSaarchType.OptionsTableLayoutItem.RowIndex = 2

        FatoraSaarchType.Properties.Appearance.Options.UseTextOptions = True
        FatoraSaarchType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraSaarchType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        FatoraSaarchType.ToolTip = "نطاق العرض"

        ' Tree Cost Name
        ReportDrawerLayout.Controls.Add(TreeCostName)
        TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        TreeCostName.TabIndex = 5

        ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        ReportLayoutTreeCostName.Control = TreeCostName
        TreeCostName.TabStop = True
        ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutTreeCostName.TextToControlDistance = 6
        ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 1
        ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 2

        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCostName.ToolTip = "مركز التكلفة"

        ' Project Name
        ReportDrawerLayout.Controls.Add(ProjectName)
        ProjectName.Dock = System.Windows.Forms.DockStyle.None
    End Sub

End Class
