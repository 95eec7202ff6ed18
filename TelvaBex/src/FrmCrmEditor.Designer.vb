Partial Class FrmCrmEditor
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmEditor))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        tabs = New DevExpress.XtraTab.XtraTabControl()
        DataPage = New DevExpress.XtraTab.XtraTabPage()
        FieldsPanel = New TableLayoutPanel()
        AdvancedPage = New DevExpress.XtraTab.XtraTabPage()
        AdvancedPanel = New TableLayoutPanel()
        ChangesPage = New DevExpress.XtraTab.XtraTabPage()
        ChangesGrid = New DevExpress.XtraGrid.GridControl()
        ChangesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        ChangesEmpty = New DevExpress.XtraEditors.LabelControl()
        MessagesPage = New DevExpress.XtraTab.XtraTabPage()
        MessagesGrid = New DevExpress.XtraGrid.GridControl()
        MessagesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        MessagesEmpty = New DevExpress.XtraEditors.LabelControl()
        DocumentsPage = New DevExpress.XtraTab.XtraTabPage()
        DocumentsGrid = New DevExpress.XtraGrid.GridControl()
        DocumentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        DocumentsEmpty = New DevExpress.XtraEditors.LabelControl()
        BalancesPage = New DevExpress.XtraTab.XtraTabPage()
        BalancesGrid = New DevExpress.XtraGrid.GridControl()
        BalancesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        BalancesEmpty = New DevExpress.XtraEditors.LabelControl()
        AttachmentsPage = New DevExpress.XtraTab.XtraTabPage()
        AttachmentsGrid = New DevExpress.XtraGrid.GridControl()
        AttachmentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        AttachmentsEmpty = New DevExpress.XtraEditors.LabelControl()
        ContactsListPage = New DevExpress.XtraTab.XtraTabPage()
        ContactsListGrid = New DevExpress.XtraGrid.GridControl()
        ContactsListView = New DevExpress.XtraGrid.Views.Grid.GridView()
        ContactsListEmpty = New DevExpress.XtraEditors.LabelControl()
        BtnAddContact = New DevExpress.XtraEditors.SimpleButton()
        DealsListPage = New DevExpress.XtraTab.XtraTabPage()
        DealsListGrid = New DevExpress.XtraGrid.GridControl()
        DealsListView = New DevExpress.XtraGrid.Views.Grid.GridView()
        DealsListEmpty = New DevExpress.XtraEditors.LabelControl()
        BtnAddDeal = New DevExpress.XtraEditors.SimpleButton()
        ActivitiesListPage = New DevExpress.XtraTab.XtraTabPage()
        ActivitiesListGrid = New DevExpress.XtraGrid.GridControl()
        ActivitiesListView = New DevExpress.XtraGrid.Views.Grid.GridView()
        ActivitiesListEmpty = New DevExpress.XtraEditors.LabelControl()
        BtnAddActivity = New DevExpress.XtraEditors.SimpleButton()
        CasesListPage = New DevExpress.XtraTab.XtraTabPage()
        CasesListGrid = New DevExpress.XtraGrid.GridControl()
        CasesListView = New DevExpress.XtraGrid.Views.Grid.GridView()
        CasesListEmpty = New DevExpress.XtraEditors.LabelControl()
        BtnAddCase = New DevExpress.XtraEditors.SimpleButton()
        buttons = New FlowLayoutPanel()
        BtnSave = New DevExpress.XtraEditors.SimpleButton()
        BtnSend = New DevExpress.XtraEditors.SimpleButton()
        BtnNote = New DevExpress.XtraEditors.SimpleButton()
        BtnActivity = New DevExpress.XtraEditors.SimpleButton()
        BtnLinkDocument = New DevExpress.XtraEditors.SimpleButton()
        BtnQuotation = New DevExpress.XtraEditors.SimpleButton()
        BtnAttach = New DevExpress.XtraEditors.SimpleButton()
        BtnContact = New DevExpress.XtraEditors.SimpleButton()
        BtnNewDeal = New DevExpress.XtraEditors.SimpleButton()
        BtnNewCase = New DevExpress.XtraEditors.SimpleButton()
        BtnClose = New DevExpress.XtraEditors.SimpleButton()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(tabs, ComponentModel.ISupportInitialize).BeginInit()
        tabs.SuspendLayout()
        DataPage.SuspendLayout()
        AdvancedPage.SuspendLayout()
        ChangesPage.SuspendLayout()
        CType(ChangesGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChangesView, ComponentModel.ISupportInitialize).BeginInit()
        MessagesPage.SuspendLayout()
        CType(MessagesGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(MessagesView, ComponentModel.ISupportInitialize).BeginInit()
        DocumentsPage.SuspendLayout()
        CType(DocumentsGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(DocumentsView, ComponentModel.ISupportInitialize).BeginInit()
        BalancesPage.SuspendLayout()
        CType(BalancesGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(BalancesView, ComponentModel.ISupportInitialize).BeginInit()
        AttachmentsPage.SuspendLayout()
        CType(AttachmentsGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(AttachmentsView, ComponentModel.ISupportInitialize).BeginInit()
        ContactsListPage.SuspendLayout()
        CType(ContactsListGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(ContactsListView, ComponentModel.ISupportInitialize).BeginInit()
        DealsListPage.SuspendLayout()
        CType(DealsListGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(DealsListView, ComponentModel.ISupportInitialize).BeginInit()
        ActivitiesListPage.SuspendLayout()
        CType(ActivitiesListGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(ActivitiesListView, ComponentModel.ISupportInitialize).BeginInit()
        CasesListPage.SuspendLayout()
        CType(CasesListGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(CasesListView, ComponentModel.ISupportInitialize).BeginInit()
        buttons.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "بطاقة سجل"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "املأ البيانات الأساسية ثم احفظ."
        ' 
        ' Tabs
        ' 
        tabs.Name = "Tabs"
        tabs.Dock = DockStyle.Fill
        ' 
        ' DataPage
        ' 
        DataPage.Name = "DataPage"
        DataPage.Text = "البيانات"
        DataPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDataSvg"))))
        DataPage.ImageOptions.SvgImageSize = New Size(18, 18)
        FieldsPanel.Name = "FieldsPanel"
        FieldsPanel.Dock = DockStyle.Fill
        FieldsPanel.AutoScroll = True
        FieldsPanel.Padding = New Padding(14)
        FieldsPanel.ColumnCount = 2
        FieldsPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110F))
        FieldsPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        DataPage.Controls.Add(FieldsPanel)
        ' 
        ' AdvancedPage
        ' 
        AdvancedPage.Name = "AdvancedPage"
        AdvancedPage.Text = "تفاصيل إضافية"
        AdvancedPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabAdvancedSvg"))))
        AdvancedPage.ImageOptions.SvgImageSize = New Size(18, 18)
        AdvancedPanel.Name = "AdvancedPanel"
        AdvancedPanel.Dock = DockStyle.Fill
        AdvancedPanel.AutoScroll = True
        AdvancedPanel.Padding = New Padding(14)
        AdvancedPanel.ColumnCount = 2
        AdvancedPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110F))
        AdvancedPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        AdvancedPage.Controls.Add(AdvancedPanel)
        ' 
        ' ChangesPage
        ' 
        ChangesPage.Name = "ChangesPage"
        ChangesPage.Text = "سجل التغييرات"
        ChangesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabHistorySvg"))))
        ChangesPage.ImageOptions.SvgImageSize = New Size(18, 18)
        ChangesGrid.Name = "ChangesGrid"
        ChangesGrid.Dock = DockStyle.Fill
        ChangesGrid.MainView = ChangesView
        ChangesGrid.ViewCollection.Add(ChangesView)
        ChangesView.Name = "ChangesView"
        ChangesView.GridControl = ChangesGrid
        ChangesView.OptionsBehavior.AutoPopulateColumns = False
        ChangesView.OptionsBehavior.Editable = False
        ChangesView.OptionsView.ShowGroupPanel = False
        ChangesView.OptionsView.ShowIndicator = False
        ChangesView.OptionsView.ColumnAutoWidth = True
        ChangesView.OptionsSelection.EnableAppearanceFocusedCell = False
        ChangesView.OptionsCustomization.AllowGroup = False
        ChangesEmpty.Name = "ChangesEmpty"
        ChangesEmpty.Text = "لا توجد سجلات بعد"
        ChangesEmpty.Dock = DockStyle.Top
        ChangesEmpty.Height = 40
        ChangesEmpty.Padding = New Padding(8)
        ChangesEmpty.Visible = False
        ChangesEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ChangesEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ChangesEmpty.Appearance.Options.UseTextOptions = True
        ChangesPage.Controls.Add(ChangesGrid)
        ChangesPage.Controls.Add(ChangesEmpty)
        ' 
        ' MessagesPage
        ' 
        MessagesPage.Name = "MessagesPage"
        MessagesPage.Text = "الرسائل"
        MessagesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMessagesSvg"))))
        MessagesPage.ImageOptions.SvgImageSize = New Size(18, 18)
        MessagesGrid.Name = "MessagesGrid"
        MessagesGrid.Dock = DockStyle.Fill
        MessagesGrid.MainView = MessagesView
        MessagesGrid.ViewCollection.Add(MessagesView)
        MessagesView.Name = "MessagesView"
        MessagesView.GridControl = MessagesGrid
        MessagesView.OptionsBehavior.AutoPopulateColumns = False
        MessagesView.OptionsBehavior.Editable = False
        MessagesView.OptionsView.ShowGroupPanel = False
        MessagesView.OptionsView.ShowIndicator = False
        MessagesView.OptionsView.ColumnAutoWidth = True
        MessagesView.OptionsSelection.EnableAppearanceFocusedCell = False
        MessagesView.OptionsCustomization.AllowGroup = False
        MessagesEmpty.Name = "MessagesEmpty"
        MessagesEmpty.Text = "لا توجد سجلات بعد"
        MessagesEmpty.Dock = DockStyle.Top
        MessagesEmpty.Height = 40
        MessagesEmpty.Padding = New Padding(8)
        MessagesEmpty.Visible = False
        MessagesEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        MessagesEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        MessagesEmpty.Appearance.Options.UseTextOptions = True
        MessagesPage.Controls.Add(MessagesGrid)
        MessagesPage.Controls.Add(MessagesEmpty)
        ' 
        ' DocumentsPage
        ' 
        DocumentsPage.Name = "DocumentsPage"
        DocumentsPage.Text = "المستندات"
        DocumentsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDocumentsSvg"))))
        DocumentsPage.ImageOptions.SvgImageSize = New Size(18, 18)
        DocumentsGrid.Name = "DocumentsGrid"
        DocumentsGrid.Dock = DockStyle.Fill
        DocumentsGrid.MainView = DocumentsView
        DocumentsGrid.ViewCollection.Add(DocumentsView)
        DocumentsView.Name = "DocumentsView"
        DocumentsView.GridControl = DocumentsGrid
        DocumentsView.OptionsBehavior.AutoPopulateColumns = False
        DocumentsView.OptionsBehavior.Editable = False
        DocumentsView.OptionsView.ShowGroupPanel = False
        DocumentsView.OptionsView.ShowIndicator = False
        DocumentsView.OptionsView.ColumnAutoWidth = True
        DocumentsView.OptionsSelection.EnableAppearanceFocusedCell = False
        DocumentsView.OptionsCustomization.AllowGroup = False
        DocumentsEmpty.Name = "DocumentsEmpty"
        DocumentsEmpty.Text = "لا توجد سجلات بعد"
        DocumentsEmpty.Dock = DockStyle.Top
        DocumentsEmpty.Height = 40
        DocumentsEmpty.Padding = New Padding(8)
        DocumentsEmpty.Visible = False
        DocumentsEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DocumentsEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DocumentsEmpty.Appearance.Options.UseTextOptions = True
        DocumentsPage.Controls.Add(DocumentsGrid)
        DocumentsPage.Controls.Add(DocumentsEmpty)
        ' 
        ' BalancesPage
        ' 
        BalancesPage.Name = "BalancesPage"
        BalancesPage.Text = "الأرصدة الحالية حسب العملة"
        BalancesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabBalancesSvg"))))
        BalancesPage.ImageOptions.SvgImageSize = New Size(18, 18)
        BalancesGrid.Name = "BalancesGrid"
        BalancesGrid.Dock = DockStyle.Fill
        BalancesGrid.MainView = BalancesView
        BalancesGrid.ViewCollection.Add(BalancesView)
        BalancesView.Name = "BalancesView"
        BalancesView.GridControl = BalancesGrid
        BalancesView.OptionsBehavior.AutoPopulateColumns = False
        BalancesView.OptionsBehavior.Editable = False
        BalancesView.OptionsView.ShowGroupPanel = False
        BalancesView.OptionsView.ShowIndicator = False
        BalancesView.OptionsView.ColumnAutoWidth = True
        BalancesView.OptionsSelection.EnableAppearanceFocusedCell = False
        BalancesView.OptionsCustomization.AllowGroup = False
        BalancesEmpty.Name = "BalancesEmpty"
        BalancesEmpty.Text = "لا توجد سجلات بعد"
        BalancesEmpty.Dock = DockStyle.Top
        BalancesEmpty.Height = 40
        BalancesEmpty.Padding = New Padding(8)
        BalancesEmpty.Visible = False
        BalancesEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        BalancesEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BalancesEmpty.Appearance.Options.UseTextOptions = True
        BalancesPage.Controls.Add(BalancesGrid)
        BalancesPage.Controls.Add(BalancesEmpty)
        ' 
        ' AttachmentsPage
        ' 
        AttachmentsPage.Name = "AttachmentsPage"
        AttachmentsPage.Text = "المرفقات الداخلية"
        AttachmentsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabAttachmentsSvg"))))
        AttachmentsPage.ImageOptions.SvgImageSize = New Size(18, 18)
        AttachmentsGrid.Name = "AttachmentsGrid"
        AttachmentsGrid.Dock = DockStyle.Fill
        AttachmentsGrid.MainView = AttachmentsView
        AttachmentsGrid.ViewCollection.Add(AttachmentsView)
        AttachmentsView.Name = "AttachmentsView"
        AttachmentsView.GridControl = AttachmentsGrid
        AttachmentsView.OptionsBehavior.AutoPopulateColumns = False
        AttachmentsView.OptionsBehavior.Editable = False
        AttachmentsView.OptionsView.ShowGroupPanel = False
        AttachmentsView.OptionsView.ShowIndicator = False
        AttachmentsView.OptionsView.ColumnAutoWidth = True
        AttachmentsView.OptionsSelection.EnableAppearanceFocusedCell = False
        AttachmentsView.OptionsCustomization.AllowGroup = False
        AttachmentsEmpty.Name = "AttachmentsEmpty"
        AttachmentsEmpty.Text = "لا توجد سجلات بعد"
        AttachmentsEmpty.Dock = DockStyle.Top
        AttachmentsEmpty.Height = 40
        AttachmentsEmpty.Padding = New Padding(8)
        AttachmentsEmpty.Visible = False
        AttachmentsEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        AttachmentsEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        AttachmentsEmpty.Appearance.Options.UseTextOptions = True
        AttachmentsPage.Controls.Add(AttachmentsGrid)
        AttachmentsPage.Controls.Add(AttachmentsEmpty)
        ' 
        ' ContactsListPage
        ' 
        ContactsListPage.Name = "ContactsListPage"
        ContactsListPage.Text = "أشخاص الاتصال"
        ContactsListPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabContactsSvg"))))
        ContactsListPage.ImageOptions.SvgImageSize = New Size(18, 18)
        ContactsListGrid.Name = "ContactsListGrid"
        ContactsListGrid.Dock = DockStyle.Fill
        ContactsListGrid.MainView = ContactsListView
        ContactsListGrid.ViewCollection.Add(ContactsListView)
        ContactsListView.Name = "ContactsListView"
        ContactsListView.GridControl = ContactsListGrid
        ContactsListView.OptionsBehavior.AutoPopulateColumns = False
        ContactsListView.OptionsBehavior.Editable = False
        ContactsListView.OptionsView.ShowGroupPanel = False
        ContactsListView.OptionsView.ShowIndicator = False
        ContactsListView.OptionsView.ColumnAutoWidth = True
        ContactsListView.OptionsSelection.EnableAppearanceFocusedCell = False
        ContactsListView.OptionsCustomization.AllowGroup = False
        ContactsListEmpty.Name = "ContactsListEmpty"
        ContactsListEmpty.Text = "لا توجد سجلات بعد"
        ContactsListEmpty.Dock = DockStyle.Top
        ContactsListEmpty.Height = 40
        ContactsListEmpty.Padding = New Padding(8)
        ContactsListEmpty.Visible = False
        ContactsListEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ContactsListEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ContactsListEmpty.Appearance.Options.UseTextOptions = True
        BtnAddContact.Name = "BtnAddContact"
        BtnAddContact.AccessibleName = "إضافة شخص اتصال"
        BtnAddContact.Text = "إضافة شخص اتصال"
        BtnAddContact.ToolTip = "فتح بطاقة شخص اتصال جديدة لهذا العميل"
        BtnAddContact.Dock = DockStyle.Bottom
        BtnAddContact.Height = 36
        BtnAddContact.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAddContact.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnAddContact.Appearance.Options.UseFont = True
        BtnAddContact.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnContactSvg"))))
        BtnAddContact.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAddContact.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ContactsListPage.Controls.Add(ContactsListGrid)
        ContactsListPage.Controls.Add(ContactsListEmpty)
        ContactsListPage.Controls.Add(BtnAddContact)
        ' 
        ' DealsListPage
        ' 
        DealsListPage.Name = "DealsListPage"
        DealsListPage.Text = "الفرص"
        DealsListPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDealsSvg"))))
        DealsListPage.ImageOptions.SvgImageSize = New Size(18, 18)
        DealsListGrid.Name = "DealsListGrid"
        DealsListGrid.Dock = DockStyle.Fill
        DealsListGrid.MainView = DealsListView
        DealsListGrid.ViewCollection.Add(DealsListView)
        DealsListView.Name = "DealsListView"
        DealsListView.GridControl = DealsListGrid
        DealsListView.OptionsBehavior.AutoPopulateColumns = False
        DealsListView.OptionsBehavior.Editable = False
        DealsListView.OptionsView.ShowGroupPanel = False
        DealsListView.OptionsView.ShowIndicator = False
        DealsListView.OptionsView.ColumnAutoWidth = True
        DealsListView.OptionsSelection.EnableAppearanceFocusedCell = False
        DealsListView.OptionsCustomization.AllowGroup = False
        DealsListEmpty.Name = "DealsListEmpty"
        DealsListEmpty.Text = "لا توجد سجلات بعد"
        DealsListEmpty.Dock = DockStyle.Top
        DealsListEmpty.Height = 40
        DealsListEmpty.Padding = New Padding(8)
        DealsListEmpty.Visible = False
        DealsListEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DealsListEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DealsListEmpty.Appearance.Options.UseTextOptions = True
        BtnAddDeal.Name = "BtnAddDeal"
        BtnAddDeal.AccessibleName = "إضافة فرصة"
        BtnAddDeal.Text = "إضافة فرصة"
        BtnAddDeal.ToolTip = "تسجيل فرصة جديدة لهذا العميل"
        BtnAddDeal.Dock = DockStyle.Bottom
        BtnAddDeal.Height = 36
        BtnAddDeal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAddDeal.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnAddDeal.Appearance.Options.UseFont = True
        BtnAddDeal.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNewDealSvg"))))
        BtnAddDeal.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAddDeal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        DealsListPage.Controls.Add(DealsListGrid)
        DealsListPage.Controls.Add(DealsListEmpty)
        DealsListPage.Controls.Add(BtnAddDeal)
        ' 
        ' ActivitiesListPage
        ' 
        ActivitiesListPage.Name = "ActivitiesListPage"
        ActivitiesListPage.Text = "المتابعات"
        ActivitiesListPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabActivitiesSvg"))))
        ActivitiesListPage.ImageOptions.SvgImageSize = New Size(18, 18)
        ActivitiesListGrid.Name = "ActivitiesListGrid"
        ActivitiesListGrid.Dock = DockStyle.Fill
        ActivitiesListGrid.MainView = ActivitiesListView
        ActivitiesListGrid.ViewCollection.Add(ActivitiesListView)
        ActivitiesListView.Name = "ActivitiesListView"
        ActivitiesListView.GridControl = ActivitiesListGrid
        ActivitiesListView.OptionsBehavior.AutoPopulateColumns = False
        ActivitiesListView.OptionsBehavior.Editable = False
        ActivitiesListView.OptionsView.ShowGroupPanel = False
        ActivitiesListView.OptionsView.ShowIndicator = False
        ActivitiesListView.OptionsView.ColumnAutoWidth = True
        ActivitiesListView.OptionsSelection.EnableAppearanceFocusedCell = False
        ActivitiesListView.OptionsCustomization.AllowGroup = False
        ActivitiesListEmpty.Name = "ActivitiesListEmpty"
        ActivitiesListEmpty.Text = "لا توجد سجلات بعد"
        ActivitiesListEmpty.Dock = DockStyle.Top
        ActivitiesListEmpty.Height = 40
        ActivitiesListEmpty.Padding = New Padding(8)
        ActivitiesListEmpty.Visible = False
        ActivitiesListEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ActivitiesListEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ActivitiesListEmpty.Appearance.Options.UseTextOptions = True
        BtnAddActivity.Name = "BtnAddActivity"
        BtnAddActivity.AccessibleName = "إضافة متابعة"
        BtnAddActivity.Text = "إضافة متابعة"
        BtnAddActivity.ToolTip = "فتح بطاقة متابعة جديدة لهذا السجل"
        BtnAddActivity.Dock = DockStyle.Bottom
        BtnAddActivity.Height = 36
        BtnAddActivity.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAddActivity.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnAddActivity.Appearance.Options.UseFont = True
        BtnAddActivity.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnActivitySvg"))))
        BtnAddActivity.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAddActivity.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ActivitiesListPage.Controls.Add(ActivitiesListGrid)
        ActivitiesListPage.Controls.Add(ActivitiesListEmpty)
        ActivitiesListPage.Controls.Add(BtnAddActivity)
        ' 
        ' CasesListPage
        ' 
        CasesListPage.Name = "CasesListPage"
        CasesListPage.Text = "خدمة العملاء"
        CasesListPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabCasesSvg"))))
        CasesListPage.ImageOptions.SvgImageSize = New Size(18, 18)
        CasesListGrid.Name = "CasesListGrid"
        CasesListGrid.Dock = DockStyle.Fill
        CasesListGrid.MainView = CasesListView
        CasesListGrid.ViewCollection.Add(CasesListView)
        CasesListView.Name = "CasesListView"
        CasesListView.GridControl = CasesListGrid
        CasesListView.OptionsBehavior.AutoPopulateColumns = False
        CasesListView.OptionsBehavior.Editable = False
        CasesListView.OptionsView.ShowGroupPanel = False
        CasesListView.OptionsView.ShowIndicator = False
        CasesListView.OptionsView.ColumnAutoWidth = True
        CasesListView.OptionsSelection.EnableAppearanceFocusedCell = False
        CasesListView.OptionsCustomization.AllowGroup = False
        CasesListEmpty.Name = "CasesListEmpty"
        CasesListEmpty.Text = "لا توجد سجلات بعد"
        CasesListEmpty.Dock = DockStyle.Top
        CasesListEmpty.Height = 40
        CasesListEmpty.Padding = New Padding(8)
        CasesListEmpty.Visible = False
        CasesListEmpty.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        CasesListEmpty.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CasesListEmpty.Appearance.Options.UseTextOptions = True
        BtnAddCase.Name = "BtnAddCase"
        BtnAddCase.AccessibleName = "إضافة طلب خدمة"
        BtnAddCase.Text = "إضافة طلب خدمة"
        BtnAddCase.ToolTip = "فتح طلب خدمة جديد لهذا العميل"
        BtnAddCase.Dock = DockStyle.Bottom
        BtnAddCase.Height = 36
        BtnAddCase.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAddCase.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnAddCase.Appearance.Options.UseFont = True
        BtnAddCase.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNewCaseSvg"))))
        BtnAddCase.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAddCase.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        CasesListPage.Controls.Add(CasesListGrid)
        CasesListPage.Controls.Add(CasesListEmpty)
        CasesListPage.Controls.Add(BtnAddCase)
        tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {DataPage, AdvancedPage, ChangesPage, MessagesPage, DocumentsPage, BalancesPage, AttachmentsPage, ContactsListPage, DealsListPage, ActivitiesListPage, CasesListPage})
        tabs.SelectedTabPage = DataPage
        ' 
        ' buttons
        ' 
        buttons.Name = "Commands"
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 49
        buttons.Padding = New Padding(4)
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.RightToLeft = RightToLeft.No
        buttons.WrapContents = True
        buttons.AutoSize = True
        buttons.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ' 
        ' BtnSave
        ' 
        BtnSave.Name = "crmSave"
        BtnSave.AccessibleName = "حفظ"
        BtnSave.Text = "حفظ"
        BtnSave.ToolTip = "حفظ البطاقة والبقاء فيها (تُحدَّث القوائم)"
        BtnSave.Size = New Size(104, 41)
        BtnSave.Margin = New Padding(2, 0, 2, 0)
        BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSave.Appearance.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        BtnSave.Appearance.Options.UseFont = True
        BtnSave.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSaveSvg"))))
        BtnSave.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnSend
        ' 
        BtnSend.Name = "crmSend"
        BtnSend.AccessibleName = "واتساب"
        BtnSend.Text = "واتساب"
        BtnSend.ToolTip = "تحرير رسالة واتساب لهذا السجل بعد مراجعة المستلم والمحتوى"
        BtnSend.Size = New Size(104, 41)
        BtnSend.Margin = New Padding(2, 0, 2, 0)
        BtnSend.Visible = False
        BtnSend.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSend.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnSend.Appearance.Options.UseFont = True
        BtnSend.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSendSvg"))))
        BtnSend.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnSend.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnNote
        ' 
        BtnNote.Name = "BtnNote"
        BtnNote.AccessibleName = "تواصل"
        BtnNote.Text = "تواصل"
        BtnNote.ToolTip = "تسجيل تواصل أو رد العميل يدويًا باسم الموظف"
        BtnNote.Size = New Size(104, 41)
        BtnNote.Margin = New Padding(2, 0, 2, 0)
        BtnNote.Visible = False
        BtnNote.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNote.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnNote.Appearance.Options.UseFont = True
        BtnNote.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNoteSvg"))))
        BtnNote.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnNote.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnActivity
        ' 
        BtnActivity.Name = "BtnActivity"
        BtnActivity.AccessibleName = "متابعة"
        BtnActivity.Text = "متابعة"
        BtnActivity.ToolTip = "إضافة متابعة جديدة لهذا السجل بموعد ونتيجة"
        BtnActivity.Size = New Size(104, 41)
        BtnActivity.Margin = New Padding(2, 0, 2, 0)
        BtnActivity.Visible = False
        BtnActivity.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnActivity.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnActivity.Appearance.Options.UseFont = True
        BtnActivity.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnActivitySvg"))))
        BtnActivity.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnActivity.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnLinkDocument
        ' 
        BtnLinkDocument.Name = "BtnLinkDocument"
        BtnLinkDocument.AccessibleName = "ربط مستند"
        BtnLinkDocument.Text = "ربط مستند"
        BtnLinkDocument.ToolTip = "ربط مستند محفوظ للعميل بهذا السجل"
        BtnLinkDocument.Size = New Size(104, 41)
        BtnLinkDocument.Margin = New Padding(2, 0, 2, 0)
        BtnLinkDocument.Visible = False
        BtnLinkDocument.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnLinkDocument.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnLinkDocument.Appearance.Options.UseFont = True
        BtnLinkDocument.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnLinkDocumentSvg"))))
        BtnLinkDocument.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnLinkDocument.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnQuotation
        ' 
        BtnQuotation.Name = "BtnQuotation"
        BtnQuotation.AccessibleName = "عرض سعر"
        BtnQuotation.Text = "عرض سعر"
        BtnQuotation.ToolTip = "إنشاء عرض سعر من هذه الفرصة وربطه بها"
        BtnQuotation.Size = New Size(104, 41)
        BtnQuotation.Margin = New Padding(2, 0, 2, 0)
        BtnQuotation.Visible = False
        BtnQuotation.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnQuotation.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnQuotation.Appearance.Options.UseFont = True
        BtnQuotation.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnQuotationSvg"))))
        BtnQuotation.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnQuotation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnAttach
        ' 
        BtnAttach.Name = "BtnAttach"
        BtnAttach.AccessibleName = "إضافة مرفق"
        BtnAttach.Text = "إضافة مرفق"
        BtnAttach.ToolTip = "إضافة مرفق داخلي؛ مشاركته تحتاج اختيارًا صريحًا"
        BtnAttach.Size = New Size(104, 41)
        BtnAttach.Margin = New Padding(2, 0, 2, 0)
        BtnAttach.Visible = False
        BtnAttach.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAttach.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnAttach.Appearance.Options.UseFont = True
        BtnAttach.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAttachSvg"))))
        BtnAttach.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAttach.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnContact
        ' 
        BtnContact.Name = "BtnContact"
        BtnContact.AccessibleName = "جهة اتصال"
        BtnContact.Text = "جهة اتصال"
        BtnContact.ToolTip = "إضافة شخص اتصال لهذا العميل"
        BtnContact.Size = New Size(104, 41)
        BtnContact.Margin = New Padding(2, 0, 2, 0)
        BtnContact.Visible = False
        BtnContact.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnContact.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnContact.Appearance.Options.UseFont = True
        BtnContact.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnContactSvg"))))
        BtnContact.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnContact.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnNewDeal
        ' 
        BtnNewDeal.Name = "BtnNewDeal"
        BtnNewDeal.AccessibleName = "فرصة"
        BtnNewDeal.Text = "فرصة"
        BtnNewDeal.ToolTip = "تسجيل فرصة جديدة لهذا العميل"
        BtnNewDeal.Size = New Size(104, 41)
        BtnNewDeal.Margin = New Padding(2, 0, 2, 0)
        BtnNewDeal.Visible = False
        BtnNewDeal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNewDeal.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnNewDeal.Appearance.Options.UseFont = True
        BtnNewDeal.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNewDealSvg"))))
        BtnNewDeal.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnNewDeal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnNewCase
        ' 
        BtnNewCase.Name = "BtnNewCase"
        BtnNewCase.AccessibleName = "طلب خدمة"
        BtnNewCase.Text = "طلب خدمة"
        BtnNewCase.ToolTip = "فتح طلب خدمة جديد لهذا العميل"
        BtnNewCase.Size = New Size(104, 41)
        BtnNewCase.Margin = New Padding(2, 0, 2, 0)
        BtnNewCase.Visible = False
        BtnNewCase.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNewCase.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnNewCase.Appearance.Options.UseFont = True
        BtnNewCase.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNewCaseSvg"))))
        BtnNewCase.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnNewCase.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        ' 
        ' BtnClose
        ' 
        BtnClose.Name = "BtnClose"
        BtnClose.AccessibleName = "إغلاق"
        BtnClose.Text = "إغلاق"
        BtnClose.ToolTip = "إغلاق البطاقة"
        BtnClose.Size = New Size(104, 41)
        BtnClose.Margin = New Padding(2, 0, 2, 0)
        BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnClose.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnClose.Appearance.Options.UseFont = True
        BtnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCloseSvg"))))
        BtnClose.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        buttons.Controls.AddRange(New Control() {BtnSave, BtnSend, BtnNote, BtnActivity, BtnLinkDocument, BtnQuotation, BtnAttach, BtnContact, BtnNewDeal, BtnNewCase, BtnClose})
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.Height = 32
        StatusLabel.Padding = New Padding(10, 3, 10, 3)
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = "تُحدَّث الحالة هنا بعد كل عملية."
        ' 
        ' FrmCrmEditor
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1104, 744)
        MinimumSize = New Size(1110, 620)
        Controls.Add(tabs)
        Controls.Add(StatusLabel)
        Controls.Add(buttons)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmCrmEditor"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        Text = "علاقات العملاء | بطاقة سجل"
        CType(tabs, ComponentModel.ISupportInitialize).EndInit()
        tabs.ResumeLayout(False)
        DataPage.ResumeLayout(False)
        AdvancedPage.ResumeLayout(False)
        ChangesPage.ResumeLayout(False)
        CType(ChangesView, ComponentModel.ISupportInitialize).EndInit()
        CType(ChangesGrid, ComponentModel.ISupportInitialize).EndInit()
        MessagesPage.ResumeLayout(False)
        CType(MessagesView, ComponentModel.ISupportInitialize).EndInit()
        CType(MessagesGrid, ComponentModel.ISupportInitialize).EndInit()
        DocumentsPage.ResumeLayout(False)
        CType(DocumentsView, ComponentModel.ISupportInitialize).EndInit()
        CType(DocumentsGrid, ComponentModel.ISupportInitialize).EndInit()
        BalancesPage.ResumeLayout(False)
        CType(BalancesView, ComponentModel.ISupportInitialize).EndInit()
        CType(BalancesGrid, ComponentModel.ISupportInitialize).EndInit()
        AttachmentsPage.ResumeLayout(False)
        CType(AttachmentsView, ComponentModel.ISupportInitialize).EndInit()
        CType(AttachmentsGrid, ComponentModel.ISupportInitialize).EndInit()
        ContactsListPage.ResumeLayout(False)
        CType(ContactsListView, ComponentModel.ISupportInitialize).EndInit()
        CType(ContactsListGrid, ComponentModel.ISupportInitialize).EndInit()
        DealsListPage.ResumeLayout(False)
        CType(DealsListView, ComponentModel.ISupportInitialize).EndInit()
        CType(DealsListGrid, ComponentModel.ISupportInitialize).EndInit()
        ActivitiesListPage.ResumeLayout(False)
        CType(ActivitiesListView, ComponentModel.ISupportInitialize).EndInit()
        CType(ActivitiesListGrid, ComponentModel.ISupportInitialize).EndInit()
        CasesListPage.ResumeLayout(False)
        CType(CasesListView, ComponentModel.ISupportInitialize).EndInit()
        CType(CasesListGrid, ComponentModel.ISupportInitialize).EndInit()
        buttons.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
End Class
