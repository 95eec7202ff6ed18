<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmParty
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PartyNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PartyName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TaxNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TaxNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CustomerNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CustomerTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CustomerBalanceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerBalance As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SupplierNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SupplierName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SupplierTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SupplierBalanceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SupplierBalance As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EmailLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Email As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Phone2Label As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Phone2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Note As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CreditLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CreditInfo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents RegisterPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents AccountsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AccountsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AccountsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BtnAddAccount As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFullAccount As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ContactsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ContactsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ContactsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents StatementPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AttachmentsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Attachments As UcVelratoAttachments
    Friend WithEvents StatementOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FromDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents StatementSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatementGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents StatementView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnStatement As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOffset As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArchive As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCustomerFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmParty))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.PartyNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PartyName = New DevExpress.XtraEditors.TextEdit()
        Me.TaxNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TaxNo = New DevExpress.XtraEditors.TextEdit()
        Me.CustomerNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CustomerTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.CustomerBalanceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerBalance = New DevExpress.XtraEditors.TextEdit()
        Me.SupplierNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SupplierName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SupplierTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.SupplierBalanceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SupplierBalance = New DevExpress.XtraEditors.TextEdit()
        Me.EmailLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Email = New DevExpress.XtraEditors.TextEdit()
        Me.Phone2Label = New DevExpress.XtraEditors.LabelControl()
        Me.Phone2 = New DevExpress.XtraEditors.TextEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Note = New DevExpress.XtraEditors.TextEdit()
        Me.CreditLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CreditInfo = New DevExpress.XtraEditors.TextEdit()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.RegisterPage = New DevExpress.XtraTab.XtraTabPage()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.AccountsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.AccountsGrid = New DevExpress.XtraGrid.GridControl()
        Me.AccountsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.BtnAddAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFullAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.ContactsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ContactsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ContactsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.StatementPage = New DevExpress.XtraTab.XtraTabPage()
        Me.AttachmentsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.Attachments = New UcVelratoAttachments()
        Me.StatementOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.FromDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.StatementSummary = New DevExpress.XtraEditors.LabelControl()
        Me.StatementGrid = New DevExpress.XtraGrid.GridControl()
        Me.StatementView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnArchive = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCustomerFile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOffset = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStatement = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.RegisterPage.SuspendLayout()
        Me.AttachmentsPage.SuspendLayout()
        Me.AccountsPage.SuspendLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContactsPage.SuspendLayout()
        Me.StatementPage.SuspendLayout()
        Me.StatementOptions.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContactsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContactsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatementGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatementView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "بطاقة الأستاذ المساعد"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "بطاقة عامة للعميل أو المورد أو المصروف أو الخزينة أو المصرف. اختر الاستخدام من «حسابات البطاقة» وافتح «بيانات الحساب» لتفاصيله."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات البطاقة")
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 214
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 5
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        For i = 0 To 4
            Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        ConfigureLabel(Me.PartyNameLabel, "PartyNameLabel", "اسم البطاقة :")
        ConfigureEditor(Me.PartyName, "PartyName")
        Me.PartyName.Properties.MaxLength = 200 : Me.PartyName.Properties.NullValuePrompt = "اسم شخص أو منشأة أو مصروف أو خزينة أو مصرف"
        ConfigureLabel(Me.TaxNoLabel, "TaxNoLabel", "الرقم الضريبي :")
        ConfigureEditor(Me.TaxNo, "TaxNo")
        Me.TaxNo.Properties.MaxLength = 50 : Me.TaxNo.Properties.NullValuePrompt = "اختياري"
        ConfigureLabel(Me.CustomerNameLabel, "CustomerNameLabel", "حساب العميل :")
        ConfigureAccountPicker(Me.CustomerName, "CustomerName", "اختر الحساب التحليلي للعميل، أو + لإنشاء حساب جديد تحت حسابات العملاء")
        ConfigureHiddenId(Me.CustomerTreeID, "CustomerTreeID")
        ConfigureLabel(Me.CustomerBalanceLabel, "CustomerBalanceLabel", "رصيده المدين :")
        ConfigureReadOnly(Me.CustomerBalance, "CustomerBalance", "ما على الجهة بصفتها عميلًا، من القيود المرحّلة")
        ConfigureLabel(Me.SupplierNameLabel, "SupplierNameLabel", "حساب المورد :")
        ConfigureAccountPicker(Me.SupplierName, "SupplierName", "اختر الحساب التحليلي للمورد، أو + لإنشاء حساب جديد تحت حسابات الموردين")
        ConfigureHiddenId(Me.SupplierTreeID, "SupplierTreeID")
        ConfigureLabel(Me.SupplierBalanceLabel, "SupplierBalanceLabel", "رصيده الدائن :")
        ConfigureReadOnly(Me.SupplierBalance, "SupplierBalance", "ما للجهة بصفتها موردًا، من القيود المرحّلة")
        ConfigureLabel(Me.EmailLabel, "EmailLabel", "البريد الإلكتروني :")
        ConfigureEditor(Me.Email, "Email")
        Me.Email.Properties.MaxLength = 200 : Me.Email.Properties.NullValuePrompt = "اختياري"
        ConfigureLabel(Me.Phone2Label, "Phone2Label", "هاتف إضافي :")
        ConfigureEditor(Me.Phone2, "Phone2")
        Me.Phone2.Properties.MaxLength = 40 : Me.Phone2.Properties.NullValuePrompt = "الهاتف الأساسي في بطاقة الحساب"
        ConfigureLabel(Me.NoteLabel, "NoteLabel", "ملاحظات :")
        ConfigureEditor(Me.Note, "Note")
        Me.Note.Properties.MaxLength = 1000
        ConfigureLabel(Me.CreditLabel, "CreditLabel", "الحد الائتماني :")
        ConfigureReadOnly(Me.CreditInfo, "CreditInfo", "من مجموعة العميل في «مجموعات العملاء»؛ يُعدَّل هناك")
        Me.Editors.Controls.Add(Me.PartyNameLabel, 0, 0)
        Me.Editors.Controls.Add(Me.PartyName, 1, 0)
        Me.Editors.Controls.Add(Me.TaxNoLabel, 2, 0)
        Me.Editors.Controls.Add(Me.TaxNo, 3, 0)
        Me.Editors.Controls.Add(Me.CustomerNameLabel, 0, 1)
        Me.Editors.Controls.Add(Me.CustomerName, 1, 1)
        Me.Editors.Controls.Add(Me.CustomerBalanceLabel, 2, 1)
        Me.Editors.Controls.Add(Me.CustomerBalance, 3, 1)
        Me.Editors.Controls.Add(Me.SupplierNameLabel, 0, 2)
        Me.Editors.Controls.Add(Me.SupplierName, 1, 2)
        Me.Editors.Controls.Add(Me.SupplierBalanceLabel, 2, 2)
        Me.Editors.Controls.Add(Me.SupplierBalance, 3, 2)
        Me.Editors.Controls.Add(Me.EmailLabel, 0, 3)
        Me.Editors.Controls.Add(Me.Email, 1, 3)
        Me.Editors.Controls.Add(Me.Phone2Label, 2, 3)
        Me.Editors.Controls.Add(Me.Phone2, 3, 3)
        Me.Editors.Controls.Add(Me.NoteLabel, 0, 4)
        Me.Editors.Controls.Add(Me.Note, 1, 4)
        Me.Editors.Controls.Add(Me.CreditLabel, 2, 4)
        Me.Editors.Controls.Add(Me.CreditInfo, 3, 4)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        Me.EditorsGroup.Controls.Add(Me.CustomerTreeID)
        Me.EditorsGroup.Controls.Add(Me.SupplierTreeID)
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        '
        'View
        '
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        ConfigureView(Me.View, False)
        Me.View.OptionsFind.AlwaysVisible = True
        Me.View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.View.OptionsFind.FindNullPrompt = "ابحث بالاسم أو الحساب أو الهاتف..."
        Me.View.OptionsFind.ShowClearButton = True : Me.View.OptionsFind.ShowFindButton = False
        Me.View.OptionsFind.FindFilterColumns = "PartyName;CustomerName;SupplierName;MobileNo;TaxNo"
        AddColumn(Me.View, "colPartyID", "PartyID", "", 0, 0, False)
        AddColumn(Me.View, "colPartyName", "PartyName", "الجهة", 220, 160, True)
        AddColumn(Me.View, "colCustomerName", "CustomerName", "حساب العميل", 200, 140, True)
        AddColumn(Me.View, "colSupplierName", "SupplierName", "حساب المورد", 200, 140, True)
        AddColumn(Me.View, "colMobileNo", "MobileNo", "الهاتف", 110, 95, True)
        AddAmountColumn(Me.View, "colCustomerBalance", "CustomerBalance", "رصيد العميل")
        AddAmountColumn(Me.View, "colSupplierBalance", "SupplierBalance", "رصيد المورد")
        AddAmountColumn(Me.View, "colNetBalance", "NetBalance", "الصافي")
        Me.View.Columns.ColumnByFieldName("NetBalance").ToolTip = "موجب: الجهة مدينة للشركة بالصافي؛ سالب: الشركة مدينة للجهة"
        CenterGrid(Me.View)
        '
        'RegisterPage
        '
        Me.RegisterPage.Name = "RegisterPage"
        Me.RegisterPage.Text = "سجل البطاقات"
        Me.RegisterPage.ImageOptions.SvgImage = LoadSvg(resources, "RegisterSvg") : Me.RegisterPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.RegisterPage.Controls.Add(Me.Grid)
        '
        'ContactsGrid
        '
        Me.ContactsGrid.Name = "ContactsGrid"
        Me.ContactsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContactsGrid.MainView = Me.ContactsView
        Me.ContactsGrid.ViewCollection.Add(Me.ContactsView)
        '
        'ContactsView
        '
        Me.ContactsView.Name = "ContactsView"
        Me.ContactsView.GridControl = Me.ContactsGrid
        ConfigureView(Me.ContactsView, True) : Me.ContactsView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.ContactsView.NewItemRowText = "أضف جهة اتصال هنا..."
        AddColumn(Me.ContactsView, "colContactID", "IDNumber", "", 0, 0, False)
        AddColumn(Me.ContactsView, "colContactName", "ContactName", "الاسم", 200, 140, True)
        AddColumn(Me.ContactsView, "colContactRole", "ContactRole", "الصفة", 140, 100, True)
        AddColumn(Me.ContactsView, "colContactPhone", "Phone", "الهاتف", 120, 100, True)
        AddColumn(Me.ContactsView, "colContactWhatsApp", "WhatsApp", "واتساب", 120, 100, True)
        AddColumn(Me.ContactsView, "colContactPreferred", "Preferred", "مفضّل", 70, 60, True)
        AddColumn(Me.ContactsView, "colContactNote", "Note", "ملاحظة", 220, 140, True)
        CenterGrid(Me.ContactsView)
        '
        'ContactsPage
        '
        Me.ContactsPage.Name = "ContactsPage"
        Me.ContactsPage.Text = "جهات الاتصال"
        Me.ContactsPage.ImageOptions.SvgImage = LoadSvg(resources, "ContactsSvg") : Me.ContactsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ContactsPage.Controls.Add(Me.ContactsGrid)
        '
        'StatementOptions
        '
        Me.StatementOptions.Name = "StatementOptions"
        Me.StatementOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatementOptions.Height = 40
        Me.StatementOptions.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        Me.StatementOptions.ColumnCount = 5
        Me.StatementOptions.RowCount = 1
        Me.StatementOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.StatementOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.StatementOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.StatementOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.StatementOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.StatementOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureLabel(Me.FromDateLabel, "FromDateLabel", "من تاريخ :") : ConfigureDate(Me.FromDate, "FromDate")
        ConfigureLabel(Me.ToDateLabel, "ToDateLabel", "إلى تاريخ :") : ConfigureDate(Me.ToDate, "ToDate")
        Me.StatementSummary.Name = "StatementSummary" : Me.StatementSummary.Dock = System.Windows.Forms.DockStyle.Fill : Me.StatementSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None : Me.StatementSummary.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.StatementSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center : Me.StatementSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap : Me.StatementSummary.Appearance.Options.UseTextOptions = True
        Me.StatementSummary.Text = "الرصيد الجاري = المدين − الدائن للحسابين معًا؛ الموجب: الجهة مدينة للشركة بالصافي."
        Me.StatementOptions.Controls.Add(Me.FromDateLabel, 0, 0)
        Me.StatementOptions.Controls.Add(Me.FromDate, 1, 0)
        Me.StatementOptions.Controls.Add(Me.ToDateLabel, 2, 0)
        Me.StatementOptions.Controls.Add(Me.ToDate, 3, 0)
        Me.StatementOptions.Controls.Add(Me.StatementSummary, 4, 0)
        '
        'StatementGrid
        '
        Me.StatementGrid.Name = "StatementGrid"
        Me.StatementGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatementGrid.MainView = Me.StatementView
        Me.StatementGrid.ViewCollection.Add(Me.StatementView)
        '
        'StatementView
        '
        Me.StatementView.Name = "StatementView"
        Me.StatementView.GridControl = Me.StatementGrid
        ConfigureView(Me.StatementView, False)
        Me.StatementView.OptionsView.ShowFooter = True
        AddColumn(Me.StatementView, "colStatementDate", "DocumentDate", "التاريخ", 95, 90, True)
        AddColumn(Me.StatementView, "colStatementNo", "DocumentNo", "رقم المستند", 90, 80, True)
        AddColumn(Me.StatementView, "colStatementType", "DocumentTypeName", "نوع المستند", 150, 110, True)
        AddColumn(Me.StatementView, "colStatementAccount", "TreeName", "الحساب", 200, 140, True)
        AddAmountColumn(Me.StatementView, "colStatementMa", "ma", "مدين")
        AddAmountColumn(Me.StatementView, "colStatementDa", "da", "دائن")
        AddColumn(Me.StatementView, "colStatementMelsavel", "Melsavel", "الرصيد", 110, 100, True)
        AddColumn(Me.StatementView, "colStatementNote", "Note", "البيان", 220, 140, True)
        AddColumn(Me.StatementView, "colStatementQaid", "QaidID", "رقم القيد", 80, 70, True)
        Me.StatementView.Columns.ColumnByFieldName("DocumentDate").DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StatementView.Columns.ColumnByFieldName("DocumentDate").DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.StatementView.Columns.ColumnByFieldName("Melsavel").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.StatementView.Columns.ColumnByFieldName("Melsavel").DisplayFormat.FormatString = "n3"
        CenterGrid(Me.StatementView)
        '
        'StatementPage
        '
        Me.StatementPage.Name = "StatementPage"
        Me.StatementPage.Text = "الكشف الموحد"
        Me.StatementPage.ImageOptions.SvgImage = LoadSvg(resources, "StatementSvg") : Me.StatementPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.StatementPage.Controls.Add(Me.StatementGrid)
        Me.StatementPage.Controls.Add(Me.StatementOptions)
        '
        'AttachmentsPage
        '
        Me.AttachmentsPage.Name = "AttachmentsPage"
        Me.AttachmentsPage.Text = "المرفقات"
        Me.AttachmentsPage.ImageOptions.SvgImage = LoadSvg(resources, "AttachmentsSvg") : Me.AttachmentsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'Attachments
        '
        Me.Attachments.Name = "Attachments"
        Me.Attachments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttachmentsPage.Controls.Add(Me.Attachments)
        '
        'AccountsGrid
        '
        Me.AccountsGrid.Name = "AccountsGrid"
        Me.AccountsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountsGrid.MainView = Me.AccountsView
        Me.AccountsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.AccountsView})
        '
        'AccountsView
        '
        Me.AccountsView.Name = "AccountsView"
        Me.AccountsView.GridControl = Me.AccountsGrid
        ConfigureView(Me.AccountsView, False)
        AddColumn(Me.AccountsView, "colAccountType", "PartyTypeCaption", "النوع", 130, 100, True)
        AddColumn(Me.AccountsView, "colAccountControl", "ControlName", "الحساب الإجمالي", 230, 160, True)
        AddColumn(Me.AccountsView, "colAccountNum", "TreeNum", "رقم الحساب", 120, 90, True)
        AddColumn(Me.AccountsView, "colAccountName", "TreeName", "الحساب التحليلي", 250, 160, True)
        AddColumn(Me.AccountsView, "colAccountBalance", "Balance", "الرصيد", 120, 100, True)
        AddColumn(Me.AccountsView, "colAccountStatus", "LinkStatus", "الحالة", 100, 80, True)
        Me.AccountsView.Columns.ColumnByFieldName("Balance").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric : Me.AccountsView.Columns.ColumnByFieldName("Balance").DisplayFormat.FormatString = "n3"
        CenterGrid(Me.AccountsView)
        '
        'AccountsPage
        '
        Me.AccountsPage.Name = "AccountsPage"
        Me.AccountsPage.Text = "حسابات البطاقة"
        Me.AccountsPage.ImageOptions.SvgImage = LoadSvg(resources, "AccountsSvg") : Me.AccountsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.AccountsPage.Controls.Add(Me.AccountsGrid)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.RegisterPage, Me.AccountsPage, Me.ContactsPage, Me.StatementPage, Me.AttachmentsPage})
        Me.Tabs.SelectedTabPage = Me.RegisterPage
        Me.Body.Controls.Add(Me.Tabs)
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(1100, 45)
        ConfigureIconCommand(Me.BtnOffset, "BtnOffset", "مقاصة بين حساب العميل وحساب المورد: قيد مسودة يراجعه المحاسب ويرحّله", "OffsetSvg", resources)
        ConfigureIconCommand(Me.BtnStatement, "BtnStatement", "كشف حسابات البطاقة (F6)", "StatementSvg", resources)
        ConfigureIconCommand(Me.BtnPrint, "BtnPrint", "طباعة التبويب الحالي (F12)", "PrintSvg", resources)
        ConfigureIconCommand(Me.BtnNew, "BtnNew", "جديد (F1)", "NewSvg", resources)
        ConfigureIconCommand(Me.BtnDelete, "BtnDelete", "حذف (F11)", "DeleteSvg", resources)
        ConfigureIconCommand(Me.BtnSave, "BtnSave", "تخزين (F10)", "SaveSvg", resources) : Me.BtnSave.TabStop = True
        ConfigureIconCommand(Me.BtnAddAccount, "BtnAddAccount", "إضافة حساب تحليلي تحت حساب إجمالي", "AddAccountSvg", resources)
        ConfigureIconCommand(Me.BtnFullAccount, "BtnFullAccount", "بيانات الحساب", "FullAccountSvg", resources)
        ConfigureIconCommand(Me.BtnArchive, "BtnArchive", "الأرشيف الإلكتروني لمرفقات هذه البطاقة", "AttachmentsSvg", resources)
        ConfigureIconCommand(Me.BtnCustomerFile, "BtnCustomerFile", "ملف العميل في علاقات العملاء (F7)", "CustomerFileSvg", resources) : Me.BtnCustomerFile.Visible = False
        Me.CommandPanel.Controls.Add(Me.BtnFullAccount)
        Me.CommandPanel.Controls.Add(Me.BtnAddAccount)
        Me.CommandPanel.Controls.Add(Me.BtnCustomerFile)
        Me.CommandPanel.Controls.Add(Me.BtnArchive)
        Me.CommandPanel.Controls.Add(Me.BtnOffset)
        Me.CommandPanel.Controls.Add(Me.BtnStatement)
        Me.CommandPanel.Controls.Add(Me.BtnPrint)
        Me.CommandPanel.Controls.Add(Me.BtnNew)
        Me.CommandPanel.Controls.Add(Me.BtnDelete)
        Me.CommandPanel.Controls.Add(Me.BtnSave)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordTitleControlName = "PartyName"
        Me.SaveStatus.TrackedInputControlNames = "PartyName;TaxNo;Email;Phone2;Note;CustomerName;SupplierName;ContactsGrid"
        '
        'StatusLabel
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center : Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر بطاقة أو اضغط «جديد»، ثم افتح «حسابات البطاقة» لاختيار الاستخدام المالي وبياناته."
        '
        'FrmParty
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.MinimumSize = New System.Drawing.Size(960, 620)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmParty"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بطاقات الحسابات | بطاقة الأستاذ المساعد"
        CType(Me.StatementView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatementGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContactsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContactsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AccountsPage.ResumeLayout(False)
        Me.StatementOptions.ResumeLayout(False)
        Me.StatementPage.ResumeLayout(False)
        Me.ContactsPage.ResumeLayout(False)
        Me.RegisterPage.ResumeLayout(False)
        Me.AttachmentsPage.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
