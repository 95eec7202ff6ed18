Partial Class FrmFixedAssetInventoryTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFixedAssetInventoryTransfer))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.lblAssetTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.AssetTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.AssetTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAccumDepTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.AccumDepTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.AccumDepTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblDepExpenseTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.DepExpenseTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.DepExpenseTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblGainTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.GainTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.GainTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblLossTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.LossTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LossTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblInventoryTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.InventoryTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.InventoryTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAssetToInventoryID = New DevExpress.XtraEditors.LabelControl()
        Me.AssetToInventoryID = New DevExpress.XtraEditors.TextEdit()
        Me.AssetToInventoryName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAssetToInventoryItemID = New DevExpress.XtraEditors.LabelControl()
        Me.AssetToInventoryItemID = New DevExpress.XtraEditors.TextEdit()
        Me.AssetToInventoryItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAssetToInventoryStoreID = New DevExpress.XtraEditors.LabelControl()
        Me.AssetToInventoryStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.AssetToInventoryStoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAssetToInventoryQty = New DevExpress.XtraEditors.LabelControl()
        Me.AssetToInventoryQty = New DevExpress.XtraEditors.SpinEdit()
        Me.lblAssetToInventoryDate = New DevExpress.XtraEditors.LabelControl()
        Me.AssetToInventoryDate = New DevExpress.XtraEditors.DateEdit()
        Me.lblTransferNote = New DevExpress.XtraEditors.LabelControl()
        Me.TransferNote = New DevExpress.XtraEditors.MemoEdit()
        Me.lblAssetName = New DevExpress.XtraEditors.LabelControl()
        Me.AssetName = New DevExpress.XtraEditors.TextEdit()
        Me.lblFixedAssetTypeID = New DevExpress.XtraEditors.LabelControl()
        Me.FixedAssetTypeID = New DevExpress.XtraEditors.TextEdit()
        Me.FixedAssetTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblItemID = New DevExpress.XtraEditors.LabelControl()
        Me.lblQuantity = New DevExpress.XtraEditors.LabelControl()
        Me.Quantity = New DevExpress.XtraEditors.SpinEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.lblUnitCost = New DevExpress.XtraEditors.LabelControl()
        Me.UnitCost = New DevExpress.XtraEditors.SpinEdit()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblStoreID = New DevExpress.XtraEditors.LabelControl()
        Me.lblConvertDate = New DevExpress.XtraEditors.LabelControl()
        Me.ConvertDate = New DevExpress.XtraEditors.DateEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.StartActive = New DevExpress.XtraEditors.ToggleSwitch()
        Me.lblUsefulLifeMonths = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblSalvageValue = New DevExpress.XtraEditors.LabelControl()
        Me.SalvageValue = New DevExpress.XtraEditors.SpinEdit()
        Me.UsefulLifeMonths = New DevExpress.XtraEditors.SpinEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAssetToInventory = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnConvertToAsset = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.AssetTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccumDepTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccumDepTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepExpenseTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepExpenseTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GainTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GainTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LossTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LossTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InventoryTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InventoryTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryStoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryStoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryQty.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetToInventoryDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TransferNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetTypeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Quantity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConvertDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConvertDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StartActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SalvageValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsefulLifeMonths.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 280)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(997, 340)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = True
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(997, 280)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl2)
        Me.GroupControl1.Controls.Add(Me.lblAssetName)
        Me.GroupControl1.Controls.Add(Me.AssetName)
        Me.GroupControl1.Controls.Add(Me.lblFixedAssetTypeID)
        Me.GroupControl1.Controls.Add(Me.FixedAssetTypeID)
        Me.GroupControl1.Controls.Add(Me.FixedAssetTypeName)
        Me.GroupControl1.Controls.Add(Me.lblItemID)
        Me.GroupControl1.Controls.Add(Me.lblQuantity)
        Me.GroupControl1.Controls.Add(Me.Quantity)
        Me.GroupControl1.Controls.Add(Me.ItemID)
        Me.GroupControl1.Controls.Add(Me.lblUnitCost)
        Me.GroupControl1.Controls.Add(Me.UnitCost)
        Me.GroupControl1.Controls.Add(Me.ItemName)
        Me.GroupControl1.Controls.Add(Me.lblStoreID)
        Me.GroupControl1.Controls.Add(Me.lblConvertDate)
        Me.GroupControl1.Controls.Add(Me.ConvertDate)
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.StartActive)
        Me.GroupControl1.Controls.Add(Me.lblUsefulLifeMonths)
        Me.GroupControl1.Controls.Add(Me.StoreName)
        Me.GroupControl1.Controls.Add(Me.lblSalvageValue)
        Me.GroupControl1.Controls.Add(Me.SalvageValue)
        Me.GroupControl1.Controls.Add(Me.UsefulLifeMonths)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(997, 279)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "تحويلات الأصل والمخزون"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.lblAssetTreeID)
        Me.GroupControl2.Controls.Add(Me.AssetTreeID)
        Me.GroupControl2.Controls.Add(Me.AssetTreeName)
        Me.GroupControl2.Controls.Add(Me.lblAccumDepTreeID)
        Me.GroupControl2.Controls.Add(Me.AccumDepTreeID)
        Me.GroupControl2.Controls.Add(Me.AccumDepTreeName)
        Me.GroupControl2.Controls.Add(Me.lblDepExpenseTreeID)
        Me.GroupControl2.Controls.Add(Me.DepExpenseTreeID)
        Me.GroupControl2.Controls.Add(Me.DepExpenseTreeName)
        Me.GroupControl2.Controls.Add(Me.lblGainTreeID)
        Me.GroupControl2.Controls.Add(Me.GainTreeID)
        Me.GroupControl2.Controls.Add(Me.GainTreeName)
        Me.GroupControl2.Controls.Add(Me.lblLossTreeID)
        Me.GroupControl2.Controls.Add(Me.LossTreeID)
        Me.GroupControl2.Controls.Add(Me.LossTreeName)
        Me.GroupControl2.Controls.Add(Me.lblInventoryTreeID)
        Me.GroupControl2.Controls.Add(Me.InventoryTreeID)
        Me.GroupControl2.Controls.Add(Me.InventoryTreeName)
        Me.GroupControl2.Controls.Add(Me.lblAssetToInventoryID)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryID)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryName)
        Me.GroupControl2.Controls.Add(Me.lblAssetToInventoryItemID)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryItemID)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryItemName)
        Me.GroupControl2.Controls.Add(Me.lblAssetToInventoryStoreID)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryStoreID)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryStoreName)
        Me.GroupControl2.Controls.Add(Me.lblAssetToInventoryQty)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryQty)
        Me.GroupControl2.Controls.Add(Me.lblAssetToInventoryDate)
        Me.GroupControl2.Controls.Add(Me.AssetToInventoryDate)
        Me.GroupControl2.Controls.Add(Me.lblTransferNote)
        Me.GroupControl2.Controls.Add(Me.TransferNote)
        Me.GroupControl2.Location = New System.Drawing.Point(1, 91)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(996, 183)
        Me.GroupControl2.TabIndex = 23
        Me.GroupControl2.Text = "حسابات الأصل وتحويله للمخزون"
        '
        'lblAssetTreeID
        '
        Me.lblAssetTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetTreeID.Appearance.Options.UseFont = True
        Me.lblAssetTreeID.Appearance.Options.UseTextOptions = True
        Me.lblAssetTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetTreeID.Location = New System.Drawing.Point(898, 29)
        Me.lblAssetTreeID.Name = "lblAssetTreeID"
        Me.lblAssetTreeID.Size = New System.Drawing.Size(65, 13)
        Me.lblAssetTreeID.TabIndex = 9
        Me.lblAssetTreeID.Text = "حساب الأصل :"
        '
        'AssetTreeID
        '
        Me.AssetTreeID.Enabled = False
        Me.AssetTreeID.Location = New System.Drawing.Point(876, 25)
        Me.AssetTreeID.Name = "AssetTreeID"
        Me.AssetTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetTreeID.Size = New System.Drawing.Size(16, 22)
        Me.AssetTreeID.TabIndex = 0
        Me.AssetTreeID.TabStop = False
        Me.AssetTreeID.Visible = False
        '
        'AssetTreeName
        '
        Me.AssetTreeName.Location = New System.Drawing.Point(696, 25)
        Me.AssetTreeName.Name = "AssetTreeName"
        Me.AssetTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AssetTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.AssetTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AssetTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AssetTreeName.Size = New System.Drawing.Size(196, 22)
        Me.AssetTreeName.TabIndex = 0
        Me.AssetTreeName.ToolTip = "اختيار حساب الأصل"
        '
        'lblAccumDepTreeID
        '
        Me.lblAccumDepTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAccumDepTreeID.Appearance.Options.UseFont = True
        Me.lblAccumDepTreeID.Appearance.Options.UseTextOptions = True
        Me.lblAccumDepTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAccumDepTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAccumDepTreeID.Location = New System.Drawing.Point(600, 29)
        Me.lblAccumDepTreeID.Name = "lblAccumDepTreeID"
        Me.lblAccumDepTreeID.Size = New System.Drawing.Size(66, 13)
        Me.lblAccumDepTreeID.TabIndex = 10
        Me.lblAccumDepTreeID.Text = "مجمع الإهلاك :"
        '
        'AccumDepTreeID
        '
        Me.AccumDepTreeID.Enabled = False
        Me.AccumDepTreeID.Location = New System.Drawing.Point(554, 25)
        Me.AccumDepTreeID.Name = "AccumDepTreeID"
        Me.AccumDepTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.AccumDepTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepTreeID.Size = New System.Drawing.Size(40, 22)
        Me.AccumDepTreeID.TabIndex = 0
        Me.AccumDepTreeID.TabStop = False
        Me.AccumDepTreeID.Visible = False
        '
        'AccumDepTreeName
        '
        Me.AccumDepTreeName.Location = New System.Drawing.Point(373, 25)
        Me.AccumDepTreeName.Name = "AccumDepTreeName"
        Me.AccumDepTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.AccumDepTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AccumDepTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.AccumDepTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AccumDepTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccumDepTreeName.Size = New System.Drawing.Size(221, 22)
        Me.AccumDepTreeName.TabIndex = 0
        Me.AccumDepTreeName.ToolTip = "اختيار حساب مجمع الإهلاك"
        '
        'lblDepExpenseTreeID
        '
        Me.lblDepExpenseTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblDepExpenseTreeID.Appearance.Options.UseFont = True
        Me.lblDepExpenseTreeID.Appearance.Options.UseTextOptions = True
        Me.lblDepExpenseTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblDepExpenseTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblDepExpenseTreeID.Location = New System.Drawing.Point(275, 29)
        Me.lblDepExpenseTreeID.Name = "lblDepExpenseTreeID"
        Me.lblDepExpenseTreeID.Size = New System.Drawing.Size(79, 13)
        Me.lblDepExpenseTreeID.TabIndex = 11
        Me.lblDepExpenseTreeID.Text = "مصروف الإهلاك :"
        '
        'DepExpenseTreeID
        '
        Me.DepExpenseTreeID.Enabled = False
        Me.DepExpenseTreeID.Location = New System.Drawing.Point(227, 25)
        Me.DepExpenseTreeID.Name = "DepExpenseTreeID"
        Me.DepExpenseTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.DepExpenseTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepExpenseTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepExpenseTreeID.Size = New System.Drawing.Size(40, 22)
        Me.DepExpenseTreeID.TabIndex = 0
        Me.DepExpenseTreeID.TabStop = False
        Me.DepExpenseTreeID.Visible = False
        '
        'DepExpenseTreeName
        '
        Me.DepExpenseTreeName.Location = New System.Drawing.Point(7, 25)
        Me.DepExpenseTreeName.Name = "DepExpenseTreeName"
        Me.DepExpenseTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.DepExpenseTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepExpenseTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepExpenseTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.DepExpenseTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepExpenseTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepExpenseTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.DepExpenseTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DepExpenseTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DepExpenseTreeName.Size = New System.Drawing.Size(260, 22)
        Me.DepExpenseTreeName.TabIndex = 0
        Me.DepExpenseTreeName.ToolTip = "اختيار حساب مصروف الإهلاك"
        '
        'lblGainTreeID
        '
        Me.lblGainTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblGainTreeID.Appearance.Options.UseFont = True
        Me.lblGainTreeID.Appearance.Options.UseTextOptions = True
        Me.lblGainTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblGainTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblGainTreeID.Location = New System.Drawing.Point(898, 65)
        Me.lblGainTreeID.Name = "lblGainTreeID"
        Me.lblGainTreeID.Size = New System.Drawing.Size(45, 13)
        Me.lblGainTreeID.TabIndex = 12
        Me.lblGainTreeID.Text = "ربح البيع :"
        '
        'GainTreeID
        '
        Me.GainTreeID.Enabled = False
        Me.GainTreeID.Location = New System.Drawing.Point(876, 61)
        Me.GainTreeID.Name = "GainTreeID"
        Me.GainTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.GainTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GainTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GainTreeID.Size = New System.Drawing.Size(16, 22)
        Me.GainTreeID.TabIndex = 0
        Me.GainTreeID.TabStop = False
        Me.GainTreeID.Visible = False
        '
        'GainTreeName
        '
        Me.GainTreeName.Location = New System.Drawing.Point(696, 61)
        Me.GainTreeName.Name = "GainTreeName"
        Me.GainTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.GainTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GainTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GainTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.GainTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GainTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GainTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.GainTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GainTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GainTreeName.Size = New System.Drawing.Size(196, 22)
        Me.GainTreeName.TabIndex = 0
        Me.GainTreeName.ToolTip = "اختيار حساب أرباح بيع الأصل"
        '
        'lblLossTreeID
        '
        Me.lblLossTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblLossTreeID.Appearance.Options.UseFont = True
        Me.lblLossTreeID.Appearance.Options.UseTextOptions = True
        Me.lblLossTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblLossTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblLossTreeID.Location = New System.Drawing.Point(600, 65)
        Me.lblLossTreeID.Name = "lblLossTreeID"
        Me.lblLossTreeID.Size = New System.Drawing.Size(58, 13)
        Me.lblLossTreeID.TabIndex = 13
        Me.lblLossTreeID.Text = "خسارة البيع :"
        '
        'LossTreeID
        '
        Me.LossTreeID.Enabled = False
        Me.LossTreeID.Location = New System.Drawing.Point(554, 61)
        Me.LossTreeID.Name = "LossTreeID"
        Me.LossTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.LossTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LossTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LossTreeID.Size = New System.Drawing.Size(40, 22)
        Me.LossTreeID.TabIndex = 0
        Me.LossTreeID.TabStop = False
        Me.LossTreeID.Visible = False
        '
        'LossTreeName
        '
        Me.LossTreeName.Location = New System.Drawing.Point(373, 61)
        Me.LossTreeName.Name = "LossTreeName"
        Me.LossTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.LossTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LossTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LossTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.LossTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LossTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LossTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.LossTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.LossTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LossTreeName.Size = New System.Drawing.Size(221, 22)
        Me.LossTreeName.TabIndex = 0
        Me.LossTreeName.ToolTip = "اختيار حساب خسائر بيع الأصل"
        '
        'lblInventoryTreeID
        '
        Me.lblInventoryTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblInventoryTreeID.Appearance.Options.UseFont = True
        Me.lblInventoryTreeID.Appearance.Options.UseTextOptions = True
        Me.lblInventoryTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblInventoryTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblInventoryTreeID.Location = New System.Drawing.Point(275, 65)
        Me.lblInventoryTreeID.Name = "lblInventoryTreeID"
        Me.lblInventoryTreeID.Size = New System.Drawing.Size(73, 13)
        Me.lblInventoryTreeID.TabIndex = 14
        Me.lblInventoryTreeID.Text = "حساب المخزون :"
        '
        'InventoryTreeID
        '
        Me.InventoryTreeID.Enabled = False
        Me.InventoryTreeID.Location = New System.Drawing.Point(227, 61)
        Me.InventoryTreeID.Name = "InventoryTreeID"
        Me.InventoryTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.InventoryTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InventoryTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InventoryTreeID.Size = New System.Drawing.Size(40, 22)
        Me.InventoryTreeID.TabIndex = 0
        Me.InventoryTreeID.TabStop = False
        Me.InventoryTreeID.Visible = False
        '
        'InventoryTreeName
        '
        Me.InventoryTreeName.Location = New System.Drawing.Point(7, 61)
        Me.InventoryTreeName.Name = "InventoryTreeName"
        Me.InventoryTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.InventoryTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InventoryTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InventoryTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.InventoryTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InventoryTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InventoryTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.InventoryTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.InventoryTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.InventoryTreeName.Size = New System.Drawing.Size(260, 22)
        Me.InventoryTreeName.TabIndex = 0
        Me.InventoryTreeName.ToolTip = "اختيار حساب المخزون"
        '
        'lblAssetToInventoryID
        '
        Me.lblAssetToInventoryID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetToInventoryID.Appearance.Options.UseFont = True
        Me.lblAssetToInventoryID.Appearance.Options.UseTextOptions = True
        Me.lblAssetToInventoryID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetToInventoryID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetToInventoryID.Location = New System.Drawing.Point(898, 102)
        Me.lblAssetToInventoryID.Name = "lblAssetToInventoryID"
        Me.lblAssetToInventoryID.Size = New System.Drawing.Size(69, 13)
        Me.lblAssetToInventoryID.TabIndex = 15
        Me.lblAssetToInventoryID.Text = "الأصل المحول :"
        '
        'AssetToInventoryID
        '
        Me.AssetToInventoryID.Enabled = False
        Me.AssetToInventoryID.Location = New System.Drawing.Point(876, 97)
        Me.AssetToInventoryID.Name = "AssetToInventoryID"
        Me.AssetToInventoryID.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryID.Size = New System.Drawing.Size(16, 22)
        Me.AssetToInventoryID.TabIndex = 0
        Me.AssetToInventoryID.TabStop = False
        Me.AssetToInventoryID.Visible = False
        '
        'AssetToInventoryName
        '
        Me.AssetToInventoryName.Location = New System.Drawing.Point(696, 97)
        Me.AssetToInventoryName.Name = "AssetToInventoryName"
        Me.AssetToInventoryName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AssetToInventoryName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.AssetToInventoryName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AssetToInventoryName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AssetToInventoryName.Size = New System.Drawing.Size(196, 22)
        Me.AssetToInventoryName.TabIndex = 0
        Me.AssetToInventoryName.TabStop = False
        Me.AssetToInventoryName.ToolTip = "اختيار الأصل المحول إلى المخزون"
        '
        'lblAssetToInventoryItemID
        '
        Me.lblAssetToInventoryItemID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetToInventoryItemID.Appearance.Options.UseFont = True
        Me.lblAssetToInventoryItemID.Appearance.Options.UseTextOptions = True
        Me.lblAssetToInventoryItemID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetToInventoryItemID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetToInventoryItemID.Location = New System.Drawing.Point(600, 102)
        Me.lblAssetToInventoryItemID.Name = "lblAssetToInventoryItemID"
        Me.lblAssetToInventoryItemID.Size = New System.Drawing.Size(71, 13)
        Me.lblAssetToInventoryItemID.TabIndex = 16
        Me.lblAssetToInventoryItemID.Text = "صنف المخزون :"
        '
        'AssetToInventoryItemID
        '
        Me.AssetToInventoryItemID.Enabled = False
        Me.AssetToInventoryItemID.Location = New System.Drawing.Point(554, 97)
        Me.AssetToInventoryItemID.Name = "AssetToInventoryItemID"
        Me.AssetToInventoryItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryItemID.Size = New System.Drawing.Size(40, 22)
        Me.AssetToInventoryItemID.TabIndex = 0
        Me.AssetToInventoryItemID.TabStop = False
        Me.AssetToInventoryItemID.Visible = False
        '
        'AssetToInventoryItemName
        '
        Me.AssetToInventoryItemName.Location = New System.Drawing.Point(373, 97)
        Me.AssetToInventoryItemName.Name = "AssetToInventoryItemName"
        Me.AssetToInventoryItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryItemName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AssetToInventoryItemName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryItemName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.AssetToInventoryItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AssetToInventoryItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AssetToInventoryItemName.Size = New System.Drawing.Size(221, 22)
        Me.AssetToInventoryItemName.TabIndex = 0
        Me.AssetToInventoryItemName.TabStop = False
        Me.AssetToInventoryItemName.ToolTip = "اختيار صنف المخزون للتحويل"
        '
        'lblAssetToInventoryStoreID
        '
        Me.lblAssetToInventoryStoreID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetToInventoryStoreID.Appearance.Options.UseFont = True
        Me.lblAssetToInventoryStoreID.Appearance.Options.UseTextOptions = True
        Me.lblAssetToInventoryStoreID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetToInventoryStoreID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetToInventoryStoreID.Location = New System.Drawing.Point(275, 102)
        Me.lblAssetToInventoryStoreID.Name = "lblAssetToInventoryStoreID"
        Me.lblAssetToInventoryStoreID.Size = New System.Drawing.Size(68, 13)
        Me.lblAssetToInventoryStoreID.TabIndex = 17
        Me.lblAssetToInventoryStoreID.Text = "مخزن التحويل :"
        '
        'AssetToInventoryStoreID
        '
        Me.AssetToInventoryStoreID.Enabled = False
        Me.AssetToInventoryStoreID.Location = New System.Drawing.Point(227, 97)
        Me.AssetToInventoryStoreID.Name = "AssetToInventoryStoreID"
        Me.AssetToInventoryStoreID.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryStoreID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryStoreID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryStoreID.Size = New System.Drawing.Size(40, 22)
        Me.AssetToInventoryStoreID.TabIndex = 0
        Me.AssetToInventoryStoreID.TabStop = False
        Me.AssetToInventoryStoreID.Visible = False
        '
        'AssetToInventoryStoreName
        '
        Me.AssetToInventoryStoreName.Location = New System.Drawing.Point(157, 97)
        Me.AssetToInventoryStoreName.Name = "AssetToInventoryStoreName"
        Me.AssetToInventoryStoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryStoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryStoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryStoreName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AssetToInventoryStoreName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryStoreName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryStoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.AssetToInventoryStoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AssetToInventoryStoreName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AssetToInventoryStoreName.Size = New System.Drawing.Size(110, 22)
        Me.AssetToInventoryStoreName.TabIndex = 0
        Me.AssetToInventoryStoreName.TabStop = False
        Me.AssetToInventoryStoreName.ToolTip = "اختيار مخزن التحويل"
        '
        'lblAssetToInventoryQty
        '
        Me.lblAssetToInventoryQty.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetToInventoryQty.Appearance.Options.UseFont = True
        Me.lblAssetToInventoryQty.Appearance.Options.UseTextOptions = True
        Me.lblAssetToInventoryQty.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetToInventoryQty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetToInventoryQty.Location = New System.Drawing.Point(116, 102)
        Me.lblAssetToInventoryQty.Name = "lblAssetToInventoryQty"
        Me.lblAssetToInventoryQty.Size = New System.Drawing.Size(35, 13)
        Me.lblAssetToInventoryQty.TabIndex = 18
        Me.lblAssetToInventoryQty.Text = "الكمية :"
        '
        'AssetToInventoryQty
        '
        Me.AssetToInventoryQty.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.AssetToInventoryQty.Location = New System.Drawing.Point(7, 97)
        Me.AssetToInventoryQty.Name = "AssetToInventoryQty"
        Me.AssetToInventoryQty.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryQty.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryQty.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryQty.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AssetToInventoryQty.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.AssetToInventoryQty.Properties.MaskSettings.Set("mask", "n3")
        Me.AssetToInventoryQty.Size = New System.Drawing.Size(103, 22)
        Me.AssetToInventoryQty.TabIndex = 0
        Me.AssetToInventoryQty.ToolTip = "كمية التحويل للمخزون"
        '
        'lblAssetToInventoryDate
        '
        Me.lblAssetToInventoryDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetToInventoryDate.Appearance.Options.UseFont = True
        Me.lblAssetToInventoryDate.Appearance.Options.UseTextOptions = True
        Me.lblAssetToInventoryDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetToInventoryDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetToInventoryDate.Location = New System.Drawing.Point(898, 138)
        Me.lblAssetToInventoryDate.Name = "lblAssetToInventoryDate"
        Me.lblAssetToInventoryDate.Size = New System.Drawing.Size(67, 13)
        Me.lblAssetToInventoryDate.TabIndex = 19
        Me.lblAssetToInventoryDate.Text = "تاريخ التحويل :"
        '
        'AssetToInventoryDate
        '
        Me.AssetToInventoryDate.EditValue = New Date(2026, 6, 22, 0, 0, 0, 0)
        Me.AssetToInventoryDate.Location = New System.Drawing.Point(696, 133)
        Me.AssetToInventoryDate.Name = "AssetToInventoryDate"
        Me.AssetToInventoryDate.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetToInventoryDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetToInventoryDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetToInventoryDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AssetToInventoryDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AssetToInventoryDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.AssetToInventoryDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.AssetToInventoryDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.AssetToInventoryDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.AssetToInventoryDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.AssetToInventoryDate.Properties.MaskSettings.Set("mask", "yyyy-MM-dd")
        Me.AssetToInventoryDate.Size = New System.Drawing.Size(196, 22)
        Me.AssetToInventoryDate.TabIndex = 0
        Me.AssetToInventoryDate.ToolTip = "تاريخ تحويل الأصل للمخزون"
        '
        'lblTransferNote
        '
        Me.lblTransferNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblTransferNote.Appearance.Options.UseFont = True
        Me.lblTransferNote.Appearance.Options.UseTextOptions = True
        Me.lblTransferNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblTransferNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTransferNote.Location = New System.Drawing.Point(602, 136)
        Me.lblTransferNote.Name = "lblTransferNote"
        Me.lblTransferNote.Size = New System.Drawing.Size(47, 13)
        Me.lblTransferNote.TabIndex = 20
        Me.lblTransferNote.Text = "ملاحظات :"
        '
        'TransferNote
        '
        Me.TransferNote.Location = New System.Drawing.Point(7, 133)
        Me.TransferNote.Name = "TransferNote"
        Me.TransferNote.Properties.Appearance.Options.UseTextOptions = True
        Me.TransferNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TransferNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TransferNote.Size = New System.Drawing.Size(587, 42)
        Me.TransferNote.TabIndex = 0
        Me.TransferNote.ToolTip = "ملاحظات التحويل"
        '
        'lblAssetName
        '
        Me.lblAssetName.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetName.Appearance.Options.UseFont = True
        Me.lblAssetName.Appearance.Options.UseTextOptions = True
        Me.lblAssetName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetName.Location = New System.Drawing.Point(901, 36)
        Me.lblAssetName.Name = "lblAssetName"
        Me.lblAssetName.Size = New System.Drawing.Size(87, 13)
        Me.lblAssetName.TabIndex = 0
        Me.lblAssetName.Text = "اسم الأصل الجديد :"
        '
        'AssetName
        '
        Me.AssetName.Location = New System.Drawing.Point(697, 31)
        Me.AssetName.Name = "AssetName"
        Me.AssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetName.Size = New System.Drawing.Size(196, 22)
        Me.AssetName.TabIndex = 0
        Me.AssetName.Tag = "*"
        Me.AssetName.ToolTip = "اسم الأصل الجديد عند تحويل صنف إلى أصل"
        '
        'lblFixedAssetTypeID
        '
        Me.lblFixedAssetTypeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblFixedAssetTypeID.Appearance.Options.UseFont = True
        Me.lblFixedAssetTypeID.Appearance.Options.UseTextOptions = True
        Me.lblFixedAssetTypeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblFixedAssetTypeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFixedAssetTypeID.Location = New System.Drawing.Point(636, 36)
        Me.lblFixedAssetTypeID.Name = "lblFixedAssetTypeID"
        Me.lblFixedAssetTypeID.Size = New System.Drawing.Size(54, 13)
        Me.lblFixedAssetTypeID.TabIndex = 1
        Me.lblFixedAssetTypeID.Text = "نوع الأصل :"
        '
        'FixedAssetTypeID
        '
        Me.FixedAssetTypeID.Enabled = False
        Me.FixedAssetTypeID.Location = New System.Drawing.Point(588, 31)
        Me.FixedAssetTypeID.Name = "FixedAssetTypeID"
        Me.FixedAssetTypeID.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetTypeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetTypeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetTypeID.Size = New System.Drawing.Size(40, 22)
        Me.FixedAssetTypeID.TabIndex = 0
        Me.FixedAssetTypeID.TabStop = False
        Me.FixedAssetTypeID.Visible = False
        '
        'FixedAssetTypeName
        '
        Me.FixedAssetTypeName.Location = New System.Drawing.Point(491, 31)
        Me.FixedAssetTypeName.Name = "FixedAssetTypeName"
        Me.FixedAssetTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetTypeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.FixedAssetTypeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetTypeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.FixedAssetTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FixedAssetTypeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FixedAssetTypeName.Size = New System.Drawing.Size(137, 22)
        Me.FixedAssetTypeName.TabIndex = 0
        Me.FixedAssetTypeName.TabStop = False
        Me.FixedAssetTypeName.ToolTip = "اختيار نوع الأصل الجديد"
        '
        'lblItemID
        '
        Me.lblItemID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblItemID.Appearance.Options.UseFont = True
        Me.lblItemID.Appearance.Options.UseTextOptions = True
        Me.lblItemID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblItemID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblItemID.Location = New System.Drawing.Point(901, 68)
        Me.lblItemID.Name = "lblItemID"
        Me.lblItemID.Size = New System.Drawing.Size(39, 13)
        Me.lblItemID.TabIndex = 2
        Me.lblItemID.Text = "الصنف :"
        '
        'lblQuantity
        '
        Me.lblQuantity.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblQuantity.Appearance.Options.UseFont = True
        Me.lblQuantity.Appearance.Options.UseTextOptions = True
        Me.lblQuantity.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblQuantity.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblQuantity.Location = New System.Drawing.Point(415, 68)
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Size = New System.Drawing.Size(35, 13)
        Me.lblQuantity.TabIndex = 4
        Me.lblQuantity.Text = "الكمية :"
        '
        'Quantity
        '
        Me.Quantity.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.Quantity.Location = New System.Drawing.Point(349, 63)
        Me.Quantity.Name = "Quantity"
        Me.Quantity.Properties.Appearance.Options.UseTextOptions = True
        Me.Quantity.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Quantity.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Quantity.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.Quantity.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.Quantity.Properties.MaskSettings.Set("mask", "n3")
        Me.Quantity.Size = New System.Drawing.Size(58, 22)
        Me.Quantity.TabIndex = 0
        Me.Quantity.ToolTip = "كمية التحويل"
        '
        'ItemID
        '
        Me.ItemID.Enabled = False
        Me.ItemID.Location = New System.Drawing.Point(853, 63)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Size = New System.Drawing.Size(40, 22)
        Me.ItemID.TabIndex = 0
        Me.ItemID.TabStop = False
        Me.ItemID.Visible = False
        '
        'lblUnitCost
        '
        Me.lblUnitCost.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblUnitCost.Appearance.Options.UseFont = True
        Me.lblUnitCost.Appearance.Options.UseTextOptions = True
        Me.lblUnitCost.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblUnitCost.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblUnitCost.Location = New System.Drawing.Point(276, 68)
        Me.lblUnitCost.Name = "lblUnitCost"
        Me.lblUnitCost.Size = New System.Drawing.Size(66, 13)
        Me.lblUnitCost.TabIndex = 5
        Me.lblUnitCost.Text = "تكلفة الوحدة :"
        '
        'UnitCost
        '
        Me.UnitCost.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.UnitCost.Location = New System.Drawing.Point(173, 63)
        Me.UnitCost.Name = "UnitCost"
        Me.UnitCost.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UnitCost.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.UnitCost.Properties.MaskSettings.Set("mask", "n3")
        Me.UnitCost.Size = New System.Drawing.Size(95, 22)
        Me.UnitCost.TabIndex = 0
        Me.UnitCost.ToolTip = "تكلفة الوحدة"
        '
        'ItemName
        '
        Me.ItemName.Location = New System.Drawing.Point(697, 63)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.ItemName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(196, 22)
        Me.ItemName.TabIndex = 0
        Me.ItemName.TabStop = False
        Me.ItemName.ToolTip = "اختيار الصنف المخزني"
        '
        'lblStoreID
        '
        Me.lblStoreID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblStoreID.Appearance.Options.UseFont = True
        Me.lblStoreID.Appearance.Options.UseTextOptions = True
        Me.lblStoreID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblStoreID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblStoreID.Location = New System.Drawing.Point(636, 68)
        Me.lblStoreID.Name = "lblStoreID"
        Me.lblStoreID.Size = New System.Drawing.Size(37, 13)
        Me.lblStoreID.TabIndex = 3
        Me.lblStoreID.Text = "المخزن :"
        '
        'lblConvertDate
        '
        Me.lblConvertDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblConvertDate.Appearance.Options.UseFont = True
        Me.lblConvertDate.Appearance.Options.UseTextOptions = True
        Me.lblConvertDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblConvertDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblConvertDate.Location = New System.Drawing.Point(276, 35)
        Me.lblConvertDate.Name = "lblConvertDate"
        Me.lblConvertDate.Size = New System.Drawing.Size(67, 13)
        Me.lblConvertDate.TabIndex = 6
        Me.lblConvertDate.Text = "تاريخ التحويل :"
        '
        'ConvertDate
        '
        Me.ConvertDate.EditValue = New Date(2026, 6, 22, 0, 0, 0, 0)
        Me.ConvertDate.Location = New System.Drawing.Point(173, 31)
        Me.ConvertDate.Name = "ConvertDate"
        Me.ConvertDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ConvertDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ConvertDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ConvertDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConvertDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConvertDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ConvertDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ConvertDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ConvertDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ConvertDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ConvertDate.Properties.MaskSettings.Set("mask", "yyyy-MM-dd")
        Me.ConvertDate.Size = New System.Drawing.Size(95, 22)
        Me.ConvertDate.TabIndex = 0
        Me.ConvertDate.ToolTip = "تاريخ التحويل"
        '
        'StoreID
        '
        Me.StoreID.Enabled = False
        Me.StoreID.Location = New System.Drawing.Point(588, 63)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreID.Size = New System.Drawing.Size(40, 22)
        Me.StoreID.TabIndex = 0
        Me.StoreID.TabStop = False
        Me.StoreID.Visible = False
        '
        'StartActive
        '
        Me.StartActive.Location = New System.Drawing.Point(13, 62)
        Me.StartActive.Name = "StartActive"
        Me.StartActive.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.StartActive.Properties.Appearance.Options.UseFont = True
        Me.StartActive.Properties.Appearance.Options.UseTextOptions = True
        Me.StartActive.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StartActive.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StartActive.Properties.AutoWidth = True
        Me.StartActive.Properties.OffText = "هل الأصل في الخدمة"
        Me.StartActive.Properties.OnText = "هل الأصل في الخدمة"
        Me.StartActive.Size = New System.Drawing.Size(154, 24)
        Me.StartActive.TabIndex = 0
        Me.StartActive.ToolTip = "تشغيل الأصل مباشرة بعد التحويل"
        '
        'lblUsefulLifeMonths
        '
        Me.lblUsefulLifeMonths.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblUsefulLifeMonths.Appearance.Options.UseFont = True
        Me.lblUsefulLifeMonths.Appearance.Options.UseTextOptions = True
        Me.lblUsefulLifeMonths.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblUsefulLifeMonths.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblUsefulLifeMonths.Location = New System.Drawing.Point(415, 36)
        Me.lblUsefulLifeMonths.Name = "lblUsefulLifeMonths"
        Me.lblUsefulLifeMonths.Size = New System.Drawing.Size(70, 13)
        Me.lblUsefulLifeMonths.TabIndex = 7
        Me.lblUsefulLifeMonths.Text = "العمر بالشهور :"
        '
        'StoreName
        '
        Me.StoreName.Location = New System.Drawing.Point(491, 63)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.StoreName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StoreName.Size = New System.Drawing.Size(137, 22)
        Me.StoreName.TabIndex = 0
        Me.StoreName.TabStop = False
        Me.StoreName.ToolTip = "اختيار المخزن"
        '
        'lblSalvageValue
        '
        Me.lblSalvageValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblSalvageValue.Appearance.Options.UseFont = True
        Me.lblSalvageValue.Appearance.Options.UseTextOptions = True
        Me.lblSalvageValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblSalvageValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblSalvageValue.Location = New System.Drawing.Point(103, 36)
        Me.lblSalvageValue.Name = "lblSalvageValue"
        Me.lblSalvageValue.Size = New System.Drawing.Size(64, 13)
        Me.lblSalvageValue.TabIndex = 8
        Me.lblSalvageValue.Text = "قيمة التخريد :"
        '
        'SalvageValue
        '
        Me.SalvageValue.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SalvageValue.Location = New System.Drawing.Point(8, 32)
        Me.SalvageValue.Name = "SalvageValue"
        Me.SalvageValue.Properties.Appearance.Options.UseTextOptions = True
        Me.SalvageValue.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SalvageValue.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SalvageValue.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SalvageValue.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SalvageValue.Properties.MaskSettings.Set("mask", "n3")
        Me.SalvageValue.Size = New System.Drawing.Size(87, 22)
        Me.SalvageValue.TabIndex = 0
        Me.SalvageValue.ToolTip = "قيمة التخريد المتوقعة"
        '
        'UsefulLifeMonths
        '
        Me.UsefulLifeMonths.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.UsefulLifeMonths.Location = New System.Drawing.Point(349, 31)
        Me.UsefulLifeMonths.Name = "UsefulLifeMonths"
        Me.UsefulLifeMonths.Properties.Appearance.Options.UseTextOptions = True
        Me.UsefulLifeMonths.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UsefulLifeMonths.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UsefulLifeMonths.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UsefulLifeMonths.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        Me.UsefulLifeMonths.Size = New System.Drawing.Size(58, 22)
        Me.UsefulLifeMonths.TabIndex = 0
        Me.UsefulLifeMonths.ToolTip = "العمر الإنتاجي بالشهور"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnAssetToInventory)
        Me.PanelControl1.Controls.Add(Me.BtnConvertToAsset)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 620)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(997, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Location = New System.Drawing.Point(842, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 0
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F9)"
        '
        'BtnAssetToInventory
        '
        Me.BtnAssetToInventory.Appearance.Options.UseTextOptions = True
        Me.BtnAssetToInventory.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnAssetToInventory.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnAssetToInventory.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnAssetToInventory.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAssetToInventory.ImageOptions.SvgImage = CType(resources.GetObject("BtnAssetToInventory.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAssetToInventory.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnAssetToInventory.Location = New System.Drawing.Point(893, 2)
        Me.BtnAssetToInventory.Name = "BtnAssetToInventory"
        Me.BtnAssetToInventory.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAssetToInventory.Size = New System.Drawing.Size(51, 41)
        Me.BtnAssetToInventory.TabIndex = 2
        Me.BtnAssetToInventory.TabStop = False
        Me.BtnAssetToInventory.ToolTip = "تنفيذ تحويل أصل إلى مخزون"
        '
        'BtnConvertToAsset
        '
        Me.BtnConvertToAsset.Appearance.Options.UseTextOptions = True
        Me.BtnConvertToAsset.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnConvertToAsset.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnConvertToAsset.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnConvertToAsset.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnConvertToAsset.ImageOptions.SvgImage = CType(resources.GetObject("BtnConvertToAsset.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnConvertToAsset.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnConvertToAsset.Location = New System.Drawing.Point(944, 2)
        Me.BtnConvertToAsset.Name = "BtnConvertToAsset"
        Me.BtnConvertToAsset.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnConvertToAsset.Size = New System.Drawing.Size(51, 41)
        Me.BtnConvertToAsset.TabIndex = 3
        Me.BtnConvertToAsset.TabStop = False
        Me.BtnConvertToAsset.ToolTip = "تنفيذ تحويل صنف إلى أصل"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnRefresh.Location = New System.Drawing.Point(1045, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 1
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'FrmFixedAssetInventoryTransfer
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(997, 665)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmFixedAssetInventoryTransfer"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الأصول الثابتة"
        Me.Text = "تحويلات الأصول والمخزون"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.AssetTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccumDepTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccumDepTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepExpenseTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepExpenseTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GainTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GainTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LossTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LossTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InventoryTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InventoryTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryStoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryStoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryQty.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetToInventoryDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TransferNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetTypeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Quantity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConvertDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConvertDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StartActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SalvageValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsefulLifeMonths.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
