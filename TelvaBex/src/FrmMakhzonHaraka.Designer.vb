Partial Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Me.TreeCostID.Location = New System.Drawing.Point(237, 71)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 27
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'ItemID
        '
        Me.ItemID.EnterMoveNextControl = True
        Me.ItemID.Location = New System.Drawing.Point(555, 12)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(46, 22)
        Me.ItemID.TabIndex = 3
        Me.ItemID.TabStop = False
        Me.ItemID.ToolTip = "رقم العملية"
        Me.ItemID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(225, 71)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(145, 22)
        Me.TreeCostName.TabIndex = 28
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(155, 46)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 16
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(375, 76)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 26
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(5, 41)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FromDate.Size = New System.Drawing.Size(145, 22)
        Me.FromDate.TabIndex = 17
        Me.FromDate.TabStop = False
        '
        'LabelControl26
        '
        Me.LabelControl26.Location = New System.Drawing.Point(375, 137)
        Me.LabelControl26.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl26.TabIndex = 29
        Me.LabelControl26.Text = "حالة الفاتورة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(375, 46)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl2.TabIndex = 18
        Me.LabelControl2.Text = "إلى تاريخ :"
        '
        'FatoraType
        '
        Me.FatoraType.EditValue = "الكــل"
        Me.FatoraType.Location = New System.Drawing.Point(225, 132)
        Me.FatoraType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FatoraType.Properties.Items.AddRange(New Object() {"الكــل", "خالص", "غير خالص", "فاتورة حجز"})
        Me.FatoraType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FatoraType.Size = New System.Drawing.Size(145, 22)
        Me.FatoraType.TabIndex = 30
        Me.FatoraType.TabStop = False
        Me.FatoraType.Tag = "index"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(225, 41)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ToDate.Size = New System.Drawing.Size(145, 22)
        Me.ToDate.TabIndex = 19
        Me.ToDate.TabStop = False
        '
        'DocumentTypeName
        '
        Me.DocumentTypeName.EditValue = "كـل الـفواتيـر"
        Me.DocumentTypeName.Location = New System.Drawing.Point(515, 71)
        Me.DocumentTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocumentTypeName.Name = "DocumentTypeName"
        Me.DocumentTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.DocumentTypeName.Properties.Items.AddRange(New Object() {"كـل الـفواتيـر", "فاتورة مبيعات", "فاتورة مشتريات", "فاتورة مردودات مبيعات", "فاتورة مردودات مشتريات", "عرض سعر", "طلب شراء", "مذكرة مخزون", "مخزون أول المدة", "فاتورة تصنيع"})
        Me.DocumentTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DocumentTypeName.Size = New System.Drawing.Size(75, 22)
        Me.DocumentTypeName.TabIndex = 23
        Me.DocumentTypeName.TabStop = False
        Me.DocumentTypeName.Tag = "index"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(595, 76)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl4.TabIndex = 22
        Me.LabelControl4.Text = "نوع الفاتورة :"
        '
        'StoreName
        '
        Me.StoreName.EnterMoveNextControl = True
        Me.StoreName.Location = New System.Drawing.Point(5, 71)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Size = New System.Drawing.Size(145, 22)
        Me.StoreName.TabIndex = 11
        Me.StoreName.TabStop = False
        Me.StoreName.Tag = "CLEAR"
        '
        'ItemAltasnef
        '
        Me.ItemAltasnef.EnterMoveNextControl = True
        Me.ItemAltasnef.Location = New System.Drawing.Point(225, 191)
        Me.ItemAltasnef.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemAltasnef.Name = "ItemAltasnef"
        Me.ItemAltasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAltasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemAltasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAltasnef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemAltasnef.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemAltasnef.Properties.NullValuePrompt = "التصنيف"
        Me.ItemAltasnef.Size = New System.Drawing.Size(145, 22)
        Me.ItemAltasnef.TabIndex = 15
        Me.ItemAltasnef.TabStop = False
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(155, 76)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl16.TabIndex = 9
        Me.LabelControl16.Text = "المخزن :"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(375, 196)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl8.TabIndex = 14
        Me.LabelControl8.Text = "التصنيف :"
        '
        'StoreID
        '
        Me.StoreID.Location = New System.Drawing.Point(837, 41)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 10
        Me.StoreID.TabStop = False
        Me.StoreID.Tag = "CLEAR"
        Me.StoreID.Visible = False
        '
        'ItemCategory
        '
        Me.ItemCategory.EnterMoveNextControl = True
        Me.ItemCategory.Location = New System.Drawing.Point(5, 191)
        Me.ItemCategory.Name = "ItemCategory"
        Me.ItemCategory.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ItemCategory.Properties.Appearance.Options.UseFont = True
        Me.ItemCategory.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCategory.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemCategory.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemCategory.Properties.NullValuePrompt = "الفئة"
        Me.ItemCategory.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemCategory.Size = New System.Drawing.Size(145, 22)
        Me.ItemCategory.TabIndex = 16
        '
        'ItemGroup
        '
        Me.ItemGroup.EnterMoveNextControl = True
        Me.ItemGroup.Location = New System.Drawing.Point(445, 191)
        Me.ItemGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemGroup.Name = "ItemGroup"
        Me.ItemGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemGroup.Properties.NullValuePrompt = "المجموعة"
        Me.ItemGroup.Size = New System.Drawing.Size(145, 22)
        Me.ItemGroup.TabIndex = 13
        Me.ItemGroup.TabStop = False
        '
        'LabelItemFilterGroup
        '
        Me.LabelItemFilterGroup.Location = New System.Drawing.Point(595, 196)
        Me.LabelItemFilterGroup.Name = "LabelItemFilterGroup"
        Me.LabelItemFilterGroup.Size = New System.Drawing.Size(49, 13)
        Me.LabelItemFilterGroup.TabIndex = 64
        Me.LabelItemFilterGroup.Text = "المجموعة :"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(155, 196)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl9.TabIndex = 12
        Me.LabelControl9.Text = "الفئة :"
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(5, 12)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(145, 22)
        Me.TreeName.TabIndex = 8
        Me.TreeName.TabStop = False
        Me.TreeName.Tag = "*"
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(237, 12)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 22)
        Me.TreeID.TabIndex = 7
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(155, 17)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl3.TabIndex = 6
        Me.LabelControl3.Text = "اسم الحساب :"
        '
        'ItemName
        '
        Me.ItemName.Location = New System.Drawing.Point(225, 12)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemName.AccessibleName = "اختيار الصنف أو مسحه"
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(145, 22)
        Me.ItemName.TabIndex = 1
        Me.ItemName.TabStop = False
        Me.ItemName.Tag = "*"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 226)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        '
        'LblLastManufactured
        '
        Me.LblLastManufactured.Name = "LblLastManufactured"
        Me.LblLastManufactured.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblLastManufactured.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblLastManufactured.Height = 22
        Me.LblLastManufactured.Appearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.LblLastManufactured.Appearance.Options.UseForeColor = True
        Me.LblLastManufactured.Appearance.Options.UseTextOptions = True
        Me.LblLastManufactured.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblLastManufactured.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblLastManufactured.Text = ""
        Me.LblLastManufactured.Visible = False
        '
        'ReportStatisticsHost
        '
        Me.ReportStatisticsHost.Name = "ReportStatisticsHost"
        Me.ReportStatisticsHost.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReportStatisticsHost.Height = 48
        Me.ReportStatisticsHost.AutoScroll = True
        Me.ReportStatisticsHost.Visible = False
        Me.GridControl1.Size = New System.Drawing.Size(932, 202)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.Lines.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Lines.Options.UseFont = True
        Me.GridView1.AppearancePrint.OddRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.OddRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.Preview.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Preview.Options.UseFont = True
        Me.GridView1.AppearancePrint.Row.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Row.Options.UseFont = True
        Me.colItemFullName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemHasSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentDateTime, Me.colCorrectionNominalDate, Me.colCorrectionEffectiveDate, Me.colFormType_Number, Me.colFatoraID, Me.colDocumentNo, Me.colDocumentTypeName, Me.colItemID, Me.colItemCode, Me.colItemCardBarcode, Me.colItemCardAlwasf, Me.colItemCardSecondName, Me.colItemCardPartNumber, Me.colItemCardModel, Me.colItemCardMadeYear, Me.colItemCardStoreNote, Me.colItemCardTradeNo, Me.colItemOnPay, Me.colItemCategory, Me.colItemGroup, Me.colItemAltasnef, Me.colItemCategoryID, Me.colItemGroupID, Me.colItemClassificationID, Me.colItemName, Me.colTreeName, Me.colUnitName, Me.colSlahiaDate, Me.colStoreName, Me.colKmiaShra, Me.colKmiaPay, Me.colMelsavel, Me.colSar, Me.colSum, Me.colItemCost, Me.colItemCostSum, Me.colFatoraNote, Me.colFatoraDetailsNote, Me.colSilaMfgStatus, Me.colDocumentType, Me.colDocumentWait, Me.colFatoraType, Me.colCarIDNo, Me.colCarColor, Me.colCarCountry, Me.colCarMeter, Me.colCarYearMade, Me.colCarMoreInfo, Me.colCarStoreInfo, Me.colCarHajezInfo, Me.colCarSaleInfo, Me.colItemKham1, Me.colItemKham2, Me.colItemKham3, Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa, Me.colItemSharehaAltol, Me.colItemSharehaAlard, Me.colItemMasaha, Me.colItemForma, Me.colItemAdadInForma, Me.colItemClolorCount, Me.colItemKlasheh, Me.colMontajColor1, Me.colMontajColor2, Me.colMontajColor3, Me.colMontajColor4, Me.colMontajColor5, Me.colItemTaglef, Me.colItemTransfer, Me.colMontajNote, Me.colTotalMasaha, Me.colMetrSar, Me.colTotalItemKham1Wazn, Me.colTotalItemKham2Wazn, Me.colTotalItemKham3Wazn, Me.colTotalItemKhamWazn, Me.colKmia, Me.colKmiaSarf, Me.colKmiaInStore, Me.colKmiaEstelamTaht, Me.colKmiaEstelam, Me.colKmiaMotabaqya, Me.colKmiaIsPay, Me.colKmiaNotIsPay, Me.colKmiaEstelamQema, Me.colItemBayan, Me.colItemFullName, Me.colItemNote, Me.colItemHasSerialNumber, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas})
        '
        'colItemFullName
        '
        Me.colItemFullName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemFullName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemFullName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemFullName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemFullName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemFullName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemFullName.Caption = "الاسم الكامل"
        Me.colItemFullName.FieldName = "ItemFullName"
        Me.colItemFullName.MinWidth = 90
        Me.colItemFullName.Name = "colItemFullName"
        Me.colItemFullName.OptionsColumn.AllowFocus = False
        Me.colItemFullName.OptionsColumn.ReadOnly = True
        Me.colItemFullName.Visible = False
        Me.colItemFullName.Width = 150
        '
        'colItemNote
        '
        Me.colItemNote.AppearanceCell.Options.UseTextOptions = True
        Me.colItemNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.Caption = "ملاحظات الصنف"
        Me.colItemNote.FieldName = "ItemNote"
        Me.colItemNote.MinWidth = 90
        Me.colItemNote.Name = "colItemNote"
        Me.colItemNote.OptionsColumn.AllowFocus = False
        Me.colItemNote.OptionsColumn.ReadOnly = True
        Me.colItemNote.Visible = False
        Me.colItemNote.Width = 130
        '
        'colItemHasSerialNumber
        '
        Me.colItemHasSerialNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colItemHasSerialNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemHasSerialNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemHasSerialNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemHasSerialNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemHasSerialNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemHasSerialNumber.Caption = "له رقم تسلسلي"
        Me.colItemHasSerialNumber.FieldName = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.MinWidth = 90
        Me.colItemHasSerialNumber.Name = "colItemHasSerialNumber"
        Me.colItemHasSerialNumber.OptionsColumn.AllowFocus = False
        Me.colItemHasSerialNumber.OptionsColumn.ReadOnly = True
        Me.colItemHasSerialNumber.Visible = False
        Me.colItemHasSerialNumber.Width = 90
        '
        'colItemCarName
        '
        Me.colItemCarName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarName.Caption = "اسم السيارة"
        Me.colItemCarName.FieldName = "ItemCarName"
        Me.colItemCarName.MinWidth = 90
        Me.colItemCarName.Name = "colItemCarName"
        Me.colItemCarName.OptionsColumn.AllowFocus = False
        Me.colItemCarName.OptionsColumn.ReadOnly = True
        Me.colItemCarName.Visible = False
        Me.colItemCarName.Width = 110
        '
        'colItemCarModel
        '
        Me.colItemCarModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.Caption = "موديل السيارة"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.MinWidth = 90
        Me.colItemCarModel.Name = "colItemCarModel"
        Me.colItemCarModel.OptionsColumn.AllowFocus = False
        Me.colItemCarModel.OptionsColumn.ReadOnly = True
        Me.colItemCarModel.Visible = False
        Me.colItemCarModel.Width = 110
        '
        'colItemGlassType
        '
        Me.colItemGlassType.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGlassType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassType.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGlassType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassType.Caption = "نوع الزجاج"
        Me.colItemGlassType.FieldName = "ItemGlassType"
        Me.colItemGlassType.MinWidth = 90
        Me.colItemGlassType.Name = "colItemGlassType"
        Me.colItemGlassType.OptionsColumn.AllowFocus = False
        Me.colItemGlassType.OptionsColumn.ReadOnly = True
        Me.colItemGlassType.Visible = False
        Me.colItemGlassType.Width = 100
        '
        'colItemGlassColor
        '
        Me.colItemGlassColor.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGlassColor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassColor.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassColor.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGlassColor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassColor.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassColor.Caption = "لون الزجاج"
        Me.colItemGlassColor.FieldName = "ItemGlassColor"
        Me.colItemGlassColor.MinWidth = 90
        Me.colItemGlassColor.Name = "colItemGlassColor"
        Me.colItemGlassColor.OptionsColumn.AllowFocus = False
        Me.colItemGlassColor.OptionsColumn.ReadOnly = True
        Me.colItemGlassColor.Visible = False
        Me.colItemGlassColor.Width = 100
        '
        'colItemAlmaqas
        '
        Me.colItemAlmaqas.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlmaqas.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlmaqas.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlmaqas.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlmaqas.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlmaqas.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlmaqas.Caption = "المقاس"
        Me.colItemAlmaqas.FieldName = "ItemAlmaqas"
        Me.colItemAlmaqas.MinWidth = 90
        Me.colItemAlmaqas.Name = "colItemAlmaqas"
        Me.colItemAlmaqas.OptionsColumn.AllowFocus = False
        Me.colItemAlmaqas.OptionsColumn.ReadOnly = True
        Me.colItemAlmaqas.Visible = False
        Me.colItemAlmaqas.Width = 90
        '
        'GridView1
        '
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 200, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsPrint.PrintGroupFooter = False
        Me.GridView1.OptionsPrint.PrintVertLines = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colDocumentDateTime
        '
        Me.colDocumentDateTime.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDateTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDateTime.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDateTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDateTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDateTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDateTime.Caption = "التاريخ"
        Me.colDocumentDateTime.FieldName = "DocumentDateTime"
        Me.colDocumentDateTime.MinWidth = 115
        Me.colDocumentDateTime.Name = "colDocumentDateTime"
        Me.colDocumentDateTime.OptionsColumn.AllowFocus = False
        Me.colDocumentDateTime.OptionsColumn.ReadOnly = True
        Me.colDocumentDateTime.Visible = True
        Me.colDocumentDateTime.VisibleIndex = 0
        Me.colDocumentDateTime.Width = 90
        '
        'colCorrectionNominalDate
        '
        Me.colCorrectionNominalDate.Caption = "تاريخ المصدر"
        Me.colCorrectionNominalDate.AppearanceCell.Options.UseTextOptions = True
        Me.colCorrectionNominalDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCorrectionNominalDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colCorrectionNominalDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCorrectionNominalDate.FieldName = "CorrectionNominalDate"
        Me.colCorrectionNominalDate.Name = "colCorrectionNominalDate"
        Me.colCorrectionNominalDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colCorrectionNominalDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colCorrectionNominalDate.OptionsColumn.AllowEdit = False
        Me.colCorrectionNominalDate.OptionsColumn.AllowFocus = False
        Me.colCorrectionNominalDate.OptionsColumn.ReadOnly = True
        Me.colCorrectionNominalDate.Visible = False
        Me.colCorrectionNominalDate.MinWidth = 100
        Me.colCorrectionNominalDate.Width = 110
        '
        'colCorrectionEffectiveDate
        '
        Me.colCorrectionEffectiveDate.Caption = "تاريخ الأثر"
        Me.colCorrectionEffectiveDate.AppearanceCell.Options.UseTextOptions = True
        Me.colCorrectionEffectiveDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCorrectionEffectiveDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colCorrectionEffectiveDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCorrectionEffectiveDate.FieldName = "CorrectionEffectiveDate"
        Me.colCorrectionEffectiveDate.Name = "colCorrectionEffectiveDate"
        Me.colCorrectionEffectiveDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colCorrectionEffectiveDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colCorrectionEffectiveDate.OptionsColumn.AllowEdit = False
        Me.colCorrectionEffectiveDate.OptionsColumn.AllowFocus = False
        Me.colCorrectionEffectiveDate.OptionsColumn.ReadOnly = True
        Me.colCorrectionEffectiveDate.Visible = False
        Me.colCorrectionEffectiveDate.MinWidth = 100
    End Sub
End Class
