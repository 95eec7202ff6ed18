Partial Class FrmEsalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEsalHaraka))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.ChWaitEsalOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ToEsalID = New DevExpress.XtraEditors.TextEdit()
        Me.FromEsalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShowDeleted = New DevExpress.XtraEditors.ToggleSwitch()
        Me.SheetID = New DevExpress.XtraEditors.TextEdit()
        Me.SheetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelProject = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalSaarchType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEsalID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID_ma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_ma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID_da = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_da = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalAlQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalAlkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoAlsefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoHajezType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlListName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlCityName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoHajezKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoFatoraNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoFactory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalSarfWelvezoDriverHala = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.TotalAlsafy = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalAlkhasm = New DevExpress.XtraEditors.TextEdit()
        Me.TotalTotal = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.ChWaitEsalOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToEsalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromEsalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowDeleted.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EsalSaarchType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SidePanelTop.SuspendLayout()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TotalAlsafy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAlkhasm.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalTotal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BranchID)
        Me.GroupControl1.Controls.Add(Me.BranchName)
        Me.GroupControl1.Controls.Add(Me.LabelBranch)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.ProjectName)
        Me.GroupControl1.Controls.Add(Me.LabelProject)
        Me.GroupControl1.Controls.Add(Me.ChWaitEsalOnly)
        Me.GroupControl1.Controls.Add(Me.LabelControl9)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.ToEsalID)
        Me.GroupControl1.Controls.Add(Me.FromEsalID)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl1.Controls.Add(Me.LabelControl37)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalName)
        Me.GroupControl1.Controls.Add(Me.ShowDeleted)
        Me.GroupControl1.Controls.Add(Me.SheetID)
        Me.GroupControl1.Controls.Add(Me.SheetName)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.TreeCostName)
        Me.GroupControl1.Controls.Add(Me.LabelControl27)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.EsalSaarchType)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Controls.Add(Me.ToDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.FromDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(2, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(840, 125)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الإيصال"
        '
        'ChWaitEsalOnly
        '
        Me.ChWaitEsalOnly.Location = New System.Drawing.Point(263, 94)
        Me.ChWaitEsalOnly.Name = "ChWaitEsalOnly"
        Me.ChWaitEsalOnly.Properties.AutoWidth = True
        Me.ChWaitEsalOnly.Properties.OffText = "الإيصالات المعلقة"
        Me.ChWaitEsalOnly.Properties.OnText = "الإيصالات المعلقة"
        Me.ChWaitEsalOnly.Size = New System.Drawing.Size(140, 24)
        Me.ChWaitEsalOnly.TabIndex = 28
        Me.ChWaitEsalOnly.TabStop = False
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(69, 69)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl9.TabIndex = 14
        Me.LabelControl9.Text = "إلى إيصال :"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(190, 69)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl5.TabIndex = 12
        Me.LabelControl5.Text = "من إيصال :"
        '
        'ToEsalID
        '
        Me.ToEsalID.Location = New System.Drawing.Point(9, 64)
        Me.ToEsalID.Name = "ToEsalID"
        Me.ToEsalID.Properties.Appearance.Options.UseTextOptions = True
        Me.ToEsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToEsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToEsalID.Size = New System.Drawing.Size(54, 22)
        Me.ToEsalID.TabIndex = 15
        '
        'FromEsalID
        '
        Me.FromEsalID.Location = New System.Drawing.Point(131, 64)
        Me.FromEsalID.Name = "FromEsalID"
        Me.FromEsalID.Properties.Appearance.Options.UseTextOptions = True
        Me.FromEsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromEsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromEsalID.Size = New System.Drawing.Size(51, 22)
        Me.FromEsalID.TabIndex = 13
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(733, 95)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 18
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(762, 104)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 16
        Me.LabelControl37.Text = "أمر العمل :"
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(745, 95)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 17
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(409, 95)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(348, 22)
        Me.GarmetraAmalName.TabIndex = 19
        Me.GarmetraAmalName.Tag = ""
        '
        'ShowDeleted
        '
        Me.ShowDeleted.Location = New System.Drawing.Point(125, 94)
        Me.ShowDeleted.Name = "ShowDeleted"
        Me.ShowDeleted.Properties.AutoWidth = True
        Me.ShowDeleted.Properties.OffText = "الحركة المحذوفة"
        Me.ShowDeleted.Properties.OnText = "الحركة المحذوفة"
        Me.ShowDeleted.Size = New System.Drawing.Size(132, 24)
        Me.ShowDeleted.TabIndex = 20
        Me.ShowDeleted.TabStop = False
        '
        'SheetID
        '
        Me.SheetID.Location = New System.Drawing.Point(534, 33)
        Me.SheetID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SheetID.Name = "SheetID"
        Me.SheetID.Properties.ReadOnly = True
        Me.SheetID.Size = New System.Drawing.Size(12, 22)
        Me.SheetID.TabIndex = 3
        Me.SheetID.TabStop = False
        Me.SheetID.Tag = ""
        Me.SheetID.Visible = False
        '
        'SheetName
        '
        Me.SheetName.EditValue = ""
        Me.SheetName.Location = New System.Drawing.Point(261, 33)
        Me.SheetName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SheetName.Name = "SheetName"
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SheetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.SheetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SheetName.Size = New System.Drawing.Size(285, 22)
        Me.SheetName.TabIndex = 4
        Me.SheetName.TabStop = False
        Me.SheetName.Tag = ""
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(170, 33)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 6
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'LabelProject
        '
        Me.LabelProject.Location = New System.Drawing.Point(189, 131)
        Me.LabelProject.Name = "LabelProject"
        Me.LabelProject.Size = New System.Drawing.Size(47, 13)
        Me.LabelProject.TabIndex = 90
        Me.LabelProject.Text = "المشروع :"
        Me.LabelProject.Visible = False
        '
        'LabelBranch
        '
        Me.LabelBranch.Location = New System.Drawing.Point(425, 131)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 195
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        '
        'BranchName
        '
        Me.BranchName.Location = New System.Drawing.Point(246, 126)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(173, 22)
        Me.BranchName.TabIndex = 196
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة"
        Me.BranchName.Visible = False
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(407, 126)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabIndex = 197
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        '
        'ProjectName
        '
        Me.ProjectName.Location = New System.Drawing.Point(9, 126)
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(173, 22)
        Me.ProjectName.TabIndex = 91
        Me.ProjectName.TabStop = False
        Me.ProjectName.ToolTip = "المشروع"
        Me.ProjectName.Visible = False
        '
        'ProjectID
        '
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(170, 126)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabIndex = 92
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(9, 33)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(173, 22)
        Me.TreeCostName.TabIndex = 7
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(189, 38)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 5
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(552, 38)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "نوع الإيصال :"
        '
        'EsalSaarchType
        '
        Me.EsalSaarchType.EditValue = "المستخدم الحالي فقط"
        Me.EsalSaarchType.Location = New System.Drawing.Point(620, 33)
        Me.EsalSaarchType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalSaarchType.Name = "EsalSaarchType"
        Me.EsalSaarchType.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalSaarchType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalSaarchType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalSaarchType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EsalSaarchType.Properties.Items.AddRange(New Object() {"المستخدم الحالي فقط", "جميع المستخدمين"})
        Me.EsalSaarchType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EsalSaarchType.Size = New System.Drawing.Size(137, 22)
        Me.EsalSaarchType.TabIndex = 1
        Me.EsalSaarchType.TabStop = False
        Me.EsalSaarchType.Tag = "index"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(762, 38)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(74, 13)
        Me.LabelControl6.TabIndex = 0
        Me.LabelControl6.Text = "عرض إيصالات :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.Location = New System.Drawing.Point(409, 64)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(137, 22)
        Me.ToDate.TabIndex = 11
        Me.ToDate.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(552, 69)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl1.TabIndex = 10
        Me.LabelControl1.Text = "إلى تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.Location = New System.Drawing.Point(620, 64)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(137, 22)
        Me.FromDate.TabIndex = 9
        Me.FromDate.TabStop = False
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(763, 69)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 8
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 125)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(842, 359)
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
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEsalID, Me.colDocumentNo, Me.colDocumentType, Me.colDocumentDate, Me.colTreeID_ma, Me.colTreeName_ma, Me.colTreeID_da, Me.colTreeName_da, Me.colEsalAlQema, Me.colEsalAlkhasm, Me.colEsalNote, Me.colUserID, Me.colUserName, Me.colWelvezoAlsefa, Me.colWelvezoHajezType, Me.colWelvezoNaqlListName, Me.colWelvezoNaqlCityName, Me.colWelvezoHajezKmia, Me.colWelvezoNaqlQema, Me.colWelvezoFatoraNo, Me.colWelvezoFactory, Me.colEsalSarfWelvezoDriverHala})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        '
        'colEsalID
        '
        Me.colEsalID.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalID.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalID.Caption = "الرقم الآلي"
        Me.colEsalID.FieldName = "EsalID"
        Me.colEsalID.Name = "colEsalID"
        Me.colEsalID.MinWidth = 70
        Me.colEsalID.OptionsColumn.AllowFocus = False
        Me.colEsalID.OptionsColumn.ReadOnly = True
        '
        'colDocumentNo
        '
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.Caption = "رقم الإيصال"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentNo.MinWidth = 90
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.AllowShowHide = False
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        Me.colDocumentNo.Width = 69
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        '
        'colDocumentDate
        '
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 0
        Me.colDocumentDate.MinWidth = 90
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Width = 89
        '
        'colTreeID_ma
        '
        Me.colTreeID_ma.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID_ma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_ma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_ma.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID_ma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_ma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_ma.Caption = "TreeID_ma"
        Me.colTreeID_ma.FieldName = "TreeID_ma"
        Me.colTreeID_ma.Name = "colTreeID_ma"
        Me.colTreeID_ma.OptionsColumn.AllowFocus = False
        Me.colTreeID_ma.OptionsColumn.AllowShowHide = False
        Me.colTreeID_ma.OptionsColumn.ReadOnly = True
        Me.colTreeID_ma.Width = 48
        '
        'colTreeName_ma
        '
        Me.colTreeName_ma.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_ma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_ma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_ma.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_ma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_ma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_ma.Caption = "اسم الحساب المدين"
        Me.colTreeName_ma.FieldName = "TreeName_ma"
        Me.colTreeName_ma.Name = "colTreeName_ma"
        Me.colTreeName_ma.Visible = True
        Me.colTreeName_ma.VisibleIndex = 2
        Me.colTreeName_ma.MinWidth = 90
        Me.colTreeName_ma.OptionsColumn.AllowFocus = False
        Me.colTreeName_ma.Width = 139
        '
        'colTreeID_da
        '
        Me.colTreeID_da.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID_da.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_da.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_da.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID_da.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_da.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_da.Caption = "TreeID_da"
        Me.colTreeID_da.FieldName = "TreeID_da"
        Me.colTreeID_da.Name = "colTreeID_da"
        Me.colTreeID_da.OptionsColumn.AllowFocus = False
        Me.colTreeID_da.OptionsColumn.AllowShowHide = False
        Me.colTreeID_da.OptionsColumn.ReadOnly = True
        Me.colTreeID_da.Width = 99
        '
        'colTreeName_da
        '
        Me.colTreeName_da.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_da.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_da.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_da.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_da.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_da.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_da.Caption = "اسم الحساب الدائن"
        Me.colTreeName_da.FieldName = "TreeName_da"
        Me.colTreeName_da.Name = "colTreeName_da"
        Me.colTreeName_da.Visible = True
        Me.colTreeName_da.VisibleIndex = 3
        Me.colTreeName_da.MinWidth = 90
        Me.colTreeName_da.OptionsColumn.AllowFocus = False
        Me.colTreeName_da.Width = 128
        '
        'colEsalAlQema
        '
        Me.colEsalAlQema.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalAlQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalAlQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlQema.Caption = "القيمة"
        Me.colEsalAlQema.FieldName = "EsalAlQema"
        Me.colEsalAlQema.Name = "colEsalAlQema"
        Me.colEsalAlQema.Visible = True
        Me.colEsalAlQema.VisibleIndex = 4
        Me.colEsalAlQema.MinWidth = 90
        Me.colEsalAlQema.OptionsColumn.AllowFocus = False
        Me.colEsalAlQema.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "EsalAlQema", "{0:N3}")})
        Me.colEsalAlQema.Width = 82
        '
        'colEsalAlkhasm
        '
        Me.colEsalAlkhasm.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalAlkhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlkhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlkhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalAlkhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlkhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlkhasm.Caption = "الخصم"
        Me.colEsalAlkhasm.FieldName = "EsalAlkhasm"
        Me.colEsalAlkhasm.Name = "colEsalAlkhasm"
        Me.colEsalAlkhasm.MinWidth = 90
        Me.colEsalAlkhasm.OptionsColumn.AllowFocus = False
        Me.colEsalAlkhasm.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "EsalAlkhasm", "{0:N3}")})
        Me.colEsalAlkhasm.Width = 82
        '
        'colEsalNote
        '
        Me.colEsalNote.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalNote.Caption = "البيان"
        Me.colEsalNote.FieldName = "EsalNote"
        Me.colEsalNote.Name = "colEsalNote"
        Me.colEsalNote.Visible = True
        Me.colEsalNote.VisibleIndex = 5
        Me.colEsalNote.MinWidth = 90
        Me.colEsalNote.OptionsColumn.AllowFocus = False
        Me.colEsalNote.Width = 96
        '
        'colUserID
        '
        Me.colUserID.AppearanceCell.Options.UseTextOptions = True
        Me.colUserID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.Caption = "UserID"
        Me.colUserID.FieldName = "UserID"
        Me.colUserID.Name = "colUserID"
        Me.colUserID.OptionsColumn.AllowFocus = False
        Me.colUserID.OptionsColumn.AllowShowHide = False
        Me.colUserID.OptionsColumn.ReadOnly = True
        Me.colUserID.Width = 67
        '
        'colUserName
        '
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.Caption = "اسم المستخدم"
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.Name = "colUserName"
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 6
        Me.colUserName.MinWidth = 90
        Me.colUserName.OptionsColumn.AllowFocus = False
        Me.colUserName.OptionsColumn.ReadOnly = True
        Me.colUserName.Width = 101
        '
        'colWelvezoAlsefa
        '
        Me.colWelvezoAlsefa.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoAlsefa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoAlsefa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoAlsefa.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoAlsefa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoAlsefa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoAlsefa.Caption = "الصفة"
        Me.colWelvezoAlsefa.FieldName = "WelvezoAlsefa"
        Me.colWelvezoAlsefa.Name = "colWelvezoAlsefa"
        Me.colWelvezoAlsefa.OptionsColumn.AllowFocus = False
        Me.colWelvezoAlsefa.OptionsColumn.AllowShowHide = False
        Me.colWelvezoAlsefa.OptionsColumn.ReadOnly = True
        '
        'colWelvezoHajezType
        '
        Me.colWelvezoHajezType.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoHajezType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoHajezType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoHajezType.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoHajezType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoHajezType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoHajezType.Caption = "نوع الحجز"
        Me.colWelvezoHajezType.FieldName = "WelvezoHajezType"
        Me.colWelvezoHajezType.Name = "colWelvezoHajezType"
        Me.colWelvezoHajezType.OptionsColumn.AllowFocus = False
        Me.colWelvezoHajezType.OptionsColumn.AllowShowHide = False
        Me.colWelvezoHajezType.OptionsColumn.ReadOnly = True
        '
        'colWelvezoNaqlListName
        '
        Me.colWelvezoNaqlListName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlListName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlListName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListName.Caption = "قائمة النقل"
        Me.colWelvezoNaqlListName.FieldName = "WelvezoNaqlListName"
        Me.colWelvezoNaqlListName.Name = "colWelvezoNaqlListName"
        Me.colWelvezoNaqlListName.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlListName.OptionsColumn.AllowShowHide = False
        Me.colWelvezoNaqlListName.OptionsColumn.ReadOnly = True
        '
        'colWelvezoNaqlCityName
        '
        Me.colWelvezoNaqlCityName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlCityName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlCityName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlCityName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlCityName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlCityName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlCityName.Caption = "الجهة/ المدينة"
        Me.colWelvezoNaqlCityName.FieldName = "WelvezoNaqlCityName"
        Me.colWelvezoNaqlCityName.Name = "colWelvezoNaqlCityName"
        Me.colWelvezoNaqlCityName.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlCityName.OptionsColumn.AllowShowHide = False
        Me.colWelvezoNaqlCityName.OptionsColumn.ReadOnly = True
        '
        'colWelvezoHajezKmia
        '
        Me.colWelvezoHajezKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoHajezKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoHajezKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoHajezKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoHajezKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoHajezKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoHajezKmia.Caption = "كمية الحجز"
        Me.colWelvezoHajezKmia.FieldName = "WelvezoHajezKmia"
        Me.colWelvezoHajezKmia.Name = "colWelvezoHajezKmia"
        Me.colWelvezoHajezKmia.OptionsColumn.AllowFocus = False
        Me.colWelvezoHajezKmia.OptionsColumn.AllowShowHide = False
        Me.colWelvezoHajezKmia.OptionsColumn.ReadOnly = True
        '
        'colWelvezoNaqlQema
        '
        Me.colWelvezoNaqlQema.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlQema.Caption = "قيمة النقل"
        Me.colWelvezoNaqlQema.FieldName = "WelvezoNaqlQema"
        Me.colWelvezoNaqlQema.Name = "colWelvezoNaqlQema"
        Me.colWelvezoNaqlQema.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlQema.OptionsColumn.AllowShowHide = False
        Me.colWelvezoNaqlQema.OptionsColumn.ReadOnly = True
        '
        'colWelvezoFatoraNo
        '
        Me.colWelvezoFatoraNo.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoFatoraNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoFatoraNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoFatoraNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoFatoraNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoFatoraNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoFatoraNo.Caption = "رقم الفاتورة"
        Me.colWelvezoFatoraNo.FieldName = "WelvezoFatoraNo"
        Me.colWelvezoFatoraNo.Name = "colWelvezoFatoraNo"
        Me.colWelvezoFatoraNo.OptionsColumn.AllowFocus = False
        Me.colWelvezoFatoraNo.OptionsColumn.AllowShowHide = False
        Me.colWelvezoFatoraNo.OptionsColumn.ReadOnly = True
        '
        'colWelvezoFactory
        '
        Me.colWelvezoFactory.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoFactory.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoFactory.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoFactory.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoFactory.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoFactory.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoFactory.Caption = "اسم المصنع"
        Me.colWelvezoFactory.FieldName = "WelvezoFactory"
        Me.colWelvezoFactory.Name = "colWelvezoFactory"
        Me.colWelvezoFactory.OptionsColumn.AllowFocus = False
        Me.colWelvezoFactory.OptionsColumn.AllowShowHide = False
        Me.colWelvezoFactory.OptionsColumn.ReadOnly = True
        '
        'colEsalSarfWelvezoDriverHala
        '
        Me.colEsalSarfWelvezoDriverHala.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalSarfWelvezoDriverHala.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalSarfWelvezoDriverHala.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalSarfWelvezoDriverHala.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalSarfWelvezoDriverHala.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalSarfWelvezoDriverHala.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalSarfWelvezoDriverHala.Caption = "الحالة"
        Me.colEsalSarfWelvezoDriverHala.FieldName = "EsalSarfWelvezoDriverHala"
        Me.colEsalSarfWelvezoDriverHala.Name = "colEsalSarfWelvezoDriverHala"
        Me.colEsalSarfWelvezoDriverHala.OptionsColumn.AllowFocus = False
        Me.colEsalSarfWelvezoDriverHala.OptionsColumn.AllowShowHide = False
        Me.colEsalSarfWelvezoDriverHala.OptionsColumn.ReadOnly = True
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSearch)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 525)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(842, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(687, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 5
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(738, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 4
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSearch
        '
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.Location = New System.Drawing.Point(789, 2)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.Size = New System.Drawing.Size(51, 41)
        Me.BtnSearch.TabIndex = 0
        Me.BtnSearch.ToolTip = "البحث (F11)"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(842, 125)
        Me.SidePanelTop.TabIndex = 3
        Me.SidePanelTop.TabStop = False
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.GroupControl2)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel1.Location = New System.Drawing.Point(0, 484)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(842, 41)
        Me.SidePanel1.TabIndex = 24
        Me.SidePanel1.Visible = False
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.TotalAlsafy)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Controls.Add(Me.TotalAlkhasm)
        Me.GroupControl2.Controls.Add(Me.TotalTotal)
        Me.GroupControl2.Controls.Add(Me.LabelControl8)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(842, 41)
        Me.GroupControl2.TabIndex = 2
        Me.GroupControl2.Text = "البحث"
        '
        'TotalAlsafy
        '
        Me.TotalAlsafy.EditValue = ""
        Me.TotalAlsafy.Location = New System.Drawing.Point(14, 10)
        Me.TotalAlsafy.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalAlsafy.Name = "TotalAlsafy"
        Me.TotalAlsafy.Properties.Appearance.Options.UseFont = True
        Me.TotalAlsafy.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlsafy.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAlsafy.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAlsafy.Properties.DisplayFormat.FormatString = "d"
        Me.TotalAlsafy.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlsafy.Properties.EditFormat.FormatString = "d"
        Me.TotalAlsafy.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlsafy.Properties.ReadOnly = True
        Me.TotalAlsafy.Size = New System.Drawing.Size(173, 22)
        Me.TotalAlsafy.TabIndex = 58
        Me.TotalAlsafy.TabStop = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(192, 15)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(90, 13)
        Me.LabelControl3.TabIndex = 59
        Me.LabelControl3.Text = "الصافي في الفترة :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Options.UseFont = True
        Me.LabelControl4.Location = New System.Drawing.Point(746, 15)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(85, 13)
        Me.LabelControl4.TabIndex = 57
        Me.LabelControl4.Text = "القيمة في الفترة :"
        '
        'TotalAlkhasm
        '
        Me.TotalAlkhasm.EditValue = ""
        Me.TotalAlkhasm.Location = New System.Drawing.Point(288, 10)
        Me.TotalAlkhasm.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalAlkhasm.Name = "TotalAlkhasm"
        Me.TotalAlkhasm.Properties.Appearance.Options.UseFont = True
        Me.TotalAlkhasm.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAlkhasm.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAlkhasm.Properties.DisplayFormat.FormatString = "d"
        Me.TotalAlkhasm.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlkhasm.Properties.EditFormat.FormatString = "d"
        Me.TotalAlkhasm.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlkhasm.Properties.ReadOnly = True
        Me.TotalAlkhasm.Size = New System.Drawing.Size(179, 22)
        Me.TotalAlkhasm.TabIndex = 54
        Me.TotalAlkhasm.TabStop = False
        '
        'TotalTotal
        '
        Me.TotalTotal.EditValue = ""
        Me.TotalTotal.Location = New System.Drawing.Point(562, 10)
        Me.TotalTotal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalTotal.Name = "TotalTotal"
        Me.TotalTotal.Properties.Appearance.Options.UseFont = True
        Me.TotalTotal.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalTotal.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalTotal.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalTotal.Properties.DisplayFormat.FormatString = "d"
        Me.TotalTotal.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalTotal.Properties.EditFormat.FormatString = "d"
        Me.TotalTotal.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalTotal.Properties.ReadOnly = True
        Me.TotalTotal.Size = New System.Drawing.Size(179, 22)
        Me.TotalTotal.TabIndex = 56
        Me.TotalTotal.TabStop = False
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.Options.UseFont = True
        Me.LabelControl8.Location = New System.Drawing.Point(472, 15)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(84, 13)
        Me.LabelControl8.TabIndex = 55
        Me.LabelControl8.Text = "الخصم في الفترة :"
        '
        'FrmEsalHaraka
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(842, 570)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.PanelControl1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmEsalHaraka"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الإيصالات"
        Me.Text = "تقرير حركة الإيصالات"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.ChWaitEsalOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToEsalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromEsalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowDeleted.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalSaarchType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SidePanelTop.ResumeLayout(False)
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.TotalAlsafy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalAlkhasm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalTotal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.ReportSectionState = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSheetName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutEsalSaarchType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromEsalID = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToEsalID = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutGarmetraAmalName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChWaitEsalOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShowDeleted = New DevExpress.XtraLayout.LayoutControlItem()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProjectName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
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
        CType(Me.ReportLayoutSheetName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutEsalSaarchType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromEsalID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToEsalID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChWaitEsalOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutShowDeleted, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 34.0R}})
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 0
        Me.FromDate.TabStop = True
        '
        'ReportLayoutFromDate
        '
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FromDate.ToolTip = "من تاريخ"
        Me.FromDate.Visible = True
        '
        'ToDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 1
        Me.ToDate.TabStop = True
        '
        'ReportLayoutToDate
        '
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ToDate.Visible = True
        '
        'SheetName
        '
        Me.ReportFilterLayout.Controls.Add(Me.SheetName)
        Me.SheetName.Dock = System.Windows.Forms.DockStyle.None
        Me.SheetName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SheetName.TabIndex = 2
        Me.SheetName.TabStop = True
        '
        'ReportLayoutSheetName
        '
        Me.ReportLayoutSheetName.Name = "ReportLayoutSheetName"
        Me.ReportLayoutSheetName.Control = Me.SheetName
        Me.ReportLayoutSheetName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSheetName.Text = "نوع الإيصال :"
        Me.ReportLayoutSheetName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutSheetName.TextToControlDistance = 6
        Me.ReportLayoutSheetName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutSheetName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutSheetName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSheetName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutSheetName.TextSize = New System.Drawing.Size(76, 18)
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSheetName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutSheetName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutSheetName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.SheetName.ToolTip = "نوع الإيصال"
        Me.SheetName.Visible = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        '
        'ReportQuickFilters.Items
        '
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutSheetName, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        '
        'ReportLayoutSummary
        '
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        '
        'ReportFilterRoot.Items
        '
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "بيانات الإيصال"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 34.0R}})
        '
        'EsalSaarchType
        '
        Me.ReportDrawerLayout.Controls.Add(Me.EsalSaarchType)
        Me.EsalSaarchType.Dock = System.Windows.Forms.DockStyle.None
        Me.EsalSaarchType.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EsalSaarchType.TabIndex = 0
        Me.EsalSaarchType.TabStop = True
        '
        'ReportLayoutEsalSaarchType
        '
        Me.ReportLayoutEsalSaarchType.Name = "ReportLayoutEsalSaarchType"
        Me.ReportLayoutEsalSaarchType.Control = Me.EsalSaarchType
        Me.ReportLayoutEsalSaarchType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEsalSaarchType.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutEsalSaarchType.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutEsalSaarchType.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutEsalSaarchType.Text = "عرض إيصالات :"
        Me.ReportLayoutEsalSaarchType.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutEsalSaarchType.TextToControlDistance = 6
        Me.ReportLayoutEsalSaarchType.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutEsalSaarchType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutEsalSaarchType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEsalSaarchType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutEsalSaarchType.TextSize = New System.Drawing.Size(89, 18)
        Me.EsalSaarchType.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalSaarchType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalSaarchType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutEsalSaarchType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutEsalSaarchType.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutEsalSaarchType.OptionsTableLayoutItem.ColumnIndex = 0
        Me.EsalSaarchType.ToolTip = "عرض إيصالات"
        Me.EsalSaarchType.Visible = True
        '
        'FromEsalID
        '
        Me.ReportDrawerLayout.Controls.Add(Me.FromEsalID)
        Me.FromEsalID.Dock = System.Windows.Forms.DockStyle.None
        Me.FromEsalID.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromEsalID.TabIndex = 1
        Me.FromEsalID.TabStop = True
        '
        'ReportLayoutFromEsalID
        '
        Me.ReportLayoutFromEsalID.Name = "ReportLayoutFromEsalID"
        Me.ReportLayoutFromEsalID.Control = Me.FromEsalID
        Me.ReportLayoutFromEsalID.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromEsalID.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutFromEsalID.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutFromEsalID.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutFromEsalID.Text = "من إيصال :"
        Me.ReportLayoutFromEsalID.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromEsalID.TextToControlDistance = 6
        Me.ReportLayoutFromEsalID.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromEsalID.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromEsalID.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromEsalID.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromEsalID.TextSize = New System.Drawing.Size(88, 18)
        Me.FromEsalID.Properties.Appearance.Options.UseTextOptions = True
        Me.FromEsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromEsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromEsalID.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromEsalID.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutFromEsalID.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FromEsalID.ToolTip = "من إيصال"
        Me.FromEsalID.Visible = True
        '
        'ToEsalID
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ToEsalID)
        Me.ToEsalID.Dock = System.Windows.Forms.DockStyle.None
        Me.ToEsalID.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToEsalID.TabIndex = 2
        Me.ToEsalID.TabStop = True
        '
        'ReportLayoutToEsalID
        '
        Me.ReportLayoutToEsalID.Name = "ReportLayoutToEsalID"
        Me.ReportLayoutToEsalID.Control = Me.ToEsalID
        Me.ReportLayoutToEsalID.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToEsalID.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutToEsalID.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutToEsalID.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutToEsalID.Text = "إلى إيصال :"
        Me.ReportLayoutToEsalID.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToEsalID.TextToControlDistance = 6
        Me.ReportLayoutToEsalID.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToEsalID.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToEsalID.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToEsalID.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToEsalID.TextSize = New System.Drawing.Size(88, 18)
        Me.ToEsalID.Properties.Appearance.Options.UseTextOptions = True
        Me.ToEsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToEsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToEsalID.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToEsalID.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutToEsalID.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ToEsalID.ToolTip = "إلى إيصال"
        Me.ToEsalID.Visible = True
        '
        'GarmetraAmalName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.GarmetraAmalName)
        Me.GarmetraAmalName.Dock = System.Windows.Forms.DockStyle.None
        Me.GarmetraAmalName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GarmetraAmalName.TabIndex = 3
        Me.GarmetraAmalName.TabStop = True
        '
        'ReportLayoutGarmetraAmalName
        '
        Me.ReportLayoutGarmetraAmalName.Name = "ReportLayoutGarmetraAmalName"
        Me.ReportLayoutGarmetraAmalName.Control = Me.GarmetraAmalName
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
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutGarmetraAmalName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.GarmetraAmalName.ToolTip = "أمر العمل"
        Me.GarmetraAmalName.Visible = True
        '
        'ReportPrimaryFilters.Items
        '
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutEsalSaarchType, Me.ReportLayoutFromEsalID, Me.ReportLayoutToEsalID, Me.ReportLayoutGarmetraAmalName})
        '
        'ReportAdvancedFilters
        '
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 100.0R}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {
                .SizeType = System.Windows.Forms.SizeType.AutoSize,
                .Height = 34.0R}})
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        '
        'ReportSectionContext
        '
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "سياق الحركة"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionContext.OptionsTableLayoutItem.RowIndex = 0
        '
        'TreeCostName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeCostName.TabIndex = 4
        Me.TreeCostName.TabStop = True
        '
        'ReportLayoutTreeCostName
        '
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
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
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        Me.TreeCostName.Visible = True
        '
        'ProjectName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ProjectName)
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProjectName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ProjectName.TabIndex = 5
        Me.ProjectName.TabStop = True
        '
        'ReportLayoutProjectName
        '
        Me.ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        Me.ReportLayoutProjectName.Control = Me.ProjectName
        Me.ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutProjectName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutProjectName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutProjectName.Text = "المشروع :"
        Me.ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutProjectName.TextToControlDistance = 6
        Me.ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutProjectName.TextSize = New System.Drawing.Size(88, 18)
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ProjectName.Visible = True
        '
        'BranchName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BranchName.TabIndex = 6
        Me.BranchName.TabStop = True
        '
        'ReportLayoutBranchName
        '
        Me.ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        Me.ReportLayoutBranchName.Control = Me.BranchName
        Me.ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutBranchName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutBranchName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutBranchName.Text = "الفرع :"
        Me.ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutBranchName.TextToControlDistance = 6
        Me.ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutBranchName.TextSize = New System.Drawing.Size(88, 18)
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.BranchName.Visible = True
        '
        'ReportSectionState
        '
        Me.ReportSectionState.Name = "ReportSectionState"
        Me.ReportSectionState.Text = "حالة الإيصال"
        Me.ReportSectionState.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionState.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionState.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionState.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionState.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionState.OptionsTableLayoutItem.RowIndex = 4
        '
        'ChWaitEsalOnly
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChWaitEsalOnly)
        Me.ChWaitEsalOnly.Dock = System.Windows.Forms.DockStyle.None
        Me.ChWaitEsalOnly.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChWaitEsalOnly.TabIndex = 7
        Me.ChWaitEsalOnly.TabStop = True
        '
        'ReportLayoutChWaitEsalOnly
        '
        Me.ReportLayoutChWaitEsalOnly.Name = "ReportLayoutChWaitEsalOnly"
        Me.ReportLayoutChWaitEsalOnly.Control = Me.ChWaitEsalOnly
        Me.ReportLayoutChWaitEsalOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChWaitEsalOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChWaitEsalOnly.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChWaitEsalOnly.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChWaitEsalOnly.Text = "الإيصالات المعلقة :"
        Me.ReportLayoutChWaitEsalOnly.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChWaitEsalOnly.TextVisible = False
        Me.ChWaitEsalOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChWaitEsalOnly.Properties.OnText = "الإيصالات المعلقة"
        Me.ChWaitEsalOnly.Properties.OffText = "الإيصالات المعلقة"
        Me.ChWaitEsalOnly.Properties.ShowText = True
        Me.ChWaitEsalOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitEsalOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitEsalOnly.Properties.AutoWidth = False
        Me.ReportLayoutChWaitEsalOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChWaitEsalOnly.OptionsTableLayoutItem.RowIndex = 5
        Me.ReportLayoutChWaitEsalOnly.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ChWaitEsalOnly.ToolTip = "الإيصالات المعلقة"
        '
        'ShowDeleted
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ShowDeleted)
        Me.ShowDeleted.Dock = System.Windows.Forms.DockStyle.None
        Me.ShowDeleted.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ShowDeleted.TabIndex = 8
        Me.ShowDeleted.TabStop = True
        '
        'ReportLayoutShowDeleted
        '
        Me.ReportLayoutShowDeleted.Name = "ReportLayoutShowDeleted"
        Me.ReportLayoutShowDeleted.Control = Me.ShowDeleted
        Me.ReportLayoutShowDeleted.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutShowDeleted.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutShowDeleted.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutShowDeleted.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutShowDeleted.Text = "الحركة المحذوفة :"
        Me.ReportLayoutShowDeleted.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutShowDeleted.TextVisible = False
        Me.ShowDeleted.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShowDeleted.Properties.OnText = "الحركة المحذوفة"
        Me.ShowDeleted.Properties.OffText = "الحركة المحذوفة"
        Me.ShowDeleted.Properties.ShowText = True
        Me.ShowDeleted.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowDeleted.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ShowDeleted.Properties.AutoWidth = False
        Me.ReportLayoutShowDeleted.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutShowDeleted.OptionsTableLayoutItem.RowIndex = 6
        Me.ReportLayoutShowDeleted.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ShowDeleted.ToolTip = "الحركة المحذوفة"
        '
        'ReportAdvancedFilters.Items
        '
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionContext, Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName, Me.ReportSectionState, Me.ReportLayoutChWaitEsalOnly, Me.ReportLayoutShowDeleted})
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        '
        'ReportDrawerRoot.Items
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
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        'ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnPinReportFilters
        '
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        '
        'ReportDrawerHeaderLayout
        '
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        '
        'PanelControl1
        '
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Height = 45
        '
        'BtnSearch
        '
        Me.BtnSearch.Visible = True
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث (F11)"
        '
        'BtnNew
        '
        Me.BtnNew.Visible = True
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر (F1)"
        '
        'BtnPrint
        '
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'PanelControl1.Controls
        '
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSearch, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 0)
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
        '
        'GridView1
        '
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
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
        '
        'colTreeCostName
        '
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.OptionsColumn.AllowEdit = False
        Me.colTreeCostName.OptionsColumn.ReadOnly = True
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.Width = 120
        Me.colTreeCostName.MinWidth = 90
        Me.colTreeCostName.Visible = True
        Me.colTreeCostName.VisibleIndex = 100
        Me.GridView1.Columns.Add(Me.colTreeCostName)
        SilaGridAlignment.CenterColumn(Me.colTreeCostName)
        '
        'colProjectName
        '
        Me.colProjectName.Name = "colProjectName"
        Me.colProjectName.FieldName = "ProjectName"
        Me.colProjectName.Caption = "المشروع"
        Me.colProjectName.OptionsColumn.AllowEdit = False
        Me.colProjectName.OptionsColumn.ReadOnly = True
        Me.colProjectName.AppearanceHeader.Options.UseTextOptions = True
        Me.colProjectName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectName.AppearanceCell.Options.UseTextOptions = True
        Me.colProjectName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectName.Width = 120
        Me.colProjectName.MinWidth = 90
        Me.colProjectName.Visible = True
        Me.colProjectName.VisibleIndex = 101
        Me.GridView1.Columns.Add(Me.colProjectName)
        SilaGridAlignment.CenterColumn(Me.colProjectName)
        '
        'colBranchName
        '
        Me.colBranchName.Name = "colBranchName"
        Me.colBranchName.FieldName = "BranchName"
        Me.colBranchName.Caption = "الفرع"
        Me.colBranchName.OptionsColumn.AllowEdit = False
        Me.colBranchName.OptionsColumn.ReadOnly = True
        Me.colBranchName.AppearanceHeader.Options.UseTextOptions = True
        Me.colBranchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchName.AppearanceCell.Options.UseTextOptions = True
        Me.colBranchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchName.Width = 110
        Me.colBranchName.MinWidth = 90
        Me.colBranchName.Visible = True
        Me.colBranchName.VisibleIndex = 102
        Me.GridView1.Columns.Add(Me.colBranchName)
        SilaGridAlignment.CenterColumn(Me.colBranchName)
        '
        'Grid columns minimum width
        '
        Me.colDocumentType.MinWidth = 90
        Me.colTreeID_ma.MinWidth = 90
        Me.colTreeID_da.MinWidth = 90
        Me.colUserID.MinWidth = 70
        Me.colWelvezoAlsefa.MinWidth = 90
        Me.colWelvezoHajezType.MinWidth = 90
        Me.colWelvezoNaqlListName.MinWidth = 90
        Me.colWelvezoNaqlCityName.MinWidth = 90
        Me.colWelvezoHajezKmia.MinWidth = 70
        Me.colWelvezoNaqlQema.MinWidth = 70
        Me.colWelvezoFatoraNo.MinWidth = 70
        Me.colWelvezoFactory.MinWidth = 90
        Me.colEsalSarfWelvezoDriverHala.MinWidth = 70
        '
        'FrmEsalHaraka
        '
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportLayoutShowDeleted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChWaitEsalOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToEsalID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromEsalID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutEsalSaarchType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSheetName, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
    End Sub

End Class
