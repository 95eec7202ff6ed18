Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCloudTrial
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmCloudTrial))
        SuspendLayout()
        rootLayout = New TableLayoutPanel()
        rootLayout.Name = "rootLayout"
        rootLayout.Dock = DockStyle.Fill
        rootLayout.Padding = New Padding(12)
        rootLayout.RightToLeft = RightToLeft.No
        rootLayout.ColumnCount = 2
        rootLayout.RowCount = 2
        rootLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 200F))
        rootLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        rootLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        rootLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        ' 
        ' brand
        ' 
        brand = New PictureBox()
        brand.Name = "brand"
        brand.Dock = DockStyle.Fill
        brand.Margin = New Padding(0, 0, 12, 6)
        brand.Image = My.Resources.VelratoSideLogo
        brand.SizeMode = PictureBoxSizeMode.Zoom
        Dim sideLayout As TableLayoutPanel = New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .Margin = New Padding(0)}
        sideLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        sideLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        sideLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44F))
        sideLayout.Controls.Add(brand, 0, 0)
        ' 
        ' activateSubscription
        ' 
        activateSubscription = New DevExpress.XtraEditors.SimpleButton()
        activateSubscription.Name = "activateSubscription"
        activateSubscription.Text = "تفعيل النسخة"
        activateSubscription.Dock = DockStyle.Fill
        activateSubscription.Margin = New Padding(0, 3, 12, 3)
        activateSubscription.ImageOptions.SvgImage = CType(resources.GetObject("accountsIcon"), DevExpress.Utils.Svg.SvgImage)
        activateSubscription.ImageOptions.SvgImageSize = New Size(20, 20)
        activateSubscription.ToolTip = "ربط الشركة التي جهزها الدعم ثم تفعيلها بكود الترخيص"
        sideLayout.Controls.Add(activateSubscription, 0, 1)
        rootLayout.Controls.Add(sideLayout, 0, 0)
        ' 
        ' wizard
        ' 
        wizard = New DevExpress.XtraWizard.WizardControl()
        wizard.Name = "wizard"
        wizard.Dock = DockStyle.Fill
        wizard.Margin = New Padding(0)
        wizard.RightToLeft = RightToLeft.Yes
        wizard.WizardStyle = DevExpress.XtraWizard.WizardStyle.WizardAero
        wizard.AllowPagePadding = False
        wizard.NextText = "التالي"
        wizard.PreviousText = "السابق"
        wizard.FinishText = "متابعة التجهيز"
        wizard.CancelText = "إلغاء"
        wizard.Text = "جرّب سيلا ERP مجانًا لمدة 15 يومًا"
        wizard.TitleImageOptions.Image = My.Resources.OS_png
        rootLayout.Controls.Add(wizard, 1, 0)
        ' 
        ' LoginPage
        ' 
        LoginPage = New DevExpress.XtraWizard.WizardPage()
        LoginPage.Name = "LoginPage"
        LoginPage.Text = "٢ · بيانات الدخول"
        LoginPage.Size = New Size(570, 240)
        wizard.Controls.Add(LoginPage)
        ' 
        ' CompanyPage
        ' 
        CompanyPage = New DevExpress.XtraWizard.WizardPage()
        CompanyPage.Name = "CompanyPage"
        CompanyPage.Text = "١ · بيانات الشركة"
        CompanyPage.Size = New Size(570, 240)
        wizard.Controls.Add(CompanyPage)
        ' 
        ' PhonePage
        ' 
        PhonePage = New DevExpress.XtraWizard.WizardPage()
        PhonePage.Name = "PhonePage"
        PhonePage.Text = "٣ · التحقق بالواتساب"
        PhonePage.Size = New Size(570, 240)
        wizard.Controls.Add(PhonePage)
        ' 
        ' ProvisionPage
        ' 
        ProvisionPage = New DevExpress.XtraWizard.WizardPage()
        ProvisionPage.Name = "ProvisionPage"
        ProvisionPage.Text = "٤ · تجهيز شركتك"
        ProvisionPage.Size = New Size(570, 240)
        wizard.Controls.Add(ProvisionPage)
        wizard.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {CompanyPage, LoginPage, PhonePage, ProvisionPage})
        ' 
        ' icons
        ' 
        icons = New DevExpress.Utils.SvgImageCollection(components)
        icons.ImageSize = New Size(16, 16)
        icons.Add("trade", CType(resources.GetObject("tradeIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("service", CType(resources.GetObject("serviceIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("industry", CType(resources.GetObject("industryIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("mixed", CType(resources.GetObject("mixedIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("accounts", CType(resources.GetObject("accountsIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("warehouse", CType(resources.GetObject("warehouseIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("medical", CType(resources.GetObject("medicalIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("hotel", CType(resources.GetObject("hotelIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("none", CType(resources.GetObject("noneIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("small", CType(resources.GetObject("smallIcon"), DevExpress.Utils.Svg.SvgImage))
        icons.Add("country", CType(resources.GetObject("countryIcon"), DevExpress.Utils.Svg.SvgImage))
        ' 
        ' loginLayout
        ' 
        loginLayout = New TableLayoutPanel()
        loginLayout.Name = "loginLayout"
        loginLayout.Dock = DockStyle.Fill
        loginLayout.Margin = New Padding(0)
        loginLayout.Padding = New Padding(4)
        loginLayout.ColumnCount = 2
        loginLayout.RightToLeft = RightToLeft.Yes
        loginLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 142F))
        loginLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        loginLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        loginLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        loginLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        loginLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        loginLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        loginLayout.RowCount = 5
        LoginPage.Controls.Add(loginLayout)
        ' 
        ' personLabel
        ' 
        personLabel = New LabelControl()
        personLabel.Name = "personLabel"
        personLabel.Text = "اسم المستخدم"
        personLabel.Dock = DockStyle.Fill
        personLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        personLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        personLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        personLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' person
        ' 
        person = New TextEdit()
        person.Name = "person"
        person.Dock = DockStyle.Fill
        person.Margin = New Padding(4, 5, 4, 5)
        person.Properties.AutoHeight = False
        person.TabIndex = 0
        person.RightToLeft = RightToLeft.Yes
        loginLayout.Controls.Add(personLabel, 0, 0)
        loginLayout.Controls.Add(person, 1, 0)
        ' 
        ' companyPasswordLabel
        ' 
        companyPasswordLabel = New LabelControl()
        companyPasswordLabel.Name = "companyPasswordLabel"
        companyPasswordLabel.Text = "كلمة المرور"
        companyPasswordLabel.Dock = DockStyle.Fill
        companyPasswordLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        companyPasswordLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        companyPasswordLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        companyPasswordLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' companyPassword
        ' 
        companyPassword = New TextEdit()
        companyPassword.Name = "companyPassword"
        companyPassword.Dock = DockStyle.Fill
        companyPassword.Margin = New Padding(4, 5, 4, 5)
        companyPassword.Properties.AutoHeight = False
        companyPassword.TabIndex = 1
        companyPassword.RightToLeft = RightToLeft.No
        loginLayout.Controls.Add(companyPasswordLabel, 0, 1)
        loginLayout.Controls.Add(companyPassword, 1, 1)
        companyPassword.Properties.UseSystemPasswordChar = True
        companyPassword.Properties.MaxLength = 128
        ' 
        ' countryLabel
        ' 
        countryLabel = New LabelControl()
        countryLabel.Name = "countryLabel"
        countryLabel.Text = "الدولة"
        countryLabel.Dock = DockStyle.Fill
        countryLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        countryLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        countryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        countryLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' country
        ' 
        country = New DevExpress.XtraEditors.ImageComboBoxEdit()
        country.Name = "country"
        country.Dock = DockStyle.Fill
        country.Margin = New Padding(4, 5, 4, 5)
        country.Properties.AutoHeight = False
        country.TabIndex = 2
        country.RightToLeft = RightToLeft.Yes
        loginLayout.Controls.Add(countryLabel, 0, 2)
        loginLayout.Controls.Add(country, 1, 2)
        ' 
        ' contactLabel
        ' 
        contactLabel = New LabelControl()
        contactLabel.Name = "contactLabel"
        contactLabel.Text = "رقم الواتساب"
        contactLabel.Dock = DockStyle.Fill
        contactLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        contactLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        contactLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        contactLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' contact
        ' 
        contact = New TextEdit()
        contact.Name = "contact"
        contact.Dock = DockStyle.Fill
        contact.Margin = New Padding(4, 5, 4, 5)
        contact.Properties.AutoHeight = False
        contact.TabIndex = 3
        contact.RightToLeft = RightToLeft.No
        loginLayout.Controls.Add(contactLabel, 0, 3)
        loginLayout.Controls.Add(contact, 1, 3)
        ' 
        ' companyLayout
        ' 
        companyLayout = New TableLayoutPanel()
        companyLayout.Name = "companyLayout"
        companyLayout.Dock = DockStyle.Fill
        companyLayout.Margin = New Padding(0)
        companyLayout.Padding = New Padding(4)
        companyLayout.ColumnCount = 2
        companyLayout.RightToLeft = RightToLeft.Yes
        companyLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 142F))
        companyLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        companyLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        companyLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        companyLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        companyLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        companyLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        companyLayout.RowCount = 5
        CompanyPage.Controls.Add(companyLayout)
        ' 
        ' activityLabel
        ' 
        activityLabel = New LabelControl()
        activityLabel.Name = "activityLabel"
        activityLabel.Text = "اسم الشركة / النشاط"
        activityLabel.Dock = DockStyle.Fill
        activityLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        activityLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        activityLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        activityLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' activity
        ' 
        activity = New TextEdit()
        activity.Name = "activity"
        activity.Dock = DockStyle.Fill
        activity.Margin = New Padding(4, 5, 4, 5)
        activity.Properties.AutoHeight = False
        activity.TabIndex = 0
        activity.RightToLeft = RightToLeft.Yes
        companyLayout.Controls.Add(activityLabel, 0, 0)
        companyLayout.Controls.Add(activity, 1, 0)
        ' 
        ' activityTypeLabel
        ' 
        activityTypeLabel = New LabelControl()
        activityTypeLabel.Name = "activityTypeLabel"
        activityTypeLabel.Text = "نوع النشاط"
        activityTypeLabel.Dock = DockStyle.Fill
        activityTypeLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        activityTypeLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        activityTypeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        activityTypeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' activityType
        ' 
        activityType = New DevExpress.XtraEditors.ImageComboBoxEdit()
        activityType.Name = "activityType"
        activityType.Dock = DockStyle.Fill
        activityType.Margin = New Padding(4, 5, 4, 5)
        activityType.Properties.AutoHeight = False
        activityType.TabIndex = 1
        activityType.RightToLeft = RightToLeft.Yes
        companyLayout.Controls.Add(activityTypeLabel, 0, 1)
        companyLayout.Controls.Add(activityType, 1, 1)
        ' 
        ' yearStartLabel
        ' 
        yearStartLabel = New LabelControl()
        yearStartLabel.Name = "yearStartLabel"
        yearStartLabel.Text = "بداية السنة المالية"
        yearStartLabel.Dock = DockStyle.Fill
        yearStartLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        yearStartLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        yearStartLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        yearStartLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' yearStart
        ' 
        yearStart = New DevExpress.XtraEditors.DateEdit()
        yearStart.Name = "yearStart"
        yearStart.Dock = DockStyle.Fill
        yearStart.Margin = New Padding(4, 5, 4, 5)
        yearStart.Properties.AutoHeight = False
        yearStart.TabIndex = 2
        yearStart.RightToLeft = RightToLeft.No
        companyLayout.Controls.Add(yearStartLabel, 0, 2)
        companyLayout.Controls.Add(yearStart, 1, 2)
        ' 
        ' chartTypeLabel
        ' 
        chartTypeLabel = New LabelControl()
        chartTypeLabel.Name = "chartTypeLabel"
        chartTypeLabel.Text = "دليل الحسابات"
        chartTypeLabel.Dock = DockStyle.Fill
        chartTypeLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        chartTypeLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        chartTypeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        chartTypeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' chartType
        ' 
        chartType = New DevExpress.XtraEditors.ImageComboBoxEdit()
        chartType.Name = "chartType"
        chartType.Enabled = False
        chartType.Dock = DockStyle.Fill
        chartType.Margin = New Padding(4, 5, 4, 5)
        chartType.Properties.AutoHeight = False
        chartType.TabIndex = 3
        chartType.RightToLeft = RightToLeft.Yes
        companyLayout.Controls.Add(chartTypeLabel, 0, 3)
        companyLayout.Controls.Add(chartType, 1, 3)
        ' 
        ' country.Properties
        ' 
        country.Properties.SmallImages = icons
        country.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        country.Properties.Buttons.Clear()
        country.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        ' 
        ' activityType.Properties
        ' 
        activityType.Properties.SmallImages = icons
        activityType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        activityType.Properties.Buttons.Clear()
        activityType.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        ' 
        ' chartType.Properties
        ' 
        chartType.Properties.SmallImages = icons
        chartType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        chartType.Properties.Buttons.Clear()
        chartType.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        country.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("ليبيا (+218)", "218", 10))
        country.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تونس (+216)", "216", 10))
        country.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مصر (+20)", "20", 10))
        country.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("الجزائر (+213)", "213", 10))
        country.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("دولي — أدخل +", "", 10))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تجاري", 0, 0))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("خدمي", 1, 1))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("صناعي", 2, 2))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تجاري صناعي", 3, 3))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("محاسبي", 4, 4))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مخازن ومستودعات", 5, 5))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("طبي", 6, 6))
        activityType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("فندقي", 7, 7))
        chartType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("بدون دليل حسابات", 0, 8))
        chartType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("دليل تجاري مصغر", 1, 9))
        chartType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem("دليل محاسبي", 2, 4))
        country.EditValue = "218"
        activityType.EditValue = Nothing
        activityType.Properties.NullText = "اختر نوع النشاط"
        chartType.EditValue = 2
        yearStart.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        yearStart.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        yearStart.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        ' 
        ' phoneLayout
        ' 
        phoneLayout = New TableLayoutPanel()
        phoneLayout.Name = "phoneLayout"
        phoneLayout.Dock = DockStyle.Fill
        phoneLayout.Margin = New Padding(0)
        phoneLayout.Padding = New Padding(4)
        phoneLayout.ColumnCount = 2
        phoneLayout.RightToLeft = RightToLeft.Yes
        phoneLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 142F))
        phoneLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        phoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        phoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        phoneLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        phoneLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        phoneLayout.RowCount = 4
        PhonePage.Controls.Add(phoneLayout)
        ' 
        ' destination
        ' 
        destination = New LabelControl()
        destination.Name = "destination"
        destination.Text = ""
        destination.Dock = DockStyle.Fill
        destination.AutoSizeMode = LabelAutoSizeMode.Vertical
        destination.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        destination.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        destination.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        phoneLayout.Controls.Add(destination, 0, 0)
        phoneLayout.SetColumnSpan(destination, 2)
        ' 
        ' codeLabel
        ' 
        codeLabel = New LabelControl()
        codeLabel.Name = "codeLabel"
        codeLabel.Text = "رمز التحقق"
        codeLabel.Dock = DockStyle.Fill
        codeLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        codeLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        codeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        codeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' 
        ' code
        ' 
        code = New TextEdit()
        code.Name = "code"
        code.Dock = DockStyle.Fill
        code.Margin = New Padding(4, 5, 4, 5)
        code.Properties.AutoHeight = False
        code.TabIndex = 1
        code.RightToLeft = RightToLeft.No
        phoneLayout.Controls.Add(codeLabel, 0, 1)
        phoneLayout.Controls.Add(code, 1, 1)
        code.Properties.MaxLength = 6
        code.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ' 
        ' resend
        ' 
        resend = New DevExpress.XtraEditors.SimpleButton()
        resend.Name = "resend"
        resend.Dock = DockStyle.Fill
        resend.Text = "إعادة إرسال الرمز"
        resend.ImageOptions.SvgImage = CType(resources.GetObject("sendIcon"), DevExpress.Utils.Svg.SvgImage)
        resend.ImageOptions.SvgImageSize = New Size(20, 20)
        ' 
        ' editPhone
        ' 
        editPhone = New DevExpress.XtraEditors.SimpleButton()
        editPhone.Name = "editPhone"
        editPhone.Dock = DockStyle.Fill
        editPhone.Text = "تعديل الرقم"
        editPhone.ImageOptions.SvgImage = CType(resources.GetObject("editIcon"), DevExpress.Utils.Svg.SvgImage)
        editPhone.ImageOptions.SvgImageSize = New Size(20, 20)
        phoneLayout.Controls.Add(editPhone, 0, 2)
        phoneLayout.Controls.Add(resend, 1, 2)
        ' 
        ' status
        ' 
        status = New LabelControl()
        status.Name = "status"
        status.Text = ""
        status.Dock = DockStyle.Fill
        status.AutoSizeMode = LabelAutoSizeMode.Vertical
        status.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        status.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        status.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        phoneLayout.Controls.Add(status, 0, 3)
        phoneLayout.SetColumnSpan(status, 2)
        ' 
        ' loginStatus
        ' 
        loginStatus = New LabelControl()
        loginStatus.Name = "loginStatus"
        loginStatus.Text = ""
        loginStatus.Dock = DockStyle.Fill
        loginStatus.AutoSizeMode = LabelAutoSizeMode.Vertical
        loginStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        loginStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        loginStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        loginLayout.Controls.Add(loginStatus, 0, 4)
        loginLayout.SetColumnSpan(loginStatus, 2)
        ' 
        ' companyStatus
        ' 
        companyStatus = New LabelControl()
        companyStatus.Name = "companyStatus"
        companyStatus.Text = ""
        companyStatus.Dock = DockStyle.Fill
        companyStatus.AutoSizeMode = LabelAutoSizeMode.Vertical
        companyStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        companyStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        companyStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        companyLayout.Controls.Add(companyStatus, 0, 4)
        companyLayout.SetColumnSpan(companyStatus, 2)
        ' 
        ' progressLayout
        ' 
        progressLayout = New TableLayoutPanel()
        progressLayout.Name = "progressLayout"
        progressLayout.Dock = DockStyle.Fill
        progressLayout.Margin = New Padding(0)
        progressLayout.Padding = New Padding(4)
        progressLayout.ColumnCount = 2
        progressLayout.RightToLeft = RightToLeft.Yes
        progressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 142F))
        progressLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        progressLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 55F))
        progressLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 35F))
        progressLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        progressLayout.RowCount = 3
        ProvisionPage.Controls.Add(progressLayout)
        ' 
        ' progressTitle
        ' 
        progressTitle = New LabelControl()
        progressTitle.Name = "progressTitle"
        progressTitle.Text = "جارٍ تجهيز شركتك…"
        progressTitle.Dock = DockStyle.Fill
        progressTitle.AutoSizeMode = LabelAutoSizeMode.Vertical
        progressTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        progressTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        progressTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        progressLayout.Controls.Add(progressTitle, 0, 0)
        progressLayout.SetColumnSpan(progressTitle, 2)
        ' 
        ' progress
        ' 
        progress = New DevExpress.XtraEditors.MarqueeProgressBarControl()
        progress.Name = "progress"
        progress.Dock = DockStyle.Fill
        progressLayout.Controls.Add(progress, 0, 1)
        progressLayout.SetColumnSpan(progress, 2)
        ' 
        ' progressStatus
        ' 
        progressStatus = New LabelControl()
        progressStatus.Name = "progressStatus"
        progressStatus.Text = "يمكنك متابعة الطلب نفسه إذا انقطع الاتصال."
        progressStatus.Dock = DockStyle.Fill
        progressStatus.AutoSizeMode = LabelAutoSizeMode.Vertical
        progressStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        progressStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        progressStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        progressLayout.Controls.Add(progressStatus, 0, 2)
        progressLayout.SetColumnSpan(progressStatus, 2)
        ' 
        ' footer
        ' 
        footer = New DevExpress.XtraEditors.HyperlinkLabelControl()
        footer.Name = "footer"
        footer.Dock = DockStyle.Fill
        footer.AutoSizeMode = LabelAutoSizeMode.Vertical
        footer.Text = "شركة سيلا للتكنولوجيا — المدينة، الشارع الرئيسي — <href=""https://wa.me/218915550100"">واتساب 0915550100</href>"
        footer.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        footer.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        footer.Appearance.Font = New Font("Segoe UI", 9F)
        rootLayout.Controls.Add(footer, 0, 1)
        rootLayout.SetColumnSpan(footer, 2)
        ' 
        ' countdown
        ' 
        countdown = New System.Windows.Forms.Timer(components)
        countdown.Interval = 500
        ' 
        ' FrmCloudTrial
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(820, 420)
        Text = "مرحبًا بك في سيلا ERP"
        Controls.Add(rootLayout)
        SilaEntryDialogLayout.Configure(Me)
        IconOptions.Image = My.Resources.OS_png
        ResumeLayout(False)
    End Sub

    Friend WithEvents rootLayout As TableLayoutPanel
    Friend WithEvents brand As PictureBox
    Friend WithEvents activateSubscription As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents wizard As DevExpress.XtraWizard.WizardControl
    Friend WithEvents LoginPage As DevExpress.XtraWizard.WizardPage
    Friend WithEvents CompanyPage As DevExpress.XtraWizard.WizardPage
    Friend WithEvents PhonePage As DevExpress.XtraWizard.WizardPage
    Friend WithEvents ProvisionPage As DevExpress.XtraWizard.WizardPage
    Friend WithEvents icons As DevExpress.Utils.SvgImageCollection
    Friend WithEvents loginLayout As TableLayoutPanel
    Friend WithEvents personLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents person As DevExpress.XtraEditors.TextEdit
    Friend WithEvents companyPasswordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents companyPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents countryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents country As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents contactLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents contact As DevExpress.XtraEditors.TextEdit
    Friend WithEvents companyLayout As TableLayoutPanel
    Friend WithEvents activityLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents activity As DevExpress.XtraEditors.TextEdit
    Friend WithEvents activityTypeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents activityType As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents yearStartLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents yearStart As DevExpress.XtraEditors.DateEdit
    Friend WithEvents chartTypeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chartType As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents phoneLayout As TableLayoutPanel
    Friend WithEvents destination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents codeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents code As DevExpress.XtraEditors.TextEdit
    Friend WithEvents resend As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents editPhone As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents status As DevExpress.XtraEditors.LabelControl
    Friend WithEvents loginStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents companyStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents progressLayout As TableLayoutPanel
    Friend WithEvents progressTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents progress As DevExpress.XtraEditors.MarqueeProgressBarControl
    Friend WithEvents progressStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents footer As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents countdown As System.Windows.Forms.Timer
End Class
