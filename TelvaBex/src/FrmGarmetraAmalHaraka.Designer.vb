Partial Class FrmGarmetraAmalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGarmetraAmalHaraka))
        BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        GarmetraAmalType = New DevExpress.XtraEditors.ComboBoxEdit()
        EntajLine = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        GarmetraAmalTasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        TreeID = New DevExpress.XtraEditors.TextEdit()
        TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        GarmetraAmalState = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        TreeCostID = New DevExpress.XtraEditors.TextEdit()
        TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        ToDate = New DevExpress.XtraEditors.DateEdit()
        LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        FromDate = New DevExpress.XtraEditors.DateEdit()
        LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        GridControl1 = New DevExpress.XtraGrid.GridControl()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        colGarmetraAmalID = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalState = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalStateName = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        colAmarAmalWasf = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        colTreeCostID = New DevExpress.XtraGrid.Columns.GridColumn()
        colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalTime = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalCost = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalDateStart = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalDateFinish = New DevExpress.XtraGrid.Columns.GridColumn()
        colGarmetraAmalDateClose = New DevExpress.XtraGrid.Columns.GridColumn()
        colAmarAmalNote = New DevExpress.XtraGrid.Columns.GridColumn()
        colEntajLine = New DevExpress.XtraGrid.Columns.GridColumn()
        colEntajItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        colFatoraAlsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        colMawadMobashra = New DevExpress.XtraGrid.Columns.GridColumn()
        colAmalMobasher = New DevExpress.XtraGrid.Columns.GridColumn()
        colCostEdafy = New DevExpress.XtraGrid.Columns.GridColumn()
        colAlRebah = New DevExpress.XtraGrid.Columns.GridColumn()
        SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnNew = New DevExpress.XtraEditors.SimpleButton()
        BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        CType(BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(GarmetraAmalType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(EntajLine.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GarmetraAmalTasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        SidePanelTop.SuspendLayout()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        SuspendLayout()
        ' 
        ' BtnImageEdit
        ' 
        BtnImageEdit.AutoHeight = False
        BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        BtnImageEdit.Name = "BtnImageEdit"
        ' 
        ' GroupControl1
        ' 
        GroupControl1.Controls.Add(GarmetraAmalType)
        GroupControl1.Controls.Add(EntajLine)
        GroupControl1.Controls.Add(LabelControl15)
        GroupControl1.Controls.Add(GarmetraAmalTasnef)
        GroupControl1.Controls.Add(LabelControl2)
        GroupControl1.Controls.Add(LabelControl5)
        GroupControl1.Controls.Add(TreeID)
        GroupControl1.Controls.Add(TreeName)
        GroupControl1.Controls.Add(LabelControl3)
        GroupControl1.Controls.Add(GarmetraAmalState)
        GroupControl1.Controls.Add(LabelControl8)
        GroupControl1.Controls.Add(TreeCostID)
        GroupControl1.Controls.Add(TreeCostName)
        GroupControl1.Controls.Add(LabelControl27)
        GroupControl1.Controls.Add(ToDate)
        GroupControl1.Controls.Add(LabelControl1)
        GroupControl1.Controls.Add(FromDate)
        GroupControl1.Controls.Add(LabelControl7)
        GroupControl1.Dock = DockStyle.Right
        GroupControl1.Location = New Point(0, 0)
        GroupControl1.Name = "GroupControl1"
        GroupControl1.Size = New Size(1034, 103)
        GroupControl1.TabIndex = 0
        GroupControl1.Text = "البحث عن أمر عمل"
        ' 
        ' GarmetraAmalType
        ' 
        GarmetraAmalType.EnterMoveNextControl = True
        GarmetraAmalType.Location = New Point(573, 30)
        GarmetraAmalType.Margin = New Padding(5, 4, 5, 4)
        GarmetraAmalType.Name = "GarmetraAmalType"
        GarmetraAmalType.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GarmetraAmalType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        GarmetraAmalType.Properties.Items.AddRange(New Object() {"أمر عمل صناعي", "أمر عمل خدمي"})
        GarmetraAmalType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        GarmetraAmalType.Size = New Size(123, 22)
        GarmetraAmalType.TabIndex = 151
        GarmetraAmalType.Tag = "index"
        ' 
        ' EntajLine
        ' 
        EntajLine.EnterMoveNextControl = True
        EntajLine.Location = New Point(323, 30)
        EntajLine.Margin = New Padding(5, 4, 5, 4)
        EntajLine.Name = "EntajLine"
        EntajLine.Properties.Appearance.Options.UseTextOptions = True
        EntajLine.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EntajLine.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EntajLine.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        EntajLine.Size = New Size(190, 22)
        EntajLine.TabIndex = 148
        EntajLine.Tag = "*"
        ' 
        ' LabelControl15
        ' 
        LabelControl15.Location = New Point(523, 35)
        LabelControl15.Margin = New Padding(5, 4, 5, 4)
        LabelControl15.Name = "LabelControl15"
        LabelControl15.Size = New Size(40, 13)
        LabelControl15.TabIndex = 149
        LabelControl15.Text = "القسم :"
        ' 
        ' GarmetraAmalTasnef
        ' 
        GarmetraAmalTasnef.EnterMoveNextControl = True
        GarmetraAmalTasnef.Location = New Point(12, 30)
        GarmetraAmalTasnef.Margin = New Padding(5, 4, 5, 4)
        GarmetraAmalTasnef.Name = "GarmetraAmalTasnef"
        GarmetraAmalTasnef.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalTasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalTasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GarmetraAmalTasnef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        GarmetraAmalTasnef.Size = New Size(254, 22)
        GarmetraAmalTasnef.TabIndex = 146
        GarmetraAmalTasnef.Tag = "*"
        ' 
        ' LabelControl2
        ' 
        LabelControl2.Location = New Point(271, 35)
        LabelControl2.Margin = New Padding(5, 4, 5, 4)
        LabelControl2.Name = "LabelControl2"
        LabelControl2.Size = New Size(47, 13)
        LabelControl2.TabIndex = 147
        LabelControl2.Text = "التصنيف :"
        ' 
        ' LabelControl5
        ' 
        LabelControl5.Location = New Point(701, 74)
        LabelControl5.Margin = New Padding(3, 2, 3, 2)
        LabelControl5.Name = "LabelControl5"
        LabelControl5.Size = New Size(62, 13)
        LabelControl5.TabIndex = 15
        LabelControl5.Text = "اسم الحساب :"
        ' 
        ' TreeID
        ' 
        TreeID.EnterMoveNextControl = True
        TreeID.Location = New Point(684, 69)
        TreeID.Margin = New Padding(9, 8, 9, 8)
        TreeID.Name = "TreeID"
        TreeID.Properties.ReadOnly = True
        TreeID.Size = New Size(12, 22)
        TreeID.TabIndex = 16
        TreeID.TabStop = False
        TreeID.ToolTip = "رقم العملية"
        TreeID.Visible = False
        ' 
        ' TreeName
        ' 
        TreeName.EnterMoveNextControl = True
        TreeName.Location = New Point(323, 69)
        TreeName.Margin = New Padding(3, 2, 3, 2)
        TreeName.Name = "TreeName"
        TreeName.Properties.Appearance.Options.UseTextOptions = True
        TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeName.RightToLeft = RightToLeft.Yes
        TreeName.Size = New Size(373, 22)
        TreeName.TabIndex = 0
        TreeName.Tag = ""
        ' 
        ' LabelControl3
        ' 
        LabelControl3.Location = New Point(701, 35)
        LabelControl3.Margin = New Padding(5, 4, 5, 4)
        LabelControl3.Name = "LabelControl3"
        LabelControl3.Size = New Size(69, 13)
        LabelControl3.TabIndex = 2
        LabelControl3.Text = "نوع أمر العمل :"
        ' 
        ' GarmetraAmalState
        ' 
        GarmetraAmalState.EditValue = "كل أوامر العمل"
        GarmetraAmalState.EnterMoveNextControl = True
        GarmetraAmalState.Location = New Point(779, 30)
        GarmetraAmalState.Margin = New Padding(3, 2, 3, 2)
        GarmetraAmalState.Name = "GarmetraAmalState"
        GarmetraAmalState.Properties.Appearance.Options.UseFont = True
        GarmetraAmalState.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalState.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalState.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        GarmetraAmalState.Properties.Items.AddRange(New Object() {"كل أوامر العمل", "أمر عمل معلق", "أمر عمل تحت الإنجاز", "أمر عمل منجز", "أمر عمل موقوف"})
        GarmetraAmalState.Properties.MaxLength = 14
        GarmetraAmalState.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        GarmetraAmalState.Size = New Size(145, 22)
        GarmetraAmalState.TabIndex = 11
        GarmetraAmalState.Tag = "index"
        ' 
        ' LabelControl8
        ' 
        LabelControl8.Appearance.Options.UseFont = True
        LabelControl8.Location = New Point(929, 35)
        LabelControl8.Margin = New Padding(3, 2, 3, 2)
        LabelControl8.Name = "LabelControl8"
        LabelControl8.Size = New Size(71, 13)
        LabelControl8.TabIndex = 10
        LabelControl8.Text = "حالة أمر العمل :"
        ' 
        ' TreeCostID
        ' 
        TreeCostID.EnterMoveNextControl = True
        TreeCostID.Location = New Point(912, 69)
        TreeCostID.Margin = New Padding(9, 8, 9, 8)
        TreeCostID.Name = "TreeCostID"
        TreeCostID.Properties.ReadOnly = True
        TreeCostID.Size = New Size(12, 22)
        TreeCostID.TabIndex = 13
        TreeCostID.TabStop = False
        TreeCostID.ToolTip = "رقم العملية"
        TreeCostID.Visible = False
        ' 
        ' TreeCostName
        ' 
        TreeCostName.EnterMoveNextControl = True
        TreeCostName.Location = New Point(779, 69)
        TreeCostName.Margin = New Padding(3, 2, 3, 2)
        TreeCostName.Name = "TreeCostName"
        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeCostName.RightToLeft = RightToLeft.Yes
        TreeCostName.Size = New Size(145, 22)
        TreeCostName.TabIndex = 14
        TreeCostName.TabStop = False
        TreeCostName.Tag = "*"
        ' 
        ' LabelControl27
        ' 
        LabelControl27.Location = New Point(929, 74)
        LabelControl27.Margin = New Padding(3, 2, 3, 2)
        LabelControl27.Name = "LabelControl27"
        LabelControl27.Size = New Size(63, 13)
        LabelControl27.TabIndex = 12
        LabelControl27.Text = "مركز التكلفة :"
        ' 
        ' ToDate
        ' 
        ToDate.EditValue = Nothing
        ToDate.EnterMoveNextControl = True
        ToDate.Location = New Point(12, 69)
        ToDate.Name = "ToDate"
        ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ToDate.Size = New Size(97, 22)
        ToDate.TabIndex = 8
        ToDate.TabStop = False
        ' 
        ' LabelControl1
        ' 
        LabelControl1.Location = New Point(115, 74)
        LabelControl1.Margin = New Padding(3, 2, 3, 2)
        LabelControl1.Name = "LabelControl1"
        LabelControl1.Size = New Size(48, 13)
        LabelControl1.TabIndex = 6
        LabelControl1.Text = "إلى تاريخ :"
        ' 
        ' FromDate
        ' 
        FromDate.EditValue = Nothing
        FromDate.EnterMoveNextControl = True
        FromDate.Location = New Point(169, 69)
        FromDate.Name = "FromDate"
        FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        FromDate.Size = New Size(97, 22)
        FromDate.TabIndex = 5
        FromDate.TabStop = False
        ' 
        ' LabelControl7
        ' 
        LabelControl7.Location = New Point(271, 74)
        LabelControl7.Margin = New Padding(3, 2, 3, 2)
        LabelControl7.Name = "LabelControl7"
        LabelControl7.Size = New Size(45, 13)
        LabelControl7.TabIndex = 4
        LabelControl7.Text = "من تاريخ :"
        ' 
        ' GridControl1
        ' 
        GridControl1.Dock = DockStyle.Fill
        GridControl1.Location = New Point(0, 104)
        GridControl1.MainView = GridView1
        GridControl1.Name = "GridControl1"
        GridControl1.Size = New Size(1034, 496)
        GridControl1.TabIndex = 1
        GridControl1.TabStop = False
        GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1})
        ' 
        ' GridView1
        ' 
        GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Empty.Options.UseTextOptions = True
        GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.OddRow.Options.UseTextOptions = True
        GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Preview.Options.UseTextOptions = True
        GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Row.Options.UseTextOptions = True
        GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.VertLine.Options.UseTextOptions = True
        GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colGarmetraAmalID, colDocumentNo, colGarmetraAmalName, colDocumentType, colGarmetraAmalState, colGarmetraAmalStateName, colGarmetraAmalTypeName, colDocumentDate, colAmarAmalWasf, colGarmetraAmalNo, colTreeID, colTreeName, colTreeCostID, colTreeCostName, colGarmetraAmalTime, colGarmetraAmalCost, colGarmetraAmalDateStart, colGarmetraAmalDateFinish, colGarmetraAmalDateClose, colAmarAmalNote, colEntajLine, colEntajItemName, colKmia, colFatoraAlsafy, colMawadMobashra, colAmalMobasher, colCostEdafy, colAlRebah})
        GridView1.CustomizationFormBounds = New Rectangle(67, 239, 264, 334)
        GridView1.GridControl = GridControl1
        GridView1.Name = "GridView1"
        GridView1.OptionsPrint.PrintDetails = True
        GridView1.OptionsPrint.PrintFilterInfo = True
        GridView1.OptionsPrint.PrintPreview = True
        GridView1.OptionsView.ShowAutoFilterRow = True
        GridView1.OptionsView.ShowFooter = True
        ' 
        ' colGarmetraAmalID
        ' 
        colGarmetraAmalID.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalID.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalID.Caption = "الرقم الآلي"
        colGarmetraAmalID.FieldName = "GarmetraAmalID"
        colGarmetraAmalID.Name = "colGarmetraAmalID"
        colGarmetraAmalID.MinWidth = 70
        colGarmetraAmalID.OptionsColumn.AllowFocus = False
        colGarmetraAmalID.OptionsColumn.ReadOnly = True
        ' 
        ' colDocumentNo
        ' 
        colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentNo.Caption = "رقم أمر العمل"
        colDocumentNo.FieldName = "DocumentNo"
        colDocumentNo.Name = "colDocumentNo"
        colDocumentNo.Visible = True
        colDocumentNo.VisibleIndex = 1
        colDocumentNo.MinWidth = 90
        colDocumentNo.OptionsColumn.AllowFocus = False
        colDocumentNo.OptionsColumn.AllowShowHide = False
        colDocumentNo.OptionsColumn.ReadOnly = True
        colDocumentNo.Width = 76
        ' 
        ' colGarmetraAmalName
        ' 
        colGarmetraAmalName.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalName.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalName.Caption = "اسم أمر العمل"
        colGarmetraAmalName.FieldName = "GarmetraAmalName"
        colGarmetraAmalName.Name = "colGarmetraAmalName"
        colGarmetraAmalName.Visible = True
        colGarmetraAmalName.VisibleIndex = 2
        colGarmetraAmalName.MinWidth = 90
        colGarmetraAmalName.OptionsColumn.AllowFocus = False
        colGarmetraAmalName.OptionsColumn.ReadOnly = True
        colGarmetraAmalName.Width = 122
        ' 
        ' colDocumentType
        ' 
        colDocumentType.AppearanceCell.Options.UseTextOptions = True
        colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentType.Caption = "DocumentType"
        colDocumentType.FieldName = "DocumentType"
        colDocumentType.Name = "colDocumentType"
        colDocumentType.OptionsColumn.AllowFocus = False
        colDocumentType.OptionsColumn.ReadOnly = True
        colDocumentType.OptionsColumn.ShowInCustomizationForm = False
        ' 
        ' colGarmetraAmalState
        ' 
        colGarmetraAmalState.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalState.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalState.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalState.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalState.Caption = "GarmetraAmalState"
        colGarmetraAmalState.FieldName = "GarmetraAmalState"
        colGarmetraAmalState.Name = "colGarmetraAmalState"
        colGarmetraAmalState.OptionsColumn.AllowFocus = False
        colGarmetraAmalState.OptionsColumn.ReadOnly = True
        colGarmetraAmalState.OptionsColumn.ShowInCustomizationForm = False
        ' 
        ' colGarmetraAmalStateName
        ' 
        colGarmetraAmalStateName.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalStateName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalStateName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalStateName.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalStateName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalStateName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalStateName.FieldName = "GarmetraAmalStateName"
        colGarmetraAmalStateName.Name = "colGarmetraAmalStateName"
        colGarmetraAmalStateName.Caption = "الحالة"
        colGarmetraAmalStateName.Visible = True
        colGarmetraAmalStateName.VisibleIndex = 4
        colGarmetraAmalStateName.MinWidth = 90
        colGarmetraAmalStateName.OptionsColumn.AllowFocus = False
        colGarmetraAmalStateName.OptionsColumn.ReadOnly = True
        colGarmetraAmalStateName.Width = 88
        ' 
        ' colGarmetraAmalTypeName
        ' 
        colGarmetraAmalTypeName.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalTypeName.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalTypeName.Caption = "نوع أمر العمل"
        colGarmetraAmalTypeName.FieldName = "GarmetraAmalTypeName"
        colGarmetraAmalTypeName.Name = "colGarmetraAmalTypeName"
        colGarmetraAmalTypeName.OptionsColumn.AllowFocus = False
        colGarmetraAmalTypeName.OptionsColumn.ReadOnly = True
        colGarmetraAmalTypeName.Width = 76
        ' 
        ' colDocumentDate
        ' 
        colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentDate.Caption = "التاريخ"
        colDocumentDate.FieldName = "DocumentDate"
        colDocumentDate.Name = "colDocumentDate"
        colDocumentDate.Visible = True
        colDocumentDate.VisibleIndex = 0
        colDocumentDate.MinWidth = 90
        colDocumentDate.OptionsColumn.AllowFocus = False
        colDocumentDate.OptionsColumn.ReadOnly = True
        colDocumentDate.Width = 87
        ' 
        ' colAmarAmalWasf
        ' 
        colAmarAmalWasf.AppearanceCell.Options.UseTextOptions = True
        colAmarAmalWasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAmarAmalWasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAmarAmalWasf.AppearanceHeader.Options.UseTextOptions = True
        colAmarAmalWasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAmarAmalWasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAmarAmalWasf.Caption = "وصف أمر العمل"
        colAmarAmalWasf.FieldName = "AmarAmalWasf"
        colAmarAmalWasf.Name = "colAmarAmalWasf"
        colAmarAmalWasf.MinWidth = 90
        colAmarAmalWasf.OptionsColumn.AllowFocus = False
        colAmarAmalWasf.OptionsColumn.ReadOnly = True
        colAmarAmalWasf.Width = 94
        ' 
        ' colGarmetraAmalNo
        ' 
        colGarmetraAmalNo.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalNo.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalNo.Caption = "الرقم التسلسلي"
        colGarmetraAmalNo.FieldName = "GarmetraAmalNo"
        colGarmetraAmalNo.Name = "colGarmetraAmalNo"
        colGarmetraAmalNo.OptionsColumn.AllowFocus = False
        colGarmetraAmalNo.OptionsColumn.ReadOnly = True
        ' 
        ' colTreeID
        ' 
        colTreeID.AppearanceCell.Options.UseTextOptions = True
        colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeID.AppearanceHeader.Options.UseTextOptions = True
        colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeID.Caption = "TreeID"
        colTreeID.FieldName = "TreeID"
        colTreeID.Name = "colTreeID"
        colTreeID.OptionsColumn.AllowFocus = False
        colTreeID.OptionsColumn.ReadOnly = True
        colTreeID.OptionsColumn.ShowInCustomizationForm = False
        ' 
        ' colTreeName
        ' 
        colTreeName.AppearanceCell.Options.UseTextOptions = True
        colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeName.AppearanceHeader.Options.UseTextOptions = True
        colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeName.Caption = "اسم الحساب"
        colTreeName.FieldName = "TreeName"
        colTreeName.Name = "colTreeName"
        colTreeName.Visible = True
        colTreeName.VisibleIndex = 3
        colTreeName.MinWidth = 90
        colTreeName.OptionsColumn.AllowFocus = False
        colTreeName.OptionsColumn.ReadOnly = True
        colTreeName.Width = 109
        ' 
        ' colTreeCostID
        ' 
        colTreeCostID.AppearanceCell.Options.UseTextOptions = True
        colTreeCostID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeCostID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeCostID.AppearanceHeader.Options.UseTextOptions = True
        colTreeCostID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeCostID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeCostID.Caption = "TreeCostID"
        colTreeCostID.FieldName = "TreeCostID"
        colTreeCostID.Name = "colTreeCostID"
        colTreeCostID.OptionsColumn.AllowFocus = False
        colTreeCostID.OptionsColumn.ReadOnly = True
        colTreeCostID.OptionsColumn.ShowInCustomizationForm = False
        ' 
        ' colTreeCostName
        ' 
        colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeCostName.Caption = "مركز التكلفة"
        colTreeCostName.FieldName = "TreeCostName"
        colTreeCostName.Name = "colTreeCostName"
        colTreeCostName.OptionsColumn.AllowFocus = False
        colTreeCostName.OptionsColumn.ReadOnly = True
        ' 
        ' colGarmetraAmalTime
        ' 
        colGarmetraAmalTime.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalTime.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalTime.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalTime.Caption = "الوقت المقدر"
        colGarmetraAmalTime.FieldName = "GarmetraAmalTime"
        colGarmetraAmalTime.Name = "colGarmetraAmalTime"
        colGarmetraAmalTime.OptionsColumn.AllowFocus = False
        colGarmetraAmalTime.OptionsColumn.ReadOnly = True
        ' 
        ' colGarmetraAmalCost
        ' 
        colGarmetraAmalCost.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalCost.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalCost.Caption = "التكلفة التقديرية"
        colGarmetraAmalCost.FieldName = "GarmetraAmalCost"
        colGarmetraAmalCost.Name = "colGarmetraAmalCost"
        colGarmetraAmalCost.OptionsColumn.AllowFocus = False
        colGarmetraAmalCost.OptionsColumn.ReadOnly = True
        ' 
        ' colGarmetraAmalDateStart
        ' 
        colGarmetraAmalDateStart.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalDateStart.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalDateStart.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalDateStart.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalDateStart.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalDateStart.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalDateStart.Caption = "تاريخ البداية"
        colGarmetraAmalDateStart.FieldName = "GarmetraAmalDateStart"
        colGarmetraAmalDateStart.Name = "colGarmetraAmalDateStart"
        colGarmetraAmalDateStart.OptionsColumn.AllowFocus = False
        colGarmetraAmalDateStart.OptionsColumn.ReadOnly = True
        ' 
        ' colGarmetraAmalDateFinish
        ' 
        colGarmetraAmalDateFinish.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalDateFinish.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalDateFinish.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalDateFinish.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalDateFinish.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalDateFinish.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalDateFinish.Caption = "تاريخ النهاية"
        colGarmetraAmalDateFinish.FieldName = "GarmetraAmalDateFinish"
        colGarmetraAmalDateFinish.Name = "colGarmetraAmalDateFinish"
        colGarmetraAmalDateFinish.OptionsColumn.AllowFocus = False
        colGarmetraAmalDateFinish.OptionsColumn.ReadOnly = True
        ' 
        ' colGarmetraAmalDateClose
        ' 
        colGarmetraAmalDateClose.AppearanceCell.Options.UseTextOptions = True
        colGarmetraAmalDateClose.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalDateClose.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalDateClose.AppearanceHeader.Options.UseTextOptions = True
        colGarmetraAmalDateClose.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colGarmetraAmalDateClose.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colGarmetraAmalDateClose.Caption = "تاريخ القفل"
        colGarmetraAmalDateClose.FieldName = "GarmetraAmalDateClose"
        colGarmetraAmalDateClose.Name = "colGarmetraAmalDateClose"
        colGarmetraAmalDateClose.OptionsColumn.AllowFocus = False
        colGarmetraAmalDateClose.OptionsColumn.ReadOnly = True
        ' 
        ' colAmarAmalNote
        ' 
        colAmarAmalNote.AppearanceCell.Options.UseTextOptions = True
        colAmarAmalNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAmarAmalNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAmarAmalNote.AppearanceHeader.Options.UseTextOptions = True
        colAmarAmalNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAmarAmalNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAmarAmalNote.Caption = "بيانات إضافية"
        colAmarAmalNote.FieldName = "AmarAmalNote"
        colAmarAmalNote.Name = "colAmarAmalNote"
        colAmarAmalNote.OptionsColumn.AllowFocus = False
        colAmarAmalNote.OptionsColumn.ReadOnly = True
        ' 
        ' colEntajLine
        ' 
        colEntajLine.AppearanceCell.Options.UseTextOptions = True
        colEntajLine.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEntajLine.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEntajLine.AppearanceHeader.Options.UseTextOptions = True
        colEntajLine.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEntajLine.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEntajLine.Caption = "خط الإنتاج"
        colEntajLine.FieldName = "EntajLine"
        colEntajLine.Name = "colEntajLine"
        colEntajLine.OptionsColumn.AllowFocus = False
        colEntajLine.OptionsColumn.ReadOnly = True
        ' 
        ' colEntajItemName
        ' 
        colEntajItemName.AppearanceCell.Options.UseTextOptions = True
        colEntajItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEntajItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEntajItemName.AppearanceHeader.Options.UseTextOptions = True
        colEntajItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colEntajItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colEntajItemName.Caption = "اسم المنتج"
        colEntajItemName.FieldName = "ItemName"
        colEntajItemName.Name = "colEntajItemName"
        colEntajItemName.OptionsColumn.AllowFocus = False
        colEntajItemName.OptionsColumn.ReadOnly = True
        colEntajItemName.Width = 96
        ' 
        ' colKmia
        ' 
        colKmia.AppearanceCell.Options.UseTextOptions = True
        colKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colKmia.AppearanceHeader.Options.UseTextOptions = True
        colKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colKmia.Caption = "الكمية المنتجة"
        colKmia.FieldName = "Kmia"
        colKmia.Name = "colKmia"
        colKmia.OptionsColumn.AllowFocus = False
        colKmia.OptionsColumn.ReadOnly = True
        colKmia.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Kmia", "{0:0.###}")})
        ' 
        ' colFatoraAlsafy
        ' 
        colFatoraAlsafy.AppearanceCell.Options.UseTextOptions = True
        colFatoraAlsafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colFatoraAlsafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colFatoraAlsafy.AppearanceHeader.Options.UseTextOptions = True
        colFatoraAlsafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colFatoraAlsafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colFatoraAlsafy.Caption = "سعر البيع"
        colFatoraAlsafy.FieldName = "FatoraAlsafy"
        colFatoraAlsafy.Name = "colFatoraAlsafy"
        colFatoraAlsafy.Visible = True
        colFatoraAlsafy.VisibleIndex = 5
        colFatoraAlsafy.MinWidth = 90
        colFatoraAlsafy.OptionsColumn.AllowFocus = False
        colFatoraAlsafy.OptionsColumn.ReadOnly = True
        colFatoraAlsafy.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraAlsafy", "{0:n3}")})
        colFatoraAlsafy.Width = 64
        ' 
        ' colMawadMobashra
        ' 
        colMawadMobashra.AppearanceCell.Options.UseTextOptions = True
        colMawadMobashra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colMawadMobashra.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colMawadMobashra.AppearanceHeader.Options.UseTextOptions = True
        colMawadMobashra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colMawadMobashra.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colMawadMobashra.Caption = "المواد المباشرة"
        colMawadMobashra.FieldName = "MawadMobashra"
        colMawadMobashra.Name = "colMawadMobashra"
        colMawadMobashra.Visible = True
        colMawadMobashra.VisibleIndex = 6
        colMawadMobashra.MinWidth = 90
        colMawadMobashra.OptionsColumn.AllowFocus = False
        colMawadMobashra.OptionsColumn.ReadOnly = True
        colMawadMobashra.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MawadMobashra", "{0:n3}")})
        colMawadMobashra.Width = 85
        ' 
        ' colAmalMobasher
        ' 
        colAmalMobasher.AppearanceCell.Options.UseTextOptions = True
        colAmalMobasher.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAmalMobasher.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAmalMobasher.AppearanceHeader.Options.UseTextOptions = True
        colAmalMobasher.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAmalMobasher.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAmalMobasher.Caption = "العمل المباشر"
        colAmalMobasher.FieldName = "AmalMobasher"
        colAmalMobasher.Name = "colAmalMobasher"
        colAmalMobasher.Visible = True
        colAmalMobasher.VisibleIndex = 7
        colAmalMobasher.MinWidth = 90
        colAmalMobasher.OptionsColumn.AllowFocus = False
        colAmalMobasher.OptionsColumn.ReadOnly = True
        colAmalMobasher.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "AmalMobasher", "{0:n3}")})
        colAmalMobasher.Width = 72
        ' 
        ' colCostEdafy
        ' 
        colCostEdafy.AppearanceCell.Options.UseTextOptions = True
        colCostEdafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCostEdafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCostEdafy.AppearanceHeader.Options.UseTextOptions = True
        colCostEdafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCostEdafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCostEdafy.Caption = "التكاليف الإضافية"
        colCostEdafy.FieldName = "CostEdafy"
        colCostEdafy.Name = "colCostEdafy"
        colCostEdafy.Visible = True
        colCostEdafy.VisibleIndex = 8
        colCostEdafy.MinWidth = 90
        colCostEdafy.OptionsColumn.AllowFocus = False
        colCostEdafy.OptionsColumn.ReadOnly = True
        colCostEdafy.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "CostEdafy", "{0:n3}")})
        colCostEdafy.Width = 92
        ' 
        ' colAlRebah
        ' 
        colAlRebah.AppearanceCell.Options.UseTextOptions = True
        colAlRebah.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAlRebah.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAlRebah.AppearanceHeader.Options.UseTextOptions = True
        colAlRebah.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAlRebah.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colAlRebah.Caption = "هامش الربح"
        colAlRebah.FieldName = "AlRebah"
        colAlRebah.Name = "colAlRebah"
        colAlRebah.Visible = True
        colAlRebah.VisibleIndex = 9
        colAlRebah.MinWidth = 90
        colAlRebah.OptionsColumn.AllowFocus = False
        colAlRebah.OptionsColumn.ReadOnly = True
        colAlRebah.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "AlRebah", "{0:n3}")})
        ' 
        ' SidePanelTop
        ' 
        SidePanelTop.Controls.Add(GroupControl1)
        SidePanelTop.Dock = DockStyle.Top
        SidePanelTop.Location = New Point(0, 0)
        SidePanelTop.Name = "SidePanelTop"
        SidePanelTop.Size = New Size(1034, 104)
        SidePanelTop.TabIndex = 3
        SidePanelTop.Text = "SidePanelTOP"
        ' 
        ' PanelControl1
        ' 
        PanelControl1.Controls.Add(BtnPrint)
        PanelControl1.Controls.Add(BtnNew)
        PanelControl1.Controls.Add(BtnSearch)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.Location = New Point(0, 600)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(1034, 45)
        PanelControl1.TabIndex = 4
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(879, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.TabIndex = 5
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F12)"
        ' 
        ' BtnNew
        ' 
        BtnNew.Dock = DockStyle.Right
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNew.Location = New Point(930, 2)
        BtnNew.Name = "BtnNew"
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.Size = New Size(51, 41)
        BtnNew.TabIndex = 4
        BtnNew.TabStop = False
        BtnNew.ToolTip = "جديد (F1)"
        ' 
        ' BtnSearch
        ' 
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearch.Location = New Point(981, 2)
        BtnSearch.Name = "BtnSearch"
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.Size = New Size(51, 41)
        BtnSearch.TabIndex = 0
        BtnSearch.ToolTip = "البحث (F11)"
        ' 
        ' FrmGarmetraAmalHaraka
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1034, 645)
        Controls.Add(GridControl1)
        Controls.Add(SidePanelTop)
        Controls.Add(PanelControl1)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmGarmetraAmalHaraka"
        RightToLeft = RightToLeft.Yes
        StartPosition = FormStartPosition.CenterScreen
        Tag = "أوامر العمل"
        Text = "تقرير حركة أوامر العمل"
        CType(BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        GroupControl1.PerformLayout()
        CType(GarmetraAmalType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(EntajLine.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalTasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        SidePanelTop.ResumeLayout(False)
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeaderLayout = New TableLayoutPanel()
        ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        ReportSectionContext = New DevExpress.XtraLayout.SimpleLabelItem()
        ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        ProjectID = New DevExpress.XtraEditors.TextEdit()
        BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        BranchID = New DevExpress.XtraEditors.TextEdit()
        ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutGarmetraAmalState = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutGarmetraAmalType = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutEntajLine = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutGarmetraAmalTasnef = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        colProjectName = New DevExpress.XtraGrid.Columns.GridColumn()
        colBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(ReportFilterLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportQuickFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFilterButton, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSummary, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportResultsHost, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterDrawer, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerHeader, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportPrimaryFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportAdvancedFilters, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerSpace, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutGarmetraAmalState, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutGarmetraAmalType, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutEntajLine, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutGarmetraAmalTasnef, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeCostName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutProjectName, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).BeginInit()
        ReportFilterLayout.SuspendLayout()
        ReportDrawerLayout.SuspendLayout()
        ReportResultsHost.SuspendLayout()
        ReportFilterDrawer.SuspendLayout()
        ReportDrawerHeader.SuspendLayout()
        ReportDrawerViewport.SuspendLayout()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        ProjectName.Name = "ProjectName"
        ProjectName.Margin = New Padding(3, 2, 3, 2)
        ProjectName.RightToLeft = RightToLeft.Yes
        ProjectName.Properties.Buttons.Clear()
        ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProjectName.Size = New Size(158, 22)
        ProjectName.ToolTip = "المشروع"
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        ProjectID.Name = "ProjectID"
        ProjectID.Margin = New Padding(3, 2, 3, 2)
        ProjectID.RightToLeft = RightToLeft.Yes
        ProjectID.Size = New Size(12, 22)
        ProjectID.Visible = False
        ProjectID.TabStop = False
        GroupControl1.Controls.Add(ProjectID)
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        BranchName.Name = "BranchName"
        BranchName.Margin = New Padding(3, 2, 3, 2)
        BranchName.RightToLeft = RightToLeft.Yes
        BranchName.Properties.Buttons.Clear()
        BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchName.Size = New Size(158, 22)
        BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة"
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        BranchID.Name = "BranchID"
        BranchID.Margin = New Padding(3, 2, 3, 2)
        BranchID.RightToLeft = RightToLeft.Yes
        BranchID.Size = New Size(12, 22)
        BranchID.Visible = False
        BranchID.TabStop = False
        GroupControl1.Controls.Add(BranchID)
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).EndInit()
        ReportFilterLayout.Name = "ReportFilterLayout"
        ReportFilterLayout.Root = ReportFilterRoot
        ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportFilterLayout.Dock = DockStyle.Top
        ReportFilterLayout.AutoSize = False
        ReportFilterLayout.Size = New Size(840, 82)
        ReportFilterLayout.RightToLeft = RightToLeft.Yes
        ReportFilterLayout.AllowCustomization = False
        ReportFilterRoot.Name = "ReportFilterRoot"
        ReportFilterRoot.TextVisible = False
        ReportFilterRoot.GroupBordersVisible = False
        ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Percent,
            .Width = 100.0R
        }})
        ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 40.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 22.0R
        }})
        ReportQuickFilters.Name = "ReportQuickFilters"
        ReportQuickFilters.Text = ""
        ReportQuickFilters.TextVisible = False
        ReportQuickFilters.GroupBordersVisible = False
        ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Percent,
            .Width = 33.3333R
        }, New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Percent,
            .Width = 33.3333R
        }, New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Percent,
            .Width = 33.3333R
        }, New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Absolute,
            .Width = 140.0R
        }})
        ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 34.0R
        }})
        ReportFilterLayout.Controls.Add(FromDate)
        FromDate.Dock = DockStyle.None
        FromDate.Anchor = AnchorStyles.None
        FromDate.TabIndex = 0
        FromDate.TabStop = True
        ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        ReportLayoutFromDate.Control = FromDate
        ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Text = "من تاريخ :"
        ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutFromDate.TextToControlDistance = 6
        ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutFromDate.TextSize = New Size(68, 18)
        FromDate.Properties.Appearance.Options.UseTextOptions = True
        FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        FromDate.ToolTip = "من تاريخ"
        FromDate.Visible = True
        ReportFilterLayout.Controls.Add(ToDate)
        ToDate.Dock = DockStyle.None
        ToDate.Anchor = AnchorStyles.None
        ToDate.TabIndex = 1
        ToDate.TabStop = True
        ReportLayoutToDate.Name = "ReportLayoutToDate"
        ReportLayoutToDate.Control = ToDate
        ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Text = "إلى تاريخ :"
        ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutToDate.TextToControlDistance = 6
        ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutToDate.TextSize = New Size(68, 18)
        ToDate.Properties.Appearance.Options.UseTextOptions = True
        ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        ToDate.ToolTip = "إلى تاريخ"
        ToDate.Visible = True
        ReportFilterLayout.Controls.Add(GarmetraAmalState)
        GarmetraAmalState.Dock = DockStyle.None
        GarmetraAmalState.Anchor = AnchorStyles.None
        GarmetraAmalState.TabIndex = 2
        GarmetraAmalState.TabStop = True
        ReportLayoutGarmetraAmalState.Name = "ReportLayoutGarmetraAmalState"
        ReportLayoutGarmetraAmalState.Control = GarmetraAmalState
        ReportLayoutGarmetraAmalState.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalState.Text = "حالة أمر العمل :"
        ReportLayoutGarmetraAmalState.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutGarmetraAmalState.TextToControlDistance = 6
        ReportLayoutGarmetraAmalState.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutGarmetraAmalState.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutGarmetraAmalState.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalState.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutGarmetraAmalState.TextSize = New Size(89, 18)
        GarmetraAmalState.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalState.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalState.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalState.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutGarmetraAmalState.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutGarmetraAmalState.OptionsTableLayoutItem.ColumnIndex = 2
        GarmetraAmalState.ToolTip = "حالة أمر العمل"
        GarmetraAmalState.Visible = True
        ReportFilterLayout.Controls.Add(BtnReportFilters)
        BtnReportFilters.Name = "BtnReportFilters"
        BtnReportFilters.Text = "الفلاتر"
        BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        BtnReportFilters.TabIndex = 3
        BtnReportFilters.TabStop = True
        BtnReportFilters.Size = New Size(126, 41)
        BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        BtnReportFilters.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        ReportLayoutFilterButton.Control = BtnReportFilters
        ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFilterButton.TextVisible = False
        ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutFromDate, ReportLayoutToDate, ReportLayoutGarmetraAmalState, ReportLayoutFilterButton})
        ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        ReportFilterLayout.Controls.Add(ReportAdvancedSummary)
        ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        ReportAdvancedSummary.TabIndex = 4
        ReportLayoutSummary.Name = "ReportLayoutSummary"
        ReportLayoutSummary.Control = ReportAdvancedSummary
        ReportLayoutSummary.TextVisible = False
        ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutSummary.MinSize = New Size(80, 22)
        ReportLayoutSummary.MaxSize = New Size(0, 22)
        ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportQuickFilters, ReportLayoutSummary})
        ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        ReportPrimaryFilters.Text = "بيانات أمر العمل"
        ReportPrimaryFilters.TextVisible = True
        ReportPrimaryFilters.GroupBordersVisible = True
        ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Percent,
            .Width = 100.0R
        }})
        ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 34.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 34.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 34.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.Absolute,
            .Height = 34.0R
        }})
        ReportDrawerLayout.Controls.Add(GarmetraAmalType)
        GarmetraAmalType.Dock = DockStyle.None
        GarmetraAmalType.Anchor = AnchorStyles.None
        GarmetraAmalType.TabIndex = 0
        GarmetraAmalType.TabStop = True
        ReportLayoutGarmetraAmalType.Name = "ReportLayoutGarmetraAmalType"
        ReportLayoutGarmetraAmalType.Control = GarmetraAmalType
        ReportLayoutGarmetraAmalType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalType.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutGarmetraAmalType.MinSize = New Size(80, 34)
        ReportLayoutGarmetraAmalType.MaxSize = New Size(0, 34)
        ReportLayoutGarmetraAmalType.Text = "نوع أمر العمل :"
        ReportLayoutGarmetraAmalType.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutGarmetraAmalType.TextToControlDistance = 6
        ReportLayoutGarmetraAmalType.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutGarmetraAmalType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutGarmetraAmalType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutGarmetraAmalType.TextSize = New Size(88, 18)
        GarmetraAmalType.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutGarmetraAmalType.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutGarmetraAmalType.OptionsTableLayoutItem.ColumnIndex = 0
        GarmetraAmalType.ToolTip = "نوع أمر العمل"
        GarmetraAmalType.Visible = True
        ReportDrawerLayout.Controls.Add(EntajLine)
        EntajLine.Dock = DockStyle.None
        EntajLine.Anchor = AnchorStyles.None
        EntajLine.TabIndex = 1
        EntajLine.TabStop = True
        ReportLayoutEntajLine.Name = "ReportLayoutEntajLine"
        ReportLayoutEntajLine.Control = EntajLine
        ReportLayoutEntajLine.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutEntajLine.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutEntajLine.MinSize = New Size(80, 34)
        ReportLayoutEntajLine.MaxSize = New Size(0, 34)
        ReportLayoutEntajLine.Text = "القسم :"
        ReportLayoutEntajLine.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutEntajLine.TextToControlDistance = 6
        ReportLayoutEntajLine.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutEntajLine.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutEntajLine.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutEntajLine.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutEntajLine.TextSize = New Size(88, 18)
        EntajLine.Properties.Appearance.Options.UseTextOptions = True
        EntajLine.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EntajLine.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutEntajLine.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutEntajLine.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutEntajLine.OptionsTableLayoutItem.ColumnIndex = 0
        EntajLine.ToolTip = "القسم"
        EntajLine.Visible = True
        ReportDrawerLayout.Controls.Add(GarmetraAmalTasnef)
        GarmetraAmalTasnef.Dock = DockStyle.None
        GarmetraAmalTasnef.Anchor = AnchorStyles.None
        GarmetraAmalTasnef.TabIndex = 2
        GarmetraAmalTasnef.TabStop = True
        ReportLayoutGarmetraAmalTasnef.Name = "ReportLayoutGarmetraAmalTasnef"
        ReportLayoutGarmetraAmalTasnef.Control = GarmetraAmalTasnef
        ReportLayoutGarmetraAmalTasnef.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalTasnef.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutGarmetraAmalTasnef.MinSize = New Size(80, 34)
        ReportLayoutGarmetraAmalTasnef.MaxSize = New Size(0, 34)
        ReportLayoutGarmetraAmalTasnef.Text = "التصنيف :"
        ReportLayoutGarmetraAmalTasnef.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutGarmetraAmalTasnef.TextToControlDistance = 6
        ReportLayoutGarmetraAmalTasnef.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutGarmetraAmalTasnef.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutGarmetraAmalTasnef.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalTasnef.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutGarmetraAmalTasnef.TextSize = New Size(88, 18)
        GarmetraAmalTasnef.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalTasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalTasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalTasnef.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutGarmetraAmalTasnef.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutGarmetraAmalTasnef.OptionsTableLayoutItem.ColumnIndex = 0
        GarmetraAmalTasnef.ToolTip = "التصنيف"
        GarmetraAmalTasnef.Visible = True
        ReportDrawerLayout.Controls.Add(TreeName)
        TreeName.Dock = DockStyle.None
        TreeName.Anchor = AnchorStyles.None
        TreeName.TabIndex = 3
        TreeName.TabStop = True
        ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        ReportLayoutTreeName.Control = TreeName
        ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutTreeName.MinSize = New Size(80, 34)
        ReportLayoutTreeName.MaxSize = New Size(0, 34)
        ReportLayoutTreeName.Text = "اسم الحساب :"
        ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutTreeName.TextToControlDistance = 6
        ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutTreeName.TextSize = New Size(88, 18)
        TreeName.Properties.Appearance.Options.UseTextOptions = True
        TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 3
        ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 0
        TreeName.ToolTip = "اسم الحساب"
        TreeName.Visible = True
        ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutGarmetraAmalType, ReportLayoutEntajLine, ReportLayoutGarmetraAmalTasnef, ReportLayoutTreeName})
        ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        ReportAdvancedFilters.Text = "فلاتر إضافية"
        ReportAdvancedFilters.TextVisible = True
        ReportAdvancedFilters.GroupBordersVisible = True
        ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
            .SizeType = SizeType.Percent,
            .Width = 100.0R
        }})
        ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.AutoSize,
            .Height = 34.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.AutoSize,
            .Height = 34.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.AutoSize,
            .Height = 34.0R
        }, New DevExpress.XtraLayout.RowDefinition() With {
            .SizeType = SizeType.AutoSize,
            .Height = 34.0R
        }})
        ReportAdvancedFilters.ExpandButtonVisible = True
        ReportAdvancedFilters.Expanded = False
        ReportSectionContext.Name = "ReportSectionContext"
        ReportSectionContext.Text = "سياق أمر العمل"
        ReportSectionContext.AppearanceItemCaption.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        ReportSectionContext.OptionsTableLayoutItem.RowIndex = 0
        ReportDrawerLayout.Controls.Add(TreeCostName)
        TreeCostName.Dock = DockStyle.None
        TreeCostName.Anchor = AnchorStyles.None
        TreeCostName.TabIndex = 4
        TreeCostName.TabStop = True
        ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        ReportLayoutTreeCostName.Control = TreeCostName
        ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutTreeCostName.MinSize = New Size(80, 34)
        ReportLayoutTreeCostName.MaxSize = New Size(0, 34)
        ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutTreeCostName.TextToControlDistance = 6
        ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutTreeCostName.TextSize = New Size(88, 18)
        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        TreeCostName.ToolTip = "مركز التكلفة"
        TreeCostName.Visible = True
        ReportDrawerLayout.Controls.Add(ProjectName)
        ProjectName.Dock = DockStyle.None
        ProjectName.Anchor = AnchorStyles.None
        ProjectName.TabIndex = 5
        ProjectName.TabStop = True
        ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        ReportLayoutProjectName.Control = ProjectName
        ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutProjectName.MinSize = New Size(80, 34)
        ReportLayoutProjectName.MaxSize = New Size(0, 34)
        ReportLayoutProjectName.Text = "المشروع :"
        ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutProjectName.TextToControlDistance = 6
        ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutProjectName.TextSize = New Size(88, 18)
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ProjectName.ToolTip = "المشروع"
        ProjectName.Visible = True
        ReportDrawerLayout.Controls.Add(BranchName)
        BranchName.Dock = DockStyle.None
        BranchName.Anchor = AnchorStyles.None
        BranchName.TabIndex = 6
        BranchName.TabStop = True
        ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        ReportLayoutBranchName.Control = BranchName
        ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutBranchName.MinSize = New Size(80, 34)
        ReportLayoutBranchName.MaxSize = New Size(0, 34)
        ReportLayoutBranchName.Text = "الفرع :"
        ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Top
        ReportLayoutBranchName.TextToControlDistance = 6
        ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutBranchName.TextSize = New Size(88, 18)
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 3
        ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        BranchName.ToolTip = "الفرع"
        BranchName.Visible = True
        ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportSectionContext, ReportLayoutTreeCostName, ReportLayoutProjectName, ReportLayoutBranchName})
        ReportDrawerSpace.Name = "ReportDrawerSpace"
        ReportDrawerSpace.AllowHotTrack = False
        ReportDrawerSpace.Size = New Size(360, 10)
        ReportDrawerRoot.Name = "ReportDrawerRoot"
        ReportDrawerRoot.Text = ""
        ReportDrawerRoot.TextVisible = False
        ReportDrawerRoot.GroupBordersVisible = False
        ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportPrimaryFilters, ReportAdvancedFilters, ReportDrawerSpace})
        ReportDrawerLayout.Name = "ReportDrawerLayout"
        ReportDrawerLayout.Root = ReportDrawerRoot
        ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportDrawerLayout.AllowCustomization = False
        ReportDrawerLayout.AutoScroll = False
        ReportDrawerLayout.AutoSize = True
        ReportDrawerLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ReportDrawerLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerLayout.Dock = DockStyle.Top
        ReportDrawerLayout.Size = New Size(360, 337)
        ReportDrawerViewport.Name = "ReportDrawerViewport"
        ReportDrawerViewport.AutoScroll = True
        ReportDrawerViewport.RightToLeft = RightToLeft.No
        ReportDrawerViewport.Dock = DockStyle.Fill
        ReportDrawerViewport.Size = New Size(368, 337)
        ReportDrawerViewport.Controls.Add(ReportDrawerLayout)
        ReportDrawerTitle.Name = "ReportDrawerTitle"
        ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ReportDrawerTitle.Appearance.Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)
        ReportDrawerTitle.Appearance.Options.UseFont = True
        ReportDrawerTitle.Anchor = AnchorStyles.Right
        ReportDrawerTitle.Margin = New Padding(0)
        ReportDrawerTitle.Padding = New Padding(0)
        ReportDrawerTitle.Text = "فلاتر التقرير"
        ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnPinReportFilters.Name = "BtnPinReportFilters"
        BtnPinReportFilters.Text = ""
        BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        BtnPinReportFilters.Dock = DockStyle.Fill
        BtnPinReportFilters.Margin = New Padding(6, 2, 0, 2)
        BtnPinReportFilters.Size = New Size(28, 28)
        BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPinReportFilters.ImageOptions.SvgImageSize = New Size(16, 16)
        BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        ReportDrawerHeaderLayout.Dock = DockStyle.Fill
        ReportDrawerHeaderLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerHeaderLayout.Padding = New Padding(8, 0, 8, 0)
        ReportDrawerHeaderLayout.Margin = New Padding(0)
        ReportDrawerHeaderLayout.ColumnCount = 3
        ReportDrawerHeaderLayout.RowCount = 1
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 34.0F))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ReportDrawerHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ReportDrawerHeaderLayout.Controls.Add(ReportDrawerTitle, 0, 0)
        ReportDrawerHeaderLayout.Controls.Add(BtnPinReportFilters, 1, 0)
        ReportDrawerHeader.Name = "ReportDrawerHeader"
        ReportDrawerHeader.RightToLeft = RightToLeft.Yes
        ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportDrawerHeader.Dock = DockStyle.Top
        ReportDrawerHeader.Size = New Size(368, 32)
        ReportDrawerHeader.Controls.Add(ReportDrawerHeaderLayout)
        ReportFilterDrawer.Name = "ReportFilterDrawer"
        ReportFilterDrawer.RightToLeft = RightToLeft.Yes
        ReportFilterDrawer.Dock = DockStyle.Left
        ReportFilterDrawer.Size = New Size(384, 384)
        ReportFilterDrawer.Padding = New Padding(8, 8, 8, 8)
        ReportFilterDrawer.Visible = False
        ReportFilterDrawer.Controls.Add(ReportDrawerViewport)
        ReportFilterDrawer.Controls.Add(ReportDrawerHeader)
        ReportResultsHost.Name = "ReportResultsHost"
        ReportResultsHost.RightToLeft = RightToLeft.Yes
        ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportResultsHost.Dock = DockStyle.Fill
        ReportResultsHost.Size = New Size(840, 400)
        ReportResultsHost.Padding = New Padding(16, 16, 16, 16)
        ReportResultsHost.Controls.Add(GridControl1)
        GridControl1.Dock = DockStyle.Fill
        GridControl1.Visible = True
        ReportResultsHost.Controls.Add(ReportFilterDrawer)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.Height = 45
        BtnSearch.Visible = True
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.Size = New Size(90, 41)
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnSearch.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnSearch.Text = "بحث"
        BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnSearch.ImageOptions.ImageToTextIndent = 6
        BtnSearch.ToolTip = "بحث (F11)"
        BtnNew.Visible = True
        BtnNew.Dock = DockStyle.Right
        BtnNew.Size = New Size(126, 41)
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnNew.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnNew.Text = "مسح الفلاتر"
        BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnNew.ImageOptions.ImageToTextIndent = 6
        BtnNew.ToolTip = "مسح الفلاتر (F1)"
        BtnPrint.Visible = True
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.Size = New Size(96, 41)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnPrint.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnPrint.Text = "طباعة"
        BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnPrint.ImageOptions.ImageToTextIndent = 6
        BtnPrint.ToolTip = "طباعة (F12)"
        PanelControl1.Controls.SetChildIndex(BtnSearch, 2)
        PanelControl1.Controls.SetChildIndex(BtnNew, 1)
        PanelControl1.Controls.SetChildIndex(BtnPrint, 0)
        SidePanelTop.Visible = False
        SidePanelTop.Dock = DockStyle.None
        SidePanelTop.Size = New Size(1, 1)
        GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        GridView1.OptionsView.ColumnAutoWidth = True
        GridView1.OptionsLayout.StoreVisualOptions = False
        GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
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
        colProjectName.Name = "colProjectName"
        colProjectName.FieldName = "ProjectName"
        colProjectName.Caption = "المشروع"
        colProjectName.OptionsColumn.AllowEdit = False
        colProjectName.OptionsColumn.ReadOnly = True
        colProjectName.AppearanceHeader.Options.UseTextOptions = True
        colProjectName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colProjectName.AppearanceCell.Options.UseTextOptions = True
        colProjectName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colProjectName.Width = 120
        colProjectName.MinWidth = 90
        colProjectName.Visible = True
        colProjectName.VisibleIndex = 100
        GridView1.Columns.Add(colProjectName)
        SilaGridAlignment.CenterColumn(colProjectName)
        colBranchName.Name = "colBranchName"
        colBranchName.FieldName = "BranchName"
        colBranchName.Caption = "الفرع"
        colBranchName.OptionsColumn.AllowEdit = False
        colBranchName.OptionsColumn.ReadOnly = True
        colBranchName.AppearanceHeader.Options.UseTextOptions = True
        colBranchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colBranchName.AppearanceCell.Options.UseTextOptions = True
        colBranchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colBranchName.Width = 110
        colBranchName.MinWidth = 90
        colBranchName.Visible = True
        colBranchName.VisibleIndex = 101
        GridView1.Columns.Add(colBranchName)
        SilaGridAlignment.CenterColumn(colBranchName)
        colDocumentType.MinWidth = 90
        colGarmetraAmalState.MinWidth = 90
        colGarmetraAmalTypeName.MinWidth = 90
        colGarmetraAmalNo.MinWidth = 70
        colTreeID.MinWidth = 70
        colTreeCostID.MinWidth = 70
        colTreeCostName.MinWidth = 90
        colGarmetraAmalTime.MinWidth = 90
        colGarmetraAmalCost.MinWidth = 90
        colGarmetraAmalDateStart.MinWidth = 70
        colGarmetraAmalDateFinish.MinWidth = 70
        colGarmetraAmalDateClose.MinWidth = 70
        colAmarAmalNote.MinWidth = 90
        colEntajLine.MinWidth = 90
        colEntajItemName.MinWidth = 90
        colKmia.MinWidth = 70
        Controls.Add(ReportFilterLayout)
        Controls.Add(ReportResultsHost)
        Controls.SetChildIndex(ReportFilterLayout, 1)
        Controls.SetChildIndex(ReportResultsHost, 0)
        PanelControl1.SendToBack()
        IconOptions.Image = My.Resources.Resources.OS_png
        Font = New Font("Segoe UI", 9.0!)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        KeyPreview = True
        MinimumSize = New Size(640, 400)
        ClientSize = New Size(840, 540)
        CType(ReportLayoutBranchName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutProjectName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutTreeCostName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutTreeName, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutGarmetraAmalTasnef, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutEntajLine, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutGarmetraAmalType, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutGarmetraAmalState, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutToDate, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFromDate, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerSpace, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportAdvancedFilters, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportPrimaryFilters, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerRoot, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerLayout, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerHeader, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterDrawer, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportResultsHost, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutSummary, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFilterButton, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportQuickFilters, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterRoot, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterLayout, ComponentModel.ISupportInitialize).EndInit()
        ReportDrawerViewport.ResumeLayout(False)
        ReportDrawerHeader.ResumeLayout(False)
        ReportFilterDrawer.ResumeLayout(False)
        ReportResultsHost.ResumeLayout(False)
        ReportDrawerLayout.ResumeLayout(False)
        ReportDrawerLayout.PerformLayout()
        ReportFilterLayout.ResumeLayout(False)
        WindowState = FormWindowState.Maximized
        ResumeLayout(False)
    End Sub

End Class
