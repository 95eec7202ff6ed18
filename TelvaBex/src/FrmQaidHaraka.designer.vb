Partial Class FrmQaidHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidHaraka))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShowDeleted = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ChWaitHarakaOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.SheetID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.SheetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrID = New DevExpress.XtraEditors.TextEdit()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.CurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelProject = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFormType_Number = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaShra = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidDon = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnRefreshTreeMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSetAsNotDon = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSetAsDon = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGroupPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.MobileNo = New System.Windows.Forms.Label()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.colCurrSarf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowDeleted.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(1054, 125)
        Me.SidePanelTop.TabIndex = 7
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl2)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1054, 125)
        Me.GroupControl1.TabIndex = 1
        Me.GroupControl1.Text = "بيانات الـحسـاب"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.BranchID)
        Me.GroupControl2.Controls.Add(Me.BranchName)
        Me.GroupControl2.Controls.Add(Me.LabelBranch)
        Me.GroupControl2.Controls.Add(Me.ProjectID)
        Me.GroupControl2.Controls.Add(Me.ProjectName)
        Me.GroupControl2.Controls.Add(Me.LabelProject)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl2.Controls.Add(Me.LabelControl37)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalName)
        Me.GroupControl2.Controls.Add(Me.ShowDeleted)
        Me.GroupControl2.Controls.Add(Me.ChWaitHarakaOnly)
        Me.GroupControl2.Controls.Add(Me.SheetID)
        Me.GroupControl2.Controls.Add(Me.LabelControl14)
        Me.GroupControl2.Controls.Add(Me.LabelControl7)
        Me.GroupControl2.Controls.Add(Me.SheetName)
        Me.GroupControl2.Controls.Add(Me.FromDate)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.CurrID)
        Me.GroupControl2.Controls.Add(Me.ToDate)
        Me.GroupControl2.Controls.Add(Me.CurrName)
        Me.GroupControl2.Controls.Add(Me.TreeName)
        Me.GroupControl2.Controls.Add(Me.TreeCostID)
        Me.GroupControl2.Controls.Add(Me.LabelControl5)
        Me.GroupControl2.Controls.Add(Me.TreeCostName)
        Me.GroupControl2.Controls.Add(Me.TreeID)
        Me.GroupControl2.Controls.Add(Me.LabelControl27)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(0, 22)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(1052, 101)
        Me.GroupControl2.TabIndex = 0
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(954, 70)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 182
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(983, 75)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 179
        Me.LabelControl37.Text = "أمــر الـعمـــل :"
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(966, 70)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 180
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(484, 70)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(494, 22)
        Me.GarmetraAmalName.TabIndex = 181
        Me.GarmetraAmalName.Tag = ""
        '
        'ShowDeleted
        '
        Me.ShowDeleted.Location = New System.Drawing.Point(145, 38)
        Me.ShowDeleted.Name = "ShowDeleted"
        Me.ShowDeleted.Properties.AutoWidth = True
        Me.ShowDeleted.Properties.OffText = "الحركة المحذوفة"
        Me.ShowDeleted.Properties.OnText = "الحركة المحذوفة"
        Me.ShowDeleted.Size = New System.Drawing.Size(132, 24)
        Me.ShowDeleted.TabIndex = 173
        Me.ShowDeleted.TabStop = False
        '
        'ChWaitHarakaOnly
        '
        Me.ChWaitHarakaOnly.Location = New System.Drawing.Point(283, 38)
        Me.ChWaitHarakaOnly.Name = "ChWaitHarakaOnly"
        Me.ChWaitHarakaOnly.Properties.AutoWidth = True
        Me.ChWaitHarakaOnly.Properties.OffText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Properties.OnText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Size = New System.Drawing.Size(128, 24)
        Me.ChWaitHarakaOnly.TabIndex = 173
        Me.ChWaitHarakaOnly.TabStop = False
        '
        'SheetID
        '
        Me.SheetID.Location = New System.Drawing.Point(966, 6)
        Me.SheetID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SheetID.Name = "SheetID"
        Me.SheetID.Properties.ReadOnly = True
        Me.SheetID.Size = New System.Drawing.Size(12, 22)
        Me.SheetID.TabIndex = 1
        Me.SheetID.Tag = "*"
        Me.SheetID.Visible = False
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(984, 11)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl14.TabIndex = 0
        Me.LabelControl14.Text = "نوع الدفتـر :"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(744, 44)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 13
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'SheetName
        '
        Me.SheetName.Location = New System.Drawing.Point(812, 6)
        Me.SheetName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SheetName.Name = "SheetName"
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SheetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.SheetName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SheetName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SheetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SheetName.Size = New System.Drawing.Size(166, 22)
        Me.SheetName.TabIndex = 2
        Me.SheetName.Tag = "*"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(641, 39)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(97, 22)
        Me.FromDate.TabIndex = 14
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(984, 44)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "الـعـملـة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(587, 44)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl2.TabIndex = 15
        Me.LabelControl2.Text = "إلى تاريخ :"
        '
        'CurrID
        '
        Me.CurrID.EnterMoveNextControl = True
        Me.CurrID.Location = New System.Drawing.Point(965, 39)
        Me.CurrID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrID.Name = "CurrID"
        Me.CurrID.Properties.ReadOnly = True
        Me.CurrID.Size = New System.Drawing.Size(12, 22)
        Me.CurrID.TabIndex = 11
        Me.CurrID.TabStop = False
        Me.CurrID.ToolTip = "رقم العملية"
        Me.CurrID.Visible = False
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(484, 39)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(97, 22)
        Me.ToDate.TabIndex = 0
        '
        'CurrName
        '
        Me.CurrName.EditValue = "الدينار"
        Me.CurrName.EnterMoveNextControl = True
        Me.CurrName.Location = New System.Drawing.Point(812, 39)
        Me.CurrName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrName.Name = "CurrName"
        Me.CurrName.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CurrName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrName.Size = New System.Drawing.Size(166, 22)
        Me.CurrName.TabIndex = 12
        Me.CurrName.Tag = "*"
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(484, 6)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(256, 22)
        Me.TreeName.TabIndex = 6
        Me.TreeName.Tag = "*"
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(395, 6)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(15, 22)
        Me.TreeCostID.TabIndex = 8
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(744, 11)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl5.TabIndex = 4
        Me.LabelControl5.Text = "اسم الحساب :"
        '
        'LabelProject
        '
        Me.LabelProject.Location = New System.Drawing.Point(417, 75)
        Me.LabelProject.Name = "LabelProject"
        Me.LabelProject.Size = New System.Drawing.Size(47, 13)
        Me.LabelProject.TabIndex = 90
        Me.LabelProject.Text = "المشروع :"
        Me.LabelProject.Visible = False
        '
        'LabelBranch
        '
        Me.LabelBranch.Location = New System.Drawing.Point(165, 75)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 195
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        '
        'BranchName
        '
        Me.BranchName.Location = New System.Drawing.Point(11, 70)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(150, 22)
        Me.BranchName.TabIndex = 196
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة"
        Me.BranchName.Visible = False
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(149, 70)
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
        Me.ProjectName.Location = New System.Drawing.Point(11, 70)
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(400, 22)
        Me.ProjectName.TabIndex = 91
        Me.ProjectName.TabStop = False
        Me.ProjectName.ToolTip = "المشروع"
        Me.ProjectName.Visible = False
        '
        'ProjectID
        '
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(395, 70)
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
        Me.TreeCostName.Location = New System.Drawing.Point(11, 6)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(400, 22)
        Me.TreeCostName.TabIndex = 9
        Me.TreeCostName.Tag = "*"
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(726, 6)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 22)
        Me.TreeID.TabIndex = 5
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(417, 11)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 7
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 125)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1054, 510)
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentDate, Me.colFormType_Number, Me.colDocumentID, Me.colDocumentNo, Me.colQaidID, Me.colDocumentTypeName, Me.colTreeParentName, Me.colTreeName, Me.colTreeCostName, Me.colCurrName, Me.colCurrSarf, Me.colKmiaShra, Me.colKmiaPay, Me.ColNote, Me.colDocumentType, Me.colDocumentWait, Me.colQaidDon})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 200, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsPrint.PrintGroupFooter = False
        Me.GridView1.OptionsPrint.PrintVertLines = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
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
        Me.colDocumentDate.MinWidth = 90
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 0
        Me.colDocumentDate.Width = 100
        '
        'colFormType_Number
        '
        Me.colFormType_Number.Caption = "FormType_Number"
        Me.colFormType_Number.FieldName = "FormType_Number"
        Me.colFormType_Number.Name = "colFormType_Number"
        Me.colFormType_Number.OptionsColumn.AllowFocus = False
        Me.colFormType_Number.OptionsColumn.AllowShowHide = False
        Me.colFormType_Number.OptionsColumn.ReadOnly = True
        '
        'colDocumentID
        '
        Me.colDocumentID.Caption = "DocumentID"
        Me.colDocumentID.FieldName = "DocumentID"
        Me.colDocumentID.Name = "colDocumentID"
        Me.colDocumentID.MinWidth = 90
        Me.colDocumentID.OptionsColumn.AllowShowHide = False
        '
        'colDocumentNo
        '
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.MinWidth = 90
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 3
        Me.colDocumentNo.Width = 100
        '
        'colQaidID
        '
        Me.colQaidID.AppearanceCell.Options.UseTextOptions = True
        Me.colQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.AppearanceHeader.Options.UseTextOptions = True
        Me.colQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.Caption = "رقم القيد"
        Me.colQaidID.FieldName = "QaidID"
        Me.colQaidID.MinWidth = 90
        Me.colQaidID.Name = "colQaidID"
        Me.colQaidID.OptionsColumn.AllowFocus = False
        Me.colQaidID.OptionsColumn.ReadOnly = True
        Me.colQaidID.Visible = True
        Me.colQaidID.VisibleIndex = 1
        Me.colQaidID.Width = 90
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.Caption = "نوع المستند"
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.MinWidth = 90
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.OptionsColumn.AllowFocus = False
        Me.colDocumentTypeName.OptionsColumn.ReadOnly = True
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 2
        Me.colDocumentTypeName.Width = 120
        '
        'colTreeParentName
        '
        Me.colTreeParentName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.Caption = "اسم الحساب الرئيسي"
        Me.colTreeParentName.FieldName = "TreeParentName"
        Me.colTreeParentName.Name = "colTreeParentName"
        Me.colTreeParentName.MinWidth = 90
        Me.colTreeParentName.OptionsColumn.AllowFocus = False
        Me.colTreeParentName.OptionsColumn.ReadOnly = True
        Me.colTreeParentName.Width = 106
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 90
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 4
        Me.colTreeName.Width = 200
        '
        'colTreeCostName
        '
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.MinWidth = 90
        Me.colTreeCostName.OptionsColumn.AllowFocus = False
        Me.colTreeCostName.OptionsColumn.ReadOnly = True
        Me.colTreeCostName.Visible = True
        Me.colTreeCostName.VisibleIndex = 5
        Me.colTreeCostName.Width = 130
        '
        'colKmiaShra
        '
        Me.colKmiaShra.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaShra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaShra.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaShra.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaShra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaShra.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaShra.Caption = "مدين/ عليه"
        Me.colKmiaShra.FieldName = "ma"
        Me.colKmiaShra.MinWidth = 90
        Me.colKmiaShra.Name = "colKmiaShra"
        Me.colKmiaShra.OptionsColumn.AllowFocus = False
        Me.colKmiaShra.OptionsColumn.ReadOnly = True
        Me.colKmiaShra.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ma", "{0:n3}")})
        Me.colKmiaShra.Visible = True
        Me.colKmiaShra.VisibleIndex = 6
        Me.colKmiaShra.Width = 110
        '
        'colKmiaPay
        '
        Me.colKmiaPay.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaPay.Caption = "دائن/ له"
        Me.colKmiaPay.FieldName = "da"
        Me.colKmiaPay.MinWidth = 90
        Me.colKmiaPay.Name = "colKmiaPay"
        Me.colKmiaPay.OptionsColumn.AllowFocus = False
        Me.colKmiaPay.OptionsColumn.ReadOnly = True
        Me.colKmiaPay.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "da", "{0:n3}")})
        Me.colKmiaPay.Visible = True
        Me.colKmiaPay.VisibleIndex = 7
        Me.colKmiaPay.Width = 110
        '
        'ColNote
        '
        Me.ColNote.AppearanceCell.Options.UseTextOptions = True
        Me.ColNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColNote.AppearanceHeader.Options.UseTextOptions = True
        Me.ColNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColNote.Caption = "البيان"
        Me.ColNote.FieldName = "Note"
        Me.ColNote.Name = "ColNote"
        Me.ColNote.MinWidth = 90
        Me.ColNote.OptionsColumn.AllowFocus = False
        Me.ColNote.OptionsColumn.ReadOnly = True
        Me.ColNote.Visible = True
        Me.ColNote.VisibleIndex = 10
        Me.ColNote.Width = 260
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.MinWidth = 17
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        Me.colDocumentType.Width = 64
        '
        'colDocumentWait
        '
        Me.colDocumentWait.Caption = "DocumentWait"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        Me.colDocumentWait.OptionsColumn.ReadOnly = True
        '
        'colQaidDon
        '
        Me.colQaidDon.Caption = "QaidDon"
        Me.colQaidDon.FieldName = "QaidDon"
        Me.colQaidDon.Name = "colQaidDon"
        Me.colQaidDon.OptionsColumn.AllowFocus = False
        Me.colQaidDon.OptionsColumn.AllowShowHide = False
        Me.colQaidDon.OptionsColumn.ReadOnly = True
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnRefreshTreeMelsavel)
        Me.PanelControl1.Controls.Add(Me.BtnSetAsNotDon)
        Me.PanelControl1.Controls.Add(Me.BtnSetAsDon)
        Me.PanelControl1.Controls.Add(Me.BtnGroupPrint)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSearch)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 635)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1054, 45)
        Me.PanelControl1.TabIndex = 8
        '
        'BtnRefreshTreeMelsavel
        '
        Me.BtnRefreshTreeMelsavel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefreshTreeMelsavel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefreshTreeMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefreshTreeMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefreshTreeMelsavel.Location = New System.Drawing.Point(695, 2)
        Me.BtnRefreshTreeMelsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnRefreshTreeMelsavel.Name = "BtnRefreshTreeMelsavel"
        Me.BtnRefreshTreeMelsavel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefreshTreeMelsavel.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefreshTreeMelsavel.TabIndex = 13
        Me.BtnRefreshTreeMelsavel.TabStop = False
        Me.BtnRefreshTreeMelsavel.ToolTip = "تـحـديـث رصيد الحسابات في الفترة"
        '
        'BtnSetAsNotDon
        '
        Me.BtnSetAsNotDon.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSetAsNotDon.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSetAsNotDon.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetAsNotDon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSetAsNotDon.Location = New System.Drawing.Point(746, 2)
        Me.BtnSetAsNotDon.Name = "BtnSetAsNotDon"
        Me.BtnSetAsNotDon.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSetAsNotDon.Size = New System.Drawing.Size(51, 41)
        Me.BtnSetAsNotDon.TabIndex = 12
        Me.BtnSetAsNotDon.TabStop = False
        Me.BtnSetAsNotDon.ToolTip = "إلغـاء مراجعة الحركـة المالية"
        '
        'BtnSetAsDon
        '
        Me.BtnSetAsDon.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSetAsDon.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSetAsDon.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetAsDon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSetAsDon.Location = New System.Drawing.Point(797, 2)
        Me.BtnSetAsDon.Name = "BtnSetAsDon"
        Me.BtnSetAsDon.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSetAsDon.Size = New System.Drawing.Size(51, 41)
        Me.BtnSetAsDon.TabIndex = 11
        Me.BtnSetAsDon.TabStop = False
        Me.BtnSetAsDon.ToolTip = "مراجعة الحركـة المالية"
        '
        'BtnGroupPrint
        '
        Me.BtnGroupPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnGroupPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGroupPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnGroupPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGroupPrint.Location = New System.Drawing.Point(848, 2)
        Me.BtnGroupPrint.Name = "BtnGroupPrint"
        Me.BtnGroupPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGroupPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnGroupPrint.TabIndex = 9
        Me.BtnGroupPrint.TabStop = False
        Me.BtnGroupPrint.ToolTip = "تقرير الحركة المجمع"
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.MobileNo)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(208, 41)
        Me.GroupInVisibleField.TabIndex = 6
        Me.GroupInVisibleField.Visible = False
        '
        'MobileNo
        '
        Me.MobileNo.AutoSize = True
        Me.MobileNo.Location = New System.Drawing.Point(9, 14)
        Me.MobileNo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MobileNo.Name = "MobileNo"
        Me.MobileNo.Size = New System.Drawing.Size(58, 13)
        Me.MobileNo.TabIndex = 27
        Me.MobileNo.Tag = ""
        Me.MobileNo.Text = "MobileNo"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(899, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 2
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(950, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSearch
        '
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.Location = New System.Drawing.Point(1001, 2)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.Size = New System.Drawing.Size(51, 41)
        Me.BtnSearch.TabIndex = 0
        Me.BtnSearch.ToolTip = "البـحـث (F11)"
        '
        'colCurrSarf
        '
        Me.colCurrSarf.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrSarf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSarf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSarf.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrSarf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSarf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSarf.Caption = "سعر الصرف"
        Me.colCurrSarf.FieldName = "CurrSarf"
        Me.colCurrSarf.Name = "colCurrSarf"
        Me.colCurrSarf.MinWidth = 90
        Me.colCurrSarf.OptionsColumn.AllowFocus = False
        Me.colCurrSarf.OptionsColumn.ReadOnly = True
        Me.colCurrSarf.Visible = True
        Me.colCurrSarf.VisibleIndex = 9
        Me.colCurrSarf.Width = 80
        '
        'colCurrName
        '
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.Caption = "العملة"
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.MinWidth = 90
        Me.colCurrName.OptionsColumn.AllowFocus = False
        Me.colCurrName.OptionsColumn.ReadOnly = True
        Me.colCurrName.Visible = True
        Me.colCurrName.VisibleIndex = 8
        Me.colCurrName.Width = 80
        '
        'FrmQaidHaraka
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1054, 680)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.PanelControl1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmQaidHaraka"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الحسابات"
        Me.Text = "تقرير الحركة اليومية"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowDeleted.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()

        If components Is Nothing Then
            components = New System.ComponentModel.Container()
        End If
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
        Me.ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutCurrName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutGarmetraAmalName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChWaitHarakaOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShowDeleted = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportMore = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportCommandsManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.ReportCommandsMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ReportActionBtnGroupPrint = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnSetAsDon = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnSetAsNotDon = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportActionBtnRefreshTreeMelsavel = New DevExpress.XtraBars.BarButtonItem()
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
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutCurrName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutShowDeleted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportCommandsManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportCommandsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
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
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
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
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ToDate.Visible = True
        Me.ReportFilterLayout.Controls.Add(Me.SheetName)
        Me.SheetName.Dock = System.Windows.Forms.DockStyle.None
        Me.SheetName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SheetName.TabIndex = 2
        Me.SheetName.TabStop = True
        Me.ReportLayoutSheetName.Name = "ReportLayoutSheetName"
        Me.ReportLayoutSheetName.Control = Me.SheetName
        Me.ReportLayoutSheetName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSheetName.Text = "نوع الدفتر :"
        Me.ReportLayoutSheetName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutSheetName.TextToControlDistance = 6
        Me.ReportLayoutSheetName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutSheetName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutSheetName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSheetName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutSheetName.TextSize = New System.Drawing.Size(68, 18)
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSheetName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutSheetName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutSheetName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.SheetName.ToolTip = "نوع الدفتر"
        Me.SheetName.Visible = True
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
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutSheetName, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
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
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "بيانات الحساب"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportDrawerLayout.Controls.Add(Me.TreeName)
        Me.TreeName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeName.TabIndex = 0
        Me.TreeName.TabStop = True
        Me.ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        Me.ReportLayoutTreeName.Control = Me.TreeName
        Me.ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeName.Text = "اسم الحساب :"
        Me.ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeName.TextToControlDistance = 6
        Me.ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeName.TextSize = New System.Drawing.Size(88, 18)
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeName.ToolTip = "اسم الحساب"
        Me.TreeName.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.CurrName)
        Me.CurrName.Dock = System.Windows.Forms.DockStyle.None
        Me.CurrName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CurrName.TabIndex = 1
        Me.CurrName.TabStop = True
        Me.ReportLayoutCurrName.Name = "ReportLayoutCurrName"
        Me.ReportLayoutCurrName.Control = Me.CurrName
        Me.ReportLayoutCurrName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCurrName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutCurrName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutCurrName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutCurrName.Text = "العملة :"
        Me.ReportLayoutCurrName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutCurrName.TextToControlDistance = 6
        Me.ReportLayoutCurrName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutCurrName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutCurrName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCurrName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutCurrName.TextSize = New System.Drawing.Size(88, 18)
        Me.CurrName.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutCurrName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutCurrName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutCurrName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.CurrName.ToolTip = "العملة"
        Me.CurrName.Visible = True
        Me.ReportDrawerLayout.Controls.Add(Me.GarmetraAmalName)
        Me.GarmetraAmalName.Dock = System.Windows.Forms.DockStyle.None
        Me.GarmetraAmalName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GarmetraAmalName.TabIndex = 2
        Me.GarmetraAmalName.TabStop = True
        Me.ReportLayoutGarmetraAmalName.Name = "ReportLayoutGarmetraAmalName"
        Me.ReportLayoutGarmetraAmalName.Control = Me.GarmetraAmalName
        Me.ReportLayoutGarmetraAmalName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutGarmetraAmalName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutGarmetraAmalName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutGarmetraAmalName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutGarmetraAmalName.Text = "أمر العمل :"
        Me.ReportLayoutGarmetraAmalName.TextLocation = DevExpress.Utils.Locations.Top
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
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.GarmetraAmalName.ToolTip = "أمر العمل"
        Me.GarmetraAmalName.Visible = True
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTreeName, Me.ReportLayoutCurrName, Me.ReportLayoutGarmetraAmalName})
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}})
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "سياق الحركة"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionContext.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeCostName.TabIndex = 3
        Me.TreeCostName.TabStop = True
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Top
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
        Me.ReportDrawerLayout.Controls.Add(Me.ProjectName)
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProjectName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ProjectName.TabIndex = 4
        Me.ProjectName.TabStop = True
        Me.ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        Me.ReportLayoutProjectName.Control = Me.ProjectName
        Me.ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutProjectName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutProjectName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutProjectName.Text = "المشروع :"
        Me.ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Top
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
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BranchName.TabIndex = 5
        Me.BranchName.TabStop = True
        Me.ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        Me.ReportLayoutBranchName.Control = Me.BranchName
        Me.ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutBranchName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutBranchName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutBranchName.Text = "الفرع :"
        Me.ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Top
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
        Me.ReportSectionState.Name = "ReportSectionState"
        Me.ReportSectionState.Text = "حالة الحركة"
        Me.ReportSectionState.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionState.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionState.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionState.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionState.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionState.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportDrawerLayout.Controls.Add(Me.ChWaitHarakaOnly)
        Me.ChWaitHarakaOnly.Dock = System.Windows.Forms.DockStyle.None
        Me.ChWaitHarakaOnly.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChWaitHarakaOnly.TabIndex = 6
        Me.ChWaitHarakaOnly.TabStop = True
        Me.ReportLayoutChWaitHarakaOnly.Name = "ReportLayoutChWaitHarakaOnly"
        Me.ReportLayoutChWaitHarakaOnly.Control = Me.ChWaitHarakaOnly
        Me.ReportLayoutChWaitHarakaOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChWaitHarakaOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChWaitHarakaOnly.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChWaitHarakaOnly.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChWaitHarakaOnly.Text = "الحركة المعلقة :"
        Me.ReportLayoutChWaitHarakaOnly.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutChWaitHarakaOnly.TextVisible = False
        Me.ChWaitHarakaOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChWaitHarakaOnly.Properties.OnText = "الحركة المعلقة"
        Me.ChWaitHarakaOnly.Properties.OffText = "الحركة المعلقة"
        Me.ChWaitHarakaOnly.Properties.ShowText = True
        Me.ChWaitHarakaOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitHarakaOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitHarakaOnly.Properties.AutoWidth = False
        Me.ReportLayoutChWaitHarakaOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.RowIndex = 5
        Me.ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ChWaitHarakaOnly.ToolTip = "الحركة المعلقة"
        Me.ReportDrawerLayout.Controls.Add(Me.ShowDeleted)
        Me.ShowDeleted.Dock = System.Windows.Forms.DockStyle.None
        Me.ShowDeleted.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ShowDeleted.TabIndex = 7
        Me.ShowDeleted.TabStop = True
        Me.ReportLayoutShowDeleted.Name = "ReportLayoutShowDeleted"
        Me.ReportLayoutShowDeleted.Control = Me.ShowDeleted
        Me.ReportLayoutShowDeleted.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutShowDeleted.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutShowDeleted.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutShowDeleted.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutShowDeleted.Text = "الحركة المحذوفة :"
        Me.ReportLayoutShowDeleted.TextLocation = DevExpress.Utils.Locations.Top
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
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionContext, Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName, Me.ReportSectionState, Me.ReportLayoutChWaitHarakaOnly, Me.ReportLayoutShowDeleted})
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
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
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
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
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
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
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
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
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Height = 45
        Me.BtnSearch.Visible = True
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث (F11)"
        Me.BtnNew.Visible = True
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر (F1)"
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        Me.PanelControl1.Controls.Add(Me.BtnReportMore)
        Me.BtnReportMore.Name = "BtnReportMore"
        Me.BtnReportMore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportMore.Size = New System.Drawing.Size(98, 41)
        Me.BtnReportMore.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnReportMore.TabStop = False
        Me.BtnReportMore.ToolTip = "أوامر التقرير الإضافية"
        Me.BtnReportMore.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnReportMore.ImageOptions.SvgImage = CType(resources.GetObject("ReportMoreImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportMore.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportMore.Text = "المزيد"
        Me.BtnReportMore.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportMore.ImageOptions.ImageToTextIndent = 6
        Me.ReportCommandsManager.Form = Me
        Me.ReportCommandsManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ReportActionBtnGroupPrint, Me.ReportActionBtnSetAsDon, Me.ReportActionBtnSetAsNotDon, Me.ReportActionBtnRefreshTreeMelsavel})
        Me.ReportCommandsManager.MaxItemId = 4
        Me.ReportCommandsMenu.Manager = Me.ReportCommandsManager
        Me.ReportCommandsMenu.AddItems(New DevExpress.XtraBars.BarItem() {Me.ReportActionBtnGroupPrint, Me.ReportActionBtnSetAsDon, Me.ReportActionBtnSetAsNotDon, Me.ReportActionBtnRefreshTreeMelsavel})
        Me.BtnGroupPrint.Visible = False
        Me.BtnGroupPrint.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnGroupPrint.Name = "ReportActionBtnGroupPrint"
        Me.ReportActionBtnGroupPrint.Caption = "تقرير الحركة المجمع"
        Me.ReportActionBtnGroupPrint.Id = 0
        Me.ReportActionBtnGroupPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnGroupPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnGroupPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnSetAsDon.Visible = False
        Me.BtnSetAsDon.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnSetAsDon.Name = "ReportActionBtnSetAsDon"
        Me.ReportActionBtnSetAsDon.Caption = "مراجعة الحركة المالية"
        Me.ReportActionBtnSetAsDon.Id = 1
        Me.ReportActionBtnSetAsDon.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetAsDon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnSetAsDon.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnSetAsNotDon.Visible = False
        Me.BtnSetAsNotDon.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnSetAsNotDon.Name = "ReportActionBtnSetAsNotDon"
        Me.ReportActionBtnSetAsNotDon.Caption = "إلغاء مراجعة الحركة المالية"
        Me.ReportActionBtnSetAsNotDon.Id = 2
        Me.ReportActionBtnSetAsNotDon.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetAsNotDon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnSetAsNotDon.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnRefreshTreeMelsavel.Visible = False
        Me.BtnRefreshTreeMelsavel.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportActionBtnRefreshTreeMelsavel.Name = "ReportActionBtnRefreshTreeMelsavel"
        Me.ReportActionBtnRefreshTreeMelsavel.Caption = "تحديث رصيد الحسابات في الفترة"
        Me.ReportActionBtnRefreshTreeMelsavel.Id = 3
        Me.ReportActionBtnRefreshTreeMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefreshTreeMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReportActionBtnRefreshTreeMelsavel.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSearch, 3)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnReportMore, 0)
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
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
        Me.colProjectName.VisibleIndex = 100
        Me.GridView1.Columns.Add(Me.colProjectName)
        SilaGridAlignment.CenterColumn(Me.colProjectName)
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
        Me.colBranchName.VisibleIndex = 101
        Me.GridView1.Columns.Add(Me.colBranchName)
        SilaGridAlignment.CenterColumn(Me.colBranchName)
        Me.colFormType_Number.MinWidth = 70
        Me.colDocumentType.MinWidth = 90
        Me.colDocumentWait.MinWidth = 90
        Me.colQaidDon.MinWidth = 90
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
        CType(Me.ReportCommandsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportCommandsManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutShowDeleted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutCurrName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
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
