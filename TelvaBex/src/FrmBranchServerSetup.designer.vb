Partial Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranchServerSetup))
        LblTitle = New DevExpress.XtraEditors.LabelControl()
        LblDescription = New DevExpress.XtraEditors.LabelControl()
        LblStep = New DevExpress.XtraEditors.LabelControl()
        Steps = New DevExpress.XtraTab.XtraTabControl()
        PageMain = New DevExpress.XtraTab.XtraTabPage()
        MainLayout = New TableLayoutPanel()
        LblOnline = New DevExpress.XtraEditors.LabelControl()
        LabelBranch = New DevExpress.XtraEditors.LabelControl()
        BranchChoice = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelDevice = New DevExpress.XtraEditors.LabelControl()
        CheckMemo = New DevExpress.XtraEditors.MemoEdit()
        LabelInstaller = New DevExpress.XtraEditors.LabelControl()
        InstallerFile = New DevExpress.XtraEditors.ButtonEdit()
        BtnPrepare = New DevExpress.XtraEditors.SimpleButton()
        BtnOffline = New DevExpress.XtraEditors.SimpleButton()
        SeedProgress = New DevExpress.XtraEditors.MarqueeProgressBarControl()
        LabelSteps = New DevExpress.XtraEditors.LabelControl()
        ResultMemo = New DevExpress.XtraEditors.MemoEdit()
        LabelMode = New DevExpress.XtraEditors.LabelControl()
        AlwaysLocalToggle = New DevExpress.XtraEditors.ToggleSwitch()
        ModeNote = New DevExpress.XtraEditors.LabelControl()
        LinkRow = New TableLayoutPanel()
        LinkAdvanced = New DevExpress.XtraEditors.HyperlinkLabelControl()
        LinkStop = New DevExpress.XtraEditors.HyperlinkLabelControl()
        LinkClean = New DevExpress.XtraEditors.HyperlinkLabelControl()
        PageAdvanced = New DevExpress.XtraTab.XtraTabPage()
        AdvancedLayout = New TableLayoutPanel()
        LabelServer = New DevExpress.XtraEditors.LabelControl()
        ServerName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelSignIn = New DevExpress.XtraEditors.LabelControl()
        UseWindows = New DevExpress.XtraEditors.CheckEdit()
        LabelUser = New DevExpress.XtraEditors.LabelControl()
        SqlUser = New DevExpress.XtraEditors.TextEdit()
        LabelPassword = New DevExpress.XtraEditors.LabelControl()
        SqlPassword = New DevExpress.XtraEditors.TextEdit()
        LabelBackupFile = New DevExpress.XtraEditors.LabelControl()
        BackupFile = New DevExpress.XtraEditors.ButtonEdit()
        LabelSecondPath = New DevExpress.XtraEditors.LabelControl()
        SecondPath = New DevExpress.XtraEditors.ButtonEdit()
        AdvancedNote = New DevExpress.XtraEditors.LabelControl()
        PageDone = New DevExpress.XtraTab.XtraTabPage()
        DoneLayout = New TableLayoutPanel()
        LblDone = New DevExpress.XtraEditors.LabelControl()
        DoneInfo = New DevExpress.XtraEditors.MemoEdit()
        LblNextHead = New DevExpress.XtraEditors.LabelControl()
        LblNext1 = New DevExpress.XtraEditors.LabelControl()
        LblNext2 = New DevExpress.XtraEditors.LabelControl()
        Commands = New TableLayoutPanel()
        BtnBack = New DevExpress.XtraEditors.SimpleButton()
        BtnNext = New DevExpress.XtraEditors.SimpleButton()
        StatusLine = New DevExpress.XtraEditors.LabelControl()
        CType(Steps, ComponentModel.ISupportInitialize).BeginInit()
        Steps.SuspendLayout()
        PageMain.SuspendLayout()
        MainLayout.SuspendLayout()
        CType(BranchChoice.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CheckMemo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(InstallerFile.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SeedProgress.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ResultMemo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(AlwaysLocalToggle.Properties, ComponentModel.ISupportInitialize).BeginInit()
        LinkRow.SuspendLayout()
        PageAdvanced.SuspendLayout()
        AdvancedLayout.SuspendLayout()
        CType(ServerName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(UseWindows.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SqlUser.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SqlPassword.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BackupFile.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SecondPath.Properties, ComponentModel.ISupportInitialize).BeginInit()
        PageDone.SuspendLayout()
        DoneLayout.SuspendLayout()
        CType(DoneInfo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' LblTitle
        ' 
        LblTitle.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        LblTitle.Appearance.Options.UseFont = True
        LblTitle.Appearance.Options.UseTextOptions = True
        LblTitle.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        LblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblTitle.Dock = DockStyle.Top
        LblTitle.Location = New Point(0, 0)
        LblTitle.Name = "LblTitle"
        LblTitle.Padding = New Padding(10, 0, 10, 0)
        LblTitle.Size = New Size(1060, 34)
        LblTitle.TabIndex = 0
        LblTitle.Text = "الفروع | تجهيز العمل دون اتصال لهذا الفرع"
        ' 
        ' LblDescription
        ' 
        LblDescription.Appearance.Options.UseTextOptions = True
        LblDescription.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        LblDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblDescription.Dock = DockStyle.Top
        LblDescription.Location = New Point(0, 34)
        LblDescription.Name = "LblDescription"
        LblDescription.Padding = New Padding(10, 0, 10, 0)
        LblDescription.Size = New Size(1060, 26)
        LblDescription.TabIndex = 1
        LblDescription.Text = "جهاز واحد في الفرع يحمل نسخة محلية من الشركة تتحدّث وحدها؛ باقي أجهزة الفرع تتعرف عليها بنفسها."
        ' 
        ' LblStep
        ' 
        LblStep.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        LblStep.Appearance.Options.UseFont = True
        LblStep.Appearance.Options.UseTextOptions = True
        LblStep.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        LblStep.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblStep.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblStep.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblStep.Dock = DockStyle.Top
        LblStep.Location = New Point(0, 60)
        LblStep.Name = "LblStep"
        LblStep.Padding = New Padding(10, 0, 10, 0)
        LblStep.Size = New Size(1060, 30)
        LblStep.TabIndex = 2
        LblStep.Text = "الخطوة 1 من 2 : تجهيز هذا الجهاز"
        ' 
        ' Steps
        ' 
        Steps.Dock = DockStyle.Fill
        Steps.Location = New Point(0, 90)
        Steps.Name = "Steps"
        Steps.SelectedTabPage = PageMain
        Steps.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False
        Steps.Size = New Size(1060, 509)
        Steps.TabIndex = 3
        Steps.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {PageMain, PageAdvanced, PageDone})
        ' 
        ' PageMain
        ' 
        PageMain.Controls.Add(MainLayout)
        PageMain.ImageOptions.SvgImage = LoadSvg(resources, "DeviceSvg")
        PageMain.ImageOptions.SvgImageSize = New Size(18, 18)
        PageMain.Name = "PageMain"
        PageMain.Padding = New Padding(4)
        PageMain.Size = New Size(1058, 507)
        PageMain.Text = "تجهيز هذا الجهاز"
        ' 
        ' MainLayout
        ' 
        MainLayout.ColumnCount = 3
        MainLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190F))
        MainLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 560F))
        MainLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        MainLayout.Controls.Add(LblOnline, 0, 0)
        MainLayout.Controls.Add(LabelBranch, 0, 1)
        MainLayout.Controls.Add(BranchChoice, 1, 1)
        MainLayout.Controls.Add(LabelDevice, 0, 2)
        MainLayout.Controls.Add(CheckMemo, 1, 2)
        MainLayout.Controls.Add(LabelInstaller, 0, 3)
        MainLayout.Controls.Add(InstallerFile, 1, 3)
        MainLayout.Controls.Add(BtnPrepare, 1, 4)
        MainLayout.Controls.Add(BtnOffline, 1, 5)
        MainLayout.Controls.Add(SeedProgress, 1, 6)
        MainLayout.Controls.Add(LabelSteps, 0, 7)
        MainLayout.Controls.Add(ResultMemo, 1, 7)
        MainLayout.Controls.Add(LabelMode, 0, 8)
        MainLayout.Controls.Add(AlwaysLocalToggle, 1, 8)
        MainLayout.Controls.Add(ModeNote, 1, 9)
        MainLayout.Controls.Add(LinkRow, 0, 10)
        MainLayout.Dock = DockStyle.Fill
        MainLayout.Location = New Point(4, 4)
        MainLayout.Margin = New Padding(0)
        MainLayout.Name = "MainLayout"
        MainLayout.Padding = New Padding(8, 6, 8, 6)
        MainLayout.RowCount = 11
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 28F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 146F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 66F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 24F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44F))
        MainLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        MainLayout.Size = New Size(1050, 499)
        MainLayout.TabIndex = 0
        ' 
        ' LblOnline
        ' 
        MainLayout.SetColumnSpan(LblOnline, 3)
        LblOnline.Appearance.Options.UseTextOptions = True
        LblOnline.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblOnline.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblOnline.Dock = DockStyle.Fill
        LblOnline.Name = "LblOnline"
        LblOnline.TabIndex = 0
        ' 
        ' LabelBranch
        ' 
        LabelBranch.Anchor = AnchorStyles.Right
        LabelBranch.Name = "LabelBranch"
        LabelBranch.TabIndex = 1
        LabelBranch.Text = "الفرع :"
        ' 
        ' BranchChoice
        ' 
        BranchChoice.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        BranchChoice.Name = "BranchChoice"
        BranchChoice.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        BranchChoice.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchChoice.TabIndex = 2
        BranchChoice.ToolTip = "الفرع الذي سيحمل هذا الجهاز نسخته المحلية؛ يُقترح من فرع المستخدم"
        ' 
        ' LabelDevice
        ' 
        LabelDevice.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        LabelDevice.Margin = New Padding(3, 12, 3, 3)
        LabelDevice.Name = "LabelDevice"
        LabelDevice.TabIndex = 3
        LabelDevice.Text = "حالة هذا الجهاز :"
        ' 
        ' CheckMemo
        ' 
        CheckMemo.Dock = DockStyle.Fill
        CheckMemo.Name = "CheckMemo"
        CheckMemo.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        CheckMemo.Properties.Appearance.Options.UseFont = True
        CheckMemo.Properties.ReadOnly = True
        CheckMemo.TabIndex = 4
        CheckMemo.TabStop = False
        ' 
        ' LabelInstaller
        ' 
        LabelInstaller.Anchor = AnchorStyles.Right
        LabelInstaller.Name = "LabelInstaller"
        LabelInstaller.TabIndex = 5
        LabelInstaller.Text = "ملف تثبيت SQL Server :"
        LabelInstaller.Visible = False
        ' 
        ' InstallerFile
        ' 
        InstallerFile.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        InstallerFile.Name = "InstallerFile"
        InstallerFile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        InstallerFile.Properties.MaxLength = 400
        InstallerFile.Properties.ReadOnly = False
        InstallerFile.RightToLeft = RightToLeft.No
        InstallerFile.TabIndex = 6
        InstallerFile.ToolTip = "ملف تثبيت SQL Server Express الكامل؛ لا يظهر إلا إذا لم يوجد محرك على هذا الجهاز"
        InstallerFile.Visible = False
        ' 
        ' BtnPrepare
        ' 
        BtnPrepare.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnPrepare.Appearance.Options.UseFont = True
        BtnPrepare.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnPrepare.ImageOptions.SvgImage = LoadSvg(resources, "PrepareSvg")
        BtnPrepare.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnPrepare.Margin = New Padding(3, 6, 3, 3)
        BtnPrepare.Name = "BtnPrepare"
        BtnPrepare.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrepare.Size = New Size(180, 41)
        BtnPrepare.TabIndex = 7
        BtnPrepare.Text = "جهّز الجهاز"
        BtnPrepare.ToolTip = "يكمل ما ينقص هذا الجهاز (محرك قاعدة البيانات واتصال الشبكة والجدار الناري)؛ يطلب ويندوز إذن المسؤول مرة واحدة"
        BtnPrepare.Visible = False
        ' 
        ' BtnOffline
        ' 
        BtnOffline.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        BtnOffline.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        BtnOffline.Appearance.Options.UseFont = True
        BtnOffline.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnOffline.ImageOptions.SvgImage = LoadSvg(resources, "SeedSvg")
        BtnOffline.ImageOptions.SvgImageSize = New Size(28, 28)
        BtnOffline.Margin = New Padding(3, 8, 3, 3)
        BtnOffline.Name = "BtnOffline"
        BtnOffline.Size = New Size(554, 54)
        BtnOffline.TabIndex = 8
        BtnOffline.Text = "جهّز هذا الجهاز للعمل دون اتصال"
        BtnOffline.ToolTip = "يجلب النسخة الأولى من الشركة ويثبّت «خدمات سيلا» ويسجّل هذا الجهاز في الشركة؛ باقي أجهزة الفرع تتعرف عليه وحدها"
        ' 
        ' SeedProgress
        ' 
        SeedProgress.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SeedProgress.EditValue = 0
        SeedProgress.Margin = New Padding(3, 4, 3, 3)
        SeedProgress.Name = "SeedProgress"
        SeedProgress.Size = New Size(554, 16)
        SeedProgress.TabIndex = 9
        SeedProgress.Visible = False
        ' 
        ' LabelSteps
        ' 
        LabelSteps.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        LabelSteps.Margin = New Padding(3, 12, 3, 3)
        LabelSteps.Name = "LabelSteps"
        LabelSteps.TabIndex = 10
        LabelSteps.Text = "الخطوات :"
        ' 
        ' ResultMemo
        ' 
        ResultMemo.Dock = DockStyle.Fill
        ResultMemo.Margin = New Padding(3, 8, 3, 3)
        ResultMemo.Name = "ResultMemo"
        ResultMemo.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        ResultMemo.Properties.Appearance.Options.UseFont = True
        ResultMemo.Properties.ReadOnly = True
        ResultMemo.TabIndex = 11
        ResultMemo.TabStop = False
        ' 
        ' LabelMode
        ' 
        LabelMode.Anchor = AnchorStyles.Right
        LabelMode.Name = "LabelMode"
        LabelMode.TabIndex = 12
        LabelMode.Text = "طريقة العمل :"
        ' 
        ' AlwaysLocalToggle
        ' 
        AlwaysLocalToggle.Anchor = AnchorStyles.Right
        AlwaysLocalToggle.Name = "AlwaysLocalToggle"
        AlwaysLocalToggle.Properties.AutoWidth = True
        AlwaysLocalToggle.Properties.OffText = "العمل على نسخة الفرع دائمًا، والمزامنة عند الطلب"
        AlwaysLocalToggle.Properties.OnText = "العمل على نسخة الفرع دائمًا، والمزامنة عند الطلب"
        AlwaysLocalToggle.RightToLeft = RightToLeft.Yes
        AlwaysLocalToggle.TabIndex = 13
        AlwaysLocalToggle.ToolTip = "يفتح البرنامج على هذا الجهاز نسخة الفرع مباشرة طوال اليوم، وتبقى المزامنة بيدك"
        ' 
        ' ModeNote
        ' 
        ModeNote.Appearance.Options.UseTextOptions = True
        ModeNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        ModeNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        ModeNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ModeNote.Dock = DockStyle.Fill
        ModeNote.Name = "ModeNote"
        ModeNote.TabIndex = 14
        ModeNote.Text = "يفتح البرنامج على هذا الجهاز نسخة الفرع طوال اليوم دون اتصال بالشركة. اضغط «مزامنة» في نهاية اليوم أو في أي لحظة لإرسال عملك واستلام بيانات الشركة."
        ' 
        ' LinkRow
        ' 
        LinkRow.ColumnCount = 3
        LinkRow.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        LinkRow.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        LinkRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        MainLayout.SetColumnSpan(LinkRow, 3)
        LinkRow.Controls.Add(LinkAdvanced, 0, 0)
        LinkRow.Controls.Add(LinkStop, 1, 0)
        LinkRow.Controls.Add(LinkClean, 2, 0)
        LinkRow.Dock = DockStyle.Fill
        LinkRow.Margin = New Padding(0)
        LinkRow.Name = "LinkRow"
        LinkRow.RowCount = 1
        LinkRow.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        LinkRow.TabIndex = 15
        ' 
        ' LinkAdvanced
        ' 
        LinkAdvanced.Anchor = AnchorStyles.Right
        LinkAdvanced.Cursor = Cursors.Hand
        LinkAdvanced.Margin = New Padding(3, 3, 24, 3)
        LinkAdvanced.Name = "LinkAdvanced"
        LinkAdvanced.TabIndex = 0
        LinkAdvanced.Text = "إعدادات متقدمة"
        LinkAdvanced.ToolTip = "للحالات النادرة فقط: اختيار المحرك يدويًا، أو الدخول بحساب مسؤول SQL، أو التجهيز من ملف لقاعدة ضخمة على خط ضعيف"
        ' 
        ' LinkStop
        ' 
        LinkStop.Anchor = AnchorStyles.Right
        LinkStop.Cursor = Cursors.Hand
        LinkStop.Name = "LinkStop"
        LinkStop.TabIndex = 1
        LinkStop.Text = "إيقاف العمل دون اتصال لهذا الفرع"
        LinkStop.ToolTip = "يحذف تسجيل النسخة المحلية من الشركة ويزيلها من هذا الجهاز؛ لا يعمل إن بقي مستند لم يُرسل"
        LinkStop.Margin = New Padding(3, 3, 24, 3)
        LinkStop.Visible = False
        ' 
        ' LinkClean
        ' 
        LinkClean.Anchor = AnchorStyles.Right
        LinkClean.Cursor = Cursors.Hand
        LinkClean.Name = "LinkClean"
        LinkClean.TabIndex = 2
        LinkClean.Text = "تنظيف شامل لهذا الجهاز"
        LinkClean.ToolTip = "يزيل تجهيز العمل دون اتصال كله من هذا الجهاز بعد حفظ نسخة احتياطية؛ المستندات التي لم تُرسل تُحفظ أولًا ولا تمنع التنظيف"
        ' 
        ' PageAdvanced
        ' 
        PageAdvanced.Controls.Add(AdvancedLayout)
        PageAdvanced.ImageOptions.SvgImage = LoadSvg(resources, "ProgramSvg")
        PageAdvanced.ImageOptions.SvgImageSize = New Size(18, 18)
        PageAdvanced.Name = "PageAdvanced"
        PageAdvanced.PageVisible = False
        PageAdvanced.Padding = New Padding(4)
        PageAdvanced.Size = New Size(1058, 507)
        PageAdvanced.Text = "إعدادات متقدمة"
        ' 
        ' AdvancedLayout
        ' 
        AdvancedLayout.ColumnCount = 3
        AdvancedLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190F))
        AdvancedLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 560F))
        AdvancedLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        AdvancedLayout.Controls.Add(LabelServer, 0, 0)
        AdvancedLayout.Controls.Add(ServerName, 1, 0)
        AdvancedLayout.Controls.Add(LabelSignIn, 0, 1)
        AdvancedLayout.Controls.Add(UseWindows, 1, 1)
        AdvancedLayout.Controls.Add(LabelUser, 0, 2)
        AdvancedLayout.Controls.Add(SqlUser, 1, 2)
        AdvancedLayout.Controls.Add(LabelPassword, 0, 3)
        AdvancedLayout.Controls.Add(SqlPassword, 1, 3)
        AdvancedLayout.Controls.Add(LabelBackupFile, 0, 4)
        AdvancedLayout.Controls.Add(BackupFile, 1, 4)
        AdvancedLayout.Controls.Add(LabelSecondPath, 0, 5)
        AdvancedLayout.Controls.Add(SecondPath, 1, 5)
        AdvancedLayout.Controls.Add(AdvancedNote, 0, 6)
        AdvancedLayout.Dock = DockStyle.Fill
        AdvancedLayout.Location = New Point(4, 4)
        AdvancedLayout.Margin = New Padding(0)
        AdvancedLayout.Name = "AdvancedLayout"
        AdvancedLayout.Padding = New Padding(8, 6, 8, 6)
        AdvancedLayout.RowCount = 7
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        AdvancedLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        AdvancedLayout.Size = New Size(1050, 499)
        AdvancedLayout.TabIndex = 0
        ' 
        ' LabelServer
        ' 
        LabelServer.Anchor = AnchorStyles.Right
        LabelServer.Name = "LabelServer"
        LabelServer.TabIndex = 0
        LabelServer.Text = "محرك قاعدة البيانات :"
        ' 
        ' ServerName
        ' 
        ServerName.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ServerName.Name = "ServerName"
        ServerName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ServerName.Properties.MaxLength = 128
        ServerName.RightToLeft = RightToLeft.No
        ServerName.TabIndex = 1
        ServerName.ToolTip = "اسم SQL Server على هذا الجهاز، مثل .\SILABRANCH؛ يُملأ وحده"
        ' 
        ' LabelSignIn
        ' 
        LabelSignIn.Anchor = AnchorStyles.Right
        LabelSignIn.Name = "LabelSignIn"
        LabelSignIn.TabIndex = 2
        LabelSignIn.Text = "دخول الفني إلى المحرك :"
        ' 
        ' UseWindows
        ' 
        UseWindows.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        UseWindows.Name = "UseWindows"
        UseWindows.Properties.Caption = "بحساب ويندوز الحالي"
        UseWindows.TabIndex = 3
        UseWindows.ToolTip = "أزل العلامة للدخول باسم مستخدم SQL وكلمة مروره؛ يلزم إن لم يملك حساب ويندوز صلاحية التجهيز"
        ' 
        ' LabelUser
        ' 
        LabelUser.Anchor = AnchorStyles.Right
        LabelUser.Name = "LabelUser"
        LabelUser.TabIndex = 4
        LabelUser.Text = "اسم مستخدم SQL :"
        ' 
        ' SqlUser
        ' 
        SqlUser.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SqlUser.Name = "SqlUser"
        SqlUser.Properties.MaxLength = 128
        SqlUser.RightToLeft = RightToLeft.No
        SqlUser.TabIndex = 5
        ' 
        ' LabelPassword
        ' 
        LabelPassword.Anchor = AnchorStyles.Right
        LabelPassword.Name = "LabelPassword"
        LabelPassword.TabIndex = 6
        LabelPassword.Text = "كلمة المرور :"
        ' 
        ' SqlPassword
        ' 
        SqlPassword.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SqlPassword.Name = "SqlPassword"
        SqlPassword.Properties.MaxLength = 128
        SqlPassword.Properties.UseSystemPasswordChar = True
        SqlPassword.RightToLeft = RightToLeft.No
        SqlPassword.TabIndex = 7
        ' 
        ' LabelBackupFile
        ' 
        LabelBackupFile.Anchor = AnchorStyles.Right
        LabelBackupFile.Name = "LabelBackupFile"
        LabelBackupFile.TabIndex = 8
        LabelBackupFile.Text = "من ملف :"
        ' 
        ' BackupFile
        ' 
        BackupFile.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        BackupFile.Name = "BackupFile"
        BackupFile.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        BackupFile.Properties.MaxLength = 400
        BackupFile.RightToLeft = RightToLeft.No
        BackupFile.TabIndex = 9
        BackupFile.ToolTip = "لقاعدة ضخمة على خط ضعيف: ملف «نسخة للفرع» الذي صُنع عند الشركة؛ إن اخترته يُجهَّز الفرع منه بدل الشبكة"
        ' 
        ' LabelSecondPath
        ' 
        LabelSecondPath.Anchor = AnchorStyles.Right
        LabelSecondPath.Name = "LabelSecondPath"
        LabelSecondPath.TabIndex = 10
        LabelSecondPath.Text = "مكان ثانٍ للنسخ التلقائي :"
        ' 
        ' SecondPath
        ' 
        SecondPath.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        SecondPath.Name = "SecondPath"
        SecondPath.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        SecondPath.Properties.MaxLength = 400
        SecondPath.RightToLeft = RightToLeft.No
        SecondPath.TabIndex = 11
        SecondPath.ToolTip = "قرص آخر أو USB لنسخة ثانية من النسخة المحلية؛ اختياري"
        ' 
        ' AdvancedNote
        ' 
        AdvancedLayout.SetColumnSpan(AdvancedNote, 3)
        AdvancedNote.Appearance.Options.UseTextOptions = True
        AdvancedNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        AdvancedNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        AdvancedNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        AdvancedNote.Dock = DockStyle.Fill
        AdvancedNote.Margin = New Padding(3, 12, 3, 3)
        AdvancedNote.Name = "AdvancedNote"
        AdvancedNote.TabIndex = 12
        AdvancedNote.Text = "هذه الإعدادات للحالات النادرة فقط. اضغط «رجوع» للعودة إلى صفحة التجهيز؛ ما كتبته هنا يُستعمل عند الضغط على الزر الكبير."
        ' 
        ' PageDone
        ' 
        PageDone.Controls.Add(DoneLayout)
        PageDone.ImageOptions.SvgImage = LoadSvg(resources, "DoneSvg")
        PageDone.ImageOptions.SvgImageSize = New Size(18, 18)
        PageDone.Name = "PageDone"
        PageDone.Padding = New Padding(4)
        PageDone.Size = New Size(1058, 507)
        PageDone.Text = "تم"
        ' 
        ' DoneLayout
        ' 
        DoneLayout.ColumnCount = 1
        DoneLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        DoneLayout.Controls.Add(LblDone, 0, 0)
        DoneLayout.Controls.Add(DoneInfo, 0, 1)
        DoneLayout.Controls.Add(LblNextHead, 0, 2)
        DoneLayout.Controls.Add(LblNext1, 0, 3)
        DoneLayout.Controls.Add(LblNext2, 0, 4)
        DoneLayout.Dock = DockStyle.Fill
        DoneLayout.Location = New Point(4, 4)
        DoneLayout.Margin = New Padding(0)
        DoneLayout.Name = "DoneLayout"
        DoneLayout.Padding = New Padding(8, 6, 8, 6)
        DoneLayout.RowCount = 5
        DoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44F))
        DoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 150F))
        DoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        DoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        DoneLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        DoneLayout.Size = New Size(1050, 499)
        DoneLayout.TabIndex = 0
        ' 
        ' LblDone
        ' 
        LblDone.Appearance.Font = New Font("Segoe UI", 12F, FontStyle.Bold)
        LblDone.Appearance.Options.UseFont = True
        LblDone.Appearance.Options.UseTextOptions = True
        LblDone.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblDone.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblDone.Dock = DockStyle.Fill
        LblDone.Name = "LblDone"
        LblDone.TabIndex = 0
        LblDone.Text = "تم تجهيز العمل دون اتصال لهذا الفرع."
        ' 
        ' DoneInfo
        ' 
        DoneInfo.Dock = DockStyle.Fill
        DoneInfo.Name = "DoneInfo"
        DoneInfo.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        DoneInfo.Properties.Appearance.Options.UseFont = True
        DoneInfo.Properties.ReadOnly = True
        DoneInfo.TabIndex = 1
        DoneInfo.TabStop = False
        ' 
        ' LblNextHead
        ' 
        LblNextHead.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        LblNextHead.Appearance.Options.UseFont = True
        LblNextHead.Appearance.Options.UseTextOptions = True
        LblNextHead.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        LblNextHead.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblNextHead.Dock = DockStyle.Fill
        LblNextHead.Name = "LblNextHead"
        LblNextHead.TabIndex = 2
        LblNextHead.Text = "ماذا بعد؟"
        ' 
        ' LblNext1
        ' 
        LblNext1.Appearance.Options.UseTextOptions = True
        LblNext1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblNext1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblNext1.Dock = DockStyle.Fill
        LblNext1.Name = "LblNext1"
        LblNext1.TabIndex = 3
        LblNext1.Text = "1 - باقي أجهزة هذا الفرع تتعرف على النسخة المحلية وحدها عند دخولها المتصل التالي؛ لا شيء يُفعل عليها."
        ' 
        ' LblNext2
        ' 
        LblNext2.Appearance.Options.UseTextOptions = True
        LblNext2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        LblNext2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        LblNext2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblNext2.Dock = DockStyle.Fill
        LblNext2.Name = "LblNext2"
        LblNext2.TabIndex = 4
        LblNext2.Text = "2 - اترك هذا الجهاز مفتوحًا في أوقات العمل؛ النسخة المحلية تتحدّث وحدها، وعند انقطاع الاتصال بالشركة يسأل البرنامج سؤالًا واحدًا ثم يكمل العمل عليها."
        ' 
        ' Commands
        ' 
        Commands.ColumnCount = 3
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Commands.Controls.Add(BtnBack, 0, 0)
        Commands.Controls.Add(BtnNext, 1, 0)
        Commands.Dock = DockStyle.Bottom
        Commands.Location = New Point(0, 631)
        Commands.Name = "Commands"
        Commands.Padding = New Padding(4)
        Commands.RowCount = 1
        Commands.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        Commands.Size = New Size(1060, 49)
        Commands.TabIndex = 5
        ' 
        ' BtnBack
        ' 
        BtnBack.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnBack.Appearance.Options.UseFont = True
        BtnBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnBack.ImageOptions.SvgImage = LoadSvg(resources, "BackSvg")
        BtnBack.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnBack.Margin = New Padding(2, 0, 2, 0)
        BtnBack.Name = "BtnBack"
        BtnBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnBack.Size = New Size(240, 41)
        BtnBack.TabIndex = 0
        BtnBack.Text = "رجوع"
        BtnBack.ToolTip = "يرجع إلى صفحة التجهيز"
        ' 
        ' BtnNext
        ' 
        BtnNext.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnNext.Appearance.Options.UseFont = True
        BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnNext.ImageOptions.SvgImage = LoadSvg(resources, "NextSvg")
        BtnNext.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnNext.Margin = New Padding(2, 0, 2, 0)
        BtnNext.Name = "BtnNext"
        BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNext.Size = New Size(240, 41)
        BtnNext.TabIndex = 1
        BtnNext.Text = "إغلاق"
        BtnNext.ToolTip = "يغلق المعالج"
        ' 
        ' StatusLine
        ' 
        StatusLine.Appearance.Options.UseTextOptions = True
        StatusLine.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        StatusLine.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLine.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLine.Dock = DockStyle.Bottom
        StatusLine.Location = New Point(0, 599)
        StatusLine.Name = "StatusLine"
        StatusLine.Padding = New Padding(10, 3, 10, 3)
        StatusLine.Size = New Size(1060, 32)
        StatusLine.TabIndex = 4
        ' 
        ' FrmBranchServerSetup
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        KeyPreview = True
        ClientSize = New Size(1060, 680)
        Controls.Add(Steps)
        Controls.Add(StatusLine)
        Controls.Add(Commands)
        Controls.Add(LblStep)
        Controls.Add(LblDescription)
        Controls.Add(LblTitle)
        IconOptions.Image = My.Resources.Resources.OS_png
        MinimumSize = New Size(960, 620)
        Name = "FrmBranchServerSetup"
        RightToLeft = RightToLeft.Yes
        StartPosition = FormStartPosition.CenterParent
        Text = "تجهيز العمل دون اتصال لهذا الفرع"
        CType(Steps, ComponentModel.ISupportInitialize).EndInit()
        Steps.ResumeLayout(False)
        PageMain.ResumeLayout(False)
        CType(BranchChoice.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(CheckMemo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(InstallerFile.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SeedProgress.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ResultMemo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(AlwaysLocalToggle.Properties, ComponentModel.ISupportInitialize).EndInit()
        LinkRow.ResumeLayout(False)
        LinkRow.PerformLayout()
        MainLayout.ResumeLayout(False)
        MainLayout.PerformLayout()
        PageAdvanced.ResumeLayout(False)
        CType(ServerName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(UseWindows.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SqlUser.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SqlPassword.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BackupFile.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SecondPath.Properties, ComponentModel.ISupportInitialize).EndInit()
        AdvancedLayout.ResumeLayout(False)
        AdvancedLayout.PerformLayout()
        PageDone.ResumeLayout(False)
        CType(DoneInfo.Properties, ComponentModel.ISupportInitialize).EndInit()
        DoneLayout.ResumeLayout(False)
        DoneLayout.PerformLayout()
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
