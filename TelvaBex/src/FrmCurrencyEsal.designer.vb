Partial Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCurrencyEsal))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnPrev = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchEsal = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentNo = New DevExpress.XtraEditors.TextEdit()
        Me.SaveTime = New DevExpress.XtraEditors.TextEdit()
        Me.LabelProject = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectItemID = New DevExpress.XtraEditors.TextEdit()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.ReceiptPostingAction = New DevExpress.XtraEditors.SimpleButton()
        Me.SumCurrCost_da = New DevExpress.XtraEditors.TextEdit()
        Me.CurrCost_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.ChHideTreeMelsavel_da = New DevExpress.XtraEditors.CheckEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupDefultCurrQema = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalAlQema_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrSarf_da = New DevExpress.XtraEditors.TextEdit()
        Me.LblCurrSarf_da = New DevExpress.XtraEditors.LabelControl()
        Me.CurrID_da = New DevExpress.XtraEditors.TextEdit()
        Me.CurrName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AlqemaText_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.CurrEsalAlQema_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.EsalNote = New DevExpress.XtraEditors.MemoEdit()
        Me.TreeCostID_da = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupDa = New DevExpress.XtraEditors.GroupControl()
        Me.CurrencyBalanceScopeDa = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.LblCurrNameQema = New DevExpress.XtraEditors.LabelControl()
        Me.BtnKashfHesab_da = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeMelsavel_da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupMa = New DevExpress.XtraEditors.GroupControl()
        Me.CurrencyBalanceScopeMa = New DevExpress.XtraEditors.LabelControl()
        Me.IsReEnterQema_ma = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.ChHideTreeMelsavel_ma = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AlqemaText_ma = New DevExpress.XtraEditors.TextEdit()
        Me.CurrCost_ma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.SumCurrCost_ma = New DevExpress.XtraEditors.TextEdit()
        Me.EsalAlQema_ma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrEsalAlQema_ma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrSarf_ma = New DevExpress.XtraEditors.TextEdit()
        Me.LblCurrSarf_ma = New DevExpress.XtraEditors.LabelControl()
        Me.CurrID_ma = New DevExpress.XtraEditors.TextEdit()
        Me.CurrName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnKashfHesab_ma = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeCostID_ma = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_ma = New DevExpress.XtraEditors.TextEdit()
        Me.TreeMelsavel_ma = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentWait = New DevExpress.XtraEditors.LabelControl()
        Me.MobileNo = New System.Windows.Forms.Label()
        Me.QaidNote = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentID = New DevExpress.XtraEditors.LabelControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.DonDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupCustomer = New DevExpress.XtraEditors.GroupControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.BtnKashfHesab_Customer = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeID_Customer = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl28 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName_Customer = New DevExpress.XtraEditors.ComboBoxEdit()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EsalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SumCurrCost_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrCost_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHideTreeMelsavel_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupDefultCurrQema, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupDefultCurrQema.SuspendLayout()
        CType(Me.EsalAlQema_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrSarf_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrID_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrName_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AlqemaText_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrEsalAlQema_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EsalNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupDa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupDa.SuspendLayout()
        CType(Me.TreeID_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeMelsavel_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupMa, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupMa.SuspendLayout()
        CType(Me.IsReEnterQema_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHideTreeMelsavel_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AlqemaText_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrCost_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.SumCurrCost_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EsalAlQema_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrEsalAlQema_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrSarf_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrID_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrName_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeMelsavel_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.GroupCustomer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupCustomer.SuspendLayout()
        CType(Me.TreeID_Customer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Customer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl1.Controls.Add(Me.BtnPrev)
        Me.GroupControl1.Controls.Add(Me.BtnNext)
        Me.GroupControl1.Controls.Add(Me.BtnSearchEsal)
        Me.GroupControl1.Controls.Add(Me.LabelControl10)
        Me.GroupControl1.Controls.Add(Me.DocumentNo)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.ProjectItemID)
        Me.GroupControl1.Controls.Add(Me.ProjectName)
        Me.GroupControl1.Controls.Add(Me.LabelProject)
        Me.GroupControl1.Controls.Add(Me.SaveTime)
        Me.GroupControl1.Controls.Add(Me.QaidID)
        Me.GroupControl1.Controls.Add(Me.LabelControl13)
        Me.GroupControl1.Controls.Add(Me.DocumentDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.EsalID)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(6, 23)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(929, 54)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الإيـصـال"
        '
        'BtnPrev
        '
        Me.BtnPrev.Appearance.Options.UseFont = True
        Me.BtnPrev.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnPrev.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrev.Location = New System.Drawing.Point(824, 19)
        Me.BtnPrev.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrev.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnPrev.Size = New System.Drawing.Size(24, 17)
        Me.BtnPrev.TabIndex = 1
        Me.BtnPrev.TabStop = False
        Me.BtnPrev.ToolTip = "السابق (F5)"
        '
        'BtnNext
        '
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnNext.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNext.Location = New System.Drawing.Point(754, 19)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNext.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnNext.Size = New System.Drawing.Size(24, 17)
        Me.BtnNext.TabIndex = 3
        Me.BtnNext.TabStop = False
        Me.BtnNext.ToolTip = "التالي (F4)"
        '
        'BtnSearchEsal
        '
        Me.BtnSearchEsal.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchEsal.Appearance.Options.UseFont = True
        Me.BtnSearchEsal.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnSearchEsal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnSearchEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearchEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearchEsal.Location = New System.Drawing.Point(711, 11)
        Me.BtnSearchEsal.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchEsal.Name = "BtnSearchEsal"
        Me.BtnSearchEsal.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchEsal.Size = New System.Drawing.Size(32, 32)
        Me.BtnSearchEsal.TabIndex = 4
        Me.BtnSearchEsal.TabStop = False
        Me.BtnSearchEsal.ToolTip = "البحث عـن إيصـالات"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(650, 21)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl10.TabIndex = 5
        Me.LabelControl10.Text = "رقم المستند :"
        '
        'DocumentNo
        '
        Me.DocumentNo.EnterMoveNextControl = True
        Me.DocumentNo.Location = New System.Drawing.Point(559, 16)
        Me.DocumentNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocumentNo.Name = "DocumentNo"
        Me.DocumentNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DocumentNo.Size = New System.Drawing.Size(87, 22)
        Me.DocumentNo.TabIndex = 6
        Me.DocumentNo.TabStop = False
        '
        'SaveTime
        '
        Me.SaveTime.Location = New System.Drawing.Point(257, 16)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Properties.Appearance.Options.UseTextOptions = True
        Me.SaveTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaveTime.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SaveTime.Properties.ReadOnly = True
        Me.SaveTime.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SaveTime.Size = New System.Drawing.Size(56, 22)
        Me.SaveTime.TabIndex = 11
        Me.SaveTime.TabStop = False
        Me.SaveTime.Tag = "SkipDirtyEvent"
        '
        'LabelProject
        '
        Me.LabelProject.Location = New System.Drawing.Point(202, 21)
        Me.LabelProject.Name = "LabelProject"
        Me.LabelProject.Size = New System.Drawing.Size(47, 13)
        Me.LabelProject.TabIndex = 40
        Me.LabelProject.Text = "المشروع :"
        Me.LabelProject.Visible = False
        '
        'ProjectName
        '
        Me.ProjectName.Location = New System.Drawing.Point(10, 16)
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(187, 22)
        Me.ProjectName.TabIndex = 41
        Me.ProjectName.TabStop = False
        Me.ProjectName.ToolTip = "مشروع الإيصال؛ يُكتب على كل سطر قيد"
        Me.ProjectName.Visible = False
        '
        'ProjectID
        '
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(185, 16)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabIndex = 42
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        '
        'ProjectItemID
        '
        Me.ProjectItemID.EnterMoveNextControl = True
        Me.ProjectItemID.Location = New System.Drawing.Point(185, 16)
        Me.ProjectItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectItemID.Name = "ProjectItemID"
        Me.ProjectItemID.Properties.ReadOnly = True
        Me.ProjectItemID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectItemID.TabIndex = 42
        Me.ProjectItemID.TabStop = False
        Me.ProjectItemID.Visible = False
        '
        'QaidID
        '
        Me.QaidID.Location = New System.Drawing.Point(443, 16)
        Me.QaidID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidID.Properties.ReadOnly = True
        Me.QaidID.Size = New System.Drawing.Size(57, 22)
        Me.QaidID.TabIndex = 8
        Me.QaidID.TabStop = False
        Me.QaidID.Tag = "SkipDirtyEvent"
        Me.QaidID.ToolTip = "رقم العملية"
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(505, 21)
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl13.TabIndex = 7
        Me.LabelControl13.Text = "رقم القيد :"
        '
        'DocumentDate
        '
        Me.DocumentDate.EditValue = Nothing
        Me.DocumentDate.Location = New System.Drawing.Point(314, 16)
        Me.DocumentDate.Name = "DocumentDate"
        Me.DocumentDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Size = New System.Drawing.Size(82, 22)
        Me.DocumentDate.TabIndex = 10
        Me.DocumentDate.TabStop = False
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(400, 21)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl7.TabIndex = 9
        Me.LabelControl7.Text = "التاريخ :"
        '
        'EsalID
        '
        Me.EsalID.Location = New System.Drawing.Point(752, 16)
        Me.EsalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.EsalID.Name = "EsalID"
        Me.EsalID.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalID.Properties.ReadOnly = True
        Me.EsalID.Size = New System.Drawing.Size(98, 22)
        Me.EsalID.TabIndex = 2
        Me.EsalID.TabStop = False
        Me.EsalID.Tag = "SkipDirtyEvent"
        Me.EsalID.ToolTip = "رقم العملية"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(854, 21)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم الإيصال :"
        '
        'LblTitel
        '
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.Location = New System.Drawing.Point(0, 0)
        Me.LblTitel.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.LblTitel.Name = "LblTitel"
        '
        'ReceiptPostingAction
        '
        Me.ReceiptPostingAction.Name = "ReceiptPostingAction"
        Me.ReceiptPostingAction.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReceiptPostingAction.Appearance.Options.UseFont = True
        Me.ReceiptPostingAction.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReceiptPostingAction.Dock = System.Windows.Forms.DockStyle.Right
        Me.ReceiptPostingAction.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.ReceiptPostingAction.ImageOptions.ImageToTextIndent = 4
        SilaDocumentActionVisuals.ApplyIcon(Me.ReceiptPostingAction, True, 32)
        Me.ReceiptPostingAction.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.ReceiptPostingAction.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.ReceiptPostingAction.Size = New System.Drawing.Size(145, 41)
        Me.ReceiptPostingAction.TabIndex = 29
        Me.ReceiptPostingAction.TabStop = False
        Me.ReceiptPostingAction.Text = "اعتماد المستند"
        Me.ReceiptPostingAction.ToolTip = "ترحيل المستند وحفظ قيده"
        Me.ReceiptPostingAction.Visible = False
        '
        'LblTitel
        '
        Me.LblTitel.Size = New System.Drawing.Size(943, 23)
        Me.LblTitel.TabIndex = 1
        '
        'SumCurrCost_da
        '
        Me.SumCurrCost_da.Location = New System.Drawing.Point(3, 2)
        Me.SumCurrCost_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SumCurrCost_da.Name = "SumCurrCost_da"
        Me.SumCurrCost_da.Properties.Appearance.Options.UseTextOptions = True
        Me.SumCurrCost_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SumCurrCost_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SumCurrCost_da.Properties.ReadOnly = True
        Me.SumCurrCost_da.Size = New System.Drawing.Size(120, 22)
        Me.SumCurrCost_da.TabIndex = 1
        Me.SumCurrCost_da.TabStop = False
        Me.SumCurrCost_da.ToolTip = "التكلفة"
        '
        'CurrCost_da
        '
        Me.CurrCost_da.EnterMoveNextControl = True
        Me.CurrCost_da.Location = New System.Drawing.Point(344, 66)
        Me.CurrCost_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrCost_da.Name = "CurrCost_da"
        Me.CurrCost_da.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrCost_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrCost_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrCost_da.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrCost_da.Size = New System.Drawing.Size(120, 22)
        Me.CurrCost_da.TabIndex = 15
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(469, 71)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl6.TabIndex = 14
        Me.LabelControl6.Text = "التكلفة :"
        '
        'ChHideTreeMelsavel_da
        '
        Me.ChHideTreeMelsavel_da.EnterMoveNextControl = True
        Me.ChHideTreeMelsavel_da.Location = New System.Drawing.Point(224, 69)
        Me.ChHideTreeMelsavel_da.Name = "ChHideTreeMelsavel_da"
        Me.ChHideTreeMelsavel_da.Properties.AutoWidth = True
        Me.ChHideTreeMelsavel_da.Properties.Caption = ""
        Me.ChHideTreeMelsavel_da.Size = New System.Drawing.Size(20, 20)
        Me.ChHideTreeMelsavel_da.TabIndex = 16
        Me.ChHideTreeMelsavel_da.TabStop = False
        Me.ChHideTreeMelsavel_da.ToolTip = "إخفاء رصيد الحساب"
        '
        'GridControl1
        '
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(10, 86)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(237, 73)
        Me.GridControl1.TabIndex = 17
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colCurrName, Me.colCurrMelsavel})
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colCurrName
        '
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.Caption = "الـعـمـلـة"
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.MinWidth = 16
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.OptionsColumn.AllowEdit = False
        Me.colCurrName.OptionsColumn.AllowFocus = False
        Me.colCurrName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrName.OptionsColumn.AllowMove = False
        Me.colCurrName.OptionsColumn.AllowShowHide = False
        Me.colCurrName.OptionsColumn.ReadOnly = True
        Me.colCurrName.Visible = True
        Me.colCurrName.VisibleIndex = 0
        Me.colCurrName.Width = 64
        '
        'colCurrMelsavel
        '
        Me.colCurrMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrMelsavel.Caption = "الـرصـيـد"
        Me.colCurrMelsavel.FieldName = "CurrMelsavel"
        Me.colCurrMelsavel.MinWidth = 16
        Me.colCurrMelsavel.Name = "colCurrMelsavel"
        Me.colCurrMelsavel.OptionsColumn.AllowEdit = False
        Me.colCurrMelsavel.OptionsColumn.AllowFocus = False
        Me.colCurrMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrMelsavel.OptionsColumn.AllowMove = False
        Me.colCurrMelsavel.OptionsColumn.AllowShowHide = False
        Me.colCurrMelsavel.OptionsColumn.ReadOnly = True
        Me.colCurrMelsavel.Visible = True
        Me.colCurrMelsavel.VisibleIndex = 1
        Me.colCurrMelsavel.Width = 109
        '
        'GroupDefultCurrQema
        '
        Me.GroupDefultCurrQema.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl16)
        Me.GroupDefultCurrQema.Controls.Add(Me.SumCurrCost_da)
        Me.GroupDefultCurrQema.Controls.Add(Me.EsalAlQema_da)
        Me.GroupDefultCurrQema.Location = New System.Drawing.Point(340, 95)
        Me.GroupDefultCurrQema.Name = "GroupDefultCurrQema"
        Me.GroupDefultCurrQema.ShowCaption = False
        Me.GroupDefultCurrQema.Size = New System.Drawing.Size(294, 27)
        Me.GroupDefultCurrQema.TabIndex = 165
        Me.GroupDefultCurrQema.Text = "القيمة بالدينـار"
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(128, 7)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl16.TabIndex = 1
        Me.LabelControl16.Text = "التكلفة :"
        '
        'EsalAlQema_da
        '
        Me.EsalAlQema_da.EnterMoveNextControl = True
        Me.EsalAlQema_da.Location = New System.Drawing.Point(173, 2)
        Me.EsalAlQema_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalAlQema_da.Name = "EsalAlQema_da"
        Me.EsalAlQema_da.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalAlQema_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalAlQema_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalAlQema_da.Properties.ReadOnly = True
        Me.EsalAlQema_da.Size = New System.Drawing.Size(120, 22)
        Me.EsalAlQema_da.TabIndex = 0
        Me.EsalAlQema_da.TabStop = False
        Me.EsalAlQema_da.ToolTip = "القيمة المقابلة"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(849, 71)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "الـعـملـة :"
        '
        'CurrSarf_da
        '
        Me.CurrSarf_da.EnterMoveNextControl = True
        Me.CurrSarf_da.Location = New System.Drawing.Point(723, 96)
        Me.CurrSarf_da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrSarf_da.Name = "CurrSarf_da"
        Me.CurrSarf_da.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrSarf_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrSarf_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrSarf_da.Properties.ReadOnly = True
        Me.CurrSarf_da.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrSarf_da.Size = New System.Drawing.Size(120, 22)
        Me.CurrSarf_da.TabIndex = 10
        Me.CurrSarf_da.TabStop = True
        Me.CurrSarf_da.ToolTip = "سعر الصرف"
        Me.CurrSarf_da.Visible = False
        '
        'LblCurrSarf_da
        '
        Me.LblCurrSarf_da.Location = New System.Drawing.Point(849, 101)
        Me.LblCurrSarf_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LblCurrSarf_da.Name = "LblCurrSarf_da"
        Me.LblCurrSarf_da.Size = New System.Drawing.Size(63, 13)
        Me.LblCurrSarf_da.TabIndex = 194
        Me.LblCurrSarf_da.Text = "سعر الصرف :"
        Me.LblCurrSarf_da.Visible = False
        '
        'CurrID_da
        '
        Me.CurrID_da.EnterMoveNextControl = True
        Me.CurrID_da.Location = New System.Drawing.Point(831, 66)
        Me.CurrID_da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrID_da.Name = "CurrID_da"
        Me.CurrID_da.Properties.ReadOnly = True
        Me.CurrID_da.Size = New System.Drawing.Size(12, 22)
        Me.CurrID_da.TabIndex = 8
        Me.CurrID_da.TabStop = False
        Me.CurrID_da.ToolTip = "رقم العملية"
        Me.CurrID_da.Visible = False
        '
        'CurrName_da
        '
        Me.CurrName_da.EditValue = "الدينار - 1.0000"
        Me.CurrName_da.Location = New System.Drawing.Point(692, 66)
        Me.CurrName_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrName_da.Name = "CurrName_da"
        Me.CurrName_da.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.CurrName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CurrName_da.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrName_da.Size = New System.Drawing.Size(151, 22)
        Me.CurrName_da.TabIndex = 11
        Me.CurrName_da.Tag = "*"
        '
        'LabelBranch
        '
        Me.LabelBranch.Location = New System.Drawing.Point(397, 138)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 190
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        '
        'BranchName
        '
        Me.BranchName.Location = New System.Drawing.Point(253, 133)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(140, 22)
        Me.BranchName.TabIndex = 191
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فرع المستند: فرع الجلسة تلقائيًا، ويُغيَّر بصلاحية «تغيير فرع المستند»"
        Me.BranchName.Visible = False
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(380, 133)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabIndex = 192
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        '
        'AlqemaText_da
        '
        Me.AlqemaText_da.Location = New System.Drawing.Point(253, 129)
        Me.AlqemaText_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AlqemaText_da.Name = "AlqemaText_da"
        Me.AlqemaText_da.Properties.Appearance.Options.UseTextOptions = True
        Me.AlqemaText_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlqemaText_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AlqemaText_da.Properties.AutoHeight = False
        Me.AlqemaText_da.Properties.ReadOnly = True
        Me.AlqemaText_da.Size = New System.Drawing.Size(590, 30)
        Me.AlqemaText_da.TabIndex = 22
        '
        'CurrEsalAlQema_da
        '
        Me.CurrEsalAlQema_da.EnterMoveNextControl = True
        Me.CurrEsalAlQema_da.Location = New System.Drawing.Point(514, 66)
        Me.CurrEsalAlQema_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrEsalAlQema_da.Name = "CurrEsalAlQema_da"
        Me.CurrEsalAlQema_da.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrEsalAlQema_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrEsalAlQema_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrEsalAlQema_da.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrEsalAlQema_da.Size = New System.Drawing.Size(120, 22)
        Me.CurrEsalAlQema_da.TabIndex = 13
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(639, 71)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl9.TabIndex = 12
        Me.LabelControl9.Text = "القيـمـة :"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(854, 258)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl8.TabIndex = 1
        Me.LabelControl8.Text = "الـبـيـان :"
        '
        'EsalNote
        '
        Me.EsalNote.Location = New System.Drawing.Point(16, 254)
        Me.EsalNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalNote.Name = "EsalNote"
        Me.EsalNote.Size = New System.Drawing.Size(833, 136)
        Me.EsalNote.TabIndex = 2
        '
        'TreeCostID_da
        '
        Me.TreeCostID_da.EnterMoveNextControl = True
        Me.TreeCostID_da.Location = New System.Drawing.Point(233, 34)
        Me.TreeCostID_da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID_da.Name = "TreeCostID_da"
        Me.TreeCostID_da.Properties.ReadOnly = True
        Me.TreeCostID_da.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID_da.TabIndex = 5
        Me.TreeCostID_da.TabStop = False
        Me.TreeCostID_da.ToolTip = "رقم العملية"
        Me.TreeCostID_da.Visible = False
        '
        'TreeCostName_da
        '
        Me.TreeCostName_da.EnterMoveNextControl = True
        Me.TreeCostName_da.Location = New System.Drawing.Point(10, 34)
        Me.TreeCostName_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName_da.Name = "TreeCostName_da"
        Me.TreeCostName_da.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeCostName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName_da.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName_da.Size = New System.Drawing.Size(237, 22)
        Me.TreeCostName_da.TabIndex = 6
        Me.TreeCostName_da.TabStop = False
        Me.TreeCostName_da.Tag = "*"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(251, 39)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 4
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'GroupDa
        '
        Me.CurrencyBalanceScopeDa.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.CurrencyBalanceScopeDa.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CurrencyBalanceScopeDa.Appearance.Options.UseTextOptions = True
        Me.CurrencyBalanceScopeDa.Location = New System.Drawing.Point(10, 65)
        Me.CurrencyBalanceScopeDa.Size = New System.Drawing.Size(208, 19)
        Me.CurrencyBalanceScopeDa.Name = "CurrencyBalanceScopeDa"
        Me.CurrencyBalanceScopeDa.Text = "رصيد فرع العمل"
        Me.CurrencyBalanceScopeDa.Visible = False
        Me.GroupDa.Controls.Add(Me.CurrencyBalanceScopeDa)
        Me.GroupDa.Controls.Add(Me.BranchID)
        Me.GroupDa.Controls.Add(Me.BranchName)
        Me.GroupDa.Controls.Add(Me.LabelBranch)
        Me.GroupDa.Controls.Add(Me.TreeID_da)
        Me.GroupDa.Controls.Add(Me.LabelControl15)
        Me.GroupDa.Controls.Add(Me.ChHideTreeMelsavel_da)
        Me.GroupDa.Controls.Add(Me.LblCurrNameQema)
        Me.GroupDa.Controls.Add(Me.GridControl1)
        Me.GroupDa.Controls.Add(Me.BtnKashfHesab_da)
        Me.GroupDa.Controls.Add(Me.AlqemaText_da)
        Me.GroupDa.Controls.Add(Me.CurrCost_da)
        Me.GroupDa.Controls.Add(Me.TreeMelsavel_da)
        Me.GroupDa.Controls.Add(Me.LabelControl6)
        Me.GroupDa.Controls.Add(Me.GroupDefultCurrQema)
        Me.GroupDa.Controls.Add(Me.TreeCostID_da)
        Me.GroupDa.Controls.Add(Me.LabelControl5)
        Me.GroupDa.Controls.Add(Me.LabelControl4)
        Me.GroupDa.Controls.Add(Me.CurrEsalAlQema_da)
        Me.GroupDa.Controls.Add(Me.LabelControl9)
        Me.GroupDa.Controls.Add(Me.TreeCostName_da)
        Me.GroupDa.Controls.Add(Me.CurrSarf_da)
        Me.GroupDa.Controls.Add(Me.LblCurrSarf_da)
        Me.GroupDa.Controls.Add(Me.LabelControl27)
        Me.GroupDa.Controls.Add(Me.CurrID_da)
        Me.GroupDa.Controls.Add(Me.CurrName_da)
        Me.GroupDa.Controls.Add(Me.TreeName_da)
        Me.GroupDa.Location = New System.Drawing.Point(6, 83)
        Me.GroupDa.Name = "GroupDa"
        Me.GroupDa.Size = New System.Drawing.Size(929, 166)
        Me.GroupDa.TabIndex = 0
        Me.GroupDa.Text = "دائن - الحساب الذي سُحِب منه المبلغ لشراء العملة"
        '
        'TreeID_da
        '
        Me.TreeID_da.EnterMoveNextControl = True
        Me.TreeID_da.Location = New System.Drawing.Point(831, 34)
        Me.TreeID_da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_da.Name = "TreeID_da"
        Me.TreeID_da.Properties.ReadOnly = True
        Me.TreeID_da.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_da.TabIndex = 1
        Me.TreeID_da.TabStop = False
        Me.TreeID_da.ToolTip = "رقم العملية"
        Me.TreeID_da.Visible = False
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(849, 138)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl15.TabIndex = 21
        Me.LabelControl15.Text = "القيمة بالحروف :"
        '
        'LblCurrNameQema
        '
        Me.LblCurrNameQema.Location = New System.Drawing.Point(639, 102)
        Me.LblCurrNameQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LblCurrNameQema.Name = "LblCurrNameQema"
        Me.LblCurrNameQema.Size = New System.Drawing.Size(41, 13)
        Me.LblCurrNameQema.TabIndex = 20
        Me.LblCurrNameQema.Text = "المقابـل :"
        '
        'BtnKashfHesab_da
        '
        Me.BtnKashfHesab_da.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnKashfHesab_da.Appearance.Options.UseFont = True
        Me.BtnKashfHesab_da.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnKashfHesab_da.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_da.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab_da.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnKashfHesab_da.Location = New System.Drawing.Point(321, 34)
        Me.BtnKashfHesab_da.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab_da.Name = "BtnKashfHesab_da"
        Me.BtnKashfHesab_da.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab_da.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab_da.Size = New System.Drawing.Size(22, 22)
        Me.BtnKashfHesab_da.TabIndex = 3
        Me.BtnKashfHesab_da.TabStop = False
        Me.BtnKashfHesab_da.ToolTip = "كشـف حسـاب"
        '
        'TreeMelsavel_da
        '
        Me.TreeMelsavel_da.Location = New System.Drawing.Point(833, 97)
        Me.TreeMelsavel_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeMelsavel_da.Name = "TreeMelsavel_da"
        Me.TreeMelsavel_da.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeMelsavel_da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeMelsavel_da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeMelsavel_da.Properties.ReadOnly = True
        Me.TreeMelsavel_da.Size = New System.Drawing.Size(10, 22)
        Me.TreeMelsavel_da.TabIndex = 18
        Me.TreeMelsavel_da.TabStop = False
        Me.TreeMelsavel_da.Visible = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(849, 39)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "اسم الحساب :"
        '
        'TreeName_da
        '
        Me.TreeName_da.Location = New System.Drawing.Point(344, 34)
        Me.TreeName_da.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_da.Name = "TreeName_da"
        Me.TreeName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_da.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_da.Size = New System.Drawing.Size(499, 22)
        Me.TreeName_da.TabIndex = 2
        Me.TreeName_da.Tag = ""
        '
        'GroupMa
        '
        Me.CurrencyBalanceScopeMa.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.CurrencyBalanceScopeMa.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CurrencyBalanceScopeMa.Appearance.Options.UseTextOptions = True
        Me.CurrencyBalanceScopeMa.Location = New System.Drawing.Point(10, 65)
        Me.CurrencyBalanceScopeMa.Size = New System.Drawing.Size(208, 19)
        Me.CurrencyBalanceScopeMa.Name = "CurrencyBalanceScopeMa"
        Me.CurrencyBalanceScopeMa.Text = "رصيد فرع العمل"
        Me.CurrencyBalanceScopeMa.Visible = False
        Me.GroupMa.Controls.Add(Me.CurrencyBalanceScopeMa)
        Me.GroupMa.Controls.Add(Me.IsReEnterQema_ma)
        Me.GroupMa.Controls.Add(Me.LabelControl11)
        Me.GroupMa.Controls.Add(Me.ChHideTreeMelsavel_ma)
        Me.GroupMa.Controls.Add(Me.LabelControl12)
        Me.GroupMa.Controls.Add(Me.GridControl2)
        Me.GroupMa.Controls.Add(Me.AlqemaText_ma)
        Me.GroupMa.Controls.Add(Me.CurrCost_ma)
        Me.GroupMa.Controls.Add(Me.LabelControl14)
        Me.GroupMa.Controls.Add(Me.GroupControl2)
        Me.GroupMa.Controls.Add(Me.LabelControl18)
        Me.GroupMa.Controls.Add(Me.CurrEsalAlQema_ma)
        Me.GroupMa.Controls.Add(Me.LabelControl19)
        Me.GroupMa.Controls.Add(Me.CurrSarf_ma)
        Me.GroupMa.Controls.Add(Me.LblCurrSarf_ma)
        Me.GroupMa.Controls.Add(Me.CurrID_ma)
        Me.GroupMa.Controls.Add(Me.CurrName_ma)
        Me.GroupMa.Controls.Add(Me.BtnKashfHesab_ma)
        Me.GroupMa.Controls.Add(Me.TreeCostID_ma)
        Me.GroupMa.Controls.Add(Me.TreeCostName_ma)
        Me.GroupMa.Controls.Add(Me.LabelControl3)
        Me.GroupMa.Controls.Add(Me.TreeID_ma)
        Me.GroupMa.Controls.Add(Me.TreeMelsavel_ma)
        Me.GroupMa.Controls.Add(Me.LabelControl2)
        Me.GroupMa.Controls.Add(Me.TreeName_ma)
        Me.GroupMa.Location = New System.Drawing.Point(6, 394)
        Me.GroupMa.Name = "GroupMa"
        Me.GroupMa.Size = New System.Drawing.Size(929, 166)
        Me.GroupMa.TabIndex = 5
        Me.GroupMa.Text = "مدين - الحساب الذي استقبلت فيه العملة المشتراة"
        '
        'IsReEnterQema_ma
        '
        Me.IsReEnterQema_ma.EditValue = True
        Me.IsReEnterQema_ma.EnterMoveNextControl = True
        Me.IsReEnterQema_ma.Location = New System.Drawing.Point(692, 96)
        Me.IsReEnterQema_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.IsReEnterQema_ma.Name = "IsReEnterQema_ma"
        Me.IsReEnterQema_ma.Properties.AutoWidth = True
        Me.IsReEnterQema_ma.Properties.OffText = "إدخال المبلغ إلى الحساب"
        Me.IsReEnterQema_ma.Properties.OnText = "صرف مباشر للقيمة"
        Me.IsReEnterQema_ma.Size = New System.Drawing.Size(155, 24)
        Me.IsReEnterQema_ma.TabIndex = 19
        Me.IsReEnterQema_ma.ToolTip = "مفعّل: صرف مباشر للقيمة بلا قيد إضافي. غير مفعّل: يُسجَّل أيضًا قيد «دخول مبلغ إلى الحساب» على حساب الطرف."
        Me.IsReEnterQema_ma.Visible = False
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(849, 138)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl11.TabIndex = 19
        Me.LabelControl11.Text = "القيمة بالحروف :"
        '
        'ChHideTreeMelsavel_ma
        '
        Me.ChHideTreeMelsavel_ma.EnterMoveNextControl = True
        Me.ChHideTreeMelsavel_ma.Location = New System.Drawing.Point(224, 69)
        Me.ChHideTreeMelsavel_ma.Name = "ChHideTreeMelsavel_ma"
        Me.ChHideTreeMelsavel_ma.Properties.AutoWidth = True
        Me.ChHideTreeMelsavel_ma.Properties.Caption = ""
        Me.ChHideTreeMelsavel_ma.Size = New System.Drawing.Size(20, 20)
        Me.ChHideTreeMelsavel_ma.TabIndex = 16
        Me.ChHideTreeMelsavel_ma.TabStop = False
        Me.ChHideTreeMelsavel_ma.ToolTip = "إخفاء رصيد الحساب"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(639, 102)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl12.TabIndex = 20
        Me.LabelControl12.Text = "المقابـل :"
        '
        'GridControl2
        '
        Me.GridControl2.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl2.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl2.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl2.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl2.Location = New System.Drawing.Point(10, 86)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(237, 73)
        Me.GridControl2.TabIndex = 17
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Appearance.Row.Options.UseFont = True
        Me.GridView2.Appearance.Row.Options.UseTextOptions = True
        Me.GridView2.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2})
        Me.GridView2.DetailHeight = 267
        Me.GridView2.FixedLineWidth = 1
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView2.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView2.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'GridColumn1
        '
        Me.GridColumn1.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn1.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn1.Caption = "الـعـمـلـة"
        Me.GridColumn1.FieldName = "CurrName"
        Me.GridColumn1.MinWidth = 16
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.OptionsColumn.AllowEdit = False
        Me.GridColumn1.OptionsColumn.AllowFocus = False
        Me.GridColumn1.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridColumn1.OptionsColumn.AllowMove = False
        Me.GridColumn1.OptionsColumn.AllowShowHide = False
        Me.GridColumn1.OptionsColumn.ReadOnly = True
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        Me.GridColumn1.Width = 64
        '
        'GridColumn2
        '
        Me.GridColumn2.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn2.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn2.Caption = "الـرصـيـد"
        Me.GridColumn2.FieldName = "CurrMelsavel"
        Me.GridColumn2.MinWidth = 16
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.OptionsColumn.AllowEdit = False
        Me.GridColumn2.OptionsColumn.AllowFocus = False
        Me.GridColumn2.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridColumn2.OptionsColumn.AllowMove = False
        Me.GridColumn2.OptionsColumn.AllowShowHide = False
        Me.GridColumn2.OptionsColumn.ReadOnly = True
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        Me.GridColumn2.Width = 109
        '
        'AlqemaText_ma
        '
        Me.AlqemaText_ma.Location = New System.Drawing.Point(253, 129)
        Me.AlqemaText_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AlqemaText_ma.Name = "AlqemaText_ma"
        Me.AlqemaText_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.AlqemaText_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlqemaText_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AlqemaText_ma.Properties.AutoHeight = False
        Me.AlqemaText_ma.Properties.ReadOnly = True
        Me.AlqemaText_ma.Size = New System.Drawing.Size(590, 30)
        Me.AlqemaText_ma.TabIndex = 21
        '
        'CurrCost_ma
        '
        Me.CurrCost_ma.EnterMoveNextControl = True
        Me.CurrCost_ma.Location = New System.Drawing.Point(344, 66)
        Me.CurrCost_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrCost_ma.Name = "CurrCost_ma"
        Me.CurrCost_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrCost_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrCost_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrCost_ma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrCost_ma.Size = New System.Drawing.Size(120, 22)
        Me.CurrCost_ma.TabIndex = 15
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(469, 71)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl14.TabIndex = 14
        Me.LabelControl14.Text = "التكلفة :"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.LabelControl17)
        Me.GroupControl2.Controls.Add(Me.SumCurrCost_ma)
        Me.GroupControl2.Controls.Add(Me.EsalAlQema_ma)
        Me.GroupControl2.Location = New System.Drawing.Point(340, 95)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(294, 27)
        Me.GroupControl2.TabIndex = 187
        Me.GroupControl2.Text = "القيمة بالدينـار"
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(128, 7)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl17.TabIndex = 1
        Me.LabelControl17.Text = "التكلفة :"
        '
        'SumCurrCost_ma
        '
        Me.SumCurrCost_ma.Location = New System.Drawing.Point(3, 2)
        Me.SumCurrCost_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SumCurrCost_ma.Name = "SumCurrCost_ma"
        Me.SumCurrCost_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.SumCurrCost_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SumCurrCost_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SumCurrCost_ma.Properties.ReadOnly = True
        Me.SumCurrCost_ma.Size = New System.Drawing.Size(120, 22)
        Me.SumCurrCost_ma.TabIndex = 0
        Me.SumCurrCost_ma.TabStop = False
        Me.SumCurrCost_ma.ToolTip = "التكلفة"
        '
        'EsalAlQema_ma
        '
        Me.EsalAlQema_ma.EnterMoveNextControl = True
        Me.EsalAlQema_ma.Location = New System.Drawing.Point(173, 2)
        Me.EsalAlQema_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EsalAlQema_ma.Name = "EsalAlQema_ma"
        Me.EsalAlQema_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.EsalAlQema_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EsalAlQema_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EsalAlQema_ma.Properties.ReadOnly = True
        Me.EsalAlQema_ma.Size = New System.Drawing.Size(120, 22)
        Me.EsalAlQema_ma.TabIndex = 0
        Me.EsalAlQema_ma.TabStop = False
        Me.EsalAlQema_ma.ToolTip = "القيمة المقابلة"
        '
        'LabelControl18
        '
        Me.LabelControl18.Location = New System.Drawing.Point(849, 71)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl18.TabIndex = 7
        Me.LabelControl18.Text = "الـعـملـة :"
        '
        'CurrEsalAlQema_ma
        '
        Me.CurrEsalAlQema_ma.EnterMoveNextControl = True
        Me.CurrEsalAlQema_ma.Location = New System.Drawing.Point(514, 66)
        Me.CurrEsalAlQema_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrEsalAlQema_ma.Name = "CurrEsalAlQema_ma"
        Me.CurrEsalAlQema_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrEsalAlQema_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrEsalAlQema_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrEsalAlQema_ma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrEsalAlQema_ma.Size = New System.Drawing.Size(120, 22)
        Me.CurrEsalAlQema_ma.TabIndex = 13
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(639, 71)
        Me.LabelControl19.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl19.TabIndex = 12
        Me.LabelControl19.Text = "القيـمـة :"
        '
        'CurrSarf_ma
        '
        Me.CurrSarf_ma.EnterMoveNextControl = True
        Me.CurrSarf_ma.Location = New System.Drawing.Point(723, 96)
        Me.CurrSarf_ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrSarf_ma.Name = "CurrSarf_ma"
        Me.CurrSarf_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrSarf_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrSarf_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrSarf_ma.Properties.ReadOnly = True
        Me.CurrSarf_ma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrSarf_ma.Size = New System.Drawing.Size(120, 22)
        Me.CurrSarf_ma.TabIndex = 10
        Me.CurrSarf_ma.TabStop = True
        Me.CurrSarf_ma.ToolTip = "سعر الصرف"
        Me.CurrSarf_ma.Visible = False
        '
        'LblCurrSarf_ma
        '
        Me.LblCurrSarf_ma.Location = New System.Drawing.Point(849, 101)
        Me.LblCurrSarf_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LblCurrSarf_ma.Name = "LblCurrSarf_ma"
        Me.LblCurrSarf_ma.Size = New System.Drawing.Size(63, 13)
        Me.LblCurrSarf_ma.TabIndex = 195
        Me.LblCurrSarf_ma.Text = "سعر الصرف :"
        Me.LblCurrSarf_ma.Visible = False
        '
        'CurrID_ma
        '
        Me.CurrID_ma.EnterMoveNextControl = True
        Me.CurrID_ma.Location = New System.Drawing.Point(831, 66)
        Me.CurrID_ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrID_ma.Name = "CurrID_ma"
        Me.CurrID_ma.Properties.ReadOnly = True
        Me.CurrID_ma.Size = New System.Drawing.Size(12, 22)
        Me.CurrID_ma.TabIndex = 8
        Me.CurrID_ma.TabStop = False
        Me.CurrID_ma.ToolTip = "رقم العملية"
        Me.CurrID_ma.Visible = False
        '
        'CurrName_ma
        '
        Me.CurrName_ma.EditValue = "الدينار - 1.0000"
        Me.CurrName_ma.Location = New System.Drawing.Point(692, 66)
        Me.CurrName_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrName_ma.Name = "CurrName_ma"
        Me.CurrName_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.CurrName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CurrName_ma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrName_ma.Size = New System.Drawing.Size(151, 22)
        Me.CurrName_ma.TabIndex = 11
        Me.CurrName_ma.Tag = "*"
        '
        'BtnKashfHesab_ma
        '
        Me.BtnKashfHesab_ma.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnKashfHesab_ma.Appearance.Options.UseFont = True
        Me.BtnKashfHesab_ma.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnKashfHesab_ma.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_ma.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab_ma.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnKashfHesab_ma.Location = New System.Drawing.Point(321, 34)
        Me.BtnKashfHesab_ma.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab_ma.Name = "BtnKashfHesab_ma"
        Me.BtnKashfHesab_ma.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab_ma.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab_ma.Size = New System.Drawing.Size(22, 22)
        Me.BtnKashfHesab_ma.TabIndex = 3
        Me.BtnKashfHesab_ma.TabStop = False
        Me.BtnKashfHesab_ma.ToolTip = "كشـف حسـاب"
        '
        'TreeCostID_ma
        '
        Me.TreeCostID_ma.EnterMoveNextControl = True
        Me.TreeCostID_ma.Location = New System.Drawing.Point(235, 34)
        Me.TreeCostID_ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID_ma.Name = "TreeCostID_ma"
        Me.TreeCostID_ma.Properties.ReadOnly = True
        Me.TreeCostID_ma.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID_ma.TabIndex = 5
        Me.TreeCostID_ma.TabStop = False
        Me.TreeCostID_ma.ToolTip = "رقم العملية"
        Me.TreeCostID_ma.Visible = False
        '
        'TreeCostName_ma
        '
        Me.TreeCostName_ma.EnterMoveNextControl = True
        Me.TreeCostName_ma.Location = New System.Drawing.Point(10, 34)
        Me.TreeCostName_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName_ma.Name = "TreeCostName_ma"
        Me.TreeCostName_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeCostName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName_ma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName_ma.Size = New System.Drawing.Size(237, 22)
        Me.TreeCostName_ma.TabIndex = 6
        Me.TreeCostName_ma.TabStop = False
        Me.TreeCostName_ma.Tag = "*"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(251, 39)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl3.TabIndex = 4
        Me.LabelControl3.Text = "مركز التكلفة :"
        '
        'TreeID_ma
        '
        Me.TreeID_ma.EnterMoveNextControl = True
        Me.TreeID_ma.Location = New System.Drawing.Point(831, 34)
        Me.TreeID_ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_ma.Name = "TreeID_ma"
        Me.TreeID_ma.Properties.ReadOnly = True
        Me.TreeID_ma.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_ma.TabIndex = 1
        Me.TreeID_ma.TabStop = False
        Me.TreeID_ma.ToolTip = "رقم العملية"
        Me.TreeID_ma.Visible = False
        '
        'TreeMelsavel_ma
        '
        Me.TreeMelsavel_ma.Location = New System.Drawing.Point(833, 97)
        Me.TreeMelsavel_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeMelsavel_ma.Name = "TreeMelsavel_ma"
        Me.TreeMelsavel_ma.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeMelsavel_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeMelsavel_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeMelsavel_ma.Properties.ReadOnly = True
        Me.TreeMelsavel_ma.Size = New System.Drawing.Size(10, 22)
        Me.TreeMelsavel_ma.TabIndex = 18
        Me.TreeMelsavel_ma.TabStop = False
        Me.TreeMelsavel_ma.Visible = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(849, 39)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl2.TabIndex = 0
        Me.LabelControl2.Text = "اسم الحساب :"
        '
        'TreeName_ma
        '
        Me.TreeName_ma.Location = New System.Drawing.Point(344, 34)
        Me.TreeName_ma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_ma.Name = "TreeName_ma"
        Me.TreeName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_ma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_ma.Size = New System.Drawing.Size(499, 22)
        Me.TreeName_ma.TabIndex = 2
        Me.TreeName_ma.Tag = ""
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.DonDocumentLable)
        Me.PanelControl1.Controls.Add(Me.DeletedDocumentLable)
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Controls.Add(Me.ReceiptPostingAction)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 570)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(943, 45)
        Me.PanelControl1.TabIndex = 100
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.ShiftID)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentWait)
        Me.GroupInVisibleField.Controls.Add(Me.MobileNo)
        Me.GroupInVisibleField.Controls.Add(Me.QaidNote)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentType)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentID)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(343, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        '
        'ShiftID
        '
        Me.ShiftID.Location = New System.Drawing.Point(288, 6)
        Me.ShiftID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Size = New System.Drawing.Size(35, 13)
        Me.ShiftID.TabIndex = 13
        Me.ShiftID.Text = "ShiftID"
        '
        'DocumentWait
        '
        Me.DocumentWait.Location = New System.Drawing.Point(237, 24)
        Me.DocumentWait.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentWait.Name = "DocumentWait"
        Me.DocumentWait.Size = New System.Drawing.Size(77, 13)
        Me.DocumentWait.TabIndex = 29
        Me.DocumentWait.Text = "DocumentWait"
        '
        'MobileNo
        '
        Me.MobileNo.AutoSize = True
        Me.MobileNo.Location = New System.Drawing.Point(152, 24)
        Me.MobileNo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MobileNo.Name = "MobileNo"
        Me.MobileNo.Size = New System.Drawing.Size(58, 13)
        Me.MobileNo.TabIndex = 28
        Me.MobileNo.Tag = ""
        Me.MobileNo.Text = "MobileNo"
        '
        'QaidNote
        '
        Me.QaidNote.Location = New System.Drawing.Point(99, 24)
        Me.QaidNote.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidNote.Name = "QaidNote"
        Me.QaidNote.Size = New System.Drawing.Size(49, 13)
        Me.QaidNote.TabIndex = 10
        Me.QaidNote.Text = "QaidNote"
        '
        'DocumentType
        '
        Me.DocumentType.Location = New System.Drawing.Point(16, 24)
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Size = New System.Drawing.Size(75, 13)
        Me.DocumentType.TabIndex = 9
        Me.DocumentType.Text = "DocumentType"
        '
        'DocumentID
        '
        Me.DocumentID.Location = New System.Drawing.Point(170, 6)
        Me.DocumentID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentID.Name = "DocumentID"
        Me.DocumentID.Size = New System.Drawing.Size(64, 13)
        Me.DocumentID.TabIndex = 8
        Me.DocumentID.Text = "DocumentID"
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(16, 6)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(51, 6)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(99, 6)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        '
        'DonDocumentLable
        '
        Me.DonDocumentLable.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.DonDocumentLable.Appearance.ForeColor = System.Drawing.Color.Red
        Me.DonDocumentLable.Appearance.Options.UseFont = True
        Me.DonDocumentLable.Appearance.Options.UseForeColor = True
        Me.DonDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DonDocumentLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.DonDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DonDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DonDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DonDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DonDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DonDocumentLable.Location = New System.Drawing.Point(379, 2)
        Me.DonDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DonDocumentLable.Name = "DonDocumentLable"
        Me.DonDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DonDocumentLable.Size = New System.Drawing.Size(145, 41)
        Me.DonDocumentLable.TabIndex = 39
        Me.DonDocumentLable.TabStop = False
        Me.DonDocumentLable.Tag = ""
        Me.DonDocumentLable.Text = "مستند مقفـل !!"
        Me.DonDocumentLable.ToolTip = "مستند مقفـل !!"
        Me.DonDocumentLable.Visible = False
        '
        'DeletedDocumentLable
        '
        Me.DeletedDocumentLable.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.DeletedDocumentLable.Appearance.ForeColor = System.Drawing.Color.Red
        Me.DeletedDocumentLable.Appearance.Options.UseFont = True
        Me.DeletedDocumentLable.Appearance.Options.UseForeColor = True
        Me.DeletedDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DeletedDocumentLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.DeletedDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DeletedDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DeletedDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DeletedDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DeletedDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DeletedDocumentLable.Location = New System.Drawing.Point(524, 2)
        Me.DeletedDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DeletedDocumentLable.Size = New System.Drawing.Size(162, 41)
        Me.DeletedDocumentLable.TabIndex = 37
        Me.DeletedDocumentLable.TabStop = False
        Me.DeletedDocumentLable.Tag = ""
        Me.DeletedDocumentLable.Text = "مستند محذوف !!"
        Me.DeletedDocumentLable.ToolTip = "مستند محذوف !!"
        Me.DeletedDocumentLable.Visible = False
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(686, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 38
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(737, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة. F12 يعتمد المستند الجديد أو المعلّق ثم يطبعه"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(788, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1 أو Ctrl+N)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(839, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(890, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10 أو Ctrl+S)"
        '
        'GroupCustomer
        '
        Me.GroupCustomer.Controls.Add(Me.BtnKashfHesab_Customer)
        Me.GroupCustomer.Controls.Add(Me.TreeID_Customer)
        Me.GroupCustomer.Controls.Add(Me.LabelControl28)
        Me.GroupCustomer.Controls.Add(Me.TreeName_Customer)
        Me.GroupCustomer.Location = New System.Drawing.Point(6, 331)
        Me.GroupCustomer.Name = "GroupCustomer"
        Me.GroupCustomer.Size = New System.Drawing.Size(929, 59)
        Me.GroupCustomer.TabIndex = 101
        Me.GroupCustomer.Text = "حسـاب العميــل - تسوية عملية البيع في حساب العميــل"
        Me.GroupCustomer.Visible = False
        '
        'BtnKashfHesab_Customer
        '
        Me.BtnKashfHesab_Customer.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnKashfHesab_Customer.Appearance.Options.UseFont = True
        Me.BtnKashfHesab_Customer.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnKashfHesab_Customer.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_Customer.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab_Customer.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnKashfHesab_Customer.Location = New System.Drawing.Point(10, 28)
        Me.BtnKashfHesab_Customer.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab_Customer.Name = "BtnKashfHesab_Customer"
        Me.BtnKashfHesab_Customer.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab_Customer.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab_Customer.Size = New System.Drawing.Size(22, 22)
        Me.BtnKashfHesab_Customer.TabIndex = 3
        Me.BtnKashfHesab_Customer.TabStop = False
        Me.BtnKashfHesab_Customer.ToolTip = "كشـف حسـاب"
        '
        'TreeID_Customer
        '
        Me.TreeID_Customer.EnterMoveNextControl = True
        Me.TreeID_Customer.Location = New System.Drawing.Point(831, 28)
        Me.TreeID_Customer.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Customer.Name = "TreeID_Customer"
        Me.TreeID_Customer.Properties.ReadOnly = True
        Me.TreeID_Customer.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_Customer.TabIndex = 1
        Me.TreeID_Customer.TabStop = False
        Me.TreeID_Customer.ToolTip = "رقم العملية"
        Me.TreeID_Customer.Visible = False
        '
        'LabelControl28
        '
        Me.LabelControl28.Location = New System.Drawing.Point(849, 33)
        Me.LabelControl28.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl28.Name = "LabelControl28"
        Me.LabelControl28.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl28.TabIndex = 0
        Me.LabelControl28.Text = "اسم العميل :"
        '
        'TreeName_Customer
        '
        Me.TreeName_Customer.Location = New System.Drawing.Point(39, 28)
        Me.TreeName_Customer.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Customer.Name = "TreeName_Customer"
        Me.TreeName_Customer.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.TreeName_Customer.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Customer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Customer.Size = New System.Drawing.Size(804, 22)
        Me.TreeName_Customer.TabIndex = 2
        Me.TreeName_Customer.TabStop = False
        Me.TreeName_Customer.Tag = ""
        '
        'FrmCurrencyEsal
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(943, 689)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "EsalID"
        Me.SaveStatus.RecordNumberControlName = "DocumentNo"
        Me.SaveStatus.RecordTitleControlName = "LblTitel"
        Me.SaveStatus.TrackedInputControlNames = "DocumentNo;DocumentDate;TreeName_da;TreeName_ma;TreeName_Customer;TreeCostName_da;TreeCostName_ma;CurrName_da;CurrName_ma;CurrSarf_da;CurrSarf_ma;CurrCost_da;CurrCost_ma;CurrEsalAlQema_da;CurrEsalAlQema_ma;EsalAlQema_da;EsalAlQema_ma;EsalNote;ProjectName;BranchName"
        Me.Controls.Add(Me.GroupCustomer)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.GroupMa)
        Me.Controls.Add(Me.GroupDa)
        Me.Controls.Add(Me.GroupControl1)
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Width = 30
        Me.ClassificationEditor.Visible = False
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        Me.Controls.Add(Me.LblTitel)
        Me.Controls.Add(Me.EsalNote)
        Me.Controls.Add(Me.LabelControl8)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(673, 553)
        Me.Name = "FrmCurrencyEsal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "تعدد العملات"
        Me.Text = "إذن بيع عملة"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SumCurrCost_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrCost_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHideTreeMelsavel_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupDefultCurrQema, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDefultCurrQema.ResumeLayout(False)
        Me.GroupDefultCurrQema.PerformLayout()
        CType(Me.EsalAlQema_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrSarf_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrID_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrName_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AlqemaText_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrEsalAlQema_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupDa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDa.ResumeLayout(False)
        Me.GroupDa.PerformLayout()
        CType(Me.TreeID_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeMelsavel_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupMa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupMa.ResumeLayout(False)
        Me.GroupMa.PerformLayout()
        CType(Me.IsReEnterQema_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHideTreeMelsavel_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AlqemaText_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrCost_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.SumCurrCost_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EsalAlQema_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrEsalAlQema_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrSarf_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrID_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrName_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeMelsavel_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.GroupCustomer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupCustomer.ResumeLayout(False)
        Me.GroupCustomer.PerformLayout()
        CType(Me.TreeID_Customer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Customer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
