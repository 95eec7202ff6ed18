<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchEsal
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.pnlWorkspaceRibbon = New DevExpress.XtraEditors.PanelControl()
        Me.ribbonWorkspaceEsal = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.barWorkspaceEsalTaswyaKhazena = New DevExpress.XtraBars.BarButtonItem()
        Me.barWorkspaceEsalTaswyaCard = New DevExpress.XtraBars.BarButtonItem()
        Me.barWorkspaceEsalReport = New DevExpress.XtraBars.BarButtonItem()
        Me.barWorkspaceEsalRefresh = New DevExpress.XtraBars.BarButtonItem()
        Me.ribbonPageWorkspaceEsal = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgWorkspaceEsalQabd = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ribbonPageWorkspaceEsalSarf = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgWorkspaceEsalSarf = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ribbonPageWorkspaceEsalTahweel = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgWorkspaceEsalTahweel = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ribbonPageWorkspaceEsalTaswyaKhazena = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgWorkspaceEsalTaswya = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ribbonPageWorkspaceEsalTaswyaCard = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgWorkspaceEsalTaswyaCard = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgWorkspaceEsalReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.EsalSaarchType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelProject = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.pnlSearchGridHost = New DevExpress.XtraEditors.PanelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.colDocumentStateName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEsalID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID_ma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_ma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID_da = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_da = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalAlQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalAlkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlWorkspaceRibbon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlWorkspaceRibbon.SuspendLayout()
        CType(Me.ribbonWorkspaceEsal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EsalSaarchType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlSearchGridHost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSearchGridHost.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'pnlWorkspaceRibbon
        '
        Me.pnlWorkspaceRibbon.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlWorkspaceRibbon.Controls.Add(Me.ribbonWorkspaceEsal)
        Me.pnlWorkspaceRibbon.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlWorkspaceRibbon.Location = New System.Drawing.Point(0, 0)
        Me.pnlWorkspaceRibbon.Name = "pnlWorkspaceRibbon"
        Me.pnlWorkspaceRibbon.Size = New System.Drawing.Size(779, 128)
        Me.pnlWorkspaceRibbon.TabIndex = 2
        '
        'ribbonWorkspaceEsal
        '
        Me.ribbonWorkspaceEsal.AllowMinimizeRibbon = False
        Me.ribbonWorkspaceEsal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ribbonWorkspaceEsal.ExpandCollapseItem.Id = 0
        Me.ribbonWorkspaceEsal.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.ribbonWorkspaceEsal.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonWorkspaceEsal.ExpandCollapseItem, Me.barWorkspaceEsalTaswyaKhazena, Me.barWorkspaceEsalTaswyaCard, Me.barWorkspaceEsalReport, Me.barWorkspaceEsalRefresh})
        Me.ribbonWorkspaceEsal.Location = New System.Drawing.Point(0, 0)
        Me.ribbonWorkspaceEsal.MaxItemId = 5
        Me.ribbonWorkspaceEsal.Name = "ribbonWorkspaceEsal"
        Me.ribbonWorkspaceEsal.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.ribbonPageWorkspaceEsal, Me.ribbonPageWorkspaceEsalSarf, Me.ribbonPageWorkspaceEsalTahweel, Me.ribbonPageWorkspaceEsalTaswyaKhazena, Me.ribbonPageWorkspaceEsalTaswyaCard})
        Me.ribbonWorkspaceEsal.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ribbonWorkspaceEsal.RibbonStyle = CType(9, DevExpress.XtraBars.Ribbon.RibbonControlStyle)
        Me.ribbonWorkspaceEsal.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonWorkspaceEsal.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonWorkspaceEsal.ShowMoreCommandsButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonWorkspaceEsal.Size = New System.Drawing.Size(779, 128)
        Me.ribbonWorkspaceEsal.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'barWorkspaceEsalTaswyaKhazena
        '
        Me.barWorkspaceEsalTaswyaKhazena.Caption = "تسوية خزينة"
        Me.barWorkspaceEsalTaswyaKhazena.Id = 1
        Me.barWorkspaceEsalTaswyaKhazena.Name = "barWorkspaceEsalTaswyaKhazena"
        '
        'barWorkspaceEsalTaswyaCard
        '
        Me.barWorkspaceEsalTaswyaCard.Caption = "تسوية بطاقة"
        Me.barWorkspaceEsalTaswyaCard.Id = 2
        Me.barWorkspaceEsalTaswyaCard.Name = "barWorkspaceEsalTaswyaCard"
        '
        'barWorkspaceEsalReport
        '
        Me.barWorkspaceEsalReport.Caption = "التقارير"
        Me.barWorkspaceEsalReport.Id = 3
        Me.barWorkspaceEsalReport.Name = "barWorkspaceEsalReport"
        '
        'barWorkspaceEsalRefresh
        '
        Me.barWorkspaceEsalRefresh.Caption = "تحديث"
        Me.barWorkspaceEsalRefresh.Id = 4
        Me.barWorkspaceEsalRefresh.Name = "barWorkspaceEsalRefresh"
        '
        'ribbonPageWorkspaceEsal
        '
        Me.ribbonPageWorkspaceEsal.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgWorkspaceEsalQabd})
        Me.ribbonPageWorkspaceEsal.Name = "ribbonPageWorkspaceEsal"
        Me.ribbonPageWorkspaceEsal.Text = "إيصال قبض"
        '
        'rpgWorkspaceEsalQabd
        '
        Me.rpgWorkspaceEsalQabd.Name = "rpgWorkspaceEsalQabd"
        Me.rpgWorkspaceEsalQabd.Text = "الدفاتر"
        '
        'ribbonPageWorkspaceEsalSarf
        '
        Me.ribbonPageWorkspaceEsalSarf.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgWorkspaceEsalSarf})
        Me.ribbonPageWorkspaceEsalSarf.Name = "ribbonPageWorkspaceEsalSarf"
        Me.ribbonPageWorkspaceEsalSarf.Text = "إيصال صرف"
        '
        'rpgWorkspaceEsalSarf
        '
        Me.rpgWorkspaceEsalSarf.Name = "rpgWorkspaceEsalSarf"
        Me.rpgWorkspaceEsalSarf.Text = "الدفاتر"
        '
        'ribbonPageWorkspaceEsalTahweel
        '
        Me.ribbonPageWorkspaceEsalTahweel.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgWorkspaceEsalTahweel})
        Me.ribbonPageWorkspaceEsalTahweel.Name = "ribbonPageWorkspaceEsalTahweel"
        Me.ribbonPageWorkspaceEsalTahweel.Text = "إيصال تحويل"
        '
        'rpgWorkspaceEsalTahweel
        '
        Me.rpgWorkspaceEsalTahweel.Name = "rpgWorkspaceEsalTahweel"
        Me.rpgWorkspaceEsalTahweel.Text = "الدفاتر"
        '
        'ribbonPageWorkspaceEsalTaswyaKhazena
        '
        Me.ribbonPageWorkspaceEsalTaswyaKhazena.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgWorkspaceEsalTaswya})
        Me.ribbonPageWorkspaceEsalTaswyaKhazena.Name = "ribbonPageWorkspaceEsalTaswyaKhazena"
        Me.ribbonPageWorkspaceEsalTaswyaKhazena.Text = "تسوية خزينة"
        '
        'rpgWorkspaceEsalTaswya
        '
        Me.rpgWorkspaceEsalTaswya.ItemLinks.Add(Me.barWorkspaceEsalTaswyaKhazena)
        Me.rpgWorkspaceEsalTaswya.Name = "rpgWorkspaceEsalTaswya"
        Me.rpgWorkspaceEsalTaswya.Text = "العمليات"
        '
        'ribbonPageWorkspaceEsalTaswyaCard
        '
        Me.ribbonPageWorkspaceEsalTaswyaCard.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgWorkspaceEsalTaswyaCard})
        Me.ribbonPageWorkspaceEsalTaswyaCard.Name = "ribbonPageWorkspaceEsalTaswyaCard"
        Me.ribbonPageWorkspaceEsalTaswyaCard.Text = "تسوية بطاقة"
        '
        'rpgWorkspaceEsalTaswyaCard
        '
        Me.rpgWorkspaceEsalTaswyaCard.ItemLinks.Add(Me.barWorkspaceEsalTaswyaCard)
        Me.rpgWorkspaceEsalTaswyaCard.Name = "rpgWorkspaceEsalTaswyaCard"
        Me.rpgWorkspaceEsalTaswyaCard.Text = "العمليات"
        '
        'rpgWorkspaceEsalReports
        '
        Me.rpgWorkspaceEsalReports.ItemLinks.Add(Me.barWorkspaceEsalReport)
        Me.rpgWorkspaceEsalReports.ItemLinks.Add(Me.barWorkspaceEsalRefresh)
        Me.rpgWorkspaceEsalReports.Name = "rpgWorkspaceEsalReports"
        Me.rpgWorkspaceEsalReports.Text = "أدوات"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BranchID)
        Me.GroupControl1.Controls.Add(Me.BranchName)
        Me.GroupControl1.Controls.Add(Me.LabelBranch)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.ProjectName)
        Me.GroupControl1.Controls.Add(Me.LabelProject)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.EsalSaarchType)
        Me.GroupControl1.Controls.Add(Me.TreeCostName)
        Me.GroupControl1.Controls.Add(Me.LabelControl27)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Controls.Add(Me.ToDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.FromDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 128)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(779, 64)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "البحث عـن إيـصـال"
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(166, 31)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 19
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'EsalSaarchType
        '
        Me.EsalSaarchType.EditValue = "المستخدم الحالي فقط"
        Me.EsalSaarchType.Location = New System.Drawing.Point(568, 31)
        Me.EsalSaarchType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalSaarchType.Name = "EsalSaarchType"
        Me.EsalSaarchType.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalSaarchType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalSaarchType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalSaarchType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EsalSaarchType.Properties.Items.AddRange(New Object() {"المستخدم الحالي فقط", "جـمــيـــــــع المستخدمين"})
        Me.EsalSaarchType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EsalSaarchType.Size = New System.Drawing.Size(132, 22)
        Me.EsalSaarchType.TabIndex = 2
        Me.EsalSaarchType.TabStop = False
        Me.EsalSaarchType.Tag = "index"
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(5, 31)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(173, 22)
        Me.TreeCostName.TabIndex = 20
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelProject
        '
        Me.LabelProject.Location = New System.Drawing.Point(188, 67)
        Me.LabelProject.Name = "LabelProject"
        Me.LabelProject.Size = New System.Drawing.Size(47, 13)
        Me.LabelProject.TabIndex = 90
        Me.LabelProject.Text = "المشروع :"
        Me.LabelProject.Visible = False
        '
        'ProjectName
        '
        Me.ProjectName.Location = New System.Drawing.Point(5, 62)
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(173, 22)
        Me.ProjectName.TabIndex = 91
        Me.ProjectName.TabStop = False
        Me.ProjectName.ToolTip = "المشروع"
        Me.ProjectName.Visible = False
        '
        'LabelBranch
        '
        Me.LabelBranch.Location = New System.Drawing.Point(421, 67)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 195
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        '
        'BranchName
        '
        Me.BranchName.Location = New System.Drawing.Point(242, 62)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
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
        Me.BranchID.Location = New System.Drawing.Point(403, 62)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabIndex = 197
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        '
        'ProjectID
        '
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(166, 62)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabIndex = 92
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(188, 36)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 18
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(705, 36)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl6.TabIndex = 1
        Me.LabelControl6.Text = "عـرض قيود:"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(257, 31)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(97, 22)
        Me.ToDate.TabIndex = 0
        Me.ToDate.TabStop = False
        Me.ToDate.ToolTip = "اضغط مفتاح الـ ENTER للبحث بالتاريخ"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(360, 36)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl1.TabIndex = 5
        Me.LabelControl1.Text = "إلى تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(414, 31)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(97, 22)
        Me.FromDate.TabIndex = 4
        Me.FromDate.TabStop = False
        Me.FromDate.ToolTip = "اضغط مفتاح الـ ENTER للبحث بالتاريخ"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(517, 36)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 3
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'pnlSearchGridHost
        '
        Me.pnlSearchGridHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlSearchGridHost.Controls.Add(Me.GridControl1)
        Me.pnlSearchGridHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSearchGridHost.Location = New System.Drawing.Point(0, 192)
        Me.pnlSearchGridHost.Name = "pnlSearchGridHost"
        Me.pnlSearchGridHost.Size = New System.Drawing.Size(779, 289)
        Me.pnlSearchGridHost.TabIndex = 3
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(779, 289)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEsalID, Me.colDocumentDate, Me.colDocumentNo, Me.colDocumentType, Me.colTreeID_ma, Me.colTreeName_ma, Me.colTreeID_da, Me.colTreeName_da, Me.colEsalAlQema, Me.colEsalAlkhasm, Me.colEsalNote, Me.colUserID, Me.colUserName, Me.colDocumentWait, Me.colDocumentStateName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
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
        Me.colEsalID.OptionsColumn.AllowFocus = False
        Me.colEsalID.OptionsColumn.AllowShowHide = False
        Me.colEsalID.OptionsColumn.ReadOnly = True
        Me.colEsalID.Visible = True
        Me.colEsalID.VisibleIndex = 0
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
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.AllowShowHide = False
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 2
        Me.colDocumentDate.Width = 70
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
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentNo.Width = 79
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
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
        Me.colTreeName_ma.OptionsColumn.AllowFocus = False
        Me.colTreeName_ma.Visible = True
        Me.colTreeName_ma.VisibleIndex = 3
        Me.colTreeName_ma.Width = 133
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
        Me.colTreeName_da.OptionsColumn.AllowFocus = False
        Me.colTreeName_da.Visible = True
        Me.colTreeName_da.VisibleIndex = 4
        Me.colTreeName_da.Width = 123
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
        Me.colEsalAlQema.FieldName = "CurrEsalAlQema"
        Me.colEsalAlQema.Name = "colEsalAlQema"
        Me.colEsalAlQema.OptionsColumn.AllowFocus = False
        Me.colEsalAlQema.Visible = True
        Me.colEsalAlQema.VisibleIndex = 5
        Me.colEsalAlQema.Width = 78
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
        Me.colEsalAlkhasm.FieldName = "CurrEsalAlkhasm"
        Me.colEsalAlkhasm.Name = "colEsalAlkhasm"
        Me.colEsalAlkhasm.OptionsColumn.AllowFocus = False
        Me.colEsalAlkhasm.Visible = True
        Me.colEsalAlkhasm.VisibleIndex = 6
        Me.colEsalAlkhasm.Width = 78
        '
        'colEsalNote
        '
        Me.colEsalNote.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalNote.Caption = "البيـان"
        Me.colEsalNote.FieldName = "EsalNote"
        Me.colEsalNote.Name = "colEsalNote"
        Me.colEsalNote.OptionsColumn.AllowFocus = False
        Me.colEsalNote.Visible = True
        Me.colEsalNote.VisibleIndex = 8
        Me.colEsalNote.Width = 94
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
        Me.colUserName.OptionsColumn.AllowFocus = False
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 7
        Me.colUserName.Width = 96
        '
        'colDocumentWait
        '
        Me.colDocumentWait.Caption = "DocumentWait"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        '
        'FrmSearchEsal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(779, 481)
        Me.Controls.Add(Me.pnlSearchGridHost)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.pnlWorkspaceRibbon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmSearchEsal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "البحث عـن إيـصـال"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlWorkspaceRibbon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlWorkspaceRibbon.ResumeLayout(False)
        Me.pnlWorkspaceRibbon.PerformLayout()
        CType(Me.ribbonWorkspaceEsal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalSaarchType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlSearchGridHost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSearchGridHost.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        '
        'colDocumentStateName
        '
        Me.colDocumentStateName.Caption = "الحالة"
        Me.colDocumentStateName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentStateName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentStateName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentStateName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentStateName.FieldName = "DocumentStateName"
        Me.colDocumentStateName.Name = "colDocumentStateName"
        Me.colDocumentStateName.OptionsColumn.AllowEdit = False
        Me.colDocumentStateName.OptionsColumn.AllowFocus = False
        Me.colDocumentStateName.VisibleIndex = 0
        Me.colDocumentStateName.Visible = False
        Me.colDocumentStateName.Width = 125

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents pnlSearchGridHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName_ma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID_da As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName_da As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID_ma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEsalAlQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEsalNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents colEsalAlkhasm As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalSaarchType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelProject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colEsalID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentWait As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pnlWorkspaceRibbon As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ribbonWorkspaceEsal As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents barWorkspaceEsalTaswyaKhazena As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barWorkspaceEsalTaswyaCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barWorkspaceEsalReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barWorkspaceEsalRefresh As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ribbonPageWorkspaceEsal As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ribbonPageWorkspaceEsalSarf As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ribbonPageWorkspaceEsalTahweel As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ribbonPageWorkspaceEsalTaswyaKhazena As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ribbonPageWorkspaceEsalTaswyaCard As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgWorkspaceEsalQabd As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgWorkspaceEsalSarf As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgWorkspaceEsalTahweel As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgWorkspaceEsalTaswya As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgWorkspaceEsalTaswyaCard As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgWorkspaceEsalReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents colDocumentStateName As DevExpress.XtraGrid.Columns.GridColumn
End Class
