Partial Class FrmFixedAssetCard
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFixedAssetCard))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.lblTreeCostID = New DevExpress.XtraEditors.LabelControl()
        Me.AssetNote = New DevExpress.XtraEditors.MemoEdit()
        Me.lblAssetNote = New DevExpress.XtraEditors.LabelControl()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.lblUnitID = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.lblItemID = New DevExpress.XtraEditors.LabelControl()
        Me.lblCustodyName = New DevExpress.XtraEditors.LabelControl()
        Me.InventoryTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.lblInventoryTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.LossTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.lblLossTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.GainTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.lblGainTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.DepExpenseTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.lblDepExpenseTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.AccumDepTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.lblAccumDepTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.lblStoreID = New DevExpress.XtraEditors.LabelControl()
        Me.AssetTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.lblAssetTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CustodyName = New DevExpress.XtraEditors.TextEdit()
        Me.InventoryTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LossTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GainTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DepExpenseTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AccumDepTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AssetTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FixedAssetID = New DevExpress.XtraEditors.TextEdit()
        Me.lblAssetCode = New DevExpress.XtraEditors.LabelControl()
        Me.AssetCode = New DevExpress.XtraEditors.TextEdit()
        Me.lblAssetName = New DevExpress.XtraEditors.LabelControl()
        Me.AssetName = New DevExpress.XtraEditors.TextEdit()
        Me.lblFixedAssetTypeID = New DevExpress.XtraEditors.LabelControl()
        Me.FixedAssetTypeID = New DevExpress.XtraEditors.TextEdit()
        Me.FixedAssetTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblParentAssetID = New DevExpress.XtraEditors.LabelControl()
        Me.ParentAssetID = New DevExpress.XtraEditors.TextEdit()
        Me.ParentAssetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAssetStatus = New DevExpress.XtraEditors.LabelControl()
        Me.AssetStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblAcquisitionDate = New DevExpress.XtraEditors.LabelControl()
        Me.AcquisitionDate = New DevExpress.XtraEditors.DateEdit()
        Me.InServiceSwitch = New DevExpress.XtraEditors.ToggleSwitch()
        Me.lblInServiceDate = New DevExpress.XtraEditors.LabelControl()
        Me.InServiceDate = New DevExpress.XtraEditors.DateEdit()
        Me.lblUsefulLifeMonths = New DevExpress.XtraEditors.LabelControl()
        Me.lblSalvageValue = New DevExpress.XtraEditors.LabelControl()
        Me.SalvageValue = New DevExpress.XtraEditors.SpinEdit()
        Me.lblOriginalCost = New DevExpress.XtraEditors.LabelControl()
        Me.OriginalCost = New DevExpress.XtraEditors.SpinEdit()
        Me.UsefulLifeMonths = New DevExpress.XtraEditors.SpinEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDepHistory = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnHeld = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnActivate = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.AssetNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InventoryTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LossTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GainTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepExpenseTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccumDepTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CustodyName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InventoryTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LossTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GainTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepExpenseTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccumDepTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetTypeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParentAssetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParentAssetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssetStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AcquisitionDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AcquisitionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InServiceSwitch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InServiceDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InServiceDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SalvageValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OriginalCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsefulLifeMonths.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 283)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1115, 392)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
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
        Me.SidePanelTop.Size = New System.Drawing.Size(1115, 283)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl2)
        Me.GroupControl1.Controls.Add(Me.FixedAssetID)
        Me.GroupControl1.Controls.Add(Me.lblAssetCode)
        Me.GroupControl1.Controls.Add(Me.AssetCode)
        Me.GroupControl1.Controls.Add(Me.lblAssetName)
        Me.GroupControl1.Controls.Add(Me.AssetName)
        Me.GroupControl1.Controls.Add(Me.lblFixedAssetTypeID)
        Me.GroupControl1.Controls.Add(Me.FixedAssetTypeID)
        Me.GroupControl1.Controls.Add(Me.FixedAssetTypeName)
        Me.GroupControl1.Controls.Add(Me.lblParentAssetID)
        Me.GroupControl1.Controls.Add(Me.ParentAssetID)
        Me.GroupControl1.Controls.Add(Me.ParentAssetName)
        Me.GroupControl1.Controls.Add(Me.lblAssetStatus)
        Me.GroupControl1.Controls.Add(Me.AssetStatus)
        Me.GroupControl1.Controls.Add(Me.lblAcquisitionDate)
        Me.GroupControl1.Controls.Add(Me.AcquisitionDate)
        Me.GroupControl1.Controls.Add(Me.InServiceSwitch)
        Me.GroupControl1.Controls.Add(Me.lblInServiceDate)
        Me.GroupControl1.Controls.Add(Me.InServiceDate)
        Me.GroupControl1.Controls.Add(Me.lblUsefulLifeMonths)
        Me.GroupControl1.Controls.Add(Me.lblSalvageValue)
        Me.GroupControl1.Controls.Add(Me.SalvageValue)
        Me.GroupControl1.Controls.Add(Me.lblOriginalCost)
        Me.GroupControl1.Controls.Add(Me.OriginalCost)
        Me.GroupControl1.Controls.Add(Me.UsefulLifeMonths)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(1, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1114, 282)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الأصل"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.lblTreeCostID)
        Me.GroupControl2.Controls.Add(Me.AssetNote)
        Me.GroupControl2.Controls.Add(Me.lblAssetNote)
        Me.GroupControl2.Controls.Add(Me.UnitID)
        Me.GroupControl2.Controls.Add(Me.lblUnitID)
        Me.GroupControl2.Controls.Add(Me.ItemID)
        Me.GroupControl2.Controls.Add(Me.lblItemID)
        Me.GroupControl2.Controls.Add(Me.lblCustodyName)
        Me.GroupControl2.Controls.Add(Me.InventoryTreeID)
        Me.GroupControl2.Controls.Add(Me.lblInventoryTreeID)
        Me.GroupControl2.Controls.Add(Me.LossTreeID)
        Me.GroupControl2.Controls.Add(Me.lblLossTreeID)
        Me.GroupControl2.Controls.Add(Me.GainTreeID)
        Me.GroupControl2.Controls.Add(Me.lblGainTreeID)
        Me.GroupControl2.Controls.Add(Me.DepExpenseTreeID)
        Me.GroupControl2.Controls.Add(Me.lblDepExpenseTreeID)
        Me.GroupControl2.Controls.Add(Me.AccumDepTreeID)
        Me.GroupControl2.Controls.Add(Me.TreeCostID)
        Me.GroupControl2.Controls.Add(Me.lblAccumDepTreeID)
        Me.GroupControl2.Controls.Add(Me.lblStoreID)
        Me.GroupControl2.Controls.Add(Me.AssetTreeID)
        Me.GroupControl2.Controls.Add(Me.StoreID)
        Me.GroupControl2.Controls.Add(Me.lblAssetTreeID)
        Me.GroupControl2.Controls.Add(Me.UnitName)
        Me.GroupControl2.Controls.Add(Me.ItemName)
        Me.GroupControl2.Controls.Add(Me.CustodyName)
        Me.GroupControl2.Controls.Add(Me.InventoryTreeName)
        Me.GroupControl2.Controls.Add(Me.LossTreeName)
        Me.GroupControl2.Controls.Add(Me.GainTreeName)
        Me.GroupControl2.Controls.Add(Me.DepExpenseTreeName)
        Me.GroupControl2.Controls.Add(Me.AccumDepTreeName)
        Me.GroupControl2.Controls.Add(Me.TreeCostName)
        Me.GroupControl2.Controls.Add(Me.AssetTreeName)
        Me.GroupControl2.Controls.Add(Me.StoreName)
        Me.GroupControl2.Location = New System.Drawing.Point(1, 102)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(1114, 176)
        Me.GroupControl2.TabIndex = 23
        Me.GroupControl2.Text = "حسابات نوع الأصل"
        '
        'lblTreeCostID
        '
        Me.lblTreeCostID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblTreeCostID.Appearance.Options.UseFont = True
        Me.lblTreeCostID.Appearance.Options.UseTextOptions = True
        Me.lblTreeCostID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblTreeCostID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTreeCostID.Location = New System.Drawing.Point(201, 30)
        Me.lblTreeCostID.Name = "lblTreeCostID"
        Me.lblTreeCostID.Size = New System.Drawing.Size(63, 13)
        Me.lblTreeCostID.TabIndex = 11
        Me.lblTreeCostID.Text = "مركز التكلفة :"
        '
        'AssetNote
        '
        Me.AssetNote.Location = New System.Drawing.Point(5, 113)
        Me.AssetNote.Name = "AssetNote"
        Me.AssetNote.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetNote.Size = New System.Drawing.Size(1030, 54)
        Me.AssetNote.TabIndex = 0
        Me.AssetNote.ToolTip = "ملاحظات بطاقة الأصل"
        '
        'lblAssetNote
        '
        Me.lblAssetNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetNote.Appearance.Options.UseFont = True
        Me.lblAssetNote.Appearance.Options.UseTextOptions = True
        Me.lblAssetNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetNote.Location = New System.Drawing.Point(1039, 117)
        Me.lblAssetNote.Name = "lblAssetNote"
        Me.lblAssetNote.Size = New System.Drawing.Size(47, 13)
        Me.lblAssetNote.TabIndex = 22
        Me.lblAssetNote.Text = "ملاحظات :"
        '
        'UnitID
        '
        Me.UnitID.Enabled = False
        Me.UnitID.Location = New System.Drawing.Point(721, 84)
        Me.UnitID.Name = "UnitID"
        Me.UnitID.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitID.Properties.ReadOnly = True
        Me.UnitID.Size = New System.Drawing.Size(40, 22)
        Me.UnitID.TabIndex = 0
        Me.UnitID.TabStop = False
        Me.UnitID.Visible = False
        '
        'lblUnitID
        '
        Me.lblUnitID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblUnitID.Appearance.Options.UseFont = True
        Me.lblUnitID.Appearance.Options.UseTextOptions = True
        Me.lblUnitID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblUnitID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblUnitID.Location = New System.Drawing.Point(767, 89)
        Me.lblUnitID.Name = "lblUnitID"
        Me.lblUnitID.Size = New System.Drawing.Size(37, 13)
        Me.lblUnitID.TabIndex = 21
        Me.lblUnitID.Text = "الوحدة :"
        '
        'ItemID
        '
        Me.ItemID.Enabled = False
        Me.ItemID.Location = New System.Drawing.Point(1004, 84)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(31, 22)
        Me.ItemID.TabIndex = 0
        Me.ItemID.TabStop = False
        Me.ItemID.Visible = False
        '
        'lblItemID
        '
        Me.lblItemID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblItemID.Appearance.Options.UseFont = True
        Me.lblItemID.Appearance.Options.UseTextOptions = True
        Me.lblItemID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblItemID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblItemID.Location = New System.Drawing.Point(1039, 89)
        Me.lblItemID.Name = "lblItemID"
        Me.lblItemID.Size = New System.Drawing.Size(39, 13)
        Me.lblItemID.TabIndex = 20
        Me.lblItemID.Text = "الصنف :"
        '
        'lblCustodyName
        '
        Me.lblCustodyName.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblCustodyName.Appearance.Options.UseFont = True
        Me.lblCustodyName.Appearance.Options.UseTextOptions = True
        Me.lblCustodyName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblCustodyName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblCustodyName.Location = New System.Drawing.Point(201, 59)
        Me.lblCustodyName.Name = "lblCustodyName"
        Me.lblCustodyName.Size = New System.Drawing.Size(73, 13)
        Me.lblCustodyName.TabIndex = 19
        Me.lblCustodyName.Text = "العهدة/الموقع :"
        '
        'InventoryTreeID
        '
        Me.InventoryTreeID.Enabled = False
        Me.InventoryTreeID.Location = New System.Drawing.Point(1004, 54)
        Me.InventoryTreeID.Name = "InventoryTreeID"
        Me.InventoryTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.InventoryTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InventoryTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InventoryTreeID.Properties.ReadOnly = True
        Me.InventoryTreeID.Size = New System.Drawing.Size(31, 22)
        Me.InventoryTreeID.TabIndex = 0
        Me.InventoryTreeID.TabStop = False
        Me.InventoryTreeID.Visible = False
        '
        'lblInventoryTreeID
        '
        Me.lblInventoryTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblInventoryTreeID.Appearance.Options.UseFont = True
        Me.lblInventoryTreeID.Appearance.Options.UseTextOptions = True
        Me.lblInventoryTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblInventoryTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblInventoryTreeID.Location = New System.Drawing.Point(1039, 59)
        Me.lblInventoryTreeID.Name = "lblInventoryTreeID"
        Me.lblInventoryTreeID.Size = New System.Drawing.Size(73, 13)
        Me.lblInventoryTreeID.TabIndex = 18
        Me.lblInventoryTreeID.Text = "حساب المخزون :"
        '
        'LossTreeID
        '
        Me.LossTreeID.Enabled = False
        Me.LossTreeID.Location = New System.Drawing.Point(436, 54)
        Me.LossTreeID.Name = "LossTreeID"
        Me.LossTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.LossTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LossTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LossTreeID.Properties.ReadOnly = True
        Me.LossTreeID.Size = New System.Drawing.Size(40, 22)
        Me.LossTreeID.TabIndex = 0
        Me.LossTreeID.TabStop = False
        Me.LossTreeID.Visible = False
        '
        'lblLossTreeID
        '
        Me.lblLossTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblLossTreeID.Appearance.Options.UseFont = True
        Me.lblLossTreeID.Appearance.Options.UseTextOptions = True
        Me.lblLossTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblLossTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblLossTreeID.Location = New System.Drawing.Point(482, 59)
        Me.lblLossTreeID.Name = "lblLossTreeID"
        Me.lblLossTreeID.Size = New System.Drawing.Size(58, 13)
        Me.lblLossTreeID.TabIndex = 17
        Me.lblLossTreeID.Text = "خسارة البيع :"
        '
        'GainTreeID
        '
        Me.GainTreeID.Enabled = False
        Me.GainTreeID.Location = New System.Drawing.Point(721, 54)
        Me.GainTreeID.Name = "GainTreeID"
        Me.GainTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.GainTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GainTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GainTreeID.Properties.ReadOnly = True
        Me.GainTreeID.Size = New System.Drawing.Size(40, 22)
        Me.GainTreeID.TabIndex = 0
        Me.GainTreeID.TabStop = False
        Me.GainTreeID.Visible = False
        '
        'lblGainTreeID
        '
        Me.lblGainTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblGainTreeID.Appearance.Options.UseFont = True
        Me.lblGainTreeID.Appearance.Options.UseTextOptions = True
        Me.lblGainTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblGainTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblGainTreeID.Location = New System.Drawing.Point(767, 59)
        Me.lblGainTreeID.Name = "lblGainTreeID"
        Me.lblGainTreeID.Size = New System.Drawing.Size(45, 13)
        Me.lblGainTreeID.TabIndex = 16
        Me.lblGainTreeID.Text = "ربح البيع :"
        '
        'DepExpenseTreeID
        '
        Me.DepExpenseTreeID.Enabled = False
        Me.DepExpenseTreeID.Location = New System.Drawing.Point(436, 25)
        Me.DepExpenseTreeID.Name = "DepExpenseTreeID"
        Me.DepExpenseTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.DepExpenseTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepExpenseTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepExpenseTreeID.Properties.ReadOnly = True
        Me.DepExpenseTreeID.Size = New System.Drawing.Size(40, 22)
        Me.DepExpenseTreeID.TabIndex = 0
        Me.DepExpenseTreeID.TabStop = False
        Me.DepExpenseTreeID.Visible = False
        '
        'lblDepExpenseTreeID
        '
        Me.lblDepExpenseTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblDepExpenseTreeID.Appearance.Options.UseFont = True
        Me.lblDepExpenseTreeID.Appearance.Options.UseTextOptions = True
        Me.lblDepExpenseTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblDepExpenseTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblDepExpenseTreeID.Location = New System.Drawing.Point(482, 30)
        Me.lblDepExpenseTreeID.Name = "lblDepExpenseTreeID"
        Me.lblDepExpenseTreeID.Size = New System.Drawing.Size(79, 13)
        Me.lblDepExpenseTreeID.TabIndex = 15
        Me.lblDepExpenseTreeID.Text = "مصروف الإهلاك :"
        '
        'AccumDepTreeID
        '
        Me.AccumDepTreeID.Enabled = False
        Me.AccumDepTreeID.Location = New System.Drawing.Point(721, 25)
        Me.AccumDepTreeID.Name = "AccumDepTreeID"
        Me.AccumDepTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.AccumDepTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepTreeID.Properties.ReadOnly = True
        Me.AccumDepTreeID.Size = New System.Drawing.Size(40, 22)
        Me.AccumDepTreeID.TabIndex = 0
        Me.AccumDepTreeID.TabStop = False
        Me.AccumDepTreeID.Visible = False
        '
        'TreeCostID
        '
        Me.TreeCostID.Enabled = False
        Me.TreeCostID.Location = New System.Drawing.Point(156, 25)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(40, 22)
        Me.TreeCostID.TabIndex = 0
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.Visible = False
        '
        'lblAccumDepTreeID
        '
        Me.lblAccumDepTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAccumDepTreeID.Appearance.Options.UseFont = True
        Me.lblAccumDepTreeID.Appearance.Options.UseTextOptions = True
        Me.lblAccumDepTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAccumDepTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAccumDepTreeID.Location = New System.Drawing.Point(767, 30)
        Me.lblAccumDepTreeID.Name = "lblAccumDepTreeID"
        Me.lblAccumDepTreeID.Size = New System.Drawing.Size(66, 13)
        Me.lblAccumDepTreeID.TabIndex = 14
        Me.lblAccumDepTreeID.Text = "مجمع الإهلاك :"
        '
        'lblStoreID
        '
        Me.lblStoreID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblStoreID.Appearance.Options.UseFont = True
        Me.lblStoreID.Appearance.Options.UseTextOptions = True
        Me.lblStoreID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblStoreID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblStoreID.Location = New System.Drawing.Point(482, 89)
        Me.lblStoreID.Name = "lblStoreID"
        Me.lblStoreID.Size = New System.Drawing.Size(37, 13)
        Me.lblStoreID.TabIndex = 12
        Me.lblStoreID.Text = "المخزن :"
        '
        'AssetTreeID
        '
        Me.AssetTreeID.Enabled = False
        Me.AssetTreeID.Location = New System.Drawing.Point(1004, 25)
        Me.AssetTreeID.Name = "AssetTreeID"
        Me.AssetTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetTreeID.Properties.ReadOnly = True
        Me.AssetTreeID.Size = New System.Drawing.Size(31, 22)
        Me.AssetTreeID.TabIndex = 0
        Me.AssetTreeID.TabStop = False
        Me.AssetTreeID.Visible = False
        '
        'StoreID
        '
        Me.StoreID.Enabled = False
        Me.StoreID.Location = New System.Drawing.Point(436, 84)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(40, 22)
        Me.StoreID.TabIndex = 0
        Me.StoreID.TabStop = False
        Me.StoreID.Visible = False
        '
        'lblAssetTreeID
        '
        Me.lblAssetTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetTreeID.Appearance.Options.UseFont = True
        Me.lblAssetTreeID.Appearance.Options.UseTextOptions = True
        Me.lblAssetTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetTreeID.Location = New System.Drawing.Point(1039, 30)
        Me.lblAssetTreeID.Name = "lblAssetTreeID"
        Me.lblAssetTreeID.Size = New System.Drawing.Size(65, 13)
        Me.lblAssetTreeID.TabIndex = 13
        Me.lblAssetTreeID.Text = "حساب الأصل :"
        '
        'UnitName
        '
        Me.UnitName.Location = New System.Drawing.Point(566, 84)
        Me.UnitName.Name = "UnitName"
        Me.UnitName.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.UnitName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.UnitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.UnitName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UnitName.Size = New System.Drawing.Size(195, 22)
        Me.UnitName.TabIndex = 0
        Me.UnitName.TabStop = False
        Me.UnitName.ToolTip = "اختيار وحدة الصنف"
        '
        'ItemName
        '
        Me.ItemName.Location = New System.Drawing.Point(840, 84)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.ItemName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(195, 22)
        Me.ItemName.TabIndex = 0
        Me.ItemName.TabStop = False
        Me.ItemName.ToolTip = "اختيار الصنف المرتبط بالأصل"
        '
        'CustodyName
        '
        Me.CustodyName.Location = New System.Drawing.Point(5, 54)
        Me.CustodyName.Name = "CustodyName"
        Me.CustodyName.Properties.Appearance.Options.UseTextOptions = True
        Me.CustodyName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CustodyName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CustodyName.Size = New System.Drawing.Size(191, 22)
        Me.CustodyName.TabIndex = 0
        Me.CustodyName.ToolTip = "اسم العهدة أو المسؤول عن الأصل"
        '
        'InventoryTreeName
        '
        Me.InventoryTreeName.Location = New System.Drawing.Point(840, 54)
        Me.InventoryTreeName.Name = "InventoryTreeName"
        Me.InventoryTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.InventoryTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InventoryTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InventoryTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.InventoryTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InventoryTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InventoryTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.InventoryTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.InventoryTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.InventoryTreeName.Size = New System.Drawing.Size(195, 22)
        Me.InventoryTreeName.TabIndex = 0
        Me.InventoryTreeName.ToolTip = "اختيار حساب المخزون عند تحويل الأصل للبيع"
        '
        'LossTreeName
        '
        Me.LossTreeName.Location = New System.Drawing.Point(281, 54)
        Me.LossTreeName.Name = "LossTreeName"
        Me.LossTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.LossTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LossTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LossTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.LossTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LossTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LossTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.LossTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.LossTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LossTreeName.Size = New System.Drawing.Size(195, 22)
        Me.LossTreeName.TabIndex = 0
        Me.LossTreeName.ToolTip = "اختيار حساب خسائر بيع الأصل"
        '
        'GainTreeName
        '
        Me.GainTreeName.Location = New System.Drawing.Point(566, 54)
        Me.GainTreeName.Name = "GainTreeName"
        Me.GainTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.GainTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GainTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GainTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.GainTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GainTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GainTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.GainTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.GainTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GainTreeName.Size = New System.Drawing.Size(195, 22)
        Me.GainTreeName.TabIndex = 0
        Me.GainTreeName.ToolTip = "اختيار حساب أرباح بيع الأصل"
        '
        'DepExpenseTreeName
        '
        Me.DepExpenseTreeName.Location = New System.Drawing.Point(281, 25)
        Me.DepExpenseTreeName.Name = "DepExpenseTreeName"
        Me.DepExpenseTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.DepExpenseTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepExpenseTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepExpenseTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.DepExpenseTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DepExpenseTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DepExpenseTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.DepExpenseTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DepExpenseTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DepExpenseTreeName.Size = New System.Drawing.Size(195, 22)
        Me.DepExpenseTreeName.TabIndex = 0
        Me.DepExpenseTreeName.ToolTip = "اختيار حساب مصروف الإهلاك"
        '
        'AccumDepTreeName
        '
        Me.AccumDepTreeName.Location = New System.Drawing.Point(566, 25)
        Me.AccumDepTreeName.Name = "AccumDepTreeName"
        Me.AccumDepTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.AccumDepTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AccumDepTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.AccumDepTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.AccumDepTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccumDepTreeName.Size = New System.Drawing.Size(195, 22)
        Me.AccumDepTreeName.TabIndex = 0
        Me.AccumDepTreeName.ToolTip = "اختيار حساب مجمع الإهلاك"
        '
        'TreeCostName
        '
        Me.TreeCostName.Location = New System.Drawing.Point(5, 25)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.TreeCostName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(191, 22)
        Me.TreeCostName.TabIndex = 0
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.ToolTip = "اختيار مركز التكلفة"
        '
        'AssetTreeName
        '
        Me.AssetTreeName.Location = New System.Drawing.Point(840, 25)
        Me.AssetTreeName.Name = "AssetTreeName"
        Me.AssetTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.AssetTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.AssetTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.AssetTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AssetTreeName.Size = New System.Drawing.Size(195, 22)
        Me.AssetTreeName.TabIndex = 0
        Me.AssetTreeName.ToolTip = "السهم لاختيار حساب أصل موجود، وزر + لإنشاء حساب جديد في دليل الحسابات"
        '
        'StoreName
        '
        Me.StoreName.Location = New System.Drawing.Point(281, 84)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.StoreName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.StoreName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StoreName.Size = New System.Drawing.Size(195, 22)
        Me.StoreName.TabIndex = 0
        Me.StoreName.TabStop = False
        Me.StoreName.ToolTip = "اختيار المخزن أو موقع حيازة الأصل"
        '
        'FixedAssetID
        '
        Me.FixedAssetID.Enabled = False
        Me.FixedAssetID.Location = New System.Drawing.Point(804, 29)
        Me.FixedAssetID.Name = "FixedAssetID"
        Me.FixedAssetID.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetID.Size = New System.Drawing.Size(40, 22)
        Me.FixedAssetID.TabIndex = 0
        Me.FixedAssetID.TabStop = False
        Me.FixedAssetID.Visible = False
        '
        'lblAssetCode
        '
        Me.lblAssetCode.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetCode.Appearance.Options.UseFont = True
        Me.lblAssetCode.Appearance.Options.UseTextOptions = True
        Me.lblAssetCode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetCode.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetCode.Location = New System.Drawing.Point(1039, 34)
        Me.lblAssetCode.Name = "lblAssetCode"
        Me.lblAssetCode.Size = New System.Drawing.Size(55, 13)
        Me.lblAssetCode.TabIndex = 1
        Me.lblAssetCode.Text = "كود الأصل :"
        '
        'AssetCode
        '
        Me.AssetCode.Location = New System.Drawing.Point(926, 29)
        Me.AssetCode.Name = "AssetCode"
        Me.AssetCode.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetCode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetCode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetCode.Size = New System.Drawing.Size(110, 22)
        Me.AssetCode.TabIndex = 0
        Me.AssetCode.ToolTip = "كود الأصل الداخلي أو التشغيلي"
        '
        'lblAssetName
        '
        Me.lblAssetName.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetName.Appearance.Options.UseFont = True
        Me.lblAssetName.Appearance.Options.UseTextOptions = True
        Me.lblAssetName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetName.Location = New System.Drawing.Point(852, 34)
        Me.lblAssetName.Name = "lblAssetName"
        Me.lblAssetName.Size = New System.Drawing.Size(55, 13)
        Me.lblAssetName.TabIndex = 2
        Me.lblAssetName.Text = "اسم الأصل :"
        '
        'AssetName
        '
        Me.AssetName.Location = New System.Drawing.Point(592, 29)
        Me.AssetName.Name = "AssetName"
        Me.AssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetName.Size = New System.Drawing.Size(252, 22)
        Me.AssetName.TabIndex = 0
        Me.AssetName.Tag = "*"
        Me.AssetName.ToolTip = "اسم الأصل الظاهر في البطاقة والتقارير"
        '
        'lblFixedAssetTypeID
        '
        Me.lblFixedAssetTypeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblFixedAssetTypeID.Appearance.Options.UseFont = True
        Me.lblFixedAssetTypeID.Appearance.Options.UseTextOptions = True
        Me.lblFixedAssetTypeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblFixedAssetTypeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFixedAssetTypeID.Location = New System.Drawing.Point(522, 34)
        Me.lblFixedAssetTypeID.Name = "lblFixedAssetTypeID"
        Me.lblFixedAssetTypeID.Size = New System.Drawing.Size(54, 13)
        Me.lblFixedAssetTypeID.TabIndex = 3
        Me.lblFixedAssetTypeID.Text = "نوع الأصل :"
        '
        'FixedAssetTypeID
        '
        Me.FixedAssetTypeID.Enabled = False
        Me.FixedAssetTypeID.Location = New System.Drawing.Point(500, 29)
        Me.FixedAssetTypeID.Name = "FixedAssetTypeID"
        Me.FixedAssetTypeID.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetTypeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetTypeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetTypeID.Properties.ReadOnly = True
        Me.FixedAssetTypeID.Size = New System.Drawing.Size(14, 22)
        Me.FixedAssetTypeID.TabIndex = 0
        Me.FixedAssetTypeID.TabStop = False
        Me.FixedAssetTypeID.Visible = False
        '
        'FixedAssetTypeName
        '
        Me.FixedAssetTypeName.Location = New System.Drawing.Point(404, 29)
        Me.FixedAssetTypeName.Name = "FixedAssetTypeName"
        Me.FixedAssetTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetTypeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.FixedAssetTypeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetTypeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FixedAssetTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.FixedAssetTypeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FixedAssetTypeName.Size = New System.Drawing.Size(112, 22)
        Me.FixedAssetTypeName.TabIndex = 0
        Me.FixedAssetTypeName.TabStop = False
        Me.FixedAssetTypeName.ToolTip = "اختيار نوع الأصل"
        '
        'lblParentAssetID
        '
        Me.lblParentAssetID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblParentAssetID.Appearance.Options.UseFont = True
        Me.lblParentAssetID.Appearance.Options.UseTextOptions = True
        Me.lblParentAssetID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblParentAssetID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblParentAssetID.Location = New System.Drawing.Point(329, 34)
        Me.lblParentAssetID.Name = "lblParentAssetID"
        Me.lblParentAssetID.Size = New System.Drawing.Size(57, 13)
        Me.lblParentAssetID.TabIndex = 4
        Me.lblParentAssetID.Text = "الأصل الأب :"
        '
        'ParentAssetID
        '
        Me.ParentAssetID.Enabled = False
        Me.ParentAssetID.Location = New System.Drawing.Point(292, 29)
        Me.ParentAssetID.Name = "ParentAssetID"
        Me.ParentAssetID.Properties.Appearance.Options.UseTextOptions = True
        Me.ParentAssetID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParentAssetID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParentAssetID.Properties.ReadOnly = True
        Me.ParentAssetID.Size = New System.Drawing.Size(31, 22)
        Me.ParentAssetID.TabIndex = 0
        Me.ParentAssetID.TabStop = False
        Me.ParentAssetID.Visible = False
        '
        'ParentAssetName
        '
        Me.ParentAssetName.Location = New System.Drawing.Point(178, 29)
        Me.ParentAssetName.Name = "ParentAssetName"
        Me.ParentAssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.ParentAssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParentAssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParentAssetName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.ParentAssetName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParentAssetName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParentAssetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ParentAssetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ParentAssetName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ParentAssetName.Size = New System.Drawing.Size(145, 22)
        Me.ParentAssetName.TabIndex = 0
        Me.ParentAssetName.TabStop = False
        Me.ParentAssetName.ToolTip = "اختيار الأصل الأب إن وجد"
        '
        'lblAssetStatus
        '
        Me.lblAssetStatus.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAssetStatus.Appearance.Options.UseFont = True
        Me.lblAssetStatus.Appearance.Options.UseTextOptions = True
        Me.lblAssetStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAssetStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAssetStatus.Location = New System.Drawing.Point(1039, 68)
        Me.lblAssetStatus.Name = "lblAssetStatus"
        Me.lblAssetStatus.Size = New System.Drawing.Size(32, 13)
        Me.lblAssetStatus.TabIndex = 5
        Me.lblAssetStatus.Text = "الحالة :"
        '
        'AssetStatus
        '
        Me.AssetStatus.Location = New System.Drawing.Point(926, 63)
        Me.AssetStatus.Name = "AssetStatus"
        Me.AssetStatus.Properties.Appearance.Options.UseTextOptions = True
        Me.AssetStatus.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AssetStatus.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AssetStatus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AssetStatus.Size = New System.Drawing.Size(110, 22)
        Me.AssetStatus.TabIndex = 0
        Me.AssetStatus.ToolTip = "اختيار حالة الأصل"
        '
        'lblAcquisitionDate
        '
        Me.lblAcquisitionDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblAcquisitionDate.Appearance.Options.UseFont = True
        Me.lblAcquisitionDate.Appearance.Options.UseTextOptions = True
        Me.lblAcquisitionDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAcquisitionDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAcquisitionDate.Location = New System.Drawing.Point(142, 68)
        Me.lblAcquisitionDate.Name = "lblAcquisitionDate"
        Me.lblAcquisitionDate.Size = New System.Drawing.Size(64, 13)
        Me.lblAcquisitionDate.TabIndex = 6
        Me.lblAcquisitionDate.Text = "تاريخ الاقتناء :"
        '
        'AcquisitionDate
        '
        Me.AcquisitionDate.EditValue = New Date(2026, 6, 21, 0, 0, 0, 0)
        Me.AcquisitionDate.Location = New System.Drawing.Point(6, 63)
        Me.AcquisitionDate.Name = "AcquisitionDate"
        Me.AcquisitionDate.Properties.Appearance.Options.UseTextOptions = True
        Me.AcquisitionDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AcquisitionDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AcquisitionDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AcquisitionDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AcquisitionDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.AcquisitionDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.AcquisitionDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.AcquisitionDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.AcquisitionDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.AcquisitionDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.AcquisitionDate.Size = New System.Drawing.Size(130, 22)
        Me.AcquisitionDate.TabIndex = 0
        Me.AcquisitionDate.ToolTip = "تاريخ اقتناء الأصل"
        '
        'InServiceSwitch
        '
        Me.InServiceSwitch.EditValue = True
        Me.InServiceSwitch.Location = New System.Drawing.Point(9, 28)
        Me.InServiceSwitch.Name = "InServiceSwitch"
        Me.InServiceSwitch.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.InServiceSwitch.Properties.Appearance.Options.UseFont = True
        Me.InServiceSwitch.Properties.Appearance.Options.UseTextOptions = True
        Me.InServiceSwitch.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InServiceSwitch.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InServiceSwitch.Properties.AutoWidth = True
        Me.InServiceSwitch.Properties.OffText = "هل الأصل في الخدمة"
        Me.InServiceSwitch.Properties.OnText = "هل الأصل في الخدمة"
        Me.InServiceSwitch.Size = New System.Drawing.Size(154, 24)
        Me.InServiceSwitch.TabIndex = 0
        Me.InServiceSwitch.ToolTip = "تحديد هل الأصل بدأ التشغيل"
        '
        'lblInServiceDate
        '
        Me.lblInServiceDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblInServiceDate.Appearance.Options.UseFont = True
        Me.lblInServiceDate.Appearance.Options.UseTextOptions = True
        Me.lblInServiceDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblInServiceDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblInServiceDate.Location = New System.Drawing.Point(329, 68)
        Me.lblInServiceDate.Name = "lblInServiceDate"
        Me.lblInServiceDate.Size = New System.Drawing.Size(69, 13)
        Me.lblInServiceDate.TabIndex = 7
        Me.lblInServiceDate.Text = "تاريخ التشغيل :"
        '
        'InServiceDate
        '
        Me.InServiceDate.EditValue = New Date(2026, 6, 21, 0, 0, 0, 0)
        Me.InServiceDate.Location = New System.Drawing.Point(212, 63)
        Me.InServiceDate.Name = "InServiceDate"
        Me.InServiceDate.Properties.Appearance.Options.UseTextOptions = True
        Me.InServiceDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InServiceDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InServiceDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InServiceDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InServiceDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.InServiceDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.InServiceDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.InServiceDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.InServiceDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.InServiceDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.InServiceDate.Size = New System.Drawing.Size(111, 22)
        Me.InServiceDate.TabIndex = 0
        Me.InServiceDate.ToolTip = "تاريخ تشغيل الأصل"
        '
        'lblUsefulLifeMonths
        '
        Me.lblUsefulLifeMonths.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblUsefulLifeMonths.Appearance.Options.UseFont = True
        Me.lblUsefulLifeMonths.Appearance.Options.UseTextOptions = True
        Me.lblUsefulLifeMonths.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblUsefulLifeMonths.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblUsefulLifeMonths.Location = New System.Drawing.Point(852, 68)
        Me.lblUsefulLifeMonths.Name = "lblUsefulLifeMonths"
        Me.lblUsefulLifeMonths.Size = New System.Drawing.Size(70, 13)
        Me.lblUsefulLifeMonths.TabIndex = 8
        Me.lblUsefulLifeMonths.Text = "العمر بالشهور :"
        '
        'lblSalvageValue
        '
        Me.lblSalvageValue.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblSalvageValue.Appearance.Options.UseFont = True
        Me.lblSalvageValue.Appearance.Options.UseTextOptions = True
        Me.lblSalvageValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblSalvageValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblSalvageValue.Location = New System.Drawing.Point(522, 68)
        Me.lblSalvageValue.Name = "lblSalvageValue"
        Me.lblSalvageValue.Size = New System.Drawing.Size(64, 13)
        Me.lblSalvageValue.TabIndex = 9
        Me.lblSalvageValue.Text = "قيمة التخريد :"
        '
        'SalvageValue
        '
        Me.SalvageValue.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SalvageValue.Location = New System.Drawing.Point(404, 63)
        Me.SalvageValue.Name = "SalvageValue"
        Me.SalvageValue.Properties.Appearance.Options.UseTextOptions = True
        Me.SalvageValue.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SalvageValue.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SalvageValue.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SalvageValue.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SalvageValue.Properties.MaskSettings.Set("mask", "n3")
        Me.SalvageValue.Size = New System.Drawing.Size(112, 22)
        Me.SalvageValue.TabIndex = 0
        Me.SalvageValue.ToolTip = "قيمة التخريد المتوقعة"
        '
        'lblOriginalCost
        '
        Me.lblOriginalCost.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblOriginalCost.Appearance.Options.UseFont = True
        Me.lblOriginalCost.Appearance.Options.UseTextOptions = True
        Me.lblOriginalCost.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblOriginalCost.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblOriginalCost.Location = New System.Drawing.Point(710, 68)
        Me.lblOriginalCost.Name = "lblOriginalCost"
        Me.lblOriginalCost.Size = New System.Drawing.Size(77, 13)
        Me.lblOriginalCost.TabIndex = 10
        Me.lblOriginalCost.Text = "التكلفة الأصلية :"
        '
        'OriginalCost
        '
        Me.OriginalCost.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.OriginalCost.Location = New System.Drawing.Point(592, 63)
        Me.OriginalCost.Name = "OriginalCost"
        Me.OriginalCost.Properties.Appearance.Options.UseTextOptions = True
        Me.OriginalCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OriginalCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OriginalCost.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.OriginalCost.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.OriginalCost.Properties.MaskSettings.Set("mask", "n3")
        Me.OriginalCost.Size = New System.Drawing.Size(112, 22)
        Me.OriginalCost.TabIndex = 0
        Me.OriginalCost.ToolTip = "تكلفة اقتناء الأصل"
        '
        'UsefulLifeMonths
        '
        Me.UsefulLifeMonths.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.UsefulLifeMonths.Location = New System.Drawing.Point(796, 63)
        Me.UsefulLifeMonths.Name = "UsefulLifeMonths"
        Me.UsefulLifeMonths.Properties.Appearance.Options.UseTextOptions = True
        Me.UsefulLifeMonths.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UsefulLifeMonths.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UsefulLifeMonths.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UsefulLifeMonths.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.UsefulLifeMonths.Size = New System.Drawing.Size(48, 22)
        Me.UsefulLifeMonths.TabIndex = 0
        Me.UsefulLifeMonths.ToolTip = "العمر الإنتاجي بالشهور"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnDepHistory)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 675)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1115, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(858, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 0
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F9)"
        '
        'BtnDepHistory
        '
        Me.BtnDepHistory.Appearance.Options.UseTextOptions = True
        Me.BtnDepHistory.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnDepHistory.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnDepHistory.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDepHistory.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnDepHistory.ImageOptions.SvgImage = CType(resources.GetObject("BtnDepHistory.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDepHistory.Location = New System.Drawing.Point(909, 2)
        Me.BtnDepHistory.Name = "BtnDepHistory"
        Me.BtnDepHistory.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDepHistory.Size = New System.Drawing.Size(51, 41)
        Me.BtnDepHistory.TabIndex = 2
        Me.BtnDepHistory.TabStop = False
        Me.BtnDepHistory.ToolTip = "حركات الإهلاك"
        '
        'BtnDelete
        '
        Me.BtnDelete.Appearance.Options.UseTextOptions = True
        Me.BtnDelete.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnDelete.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(960, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 3
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف الأصل"
        '
        'BtnNew
        '
        Me.BtnNew.Appearance.Options.UseTextOptions = True
        Me.BtnNew.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnNew.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(1011, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 4
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSave
        '
        Me.BtnSave.Appearance.Options.UseTextOptions = True
        Me.BtnSave.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnSave.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(1062, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 5
        Me.BtnSave.TabStop = False
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(807, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 1
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'BtnHeld
        '
        Me.BtnHeld.Appearance.Options.UseTextOptions = True
        Me.BtnHeld.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnHeld.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnHeld.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnHeld.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnHeld.ImageOptions.SvgImage = CType(resources.GetObject("BtnHeld.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnHeld.Location = New System.Drawing.Point(909, 2)
        Me.BtnHeld.Name = "BtnHeld"
        Me.BtnHeld.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnHeld.Size = New System.Drawing.Size(51, 41)
        Me.BtnHeld.TabIndex = 2
        Me.BtnHeld.TabStop = False
        Me.BtnHeld.ToolTip = "تصنيف محتفظ به للبيع"
        '
        'BtnActivate
        '
        Me.BtnActivate.Appearance.Options.UseTextOptions = True
        Me.BtnActivate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnActivate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnActivate.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnActivate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnActivate.ImageOptions.SvgImage = CType(resources.GetObject("BtnActivate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnActivate.Location = New System.Drawing.Point(960, 2)
        Me.BtnActivate.Name = "BtnActivate"
        Me.BtnActivate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnActivate.Size = New System.Drawing.Size(51, 41)
        Me.BtnActivate.TabIndex = 3
        Me.BtnActivate.TabStop = False
        Me.BtnActivate.ToolTip = "تشغيل الأصل"
        '
        'FrmFixedAssetCard
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1115, 720)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "FixedAssetID"
        Me.SaveStatus.RecordNumberControlName = "AssetCode"
        Me.SaveStatus.RecordTitleControlName = "AssetName"
        Me.SaveStatus.TrackedInputControlNames = "AssetCode;AssetName;FixedAssetTypeName;ParentAssetName;AssetStatus;AcquisitionD" &
            "ate;InServiceSwitch;InServiceDate;UsefulLifeMonths;SalvageValue;OriginalCost;As" &
            "setTreeName;AccumDepTreeName;DepExpenseTreeName;GainTreeName;LossTreeName;Inven" &
            "toryTreeName;TreeCostName;StoreName;CustodyName;ItemName;UnitName;AssetNote"
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmFixedAssetCard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الأصول الثابتة"
        Me.Text = "بطاقة الأصول الثابتة"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.AssetNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InventoryTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LossTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GainTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepExpenseTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccumDepTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CustodyName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InventoryTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LossTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GainTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepExpenseTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccumDepTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetTypeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParentAssetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParentAssetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssetStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AcquisitionDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AcquisitionDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InServiceSwitch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InServiceDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InServiceDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SalvageValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OriginalCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsefulLifeMonths.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
