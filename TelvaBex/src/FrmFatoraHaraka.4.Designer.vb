Partial Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough>
    Private Sub InitializeComponentPart4()
        '
        'ProjectName
        '
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Buttons.Clear()
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ProjectName.Properties.TextEditStyle = CType(2, DevExpress.XtraEditors.Controls.TextEditStyles)
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(158, 22)
        Me.ProjectName.TabIndex = 6
        '
        'ReportLayoutProjectName
        '
        Me.ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        Me.ReportLayoutProjectName.Control = Me.ProjectName
        Me.ProjectName.TabStop = True
        Me.ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.Text = "المشروع :"
        Me.ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutProjectName.TextToControlDistance = 6
        Me.ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutProjectName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.ToolTip = "المشروع"
        '
        'BranchName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Buttons.Clear()
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.BranchName.Properties.TextEditStyle = CType(2, DevExpress.XtraEditors.Controls.TextEditStyles)
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(158, 22)
        Me.BranchName.TabIndex = 7
        '
        'ReportLayoutBranchName
        '
        Me.ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        Me.ReportLayoutBranchName.Control = Me.BranchName
        Me.BranchName.TabStop = True
        Me.ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.Text = "الفرع :"
        Me.ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutBranchName.TextToControlDistance = 6
        Me.ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutBranchName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.ToolTip = "الفرع"
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTreeName, Me.ReportLayoutDocumentTypeName, Me.ReportLayoutSheetName, Me.ReportLayoutFatoraType, Me.ReportLayoutFatoraSaarchType, Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName})
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 156)
        Me.ReportAdvancedFilters.Size = New System.Drawing.Size(416, 292)
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}})
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        '
        'FromDateSada
        '
        Me.ReportDrawerLayout.Controls.Add(Me.FromDateSada)
        Me.FromDateSada.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDateSada.TabIndex = 6
        '
        'ReportLayoutFromDateSada
        '
        Me.ReportLayoutFromDateSada.Name = "ReportLayoutFromDateSada"
        Me.ReportLayoutFromDateSada.Control = Me.FromDateSada
        Me.FromDateSada.TabStop = True
        Me.ReportLayoutFromDateSada.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDateSada.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutFromDateSada.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutFromDateSada.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutFromDateSada.Text = "السداد من :"
        Me.ReportLayoutFromDateSada.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDateSada.TextToControlDistance = 6
        Me.ReportLayoutFromDateSada.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDateSada.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDateSada.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDateSada.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDateSada.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutFromDateSada.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromDateSada.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutFromDateSada.OptionsTableLayoutItem.RowIndex = 0
        Me.FromDateSada.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDateSada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDateSada.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDateSada.ToolTip = "السداد من"
        '
        'ToDateSada
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ToDateSada)
        Me.ToDateSada.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDateSada.TabIndex = 7
        '
        'ReportLayoutToDateSada
        '
        Me.ReportLayoutToDateSada.Name = "ReportLayoutToDateSada"
        Me.ReportLayoutToDateSada.Control = Me.ToDateSada
        Me.ToDateSada.TabStop = True
        Me.ReportLayoutToDateSada.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDateSada.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutToDateSada.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutToDateSada.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutToDateSada.Text = "السداد إلى :"
        Me.ReportLayoutToDateSada.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDateSada.TextToControlDistance = 6
        Me.ReportLayoutToDateSada.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDateSada.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDateSada.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDateSada.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDateSada.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutToDateSada.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDateSada.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutToDateSada.OptionsTableLayoutItem.RowIndex = 0
        Me.ToDateSada.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDateSada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDateSada.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDateSada.ToolTip = "السداد إلى"
        '
        'TreeName_Mandob
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeName_Mandob)
        Me.TreeName_Mandob.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeName_Mandob.TabIndex = 10
        '
        'ReportLayoutTreeName_Mandob
        '
        Me.ReportLayoutTreeName_Mandob.Name = "ReportLayoutTreeName_Mandob"
        Me.ReportLayoutTreeName_Mandob.Control = Me.TreeName_Mandob
        Me.TreeName_Mandob.TabStop = True
        Me.ReportLayoutTreeName_Mandob.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName_Mandob.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeName_Mandob.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeName_Mandob.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeName_Mandob.Text = "المندوب :"
        Me.ReportLayoutTreeName_Mandob.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTreeName_Mandob.TextToControlDistance = 6
        Me.ReportLayoutTreeName_Mandob.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeName_Mandob.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeName_Mandob.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName_Mandob.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeName_Mandob.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTreeName_Mandob.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.RowIndex = 1
        Me.TreeName_Mandob.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Mandob.ToolTip = "المندوب"
        '
        'ShippingComName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ShippingComName)
        Me.ShippingComName.Dock = System.Windows.Forms.DockStyle.None
        Me.ShippingComName.TabIndex = 11
        '
        'ReportLayoutShippingComName
        '
        Me.ReportLayoutShippingComName.Name = "ReportLayoutShippingComName"
        Me.ReportLayoutShippingComName.Control = Me.ShippingComName
        Me.ShippingComName.TabStop = True
        Me.ReportLayoutShippingComName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutShippingComName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutShippingComName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutShippingComName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutShippingComName.Text = "التوصيل :"
        Me.ReportLayoutShippingComName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutShippingComName.TextToControlDistance = 6
        Me.ReportLayoutShippingComName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutShippingComName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutShippingComName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutShippingComName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutShippingComName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutShippingComName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutShippingComName.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutShippingComName.OptionsTableLayoutItem.RowIndex = 1
        Me.ShippingComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ShippingComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShippingComName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShippingComName.ToolTip = "التوصيل"
        '
        'GarmetraAmalName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.GarmetraAmalName)
        Me.GarmetraAmalName.Dock = System.Windows.Forms.DockStyle.None
        Me.GarmetraAmalName.TabIndex = 12
        '
        'ReportLayoutGarmetraAmalName
        '
        Me.ReportLayoutGarmetraAmalName.Name = "ReportLayoutGarmetraAmalName"
        Me.ReportLayoutGarmetraAmalName.Control = Me.GarmetraAmalName
        Me.GarmetraAmalName.TabStop = True
        Me.ReportLayoutGarmetraAmalName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutGarmetraAmalName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutGarmetraAmalName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutGarmetraAmalName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutGarmetraAmalName.Text = "أمر العمل :"
        Me.ReportLayoutGarmetraAmalName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutGarmetraAmalName.TextToControlDistance = 6
        Me.ReportLayoutGarmetraAmalName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutGarmetraAmalName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutGarmetraAmalName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutGarmetraAmalName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutGarmetraAmalName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutGarmetraAmalName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.RowIndex = 2
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.ToolTip = "أمر العمل"
        '
        'EstehqaqDate
        '
        Me.ReportDrawerLayout.Controls.Add(Me.EstehqaqDate)
        Me.EstehqaqDate.Dock = System.Windows.Forms.DockStyle.None
        Me.EstehqaqDate.TabIndex = 9
        '
        'ReportLayoutEstehqaqDate
        '
        Me.ReportLayoutEstehqaqDate.Name = "ReportLayoutEstehqaqDate"
        Me.ReportLayoutEstehqaqDate.Control = Me.EstehqaqDate
        Me.EstehqaqDate.TabStop = True
        Me.ReportLayoutEstehqaqDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEstehqaqDate.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutEstehqaqDate.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutEstehqaqDate.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutEstehqaqDate.Text = "تاريخ الاستحقاق :"
        Me.ReportLayoutEstehqaqDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutEstehqaqDate.TextToControlDistance = 6
        Me.ReportLayoutEstehqaqDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutEstehqaqDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutEstehqaqDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEstehqaqDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutEstehqaqDate.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutEstehqaqDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutEstehqaqDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutEstehqaqDate.OptionsTableLayoutItem.RowIndex = 2
        Me.EstehqaqDate.Properties.Appearance.Options.UseTextOptions = True
        Me.EstehqaqDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EstehqaqDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EstehqaqDate.ToolTip = "تاريخ الاستحقاق"
        '
        'EstehqaqSearch
        '
        Me.ReportDrawerLayout.Controls.Add(Me.EstehqaqSearch)
        Me.EstehqaqSearch.Dock = System.Windows.Forms.DockStyle.None
        Me.EstehqaqSearch.TabIndex = 8
        '
        'ReportLayoutEstehqaqSearch
        '
        Me.ReportLayoutEstehqaqSearch.Name = "ReportLayoutEstehqaqSearch"
        Me.ReportLayoutEstehqaqSearch.Control = Me.EstehqaqSearch
        Me.EstehqaqSearch.TabStop = True
        Me.ReportLayoutEstehqaqSearch.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEstehqaqSearch.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutEstehqaqSearch.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutEstehqaqSearch.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutEstehqaqSearch.Text = "فلترة الاستحقاق :"
        Me.ReportLayoutEstehqaqSearch.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutEstehqaqSearch.TextVisible = False
        Me.EstehqaqSearch.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.EstehqaqSearch.Properties.Caption = "فلترة الاستحقاق"
        Me.EstehqaqSearch.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.EstehqaqSearch.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.EstehqaqSearch.Properties.AutoWidth = False
        Me.ReportLayoutEstehqaqSearch.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutEstehqaqSearch.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutEstehqaqSearch.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutEstehqaqSearch.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutEstehqaqSearch.OptionsTableLayoutItem.RowIndex = 3
        Me.EstehqaqSearch.Properties.Appearance.Options.UseTextOptions = True
        Me.EstehqaqSearch.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.EstehqaqSearch.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EstehqaqSearch.ToolTip = "فلترة الاستحقاق"
        '
        'ChWaitFatoraOnly
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChWaitFatoraOnly)
        Me.ChWaitFatoraOnly.Dock = System.Windows.Forms.DockStyle.None
        Me.ChWaitFatoraOnly.TabIndex = 13
        '
        'ReportLayoutChWaitFatoraOnly
        '
        Me.ReportLayoutChWaitFatoraOnly.Name = "ReportLayoutChWaitFatoraOnly"
        Me.ReportLayoutChWaitFatoraOnly.Control = Me.ChWaitFatoraOnly
        Me.ChWaitFatoraOnly.TabStop = True
        Me.ReportLayoutChWaitFatoraOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChWaitFatoraOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChWaitFatoraOnly.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChWaitFatoraOnly.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChWaitFatoraOnly.Text = "الفواتير المعلقة :"
        Me.ReportLayoutChWaitFatoraOnly.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChWaitFatoraOnly.TextVisible = False
        Me.ChWaitFatoraOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChWaitFatoraOnly.Properties.OnText = "الفواتير المعلقة"
        Me.ChWaitFatoraOnly.Properties.OffText = "الفواتير المعلقة"
        Me.ChWaitFatoraOnly.Properties.ShowText = True
        Me.ChWaitFatoraOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitFatoraOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitFatoraOnly.Properties.AutoWidth = False
        Me.ReportLayoutChWaitFatoraOnly.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutChWaitFatoraOnly.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutChWaitFatoraOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChWaitFatoraOnly.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutChWaitFatoraOnly.OptionsTableLayoutItem.RowIndex = 3
        Me.ChWaitFatoraOnly.Properties.Appearance.Options.UseTextOptions = True
        Me.ChWaitFatoraOnly.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitFatoraOnly.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChWaitFatoraOnly.ToolTip = "الفواتير المعلقة"
        '
        'ChHajezFatoraOnly
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChHajezFatoraOnly)
        Me.ChHajezFatoraOnly.Dock = System.Windows.Forms.DockStyle.None
        Me.ChHajezFatoraOnly.TabIndex = 14
        '
        'ReportLayoutChHajezFatoraOnly
        '
        Me.ReportLayoutChHajezFatoraOnly.Name = "ReportLayoutChHajezFatoraOnly"
        Me.ReportLayoutChHajezFatoraOnly.Control = Me.ChHajezFatoraOnly
        Me.ChHajezFatoraOnly.TabStop = True
        Me.ReportLayoutChHajezFatoraOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChHajezFatoraOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChHajezFatoraOnly.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChHajezFatoraOnly.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChHajezFatoraOnly.Text = "فواتير الحجز :"
        Me.ReportLayoutChHajezFatoraOnly.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChHajezFatoraOnly.TextVisible = False
        Me.ChHajezFatoraOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChHajezFatoraOnly.Properties.OnText = "فواتير الحجز"
        Me.ChHajezFatoraOnly.Properties.OffText = "فواتير الحجز"
        Me.ChHajezFatoraOnly.Properties.ShowText = True
        Me.ChHajezFatoraOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChHajezFatoraOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChHajezFatoraOnly.Properties.AutoWidth = False
        Me.ReportLayoutChHajezFatoraOnly.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutChHajezFatoraOnly.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutChHajezFatoraOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChHajezFatoraOnly.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutChHajezFatoraOnly.OptionsTableLayoutItem.RowIndex = 4
        Me.ChHajezFatoraOnly.Properties.Appearance.Options.UseTextOptions = True
        Me.ChHajezFatoraOnly.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChHajezFatoraOnly.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChHajezFatoraOnly.ToolTip = "فواتير الحجز"
        '
        'ShowDeleted
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ShowDeleted)
        Me.ShowDeleted.Dock = System.Windows.Forms.DockStyle.None
        Me.ShowDeleted.TabIndex = 15
        '
        'ReportLayoutShowDeleted
        '
        Me.ReportLayoutShowDeleted.Name = "ReportLayoutShowDeleted"
        Me.ReportLayoutShowDeleted.Control = Me.ShowDeleted
        Me.ShowDeleted.TabStop = True
        Me.ReportLayoutShowDeleted.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutShowDeleted.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutShowDeleted.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutShowDeleted.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutShowDeleted.Text = "المحذوفة :"
        Me.ReportLayoutShowDeleted.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutShowDeleted.TextVisible = False
        Me.ShowDeleted.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShowDeleted.Properties.OnText = "المحذوفة"
        Me.ShowDeleted.Properties.OffText = "المحذوفة"
        Me.ShowDeleted.Properties.ShowText = True
        Me.ShowDeleted.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowDeleted.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowDeleted.Properties.AutoWidth = False
        Me.ReportLayoutShowDeleted.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutShowDeleted.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutShowDeleted.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutShowDeleted.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutShowDeleted.OptionsTableLayoutItem.RowIndex = 4
        Me.ShowDeleted.Properties.Appearance.Options.UseTextOptions = True
        Me.ShowDeleted.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowDeleted.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShowDeleted.ToolTip = "المحذوفة"
        '
        'ReportSectionPayment
        '
        Me.ReportSectionPayment.Name = "ReportSectionPayment"
        Me.ReportSectionPayment.Text = "السداد والاستحقاق"
        Me.ReportSectionPayment.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionPayment.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionPayment.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionPayment.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionPayment.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        '
        'ReportSectionContext
        '
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "المندوب والتوصيل والإنتاج"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        '
        'ReportSectionState
        '
        Me.ReportSectionState.Name = "ReportSectionState"
        Me.ReportSectionState.Text = "حالة الفاتورة"
        Me.ReportSectionState.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionState.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionState.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionState.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionState.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionPayment, Me.ReportLayoutFromDateSada, Me.ReportLayoutToDateSada, Me.ReportLayoutEstehqaqSearch, Me.ReportLayoutEstehqaqDate, Me.ReportSectionContext, Me.ReportLayoutTreeName_Mandob, Me.ReportLayoutShippingComName, Me.ReportLayoutGarmetraAmalName, Me.ReportSectionState, Me.ReportLayoutChWaitFatoraOnly, Me.ReportLayoutChHajezFatoraOnly, Me.ReportLayoutShowDeleted})
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.MaximumSize = New System.Drawing.Size(0, 0)
        Me.ReportFilterLayout.Size = New System.Drawing.Size(936, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
        '
        'GridView1
        '
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsLayout.StoreVisualOptions = False
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        '
        'ReportAdvancedSummary
        '
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        '
        'ReportLayoutSummary
        '
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 34.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutStoreName, Me.ReportLayoutFilterButton})
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Size = New System.Drawing.Size(432, 377)
        Me.ReportPrimaryFilters.Location = New System.Drawing.Point(0, 0)
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 310)
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Location = New System.Drawing.Point(0, 600)
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(400, 10)
        '
        'ReportDrawerRoot
        '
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
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(432, 377)
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(432, 377)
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
    End Sub

End Class
