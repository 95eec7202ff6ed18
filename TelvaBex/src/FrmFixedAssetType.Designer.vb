<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmFixedAssetType
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmFixedAssetType))
        GridControl1 = New DevExpress.XtraGrid.GridControl()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        FixedAssetTypeID = New DevExpress.XtraEditors.TextEdit()
        lblTypeName = New DevExpress.XtraEditors.LabelControl()
        TypeName = New DevExpress.XtraEditors.TextEdit()
        lblAssetTreeID = New DevExpress.XtraEditors.LabelControl()
        AssetTreeID = New DevExpress.XtraEditors.TextEdit()
        AssetTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        lblAccumDepTreeID = New DevExpress.XtraEditors.LabelControl()
        AccumDepTreeID = New DevExpress.XtraEditors.TextEdit()
        AccumDepTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        lblDepExpenseTreeID = New DevExpress.XtraEditors.LabelControl()
        DepExpenseTreeID = New DevExpress.XtraEditors.TextEdit()
        DepExpenseTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        lblGainTreeID = New DevExpress.XtraEditors.LabelControl()
        GainTreeID = New DevExpress.XtraEditors.TextEdit()
        GainTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        lblLossTreeID = New DevExpress.XtraEditors.LabelControl()
        LossTreeID = New DevExpress.XtraEditors.TextEdit()
        LossTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        lblInventoryTreeID = New DevExpress.XtraEditors.LabelControl()
        InventoryTreeID = New DevExpress.XtraEditors.TextEdit()
        InventoryTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        lblDefaultUsefulLifeMonths = New DevExpress.XtraEditors.LabelControl()
        lblDefaultSalvageValue = New DevExpress.XtraEditors.LabelControl()
        DefaultSalvageValue = New DevExpress.XtraEditors.SpinEdit()
        lblTypeNote = New DevExpress.XtraEditors.LabelControl()
        TypeNote = New DevExpress.XtraEditors.MemoEdit()
        DefaultUsefulLifeMonths = New DevExpress.XtraEditors.SpinEdit()
        PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        SaveStatus = New SilaSaveStatusBar()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        BtnNew = New DevExpress.XtraEditors.SimpleButton()
        BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(GridControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, ComponentModel.ISupportInitialize).BeginInit()
        SidePanelTop.SuspendLayout()
        CType(GroupControl1, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(FixedAssetTypeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TypeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(AssetTreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(AssetTreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(AccumDepTreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(AccumDepTreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DepExpenseTreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DepExpenseTreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GainTreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GainTreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(LossTreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(LossTreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(InventoryTreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(InventoryTreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DefaultSalvageValue.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TypeNote.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DefaultUsefulLifeMonths.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        SuspendLayout()
        ' 
        ' GridControl1
        ' 
        GridControl1.Dock = DockStyle.Fill
        GridControl1.EmbeddedNavigator.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Location = New Point(0, 169)
        GridControl1.MainView = GridView1
        GridControl1.Name = "GridControl1"
        GridControl1.Size = New Size(1076, 506)
        GridControl1.TabIndex = 1
        GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1})
        ' 
        ' GridView1
        ' 
        GridView1.GridControl = GridControl1
        GridView1.Name = "GridView1"
        GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        GridView1.OptionsBehavior.Editable = False
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.OptionsSelection.EnableAppearanceFocusedRow = True
        GridView1.OptionsFind.AlwaysVisible = True
        GridView1.OptionsView.ColumnAutoWidth = True
        GridView1.OptionsPrint.PrintDetails = True
        GridView1.OptionsPrint.PrintFilterInfo = True
        GridView1.OptionsPrint.PrintPreview = True
        GridView1.OptionsView.ShowAutoFilterRow = True
        ' 
        ' SidePanelTop
        ' 
        SidePanelTop.Controls.Add(GroupControl1)
        SidePanelTop.Dock = DockStyle.Top
        SidePanelTop.Location = New Point(0, 0)
        SidePanelTop.Name = "SidePanelTop"
        SidePanelTop.Size = New Size(1076, 169)
        SidePanelTop.TabIndex = 0
        ' 
        ' GroupControl1
        ' 
        GroupControl1.Controls.Add(FixedAssetTypeID)
        GroupControl1.Controls.Add(lblTypeName)
        GroupControl1.Controls.Add(TypeName)
        GroupControl1.Controls.Add(lblAssetTreeID)
        GroupControl1.Controls.Add(AssetTreeID)
        GroupControl1.Controls.Add(AssetTreeName)
        GroupControl1.Controls.Add(lblAccumDepTreeID)
        GroupControl1.Controls.Add(AccumDepTreeID)
        GroupControl1.Controls.Add(AccumDepTreeName)
        GroupControl1.Controls.Add(lblDepExpenseTreeID)
        GroupControl1.Controls.Add(DepExpenseTreeID)
        GroupControl1.Controls.Add(DepExpenseTreeName)
        GroupControl1.Controls.Add(lblGainTreeID)
        GroupControl1.Controls.Add(GainTreeID)
        GroupControl1.Controls.Add(GainTreeName)
        GroupControl1.Controls.Add(lblLossTreeID)
        GroupControl1.Controls.Add(LossTreeID)
        GroupControl1.Controls.Add(LossTreeName)
        GroupControl1.Controls.Add(lblInventoryTreeID)
        GroupControl1.Controls.Add(InventoryTreeID)
        GroupControl1.Controls.Add(InventoryTreeName)
        GroupControl1.Controls.Add(lblDefaultUsefulLifeMonths)
        GroupControl1.Controls.Add(lblDefaultSalvageValue)
        GroupControl1.Controls.Add(DefaultSalvageValue)
        GroupControl1.Controls.Add(lblTypeNote)
        GroupControl1.Controls.Add(TypeNote)
        GroupControl1.Controls.Add(DefaultUsefulLifeMonths)
        GroupControl1.Dock = DockStyle.Right
        GroupControl1.Location = New Point(2, 0)
        GroupControl1.Name = "GroupControl1"
        GroupControl1.Size = New Size(1074, 168)
        GroupControl1.TabIndex = 0
        GroupControl1.Text = "بيانات نوع الأصل"
        ' 
        ' FixedAssetTypeID
        ' 
        FixedAssetTypeID.Enabled = False
        FixedAssetTypeID.Location = New Point(950, 32)
        FixedAssetTypeID.Name = "FixedAssetTypeID"
        FixedAssetTypeID.Properties.Appearance.Options.UseTextOptions = True
        FixedAssetTypeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FixedAssetTypeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        FixedAssetTypeID.Size = New Size(40, 22)
        FixedAssetTypeID.TabIndex = 0
        FixedAssetTypeID.TabStop = False
        FixedAssetTypeID.Visible = False
        ' 
        ' lblTypeName
        ' 
        lblTypeName.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblTypeName.Appearance.Options.UseFont = True
        lblTypeName.Appearance.Options.UseTextOptions = True
        lblTypeName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblTypeName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblTypeName.Location = New Point(996, 37)
        lblTypeName.Name = "lblTypeName"
        lblTypeName.Size = New Size(51, 13)
        lblTypeName.TabIndex = 1
        lblTypeName.Text = "اسم النوع :"
        ' 
        ' TypeName
        ' 
        TypeName.Location = New Point(730, 32)
        TypeName.Name = "TypeName"
        TypeName.Properties.Appearance.Options.UseTextOptions = True
        TypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TypeName.Size = New Size(260, 22)
        TypeName.TabIndex = 0
        TypeName.Tag = "*"
        TypeName.ToolTip = "اسم نوع الأصل"
        ' 
        ' lblAssetTreeID
        ' 
        lblAssetTreeID.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblAssetTreeID.Appearance.Options.UseFont = True
        lblAssetTreeID.Appearance.Options.UseTextOptions = True
        lblAssetTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblAssetTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblAssetTreeID.Location = New Point(650, 37)
        lblAssetTreeID.Name = "lblAssetTreeID"
        lblAssetTreeID.Size = New Size(65, 13)
        lblAssetTreeID.TabIndex = 2
        lblAssetTreeID.Text = "حساب الأصل :"
        ' 
        ' AssetTreeID
        ' 
        AssetTreeID.Enabled = False
        AssetTreeID.Location = New Point(602, 32)
        AssetTreeID.Name = "AssetTreeID"
        AssetTreeID.Properties.Appearance.Options.UseTextOptions = True
        AssetTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AssetTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AssetTreeID.Size = New Size(40, 22)
        AssetTreeID.TabIndex = 0
        AssetTreeID.TabStop = False
        AssetTreeID.Visible = False
        ' 
        ' AssetTreeName
        ' 
        AssetTreeName.Location = New Point(487, 32)
        AssetTreeName.Name = "AssetTreeName"
        AssetTreeName.Properties.Appearance.Options.UseTextOptions = True
        AssetTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AssetTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AssetTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        AssetTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AssetTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AssetTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        AssetTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        AssetTreeName.RightToLeft = RightToLeft.Yes
        AssetTreeName.Size = New Size(155, 22)
        AssetTreeName.TabIndex = 0
        AssetTreeName.ToolTip = "اختيار حساب الأصل الافتراضي"
        ' 
        ' lblAccumDepTreeID
        ' 
        lblAccumDepTreeID.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblAccumDepTreeID.Appearance.Options.UseFont = True
        lblAccumDepTreeID.Appearance.Options.UseTextOptions = True
        lblAccumDepTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblAccumDepTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblAccumDepTreeID.Location = New Point(416, 37)
        lblAccumDepTreeID.Name = "lblAccumDepTreeID"
        lblAccumDepTreeID.Size = New Size(66, 13)
        lblAccumDepTreeID.TabIndex = 3
        lblAccumDepTreeID.Text = "مجمع الإهلاك :"
        ' 
        ' AccumDepTreeID
        ' 
        AccumDepTreeID.Enabled = False
        AccumDepTreeID.Location = New Point(368, 32)
        AccumDepTreeID.Name = "AccumDepTreeID"
        AccumDepTreeID.Properties.Appearance.Options.UseTextOptions = True
        AccumDepTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AccumDepTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AccumDepTreeID.Size = New Size(40, 22)
        AccumDepTreeID.TabIndex = 0
        AccumDepTreeID.TabStop = False
        AccumDepTreeID.Visible = False
        ' 
        ' AccumDepTreeName
        ' 
        AccumDepTreeName.Location = New Point(253, 32)
        AccumDepTreeName.Name = "AccumDepTreeName"
        AccumDepTreeName.Properties.Appearance.Options.UseTextOptions = True
        AccumDepTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AccumDepTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AccumDepTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        AccumDepTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AccumDepTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AccumDepTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        AccumDepTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        AccumDepTreeName.RightToLeft = RightToLeft.Yes
        AccumDepTreeName.Size = New Size(155, 22)
        AccumDepTreeName.TabIndex = 0
        AccumDepTreeName.ToolTip = "اختيار حساب مجمع الإهلاك الافتراضي"
        ' 
        ' lblDepExpenseTreeID
        ' 
        lblDepExpenseTreeID.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblDepExpenseTreeID.Appearance.Options.UseFont = True
        lblDepExpenseTreeID.Appearance.Options.UseTextOptions = True
        lblDepExpenseTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblDepExpenseTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblDepExpenseTreeID.Location = New Point(168, 37)
        lblDepExpenseTreeID.Name = "lblDepExpenseTreeID"
        lblDepExpenseTreeID.Size = New Size(79, 13)
        lblDepExpenseTreeID.TabIndex = 4
        lblDepExpenseTreeID.Text = "مصروف الإهلاك :"
        ' 
        ' DepExpenseTreeID
        ' 
        DepExpenseTreeID.Enabled = False
        DepExpenseTreeID.Location = New Point(120, 32)
        DepExpenseTreeID.Name = "DepExpenseTreeID"
        DepExpenseTreeID.Properties.Appearance.Options.UseTextOptions = True
        DepExpenseTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DepExpenseTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DepExpenseTreeID.Size = New Size(40, 22)
        DepExpenseTreeID.TabIndex = 0
        DepExpenseTreeID.TabStop = False
        DepExpenseTreeID.Visible = False
        ' 
        ' DepExpenseTreeName
        ' 
        DepExpenseTreeName.Location = New Point(5, 32)
        DepExpenseTreeName.Name = "DepExpenseTreeName"
        DepExpenseTreeName.Properties.Appearance.Options.UseTextOptions = True
        DepExpenseTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DepExpenseTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DepExpenseTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        DepExpenseTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DepExpenseTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DepExpenseTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        DepExpenseTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        DepExpenseTreeName.RightToLeft = RightToLeft.Yes
        DepExpenseTreeName.Size = New Size(155, 22)
        DepExpenseTreeName.TabIndex = 0
        DepExpenseTreeName.ToolTip = "اختيار حساب مصروف الإهلاك الافتراضي"
        ' 
        ' lblGainTreeID
        ' 
        lblGainTreeID.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblGainTreeID.Appearance.Options.UseFont = True
        lblGainTreeID.Appearance.Options.UseTextOptions = True
        lblGainTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblGainTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblGainTreeID.Location = New Point(416, 66)
        lblGainTreeID.Name = "lblGainTreeID"
        lblGainTreeID.Size = New Size(45, 13)
        lblGainTreeID.TabIndex = 5
        lblGainTreeID.Text = "ربح البيع :"
        ' 
        ' GainTreeID
        ' 
        GainTreeID.Enabled = False
        GainTreeID.Location = New Point(368, 61)
        GainTreeID.Name = "GainTreeID"
        GainTreeID.Properties.Appearance.Options.UseTextOptions = True
        GainTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GainTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GainTreeID.Size = New Size(40, 22)
        GainTreeID.TabIndex = 0
        GainTreeID.TabStop = False
        GainTreeID.Visible = False
        ' 
        ' GainTreeName
        ' 
        GainTreeName.Location = New Point(253, 61)
        GainTreeName.Name = "GainTreeName"
        GainTreeName.Properties.Appearance.Options.UseTextOptions = True
        GainTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GainTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GainTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        GainTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GainTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GainTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        GainTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        GainTreeName.RightToLeft = RightToLeft.Yes
        GainTreeName.Size = New Size(155, 22)
        GainTreeName.TabIndex = 0
        GainTreeName.ToolTip = "اختيار حساب أرباح بيع الأصل الافتراضي"
        ' 
        ' lblLossTreeID
        ' 
        lblLossTreeID.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblLossTreeID.Appearance.Options.UseFont = True
        lblLossTreeID.Appearance.Options.UseTextOptions = True
        lblLossTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblLossTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblLossTreeID.Location = New Point(168, 66)
        lblLossTreeID.Name = "lblLossTreeID"
        lblLossTreeID.Size = New Size(58, 13)
        lblLossTreeID.TabIndex = 6
        lblLossTreeID.Text = "خسارة البيع :"
        ' 
        ' LossTreeID
        ' 
        LossTreeID.Enabled = False
        LossTreeID.Location = New Point(120, 61)
        LossTreeID.Name = "LossTreeID"
        LossTreeID.Properties.Appearance.Options.UseTextOptions = True
        LossTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LossTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LossTreeID.Size = New Size(40, 22)
        LossTreeID.TabIndex = 0
        LossTreeID.TabStop = False
        LossTreeID.Visible = False
        ' 
        ' LossTreeName
        ' 
        LossTreeName.Location = New Point(5, 61)
        LossTreeName.Name = "LossTreeName"
        LossTreeName.Properties.Appearance.Options.UseTextOptions = True
        LossTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LossTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LossTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        LossTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LossTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LossTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        LossTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        LossTreeName.RightToLeft = RightToLeft.Yes
        LossTreeName.Size = New Size(155, 22)
        LossTreeName.TabIndex = 0
        LossTreeName.ToolTip = "اختيار حساب خسائر بيع الأصل الافتراضي"
        ' 
        ' lblInventoryTreeID
        ' 
        lblInventoryTreeID.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblInventoryTreeID.Appearance.Options.UseFont = True
        lblInventoryTreeID.Appearance.Options.UseTextOptions = True
        lblInventoryTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblInventoryTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblInventoryTreeID.Location = New Point(650, 66)
        lblInventoryTreeID.Name = "lblInventoryTreeID"
        lblInventoryTreeID.Size = New Size(73, 13)
        lblInventoryTreeID.TabIndex = 7
        lblInventoryTreeID.Text = "حساب المخزون :"
        ' 
        ' InventoryTreeID
        ' 
        InventoryTreeID.Enabled = False
        InventoryTreeID.Location = New Point(602, 61)
        InventoryTreeID.Name = "InventoryTreeID"
        InventoryTreeID.Properties.Appearance.Options.UseTextOptions = True
        InventoryTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        InventoryTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        InventoryTreeID.Size = New Size(40, 22)
        InventoryTreeID.TabIndex = 0
        InventoryTreeID.TabStop = False
        InventoryTreeID.Visible = False
        ' 
        ' InventoryTreeName
        ' 
        InventoryTreeName.Location = New Point(487, 61)
        InventoryTreeName.Name = "InventoryTreeName"
        InventoryTreeName.Properties.Appearance.Options.UseTextOptions = True
        InventoryTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        InventoryTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        InventoryTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        InventoryTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        InventoryTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        InventoryTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        InventoryTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        InventoryTreeName.RightToLeft = RightToLeft.Yes
        InventoryTreeName.Size = New Size(155, 22)
        InventoryTreeName.TabIndex = 0
        InventoryTreeName.ToolTip = "اختيار حساب المخزون الافتراضي"
        ' 
        ' lblDefaultUsefulLifeMonths
        ' 
        lblDefaultUsefulLifeMonths.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblDefaultUsefulLifeMonths.Appearance.Options.UseFont = True
        lblDefaultUsefulLifeMonths.Appearance.Options.UseTextOptions = True
        lblDefaultUsefulLifeMonths.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblDefaultUsefulLifeMonths.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblDefaultUsefulLifeMonths.Location = New Point(996, 66)
        lblDefaultUsefulLifeMonths.Name = "lblDefaultUsefulLifeMonths"
        lblDefaultUsefulLifeMonths.Size = New Size(70, 13)
        lblDefaultUsefulLifeMonths.TabIndex = 8
        lblDefaultUsefulLifeMonths.Text = "العمر بالشهور :"
        ' 
        ' lblDefaultSalvageValue
        ' 
        lblDefaultSalvageValue.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblDefaultSalvageValue.Appearance.Options.UseFont = True
        lblDefaultSalvageValue.Appearance.Options.UseTextOptions = True
        lblDefaultSalvageValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblDefaultSalvageValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblDefaultSalvageValue.Location = New Point(858, 66)
        lblDefaultSalvageValue.Name = "lblDefaultSalvageValue"
        lblDefaultSalvageValue.Size = New Size(64, 13)
        lblDefaultSalvageValue.TabIndex = 9
        lblDefaultSalvageValue.Text = "قيمة التخريد :"
        ' 
        ' DefaultSalvageValue
        ' 
        DefaultSalvageValue.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        DefaultSalvageValue.Location = New Point(730, 61)
        DefaultSalvageValue.Name = "DefaultSalvageValue"
        DefaultSalvageValue.Properties.Appearance.Options.UseTextOptions = True
        DefaultSalvageValue.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DefaultSalvageValue.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DefaultSalvageValue.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        DefaultSalvageValue.Properties.Mask.UseMaskAsDisplayFormat = True
        DefaultSalvageValue.Properties.MaskSettings.Set("mask", "n3")
        DefaultSalvageValue.Size = New Size(120, 22)
        DefaultSalvageValue.TabIndex = 0
        DefaultSalvageValue.ToolTip = "قيمة التخريد الافتراضية لهذا النوع"
        ' 
        ' lblTypeNote
        ' 
        lblTypeNote.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        lblTypeNote.Appearance.Options.UseFont = True
        lblTypeNote.Appearance.Options.UseTextOptions = True
        lblTypeNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblTypeNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblTypeNote.Location = New Point(998, 93)
        lblTypeNote.Name = "lblTypeNote"
        lblTypeNote.Size = New Size(47, 13)
        lblTypeNote.TabIndex = 10
        lblTypeNote.Text = "ملاحظات :"
        ' 
        ' TypeNote
        ' 
        TypeNote.Location = New Point(5, 89)
        TypeNote.Name = "TypeNote"
        TypeNote.Properties.Appearance.Options.UseTextOptions = True
        TypeNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TypeNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TypeNote.Size = New Size(985, 67)
        TypeNote.TabIndex = 0
        TypeNote.ToolTip = "ملاحظات نوع الأصل"
        ' 
        ' DefaultUsefulLifeMonths
        ' 
        DefaultUsefulLifeMonths.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        DefaultUsefulLifeMonths.Location = New Point(928, 61)
        DefaultUsefulLifeMonths.Name = "DefaultUsefulLifeMonths"
        DefaultUsefulLifeMonths.Properties.Appearance.Options.UseTextOptions = True
        DefaultUsefulLifeMonths.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DefaultUsefulLifeMonths.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DefaultUsefulLifeMonths.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        DefaultUsefulLifeMonths.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        DefaultUsefulLifeMonths.Size = New Size(62, 22)
        DefaultUsefulLifeMonths.TabIndex = 0
        DefaultUsefulLifeMonths.ToolTip = "العمر الإنتاجي الافتراضي بالشهور"
        ' 
        ' PanelControl1
        ' 
        PanelControl1.Controls.Add(BtnPrint)
        PanelControl1.Controls.Add(BtnRefresh)
        PanelControl1.Controls.Add(BtnNew)
        PanelControl1.Controls.Add(BtnDelete)
        PanelControl1.Controls.Add(BtnSave)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.Location = New Point(0, 675)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(1076, 45)
        PanelControl1.TabIndex = 2
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Appearance.Options.UseTextOptions = True
        BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(819, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.TabIndex = 0
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F9)"
        ' 
        ' BtnRefresh
        ' 
        BtnRefresh.Appearance.Options.UseTextOptions = True
        BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnRefresh.Dock = DockStyle.Right
        BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnRefresh.Location = New Point(870, 2)
        BtnRefresh.Name = "BtnRefresh"
        BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnRefresh.Size = New Size(51, 41)
        BtnRefresh.TabIndex = 1
        BtnRefresh.TabStop = False
        BtnRefresh.ToolTip = "تحديث"
        ' 
        ' BtnNew
        ' 
        BtnNew.Appearance.Options.UseTextOptions = True
        BtnNew.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BtnNew.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnNew.Dock = DockStyle.Right
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNew.Location = New Point(921, 2)
        BtnNew.Name = "BtnNew"
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.Size = New Size(51, 41)
        BtnNew.TabIndex = 2
        BtnNew.TabStop = False
        BtnNew.ToolTip = "جديد (F1)"
        ' 
        ' BtnDelete
        ' 
        BtnDelete.Appearance.Options.UseTextOptions = True
        BtnDelete.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BtnDelete.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnDelete.Dock = DockStyle.Right
        BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnDelete.Location = New Point(972, 2)
        BtnDelete.Name = "BtnDelete"
        BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnDelete.Size = New Size(51, 41)
        BtnDelete.TabIndex = 3
        BtnDelete.TabStop = False
        BtnDelete.ToolTip = "حذف (F3)"
        ' 
        ' BtnSave
        ' 
        BtnSave.Appearance.Options.UseTextOptions = True
        BtnSave.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BtnSave.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnSave.Dock = DockStyle.Right
        BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSave.Location = New Point(1023, 2)
        BtnSave.Name = "BtnSave"
        BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSave.Size = New Size(51, 41)
        BtnSave.TabIndex = 4
        BtnSave.TabStop = False
        BtnSave.ToolTip = "تخزين (F10)"
        ' 
        ' FrmFixedAssetType
        ' 
        Appearance.Options.UseFont = True
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1076, 720)
        ' 
        ' SaveStatus
        ' 
        SaveStatus.Name = "SaveStatus"
        SaveStatus.Dock = DockStyle.Bottom
        SaveStatus.Height = 28
        SaveStatus.RecordIdControlName = "FixedAssetTypeID"
        SaveStatus.RecordNumberControlName = ""
        SaveStatus.RecordTitleControlName = "TypeName"
        Controls.Add(GridControl1)
        Controls.Add(SaveStatus)
        Controls.Add(PanelControl1)
        Controls.Add(SidePanelTop)
        Font = New Font("Segoe UI", 8F)
        IconOptions.Image = My.Resources.OS_png
        Name = "FrmFixedAssetType"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Tag = "الأصول الثابتة"
        Text = "أنواع الأصول الثابتة"
        CType(GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        SidePanelTop.ResumeLayout(False)
        CType(GroupControl1, ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        GroupControl1.PerformLayout()
        CType(FixedAssetTypeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TypeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(AssetTreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(AssetTreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(AccumDepTreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(AccumDepTreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DepExpenseTreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DepExpenseTreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GainTreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GainTreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(LossTreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(LossTreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(InventoryTreeID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(InventoryTreeName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DefaultSalvageValue.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TypeNote.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DefaultUsefulLifeMonths.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents FixedAssetTypeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblTypeName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TypeName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblAssetTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AssetTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AssetTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblAccumDepTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccumDepTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AccumDepTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblDepExpenseTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DepExpenseTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DepExpenseTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblGainTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GainTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GainTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblLossTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LossTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LossTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblInventoryTreeID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InventoryTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents InventoryTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblDefaultUsefulLifeMonths As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDefaultSalvageValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DefaultSalvageValue As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblTypeNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TypeNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DefaultUsefulLifeMonths As DevExpress.XtraEditors.SpinEdit
End Class
