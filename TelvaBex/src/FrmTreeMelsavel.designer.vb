Partial Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeMelsavel))
        BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
        SidePanelTop = New DevExpress.XtraEditors.SidePanel
        GroupControl1 = New DevExpress.XtraEditors.GroupControl
        TreeGroup = New DevExpress.XtraEditors.ComboBoxEdit
        LabelControl15 = New DevExpress.XtraEditors.LabelControl
        LabelControl4 = New DevExpress.XtraEditors.LabelControl
        CurrID = New DevExpress.XtraEditors.TextEdit
        CurrName = New DevExpress.XtraEditors.ComboBoxEdit
        LabelControl6 = New DevExpress.XtraEditors.LabelControl
        DayNumber = New DevExpress.XtraEditors.TextEdit
        ShowZeroMelsavel = New DevExpress.XtraEditors.CheckEdit
        LabelControl3 = New DevExpress.XtraEditors.LabelControl
        HesabType = New DevExpress.XtraEditors.ComboBoxEdit
        TreeCostID = New DevExpress.XtraEditors.TextEdit
        TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit
        LabelProject = New DevExpress.XtraEditors.LabelControl
        ProjectName = New DevExpress.XtraEditors.ComboBoxEdit
        LabelBranch = New DevExpress.XtraEditors.LabelControl
        BranchName = New DevExpress.XtraEditors.ComboBoxEdit
        BranchID = New DevExpress.XtraEditors.TextEdit
        ProjectID = New DevExpress.XtraEditors.TextEdit
        LabelControl27 = New DevExpress.XtraEditors.LabelControl
        TreeID = New DevExpress.XtraEditors.TextEdit
        LabelControl5 = New DevExpress.XtraEditors.LabelControl
        TreeName = New DevExpress.XtraEditors.ComboBoxEdit
        ToDate = New DevExpress.XtraEditors.DateEdit
        LabelControl2 = New DevExpress.XtraEditors.LabelControl
        FromDate = New DevExpress.XtraEditors.DateEdit
        LabelControl7 = New DevExpress.XtraEditors.LabelControl
        GridControl1 = New DevExpress.XtraGrid.GridControl
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        colTreeID = New DevExpress.XtraGrid.Columns.GridColumn
        colTreeNum = New DevExpress.XtraGrid.Columns.GridColumn
        colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn
        colTreeName = New DevExpress.XtraGrid.Columns.GridColumn
        colTreeMelsavel = New DevExpress.XtraGrid.Columns.GridColumn
        colOtherBalances = New DevExpress.XtraGrid.Columns.GridColumn
        colMobileNo = New DevExpress.XtraGrid.Columns.GridColumn
        colTreeNote = New DevExpress.XtraGrid.Columns.GridColumn
        colBalanceStatus = New DevExpress.XtraGrid.Columns.GridColumn
        colTreeDisplayName = New DevExpress.XtraGrid.Columns.GridColumn
        colHarakaMa = New DevExpress.XtraGrid.Columns.GridColumn
        colHarakaDa = New DevExpress.XtraGrid.Columns.GridColumn
        ColMelsavelMa = New DevExpress.XtraGrid.Columns.GridColumn
        ColMelsavelDa = New DevExpress.XtraGrid.Columns.GridColumn
        PanelControl1 = New DevExpress.XtraEditors.PanelControl
        BtnSendWhatsApp = New DevExpress.XtraEditors.SimpleButton
        BtnSendSMS = New DevExpress.XtraEditors.SimpleButton
        GroupInVisibleField = New DevExpress.XtraEditors.GroupControl
        TreeParentNum = New DevExpress.XtraEditors.TextEdit
        TreeLevel = New DevExpress.XtraEditors.TextEdit
        TreeParentLevel = New DevExpress.XtraEditors.TextEdit
        TreeParentID = New DevExpress.XtraEditors.TextEdit
        BtnPrint = New DevExpress.XtraEditors.SimpleButton
        BtnNew = New DevExpress.XtraEditors.SimpleButton
        BtnSearch = New DevExpress.XtraEditors.SimpleButton
        colCurrName = New DevExpress.XtraGrid.Columns.GridColumn
        CType(BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        SidePanelTop.SuspendLayout()
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(TreeGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(CurrID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(CurrName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DayNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ShowZeroMelsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(HesabType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        CType(GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        GroupInVisibleField.SuspendLayout()
        CType(TreeParentNum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeParentLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeParentID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' BtnImageEdit
        ' 
        BtnImageEdit.AutoHeight = False
        BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        BtnImageEdit.Name = "BtnImageEdit"
        ' 
        ' SidePanelTop
        ' 
        SidePanelTop.BorderThickness = 0
        SidePanelTop.Controls.Add(GroupControl1)
        SidePanelTop.Dock = DockStyle.Top
        SidePanelTop.Location = New Point(0, 0)
        SidePanelTop.Name = "SidePanelTop"
        SidePanelTop.Size = New Size(1061, 124)
        SidePanelTop.TabIndex = 7
        SidePanelTop.TabStop = False
        ' 
        ' GroupControl1
        ' 
        GroupControl1.Controls.Add(BranchID)
        GroupControl1.Controls.Add(BranchName)
        GroupControl1.Controls.Add(LabelBranch)
        GroupControl1.Controls.Add(ProjectID)
        GroupControl1.Controls.Add(ProjectName)
        GroupControl1.Controls.Add(LabelProject)
        GroupControl1.Controls.Add(TreeGroup)
        GroupControl1.Controls.Add(LabelControl15)
        GroupControl1.Controls.Add(LabelControl4)
        GroupControl1.Controls.Add(CurrID)
        GroupControl1.Controls.Add(CurrName)
        GroupControl1.Controls.Add(LabelControl6)
        GroupControl1.Controls.Add(DayNumber)
        GroupControl1.Controls.Add(ShowZeroMelsavel)
        GroupControl1.Controls.Add(LabelControl3)
        GroupControl1.Controls.Add(HesabType)
        GroupControl1.Controls.Add(TreeCostID)
        GroupControl1.Controls.Add(TreeCostName)
        GroupControl1.Controls.Add(LabelControl27)
        GroupControl1.Controls.Add(TreeID)
        GroupControl1.Controls.Add(LabelControl5)
        GroupControl1.Controls.Add(TreeName)
        GroupControl1.Controls.Add(ToDate)
        GroupControl1.Controls.Add(LabelControl2)
        GroupControl1.Controls.Add(FromDate)
        GroupControl1.Controls.Add(LabelControl7)
        GroupControl1.Dock = DockStyle.Right
        GroupControl1.Location = New Point(106, 0)
        GroupControl1.Name = "GroupControl1"
        GroupControl1.Size = New Size(955, 124)
        GroupControl1.TabIndex = 1
        GroupControl1.Text = "بيانات الـحسـاب"
        ' 
        ' TreeGroup
        ' 
        TreeGroup.Location = New Point(746, 92)
        TreeGroup.Margin = New Padding(3, 2, 3, 2)
        TreeGroup.Name = "TreeGroup"
        TreeGroup.Properties.Appearance.Options.UseFont = True
        TreeGroup.Properties.Appearance.Options.UseTextOptions = True
        TreeGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        TreeGroup.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeGroup.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeGroup.Size = New Size(127, 22)
        TreeGroup.TabIndex = 181
        TreeGroup.Tag = "المجموعة"
        ' 
        ' LabelControl15
        ' 
        LabelControl15.Location = New Point(879, 97)
        LabelControl15.Name = "LabelControl15"
        LabelControl15.Size = New Size(49, 13)
        LabelControl15.TabIndex = 180
        LabelControl15.Text = "المجموعة :"
        ' 
        ' LabelControl4
        ' 
        LabelControl4.Location = New Point(370, 68)
        LabelControl4.Margin = New Padding(3, 2, 3, 2)
        LabelControl4.Name = "LabelControl4"
        LabelControl4.Size = New Size(41, 13)
        LabelControl4.TabIndex = 35
        LabelControl4.Text = "الـعـملـة :"
        ' 
        ' CurrID
        ' 
        CurrID.EnterMoveNextControl = True
        CurrID.Location = New Point(353, 63)
        CurrID.Margin = New Padding(9, 8, 9, 8)
        CurrID.Name = "CurrID"
        CurrID.Properties.ReadOnly = True
        CurrID.Size = New Size(12, 22)
        CurrID.TabIndex = 36
        CurrID.TabStop = False
        CurrID.ToolTip = "رقم العملية"
        CurrID.Visible = False
        ' 
        ' CurrName
        ' 
        CurrName.EditValue = "الدينار"
        CurrName.EnterMoveNextControl = True
        CurrName.Location = New Point(149, 63)
        CurrName.Margin = New Padding(3, 2, 3, 2)
        CurrName.Name = "CurrName"
        CurrName.Properties.Appearance.Options.UseTextOptions = True
        CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CurrName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CurrName.RightToLeft = RightToLeft.Yes
        CurrName.Size = New Size(216, 22)
        CurrName.TabIndex = 37
        CurrName.Tag = "*"
        ' 
        ' LabelControl6
        ' 
        LabelControl6.Location = New Point(491, 68)
        LabelControl6.Margin = New Padding(3, 2, 3, 2)
        LabelControl6.Name = "LabelControl6"
        LabelControl6.Size = New Size(54, 13)
        LabelControl6.TabIndex = 34
        LabelControl6.Text = "عدد الأيــام :"
        ' 
        ' DayNumber
        ' 
        DayNumber.EnterMoveNextControl = True
        DayNumber.Location = New Point(417, 63)
        DayNumber.Margin = New Padding(3, 2, 3, 2)
        DayNumber.Name = "DayNumber"
        DayNumber.Properties.Appearance.Options.UseTextOptions = True
        DayNumber.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DayNumber.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DayNumber.RightToLeft = RightToLeft.No
        DayNumber.Size = New Size(69, 22)
        DayNumber.TabIndex = 33
        ' 
        ' ShowZeroMelsavel
        ' 
        ShowZeroMelsavel.EditValue = True
        ShowZeroMelsavel.Location = New Point(6, 64)
        ShowZeroMelsavel.Margin = New Padding(3, 2, 3, 2)
        ShowZeroMelsavel.Name = "ShowZeroMelsavel"
        ShowZeroMelsavel.Properties.AutoWidth = True
        ShowZeroMelsavel.Properties.Caption = "عرض الحسابات الصفرية"
        ShowZeroMelsavel.Size = New Size(137, 20)
        ShowZeroMelsavel.TabIndex = 32
        ' 
        ' LabelControl3
        ' 
        LabelControl3.Appearance.Options.UseFont = True
        LabelControl3.Location = New Point(112, 38)
        LabelControl3.Margin = New Padding(3, 2, 3, 2)
        LabelControl3.Name = "LabelControl3"
        LabelControl3.Size = New Size(31, 13)
        LabelControl3.TabIndex = 31
        LabelControl3.Text = "عرض :"
        ' 
        ' HesabType
        ' 
        HesabType.EditValue = "الـكـل"
        HesabType.Location = New Point(12, 33)
        HesabType.Margin = New Padding(3, 2, 3, 2)
        HesabType.Name = "HesabType"
        HesabType.Properties.Appearance.Options.UseTextOptions = True
        HesabType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        HesabType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        HesabType.Properties.Items.AddRange(New Object() {"الـكـل", "مدين/عليه", "دائــن/له"})
        HesabType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HesabType.Size = New Size(94, 22)
        HesabType.TabIndex = 30
        ' 
        ' TreeCostID
        ' 
        TreeCostID.EnterMoveNextControl = True
        TreeCostID.Location = New Point(474, 33)
        TreeCostID.Margin = New Padding(9, 8, 9, 8)
        TreeCostID.Name = "TreeCostID"
        TreeCostID.Properties.ReadOnly = True
        TreeCostID.Size = New Size(12, 22)
        TreeCostID.TabIndex = 28
        TreeCostID.TabStop = False
        TreeCostID.ToolTip = "رقم العملية"
        TreeCostID.Visible = False
        ' 
        ' LabelProject
        ' 
        LabelProject.Location = New Point(491, 97)
        LabelProject.Name = "LabelProject"
        LabelProject.Size = New Size(47, 13)
        LabelProject.TabIndex = 90
        LabelProject.Text = "المشروع :"
        LabelProject.Visible = False
        ' 
        ' LabelBranch
        ' 
        LabelBranch.Location = New Point(705, 97)
        LabelBranch.Name = "LabelBranch"
        LabelBranch.Size = New Size(32, 13)
        LabelBranch.TabIndex = 195
        LabelBranch.Text = "الفرع :"
        LabelBranch.Visible = False
        ' 
        ' BranchName
        ' 
        BranchName.Location = New Point(559, 92)
        BranchName.Margin = New Padding(3, 2, 3, 2)
        BranchName.Name = "BranchName"
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchName.RightToLeft = RightToLeft.Yes
        BranchName.Size = New Size(140, 22)
        BranchName.TabIndex = 196
        BranchName.TabStop = False
        BranchName.ToolTip = "الافتراضي فرع العمل؛ مسح الاختيار يعرض الفروع المسموحة"
        BranchName.Visible = False
        ' 
        ' BranchID
        ' 
        BranchID.EnterMoveNextControl = True
        BranchID.Location = New Point(687, 92)
        BranchID.Margin = New Padding(9, 8, 9, 8)
        BranchID.Name = "BranchID"
        BranchID.Properties.ReadOnly = True
        BranchID.Size = New Size(12, 22)
        BranchID.TabIndex = 197
        BranchID.TabStop = False
        BranchID.Visible = False
        ' 
        ' ProjectName
        ' 
        ProjectName.Location = New Point(149, 92)
        ProjectName.Margin = New Padding(3, 2, 3, 2)
        ProjectName.Name = "ProjectName"
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProjectName.RightToLeft = RightToLeft.Yes
        ProjectName.Size = New Size(337, 22)
        ProjectName.TabIndex = 91
        ProjectName.TabStop = False
        ProjectName.ToolTip = "المشروع"
        ProjectName.Visible = False
        ' 
        ' ProjectID
        ' 
        ProjectID.EnterMoveNextControl = True
        ProjectID.Location = New Point(474, 92)
        ProjectID.Margin = New Padding(9, 8, 9, 8)
        ProjectID.Name = "ProjectID"
        ProjectID.Properties.ReadOnly = True
        ProjectID.Size = New Size(12, 22)
        ProjectID.TabIndex = 92
        ProjectID.TabStop = False
        ProjectID.Visible = False
        ' 
        ' TreeCostName
        ' 
        TreeCostName.EnterMoveNextControl = True
        TreeCostName.Location = New Point(149, 33)
        TreeCostName.Margin = New Padding(3, 2, 3, 2)
        TreeCostName.Name = "TreeCostName"
        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeCostName.RightToLeft = RightToLeft.Yes
        TreeCostName.Size = New Size(337, 22)
        TreeCostName.TabIndex = 29
        TreeCostName.TabStop = False
        TreeCostName.Tag = "*"
        ' 
        ' LabelControl27
        ' 
        LabelControl27.Location = New Point(491, 38)
        LabelControl27.Margin = New Padding(3, 2, 3, 2)
        LabelControl27.Name = "LabelControl27"
        LabelControl27.Size = New Size(63, 13)
        LabelControl27.TabIndex = 27
        LabelControl27.Text = "مركز التكلفة :"
        ' 
        ' TreeID
        ' 
        TreeID.EnterMoveNextControl = True
        TreeID.Location = New Point(861, 33)
        TreeID.Margin = New Padding(9, 8, 9, 8)
        TreeID.Name = "TreeID"
        TreeID.Properties.ReadOnly = True
        TreeID.Size = New Size(12, 22)
        TreeID.TabIndex = 1
        TreeID.TabStop = False
        TreeID.ToolTip = "رقم العملية"
        TreeID.Visible = False
        ' 
        ' LabelControl5
        ' 
        LabelControl5.Location = New Point(881, 38)
        LabelControl5.Margin = New Padding(3, 2, 3, 2)
        LabelControl5.Name = "LabelControl5"
        LabelControl5.Size = New Size(62, 13)
        LabelControl5.TabIndex = 0
        LabelControl5.Text = "اسم الحساب :"
        ' 
        ' TreeName
        ' 
        TreeName.EnterMoveNextControl = True
        TreeName.Location = New Point(559, 33)
        TreeName.Margin = New Padding(3, 2, 3, 2)
        TreeName.Name = "TreeName"
        TreeName.Properties.Appearance.Options.UseTextOptions = True
        TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeName.RightToLeft = RightToLeft.Yes
        TreeName.Size = New Size(314, 22)
        TreeName.TabIndex = 2
        TreeName.TabStop = False
        TreeName.Tag = "*"
        ' 
        ' ToDate
        ' 
        ToDate.EditValue = Nothing
        ToDate.EnterMoveNextControl = True
        ToDate.Location = New Point(559, 63)
        ToDate.Name = "ToDate"
        ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ToDate.Size = New Size(127, 22)
        ToDate.TabIndex = 6
        ' 
        ' LabelControl2
        ' 
        LabelControl2.Location = New Point(692, 68)
        LabelControl2.Margin = New Padding(3, 2, 3, 2)
        LabelControl2.Name = "LabelControl2"
        LabelControl2.Size = New Size(48, 13)
        LabelControl2.TabIndex = 5
        LabelControl2.Text = "إلى تاريخ :"
        ' 
        ' FromDate
        ' 
        FromDate.EditValue = Nothing
        FromDate.EnterMoveNextControl = True
        FromDate.Location = New Point(746, 63)
        FromDate.Name = "FromDate"
        FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        FromDate.Size = New Size(127, 22)
        FromDate.TabIndex = 4
        ' 
        ' LabelControl7
        ' 
        LabelControl7.Location = New Point(881, 68)
        LabelControl7.Margin = New Padding(3, 2, 3, 2)
        LabelControl7.Name = "LabelControl7"
        LabelControl7.Size = New Size(45, 13)
        LabelControl7.TabIndex = 3
        LabelControl7.Text = "من تاريخ :"
        ' 
        ' GridControl1
        ' 
        GridControl1.Dock = DockStyle.Fill
        GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridControl1.EmbeddedNavigator.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Location = New Point(0, 124)
        GridControl1.MainView = GridView1
        GridControl1.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Name = "GridControl1"
        GridControl1.Size = New Size(1061, 544)
        GridControl1.TabIndex = 0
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
        GridView1.AppearancePrint.EvenRow.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        GridView1.AppearancePrint.FilterPanel.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        GridView1.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.GroupFooter.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.GroupRow.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        GridView1.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView1.AppearancePrint.Lines.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.Lines.Options.UseFont = True
        GridView1.AppearancePrint.OddRow.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.OddRow.Options.UseFont = True
        GridView1.AppearancePrint.Preview.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.Preview.Options.UseFont = True
        GridView1.AppearancePrint.Row.Font = New Font("Segoe UI", 8F)
        GridView1.AppearancePrint.Row.Options.UseFont = True
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colTreeID, colTreeNum, colTreeParentName, colTreeName, colCurrName, colTreeMelsavel, colOtherBalances, colMobileNo, colTreeNote, colHarakaMa, colHarakaDa, ColMelsavelMa, ColMelsavelDa, colBalanceStatus, colTreeDisplayName})
        GridView1.CustomizationFormBounds = New Rectangle(0, 418, 200, 243)
        GridView1.DetailHeight = 267
        GridView1.FixedLineWidth = 1
        GridView1.GridControl = GridControl1
        GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        GridView1.Name = "GridView1"
        GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.ReadOnly = True
        GridView1.OptionsPrint.PrintGroupFooter = False
        GridView1.OptionsView.ShowViewCaption = True
        GridView1.OptionsPrint.PrintVertLines = False
        GridView1.OptionsView.ShowAutoFilterRow = True
        GridView1.OptionsView.ShowFooter = True
        ' 
        ' colBalanceStatus
        ' 
        colBalanceStatus.Name = "colBalanceStatus"
        colBalanceStatus.MinWidth = 90
        colBalanceStatus.FieldName = "BalanceStatus"
        colBalanceStatus.Caption = "حالة الرصيد"
        colBalanceStatus.AppearanceCell.Options.UseTextOptions = True
        colBalanceStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colBalanceStatus.AppearanceHeader.Options.UseTextOptions = True
        colBalanceStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colBalanceStatus.OptionsColumn.AllowEdit = False
        colBalanceStatus.OptionsColumn.Printable = DevExpress.Utils.DefaultBoolean.False
        colBalanceStatus.OptionsFilter.AllowFilter = False
        ' 
        ' colTreeDisplayName
        ' 
        colTreeDisplayName.Name = "colTreeDisplayName"
        colTreeDisplayName.FieldName = "TreeDisplayName"
        colTreeDisplayName.Caption = "اسم الحساب"
        colTreeDisplayName.UnboundType = DevExpress.Data.UnboundColumnType.String
        colTreeDisplayName.AppearanceCell.Options.UseTextOptions = True
        colTreeDisplayName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeDisplayName.AppearanceHeader.Options.UseTextOptions = True
        colTreeDisplayName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeDisplayName.OptionsColumn.AllowEdit = False
        colTreeDisplayName.OptionsColumn.AllowFocus = False
        colTreeDisplayName.OptionsColumn.ReadOnly = True
        colTreeDisplayName.MinWidth = 90
        colTreeDisplayName.Width = 280
        colTreeDisplayName.Visible = True
        colTreeDisplayName.VisibleIndex = 0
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
        colTreeID.MinWidth = 17
        colTreeID.Name = "colTreeID"
        colTreeID.OptionsColumn.AllowEdit = False
        colTreeID.OptionsColumn.AllowFocus = False
        colTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTreeID.OptionsColumn.AllowShowHide = False
        colTreeID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colTreeID.OptionsColumn.ReadOnly = True
        colTreeID.Width = 60
        ' 
        ' colTreeNum
        ' 
        colTreeNum.AppearanceCell.Options.UseTextOptions = True
        colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeNum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeNum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeNum.Caption = "رقم الحساب"
        colTreeNum.FieldName = "TreeNum"
        colTreeNum.MinWidth = 90
        colTreeNum.Name = "colTreeNum"
        colTreeNum.OptionsColumn.AllowFocus = False
        colTreeNum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.True
        colTreeNum.OptionsColumn.ReadOnly = True
        colTreeNum.Width = 71
        ' 
        ' colTreeParentName
        ' 
        colTreeParentName.AppearanceCell.Options.UseTextOptions = True
        colTreeParentName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeParentName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeParentName.AppearanceHeader.Options.UseTextOptions = True
        colTreeParentName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeParentName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeParentName.Caption = "الحساب الرئيسي"
        colTreeParentName.FieldName = "TreeParentName"
        colTreeParentName.MinWidth = 90
        colTreeParentName.Name = "colTreeParentName"
        colTreeParentName.OptionsColumn.AllowFocus = False
        colTreeParentName.OptionsColumn.ReadOnly = True
        colTreeParentName.Width = 87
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
        colTreeName.MinWidth = 90
        colTreeName.Name = "colTreeName"
        colTreeName.OptionsColumn.AllowFocus = False
        colTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTreeName.OptionsColumn.ReadOnly = True
        colTreeName.Width = 167
        ' 
        ' colOtherBalances
        ' 
        colOtherBalances.AppearanceCell.ForeColor = SystemColors.GrayText
        colOtherBalances.AppearanceCell.Options.UseForeColor = True
        colOtherBalances.AppearanceCell.Options.UseTextOptions = True
        colOtherBalances.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOtherBalances.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOtherBalances.AppearanceHeader.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        colOtherBalances.AppearanceHeader.Options.UseFont = True
        colOtherBalances.AppearanceHeader.Options.UseTextOptions = True
        colOtherBalances.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colOtherBalances.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colOtherBalances.Caption = "أرصدة أخرى"
        colOtherBalances.FieldName = "__OtherBalances"
        colOtherBalances.MinWidth = 90
        colOtherBalances.Name = "colOtherBalances"
        colOtherBalances.OptionsColumn.AllowEdit = False
        colOtherBalances.OptionsColumn.AllowFocus = False
        colOtherBalances.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colOtherBalances.OptionsColumn.ReadOnly = True
        colOtherBalances.ToolTip = "لهذا الحساب رصيد آخر خارج المعروض: فرع آخر أو عملة أخرى أو مشروع أو مركز تكلفة"
        colOtherBalances.Width = 110
        ' 
        ' colTreeMelsavel
        ' 
        colTreeMelsavel.AppearanceCell.Font = New Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        colTreeMelsavel.AppearanceCell.Options.UseFont = True
        colTreeMelsavel.AppearanceCell.Options.UseTextOptions = True
        colTreeMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeMelsavel.AppearanceHeader.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        colTreeMelsavel.AppearanceHeader.Options.UseFont = True
        colTreeMelsavel.AppearanceHeader.Options.UseTextOptions = True
        colTreeMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeMelsavel.Caption = "الرصيد"
        colTreeMelsavel.FieldName = "TreeMelsavel"
        colTreeMelsavel.MinWidth = 90
        colTreeMelsavel.Name = "colTreeMelsavel"
        colTreeMelsavel.OptionsColumn.AllowFocus = False
        colTreeMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTreeMelsavel.OptionsColumn.ReadOnly = True
        colTreeMelsavel.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TreeMelsavel", "{0:N3}")})
        colTreeMelsavel.Visible = True
        colTreeMelsavel.VisibleIndex = 3
        colTreeMelsavel.Width = 110
        ' 
        ' colMobileNo
        ' 
        colMobileNo.AppearanceCell.Options.UseTextOptions = True
        colMobileNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colMobileNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colMobileNo.AppearanceHeader.Options.UseTextOptions = True
        colMobileNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colMobileNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colMobileNo.Caption = "رقم الهاتف"
        colMobileNo.FieldName = "MobileNo"
        colMobileNo.MinWidth = 90
        colMobileNo.Name = "colMobileNo"
        colMobileNo.OptionsColumn.AllowFocus = False
        colMobileNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colMobileNo.OptionsColumn.ReadOnly = True
        colMobileNo.Visible = True
        colMobileNo.VisibleIndex = 5
        colMobileNo.Width = 120
        ' 
        ' colTreeNote
        ' 
        colTreeNote.AppearanceCell.Options.UseTextOptions = True
        colTreeNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeNote.AppearanceHeader.Options.UseTextOptions = True
        colTreeNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeNote.Caption = "ملاحظات"
        colTreeNote.FieldName = "TreeNote"
        colTreeNote.MinWidth = 90
        colTreeNote.Name = "colTreeNote"
        colTreeNote.OptionsColumn.AllowFocus = False
        colTreeNote.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTreeNote.OptionsColumn.ReadOnly = True
        colTreeNote.Visible = True
        colTreeNote.VisibleIndex = 6
        colTreeNote.Width = 200
        ' 
        ' colHarakaMa
        ' 
        colHarakaMa.AppearanceCell.Options.UseTextOptions = True
        colHarakaMa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colHarakaMa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colHarakaMa.AppearanceHeader.Options.UseTextOptions = True
        colHarakaMa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colHarakaMa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colHarakaMa.Caption = "الحركة - مدين"
        colHarakaMa.FieldName = "HarakaMa"
        colHarakaMa.MinWidth = 90
        colHarakaMa.Name = "colHarakaMa"
        colHarakaMa.OptionsColumn.AllowFocus = False
        colHarakaMa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colHarakaMa.OptionsColumn.ReadOnly = True
        colHarakaMa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "HarakaMa", "{0:N3}")})
        colHarakaMa.Visible = True
        colHarakaMa.VisibleIndex = 1
        colHarakaMa.Width = 110
        ' 
        ' colHarakaDa
        ' 
        colHarakaDa.AppearanceCell.Options.UseTextOptions = True
        colHarakaDa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colHarakaDa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colHarakaDa.AppearanceHeader.Options.UseTextOptions = True
        colHarakaDa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colHarakaDa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colHarakaDa.Caption = "الحركة - دائن"
        colHarakaDa.FieldName = "HarakaDa"
        colHarakaDa.MinWidth = 90
        colHarakaDa.Name = "colHarakaDa"
        colHarakaDa.OptionsColumn.AllowFocus = False
        colHarakaDa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colHarakaDa.OptionsColumn.ReadOnly = True
        colHarakaDa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "HarakaDa", "{0:N3}")})
        colHarakaDa.Visible = True
        colHarakaDa.VisibleIndex = 2
        colHarakaDa.Width = 110
        ' 
        ' ColMelsavelMa
        ' 
        ColMelsavelMa.AppearanceCell.Options.UseTextOptions = True
        ColMelsavelMa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColMelsavelMa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColMelsavelMa.AppearanceHeader.Options.UseTextOptions = True
        ColMelsavelMa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColMelsavelMa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColMelsavelMa.Caption = "الرصيد - مدين"
        ColMelsavelMa.FieldName = "MelsavelMa"
        ColMelsavelMa.MinWidth = 90
        ColMelsavelMa.Name = "ColMelsavelMa"
        ColMelsavelMa.OptionsColumn.AllowFocus = False
        ColMelsavelMa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        ColMelsavelMa.OptionsColumn.ReadOnly = True
        ColMelsavelMa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MelsavelMa", "{0:N3}")})
        ColMelsavelMa.Width = 90
        ' 
        ' ColMelsavelDa
        ' 
        ColMelsavelDa.AppearanceCell.Options.UseTextOptions = True
        ColMelsavelDa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColMelsavelDa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColMelsavelDa.AppearanceHeader.Options.UseTextOptions = True
        ColMelsavelDa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColMelsavelDa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColMelsavelDa.Caption = "الرصيد - دائن"
        ColMelsavelDa.FieldName = "MelsavelDa"
        ColMelsavelDa.MinWidth = 90
        ColMelsavelDa.Name = "ColMelsavelDa"
        ColMelsavelDa.OptionsColumn.AllowFocus = False
        ColMelsavelDa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        ColMelsavelDa.OptionsColumn.ReadOnly = True
        ColMelsavelDa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MelsavelDa", "{0:N3}")})
        ColMelsavelDa.Width = 90
        ' 
        ' PanelControl1
        ' 
        PanelControl1.Controls.Add(BtnSendWhatsApp)
        PanelControl1.Controls.Add(BtnSendSMS)
        PanelControl1.Controls.Add(GroupInVisibleField)
        PanelControl1.Controls.Add(BtnPrint)
        PanelControl1.Controls.Add(BtnNew)
        PanelControl1.Controls.Add(BtnSearch)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.Location = New Point(0, 668)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(1061, 45)
        PanelControl1.TabIndex = 8
        ' 
        ' BtnSendWhatsApp
        ' 
        BtnSendWhatsApp.Dock = DockStyle.Right
        BtnSendWhatsApp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSendWhatsApp.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("SilaWhatsAppSvg")))))
        BtnSendWhatsApp.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnSendWhatsApp.Location = New Point(804, 2)
        BtnSendWhatsApp.Name = "BtnSendWhatsApp"
        BtnSendWhatsApp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSendWhatsApp.Size = New Size(51, 41)
        BtnSendWhatsApp.TabIndex = 7
        BtnSendWhatsApp.TabStop = False
        BtnSendWhatsApp.ToolTip = "إضافة مطالبة الديون للحسابات والأرصدة المعروضة إلى قائمة واتساب"
        ' 
        ' BtnSendSMS
        ' 
        BtnSendSMS.Dock = DockStyle.Right
        BtnSendSMS.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSendSMS.ImageOptions.SvgImage = CType(resources.GetObject("BtnSendSMS.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSendSMS.Location = New Point(855, 2)
        BtnSendSMS.Name = "BtnSendSMS"
        BtnSendSMS.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSendSMS.Size = New Size(51, 41)
        BtnSendSMS.TabIndex = 6
        BtnSendSMS.TabStop = False
        BtnSendSMS.ToolTip = "ارسالة مطالبة بالديون SMS للحسابات والأرصدة المعروضة"
        ' 
        ' GroupInVisibleField
        ' 
        GroupInVisibleField.Controls.Add(TreeParentNum)
        GroupInVisibleField.Controls.Add(TreeLevel)
        GroupInVisibleField.Controls.Add(TreeParentLevel)
        GroupInVisibleField.Controls.Add(TreeParentID)
        GroupInVisibleField.Dock = DockStyle.Left
        GroupInVisibleField.Location = New Point(2, 2)
        GroupInVisibleField.Name = "GroupInVisibleField"
        GroupInVisibleField.ShowCaption = False
        GroupInVisibleField.Size = New Size(198, 41)
        GroupInVisibleField.TabIndex = 5
        GroupInVisibleField.Visible = False
        ' 
        ' TreeParentNum
        ' 
        TreeParentNum.EnterMoveNextControl = True
        TreeParentNum.Location = New Point(9, 8)
        TreeParentNum.Margin = New Padding(9, 8, 9, 8)
        TreeParentNum.Name = "TreeParentNum"
        TreeParentNum.Properties.ReadOnly = True
        TreeParentNum.Size = New Size(36, 22)
        TreeParentNum.TabIndex = 5
        TreeParentNum.TabStop = False
        TreeParentNum.Tag = "CLEAR"
        TreeParentNum.ToolTip = "TreeParentNum"
        ' 
        ' TreeLevel
        ' 
        TreeLevel.EnterMoveNextControl = True
        TreeLevel.Location = New Point(118, 8)
        TreeLevel.Margin = New Padding(9, 8, 9, 8)
        TreeLevel.Name = "TreeLevel"
        TreeLevel.Properties.ReadOnly = True
        TreeLevel.Size = New Size(36, 22)
        TreeLevel.TabIndex = 3
        TreeLevel.TabStop = False
        TreeLevel.Tag = "CLEAR"
        TreeLevel.ToolTip = "ParentTreeLevel"
        ' 
        ' TreeParentLevel
        ' 
        TreeParentLevel.EnterMoveNextControl = True
        TreeParentLevel.Location = New Point(82, 8)
        TreeParentLevel.Margin = New Padding(9, 8, 9, 8)
        TreeParentLevel.Name = "TreeParentLevel"
        TreeParentLevel.Properties.ReadOnly = True
        TreeParentLevel.Size = New Size(36, 22)
        TreeParentLevel.TabIndex = 3
        TreeParentLevel.TabStop = False
        TreeParentLevel.Tag = "CLEAR"
        TreeParentLevel.ToolTip = "ParentTreeLevel"
        ' 
        ' TreeParentID
        ' 
        TreeParentID.EnterMoveNextControl = True
        TreeParentID.Location = New Point(45, 8)
        TreeParentID.Margin = New Padding(9, 8, 9, 8)
        TreeParentID.Name = "TreeParentID"
        TreeParentID.Properties.ReadOnly = True
        TreeParentID.Size = New Size(36, 22)
        TreeParentID.TabIndex = 4
        TreeParentID.TabStop = False
        TreeParentID.Tag = "CLEAR"
        TreeParentID.ToolTip = "TreeParentID"
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(906, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.TabIndex = 2
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F12)"
        ' 
        ' BtnNew
        ' 
        BtnNew.Dock = DockStyle.Right
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNew.Location = New Point(957, 2)
        BtnNew.Name = "BtnNew"
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.Size = New Size(51, 41)
        BtnNew.TabIndex = 1
        BtnNew.TabStop = False
        BtnNew.ToolTip = "جديد (F1)"
        ' 
        ' BtnSearch
        ' 
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearch.Location = New Point(1008, 2)
        BtnSearch.Name = "BtnSearch"
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.Size = New Size(51, 41)
        BtnSearch.TabIndex = 0
        BtnSearch.ToolTip = "البـحـث (F11)"
        ' 
        ' colCurrName
        ' 
        colCurrName.AppearanceCell.Options.UseTextOptions = True
        colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrName.AppearanceHeader.Options.UseTextOptions = True
        colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrName.Caption = "العملة"
        colCurrName.FieldName = "CurrName"
        colCurrName.MinWidth = 90
        colCurrName.Name = "colCurrName"
        colCurrName.Width = 90
        colCurrName.OptionsColumn.AllowFocus = False
        colCurrName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colCurrName.OptionsColumn.ReadOnly = True
        colCurrName.Visible = True
        colCurrName.VisibleIndex = 4
        ' 
        ' FrmTreeMelsavel
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1061, 713)
        Controls.Add(GridControl1)
        Controls.Add(SidePanelTop)
        Controls.Add(PanelControl1)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmTreeMelsavel"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        StartPosition = FormStartPosition.CenterScreen
        Tag = "الحسابات"
        Text = "تقرير أرصدة الحساب"
        CType(BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        SidePanelTop.ResumeLayout(False)
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        GroupControl1.PerformLayout()
        CType(TreeGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DayNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ShowZeroMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(HesabType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        CType(GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        GroupInVisibleField.ResumeLayout(False)
        CType(TreeParentNum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeParentLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeParentID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportSectionContext = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeGroup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutHesabType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCurrName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutDayNumber = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShowZeroMelsavel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutHesabType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutCurrName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutDayNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutShowZeroMelsavel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        ' ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        ' ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 40},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 22}})
        '
        ' ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333},
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333},
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 33.3333},
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Absolute, .Width = 140}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34}})
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 0
        Me.FromDate.TabStop = True
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FromDate.ToolTip = "من تاريخ"
        Me.FromDate.Visible = True
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 1
        Me.ToDate.TabStop = True
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ToDate.Visible = True
        Me.ReportFilterLayout.Controls.Add(Me.TreeName)
        Me.TreeName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeName.TabIndex = 2
        Me.TreeName.TabStop = True
        Me.ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        Me.ReportLayoutTreeName.Control = Me.TreeName
        Me.ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Text = "اسم الحساب :"
        Me.ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeName.TextToControlDistance = 6
        Me.ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeName.TextSize = New Size(80, 18)
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.TreeName.ToolTip = "اسم الحساب"
        Me.TreeName.Visible = True
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {
            Me.ReportLayoutFromDate,
            Me.ReportLayoutToDate,
            Me.ReportLayoutTreeName,
            Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {
            Me.ReportQuickFilters,
            Me.ReportLayoutSummary})
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "بيانات الحساب"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34}})
        Me.ReportDrawerLayout.Controls.Add(Me.TreeGroup)
        Me.TreeGroup.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeGroup.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeGroup.TabIndex = 0
        Me.TreeGroup.TabStop = True
        Me.ReportLayoutTreeGroup.Name = "ReportLayoutTreeGroup"
        Me.ReportLayoutTreeGroup.Control = Me.TreeGroup
        Me.ReportLayoutTreeGroup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeGroup.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeGroup.MinSize = New Size(80, 34)
        Me.ReportLayoutTreeGroup.MaxSize = New Size(0, 34)
        Me.ReportLayoutTreeGroup.Text = "المجموعة :"
        Me.ReportLayoutTreeGroup.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeGroup.TextToControlDistance = 6
        Me.ReportLayoutTreeGroup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeGroup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeGroup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeGroup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeGroup.TextSize = New Size(88, 18)
        Me.TreeGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeGroup.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTreeGroup.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeGroup.ToolTip = "المجموعة"
        Me.TreeGroup.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.HesabType)
        Me.HesabType.Dock = System.Windows.Forms.DockStyle.None
        Me.HesabType.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HesabType.TabIndex = 1
        Me.HesabType.TabStop = True
        Me.ReportLayoutHesabType.Name = "ReportLayoutHesabType"
        Me.ReportLayoutHesabType.Control = Me.HesabType
        Me.ReportLayoutHesabType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutHesabType.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutHesabType.MinSize = New Size(80, 34)
        Me.ReportLayoutHesabType.MaxSize = New Size(0, 34)
        Me.ReportLayoutHesabType.Text = "عرض :"
        Me.ReportLayoutHesabType.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutHesabType.TextToControlDistance = 6
        Me.ReportLayoutHesabType.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutHesabType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutHesabType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutHesabType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutHesabType.TextSize = New Size(88, 18)
        Me.HesabType.Properties.Appearance.Options.UseTextOptions = True
        Me.HesabType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.HesabType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutHesabType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutHesabType.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutHesabType.OptionsTableLayoutItem.ColumnIndex = 0
        Me.HesabType.ToolTip = "عرض"
        Me.HesabType.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.CurrName)
        Me.CurrName.Dock = System.Windows.Forms.DockStyle.None
        Me.CurrName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CurrName.TabIndex = 2
        Me.CurrName.TabStop = True
        Me.ReportLayoutCurrName.Name = "ReportLayoutCurrName"
        Me.ReportLayoutCurrName.Control = Me.CurrName
        Me.ReportLayoutCurrName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCurrName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutCurrName.MinSize = New Size(80, 34)
        Me.ReportLayoutCurrName.MaxSize = New Size(0, 34)
        Me.ReportLayoutCurrName.Text = "العملة :"
        Me.ReportLayoutCurrName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutCurrName.TextToControlDistance = 6
        Me.ReportLayoutCurrName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutCurrName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutCurrName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCurrName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutCurrName.TextSize = New Size(88, 18)
        Me.CurrName.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCurrName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutCurrName.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutCurrName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.CurrName.ToolTip = "العملة"
        Me.CurrName.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.DayNumber)
        Me.DayNumber.Dock = System.Windows.Forms.DockStyle.None
        Me.DayNumber.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DayNumber.TabIndex = 3
        Me.DayNumber.TabStop = True
        Me.ReportLayoutDayNumber.Name = "ReportLayoutDayNumber"
        Me.ReportLayoutDayNumber.Control = Me.DayNumber
        Me.ReportLayoutDayNumber.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDayNumber.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutDayNumber.MinSize = New Size(80, 34)
        Me.ReportLayoutDayNumber.MaxSize = New Size(0, 34)
        Me.ReportLayoutDayNumber.Text = "عدد الأيام :"
        Me.ReportLayoutDayNumber.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutDayNumber.TextToControlDistance = 6
        Me.ReportLayoutDayNumber.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutDayNumber.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutDayNumber.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDayNumber.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutDayNumber.TextSize = New Size(88, 18)
        Me.DayNumber.Properties.Appearance.Options.UseTextOptions = True
        Me.DayNumber.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DayNumber.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutDayNumber.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutDayNumber.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutDayNumber.OptionsTableLayoutItem.ColumnIndex = 0
        Me.DayNumber.ToolTip = "عدد الأيام"
        Me.DayNumber.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.ShowZeroMelsavel)
        Me.ShowZeroMelsavel.Dock = System.Windows.Forms.DockStyle.None
        Me.ShowZeroMelsavel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ShowZeroMelsavel.TabIndex = 4
        Me.ShowZeroMelsavel.TabStop = True
        Me.ReportLayoutShowZeroMelsavel.Name = "ReportLayoutShowZeroMelsavel"
        Me.ReportLayoutShowZeroMelsavel.Control = Me.ShowZeroMelsavel
        Me.ReportLayoutShowZeroMelsavel.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutShowZeroMelsavel.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutShowZeroMelsavel.MinSize = New Size(80, 34)
        Me.ReportLayoutShowZeroMelsavel.MaxSize = New Size(0, 34)
        Me.ReportLayoutShowZeroMelsavel.Text = "عرض الحسابات الصفرية :"
        Me.ReportLayoutShowZeroMelsavel.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutShowZeroMelsavel.TextVisible = False
        Me.ShowZeroMelsavel.RightToLeft = RightToLeft.Yes
        Me.ShowZeroMelsavel.Properties.Caption = "عرض الحسابات الصفرية"
        Me.ShowZeroMelsavel.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowZeroMelsavel.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowZeroMelsavel.Properties.AutoWidth = False
        Me.ReportLayoutShowZeroMelsavel.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutShowZeroMelsavel.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutShowZeroMelsavel.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ShowZeroMelsavel.ToolTip = "عرض الحسابات الصفرية"
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {
            Me.ReportLayoutTreeGroup,
            Me.ReportLayoutHesabType,
            Me.ReportLayoutCurrName,
            Me.ReportLayoutDayNumber,
            Me.ReportLayoutShowZeroMelsavel})
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {
            New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.AutoSize, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.AutoSize, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.AutoSize, .Height = 34},
            New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.AutoSize, .Height = 34}})
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "سياق الحركة"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionContext.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeCostName.TabIndex = 5
        Me.TreeCostName.TabStop = True
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeCostName.TextToControlDistance = 6
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeCostName.TextSize = New Size(88, 18)
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        Me.TreeCostName.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.ProjectName)
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProjectName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ProjectName.TabIndex = 6
        Me.ProjectName.TabStop = True
        Me.ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        Me.ReportLayoutProjectName.Control = Me.ProjectName
        Me.ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutProjectName.MinSize = New Size(80, 34)
        Me.ReportLayoutProjectName.MaxSize = New Size(0, 34)
        Me.ReportLayoutProjectName.Text = "المشروع :"
        Me.ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutProjectName.TextToControlDistance = 6
        Me.ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutProjectName.TextSize = New Size(88, 18)
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ProjectName.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BranchName.TabIndex = 7
        Me.BranchName.TabStop = True
        Me.ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        Me.ReportLayoutBranchName.Control = Me.BranchName
        Me.ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutBranchName.MinSize = New Size(80, 34)
        Me.ReportLayoutBranchName.MaxSize = New Size(0, 34)
        Me.ReportLayoutBranchName.Text = "الفرع :"
        Me.ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutBranchName.TextToControlDistance = 6
        Me.ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutBranchName.TextSize = New Size(88, 18)
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.BranchName.Visible = True
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {
            Me.ReportSectionContext,
            Me.ReportLayoutTreeCostName,
            Me.ReportLayoutProjectName,
            Me.ReportLayoutBranchName})
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New Size(360, 10)
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {
            Me.ReportPrimaryFilters,
            Me.ReportAdvancedFilters,
            Me.ReportDrawerSpace})
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = DockStyle.Top
        Me.ReportDrawerLayout.Size = New Size(360, 337)
        '
        ' ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        ' ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.ReportDrawerTitle.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        ' BtnPinReportFilters
        '
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        '
        ' ReportDrawerHeaderLayout
        '
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(System.Windows.Forms.SizeType.Percent, 100))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New RowStyle(System.Windows.Forms.SizeType.Percent, 100))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        '
        ' ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = DockStyle.Top
        Me.ReportDrawerHeader.Size = New Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        '
        ' ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = DockStyle.Left
        Me.ReportFilterDrawer.Size = New Size(384, 384)
        Me.ReportFilterDrawer.Padding = New Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        ' ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = DockStyle.Fill
        Me.ReportResultsHost.Size = New Size(840, 400)
        Me.ReportResultsHost.Padding = New Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        Me.GridControl1.Dock = DockStyle.Fill
        Me.GridControl1.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.PanelControl1.Dock = DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New Size(0, 45)
        Me.PanelControl1.MaximumSize = New Size(0, 45)
        Me.PanelControl1.Height = 45
        Me.BtnSearch.Visible = True
        Me.BtnSearch.Dock = DockStyle.Right
        Me.BtnSearch.Size = New Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث (F11)"
        Me.BtnNew.Visible = True
        Me.BtnNew.Dock = DockStyle.Right
        Me.BtnNew.Size = New Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر (F1)"
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = DockStyle.Right
        Me.BtnPrint.Size = New Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        Me.BtnSendSMS.Visible = True
        Me.BtnSendSMS.Dock = DockStyle.Right
        Me.BtnSendSMS.Size = New Size(116, 41)
        Me.BtnSendSMS.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSendSMS.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSendSMS.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.BtnSendSMS.Text = "مطالبة SMS"
        Me.BtnSendSMS.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSendSMS.ImageOptions.ImageToTextIndent = 6
        Me.BtnSendSMS.ToolTip = "مطالبة SMS"
        Me.BtnSendWhatsApp.Visible = True
        Me.BtnSendWhatsApp.Dock = DockStyle.Right
        Me.BtnSendWhatsApp.Size = New Size(128, 41)
        Me.BtnSendWhatsApp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSendWhatsApp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSendWhatsApp.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.BtnSendWhatsApp.Text = "مطالبة واتساب"
        Me.BtnSendWhatsApp.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSendWhatsApp.ImageOptions.ImageToTextIndent = 6
        Me.BtnSendWhatsApp.ToolTip = "مطالبة واتساب"
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSearch, 4)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 3)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSendSMS, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSendWhatsApp, 0)
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = DockStyle.None
        Me.SidePanelTop.Size = New Size(1, 1)
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsLayout.StoreVisualOptions = False
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.MinWidth = 70
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New Size(640, 400)
        Me.ClientSize = New Size(840, 540)
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutShowZeroMelsavel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutDayNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutCurrName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutHesabType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.PerformLayout()
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.WindowState = FormWindowState.Maximized
        ResumeLayout(False)
    End Sub

End Class
