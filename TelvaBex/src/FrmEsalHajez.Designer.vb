Partial Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        ClassificationEditor = New VelratoDocumentClassificationEditor()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEsalHajez))
        AlqemaText = New DevExpress.XtraEditors.TextEdit()
        LabelBranch = New DevExpress.XtraEditors.LabelControl()
        BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        BranchID = New DevExpress.XtraEditors.TextEdit()
        LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        EsalAlkhasm = New DevExpress.XtraEditors.TextEdit()
        LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        GroupQema = New DevExpress.XtraEditors.GroupControl()
        LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        DriverQema = New DevExpress.XtraEditors.TextEdit()
        LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        BaladyQema = New DevExpress.XtraEditors.TextEdit()
        NaqabaQema = New DevExpress.XtraEditors.TextEdit()
        EsalNote = New DevExpress.XtraEditors.MemoEdit()
        EsalAlQema = New DevExpress.XtraEditors.TextEdit()
        LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        TreeName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        BtnKashfHesab_da = New DevExpress.XtraEditors.SimpleButton()
        TreeID_da = New DevExpress.XtraEditors.TextEdit()
        LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        TreeCostName_ma = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        TreeID_ma = New DevExpress.XtraEditors.TextEdit()
        TreeName_da = New DevExpress.XtraEditors.ComboBoxEdit()
        BtnKashfHesab_ma = New DevExpress.XtraEditors.SimpleButton()
        GroupMa = New DevExpress.XtraEditors.GroupControl()
        TreeCostID_ma = New DevExpress.XtraEditors.TextEdit()
        GroupDa = New DevExpress.XtraEditors.GroupControl()
        TreeMobile2 = New DevExpress.XtraEditors.TextEdit()
        LabelProject = New DevExpress.XtraEditors.LabelControl()
        ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        ProjectID = New DevExpress.XtraEditors.TextEdit()
        ProjectItemID = New DevExpress.XtraEditors.TextEdit()
        LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        TreeMobile1 = New DevExpress.XtraEditors.TextEdit()
        lbl_mobile = New DevExpress.XtraEditors.LabelControl()
        LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        WelvezoAlsefa = New DevExpress.XtraEditors.ComboBoxEdit()
        TreeNote = New DevExpress.XtraEditors.TextEdit()
        LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        DocumentWait = New DevExpress.XtraEditors.LabelControl()
        BtnWaithigEsalMesg = New DevExpress.XtraEditors.SimpleButton()
        LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        DocumentNo = New DevExpress.XtraEditors.TextEdit()
        SaveTime = New DevExpress.XtraEditors.TextEdit()
        BtnPrev = New DevExpress.XtraEditors.SimpleButton()
        BtnNext = New DevExpress.XtraEditors.SimpleButton()
        QaidID = New DevExpress.XtraEditors.TextEdit()
        LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        BtnSearchEsal = New DevExpress.XtraEditors.SimpleButton()
        DonDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        LblTitel = New DevExpress.XtraEditors.LabelControl()
        PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        ReturnEsalDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        TreeID_DriverNisba = New DevExpress.XtraEditors.LabelControl()
        WelvezoReturnQaidID = New DevExpress.XtraEditors.LabelControl()
        FatoraMasrofID = New DevExpress.XtraEditors.LabelControl()
        MobileNo = New System.Windows.Forms.Label()
        QaidNote = New DevExpress.XtraEditors.LabelControl()
        DocumentType = New DevExpress.XtraEditors.LabelControl()
        CustomerMaxMelsavel = New DevExpress.XtraEditors.LabelControl()
        ItemID = New DevExpress.XtraEditors.LabelControl()
        FatoraType = New DevExpress.XtraEditors.LabelControl()
        FatoraID = New DevExpress.XtraEditors.LabelControl()
        DocumentID = New DevExpress.XtraEditors.LabelControl()
        Del = New DevExpress.XtraEditors.LabelControl()
        SaveUser = New DevExpress.XtraEditors.LabelControl()
        SaveDate = New DevExpress.XtraEditors.LabelControl()
        BtnCopyEsal = New DevExpress.XtraEditors.SimpleButton()
        BtnEsalSarfWelvezoDriver = New DevExpress.XtraEditors.SimpleButton()
        BtnMardodPayShra = New DevExpress.XtraEditors.SimpleButton()
        BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnNew = New DevExpress.XtraEditors.SimpleButton()
        BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        BtnSave = New DevExpress.XtraEditors.SimpleButton()
        DocumentDate = New DevExpress.XtraEditors.DateEdit()
        LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        EsalID = New DevExpress.XtraEditors.TextEdit()
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        SaveStatus = New SilaSaveStatusBar()
        BtnReportDesigner = New DevExpress.XtraEditors.SimpleButton()
        LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        WelvezoNaqlListPrice = New DevExpress.XtraEditors.TextEdit()
        WelvezoFactory = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        WelvezoNaqlCityID = New DevExpress.XtraEditors.TextEdit()
        WelvezoNaqlCityName = New DevExpress.XtraEditors.ComboBoxEdit()
        WelvezoNaqlListID = New DevExpress.XtraEditors.TextEdit()
        LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        WelvezoNaqlListName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        WelvezoFatoraNo = New DevExpress.XtraEditors.TextEdit()
        LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        ChDriverCost = New DevExpress.XtraEditors.ToggleSwitch()
        LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        WelvezoNaqlQema = New DevExpress.XtraEditors.TextEdit()
        LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        WelvezoHajezType = New DevExpress.XtraEditors.ComboBoxEdit()
        WelvezoHajezKmia = New DevExpress.XtraEditors.TextEdit()
        EsalSarfWelvezoDriver = New DevExpress.XtraEditors.LabelControl()
        EsalSarfTypeWelvezoDriver = New DevExpress.XtraEditors.LabelControl()
        CType(AlqemaText.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(EsalAlkhasm.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupQema, ComponentModel.ISupportInitialize).BeginInit()
        GroupQema.SuspendLayout()
        CType(DriverQema.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BaladyQema.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(NaqabaQema.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(EsalNote.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(EsalAlQema.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeName_ma.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeID_da.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostName_ma.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeID_ma.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeName_da.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupMa, ComponentModel.ISupportInitialize).BeginInit()
        GroupMa.SuspendLayout()
        CType(TreeCostID_ma.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupDa, ComponentModel.ISupportInitialize).BeginInit()
        GroupDa.SuspendLayout()
        CType(TreeMobile2.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectItemID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeMobile1.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoAlsefa.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeNote.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DocumentNo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SaveTime.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(QaidID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        CType(GroupInVisibleField, ComponentModel.ISupportInitialize).BeginInit()
        GroupInVisibleField.SuspendLayout()
        CType(DocumentDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(DocumentDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(EsalID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupControl1, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(BtnImageEdit, ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupControl2, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl2.SuspendLayout()
        CType(WelvezoNaqlListPrice.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoFactory.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoNaqlCityID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoNaqlCityName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoNaqlListID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoNaqlListName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoFatoraNo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChDriverCost.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoNaqlQema.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoHajezType.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(WelvezoHajezKmia.Properties, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' LabelBranch
        ' 
        LabelBranch.Location = New Point(361, 91)
        LabelBranch.Name = "LabelBranch"
        LabelBranch.Size = New Size(32, 13)
        LabelBranch.TabIndex = 190
        LabelBranch.Text = "الفرع :"
        LabelBranch.Visible = False
        ' 
        ' BranchName
        ' 
        BranchName.Location = New Point(237, 86)
        BranchName.Margin = New Padding(3, 2, 3, 2)
        BranchName.Name = "BranchName"
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchName.RightToLeft = RightToLeft.Yes
        BranchName.Size = New Size(120, 22)
        BranchName.TabIndex = 191
        BranchName.TabStop = False
        BranchName.ToolTip = "فرع المستند: فرع الجلسة تلقائيًا، ويُغيَّر بصلاحية «تغيير فرع المستند»"
        BranchName.Visible = False
        ' 
        ' BranchID
        ' 
        BranchID.EnterMoveNextControl = True
        BranchID.Location = New Point(345, 86)
        BranchID.Margin = New Padding(9, 8, 9, 8)
        BranchID.Name = "BranchID"
        BranchID.Properties.ReadOnly = True
        BranchID.Size = New Size(12, 22)
        BranchID.TabIndex = 192
        BranchID.TabStop = False
        BranchID.Visible = False
        ' 
        ' AlqemaText
        ' 
        AlqemaText.EnterMoveNextControl = True
        AlqemaText.Location = New Point(237, 85)
        AlqemaText.Margin = New Padding(3, 2, 3, 2)
        AlqemaText.Name = "AlqemaText"
        AlqemaText.Properties.Appearance.Font = New Font("Segoe UI", 9F)
        AlqemaText.Properties.Appearance.Options.UseFont = True
        AlqemaText.Properties.Appearance.Options.UseTextOptions = True
        AlqemaText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        AlqemaText.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AlqemaText.Properties.ReadOnly = True
        AlqemaText.Size = New Size(353, 24)
        AlqemaText.TabIndex = 8
        AlqemaText.TabStop = False
        ' 
        ' LabelControl6
        ' 
        LabelControl6.Location = New Point(595, 62)
        LabelControl6.Margin = New Padding(3, 2, 3, 2)
        LabelControl6.Name = "LabelControl6"
        LabelControl6.Size = New Size(40, 13)
        LabelControl6.TabIndex = 4
        LabelControl6.Text = "الخـصـم :"
        ' 
        ' EsalAlkhasm
        ' 
        EsalAlkhasm.EditValue = ""
        EsalAlkhasm.EnterMoveNextControl = True
        EsalAlkhasm.Location = New Point(237, 57)
        EsalAlkhasm.Margin = New Padding(3, 2, 3, 2)
        EsalAlkhasm.Name = "EsalAlkhasm"
        EsalAlkhasm.Properties.Appearance.ForeColor = Color.Red
        EsalAlkhasm.Properties.Appearance.Options.UseForeColor = True
        EsalAlkhasm.Properties.Appearance.Options.UseTextOptions = True
        EsalAlkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EsalAlkhasm.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EsalAlkhasm.Properties.ReadOnly = True
        EsalAlkhasm.RightToLeft = RightToLeft.No
        EsalAlkhasm.Size = New Size(353, 22)
        EsalAlkhasm.TabIndex = 5
        ' 
        ' LabelControl2
        ' 
        LabelControl2.Location = New Point(594, 34)
        LabelControl2.Margin = New Padding(3, 2, 3, 2)
        LabelControl2.Name = "LabelControl2"
        LabelControl2.Size = New Size(62, 13)
        LabelControl2.TabIndex = 0
        LabelControl2.Text = "اسم الحساب :"
        ' 
        ' LabelControl8
        ' 
        LabelControl8.Location = New Point(595, 118)
        LabelControl8.Margin = New Padding(3, 2, 3, 2)
        LabelControl8.Name = "LabelControl8"
        LabelControl8.Size = New Size(37, 13)
        LabelControl8.TabIndex = 11
        LabelControl8.Text = "الـبـيـان :"
        ' 
        ' GroupQema
        ' 
        GroupQema.Controls.Add(BranchID)
        GroupQema.Controls.Add(BranchName)
        GroupQema.Controls.Add(LabelBranch)
        GroupQema.Controls.Add(LabelControl21)
        GroupQema.Controls.Add(DriverQema)
        GroupQema.Controls.Add(LabelControl17)
        GroupQema.Controls.Add(LabelControl15)
        GroupQema.Controls.Add(BaladyQema)
        GroupQema.Controls.Add(NaqabaQema)
        GroupQema.Controls.Add(AlqemaText)
        GroupQema.Controls.Add(LabelControl6)
        GroupQema.Controls.Add(EsalAlkhasm)
        GroupQema.Controls.Add(LabelControl8)
        GroupQema.Controls.Add(EsalNote)
        GroupQema.Controls.Add(EsalAlQema)
        GroupQema.Controls.Add(LabelControl9)
        GroupQema.Location = New Point(2, 296)
        GroupQema.Name = "GroupQema"
        GroupQema.Size = New Size(668, 167)
        GroupQema.TabIndex = 4
        GroupQema.Text = "بيانات القيمة"
        ' 
        ' LabelControl21
        ' 
        LabelControl21.Location = New Point(140, 91)
        LabelControl21.Margin = New Padding(3, 2, 3, 2)
        LabelControl21.Name = "LabelControl21"
        LabelControl21.Size = New Size(84, 13)
        LabelControl21.TabIndex = 9
        LabelControl21.Text = "مستحقات السائق :"
        ' 
        ' DriverQema
        ' 
        DriverQema.EditValue = ""
        DriverQema.EnterMoveNextControl = True
        DriverQema.Location = New Point(11, 86)
        DriverQema.Margin = New Padding(3, 2, 3, 2)
        DriverQema.Name = "DriverQema"
        DriverQema.Properties.Appearance.ForeColor = Color.Red
        DriverQema.Properties.Appearance.Options.UseForeColor = True
        DriverQema.Properties.Appearance.Options.UseTextOptions = True
        DriverQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DriverQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DriverQema.Properties.ReadOnly = True
        DriverQema.RightToLeft = RightToLeft.No
        DriverQema.Size = New Size(123, 22)
        DriverQema.TabIndex = 10
        DriverQema.TabStop = False
        ' 
        ' LabelControl17
        ' 
        LabelControl17.Location = New Point(140, 62)
        LabelControl17.Margin = New Padding(3, 2, 3, 2)
        LabelControl17.Name = "LabelControl17"
        LabelControl17.Size = New Size(83, 13)
        LabelControl17.TabIndex = 6
        LabelControl17.Text = "عــوائـــــد البلديــة :"
        ' 
        ' LabelControl15
        ' 
        LabelControl15.Location = New Point(140, 34)
        LabelControl15.Margin = New Padding(3, 2, 3, 2)
        LabelControl15.Name = "LabelControl15"
        LabelControl15.Size = New Size(82, 13)
        LabelControl15.TabIndex = 2
        LabelControl15.Text = "عــوائـــــد النقابــة :"
        ' 
        ' BaladyQema
        ' 
        BaladyQema.EditValue = ""
        BaladyQema.EnterMoveNextControl = True
        BaladyQema.Location = New Point(11, 57)
        BaladyQema.Margin = New Padding(3, 2, 3, 2)
        BaladyQema.Name = "BaladyQema"
        BaladyQema.Properties.Appearance.ForeColor = Color.Red
        BaladyQema.Properties.Appearance.Options.UseForeColor = True
        BaladyQema.Properties.Appearance.Options.UseTextOptions = True
        BaladyQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BaladyQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BaladyQema.Properties.ReadOnly = True
        BaladyQema.RightToLeft = RightToLeft.No
        BaladyQema.Size = New Size(123, 22)
        BaladyQema.TabIndex = 7
        BaladyQema.TabStop = False
        ' 
        ' NaqabaQema
        ' 
        NaqabaQema.EditValue = ""
        NaqabaQema.EnterMoveNextControl = True
        NaqabaQema.Location = New Point(11, 27)
        NaqabaQema.Margin = New Padding(3, 2, 3, 2)
        NaqabaQema.Name = "NaqabaQema"
        NaqabaQema.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        NaqabaQema.Properties.Appearance.ForeColor = Color.Red
        NaqabaQema.Properties.Appearance.Options.UseFont = True
        NaqabaQema.Properties.Appearance.Options.UseForeColor = True
        NaqabaQema.Properties.Appearance.Options.UseTextOptions = True
        NaqabaQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NaqabaQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NaqabaQema.Properties.ReadOnly = True
        NaqabaQema.RightToLeft = RightToLeft.No
        NaqabaQema.Size = New Size(123, 26)
        NaqabaQema.TabIndex = 3
        NaqabaQema.TabStop = False
        ' 
        ' EsalNote
        ' 
        EsalNote.EnterMoveNextControl = True
        EsalNote.Location = New Point(9, 114)
        EsalNote.Margin = New Padding(3, 2, 3, 2)
        EsalNote.Name = "EsalNote"
        EsalNote.Size = New Size(580, 47)
        EsalNote.TabIndex = 12
        ' 
        ' EsalAlQema
        ' 
        EsalAlQema.EnterMoveNextControl = True
        EsalAlQema.Location = New Point(237, 27)
        EsalAlQema.Margin = New Padding(3, 2, 3, 2)
        EsalAlQema.Name = "EsalAlQema"
        EsalAlQema.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        EsalAlQema.Properties.Appearance.Options.UseFont = True
        EsalAlQema.Properties.Appearance.Options.UseTextOptions = True
        EsalAlQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EsalAlQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EsalAlQema.Properties.ReadOnly = True
        EsalAlQema.RightToLeft = RightToLeft.No
        EsalAlQema.Size = New Size(353, 26)
        EsalAlQema.TabIndex = 1
        EsalAlQema.TabStop = False
        ' 
        ' LabelControl9
        ' 
        LabelControl9.Location = New Point(595, 34)
        LabelControl9.Margin = New Padding(3, 2, 3, 2)
        LabelControl9.Name = "LabelControl9"
        LabelControl9.Size = New Size(68, 13)
        LabelControl9.TabIndex = 0
        LabelControl9.Text = "قيمة الإيـصال :"
        ' 
        ' TreeName_ma
        ' 
        TreeName_ma.EnterMoveNextControl = True
        TreeName_ma.Location = New Point(237, 29)
        TreeName_ma.Margin = New Padding(3, 2, 3, 2)
        TreeName_ma.Name = "TreeName_ma"
        TreeName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        TreeName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeName_ma.RightToLeft = RightToLeft.Yes
        TreeName_ma.Size = New Size(351, 22)
        TreeName_ma.TabIndex = 2
        TreeName_ma.Tag = ""
        ' 
        ' BtnKashfHesab_da
        ' 
        BtnKashfHesab_da.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        BtnKashfHesab_da.Appearance.Options.UseFont = True
        BtnKashfHesab_da.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnKashfHesab_da.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_da.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnKashfHesab_da.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnKashfHesab_da.Location = New Point(208, 33)
        BtnKashfHesab_da.Margin = New Padding(4, 1, 4, 1)
        BtnKashfHesab_da.Name = "BtnKashfHesab_da"
        BtnKashfHesab_da.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnKashfHesab_da.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.True
        BtnKashfHesab_da.Size = New Size(22, 22)
        BtnKashfHesab_da.TabIndex = 3
        BtnKashfHesab_da.TabStop = False
        BtnKashfHesab_da.ToolTip = "كشـف حسـاب"
        ' 
        ' TreeID_da
        ' 
        TreeID_da.EnterMoveNextControl = True
        TreeID_da.Location = New Point(577, 33)
        TreeID_da.Margin = New Padding(9, 8, 9, 8)
        TreeID_da.Name = "TreeID_da"
        TreeID_da.Properties.ReadOnly = True
        TreeID_da.Size = New Size(12, 22)
        TreeID_da.TabIndex = 1
        TreeID_da.TabStop = False
        TreeID_da.ToolTip = "رقم العملية"
        TreeID_da.Visible = False
        ' 
        ' LabelControl5
        ' 
        LabelControl5.Location = New Point(595, 38)
        LabelControl5.Margin = New Padding(3, 2, 3, 2)
        LabelControl5.Name = "LabelControl5"
        LabelControl5.Size = New Size(62, 13)
        LabelControl5.TabIndex = 0
        LabelControl5.Text = "اسم الحساب :"
        ' 
        ' TreeCostName_ma
        ' 
        TreeCostName_ma.EnterMoveNextControl = True
        TreeCostName_ma.Location = New Point(11, 29)
        TreeCostName_ma.Margin = New Padding(3, 2, 3, 2)
        TreeCostName_ma.Name = "TreeCostName_ma"
        TreeCostName_ma.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName_ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName_ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCostName_ma.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        TreeCostName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeCostName_ma.RightToLeft = RightToLeft.Yes
        TreeCostName_ma.Size = New Size(123, 22)
        TreeCostName_ma.TabIndex = 6
        TreeCostName_ma.Tag = "*"
        ' 
        ' LabelControl3
        ' 
        LabelControl3.Location = New Point(140, 34)
        LabelControl3.Margin = New Padding(3, 2, 3, 2)
        LabelControl3.Name = "LabelControl3"
        LabelControl3.Size = New Size(63, 13)
        LabelControl3.TabIndex = 4
        LabelControl3.Text = "مركز التكلفة :"
        ' 
        ' TreeID_ma
        ' 
        TreeID_ma.EnterMoveNextControl = True
        TreeID_ma.Location = New Point(576, 29)
        TreeID_ma.Margin = New Padding(9, 8, 9, 8)
        TreeID_ma.Name = "TreeID_ma"
        TreeID_ma.Properties.ReadOnly = True
        TreeID_ma.Size = New Size(12, 22)
        TreeID_ma.TabIndex = 1
        TreeID_ma.TabStop = False
        TreeID_ma.ToolTip = "رقم العملية"
        TreeID_ma.Visible = False
        ' 
        ' TreeName_da
        ' 
        TreeName_da.EnterMoveNextControl = True
        TreeName_da.Location = New Point(237, 33)
        TreeName_da.Margin = New Padding(3, 2, 3, 2)
        TreeName_da.Name = "TreeName_da"
        TreeName_da.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        TreeName_da.RightToLeft = RightToLeft.Yes
        TreeName_da.Size = New Size(352, 22)
        TreeName_da.TabIndex = 2
        TreeName_da.Tag = ""
        ' 
        ' BtnKashfHesab_ma
        ' 
        BtnKashfHesab_ma.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        BtnKashfHesab_ma.Appearance.Options.UseFont = True
        BtnKashfHesab_ma.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnKashfHesab_ma.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab_ma.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnKashfHesab_ma.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnKashfHesab_ma.Location = New Point(208, 29)
        BtnKashfHesab_ma.Margin = New Padding(4, 1, 4, 1)
        BtnKashfHesab_ma.Name = "BtnKashfHesab_ma"
        BtnKashfHesab_ma.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnKashfHesab_ma.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.True
        BtnKashfHesab_ma.Size = New Size(22, 22)
        BtnKashfHesab_ma.TabIndex = 3
        BtnKashfHesab_ma.TabStop = False
        BtnKashfHesab_ma.ToolTip = "كشـف حسـاب"
        ' 
        ' GroupMa
        ' 
        GroupMa.Controls.Add(BtnKashfHesab_ma)
        GroupMa.Controls.Add(TreeCostID_ma)
        GroupMa.Controls.Add(TreeCostName_ma)
        GroupMa.Controls.Add(LabelControl3)
        GroupMa.Controls.Add(TreeID_ma)
        GroupMa.Controls.Add(LabelControl2)
        GroupMa.Controls.Add(TreeName_ma)
        GroupMa.Location = New Point(2, 469)
        GroupMa.Name = "GroupMa"
        GroupMa.Size = New Size(668, 64)
        GroupMa.TabIndex = 5
        GroupMa.Text = "الخزيــنــة"
        ' 
        ' TreeCostID_ma
        ' 
        TreeCostID_ma.EnterMoveNextControl = True
        TreeCostID_ma.Location = New Point(122, 29)
        TreeCostID_ma.Margin = New Padding(9, 8, 9, 8)
        TreeCostID_ma.Name = "TreeCostID_ma"
        TreeCostID_ma.Properties.ReadOnly = True
        TreeCostID_ma.Size = New Size(12, 22)
        TreeCostID_ma.TabIndex = 5
        TreeCostID_ma.TabStop = False
        TreeCostID_ma.ToolTip = "رقم العملية"
        TreeCostID_ma.Visible = False
        ' 
        ' GroupDa
        ' 
        GroupDa.Controls.Add(ProjectID)
        GroupDa.Controls.Add(ProjectItemID)
        GroupDa.Controls.Add(ProjectName)
        GroupDa.Controls.Add(LabelProject)
        GroupDa.Controls.Add(TreeMobile2)
        GroupDa.Controls.Add(LabelControl19)
        GroupDa.Controls.Add(TreeMobile1)
        GroupDa.Controls.Add(lbl_mobile)
        GroupDa.Controls.Add(LabelControl12)
        GroupDa.Controls.Add(BtnKashfHesab_da)
        GroupDa.Controls.Add(WelvezoAlsefa)
        GroupDa.Controls.Add(TreeID_da)
        GroupDa.Controls.Add(LabelControl5)
        GroupDa.Controls.Add(TreeName_da)
        GroupDa.Location = New Point(2, 83)
        GroupDa.Name = "GroupDa"
        GroupDa.Size = New Size(668, 91)
        GroupDa.TabIndex = 0
        GroupDa.Text = "بيانات العمــيل"
        ' 
        ' LabelProject
        ' 
        LabelProject.Location = New Point(141, 67)
        LabelProject.Name = "LabelProject"
        LabelProject.Size = New Size(47, 13)
        LabelProject.TabIndex = 40
        LabelProject.Text = "المشروع :"
        LabelProject.Visible = False
        ' 
        ' ProjectName
        ' 
        ProjectName.Location = New Point(11, 62)
        ProjectName.Margin = New Padding(3, 2, 3, 2)
        ProjectName.Name = "ProjectName"
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProjectName.RightToLeft = RightToLeft.Yes
        ProjectName.Size = New Size(123, 22)
        ProjectName.TabIndex = 41
        ProjectName.TabStop = False
        ProjectName.ToolTip = "مشروع الإيصال؛ يُكتب على كل سطر قيد"
        ProjectName.Visible = False
        ' 
        ' ProjectID
        ' 
        ProjectID.EnterMoveNextControl = True
        ProjectID.Location = New Point(122, 62)
        ProjectID.Margin = New Padding(9, 8, 9, 8)
        ProjectID.Name = "ProjectID"
        ProjectID.Properties.ReadOnly = True
        ProjectID.Size = New Size(12, 22)
        ProjectID.TabIndex = 42
        ProjectID.TabStop = False
        ProjectID.Visible = False
        ' 
        ' ProjectItemID
        ' 
        ProjectItemID.EnterMoveNextControl = True
        ProjectItemID.Location = New Point(122, 62)
        ProjectItemID.Margin = New Padding(9, 8, 9, 8)
        ProjectItemID.Name = "ProjectItemID"
        ProjectItemID.Properties.ReadOnly = True
        ProjectItemID.Size = New Size(12, 22)
        ProjectItemID.TabIndex = 42
        ProjectItemID.TabStop = False
        ProjectItemID.Visible = False
        ' 
        ' TreeMobile2
        ' 
        TreeMobile2.Location = New Point(237, 62)
        TreeMobile2.Margin = New Padding(3, 2, 3, 2)
        TreeMobile2.Name = "TreeMobile2"
        TreeMobile2.Properties.Appearance.Options.UseFont = True
        TreeMobile2.Properties.Appearance.Options.UseTextOptions = True
        TreeMobile2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeMobile2.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeMobile2.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeMobile2.Size = New Size(138, 22)
        TreeMobile2.TabIndex = 9
        ' 
        ' LabelControl19
        ' 
        LabelControl19.Location = New Point(381, 67)
        LabelControl19.Name = "LabelControl19"
        LabelControl19.Size = New Size(66, 13)
        LabelControl19.TabIndex = 8
        LabelControl19.Text = "رقم الهاتف-2 :"
        ' 
        ' TreeMobile1
        ' 
        TreeMobile1.EnterMoveNextControl = True
        TreeMobile1.Location = New Point(450, 62)
        TreeMobile1.Margin = New Padding(3, 2, 3, 2)
        TreeMobile1.Name = "TreeMobile1"
        TreeMobile1.Properties.Appearance.Options.UseFont = True
        TreeMobile1.Properties.Appearance.Options.UseTextOptions = True
        TreeMobile1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeMobile1.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeMobile1.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeMobile1.Size = New Size(140, 22)
        TreeMobile1.TabIndex = 7
        ' 
        ' lbl_mobile
        ' 
        lbl_mobile.Location = New Point(595, 67)
        lbl_mobile.Name = "lbl_mobile"
        lbl_mobile.Size = New Size(66, 13)
        lbl_mobile.TabIndex = 6
        lbl_mobile.Text = "رقم الهاتف-1 :"
        ' 
        ' LabelControl12
        ' 
        LabelControl12.Location = New Point(141, 38)
        LabelControl12.Margin = New Padding(4)
        LabelControl12.Name = "LabelControl12"
        LabelControl12.Size = New Size(50, 13)
        LabelControl12.TabIndex = 4
        LabelControl12.Text = "الـصـفـــــة :"
        ' 
        ' WelvezoAlsefa
        ' 
        WelvezoAlsefa.Location = New Point(11, 33)
        WelvezoAlsefa.Name = "WelvezoAlsefa"
        WelvezoAlsefa.Properties.Appearance.Options.UseTextOptions = True
        WelvezoAlsefa.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoAlsefa.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoAlsefa.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        WelvezoAlsefa.Properties.Items.AddRange(New Object() {"أفراد", "شركات"})
        WelvezoAlsefa.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        WelvezoAlsefa.Size = New Size(123, 22)
        WelvezoAlsefa.TabIndex = 5
        WelvezoAlsefa.Tag = "index"
        ' 
        ' TreeNote
        ' 
        TreeNote.EnterMoveNextControl = True
        TreeNote.Location = New Point(12, 53)
        TreeNote.Margin = New Padding(3, 2, 3, 2)
        TreeNote.Name = "TreeNote"
        TreeNote.Properties.Appearance.Options.UseFont = True
        TreeNote.Properties.Appearance.Options.UseTextOptions = True
        TreeNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeNote.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeNote.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TreeNote.Size = New Size(123, 22)
        TreeNote.TabIndex = 14
        ' 
        ' LabelControl23
        ' 
        LabelControl23.Location = New Point(141, 58)
        LabelControl23.Name = "LabelControl23"
        LabelControl23.Size = New Size(79, 13)
        LabelControl23.TabIndex = 13
        LabelControl23.Text = "أقرب نقطة دالة :"
        ' 
        ' DocumentWait
        ' 
        DocumentWait.Location = New Point(341, 6)
        DocumentWait.Margin = New Padding(9, 8, 9, 8)
        DocumentWait.Name = "DocumentWait"
        DocumentWait.Size = New Size(77, 13)
        DocumentWait.TabIndex = 29
        DocumentWait.Text = "DocumentWait"
        ' 
        ' BtnWaithigEsalMesg
        ' 
        BtnWaithigEsalMesg.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        BtnWaithigEsalMesg.Appearance.ForeColor = Color.Red
        BtnWaithigEsalMesg.Appearance.Options.UseFont = True
        BtnWaithigEsalMesg.Appearance.Options.UseForeColor = True
        BtnWaithigEsalMesg.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        BtnWaithigEsalMesg.Dock = DockStyle.Right
        BtnWaithigEsalMesg.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnWaithigEsalMesg.ImageOptions.ImageToTextIndent = 5
        BtnWaithigEsalMesg.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnWaithigEsalMesg.ImageOptions.SvgImage = CType(resources.GetObject("BtnWaithigEsalMesg.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnWaithigEsalMesg.Location = New Point(115, 2)
        BtnWaithigEsalMesg.Margin = New Padding(4, 1, 4, 1)
        BtnWaithigEsalMesg.Name = "BtnWaithigEsalMesg"
        BtnWaithigEsalMesg.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        BtnWaithigEsalMesg.Size = New Size(147, 41)
        BtnWaithigEsalMesg.TabIndex = 40
        BtnWaithigEsalMesg.TabStop = False
        BtnWaithigEsalMesg.Tag = ""
        BtnWaithigEsalMesg.Text = "إيصال مـعـلـق !!"
        BtnWaithigEsalMesg.ToolTip = "إيصال مـعـلـق غير داخلة في الحساب"
        BtnWaithigEsalMesg.Visible = False
        ' 
        ' LabelControl10
        ' 
        LabelControl10.Location = New Point(399, 22)
        LabelControl10.Margin = New Padding(4)
        LabelControl10.Name = "LabelControl10"
        LabelControl10.Size = New Size(61, 13)
        LabelControl10.TabIndex = 5
        LabelControl10.Text = "رقم المستند :"
        ' 
        ' DocumentNo
        ' 
        DocumentNo.EnterMoveNextControl = True
        DocumentNo.Location = New Point(327, 17)
        DocumentNo.Margin = New Padding(3, 2, 3, 2)
        DocumentNo.Name = "DocumentNo"
        DocumentNo.Properties.Appearance.Options.UseTextOptions = True
        DocumentNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DocumentNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DocumentNo.RightToLeft = RightToLeft.No
        DocumentNo.Size = New Size(68, 22)
        DocumentNo.TabIndex = 6
        DocumentNo.TabStop = False
        ' 
        ' SaveTime
        ' 
        SaveTime.Location = New Point(28, 17)
        SaveTime.Margin = New Padding(3, 2, 3, 2)
        SaveTime.Name = "SaveTime"
        SaveTime.Properties.Appearance.Options.UseTextOptions = True
        SaveTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SaveTime.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        SaveTime.Properties.ReadOnly = True
        SaveTime.RightToLeft = RightToLeft.Yes
        SaveTime.Size = New Size(56, 22)
        SaveTime.TabIndex = 11
        SaveTime.TabStop = False
        SaveTime.Tag = "SkipDirtyEvent"
        ' 
        ' BtnPrev
        ' 
        BtnPrev.Appearance.Options.UseFont = True
        BtnPrev.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrev.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrev.Location = New Point(573, 20)
        BtnPrev.Margin = New Padding(4, 1, 4, 1)
        BtnPrev.Name = "BtnPrev"
        BtnPrev.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrev.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        BtnPrev.Size = New Size(24, 17)
        BtnPrev.TabIndex = 1
        BtnPrev.TabStop = False
        BtnPrev.ToolTip = "السابق (F5)"
        ' 
        ' BtnNext
        ' 
        BtnNext.Appearance.Options.UseFont = True
        BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnNext.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNext.Location = New Point(503, 20)
        BtnNext.Margin = New Padding(4, 1, 4, 1)
        BtnNext.Name = "BtnNext"
        BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNext.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        BtnNext.Size = New Size(24, 17)
        BtnNext.TabIndex = 3
        BtnNext.TabStop = False
        BtnNext.ToolTip = "التالي (F4)"
        ' 
        ' QaidID
        ' 
        QaidID.Location = New Point(214, 17)
        QaidID.Margin = New Padding(9, 8, 9, 8)
        QaidID.Name = "QaidID"
        QaidID.Properties.Appearance.Options.UseTextOptions = True
        QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        QaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        QaidID.Properties.ReadOnly = True
        QaidID.Size = New Size(57, 22)
        QaidID.TabIndex = 8
        QaidID.TabStop = False
        QaidID.Tag = "SkipDirtyEvent"
        QaidID.ToolTip = "رقم العملية"
        ' 
        ' LabelControl13
        ' 
        LabelControl13.Location = New Point(276, 22)
        LabelControl13.Margin = New Padding(4)
        LabelControl13.Name = "LabelControl13"
        LabelControl13.Size = New Size(48, 13)
        LabelControl13.TabIndex = 7
        LabelControl13.Text = "رقم القيد :"
        ' 
        ' BtnSearchEsal
        ' 
        BtnSearchEsal.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        BtnSearchEsal.Appearance.Options.UseFont = True
        BtnSearchEsal.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        BtnSearchEsal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnSearchEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearchEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearchEsal.Location = New Point(460, 12)
        BtnSearchEsal.Margin = New Padding(4, 1, 4, 1)
        BtnSearchEsal.Name = "BtnSearchEsal"
        BtnSearchEsal.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.True
        BtnSearchEsal.Size = New Size(32, 32)
        BtnSearchEsal.TabIndex = 4
        BtnSearchEsal.TabStop = False
        BtnSearchEsal.ToolTip = "البحث عـن إيصـالات (F10)"
        ' 
        ' DonDocumentLable
        ' 
        DonDocumentLable.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        DonDocumentLable.Appearance.ForeColor = Color.Red
        DonDocumentLable.Appearance.Options.UseFont = True
        DonDocumentLable.Appearance.Options.UseForeColor = True
        DonDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        DonDocumentLable.Dock = DockStyle.Right
        DonDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        DonDocumentLable.ImageOptions.ImageToTextIndent = 5
        DonDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        DonDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DonDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        DonDocumentLable.Location = New Point(-192, 2)
        DonDocumentLable.Margin = New Padding(4, 1, 4, 1)
        DonDocumentLable.Name = "DonDocumentLable"
        DonDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        DonDocumentLable.Size = New Size(145, 41)
        DonDocumentLable.TabIndex = 39
        DonDocumentLable.TabStop = False
        DonDocumentLable.Tag = ""
        DonDocumentLable.Text = "مستند مقفـل !!"
        DonDocumentLable.ToolTip = "مستند مقفـل !!"
        DonDocumentLable.Visible = False
        ' 
        ' DeletedDocumentLable
        ' 
        DeletedDocumentLable.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        DeletedDocumentLable.Appearance.ForeColor = Color.Red
        DeletedDocumentLable.Appearance.Options.UseFont = True
        DeletedDocumentLable.Appearance.Options.UseForeColor = True
        DeletedDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        DeletedDocumentLable.Dock = DockStyle.Right
        DeletedDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        DeletedDocumentLable.ImageOptions.ImageToTextIndent = 5
        DeletedDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        DeletedDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DeletedDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        DeletedDocumentLable.Location = New Point(-47, 2)
        DeletedDocumentLable.Margin = New Padding(4, 1, 4, 1)
        DeletedDocumentLable.Name = "DeletedDocumentLable"
        DeletedDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        DeletedDocumentLable.Size = New Size(162, 41)
        DeletedDocumentLable.TabIndex = 37
        DeletedDocumentLable.TabStop = False
        DeletedDocumentLable.Tag = ""
        DeletedDocumentLable.Text = "مستند محذوف !!"
        DeletedDocumentLable.ToolTip = "مستند محذوف !!"
        DeletedDocumentLable.Visible = False
        ' 
        ' LblTitel
        ' 
        LblTitel.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        LblTitel.Appearance.Options.UseFont = True
        LblTitel.Appearance.Options.UseTextOptions = True
        LblTitel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblTitel.Dock = DockStyle.Top
        LblTitel.Location = New Point(0, 0)
        LblTitel.Margin = New Padding(4, 1, 4, 1)
        LblTitel.Name = "LblTitel"
        LblTitel.Size = New Size(672, 23)
        LblTitel.TabIndex = 103
        ' 
        ' PanelControl1
        ' 
        PanelControl1.Controls.Add(ReturnEsalDocumentLable)
        PanelControl1.Controls.Add(GroupInVisibleField)
        PanelControl1.Controls.Add(DonDocumentLable)
        PanelControl1.Controls.Add(DeletedDocumentLable)
        PanelControl1.Controls.Add(BtnWaithigEsalMesg)
        PanelControl1.Controls.Add(BtnCopyEsal)
        PanelControl1.Controls.Add(BtnEsalSarfWelvezoDriver)
        PanelControl1.Controls.Add(BtnMardodPayShra)
        PanelControl1.Controls.Add(BtnArsheef)
        PanelControl1.Controls.Add(BtnPrint)
        PanelControl1.Controls.Add(BtnNew)
        PanelControl1.Controls.Add(BtnDelete)
        PanelControl1.Controls.Add(BtnSave)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.Location = New Point(0, 536)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(672, 45)
        PanelControl1.TabIndex = 104
        ' 
        ' ReturnEsalDocumentLable
        ' 
        ReturnEsalDocumentLable.Appearance.Font = New Font("Segoe UI Semibold", 12F, FontStyle.Bold)
        ReturnEsalDocumentLable.Appearance.ForeColor = Color.Red
        ReturnEsalDocumentLable.Appearance.Options.UseFont = True
        ReturnEsalDocumentLable.Appearance.Options.UseForeColor = True
        ReturnEsalDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReturnEsalDocumentLable.Dock = DockStyle.Right
        ReturnEsalDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        ReturnEsalDocumentLable.ImageOptions.ImageToTextIndent = 5
        ReturnEsalDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ReturnEsalDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("ReturnEsalDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ReturnEsalDocumentLable.Location = New Point(-331, 2)
        ReturnEsalDocumentLable.Margin = New Padding(4, 1, 4, 1)
        ReturnEsalDocumentLable.Name = "ReturnEsalDocumentLable"
        ReturnEsalDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        ReturnEsalDocumentLable.Size = New Size(139, 41)
        ReturnEsalDocumentLable.TabIndex = 92
        ReturnEsalDocumentLable.TabStop = False
        ReturnEsalDocumentLable.Tag = ""
        ReturnEsalDocumentLable.Text = "إيصال مرجع !!"
        ReturnEsalDocumentLable.ToolTip = "إيصال مرجع !!"
        ReturnEsalDocumentLable.Visible = False
        ' 
        ' GroupInVisibleField
        ' 
        GroupInVisibleField.Controls.Add(EsalSarfTypeWelvezoDriver)
        GroupInVisibleField.Controls.Add(EsalSarfWelvezoDriver)
        GroupInVisibleField.Controls.Add(TreeID_DriverNisba)
        GroupInVisibleField.Controls.Add(WelvezoReturnQaidID)
        GroupInVisibleField.Controls.Add(DocumentWait)
        GroupInVisibleField.Controls.Add(FatoraMasrofID)
        GroupInVisibleField.Controls.Add(MobileNo)
        GroupInVisibleField.Controls.Add(QaidNote)
        GroupInVisibleField.Controls.Add(DocumentType)
        GroupInVisibleField.Controls.Add(CustomerMaxMelsavel)
        GroupInVisibleField.Controls.Add(ItemID)
        GroupInVisibleField.Controls.Add(FatoraType)
        GroupInVisibleField.Controls.Add(FatoraID)
        GroupInVisibleField.Controls.Add(DocumentID)
        GroupInVisibleField.Controls.Add(Del)
        GroupInVisibleField.Controls.Add(SaveUser)
        GroupInVisibleField.Controls.Add(SaveDate)
        GroupInVisibleField.Dock = DockStyle.Left
        GroupInVisibleField.Location = New Point(2, 2)
        GroupInVisibleField.Name = "GroupInVisibleField"
        GroupInVisibleField.ShowCaption = False
        GroupInVisibleField.Size = New Size(113, 41)
        GroupInVisibleField.TabIndex = 5
        GroupInVisibleField.Visible = False
        ' 
        ' TreeID_DriverNisba
        ' 
        TreeID_DriverNisba.Location = New Point(426, 24)
        TreeID_DriverNisba.Margin = New Padding(9, 8, 9, 8)
        TreeID_DriverNisba.Name = "TreeID_DriverNisba"
        TreeID_DriverNisba.Size = New Size(95, 13)
        TreeID_DriverNisba.TabIndex = 30
        TreeID_DriverNisba.Text = "TreeID_DriverNisba"
        ' 
        ' WelvezoReturnQaidID
        ' 
        WelvezoReturnQaidID.Location = New Point(426, 8)
        WelvezoReturnQaidID.Margin = New Padding(9, 8, 9, 8)
        WelvezoReturnQaidID.Name = "WelvezoReturnQaidID"
        WelvezoReturnQaidID.Size = New Size(107, 13)
        WelvezoReturnQaidID.TabIndex = 29
        WelvezoReturnQaidID.Text = "WelvezoReturnQaidID"
        ' 
        ' FatoraMasrofID
        ' 
        FatoraMasrofID.Location = New Point(261, 7)
        FatoraMasrofID.Margin = New Padding(9, 8, 9, 8)
        FatoraMasrofID.Name = "FatoraMasrofID"
        FatoraMasrofID.Size = New Size(80, 13)
        FatoraMasrofID.TabIndex = 29
        FatoraMasrofID.Text = "FatoraMasrofID"
        ' 
        ' MobileNo
        ' 
        MobileNo.AutoSize = True
        MobileNo.Location = New Point(152, 24)
        MobileNo.Margin = New Padding(4, 0, 4, 0)
        MobileNo.Name = "MobileNo"
        MobileNo.Size = New Size(58, 13)
        MobileNo.TabIndex = 28
        MobileNo.Tag = ""
        MobileNo.Text = "MobileNo"
        ' 
        ' QaidNote
        ' 
        QaidNote.Location = New Point(99, 24)
        QaidNote.Margin = New Padding(9, 8, 9, 8)
        QaidNote.Name = "QaidNote"
        QaidNote.Size = New Size(49, 13)
        QaidNote.TabIndex = 10
        QaidNote.Text = "QaidNote"
        ' 
        ' DocumentType
        ' 
        DocumentType.Location = New Point(16, 24)
        DocumentType.Margin = New Padding(9, 8, 9, 8)
        DocumentType.Name = "DocumentType"
        DocumentType.Size = New Size(75, 13)
        DocumentType.TabIndex = 9
        DocumentType.Text = "DocumentType"
        ' 
        ' CustomerMaxMelsavel
        ' 
        CustomerMaxMelsavel.Location = New Point(320, 24)
        CustomerMaxMelsavel.Margin = New Padding(9, 8, 9, 8)
        CustomerMaxMelsavel.Name = "CustomerMaxMelsavel"
        CustomerMaxMelsavel.Size = New Size(101, 13)
        CustomerMaxMelsavel.TabIndex = 8
        CustomerMaxMelsavel.Text = "CustomerMaxMelsavel"
        ' 
        ' ItemID
        ' 
        ItemID.Location = New Point(279, 24)
        ItemID.Margin = New Padding(9, 8, 9, 8)
        ItemID.Name = "ItemID"
        ItemID.Size = New Size(33, 13)
        ItemID.TabIndex = 8
        ItemID.Text = "ItemID"
        ' 
        ' FatoraType
        ' 
        FatoraType.Location = New Point(216, 24)
        FatoraType.Margin = New Padding(9, 8, 9, 8)
        FatoraType.Name = "FatoraType"
        FatoraType.Size = New Size(55, 13)
        FatoraType.TabIndex = 8
        FatoraType.Text = "FatoraType"
        ' 
        ' FatoraID
        ' 
        FatoraID.Location = New Point(208, 7)
        FatoraID.Margin = New Padding(9, 8, 9, 8)
        FatoraID.Name = "FatoraID"
        FatoraID.Size = New Size(44, 13)
        FatoraID.TabIndex = 8
        FatoraID.Text = "FatoraID"
        ' 
        ' DocumentID
        ' 
        DocumentID.Location = New Point(141, 7)
        DocumentID.Margin = New Padding(9, 8, 9, 8)
        DocumentID.Name = "DocumentID"
        DocumentID.Size = New Size(64, 13)
        DocumentID.TabIndex = 8
        DocumentID.Text = "DocumentID"
        ' 
        ' Del
        ' 
        Del.Location = New Point(16, 6)
        Del.Margin = New Padding(9, 8, 9, 8)
        Del.Name = "Del"
        Del.Size = New Size(17, 13)
        Del.TabIndex = 4
        Del.Text = "Del"
        ' 
        ' SaveUser
        ' 
        SaveUser.Location = New Point(36, 6)
        SaveUser.Margin = New Padding(9, 8, 9, 8)
        SaveUser.Name = "SaveUser"
        SaveUser.Size = New Size(46, 13)
        SaveUser.TabIndex = 0
        SaveUser.Text = "SaveUser"
        ' 
        ' SaveDate
        ' 
        SaveDate.Location = New Point(87, 6)
        SaveDate.Margin = New Padding(9, 8, 9, 8)
        SaveDate.Name = "SaveDate"
        SaveDate.Size = New Size(47, 13)
        SaveDate.TabIndex = 1
        SaveDate.Text = "SaveDate"
        ' 
        ' BtnCopyEsal
        ' 
        BtnCopyEsal.Dock = DockStyle.Right
        BtnCopyEsal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnCopyEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnCopyEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnCopyEsal.Location = New Point(262, 2)
        BtnCopyEsal.Name = "BtnCopyEsal"
        BtnCopyEsal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnCopyEsal.Size = New Size(51, 41)
        BtnCopyEsal.TabIndex = 90
        BtnCopyEsal.TabStop = False
        BtnCopyEsal.ToolTip = "إيصال مماثل"
        ' 
        ' BtnEsalSarfWelvezoDriver
        ' 
        BtnEsalSarfWelvezoDriver.Dock = DockStyle.Right
        BtnEsalSarfWelvezoDriver.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnEsalSarfWelvezoDriver.ImageOptions.SvgImage = CType(resources.GetObject("BtnEsalSarfWelvezoDriver.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnEsalSarfWelvezoDriver.Location = New Point(313, 2)
        BtnEsalSarfWelvezoDriver.Name = "BtnEsalSarfWelvezoDriver"
        BtnEsalSarfWelvezoDriver.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnEsalSarfWelvezoDriver.Size = New Size(51, 41)
        BtnEsalSarfWelvezoDriver.TabIndex = 93
        BtnEsalSarfWelvezoDriver.TabStop = False
        BtnEsalSarfWelvezoDriver.ToolTip = "دفع مستحقات السائقين"
        ' 
        ' BtnMardodPayShra
        ' 
        BtnMardodPayShra.Dock = DockStyle.Right
        BtnMardodPayShra.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnMardodPayShra.ImageOptions.SvgImage = CType(resources.GetObject("BtnMardodPayShra.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnMardodPayShra.Location = New Point(364, 2)
        BtnMardodPayShra.Name = "BtnMardodPayShra"
        BtnMardodPayShra.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnMardodPayShra.Size = New Size(51, 41)
        BtnMardodPayShra.TabIndex = 91
        BtnMardodPayShra.TabStop = False
        BtnMardodPayShra.ToolTip = " قيد ترجيع حجز"
        ' 
        ' BtnArsheef
        ' 
        BtnArsheef.Dock = DockStyle.Right
        BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnArsheef.Location = New Point(415, 2)
        BtnArsheef.Name = "BtnArsheef"
        BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnArsheef.Size = New Size(51, 41)
        BtnArsheef.TabIndex = 38
        BtnArsheef.TabStop = False
        BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(466, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.TabIndex = 3
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F12)"
        ' 
        ' BtnNew
        ' 
        BtnNew.Dock = DockStyle.Right
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNew.Location = New Point(517, 2)
        BtnNew.Name = "BtnNew"
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.Size = New Size(51, 41)
        BtnNew.TabIndex = 2
        BtnNew.TabStop = False
        BtnNew.ToolTip = "جديد (F1)"
        ' 
        ' BtnDelete
        ' 
        BtnDelete.Dock = DockStyle.Right
        BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnDelete.Location = New Point(568, 2)
        BtnDelete.Name = "BtnDelete"
        BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnDelete.Size = New Size(51, 41)
        BtnDelete.TabIndex = 1
        BtnDelete.TabStop = False
        BtnDelete.ToolTip = "حذف (F11)"
        ' 
        ' BtnSave
        ' 
        BtnSave.Dock = DockStyle.Right
        BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSave.Location = New Point(619, 2)
        BtnSave.Name = "BtnSave"
        BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSave.Size = New Size(51, 41)
        BtnSave.TabIndex = 0
        BtnSave.ToolTip = "تخزين (F10)"
        ' 
        ' DocumentDate
        ' 
        DocumentDate.EditValue = Nothing
        DocumentDate.Location = New Point(85, 17)
        DocumentDate.Name = "DocumentDate"
        DocumentDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        DocumentDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        DocumentDate.Size = New Size(82, 22)
        DocumentDate.TabIndex = 10
        DocumentDate.TabStop = False
        ' 
        ' LabelControl7
        ' 
        LabelControl7.Location = New Point(171, 22)
        LabelControl7.Margin = New Padding(3, 2, 3, 2)
        LabelControl7.Name = "LabelControl7"
        LabelControl7.Size = New Size(36, 13)
        LabelControl7.TabIndex = 9
        LabelControl7.Text = "التاريخ :"
        ' 
        ' EsalID
        ' 
        EsalID.Location = New Point(501, 17)
        EsalID.Margin = New Padding(9, 8, 9, 8)
        EsalID.Name = "EsalID"
        EsalID.Properties.Appearance.Options.UseTextOptions = True
        EsalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EsalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EsalID.Properties.ReadOnly = True
        EsalID.Size = New Size(98, 22)
        EsalID.TabIndex = 2
        EsalID.TabStop = False
        EsalID.Tag = "SkipDirtyEvent"
        EsalID.ToolTip = "رقم العملية"
        ' 
        ' GroupControl1
        ' 
        GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        GroupControl1.Controls.Add(BtnReportDesigner)
        GroupControl1.Controls.Add(LabelControl10)
        GroupControl1.Controls.Add(DocumentNo)
        GroupControl1.Controls.Add(SaveTime)
        GroupControl1.Controls.Add(BtnPrev)
        GroupControl1.Controls.Add(BtnNext)
        GroupControl1.Controls.Add(QaidID)
        GroupControl1.Controls.Add(LabelControl13)
        GroupControl1.Controls.Add(BtnSearchEsal)
        GroupControl1.Controls.Add(DocumentDate)
        GroupControl1.Controls.Add(LabelControl7)
        GroupControl1.Controls.Add(EsalID)
        GroupControl1.Controls.Add(LabelControl1)
        GroupControl1.Location = New Point(1, 23)
        GroupControl1.Name = "GroupControl1"
        GroupControl1.Size = New Size(670, 54)
        GroupControl1.TabIndex = 0
        GroupControl1.Text = "بيانات الإيـصـال"
        ' 
        ' BtnReportDesigner
        ' 
        BtnReportDesigner.Appearance.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        BtnReportDesigner.Appearance.Options.UseFont = True
        BtnReportDesigner.ImageOptions.Image = CType(resources.GetObject("BtnReportDesigner.ImageOptions.Image"), Image)
        BtnReportDesigner.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnReportDesigner.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnReportDesigner.Location = New Point(5, 17)
        BtnReportDesigner.Margin = New Padding(4, 1, 4, 1)
        BtnReportDesigner.Name = "BtnReportDesigner"
        BtnReportDesigner.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnReportDesigner.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.True
        BtnReportDesigner.Size = New Size(22, 22)
        BtnReportDesigner.TabIndex = 114
        BtnReportDesigner.TabStop = False
        BtnReportDesigner.ToolTip = "تصميم قالب الفاتورة"
        ' 
        ' LabelControl1
        ' 
        LabelControl1.Location = New Point(603, 22)
        LabelControl1.Margin = New Padding(4)
        LabelControl1.Name = "LabelControl1"
        LabelControl1.Size = New Size(60, 13)
        LabelControl1.TabIndex = 0
        LabelControl1.Text = "رقم الإيصال :"
        ' 
        ' BtnImageEdit
        ' 
        BtnImageEdit.AutoHeight = False
        BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        BtnImageEdit.Name = "BtnImageEdit"
        ' 
        ' GroupControl2
        ' 
        GroupControl2.Controls.Add(TreeNote)
        GroupControl2.Controls.Add(LabelControl23)
        GroupControl2.Controls.Add(WelvezoNaqlListPrice)
        GroupControl2.Controls.Add(WelvezoFactory)
        GroupControl2.Controls.Add(LabelControl22)
        GroupControl2.Controls.Add(WelvezoNaqlCityID)
        GroupControl2.Controls.Add(WelvezoNaqlCityName)
        GroupControl2.Controls.Add(WelvezoNaqlListID)
        GroupControl2.Controls.Add(LabelControl20)
        GroupControl2.Controls.Add(WelvezoNaqlListName)
        GroupControl2.Controls.Add(LabelControl18)
        GroupControl2.Controls.Add(WelvezoFatoraNo)
        GroupControl2.Controls.Add(LabelControl16)
        GroupControl2.Controls.Add(ChDriverCost)
        GroupControl2.Controls.Add(LabelControl14)
        GroupControl2.Controls.Add(LabelControl11)
        GroupControl2.Controls.Add(WelvezoNaqlQema)
        GroupControl2.Controls.Add(LabelControl4)
        GroupControl2.Controls.Add(WelvezoHajezType)
        GroupControl2.Controls.Add(WelvezoHajezKmia)
        GroupControl2.Location = New Point(1, 180)
        GroupControl2.Name = "GroupControl2"
        GroupControl2.Size = New Size(668, 112)
        GroupControl2.TabIndex = 3
        GroupControl2.Text = "بيانات الحجز"
        ' 
        ' WelvezoNaqlListPrice
        ' 
        WelvezoNaqlListPrice.EnterMoveNextControl = True
        WelvezoNaqlListPrice.Location = New Point(360, 25)
        WelvezoNaqlListPrice.Margin = New Padding(9, 8, 9, 8)
        WelvezoNaqlListPrice.Name = "WelvezoNaqlListPrice"
        WelvezoNaqlListPrice.Properties.ReadOnly = True
        WelvezoNaqlListPrice.Size = New Size(12, 22)
        WelvezoNaqlListPrice.TabIndex = 4
        WelvezoNaqlListPrice.TabStop = False
        WelvezoNaqlListPrice.ToolTip = "رقم العملية"
        WelvezoNaqlListPrice.Visible = False
        ' 
        ' WelvezoFactory
        ' 
        WelvezoFactory.EnterMoveNextControl = True
        WelvezoFactory.Location = New Point(238, 81)
        WelvezoFactory.Margin = New Padding(3, 2, 3, 2)
        WelvezoFactory.Name = "WelvezoFactory"
        WelvezoFactory.Properties.Appearance.Options.UseTextOptions = True
        WelvezoFactory.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoFactory.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoFactory.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        WelvezoFactory.Properties.Items.AddRange(New Object() {"مصنع البرج زليتن", "مصنع اسمنت زليتن"})
        WelvezoFactory.Size = New Size(146, 22)
        WelvezoFactory.TabIndex = 18
        WelvezoFactory.Tag = "المجموعة"
        ' 
        ' LabelControl22
        ' 
        LabelControl22.Location = New Point(390, 86)
        LabelControl22.Margin = New Padding(4)
        LabelControl22.Name = "LabelControl22"
        LabelControl22.Size = New Size(61, 13)
        LabelControl22.TabIndex = 17
        LabelControl22.Text = "اسم المصنع :"
        ' 
        ' WelvezoNaqlCityID
        ' 
        WelvezoNaqlCityID.EnterMoveNextControl = True
        WelvezoNaqlCityID.Location = New Point(579, 53)
        WelvezoNaqlCityID.Margin = New Padding(9, 8, 9, 8)
        WelvezoNaqlCityID.Name = "WelvezoNaqlCityID"
        WelvezoNaqlCityID.Properties.ReadOnly = True
        WelvezoNaqlCityID.Size = New Size(12, 22)
        WelvezoNaqlCityID.TabIndex = 9
        WelvezoNaqlCityID.TabStop = False
        WelvezoNaqlCityID.Tag = "CLEAR"
        WelvezoNaqlCityID.ToolTip = "رقم العملية"
        WelvezoNaqlCityID.Visible = False
        ' 
        ' WelvezoNaqlCityName
        ' 
        WelvezoNaqlCityName.EnterMoveNextControl = True
        WelvezoNaqlCityName.Location = New Point(465, 53)
        WelvezoNaqlCityName.Margin = New Padding(3, 2, 3, 2)
        WelvezoNaqlCityName.Name = "WelvezoNaqlCityName"
        WelvezoNaqlCityName.Properties.Appearance.Options.UseTextOptions = True
        WelvezoNaqlCityName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoNaqlCityName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoNaqlCityName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        WelvezoNaqlCityName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        WelvezoNaqlCityName.Size = New Size(126, 22)
        WelvezoNaqlCityName.TabIndex = 10
        WelvezoNaqlCityName.Tag = "المجموعة"
        ' 
        ' WelvezoNaqlListID
        ' 
        WelvezoNaqlListID.EnterMoveNextControl = True
        WelvezoNaqlListID.Location = New Point(372, 25)
        WelvezoNaqlListID.Margin = New Padding(9, 8, 9, 8)
        WelvezoNaqlListID.Name = "WelvezoNaqlListID"
        WelvezoNaqlListID.Properties.ReadOnly = True
        WelvezoNaqlListID.Size = New Size(12, 22)
        WelvezoNaqlListID.TabIndex = 3
        WelvezoNaqlListID.TabStop = False
        WelvezoNaqlListID.ToolTip = "رقم العملية"
        WelvezoNaqlListID.Visible = False
        ' 
        ' LabelControl20
        ' 
        LabelControl20.Location = New Point(391, 30)
        LabelControl20.Margin = New Padding(4)
        LabelControl20.Name = "LabelControl20"
        LabelControl20.Size = New Size(58, 13)
        LabelControl20.TabIndex = 2
        LabelControl20.Text = "قائمة النقل :"
        ' 
        ' WelvezoNaqlListName
        ' 
        WelvezoNaqlListName.EnterMoveNextControl = True
        WelvezoNaqlListName.Location = New Point(238, 25)
        WelvezoNaqlListName.Name = "WelvezoNaqlListName"
        WelvezoNaqlListName.Properties.Appearance.Options.UseTextOptions = True
        WelvezoNaqlListName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoNaqlListName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoNaqlListName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        WelvezoNaqlListName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        WelvezoNaqlListName.Size = New Size(146, 22)
        WelvezoNaqlListName.TabIndex = 5
        WelvezoNaqlListName.Tag = ""
        ' 
        ' LabelControl18
        ' 
        LabelControl18.Location = New Point(598, 86)
        LabelControl18.Margin = New Padding(3, 2, 3, 2)
        LabelControl18.Name = "LabelControl18"
        LabelControl18.Size = New Size(61, 13)
        LabelControl18.TabIndex = 15
        LabelControl18.Text = "رقم الفاتورة :"
        ' 
        ' WelvezoFatoraNo
        ' 
        WelvezoFatoraNo.EditValue = ""
        WelvezoFatoraNo.EnterMoveNextControl = True
        WelvezoFatoraNo.Location = New Point(464, 81)
        WelvezoFatoraNo.Margin = New Padding(3, 2, 3, 2)
        WelvezoFatoraNo.Name = "WelvezoFatoraNo"
        WelvezoFatoraNo.Properties.Appearance.Options.UseTextOptions = True
        WelvezoFatoraNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoFatoraNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoFatoraNo.RightToLeft = RightToLeft.No
        WelvezoFatoraNo.Size = New Size(126, 22)
        WelvezoFatoraNo.TabIndex = 16
        ' 
        ' LabelControl16
        ' 
        LabelControl16.Location = New Point(141, 30)
        LabelControl16.Margin = New Padding(3, 2, 3, 2)
        LabelControl16.Name = "LabelControl16"
        LabelControl16.Size = New Size(55, 13)
        LabelControl16.TabIndex = 6
        LabelControl16.Text = "قيمة النقل :"
        ' 
        ' ChDriverCost
        ' 
        ChDriverCost.EnterMoveNextControl = True
        ChDriverCost.Location = New Point(11, 81)
        ChDriverCost.Margin = New Padding(3, 2, 3, 2)
        ChDriverCost.Name = "ChDriverCost"
        ChDriverCost.Properties.AutoWidth = True
        ChDriverCost.Properties.OffText = "إضافة قيمة النقــل للإيصــال"
        ChDriverCost.Properties.OnText = "إضافة قيمة النقــل للإيصــال"
        ChDriverCost.Size = New Size(185, 24)
        ChDriverCost.TabIndex = 19
        ' 
        ' LabelControl14
        ' 
        LabelControl14.Location = New Point(389, 58)
        LabelControl14.Margin = New Padding(3, 2, 3, 2)
        LabelControl14.Name = "LabelControl14"
        LabelControl14.Size = New Size(65, 13)
        LabelControl14.TabIndex = 11
        LabelControl14.Text = "كمـيـة الحـجــز :"
        ' 
        ' LabelControl11
        ' 
        LabelControl11.Location = New Point(596, 58)
        LabelControl11.Margin = New Padding(4)
        LabelControl11.Name = "LabelControl11"
        LabelControl11.Size = New Size(71, 13)
        LabelControl11.TabIndex = 8
        LabelControl11.Text = "الجهة/ المدينة :"
        ' 
        ' WelvezoNaqlQema
        ' 
        WelvezoNaqlQema.EnterMoveNextControl = True
        WelvezoNaqlQema.Location = New Point(12, 25)
        WelvezoNaqlQema.Margin = New Padding(3, 2, 3, 2)
        WelvezoNaqlQema.Name = "WelvezoNaqlQema"
        WelvezoNaqlQema.Properties.Appearance.Options.UseTextOptions = True
        WelvezoNaqlQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoNaqlQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoNaqlQema.RightToLeft = RightToLeft.No
        WelvezoNaqlQema.Size = New Size(123, 22)
        WelvezoNaqlQema.TabIndex = 7
        WelvezoNaqlQema.TabStop = False
        ' 
        ' LabelControl4
        ' 
        LabelControl4.Location = New Point(598, 30)
        LabelControl4.Margin = New Padding(4)
        LabelControl4.Name = "LabelControl4"
        LabelControl4.Size = New Size(50, 13)
        LabelControl4.TabIndex = 0
        LabelControl4.Text = "نوع الحجز :"
        ' 
        ' WelvezoHajezType
        ' 
        WelvezoHajezType.EnterMoveNextControl = True
        WelvezoHajezType.Location = New Point(464, 25)
        WelvezoHajezType.Name = "WelvezoHajezType"
        WelvezoHajezType.Properties.Appearance.Options.UseTextOptions = True
        WelvezoHajezType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoHajezType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoHajezType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        WelvezoHajezType.Properties.Items.AddRange(New Object() {"مكيس", "سائب"})
        WelvezoHajezType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        WelvezoHajezType.Size = New Size(127, 22)
        WelvezoHajezType.TabIndex = 1
        WelvezoHajezType.Tag = "index"
        ' 
        ' WelvezoHajezKmia
        ' 
        WelvezoHajezKmia.EnterMoveNextControl = True
        WelvezoHajezKmia.Location = New Point(238, 53)
        WelvezoHajezKmia.Margin = New Padding(3, 2, 3, 2)
        WelvezoHajezKmia.Name = "WelvezoHajezKmia"
        WelvezoHajezKmia.Properties.Appearance.Options.UseTextOptions = True
        WelvezoHajezKmia.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WelvezoHajezKmia.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WelvezoHajezKmia.RightToLeft = RightToLeft.Yes
        WelvezoHajezKmia.Size = New Size(146, 22)
        WelvezoHajezKmia.TabIndex = 12
        WelvezoHajezKmia.Tag = ""
        ' 
        ' EsalSarfWelvezoDriver
        ' 
        EsalSarfWelvezoDriver.Location = New Point(529, 24)
        EsalSarfWelvezoDriver.Margin = New Padding(9, 8, 9, 8)
        EsalSarfWelvezoDriver.Name = "EsalSarfWelvezoDriver"
        EsalSarfWelvezoDriver.Size = New Size(107, 13)
        EsalSarfWelvezoDriver.TabIndex = 30
        EsalSarfWelvezoDriver.Text = "EsalSarfWelvezoDriver"
        ' 
        ' EsalSarfTypeWelvezoDriver
        ' 
        EsalSarfTypeWelvezoDriver.Location = New Point(545, 10)
        EsalSarfTypeWelvezoDriver.Margin = New Padding(9, 8, 9, 8)
        EsalSarfTypeWelvezoDriver.Name = "EsalSarfTypeWelvezoDriver"
        EsalSarfTypeWelvezoDriver.Size = New Size(129, 13)
        EsalSarfTypeWelvezoDriver.TabIndex = 30
        EsalSarfTypeWelvezoDriver.Text = "EsalSarfTypeWelvezoDriver"
        ' 
        ' FrmEsalHajez
        ' 
        Appearance.Options.UseFont = True
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(672, 581)
        SaveStatus.Name = "SaveStatus"
        SaveStatus.Dock = DockStyle.Bottom
        SaveStatus.Height = 28
        SaveStatus.RecordIdControlName = "EsalID"
        SaveStatus.RecordNumberControlName = "DocumentNo"
        SaveStatus.RecordTitleControlName = "LblTitel"
        SaveStatus.TrackedInputControlNames = "DocumentNo;DocumentDate;TreeName_da;TreeName_ma;TreeCostName_ma;EsalAlQema;EsalAlkhasm;EsalNote;ProjectName;BranchName;TreeMobile1;TreeMobile2;WelvezoHajezType;WelvezoAlsefa;WelvezoFactory;WelvezoHajezKmia;WelvezoNaqlQema;DriverQema;BaladyQema"
        ClassificationEditor.Name = "ClassificationEditor"
        ClassificationEditor.Dock = DockStyle.Right
        ClassificationEditor.Width = 30
        ClassificationEditor.Visible = False
        LblTitel.Controls.Add(ClassificationEditor)
        Controls.Add(GroupControl2)
        Controls.Add(GroupQema)
        Controls.Add(GroupMa)
        Controls.Add(GroupDa)
        Controls.Add(LblTitel)
        Controls.Add(SaveStatus)
        Controls.Add(PanelControl1)
        Controls.Add(GroupControl1)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        IconOptions.Image = My.Resources.OS_png
        KeyPreview = True
        Name = "FrmEsalHajez"
        RightToLeft = RightToLeft.Yes
        StartPosition = FormStartPosition.CenterScreen
        Tag = "الإيصالات"
        Text = "إيصال حجز"
        CType(AlqemaText.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(EsalAlkhasm.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GroupQema, ComponentModel.ISupportInitialize).EndInit()
        GroupQema.ResumeLayout(False)
        GroupQema.PerformLayout()
        CType(DriverQema.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BaladyQema.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(NaqabaQema.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(EsalNote.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(EsalAlQema.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName_ma.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID_da.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostName_ma.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID_ma.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName_da.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GroupMa, ComponentModel.ISupportInitialize).EndInit()
        GroupMa.ResumeLayout(False)
        GroupMa.PerformLayout()
        CType(TreeCostID_ma.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GroupDa, ComponentModel.ISupportInitialize).EndInit()
        GroupDa.ResumeLayout(False)
        GroupDa.PerformLayout()
        CType(TreeMobile2.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectItemID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeMobile1.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoAlsefa.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeNote.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DocumentNo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SaveTime.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(QaidID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        CType(GroupInVisibleField, ComponentModel.ISupportInitialize).EndInit()
        GroupInVisibleField.ResumeLayout(False)
        GroupInVisibleField.PerformLayout()
        CType(DocumentDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(DocumentDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(EsalID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(GroupControl1, ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        GroupControl1.PerformLayout()
        CType(BtnImageEdit, ComponentModel.ISupportInitialize).EndInit()
        CType(GroupControl2, ComponentModel.ISupportInitialize).EndInit()
        GroupControl2.ResumeLayout(False)
        GroupControl2.PerformLayout()
        CType(WelvezoNaqlListPrice.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoFactory.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoNaqlCityID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoNaqlCityName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoNaqlListID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoNaqlListName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoFatoraNo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ChDriverCost.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoNaqlQema.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoHajezType.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(WelvezoHajezKmia.Properties, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

End Class
