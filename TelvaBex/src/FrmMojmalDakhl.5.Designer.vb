Imports DevExpress.Utils.Frames
Imports DevExpress.XtraSplashScreen
Imports System.Drawing.Design
Imports System.Resources
Partial Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()

        Me.ReportLayoutItemGroup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutItemGroup.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGroup.ToolTip = "المجموعة"
        'ItemAltasnef
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ItemAltasnef)
        Me.ItemAltasnef.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemAltasnef.TabIndex = 4
        '
        'ReportLayoutItemAltasnef
        '
        Me.ReportLayoutItemAltasnef.Name = "ReportLayoutItemAltasnef"
        Me.ReportLayoutItemAltasnef.Control = Me.ItemAltasnef
        Me.ItemAltasnef.TabStop = True
        Me.ReportLayoutItemAltasnef.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemAltasnef.Text = "التصنيف :"
        Me.ReportLayoutItemAltasnef.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutItemAltasnef.TextToControlDistance = 6
        Me.ReportLayoutItemAltasnef.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemAltasnef.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemAltasnef.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemAltasnef.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutItemAltasnef.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemAltasnef.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemAltasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAltasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemAltasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAltasnef.ToolTip = "التصنيف"
        '
        'ReportLayoutTreeName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeName)
        Me.TreeName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeName.TabIndex = 5
        '
        'ReportLayoutTreeName
        '
        Me.ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        Me.ReportLayoutTreeName.Control = Me.TreeName
        Me.TreeName.TabStop = True
        Me.ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Text = "الحساب :"
        Me.ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTreeName.TextToControlDistance = 6
        Me.ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutTreeName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 3
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.ToolTip = "الحساب"
        '
        'ItemFatoraType
        '
        Me.ReportDrawerLayout.Controls.Add(Me.FatoraType)
        Me.FatoraType.Dock = System.Windows.Forms.DockStyle.None
        Me.FatoraType.TabIndex = 7
        '
        'ReportLayoutFatoraType
        '
        Me.ReportLayoutFatoraType.Name = "ReportLayoutFatoraType"
        Me.ReportLayoutFatoraType.Control = Me.FatoraType
        Me.FatoraType.TabStop = True
        Me.ReportLayoutFatoraType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFatoraType.Text = "طريقة الدفع :"
        Me.ReportLayoutFatoraType.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFatoraType.TextToControlDistance = 6
        Me.ReportLayoutFatoraType.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFatoraType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFatoraType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFatoraType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutFatoraType.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutFatoraType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFatoraType.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutFatoraType.OptionsTableLayoutItem.RowIndex = 3
        Me.FatoraType.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraType.ToolTip = "طريقة الدفع"
        '
        'ReportLayoutTxtItemBarcode
        '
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
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTxtItemBarcode, Me.ReportLayoutItemName, Me.ReportLayoutItemCategory, Me.ReportLayoutItemGroup, Me.ReportLayoutItemAltasnef})
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 156)
        Me.ReportAdvancedFilters.Size = New System.Drawing.Size(416, 378)
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 190}})
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        '
        'ReportLayoutTreeCostName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.TabIndex = 6
        '
        'ReportLayoutTreeCostName
        '
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.TreeCostName.TabStop = True
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTreeCostName.TextToControlDistance = 6
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 0
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        '
        'ReportLayoutProjectName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ProjectName)
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Buttons.Clear()
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(158, 22)
        Me.ProjectName.TabIndex = 5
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
        Me.ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutProjectName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.ToolTip = "المشروع"
        '
        'ReportLayoutBranchName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Buttons.Clear()
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(158, 22)
        Me.BranchName.TabIndex = 6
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
        Me.ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutBranchName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.ToolTip = "الفرع"
        '
        'ReportLayoutTreeName_Mandob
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
        Me.ReportLayoutTreeName_Mandob.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutTreeName_Mandob.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTreeName_Mandob.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.RowIndex = 0
        Me.TreeName_Mandob.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Mandob.ToolTip = "المندوب"
        '
        'ReportLayoutShippingComName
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
        Me.ReportLayoutShippingComName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutShippingComName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutShippingComName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutShippingComName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutShippingComName.OptionsTableLayoutItem.RowIndex = 1
        Me.ShippingComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ShippingComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShippingComName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShippingComName.ToolTip = "التوصيل"
        '
        'ReportLayoutFromDateSada
        '
        Me.ReportDrawerLayout.Controls.Add(Me.FromDateSada)
        Me.FromDateSada.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDateSada.TabIndex = 8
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
        Me.ReportLayoutFromDateSada.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutFromDateSada.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutFromDateSada.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromDateSada.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutFromDateSada.OptionsTableLayoutItem.RowIndex = 1
        Me.FromDateSada.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDateSada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDateSada.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDateSada.ToolTip = "السداد من"
        '
        'ReportLayoutToDateSada
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ToDateSada)
        Me.ToDateSada.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDateSada.TabIndex = 9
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
        Me.ReportLayoutToDateSada.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutToDateSada.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutToDateSada.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDateSada.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutToDateSada.OptionsTableLayoutItem.RowIndex = 2
        Me.ToDateSada.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDateSada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDateSada.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDateSada.ToolTip = "السداد إلى"
        '
        'ReportLayoutTxtItemBarcode
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TxtItemBarcode)
        Me.TxtItemBarcode.Dock = System.Windows.Forms.DockStyle.None
        Me.TxtItemBarcode.TabIndex = 0
        '
        'ReportLayoutTxtItemBarcode
        '
        Me.ReportLayoutTxtItemBarcode.Name = "ReportLayoutTxtItemBarcode"
        Me.ReportLayoutTxtItemBarcode.Control = Me.TxtItemBarcode
        Me.TxtItemBarcode.TabStop = True
        Me.ReportLayoutTxtItemBarcode.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTxtItemBarcode.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTxtItemBarcode.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTxtItemBarcode.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTxtItemBarcode.Text = "الباركود :"
        Me.ReportLayoutTxtItemBarcode.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTxtItemBarcode.TextToControlDistance = 6
        Me.ReportLayoutTxtItemBarcode.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTxtItemBarcode.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTxtItemBarcode.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTxtItemBarcode.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutTxtItemBarcode.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTxtItemBarcode.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.TxtItemBarcode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtItemBarcode.ToolTip = "الباركود"
        '
        'ReportLayoutGroup_Gartefen
        '
        Me.ReportDrawerLayout.Controls.Add(Me.Group_Gartefen)
        '
        'ReportActivityLayout
        '
        CType(Me.ReportActivityLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemAlraqmAltejary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemCarName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemCarModel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemGlassType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemGlassColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemAlmaqas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportActivityItemStoreName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportActivityLayout.SuspendLayout()
        Me.ReportActivityLayout.Name = "ReportActivityLayout"
        Me.ReportActivityLayout.Dock = DockStyle.Fill
        Me.ReportActivityLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportActivityLayout.AllowCustomization = False
        Me.ReportActivityLayout.AutoScroll = False
        Me.ReportActivityLayout.Root = Me.ReportActivityRoot
        Me.ReportActivityLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportActivityRoot.Name = "ReportActivityRoot"
        Me.ReportActivityRoot.TextVisible = False
        Me.ReportActivityRoot.GroupBordersVisible = False
        Me.ReportActivityRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportActivityRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportActivityRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50}})
        Me.ReportActivityRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34}})
        '
        'LabelControl17
        '
        Me.LabelControl17.Visible = False
        '
        'ItemAlraqmAltejary
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemAlraqmAltejary)
        Me.ItemAlraqmAltejary.TabIndex = 0
        Me.ItemAlraqmAltejary.ToolTip = "الرقم التجاري"
        '
        'ReportActivityItemAlraqmAltejary
        '
        Me.ReportActivityItemAlraqmAltejary.Name = "ReportActivityItemAlraqmAltejary"
        Me.ReportActivityItemAlraqmAltejary.Control = Me.ItemAlraqmAltejary
        Me.ItemAlraqmAltejary.TabStop = True
        Me.ReportActivityItemAlraqmAltejary.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemAlraqmAltejary.Text = "الرقم التجاري :"
        Me.ReportActivityItemAlraqmAltejary.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemAlraqmAltejary.TextToControlDistance = 6
        Me.ReportActivityItemAlraqmAltejary.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemAlraqmAltejary.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemAlraqmAltejary.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemAlraqmAltejary.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemAlraqmAltejary.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemAlraqmAltejary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemAlraqmAltejary.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportActivityItemAlraqmAltejary.OptionsTableLayoutItem.RowIndex = 0
        '
        'LabelControl15
        '
        Me.LabelControl15.Visible = False
        '
        'ItemCarName
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemCarName)
        Me.ItemCarName.TabIndex = 1
        Me.ItemCarName.ToolTip = "اسم السيارة"
        '
        'ReportActivityItemCarName
        '
        Me.ReportActivityItemCarName.Name = "ReportActivityItemCarName"
        Me.ReportActivityItemCarName.Control = Me.ItemCarName
        Me.ItemCarName.TabStop = True
        Me.ReportActivityItemCarName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemCarName.Text = "اسم السيارة :"
        Me.ReportActivityItemCarName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemCarName.TextToControlDistance = 6
        Me.ReportActivityItemCarName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemCarName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemCarName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemCarName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemCarName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemCarName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemCarName.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportActivityItemCarName.OptionsTableLayoutItem.RowIndex = 0
        '
        'LabelControl12
        '
        Me.LabelControl12.Visible = False
        '
        'ItemCarModel
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemCarModel)
        Me.ItemCarModel.TabIndex = 2
        Me.ItemCarModel.ToolTip = "موديل السيارة"
        '
        'ReportActivityItemCarModel
        '
        Me.ReportActivityItemCarModel.Name = "ReportActivityItemCarModel"
        Me.ReportActivityItemCarModel.Control = Me.ItemCarModel
        Me.ItemCarModel.TabStop = True
        Me.ReportActivityItemCarModel.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemCarModel.Text = "موديل السيارة :"
        Me.ReportActivityItemCarModel.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemCarModel.TextToControlDistance = 6
        Me.ReportActivityItemCarModel.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemCarModel.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemCarModel.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemCarModel.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemCarModel.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemCarModel.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemCarModel.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportActivityItemCarModel.OptionsTableLayoutItem.RowIndex = 1
        '
        'LabelControl11
        '
        Me.LabelControl11.Visible = False
        '
        'ItemGlassType
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemGlassType)
        Me.ItemGlassType.TabIndex = 3
        Me.ItemGlassType.ToolTip = "نوع الزجاج"
        '
        'ReportActivityItemGlassType
        '
        Me.ReportActivityItemGlassType.Name = "ReportActivityItemGlassType"
        Me.ReportActivityItemGlassType.Control = Me.ItemGlassType
        Me.ItemGlassType.TabStop = True
        Me.ReportActivityItemGlassType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemGlassType.Text = "نوع الزجاج :"
        Me.ReportActivityItemGlassType.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemGlassType.TextToControlDistance = 6
        Me.ReportActivityItemGlassType.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemGlassType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemGlassType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemGlassType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemGlassType.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemGlassType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemGlassType.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportActivityItemGlassType.OptionsTableLayoutItem.RowIndex = 1
        '
        'LabelControl14
        '
        Me.LabelControl14.Visible = False
        '
        'ItemGlassColor
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemGlassColor)
        Me.ItemGlassColor.TabIndex = 4
        Me.ItemGlassColor.ToolTip = "لون الزجاج"
        '
        'ReportActivityItemGlassColor
        '
        Me.ReportActivityItemGlassColor.Name = "ReportActivityItemGlassColor"
        Me.ReportActivityItemGlassColor.Control = Me.ItemGlassColor
        Me.ItemGlassColor.TabStop = True
        Me.ReportActivityItemGlassColor.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemGlassColor.Text = "لون الزجاج :"
        Me.ReportActivityItemGlassColor.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemGlassColor.TextToControlDistance = 6
        Me.ReportActivityItemGlassColor.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemGlassColor.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemGlassColor.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemGlassColor.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemGlassColor.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemGlassColor.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemGlassColor.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportActivityItemGlassColor.OptionsTableLayoutItem.RowIndex = 2
        '
        'LabelControl10
        '
        Me.LabelControl10.Visible = False
        '
        'ItemAlmaqas
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemAlmaqas)
        Me.ItemAlmaqas.TabIndex = 5
        Me.ItemAlmaqas.ToolTip = "المقاس"
        '
        'ReportActivityItemAlmaqas
        '
        Me.ReportActivityItemAlmaqas.Name = "ReportActivityItemAlmaqas"
        Me.ReportActivityItemAlmaqas.Control = Me.ItemAlmaqas
        Me.ItemAlmaqas.TabStop = True
        Me.ReportActivityItemAlmaqas.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemAlmaqas.Text = "المقاس :"
        Me.ReportActivityItemAlmaqas.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemAlmaqas.TextToControlDistance = 6
        Me.ReportActivityItemAlmaqas.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemAlmaqas.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemAlmaqas.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemAlmaqas.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemAlmaqas.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemAlmaqas.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemAlmaqas.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportActivityItemAlmaqas.OptionsTableLayoutItem.RowIndex = 2
        '
        'LabelControl20
        '
        Me.LabelControl20.Visible = False
        '
        'ItemStoreName
        '
        Me.ReportActivityLayout.Controls.Add(Me.ItemStoreName)
        Me.ItemStoreName.TabIndex = 6
        Me.ItemStoreName.ToolTip = "مكان التخزين"
        '
        'ReportActivityItemStoreName
        '
        Me.ReportActivityItemStoreName.Name = "ReportActivityItemStoreName"
        Me.ReportActivityItemStoreName.Control = Me.ItemStoreName
        Me.ItemStoreName.TabStop = True
        Me.ReportActivityItemStoreName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemStoreName.Text = "مكان التخزين :"
        Me.ReportActivityItemStoreName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportActivityItemStoreName.TextToControlDistance = 6
        Me.ReportActivityItemStoreName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportActivityItemStoreName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportActivityItemStoreName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportActivityItemStoreName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportActivityItemStoreName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportActivityItemStoreName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportActivityItemStoreName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportActivityItemStoreName.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportActivityRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportActivityItemAlraqmAltejary, Me.ReportActivityItemCarName, Me.ReportActivityItemCarModel, Me.ReportActivityItemGlassType, Me.ReportActivityItemGlassColor, Me.ReportActivityItemAlmaqas, Me.ReportActivityItemStoreName})
        Me.Group_Gartefen.Controls.Add(Me.ReportActivityLayout)
        CType(Me.ReportActivityItemAlraqmAltejary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityItemCarName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityItemCarModel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityItemGlassType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityItemGlassColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityItemAlmaqas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityItemStoreName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportActivityLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportActivityLayout.ResumeLayout(False)
        Me.Group_Gartefen.Dock = DockStyle.None
        Me.Group_Gartefen.TabIndex = 13
        Me.ReportLayoutGroup_Gartefen.Name = "ReportLayoutGroup_Gartefen"
        Me.ReportLayoutGroup_Gartefen.Control = Me.Group_Gartefen
        Me.ReportLayoutGroup_Gartefen.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutGroup_Gartefen.MinSize = New System.Drawing.Size(80, 232)
        Me.ReportLayoutGroup_Gartefen.MaxSize = New System.Drawing.Size(0, 232)
        Me.ReportLayoutGroup_Gartefen.Text = "خيارات النشاط :"
        Me.ReportLayoutGroup_Gartefen.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutGroup_Gartefen.TextVisible = False
        Me.ReportLayoutGroup_Gartefen.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutGroup_Gartefen.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutGroup_Gartefen.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutGroup_Gartefen.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutGroup_Gartefen.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutGroup_Gartefen.OptionsTableLayoutItem.ColumnSpan = 2

        ' ReportSectionContext
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "الحساب والدفع"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)

        ' ReportSectionPayment
        Me.ReportSectionPayment.Name = "ReportSectionPayment"
        Me.ReportSectionPayment.Text = "السداد والمندوب والتوصيل"
        Me.ReportSectionPayment.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionPayment.AppearanceItemCaption.Options.UseFont = True


    End Sub


End Class
