Partial Class FrmCrmCustomerFile
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmCrmCustomerFile))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.PartyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PartyTable = New System.Windows.Forms.TableLayoutPanel()
        Me.Avatar = New DevExpress.XtraEditors.LabelControl()
        Me.InfoLine = New System.Windows.Forms.FlowLayoutPanel()
        Me.Kpis = New System.Windows.Forms.FlowLayoutPanel()
        Me.BalanceTile = New DevExpress.XtraEditors.PanelControl()
        Me.DealsTile = New DevExpress.XtraEditors.PanelControl()
        Me.KpiDealsCaption = New DevExpress.XtraEditors.LabelControl()
        Me.KpiDealsValue = New DevExpress.XtraEditors.LabelControl()
        Me.ActivitiesTile = New DevExpress.XtraEditors.PanelControl()
        Me.KpiActivitiesCaption = New DevExpress.XtraEditors.LabelControl()
        Me.KpiActivitiesValue = New DevExpress.XtraEditors.LabelControl()
        Me.CasesTile = New DevExpress.XtraEditors.PanelControl()
        Me.KpiCasesCaption = New DevExpress.XtraEditors.LabelControl()
        Me.KpiCasesValue = New DevExpress.XtraEditors.LabelControl()
        Me.BtnMore = New DevExpress.XtraEditors.SimpleButton()
        Me.LblName = New DevExpress.XtraEditors.LabelControl()
        Me.ValueName = New DevExpress.XtraEditors.LabelControl()
        Me.LblPhone = New DevExpress.XtraEditors.LabelControl()
        Me.ValuePhone = New DevExpress.XtraEditors.LabelControl()
        Me.LblOwner = New DevExpress.XtraEditors.LabelControl()
        Me.ValueOwner = New DevExpress.XtraEditors.LabelControl()
        Me.LblSource = New DevExpress.XtraEditors.LabelControl()
        Me.ValueSource = New DevExpress.XtraEditors.LabelControl()
        Me.LblBalance = New DevExpress.XtraEditors.LabelControl()
        Me.ValueBalance = New DevExpress.XtraEditors.LabelControl()
        Me.LblLastContact = New DevExpress.XtraEditors.LabelControl()
        Me.ValueLastContact = New DevExpress.XtraEditors.LabelControl()
        Me.LblLocation = New DevExpress.XtraEditors.LabelControl()
        Me.ValueLocation = New DevExpress.XtraEditors.LabelControl()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.OverviewPage = New DevExpress.XtraTab.XtraTabPage()
        Me.OverviewGrid = New DevExpress.XtraGrid.GridControl()
        Me.OverviewView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColOccurredUtc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColEntityKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAction = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDetails = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUserNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DealsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.DealsGrid = New DevExpress.XtraGrid.GridControl()
        Me.DealsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColD_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_StageName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_ExpectedValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_ExpectedDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ActivitiesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ActivitiesGrid = New DevExpress.XtraGrid.GridControl()
        Me.ActivitiesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColA_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_TypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_Result = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_CheckIn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_CheckOut = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CasesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.CasesGrid = New DevExpress.XtraGrid.GridControl()
        Me.CasesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColC_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_CategoryName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_Priority = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ContactsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ContactsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ContactsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColCT_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCT_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCT_Role = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCT_Phone = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCT_WhatsApp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCT_Consent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCT_ContactId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MessagesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.MessagesGrid = New DevExpress.XtraGrid.GridControl()
        Me.MessagesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColM_CreatedUtc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColM_Recipient = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColM_MessageText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColM_JobStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColM_UserMessage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DocumentsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.DocumentsGrid = New DevExpress.XtraGrid.GridControl()
        Me.DocumentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.AttachmentsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.Attachments = New TelvaBex.UcVelratoAttachments()
        Me.ColDoc_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDoc_Caption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDoc_DatabaseName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDoc_PeriodLabel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDoc_CreatedUtc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnActivity = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeal = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCase = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWhatsApp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAssign = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnQuotation = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPartyCard = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArchive = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLocation = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.PartyGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PartyGroup.SuspendLayout()
        Me.PartyTable.SuspendLayout()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.OverviewPage.SuspendLayout()
        CType(Me.OverviewGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OverviewView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DealsPage.SuspendLayout()
        CType(Me.DealsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DealsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActivitiesPage.SuspendLayout()
        CType(Me.ActivitiesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActivitiesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CasesPage.SuspendLayout()
        CType(Me.CasesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CasesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContactsPage.SuspendLayout()
        CType(Me.ContactsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContactsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MessagesPage.SuspendLayout()
        CType(Me.MessagesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessagesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DocumentsPage.SuspendLayout()
        Me.AttachmentsPage.SuspendLayout()
        CType(Me.DocumentsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "ملف العميل"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "كل ما يخص هذا العميل في علاقات العملاء: بياناته، فرصه، متابعاته، طلبات خدمته، جهات اتصاله، رسائله ومستنداته."
        '
        'PartyGroup
        '
        Me.PartyGroup.Name = "PartyGroup"
        Me.PartyGroup.Text = "بيانات العميل"
        Me.PartyGroup.ShowCaption = False
        Me.PartyGroup.Dock = DockStyle.Top
        Me.PartyGroup.Height = 116
        Me.PartyGroup.Padding = New Padding(12, 10, 12, 10)
        Me.PartyGroup.Controls.Add(Me.PartyTable)
        '
        'PartyTable
        '
        Me.PartyTable.Name = "PartyTable"
        Me.PartyTable.Dock = DockStyle.Fill
        Me.PartyTable.ColumnCount = 3
        Me.PartyTable.RowCount = 2
        Me.PartyTable.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 76.0!))
        Me.PartyTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.PartyTable.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.PartyTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 46.0!))
        Me.PartyTable.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        '
        'Avatar
        '
        Me.Avatar.Name = "Avatar"
        Me.Avatar.Text = ""
        Me.Avatar.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.Avatar.Size = New Size(64, 64)
        Me.Avatar.Margin = New Padding(0, 6, 0, 0)
        Me.Avatar.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        '
        'LblName
        '
        Me.LblName.Name = "LblName"
        Me.LblName.Text = "العميل :"
        Me.LblName.Visible = False
        '
        'ValueName
        '
        Me.ValueName.Name = "ValueName"
        Me.ValueName.Text = "—"
        Me.ValueName.Dock = DockStyle.Fill
        Me.ValueName.Margin = New Padding(8, 0, 4, 0)
        Me.ValueName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ValueName.Appearance.Font = New Font("Segoe UI Semibold", 17.0!)
        Me.ValueName.Appearance.Options.UseFont = True
        Me.ValueName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ValueName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.ValueName.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ValueName.Appearance.Options.UseTextOptions = True
        '
        'InfoLine
        '
        Me.InfoLine.Name = "InfoLine"
        Me.InfoLine.Dock = DockStyle.Fill
        Me.InfoLine.WrapContents = True
        Me.InfoLine.Margin = New Padding(8, 2, 4, 0)
        For Each label As DevExpress.XtraEditors.LabelControl In New DevExpress.XtraEditors.LabelControl() {Me.LblPhone, Me.ValuePhone, Me.LblOwner, Me.ValueOwner, Me.LblSource, Me.ValueSource, Me.LblLastContact, Me.ValueLastContact, Me.LblLocation, Me.ValueLocation}
            label.Name = New String() {"LblPhone", "ValuePhone", "LblOwner", "ValueOwner", "LblSource", "ValueSource", "LblLastContact", "ValueLastContact", "LblLocation", "ValueLocation"}(Array.IndexOf(Of Object)(New DevExpress.XtraEditors.LabelControl() {Me.LblPhone, Me.ValuePhone, Me.LblOwner, Me.ValueOwner, Me.LblSource, Me.ValueSource, Me.LblLastContact, Me.ValueLastContact, Me.LblLocation, Me.ValueLocation}, label))
            label.Text = New String() {"الهاتف", "—", "المسؤول", "—", "المصدر", "—", "آخر تواصل", "—", "موقع العميل", "—"}(Array.IndexOf(Of Object)(New DevExpress.XtraEditors.LabelControl() {Me.LblPhone, Me.ValuePhone, Me.LblOwner, Me.ValueOwner, Me.LblSource, Me.ValueSource, Me.LblLastContact, Me.ValueLastContact, Me.LblLocation, Me.ValueLocation}, label))
            label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            label.Appearance.Font = New Font("Segoe UI", If(label Is LblPhone OrElse label Is LblOwner OrElse label Is LblSource OrElse label Is LblLastContact OrElse label Is LblLocation, 9.0!, 10.0!))
            label.Appearance.Options.UseFont = True
            label.Margin = If(label Is LblPhone OrElse label Is LblOwner OrElse label Is LblSource OrElse label Is LblLastContact OrElse label Is LblLocation, New Padding(0, 6, 4, 0), New Padding(0, 5, 22, 0))
            Me.InfoLine.Controls.Add(label)
        Next
        '
        'Kpis
        '
        Me.Kpis.Name = "Kpis"
        Me.Kpis.Dock = DockStyle.Fill
        Me.Kpis.AutoSize = True
        Me.Kpis.WrapContents = False
        Me.Kpis.Margin = New Padding(0)
        Dim tiles As Object() = New Object() {Me.BalanceTile, Me.LblBalance, Me.ValueBalance, "الرصيد الحالي", "BalanceTile", Me.DealsTile, Me.KpiDealsCaption, Me.KpiDealsValue, "فرص مفتوحة", "DealsTile", Me.ActivitiesTile, Me.KpiActivitiesCaption, Me.KpiActivitiesValue, "متابعات مفتوحة", "ActivitiesTile", Me.CasesTile, Me.KpiCasesCaption, Me.KpiCasesValue, "طلبات خدمة مفتوحة", "CasesTile"}
        For index As Integer = 0 To tiles.Length - 1 Step 5
            Dim panel As DevExpress.XtraEditors.PanelControl = CType(tiles(index), DevExpress.XtraEditors.PanelControl)
            Dim caption As DevExpress.XtraEditors.LabelControl = CType(tiles(index + 1), DevExpress.XtraEditors.LabelControl)
            Dim value As DevExpress.XtraEditors.LabelControl = CType(tiles(index + 2), DevExpress.XtraEditors.LabelControl)
            panel.Name = CStr(tiles(index + 4))
            panel.Size = New Size(If(index = 0, 190, 150), 84)
            panel.Margin = New Padding(0, 0, 8, 0)
            panel.Padding = New Padding(12, 8, 12, 6)
            caption.Name = If(index = 0, "LblBalance", panel.Name.Replace("Tile", "Caption").Insert(0, "Kpi"))
            caption.Text = CStr(tiles(index + 3))
            caption.Dock = DockStyle.Top
            caption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
            caption.Height = 20
            caption.Appearance.Font = New Font("Segoe UI", 8.75!)
            caption.Appearance.Options.UseFont = True
            value.Name = If(index = 0, "ValueBalance", panel.Name.Replace("Tile", "Value").Insert(0, "Kpi"))
            value.Text = "—"
            value.Dock = DockStyle.Fill
            value.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
            value.Appearance.Font = New Font("Segoe UI Semibold", If(index = 0, 13.0!, 20.0!))
            value.Appearance.Options.UseFont = True
            value.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            value.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
            value.Appearance.Options.UseTextOptions = True
            panel.Controls.Add(value)
            panel.Controls.Add(caption)
            Me.Kpis.Controls.Add(panel)
        Next
        Me.BalanceTile.Visible = False
        Me.PartyTable.Controls.Add(Me.Avatar, 0, 0)
        Me.PartyTable.SetRowSpan(Me.Avatar, 2)
        Me.PartyTable.Controls.Add(Me.ValueName, 1, 0)
        Me.PartyTable.Controls.Add(Me.InfoLine, 1, 1)
        Me.PartyTable.Controls.Add(Me.Kpis, 2, 0)
        Me.PartyTable.SetRowSpan(Me.Kpis, 2)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = DockStyle.Fill
        '
        'OverviewPage
        '
        Me.OverviewPage.Name = "OverviewPage"
        Me.OverviewPage.Text = "نظرة عامة"
        Me.OverviewPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabOverviewSvg"))))
        Me.OverviewPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'OverviewGrid
        '
        Me.OverviewGrid.Name = "OverviewGrid"
        Me.OverviewGrid.Dock = DockStyle.Fill
        Me.OverviewGrid.MainView = Me.OverviewView
        Me.OverviewGrid.ViewCollection.Add(Me.OverviewView)
        '
        'OverviewView
        '
        Me.OverviewView.Name = "OverviewView"
        Me.OverviewView.GridControl = Me.OverviewGrid
        Me.OverviewView.OptionsBehavior.AutoPopulateColumns = False
        Me.OverviewView.OptionsBehavior.Editable = False
        Me.OverviewView.OptionsView.ShowGroupPanel = False
        Me.OverviewView.OptionsView.ShowIndicator = False
        Me.OverviewView.OptionsView.ColumnAutoWidth = True
        Me.OverviewView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.OverviewView.OptionsCustomization.AllowGroup = False
        '
        'ColOccurredUtc
        '
        Me.ColOccurredUtc.Name = "ColOccurredUtc"
        Me.ColOccurredUtc.FieldName = "OccurredUtc"
        Me.ColOccurredUtc.Caption = "وقت الحدث"
        Me.ColOccurredUtc.AppearanceCell.Options.UseTextOptions = True
        Me.ColOccurredUtc.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOccurredUtc.AppearanceHeader.Options.UseTextOptions = True
        Me.ColOccurredUtc.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOccurredUtc.Visible = True
        Me.ColOccurredUtc.VisibleIndex = 0
        Me.ColOccurredUtc.Width = 140
        Me.ColOccurredUtc.MinWidth = 120
        Me.ColOccurredUtc.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColOccurredUtc.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColEntityKind
        '
        Me.ColEntityKind.Name = "ColEntityKind"
        Me.ColEntityKind.FieldName = "EntityKind"
        Me.ColEntityKind.Caption = "نوع السجل"
        Me.ColEntityKind.AppearanceCell.Options.UseTextOptions = True
        Me.ColEntityKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColEntityKind.AppearanceHeader.Options.UseTextOptions = True
        Me.ColEntityKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColEntityKind.Visible = True
        Me.ColEntityKind.VisibleIndex = 1
        Me.ColEntityKind.Width = 90
        Me.ColEntityKind.MinWidth = 80
        '
        'ColAction
        '
        Me.ColAction.Name = "ColAction"
        Me.ColAction.FieldName = "Action"
        Me.ColAction.Caption = "الإجراء"
        Me.ColAction.AppearanceCell.Options.UseTextOptions = True
        Me.ColAction.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAction.AppearanceHeader.Options.UseTextOptions = True
        Me.ColAction.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAction.Visible = True
        Me.ColAction.VisibleIndex = 2
        Me.ColAction.Width = 150
        Me.ColAction.MinWidth = 110
        '
        'ColDetails
        '
        Me.ColDetails.Name = "ColDetails"
        Me.ColDetails.FieldName = "Details"
        Me.ColDetails.Caption = "التفاصيل"
        Me.ColDetails.AppearanceCell.Options.UseTextOptions = True
        Me.ColDetails.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDetails.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDetails.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDetails.Visible = True
        Me.ColDetails.VisibleIndex = 3
        Me.ColDetails.Width = 430
        Me.ColDetails.MinWidth = 200
        '
        'ColUserNo
        '
        Me.ColUserNo.Name = "ColUserNo"
        Me.ColUserNo.FieldName = "UserName"
        Me.ColUserNo.Caption = "المستخدم"
        Me.ColUserNo.AppearanceCell.Options.UseTextOptions = True
        Me.ColUserNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUserNo.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUserNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUserNo.Visible = True
        Me.ColUserNo.VisibleIndex = 4
        Me.ColUserNo.Width = 90
        Me.ColUserNo.MinWidth = 80
        Me.OverviewView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColOccurredUtc, Me.ColEntityKind, Me.ColAction, Me.ColDetails, Me.ColUserNo})
        Me.OverviewPage.Controls.Add(Me.OverviewGrid)
        '
        'DealsPage
        '
        Me.DealsPage.Name = "DealsPage"
        Me.DealsPage.Text = "الفرص"
        Me.DealsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDealsSvg"))))
        Me.DealsPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'DealsGrid
        '
        Me.DealsGrid.Name = "DealsGrid"
        Me.DealsGrid.Dock = DockStyle.Fill
        Me.DealsGrid.MainView = Me.DealsView
        Me.DealsGrid.ViewCollection.Add(Me.DealsView)
        '
        'DealsView
        '
        Me.DealsView.Name = "DealsView"
        Me.DealsView.GridControl = Me.DealsGrid
        Me.DealsView.OptionsBehavior.AutoPopulateColumns = False
        Me.DealsView.OptionsBehavior.Editable = False
        Me.DealsView.OptionsView.ShowGroupPanel = False
        Me.DealsView.OptionsView.ShowIndicator = False
        Me.DealsView.OptionsView.ColumnAutoWidth = True
        Me.DealsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DealsView.OptionsCustomization.AllowGroup = False
        '
        'ColD_Id
        '
        Me.ColD_Id.Name = "ColD_Id"
        Me.ColD_Id.FieldName = "ID"
        Me.ColD_Id.Visible = False
        '
        'ColD_Name
        '
        Me.ColD_Name.Name = "ColD_Name"
        Me.ColD_Name.FieldName = "Name"
        Me.ColD_Name.Caption = "الموضوع"
        Me.ColD_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Name.Visible = True
        Me.ColD_Name.VisibleIndex = 0
        Me.ColD_Name.Width = 220
        Me.ColD_Name.MinWidth = 140
        '
        'ColD_StageName
        '
        Me.ColD_StageName.Name = "ColD_StageName"
        Me.ColD_StageName.FieldName = "StageName"
        Me.ColD_StageName.Caption = "المرحلة"
        Me.ColD_StageName.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_StageName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_StageName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_StageName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_StageName.Visible = True
        Me.ColD_StageName.VisibleIndex = 1
        Me.ColD_StageName.Width = 120
        Me.ColD_StageName.MinWidth = 90
        '
        'ColD_Status
        '
        Me.ColD_Status.Name = "ColD_Status"
        Me.ColD_Status.FieldName = "Status"
        Me.ColD_Status.Caption = "الحالة"
        Me.ColD_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Status.Visible = True
        Me.ColD_Status.VisibleIndex = 2
        Me.ColD_Status.Width = 90
        Me.ColD_Status.MinWidth = 80
        '
        'ColD_ExpectedValue
        '
        Me.ColD_ExpectedValue.Name = "ColD_ExpectedValue"
        Me.ColD_ExpectedValue.FieldName = "ExpectedValue"
        Me.ColD_ExpectedValue.Caption = "القيمة المتوقعة"
        Me.ColD_ExpectedValue.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_ExpectedValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_ExpectedValue.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_ExpectedValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_ExpectedValue.Visible = True
        Me.ColD_ExpectedValue.VisibleIndex = 3
        Me.ColD_ExpectedValue.Width = 110
        Me.ColD_ExpectedValue.MinWidth = 90
        Me.ColD_ExpectedValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColD_ExpectedValue.DisplayFormat.FormatString = "n3"
        '
        'ColD_ExpectedDate
        '
        Me.ColD_ExpectedDate.Name = "ColD_ExpectedDate"
        Me.ColD_ExpectedDate.FieldName = "ExpectedDate"
        Me.ColD_ExpectedDate.Caption = "الموعد المتوقع"
        Me.ColD_ExpectedDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_ExpectedDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_ExpectedDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_ExpectedDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_ExpectedDate.Visible = True
        Me.ColD_ExpectedDate.VisibleIndex = 4
        Me.ColD_ExpectedDate.Width = 130
        Me.ColD_ExpectedDate.MinWidth = 110
        Me.ColD_ExpectedDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColD_ExpectedDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColD_OwnerName
        '
        Me.ColD_OwnerName.Name = "ColD_OwnerName"
        Me.ColD_OwnerName.FieldName = "OwnerName"
        Me.ColD_OwnerName.Caption = "المسؤول"
        Me.ColD_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_OwnerName.Visible = True
        Me.ColD_OwnerName.VisibleIndex = 5
        Me.ColD_OwnerName.Width = 120
        Me.ColD_OwnerName.MinWidth = 90
        Me.DealsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColD_Id, Me.ColD_Name, Me.ColD_StageName, Me.ColD_Status, Me.ColD_ExpectedValue, Me.ColD_ExpectedDate, Me.ColD_OwnerName})
        Me.DealsPage.Controls.Add(Me.DealsGrid)
        '
        'ActivitiesPage
        '
        Me.ActivitiesPage.Name = "ActivitiesPage"
        Me.ActivitiesPage.Text = "المتابعات"
        Me.ActivitiesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabActivitiesSvg"))))
        Me.ActivitiesPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'ActivitiesGrid
        '
        Me.ActivitiesGrid.Name = "ActivitiesGrid"
        Me.ActivitiesGrid.Dock = DockStyle.Fill
        Me.ActivitiesGrid.MainView = Me.ActivitiesView
        Me.ActivitiesGrid.ViewCollection.Add(Me.ActivitiesView)
        '
        'ActivitiesView
        '
        Me.ActivitiesView.Name = "ActivitiesView"
        Me.ActivitiesView.GridControl = Me.ActivitiesGrid
        Me.ActivitiesView.OptionsBehavior.AutoPopulateColumns = False
        Me.ActivitiesView.OptionsBehavior.Editable = False
        Me.ActivitiesView.OptionsView.ShowGroupPanel = False
        Me.ActivitiesView.OptionsView.ShowIndicator = False
        Me.ActivitiesView.OptionsView.ColumnAutoWidth = True
        Me.ActivitiesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ActivitiesView.OptionsCustomization.AllowGroup = False
        '
        'ColA_Id
        '
        Me.ColA_Id.Name = "ColA_Id"
        Me.ColA_Id.FieldName = "ID"
        Me.ColA_Id.Visible = False
        '
        'ColA_Name
        '
        Me.ColA_Name.Name = "ColA_Name"
        Me.ColA_Name.FieldName = "Name"
        Me.ColA_Name.Caption = "الموضوع"
        Me.ColA_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Name.Visible = True
        Me.ColA_Name.VisibleIndex = 0
        Me.ColA_Name.Width = 220
        Me.ColA_Name.MinWidth = 140
        '
        'ColA_TypeName
        '
        Me.ColA_TypeName.Name = "ColA_TypeName"
        Me.ColA_TypeName.FieldName = "ActivityTypeName"
        Me.ColA_TypeName.Caption = "نوع المتابعة"
        Me.ColA_TypeName.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_TypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_TypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_TypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_TypeName.Visible = True
        Me.ColA_TypeName.VisibleIndex = 1
        Me.ColA_TypeName.Width = 110
        Me.ColA_TypeName.MinWidth = 90
        '
        'ColA_DueDate
        '
        Me.ColA_DueDate.Name = "ColA_DueDate"
        Me.ColA_DueDate.FieldName = "DueDate"
        Me.ColA_DueDate.Caption = "الموعد"
        Me.ColA_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_DueDate.Visible = True
        Me.ColA_DueDate.VisibleIndex = 2
        Me.ColA_DueDate.Width = 130
        Me.ColA_DueDate.MinWidth = 110
        Me.ColA_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColA_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColA_Status
        '
        Me.ColA_Status.Name = "ColA_Status"
        Me.ColA_Status.FieldName = "Status"
        Me.ColA_Status.Caption = "الحالة"
        Me.ColA_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Status.Visible = True
        Me.ColA_Status.VisibleIndex = 3
        Me.ColA_Status.Width = 90
        Me.ColA_Status.MinWidth = 80
        '
        'ColA_Result
        '
        Me.ColA_Result.Name = "ColA_Result"
        Me.ColA_Result.FieldName = "Result"
        Me.ColA_Result.Caption = "النتيجة"
        Me.ColA_Result.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_Result.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Result.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_Result.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Result.Visible = True
        Me.ColA_Result.VisibleIndex = 4
        Me.ColA_Result.Width = 200
        Me.ColA_Result.MinWidth = 120
        '
        'ColA_OwnerName
        '
        Me.ColA_OwnerName.Name = "ColA_OwnerName"
        Me.ColA_OwnerName.FieldName = "OwnerName"
        Me.ColA_OwnerName.Caption = "المسؤول"
        Me.ColA_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_OwnerName.Visible = True
        Me.ColA_OwnerName.VisibleIndex = 5
        Me.ColA_OwnerName.Width = 120
        Me.ColA_OwnerName.MinWidth = 90
        '
        'ColA_CheckIn
        '
        Me.ColA_CheckIn.Name = "ColA_CheckIn"
        Me.ColA_CheckIn.FieldName = "CheckInUtc"
        Me.ColA_CheckIn.Caption = "الوصول"
        Me.ColA_CheckIn.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_CheckIn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_CheckIn.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_CheckIn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_CheckIn.Visible = True
        Me.ColA_CheckIn.VisibleIndex = 6
        Me.ColA_CheckIn.Width = 110
        Me.ColA_CheckIn.MinWidth = 90
        Me.ColA_CheckIn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColA_CheckIn.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColA_CheckOut
        '
        Me.ColA_CheckOut.Name = "ColA_CheckOut"
        Me.ColA_CheckOut.FieldName = "CheckOutUtc"
        Me.ColA_CheckOut.Caption = "الانصراف"
        Me.ColA_CheckOut.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_CheckOut.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_CheckOut.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_CheckOut.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_CheckOut.Visible = True
        Me.ColA_CheckOut.VisibleIndex = 7
        Me.ColA_CheckOut.Width = 110
        Me.ColA_CheckOut.MinWidth = 90
        Me.ColA_CheckOut.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColA_CheckOut.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ActivitiesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColA_Id, Me.ColA_Name, Me.ColA_TypeName, Me.ColA_DueDate, Me.ColA_Status, Me.ColA_Result, Me.ColA_OwnerName, Me.ColA_CheckIn, Me.ColA_CheckOut})
        Me.ActivitiesPage.Controls.Add(Me.ActivitiesGrid)
        '
        'CasesPage
        '
        Me.CasesPage.Name = "CasesPage"
        Me.CasesPage.Text = "خدمة العملاء"
        Me.CasesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabCasesSvg"))))
        Me.CasesPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'CasesGrid
        '
        Me.CasesGrid.Name = "CasesGrid"
        Me.CasesGrid.Dock = DockStyle.Fill
        Me.CasesGrid.MainView = Me.CasesView
        Me.CasesGrid.ViewCollection.Add(Me.CasesView)
        '
        'CasesView
        '
        Me.CasesView.Name = "CasesView"
        Me.CasesView.GridControl = Me.CasesGrid
        Me.CasesView.OptionsBehavior.AutoPopulateColumns = False
        Me.CasesView.OptionsBehavior.Editable = False
        Me.CasesView.OptionsView.ShowGroupPanel = False
        Me.CasesView.OptionsView.ShowIndicator = False
        Me.CasesView.OptionsView.ColumnAutoWidth = True
        Me.CasesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.CasesView.OptionsCustomization.AllowGroup = False
        '
        'ColC_Id
        '
        Me.ColC_Id.Name = "ColC_Id"
        Me.ColC_Id.FieldName = "ID"
        Me.ColC_Id.Visible = False
        '
        'ColC_Name
        '
        Me.ColC_Name.Name = "ColC_Name"
        Me.ColC_Name.FieldName = "Name"
        Me.ColC_Name.Caption = "الموضوع"
        Me.ColC_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Name.Visible = True
        Me.ColC_Name.VisibleIndex = 0
        Me.ColC_Name.Width = 220
        Me.ColC_Name.MinWidth = 140
        '
        'ColC_CategoryName
        '
        Me.ColC_CategoryName.Name = "ColC_CategoryName"
        Me.ColC_CategoryName.FieldName = "CategoryName"
        Me.ColC_CategoryName.Caption = "التصنيف"
        Me.ColC_CategoryName.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_CategoryName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_CategoryName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_CategoryName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_CategoryName.Visible = True
        Me.ColC_CategoryName.VisibleIndex = 1
        Me.ColC_CategoryName.Width = 120
        Me.ColC_CategoryName.MinWidth = 90
        '
        'ColC_Priority
        '
        Me.ColC_Priority.Name = "ColC_Priority"
        Me.ColC_Priority.FieldName = "Priority"
        Me.ColC_Priority.Caption = "الأولوية"
        Me.ColC_Priority.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_Priority.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Priority.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_Priority.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Priority.Visible = True
        Me.ColC_Priority.VisibleIndex = 2
        Me.ColC_Priority.Width = 90
        Me.ColC_Priority.MinWidth = 80
        '
        'ColC_Status
        '
        Me.ColC_Status.Name = "ColC_Status"
        Me.ColC_Status.FieldName = "Status"
        Me.ColC_Status.Caption = "الحالة"
        Me.ColC_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Status.Visible = True
        Me.ColC_Status.VisibleIndex = 3
        Me.ColC_Status.Width = 100
        Me.ColC_Status.MinWidth = 80
        '
        'ColC_DueDate
        '
        Me.ColC_DueDate.Name = "ColC_DueDate"
        Me.ColC_DueDate.FieldName = "DueDate"
        Me.ColC_DueDate.Caption = "الاستحقاق"
        Me.ColC_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_DueDate.Visible = True
        Me.ColC_DueDate.VisibleIndex = 4
        Me.ColC_DueDate.Width = 130
        Me.ColC_DueDate.MinWidth = 110
        Me.ColC_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColC_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColC_OwnerName
        '
        Me.ColC_OwnerName.Name = "ColC_OwnerName"
        Me.ColC_OwnerName.FieldName = "OwnerName"
        Me.ColC_OwnerName.Caption = "المسؤول"
        Me.ColC_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_OwnerName.Visible = True
        Me.ColC_OwnerName.VisibleIndex = 5
        Me.ColC_OwnerName.Width = 120
        Me.ColC_OwnerName.MinWidth = 90
        Me.CasesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColC_Id, Me.ColC_Name, Me.ColC_CategoryName, Me.ColC_Priority, Me.ColC_Status, Me.ColC_DueDate, Me.ColC_OwnerName})
        Me.CasesPage.Controls.Add(Me.CasesGrid)
        '
        'ContactsPage
        '
        Me.ContactsPage.Name = "ContactsPage"
        Me.ContactsPage.Text = "جهات الاتصال"
        Me.ContactsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabContactsSvg"))))
        Me.ContactsPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'ContactsGrid
        '
        Me.ContactsGrid.Name = "ContactsGrid"
        Me.ContactsGrid.Dock = DockStyle.Fill
        Me.ContactsGrid.MainView = Me.ContactsView
        Me.ContactsGrid.ViewCollection.Add(Me.ContactsView)
        '
        'ContactsView
        '
        Me.ContactsView.Name = "ContactsView"
        Me.ContactsView.GridControl = Me.ContactsGrid
        Me.ContactsView.OptionsBehavior.AutoPopulateColumns = False
        Me.ContactsView.OptionsBehavior.Editable = False
        Me.ContactsView.OptionsView.ShowGroupPanel = False
        Me.ContactsView.OptionsView.ShowIndicator = False
        Me.ContactsView.OptionsView.ColumnAutoWidth = True
        Me.ContactsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ContactsView.OptionsCustomization.AllowGroup = False
        '
        'ColCT_Id
        '
        Me.ColCT_Id.Name = "ColCT_Id"
        Me.ColCT_Id.FieldName = "ID"
        Me.ColCT_Id.Visible = False
        '
        'ColCT_Name
        '
        Me.ColCT_Name.Name = "ColCT_Name"
        Me.ColCT_Name.FieldName = "Name"
        Me.ColCT_Name.Caption = "الاسم"
        Me.ColCT_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColCT_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCT_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Name.Visible = True
        Me.ColCT_Name.VisibleIndex = 0
        Me.ColCT_Name.Width = 180
        Me.ColCT_Name.MinWidth = 120
        '
        'ColCT_Role
        '
        Me.ColCT_Role.Name = "ColCT_Role"
        Me.ColCT_Role.FieldName = "ContactRole"
        Me.ColCT_Role.Caption = "الصفة"
        Me.ColCT_Role.AppearanceCell.Options.UseTextOptions = True
        Me.ColCT_Role.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Role.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCT_Role.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Role.Visible = True
        Me.ColCT_Role.VisibleIndex = 1
        Me.ColCT_Role.Width = 130
        Me.ColCT_Role.MinWidth = 90
        '
        'ColCT_Phone
        '
        Me.ColCT_Phone.Name = "ColCT_Phone"
        Me.ColCT_Phone.FieldName = "Phone"
        Me.ColCT_Phone.Caption = "الهاتف"
        Me.ColCT_Phone.AppearanceCell.Options.UseTextOptions = True
        Me.ColCT_Phone.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Phone.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCT_Phone.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Phone.Visible = True
        Me.ColCT_Phone.VisibleIndex = 2
        Me.ColCT_Phone.Width = 120
        Me.ColCT_Phone.MinWidth = 100
        '
        'ColCT_WhatsApp
        '
        Me.ColCT_WhatsApp.Name = "ColCT_WhatsApp"
        Me.ColCT_WhatsApp.FieldName = "WhatsApp"
        Me.ColCT_WhatsApp.Caption = "واتساب"
        Me.ColCT_WhatsApp.AppearanceCell.Options.UseTextOptions = True
        Me.ColCT_WhatsApp.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_WhatsApp.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCT_WhatsApp.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_WhatsApp.Visible = True
        Me.ColCT_WhatsApp.VisibleIndex = 3
        Me.ColCT_WhatsApp.Width = 120
        Me.ColCT_WhatsApp.MinWidth = 100
        '
        'ColCT_Consent
        '
        Me.ColCT_Consent.Name = "ColCT_Consent"
        Me.ColCT_Consent.FieldName = "Consent"
        Me.ColCT_Consent.Caption = "حالة التواصل"
        Me.ColCT_Consent.AppearanceCell.Options.UseTextOptions = True
        Me.ColCT_Consent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Consent.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCT_Consent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCT_Consent.Visible = True
        Me.ColCT_Consent.VisibleIndex = 4
        Me.ColCT_Consent.Width = 110
        Me.ColCT_Consent.MinWidth = 90
        '
        'ColCT_ContactId
        '
        Me.ColCT_ContactId.Name = "ColCT_ContactId"
        Me.ColCT_ContactId.FieldName = "ContactId"
        Me.ColCT_ContactId.Visible = False
        Me.ContactsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColCT_Id, Me.ColCT_Name, Me.ColCT_Role, Me.ColCT_Phone, Me.ColCT_WhatsApp, Me.ColCT_Consent, Me.ColCT_ContactId})
        Me.ContactsPage.Controls.Add(Me.ContactsGrid)
        '
        'MessagesPage
        '
        Me.MessagesPage.Name = "MessagesPage"
        Me.MessagesPage.Text = "الرسائل"
        Me.MessagesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabMessagesSvg"))))
        Me.MessagesPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'MessagesGrid
        '
        Me.MessagesGrid.Name = "MessagesGrid"
        Me.MessagesGrid.Dock = DockStyle.Fill
        Me.MessagesGrid.MainView = Me.MessagesView
        Me.MessagesGrid.ViewCollection.Add(Me.MessagesView)
        '
        'MessagesView
        '
        Me.MessagesView.Name = "MessagesView"
        Me.MessagesView.GridControl = Me.MessagesGrid
        Me.MessagesView.OptionsBehavior.AutoPopulateColumns = False
        Me.MessagesView.OptionsBehavior.Editable = False
        Me.MessagesView.OptionsView.ShowGroupPanel = False
        Me.MessagesView.OptionsView.ShowIndicator = False
        Me.MessagesView.OptionsView.ColumnAutoWidth = True
        Me.MessagesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MessagesView.OptionsCustomization.AllowGroup = False
        '
        'ColM_CreatedUtc
        '
        Me.ColM_CreatedUtc.Name = "ColM_CreatedUtc"
        Me.ColM_CreatedUtc.FieldName = "CreatedUtc"
        Me.ColM_CreatedUtc.Caption = "وقت الإرسال"
        Me.ColM_CreatedUtc.AppearanceCell.Options.UseTextOptions = True
        Me.ColM_CreatedUtc.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_CreatedUtc.AppearanceHeader.Options.UseTextOptions = True
        Me.ColM_CreatedUtc.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_CreatedUtc.Visible = True
        Me.ColM_CreatedUtc.VisibleIndex = 0
        Me.ColM_CreatedUtc.Width = 140
        Me.ColM_CreatedUtc.MinWidth = 120
        Me.ColM_CreatedUtc.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColM_CreatedUtc.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColM_Recipient
        '
        Me.ColM_Recipient.Name = "ColM_Recipient"
        Me.ColM_Recipient.FieldName = "Recipient"
        Me.ColM_Recipient.Caption = "المستلم"
        Me.ColM_Recipient.AppearanceCell.Options.UseTextOptions = True
        Me.ColM_Recipient.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_Recipient.AppearanceHeader.Options.UseTextOptions = True
        Me.ColM_Recipient.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_Recipient.Visible = True
        Me.ColM_Recipient.VisibleIndex = 1
        Me.ColM_Recipient.Width = 120
        Me.ColM_Recipient.MinWidth = 100
        '
        'ColM_MessageText
        '
        Me.ColM_MessageText.Name = "ColM_MessageText"
        Me.ColM_MessageText.FieldName = "MessageText"
        Me.ColM_MessageText.Caption = "الرسالة"
        Me.ColM_MessageText.AppearanceCell.Options.UseTextOptions = True
        Me.ColM_MessageText.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_MessageText.AppearanceHeader.Options.UseTextOptions = True
        Me.ColM_MessageText.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_MessageText.Visible = True
        Me.ColM_MessageText.VisibleIndex = 2
        Me.ColM_MessageText.Width = 330
        Me.ColM_MessageText.MinWidth = 160
        '
        'ColM_JobStatus
        '
        Me.ColM_JobStatus.Name = "ColM_JobStatus"
        Me.ColM_JobStatus.FieldName = "JobStatus"
        Me.ColM_JobStatus.Caption = "حالة الإرسال"
        Me.ColM_JobStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColM_JobStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_JobStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColM_JobStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_JobStatus.Visible = True
        Me.ColM_JobStatus.VisibleIndex = 3
        Me.ColM_JobStatus.Width = 100
        Me.ColM_JobStatus.MinWidth = 80
        '
        'ColM_UserMessage
        '
        Me.ColM_UserMessage.Name = "ColM_UserMessage"
        Me.ColM_UserMessage.FieldName = "UserMessage"
        Me.ColM_UserMessage.Caption = "نتيجة المزود"
        Me.ColM_UserMessage.AppearanceCell.Options.UseTextOptions = True
        Me.ColM_UserMessage.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_UserMessage.AppearanceHeader.Options.UseTextOptions = True
        Me.ColM_UserMessage.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColM_UserMessage.Visible = True
        Me.ColM_UserMessage.VisibleIndex = 4
        Me.ColM_UserMessage.Width = 200
        Me.ColM_UserMessage.MinWidth = 120
        Me.MessagesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColM_CreatedUtc, Me.ColM_Recipient, Me.ColM_MessageText, Me.ColM_JobStatus, Me.ColM_UserMessage})
        Me.MessagesPage.Controls.Add(Me.MessagesGrid)
        '
        'DocumentsPage
        '
        Me.DocumentsPage.Name = "DocumentsPage"
        Me.DocumentsPage.Text = "المستندات"
        Me.DocumentsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDocumentsSvg"))))
        Me.DocumentsPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'DocumentsGrid
        '
        Me.DocumentsGrid.Name = "DocumentsGrid"
        Me.DocumentsGrid.Dock = DockStyle.Fill
        Me.DocumentsGrid.MainView = Me.DocumentsView
        Me.DocumentsGrid.ViewCollection.Add(Me.DocumentsView)
        '
        'DocumentsView
        '
        Me.DocumentsView.Name = "DocumentsView"
        Me.DocumentsView.GridControl = Me.DocumentsGrid
        Me.DocumentsView.OptionsBehavior.AutoPopulateColumns = False
        Me.DocumentsView.OptionsBehavior.Editable = False
        Me.DocumentsView.OptionsView.ShowGroupPanel = False
        Me.DocumentsView.OptionsView.ShowIndicator = False
        Me.DocumentsView.OptionsView.ColumnAutoWidth = True
        Me.DocumentsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DocumentsView.OptionsCustomization.AllowGroup = False
        '
        'ColDoc_Id
        '
        Me.ColDoc_Id.Name = "ColDoc_Id"
        Me.ColDoc_Id.FieldName = "ID"
        Me.ColDoc_Id.Visible = False
        '
        'ColDoc_Caption
        '
        Me.ColDoc_Caption.Name = "ColDoc_Caption"
        Me.ColDoc_Caption.FieldName = "Caption"
        Me.ColDoc_Caption.Caption = "المستند"
        Me.ColDoc_Caption.AppearanceCell.Options.UseTextOptions = True
        Me.ColDoc_Caption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_Caption.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDoc_Caption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_Caption.Visible = True
        Me.ColDoc_Caption.VisibleIndex = 0
        Me.ColDoc_Caption.Width = 250
        Me.ColDoc_Caption.MinWidth = 140
        '
        'ColDoc_DatabaseName
        '
        Me.ColDoc_DatabaseName.Name = "ColDoc_DatabaseName"
        Me.ColDoc_DatabaseName.FieldName = "DatabaseName"
        Me.ColDoc_DatabaseName.Caption = "قاعدة البيانات"
        Me.ColDoc_DatabaseName.AppearanceCell.Options.UseTextOptions = True
        Me.ColDoc_DatabaseName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_DatabaseName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDoc_DatabaseName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_DatabaseName.Visible = True
        Me.ColDoc_DatabaseName.VisibleIndex = 1
        Me.ColDoc_DatabaseName.Width = 130
        Me.ColDoc_DatabaseName.MinWidth = 100
        '
        'ColDoc_PeriodLabel
        '
        Me.ColDoc_PeriodLabel.Name = "ColDoc_PeriodLabel"
        Me.ColDoc_PeriodLabel.FieldName = "PeriodLabel"
        Me.ColDoc_PeriodLabel.Caption = "الفترة"
        Me.ColDoc_PeriodLabel.AppearanceCell.Options.UseTextOptions = True
        Me.ColDoc_PeriodLabel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_PeriodLabel.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDoc_PeriodLabel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_PeriodLabel.Visible = True
        Me.ColDoc_PeriodLabel.VisibleIndex = 2
        Me.ColDoc_PeriodLabel.Width = 90
        Me.ColDoc_PeriodLabel.MinWidth = 80
        '
        'ColDoc_CreatedUtc
        '
        Me.ColDoc_CreatedUtc.Name = "ColDoc_CreatedUtc"
        Me.ColDoc_CreatedUtc.FieldName = "CreatedUtc"
        Me.ColDoc_CreatedUtc.Caption = "تاريخ الربط"
        Me.ColDoc_CreatedUtc.AppearanceCell.Options.UseTextOptions = True
        Me.ColDoc_CreatedUtc.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_CreatedUtc.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDoc_CreatedUtc.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDoc_CreatedUtc.Visible = True
        Me.ColDoc_CreatedUtc.VisibleIndex = 3
        Me.ColDoc_CreatedUtc.Width = 140
        Me.ColDoc_CreatedUtc.MinWidth = 120
        Me.ColDoc_CreatedUtc.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColDoc_CreatedUtc.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.DocumentsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColDoc_Id, Me.ColDoc_Caption, Me.ColDoc_DatabaseName, Me.ColDoc_PeriodLabel, Me.ColDoc_CreatedUtc})
        Me.DocumentsPage.Controls.Add(Me.DocumentsGrid)
        '
        'AttachmentsPage
        '
        Me.AttachmentsPage.Name = "AttachmentsPage"
        Me.AttachmentsPage.Text = "المرفقات"
        Me.AttachmentsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabAttachmentsSvg"))))
        Me.AttachmentsPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'Attachments
        '
        Me.Attachments.Name = "Attachments"
        Me.Attachments.Dock = DockStyle.Fill
        Me.AttachmentsPage.Controls.Add(Me.Attachments)
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.OverviewPage, Me.DealsPage, Me.ActivitiesPage, Me.CasesPage, Me.ContactsPage, Me.MessagesPage, Me.DocumentsPage, Me.AttachmentsPage})
        Me.Tabs.SelectedTabPage = Me.OverviewPage
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.Tabs)
        Me.Body.Controls.Add(Me.Commands)
        Me.Body.Controls.Add(Me.PartyGroup)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Top
        Me.Commands.Height = 50
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnActivity
        '
        Me.BtnActivity.Name = "BtnActivity"
        Me.BtnActivity.AccessibleName = "متابعة"
        Me.BtnActivity.Text = "متابعة"
        Me.BtnActivity.ToolTip = "إضافة متابعة جديدة لهذا العميل بموعد ونتيجة"
        Me.BtnActivity.Size = New Size(130, 41)
        Me.BtnActivity.Margin = New Padding(2, 0, 2, 0)
        Me.BtnActivity.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnActivity.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnActivity.Appearance.Options.UseFont = True
        Me.BtnActivity.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnActivitySvg"))))
        Me.BtnActivity.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnActivity.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnDeal
        '
        Me.BtnDeal.Name = "BtnDeal"
        Me.BtnDeal.AccessibleName = "فرصة"
        Me.BtnDeal.Text = "فرصة"
        Me.BtnDeal.ToolTip = "تسجيل فرصة أو استفسار جديد لهذا العميل"
        Me.BtnDeal.Size = New Size(130, 41)
        Me.BtnDeal.Margin = New Padding(2, 0, 2, 0)
        Me.BtnDeal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeal.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnDeal.Appearance.Options.UseFont = True
        Me.BtnDeal.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnDealSvg"))))
        Me.BtnDeal.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnDeal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnCase
        '
        Me.BtnCase.Name = "BtnCase"
        Me.BtnCase.AccessibleName = "طلب خدمة"
        Me.BtnCase.Text = "طلب خدمة"
        Me.BtnCase.ToolTip = "فتح طلب خدمة جديد لهذا العميل"
        Me.BtnCase.Size = New Size(130, 41)
        Me.BtnCase.Margin = New Padding(2, 0, 2, 0)
        Me.BtnCase.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCase.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnCase.Appearance.Options.UseFont = True
        Me.BtnCase.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCaseSvg"))))
        Me.BtnCase.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnCase.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnWhatsApp
        '
        Me.BtnWhatsApp.Name = "BtnWhatsApp"
        Me.BtnWhatsApp.AccessibleName = "واتساب"
        Me.BtnWhatsApp.Text = "واتساب"
        Me.BtnWhatsApp.ToolTip = "تحرير رسالة واتساب لهذا العميل بعد مراجعة المستلم والمحتوى"
        Me.BtnWhatsApp.Size = New Size(130, 41)
        Me.BtnWhatsApp.Margin = New Padding(2, 0, 2, 0)
        Me.BtnWhatsApp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWhatsApp.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnWhatsApp.Appearance.Options.UseFont = True
        Me.BtnWhatsApp.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnWhatsAppSvg"))))
        Me.BtnWhatsApp.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnWhatsApp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnAssign
        '
        Me.BtnAssign.Name = "BtnAssign"
        Me.BtnAssign.AccessibleName = "تكليف"
        Me.BtnAssign.Text = "تكليف"
        Me.BtnAssign.ToolTip = "إنشاء متابعة لمندوب على هذا العميل ويصله تنبيه فورًا — لمديري علاقات العملاء"
        Me.BtnAssign.Size = New Size(130, 41)
        Me.BtnAssign.Margin = New Padding(2, 0, 2, 0)
        Me.BtnAssign.Visible = False
        Me.BtnAssign.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAssign.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnAssign.Appearance.Options.UseFont = True
        Me.BtnAssign.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAssignSvg"))))
        Me.BtnAssign.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnAssign.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnQuotation
        '
        Me.BtnQuotation.Name = "BtnQuotation"
        Me.BtnQuotation.AccessibleName = "عرض سعر"
        Me.BtnQuotation.Text = "عرض سعر"
        Me.BtnQuotation.ToolTip = "إنشاء عرض سعر من الفرصة المحددة في تبويب الفرص"
        Me.BtnQuotation.Size = New Size(130, 41)
        Me.BtnQuotation.Margin = New Padding(2, 0, 2, 0)
        Me.BtnQuotation.Enabled = False
        Me.BtnQuotation.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnQuotation.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnQuotation.Appearance.Options.UseFont = True
        Me.BtnQuotation.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnQuotationSvg"))))
        Me.BtnQuotation.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnQuotation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnPartyCard
        '
        Me.BtnPartyCard.Name = "BtnPartyCard"
        Me.BtnPartyCard.AccessibleName = "بطاقة العميل"
        Me.BtnPartyCard.Text = "بطاقة العميل"
        Me.BtnPartyCard.ToolTip = "فتح البطاقة الموحدة للعميل والمورد في سيلا"
        Me.BtnPartyCard.Size = New Size(130, 41)
        Me.BtnPartyCard.Margin = New Padding(2, 0, 2, 0)
        Me.BtnPartyCard.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPartyCard.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnPartyCard.Appearance.Options.UseFont = True
        Me.BtnPartyCard.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnPartyCardSvg"))))
        Me.BtnPartyCard.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnPartyCard.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnArchive
        '
        Me.BtnArchive.Name = "BtnArchive"
        Me.BtnArchive.AccessibleName = "المرفقات"
        Me.BtnArchive.Text = "المرفقات"
        Me.BtnArchive.ToolTip = "مستندات البطاقة في الأرشيف الإلكتروني"
        Me.BtnArchive.Size = New Size(130, 41)
        Me.BtnArchive.Margin = New Padding(2, 0, 2, 0)
        Me.BtnArchive.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArchive.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnArchive.Appearance.Options.UseFont = True
        Me.BtnArchive.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnArchiveSvg"))))
        Me.BtnArchive.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnArchive.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnLocation
        '
        Me.BtnLocation.Name = "BtnLocation"
        Me.BtnLocation.AccessibleName = "تحديد الموقع"
        Me.BtnLocation.Text = "تحديد الموقع"
        Me.BtnLocation.ToolTip = "تحديد موقع العميل من الإحداثيات أو رابط خرائط جوجل — يخدم إثبات الزيارة وخط السير"
        Me.BtnLocation.Size = New Size(130, 41)
        Me.BtnLocation.Margin = New Padding(2, 0, 2, 0)
        Me.BtnLocation.Visible = False
        Me.BtnLocation.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLocation.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnLocation.Appearance.Options.UseFont = True
        Me.BtnLocation.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnLocationSvg"))))
        Me.BtnLocation.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnLocation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.AccessibleName = "تحديث"
        Me.BtnRefresh.Text = "تحديث"
        Me.BtnRefresh.ToolTip = "إعادة تحميل بيانات ملف العميل (F5)"
        Me.BtnRefresh.Size = New Size(130, 41)
        Me.BtnRefresh.Margin = New Padding(2, 0, 2, 0)
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnRefresh.Appearance.Options.UseFont = True
        Me.BtnRefresh.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnRefreshSvg"))))
        Me.BtnRefresh.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق ملف العميل (Esc)"
        Me.BtnClose.Size = New Size(130, 41)
        Me.BtnClose.Margin = New Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCloseSvg"))))
        Me.BtnClose.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnMore
        '
        Me.BtnMore.Name = "BtnMore"
        Me.BtnMore.AccessibleName = "المزيد"
        Me.BtnMore.Text = "المزيد"
        Me.BtnMore.ToolTip = "عرض سعر، بطاقة العميل، المرفقات، تحديث"
        Me.BtnMore.Size = New Size(130, 41)
        Me.BtnMore.Margin = New Padding(2, 0, 2, 0)
        Me.BtnMore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnMore.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnMore.Appearance.Options.UseFont = True
        Me.BtnMore.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnMoreSvg"))))
        Me.BtnMore.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnMore.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        For Each button As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {Me.BtnQuotation, Me.BtnPartyCard, Me.BtnArchive, Me.BtnLocation, Me.BtnRefresh, Me.BtnClose}
            button.Visible = False
        Next
        Me.BtnActivity.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Default
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnActivity, Me.BtnDeal, Me.BtnCase, Me.BtnWhatsApp, Me.BtnAssign, Me.BtnMore, Me.BtnQuotation, Me.BtnPartyCard, Me.BtnArchive, Me.BtnLocation, Me.BtnRefresh, Me.BtnClose})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "يُجهّز ملف العميل..."
        '
        'FrmCrmCustomerFile
        '
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1230, 700)
        Me.MinimumSize = New Size(1200, 620)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmCustomerFile"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "علاقات العملاء | ملف العميل"
        Me.Commands.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        CType(Me.DocumentsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DocumentsPage.ResumeLayout(False)
        Me.AttachmentsPage.ResumeLayout(False)
        CType(Me.MessagesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessagesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MessagesPage.ResumeLayout(False)
        CType(Me.ContactsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContactsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContactsPage.ResumeLayout(False)
        CType(Me.CasesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CasesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CasesPage.ResumeLayout(False)
        CType(Me.ActivitiesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActivitiesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActivitiesPage.ResumeLayout(False)
        CType(Me.DealsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DealsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DealsPage.ResumeLayout(False)
        CType(Me.OverviewView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OverviewGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OverviewPage.ResumeLayout(False)
        Me.Tabs.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PartyTable.ResumeLayout(False)
        Me.PartyGroup.ResumeLayout(False)
        CType(Me.PartyGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

End Class
