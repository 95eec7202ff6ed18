<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmUser))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.UserCardTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.UserLoginPage = New DevExpress.XtraTab.XtraTabPage()
        Me.UserDefaultsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.UserSignaturePage = New DevExpress.XtraTab.XtraTabPage()
        Me.UserServicesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.LoginGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LoginEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.UserNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.UserName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UserPasswordLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PasswordCell = New System.Windows.Forms.TableLayoutPanel()
        Me.UserPassword = New DevExpress.XtraEditors.TextEdit()
        Me.btn_show_pass = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GroupName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UserRolesLabel = New DevExpress.XtraEditors.LabelControl()
        Me.UserRolesSummary = New DevExpress.XtraEditors.LabelControl()
        Me.LabelIdleLogout = New DevExpress.XtraEditors.LabelControl()
        Me.IdleLogoutMinutes = New DevExpress.XtraEditors.SpinEdit()
        Me.IdleLogoutHint = New DevExpress.XtraEditors.LabelControl()
        Me.UserNo = New DevExpress.XtraEditors.TextEdit()
        Me.GroupNo = New DevExpress.XtraEditors.TextEdit()
        Me.DefaultsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DefaultsEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.StoreNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.KhazenaNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.KhazenaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CardKhazenaNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CardKhazenaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchCell = New System.Windows.Forms.TableLayoutPanel()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnUserBranches = New DevExpress.XtraEditors.SimpleButton()
        Me.IsShiftEmployee = New DevExpress.XtraEditors.ToggleSwitch()
        Me.GroupHospital = New DevExpress.XtraEditors.GroupControl()
        Me.HospitalEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.IsDoctor = New DevExpress.XtraEditors.ToggleSwitch()
        Me.DocNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.KhazenaID = New DevExpress.XtraEditors.TextEdit()
        Me.CardKhazenaID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.SignatureGroup = New DevExpress.XtraEditors.GroupControl()
        Me.SignatureEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.UserSingPathLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SignatureFileCell = New System.Windows.Forms.TableLayoutPanel()
        Me.UserSingPath = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSelectImage = New DevExpress.XtraEditors.SimpleButton()
        Me.PreviewGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PictureEditUser = New DevExpress.XtraEditors.PictureEdit()
        Me.ServicesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ServicesEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.UserServicesStatus = New DevExpress.XtraEditors.LabelControl()
        Me.UserWebSeatStatus = New DevExpress.XtraEditors.LabelControl()
        Me.UserAiSeatStatus = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPermissionV2Roles = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefreshUserServices = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        CType(Me.UserCardTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UserCardTabs.SuspendLayout()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LoginGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefaultsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupHospital, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServicesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LoginEditors.SuspendLayout()
        Me.PasswordCell.SuspendLayout()
        Me.DefaultsEditors.SuspendLayout()
        Me.BranchCell.SuspendLayout()
        Me.HospitalEditors.SuspendLayout()
        Me.SignatureEditors.SuspendLayout()
        Me.SignatureFileCell.SuspendLayout()
        Me.ServicesEditors.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "بطاقة المستخدم"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "بيانات الدخول والمجموعة والافتراضيات اليومية للمستخدم"
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'LoginGroup
        '
        ConfigureGroup(Me.LoginGroup, "LoginGroup", "بيانات الدخول")
        Me.LoginGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.LoginGroup.Height = GroupHeight(158)
        NewMasterGrid(Me.LoginEditors, "LoginEditors", {34, 34, 56, 34})
        '
        'UserNameLabel
        '
        ConfigureLabel(Me.UserNameLabel, "UserNameLabel", "اسم المستخدم :")
        '
        'UserName
        '
        ConfigureEditor(Me.UserName, "UserName")
        Me.UserName.Properties.AutoComplete = False
        Me.UserName.Properties.Buttons.Clear()
        Me.UserName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.UserName.EnterMoveNextControl = True
        Me.UserName.TabIndex = 0
        Me.UserName.Tag = "SKIP"
        Me.UserName.ToolTip = "اكتب اسم المستخدم لمستخدم جديد، أو اختر مستخدمًا موجودًا من القائمة لقراءة بطاقته"
        '
        'UserPasswordLabel
        '
        ConfigureLabel(Me.UserPasswordLabel, "UserPasswordLabel", "كلمة المرور :")
        '
        'PasswordCell
        '
        ConfigureCell(Me.PasswordCell, "PasswordCell")
        '
        'UserPassword
        '
        ConfigureEditor(Me.UserPassword, "UserPassword")
        Me.UserPassword.Tag = "CLEAR"
        Me.UserPassword.Margin = New System.Windows.Forms.Padding(0)
        Me.UserPassword.EditValue = ""
        Me.UserPassword.EnterMoveNextControl = True
        Me.UserPassword.Properties.UseSystemPasswordChar = True
        Me.UserPassword.TabIndex = 0
        '
        'btn_show_pass
        '
        ConfigureCellButton(Me.btn_show_pass, "btn_show_pass", "إظهار كلمة المرور أو إخفاؤها", resources, "btn_show_pass.ImageOptions.SvgImage")
        Me.PasswordCell.Controls.Add(Me.UserPassword, 0, 0)
        Me.PasswordCell.Controls.Add(Me.btn_show_pass, 1, 0)
        '
        'GroupNameLabel
        '
        ConfigureLabel(Me.GroupNameLabel, "GroupNameLabel", "الدور الأساسي :")
        '
        'GroupName
        '
        ConfigurePicker(Me.GroupName, "GroupName", "المجموعة التي تحدد صلاحيات المستخدم الأساسية؛ الأدوار الإضافية والاستثناءات من زر «الأدوار والاستثناءات»")
        Me.GroupName.Properties.AutoComplete = False
        Me.GroupName.Tag = "CLEAR"
        '
        'UserRolesLabel
        '
        ConfigureLabel(Me.UserRolesLabel, "UserRolesLabel", "الأدوار المسندة :")
        '
        'UserRolesSummary
        '
        ConfigureValueLabel(Me.UserRolesSummary, "UserRolesSummary", "تُعرض الأدوار المسندة بعد قراءة المستخدم.")
        '
        'LabelIdleLogout
        '
        ConfigureLabel(Me.LabelIdleLogout, "LabelIdleLogout", "الخروج التلقائي :")
        Me.LabelIdleLogout.ToolTip = "خروج تلقائي من النظام بعد هذا العدد من الدقائق بلا استعمال؛ 0 = بلا خروج تلقائي"
        '
        'IdleLogoutMinutes
        '
        ConfigureEditor(Me.IdleLogoutMinutes, "IdleLogoutMinutes")
        Me.IdleLogoutMinutes.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.IdleLogoutMinutes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.IdleLogoutMinutes.Properties.IsFloatValue = False
        Me.IdleLogoutMinutes.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.IdleLogoutMinutes.Properties.MaxValue = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.IdleLogoutMinutes.Properties.NullText = "0"
        Me.IdleLogoutMinutes.TabStop = False
        Me.IdleLogoutMinutes.ToolTip = "خروج تلقائي من النظام بعد هذا العدد من الدقائق بلا استعمال؛ 0 = بلا خروج تلقائي"
        '
        'IdleLogoutHint
        '
        ConfigureValueLabel(Me.IdleLogoutHint, "IdleLogoutHint", "بالدقائق بلا استعمال؛ 0 = بلا خروج تلقائي.")
        '
        'Login rows. Long text stays unbounded, controls use column one,
        'and right-to-left rows must keep one shared four-column grid.
        '
        Me.LoginEditors.Controls.Add(Me.UserNameLabel, 0, 0)
        Me.LoginEditors.Controls.Add(Me.UserName, 1, 0)
        Me.LoginEditors.SetColumnSpan(Me.UserName, 3)
        Me.LoginEditors.Controls.Add(Me.UserPasswordLabel, 0, 1)
        Me.LoginEditors.Controls.Add(Me.PasswordCell, 1, 1)
        Me.LoginEditors.Controls.Add(Me.GroupNameLabel, 2, 1)
        Me.LoginEditors.Controls.Add(Me.GroupName, 3, 1)
        Me.LoginEditors.Controls.Add(Me.UserRolesLabel, 0, 2)
        Me.LoginEditors.Controls.Add(Me.UserRolesSummary, 1, 2)
        Me.LoginEditors.SetColumnSpan(Me.UserRolesSummary, 3)
        Me.LoginEditors.Controls.Add(Me.LabelIdleLogout, 0, 3)
        Me.LoginEditors.Controls.Add(Me.IdleLogoutMinutes, 1, 3)
        Me.LoginEditors.Controls.Add(Me.IdleLogoutHint, 2, 3)
        Me.LoginEditors.SetColumnSpan(Me.IdleLogoutHint, 2)
        Me.LoginGroup.Controls.Add(Me.LoginEditors)
        '
        'UserNo
        '
        ConfigureHiddenId(Me.UserNo, "UserNo")
        '
        'GroupNo
        '
        ConfigureHiddenId(Me.GroupNo, "GroupNo")
        Me.UserNo.Properties.ReadOnly = False
        Me.GroupNo.Properties.ReadOnly = False
        '
        'User login page and card fields
        '
        ConfigurePage(Me.UserLoginPage, "UserLoginPage", "الدخول والأدوار", "TabLoginSvg", resources)
        Me.UserLoginPage.Controls.Add(Me.LoginGroup)
        '
        'DefaultsGroup
        '
        ConfigureGroup(Me.DefaultsGroup, "DefaultsGroup", "الافتراضيات اليومية")
        Me.DefaultsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.DefaultsGroup.Height = GroupHeight(102)
        NewMasterGrid(Me.DefaultsEditors, "DefaultsEditors", {34, 34, 0, 34})
        '
        'StoreNameLabel
        '
        ConfigureLabel(Me.StoreNameLabel, "StoreNameLabel", "المخزن :")
        '
        'StoreName
        '
        ConfigurePicker(Me.StoreName, "StoreName", "المخزن الذي يُقترح في مستندات المستخدم")
        Me.StoreName.Tag = "CLEAR"
        '
        'KhazenaNameLabel
        '
        ConfigureLabel(Me.KhazenaNameLabel, "KhazenaNameLabel", "الخزينة :")
        '
        'KhazenaName
        '
        ConfigurePicker(Me.KhazenaName, "KhazenaName", "الخزينة التي يعمل عليها المستخدم")
        Me.KhazenaName.Properties.AutoComplete = False
        Me.KhazenaName.Tag = "CLEAR"
        '
        'CardKhazenaNameLabel
        '
        ConfigureLabel(Me.CardKhazenaNameLabel, "CardKhazenaNameLabel", "البطاقة :")
        '
        'CardKhazenaName
        '
        ConfigurePicker(Me.CardKhazenaName, "CardKhazenaName", "حساب البطاقة (الشبكة) الذي يُقترح للمستخدم")
        Me.CardKhazenaName.Properties.AutoComplete = False
        Me.CardKhazenaName.Tag = "CLEAR"
        '
        'TreeCostNameLabel
        '
        ConfigureLabel(Me.TreeCostNameLabel, "TreeCostNameLabel", "مركز التكلفة :")
        '
        'TreeCostName
        '
        ConfigurePicker(Me.TreeCostName, "TreeCostName", "مركز التكلفة الذي يُقترح في مستندات المستخدم")
        Me.TreeCostName.Tag = "CLEAR"
        '
        'LabelBranch
        '
        ConfigureLabel(Me.LabelBranch, "LabelBranch", "الفرع الأصلي :")
        Me.LabelBranch.Visible = False
        '
        'BranchCell
        '
        ConfigureCell(Me.BranchCell, "BranchCell")
        Me.BranchCell.Visible = False
        '
        'BranchName
        '
        ConfigurePicker(Me.BranchName, "BranchName", "فرع المستخدم الذي تُقترح عليه مستنداته؛ فارغ = الفرع الرئيسي")
        Me.BranchName.Margin = New System.Windows.Forms.Padding(0)
        Me.BranchName.Properties.NullValuePrompt = "الفرع الرئيسي"
        Me.BranchName.Tag = "CLEAR"
        Me.BranchName.Visible = False
        '
        'BtnUserBranches
        '
        ConfigureCellButton(Me.BtnUserBranches, "BtnUserBranches", "الفروع المسموحة: الفروع الأخرى التي يعمل فيها المستخدم", resources, "BtnUserBranches.ImageOptions.SvgImage")
        Me.BtnUserBranches.Visible = False
        Me.BranchCell.Controls.Add(Me.BranchName, 0, 0)
        Me.BranchCell.Controls.Add(Me.BtnUserBranches, 1, 0)
        '
        'IsShiftEmployee
        '
        ConfigureToggle(Me.IsShiftEmployee, "IsShiftEmployee", "موظف وردية")
        Me.IsShiftEmployee.ToolTip = "يظهر المستخدم في الورديات كموظف وردية"
        '
        'Defaults rows and group
        '
        Me.DefaultsEditors.Controls.Add(Me.StoreNameLabel, 0, 0)
        Me.DefaultsEditors.Controls.Add(Me.StoreName, 1, 0)
        Me.DefaultsEditors.Controls.Add(Me.KhazenaNameLabel, 2, 0)
        Me.DefaultsEditors.Controls.Add(Me.KhazenaName, 3, 0)
        Me.DefaultsEditors.Controls.Add(Me.CardKhazenaNameLabel, 0, 1)
        Me.DefaultsEditors.Controls.Add(Me.CardKhazenaName, 1, 1)
        Me.DefaultsEditors.Controls.Add(Me.TreeCostNameLabel, 2, 1)
        Me.DefaultsEditors.Controls.Add(Me.TreeCostName, 3, 1)
        Me.DefaultsEditors.Controls.Add(Me.LabelBranch, 0, 2)
        Me.DefaultsEditors.Controls.Add(Me.BranchCell, 1, 2)
        Me.DefaultsEditors.Controls.Add(Me.IsShiftEmployee, 0, 3)
        Me.DefaultsEditors.SetColumnSpan(Me.IsShiftEmployee, 2)
        Me.DefaultsGroup.Controls.Add(Me.DefaultsEditors)
        '
        'GroupHospital
        '
        ConfigureGroup(Me.GroupHospital, "GroupHospital", "بيانات الطبيب")
        Me.GroupHospital.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupHospital.Height = GroupHeight(34)
        Me.GroupHospital.Visible = False
        NewMasterGrid(Me.HospitalEditors, "HospitalEditors", {34})
        '
        'IsDoctor
        '
        ConfigureToggle(Me.IsDoctor, "IsDoctor", "حساب طبيب")
        '
        'DocNameLabel
        '
        ConfigureLabel(Me.DocNameLabel, "DocNameLabel", "اسم الطبيب :")
        '
        'DocName
        '
        ConfigurePicker(Me.DocName, "DocName", "الطبيب المرتبط بهذا المستخدم؛ يُفعَّل عند اختيار «حساب طبيب»")
        Me.DocName.Enabled = False
        '
        'Hospital group
        '
        Me.HospitalEditors.Controls.Add(Me.IsDoctor, 0, 0)
        Me.HospitalEditors.SetColumnSpan(Me.IsDoctor, 2)
        Me.HospitalEditors.Controls.Add(Me.DocNameLabel, 2, 0)
        Me.HospitalEditors.Controls.Add(Me.DocName, 3, 0)
        Me.GroupHospital.Controls.Add(Me.HospitalEditors)
        '
        'StoreID
        '
        ConfigureHiddenId(Me.StoreID, "StoreID")
        Me.StoreID.Tag = "CLEAR"
        '
        'KhazenaID
        '
        ConfigureHiddenId(Me.KhazenaID, "KhazenaID")
        '
        'CardKhazenaID
        '
        ConfigureHiddenId(Me.CardKhazenaID, "CardKhazenaID")
        '
        'TreeCostID
        '
        ConfigureHiddenId(Me.TreeCostID, "TreeCostID")
        Me.TreeCostID.ToolTip = "رقم العملية"
        '
        'BranchID
        '
        ConfigureHiddenId(Me.BranchID, "BranchID")
        '
        'DocNo
        '
        ConfigureHiddenId(Me.DocNo, "DocNo")
        '
        'Hidden accounting and medical fields
        '
        Me.KhazenaID.Properties.ReadOnly = False
        Me.CardKhazenaID.Properties.ReadOnly = False
        '
        'User defaults page and accounting edit targets
        '
        ConfigurePage(Me.UserDefaultsPage, "UserDefaultsPage", "الافتراضيات والعمل", "TabDefaultsSvg", resources)
        Me.UserDefaultsPage.Controls.Add(Me.GroupHospital)
        Me.UserDefaultsPage.Controls.Add(Me.DefaultsGroup)
        '
        'SignatureGroup
        '
        ConfigureGroup(Me.SignatureGroup, "SignatureGroup", "ملف التوقيع والختم")
        Me.SignatureGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.SignatureGroup.Height = GroupHeight(34)
        NewMasterGrid(Me.SignatureEditors, "SignatureEditors", {34})
        '
        'UserSingPathLabel
        '
        ConfigureLabel(Me.UserSingPathLabel, "UserSingPathLabel", "ملف الصورة :")
        '
        'SignatureFileCell
        '
        ConfigureCell(Me.SignatureFileCell, "SignatureFileCell")
        '
        'UserSingPath
        '
        ConfigureEditor(Me.UserSingPath, "UserSingPath")
        Me.UserSingPath.Tag = "CLEAR"
        Me.UserSingPath.Margin = New System.Windows.Forms.Padding(0)
        Me.UserSingPath.EnterMoveNextControl = True
        Me.UserSingPath.Properties.ReadOnly = True
        Me.UserSingPath.ToolTip = "ملف صورة التوقيع أو الختم؛ زر الاختيار يختار صورة جديدة، وDelete يمسح الاختيار"
        '
        'BtnSelectImage
        '
        ConfigureCellButton(Me.BtnSelectImage, "BtnSelectImage", "اختيار صورة التوقيع أو الختم", resources, "BtnSelectImage.ImageOptions.SvgImage")
        Me.BtnSelectImage.TabStop = True
        Me.SignatureFileCell.Controls.Add(Me.UserSingPath, 0, 0)
        Me.SignatureFileCell.Controls.Add(Me.BtnSelectImage, 1, 0)
        Me.SignatureEditors.Controls.Add(Me.UserSingPathLabel, 0, 0)
        Me.SignatureEditors.Controls.Add(Me.SignatureFileCell, 1, 0)
        Me.SignatureEditors.SetColumnSpan(Me.SignatureFileCell, 3)
        Me.SignatureGroup.Controls.Add(Me.SignatureEditors)
        '
        'PreviewGroup
        '
        ConfigureGroup(Me.PreviewGroup, "PreviewGroup", "معاينة التوقيع والختم")
        Me.PreviewGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'PictureEditUser
        '
        Me.PictureEditUser.Name = "PictureEditUser"
        Me.PictureEditUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureEditUser.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureEditUser.EditValue = CType(resources.GetObject("PictureEditUser.EditValue"), Object)
        Me.PictureEditUser.Properties.AllowFocused = False
        Me.PictureEditUser.Properties.InitialImageOptions.Image = CType(resources.GetObject("PictureEditUser.Properties.InitialImageOptions.Image"), System.Drawing.Image)
        Me.PictureEditUser.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEditUser.Properties.ShowMenu = False
        Me.PictureEditUser.Properties.ShowZoomSubMenu = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEditUser.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.PictureEditUser.Tag = "CLEAR"
        Me.PreviewGroup.Controls.Add(Me.PictureEditUser)
        '
        'User signature page
        '
        ConfigurePage(Me.UserSignaturePage, "UserSignaturePage", "التوقيع والختم", "TabSignatureSvg", resources)
        Me.UserSignaturePage.Controls.Add(Me.PreviewGroup)
        Me.UserSignaturePage.Controls.Add(Me.SignatureGroup)
        '
        'ServicesGroup
        '
        ConfigureGroup(Me.ServicesGroup, "ServicesGroup", "حالة الخدمات")
        Me.ServicesGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ServicesGroup.Height = GroupHeight(124)
        NewMasterGrid(Me.ServicesEditors, "ServicesEditors", {56, 34, 34})
        '
        'UserServicesStatus
        '
        ConfigureValueLabel(Me.UserServicesStatus, "UserServicesStatus", "اختر مستخدمًا محفوظًا ثم أعد قراءة آخر حالة محفوظة لخدماته.")
        '
        'UserWebSeatStatus
        '
        ConfigureValueLabel(Me.UserWebSeatStatus, "UserWebSeatStatus", "سيلا ويب: لم تُقرأ الحالة")
        '
        'UserAiSeatStatus
        '
        ConfigureValueLabel(Me.UserAiSeatStatus, "UserAiSeatStatus", "سيلا AI: لم تُقرأ الحالة")
        '
        'Services rows and group
        '
        Me.ServicesEditors.Controls.Add(Me.UserServicesStatus, 0, 0)
        Me.ServicesEditors.SetColumnSpan(Me.UserServicesStatus, 4)
        Me.ServicesEditors.Controls.Add(Me.UserWebSeatStatus, 0, 1)
        Me.ServicesEditors.SetColumnSpan(Me.UserWebSeatStatus, 4)
        Me.ServicesEditors.Controls.Add(Me.UserAiSeatStatus, 0, 2)
        Me.ServicesEditors.SetColumnSpan(Me.UserAiSeatStatus, 4)
        Me.ServicesGroup.Controls.Add(Me.ServicesEditors)
        '
        'User services page
        '
        ConfigurePage(Me.UserServicesPage, "UserServicesPage", "مقاعد الخدمات", "TabServicesSvg", resources)
        Me.UserServicesPage.Controls.Add(Me.ServicesGroup)
        '
        'UserCardTabs
        '
        Me.UserCardTabs.Name = "UserCardTabs"
        Me.UserCardTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserCardTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.UserLoginPage, Me.UserDefaultsPage, Me.UserSignaturePage, Me.UserServicesPage})
        Me.UserCardTabs.SelectedTabPage = Me.UserLoginPage
        Me.UserCardTabs.TabIndex = 0
        '
        'HiddenFields
        '
        ConfigureGroup(Me.HiddenFields, "HiddenFields", "")
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 24
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Controls.Add(Me.UserNo)
        Me.HiddenFields.Controls.Add(Me.GroupNo)
        Me.HiddenFields.Controls.Add(Me.StoreID)
        Me.HiddenFields.Controls.Add(Me.KhazenaID)
        Me.HiddenFields.Controls.Add(Me.CardKhazenaID)
        Me.HiddenFields.Controls.Add(Me.TreeCostID)
        Me.HiddenFields.Controls.Add(Me.BranchID)
        Me.HiddenFields.Controls.Add(Me.DocNo)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.UserCardTabs)
        Me.Body.Controls.Add(Me.HiddenFields)
        '
        'PanelControl1
        '
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Size = New System.Drawing.Size(800, 45)
        '
        'BtnRefreshUserServices
        '
        ConfigureIconCommand(Me.BtnRefreshUserServices, "BtnRefreshUserServices", "إعادة قراءة حالة الخدمات", "RefreshSvg", resources)
        Me.BtnRefreshUserServices.Visible = False
        '
        'BtnPermissionV2Roles
        '
        ConfigureIconCommand(Me.BtnPermissionV2Roles, "BtnPermissionV2Roles", "الأدوار والاستثناءات: الأدوار المسندة والسماح أو المنع الخاص للمستخدم المحفوظ", "RolesSvg", resources)
        '
        'BtnNew
        '
        ConfigureIconCommand(Me.BtnNew, "BtnNew", "جديد (F1)", "NewSvg", resources)
        '
        'BtnDelete
        '
        ConfigureIconCommand(Me.BtnDelete, "BtnDelete", "حذف (F12)", "DeleteSvg", resources)
        '
        'BtnSave
        '
        ConfigureIconCommand(Me.BtnSave, "BtnSave", "تخزين (F10)", "SaveSvg", resources)
        Me.BtnSave.TabStop = True
        '
        'Panel
        '
        Me.PanelControl1.Controls.Add(Me.BtnRefreshUserServices)
        Me.PanelControl1.Controls.Add(Me.BtnPermissionV2Roles)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر المستخدم بالاسم لقراءة بطاقته، أو أدخل بيانات مستخدم جديد ثم التخزين (F10)."
        '
        'SaveStatusBar
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "UserNo"
        Me.SaveStatus.RecordTitleControlName = "UserName"
        Me.SaveStatus.TrackedInputControlNames = "UserName;UserPassword;GroupName;KhazenaName;CardKhazenaName;StoreName;TreeCost" &
    "Name;BranchName;IsDoctor;DocName"
        '
        'Form
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.MinimumSize = New System.Drawing.Size(760, 470)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmUser"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الصلاحيات | بطاقة المستخدم"
        CType(Me.UserCardTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UserCardTabs.ResumeLayout(False)
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LoginGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefaultsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupHospital, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignatureGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServicesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LoginEditors.ResumeLayout(False)
        Me.PasswordCell.ResumeLayout(False)
        Me.DefaultsEditors.ResumeLayout(False)
        Me.BranchCell.ResumeLayout(False)
        Me.HospitalEditors.ResumeLayout(False)
        Me.SignatureEditors.ResumeLayout(False)
        Me.SignatureFileCell.ResumeLayout(False)
        Me.ServicesEditors.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents UserCardTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents UserLoginPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UserDefaultsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UserSignaturePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UserServicesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LoginGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LoginEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UserNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents UserPasswordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UserPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btn_show_pass As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents UserRolesLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserRolesSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelIdleLogout As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IdleLogoutMinutes As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents IdleLogoutHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DefaultsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DefaultsEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StoreNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents KhazenaNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents KhazenaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CardKhazenaNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CardKhazenaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeCostNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnUserBranches As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents IsShiftEmployee As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents GroupHospital As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HospitalEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents IsDoctor As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents DocNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KhazenaID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CardKhazenaID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SignatureGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SignatureEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UserSingPathLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SignatureFileCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UserSingPath As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSelectImage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PreviewGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PictureEditUser As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents ServicesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ServicesEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UserServicesStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserWebSeatStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserAiSeatStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPermissionV2Roles As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefreshUserServices As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
