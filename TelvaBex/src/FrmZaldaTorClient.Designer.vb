Partial Class FrmZaldaTorClient
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmZaldaTorClient))
        supportActorImages = New DevExpress.Utils.SvgImageCollection(components)
        lblTitle = New DevExpress.XtraEditors.LabelControl()
        lblHeaderDescription = New DevExpress.XtraEditors.LabelControl()
        SupportHeaderLayout = New TableLayoutPanel()
        lblConnectionState = New DevExpress.XtraEditors.LabelControl()
        lblCompanyValue = New DevExpress.XtraEditors.LabelControl()
        tabsSupport = New DevExpress.XtraTab.XtraTabControl()
        tabNewRequest = New DevExpress.XtraTab.XtraTabPage()
        NewRequestSplit = New DevExpress.XtraEditors.SplitContainerControl()
        NewRequestLayout = New TableLayoutPanel()
        btnAdditionalOptions = New DevExpress.XtraEditors.SimpleButton()
        RequesterGroup = New DevExpress.XtraEditors.GroupControl()
        RequesterLayout = New TableLayoutPanel()
        lblRequesterName = New DevExpress.XtraEditors.LabelControl()
        txtRequesterName = New DevExpress.XtraEditors.TextEdit()
        lblRequesterContact = New DevExpress.XtraEditors.LabelControl()
        txtRequesterContact = New DevExpress.XtraEditors.TextEdit()
        ProblemGroup = New DevExpress.XtraEditors.GroupControl()
        ProblemLayout = New TableLayoutPanel()
        lblSubject = New DevExpress.XtraEditors.LabelControl()
        txtSubject = New DevExpress.XtraEditors.TextEdit()
        lblCategory = New DevExpress.XtraEditors.LabelControl()
        cmbCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        lblPriority = New DevExpress.XtraEditors.LabelControl()
        cmbPriority = New DevExpress.XtraEditors.ComboBoxEdit()
        lblDepartment = New DevExpress.XtraEditors.LabelControl()
        txtDepartment = New DevExpress.XtraEditors.TextEdit()
        lblDescription = New DevExpress.XtraEditors.LabelControl()
        memoDescription = New DevExpress.XtraEditors.MemoEdit()
        ProblemRecordingGroup = New DevExpress.XtraEditors.GroupControl()
        ProblemRecordingLayout = New TableLayoutPanel()
        ProblemRecordingCommands = New FlowLayoutPanel()
        BtnProblemRecord = New DevExpress.XtraEditors.SimpleButton()
        BtnProblemStop = New DevExpress.XtraEditors.SimpleButton()
        BtnProblemExport = New DevExpress.XtraEditors.SimpleButton()
        BtnProblemDetails = New DevExpress.XtraEditors.SimpleButton()
        ChAttachBackup = New DevExpress.XtraEditors.CheckEdit()
        LblProblemRecording = New DevExpress.XtraEditors.LabelControl()
        StagedAttachmentsGroup = New DevExpress.XtraEditors.GroupControl()
        StagedAttachmentsLayout = New TableLayoutPanel()
        StagedAttachmentCommandsLayout = New TableLayoutPanel()
        lblStagedAttachments = New DevExpress.XtraEditors.LabelControl()
        cmbStagedAttachmentKind = New DevExpress.XtraEditors.ComboBoxEdit()
        StagedAttachmentButtons = New FlowLayoutPanel()
        btnStageAttachment = New DevExpress.XtraEditors.SimpleButton()
        btnStageVoice = New DevExpress.XtraEditors.SimpleButton()
        btnPreviewStagedAttachment = New DevExpress.XtraEditors.SimpleButton()
        btnRemoveStagedAttachment = New DevExpress.XtraEditors.SimpleButton()
        NewRequestVoiceStateHost = New TableLayoutPanel()
        lblNewRequestVoiceRecordingState = New DevExpress.XtraEditors.LabelControl()
        btnRetryNewRequestVoice = New DevExpress.XtraEditors.SimpleButton()
        btnDiscardNewRequestVoice = New DevExpress.XtraEditors.SimpleButton()
        gridStagedAttachments = New DevExpress.XtraGrid.GridControl()
        viewStagedAttachments = New DevExpress.XtraGrid.Views.Grid.GridView()
        colStagedFileName = New DevExpress.XtraGrid.Columns.GridColumn()
        colStagedKind = New DevExpress.XtraGrid.Columns.GridColumn()
        colStagedSize = New DevExpress.XtraGrid.Columns.GridColumn()
        tabHistory = New DevExpress.XtraTab.XtraTabPage()
        HistoryWorkspaceLayout = New DevExpress.XtraEditors.SplitContainerControl()
        TicketListGroup = New DevExpress.XtraEditors.GroupControl()
        gridTickets = New DevExpress.XtraGrid.GridControl()
        viewTickets = New DevExpress.XtraGrid.Views.Grid.GridView()
        colTicketId = New DevExpress.XtraGrid.Columns.GridColumn()
        colTicketNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        colTicketSubject = New DevExpress.XtraGrid.Columns.GridColumn()
        colTicketCompany = New DevExpress.XtraGrid.Columns.GridColumn()
        colTicketStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        ConversationGroup = New DevExpress.XtraEditors.GroupControl()
        HistoryDetailTabs = New DevExpress.XtraTab.XtraTabControl()
        tabConversation = New DevExpress.XtraTab.XtraTabPage()
        tabAttachments = New DevExpress.XtraTab.XtraTabPage()
        ConversationLayout = New TableLayoutPanel()
        ConversationHeaderLayout = New TableLayoutPanel()
        lblSelectedTicket = New DevExpress.XtraEditors.LabelControl()
        lblSelectedSubject = New DevExpress.XtraEditors.LabelControl()
        lblSelectedStatus = New DevExpress.XtraEditors.LabelControl()
        lblSelectedContext = New DevExpress.XtraEditors.LabelControl()
        ConversationContextActionsLayout = New TableLayoutPanel()
        btnApprove = New DevExpress.XtraEditors.SimpleButton()
        btnReject = New DevExpress.XtraEditors.SimpleButton()
        btnResolved = New DevExpress.XtraEditors.SimpleButton()
        btnDispute = New DevExpress.XtraEditors.SimpleButton()
        gridConversation = New DevExpress.XtraGrid.GridControl()
        viewConversation = New DevExpress.XtraGrid.Views.Items.ItemsView()
        colConversationActorIcon = New DevExpress.XtraGrid.Columns.GridColumn()
        colConversationActorName = New DevExpress.XtraGrid.Columns.GridColumn()
        colConversationCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        colConversationMessage = New DevExpress.XtraGrid.Columns.GridColumn()
        colConversationTime = New DevExpress.XtraGrid.Columns.GridColumn()
        conversationPictureEdit = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        conversationMessageMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        btnUnreadMessages = New DevExpress.XtraEditors.SimpleButton()
        ConversationComposerLayout = New TableLayoutPanel()
        txtCustomerResponse = New DevExpress.XtraEditors.MemoEdit()
        ConversationVoiceStateHost = New TableLayoutPanel()
        lblVoiceRecordingState = New DevExpress.XtraEditors.LabelControl()
        btnRetryVoice = New DevExpress.XtraEditors.SimpleButton()
        btnDiscardVoice = New DevExpress.XtraEditors.SimpleButton()
        btnVoiceMessage = New DevExpress.XtraEditors.SimpleButton()
        btnAddMessage = New DevExpress.XtraEditors.SimpleButton()
        AttachmentGroup = New DevExpress.XtraEditors.GroupControl()
        AttachmentLayout = New TableLayoutPanel()
        AttachmentCommandsLayout = New TableLayoutPanel()
        cmbAttachmentKind = New DevExpress.XtraEditors.ComboBoxEdit()
        AttachmentButtonsFlow = New FlowLayoutPanel()
        btnAttachmentAdd = New DevExpress.XtraEditors.SimpleButton()
        btnAttachmentOpen = New DevExpress.XtraEditors.SimpleButton()
        btnAttachmentSave = New DevExpress.XtraEditors.SimpleButton()
        gridAttachments = New DevExpress.XtraGrid.GridControl()
        viewAttachments = New DevExpress.XtraGrid.Views.Grid.GridView()
        colAttId = New DevExpress.XtraGrid.Columns.GridColumn()
        colAttFileName = New DevExpress.XtraGrid.Columns.GridColumn()
        colAttKind = New DevExpress.XtraGrid.Columns.GridColumn()
        colAttSize = New DevExpress.XtraGrid.Columns.GridColumn()
        colAttCreated = New DevExpress.XtraGrid.Columns.GridColumn()
        Commands = New TableLayoutPanel()
        lblSupportStatus = New DevExpress.XtraEditors.LabelControl()
        btnSubmit = New DevExpress.XtraEditors.SimpleButton()
        btnRefresh = New DevExpress.XtraEditors.SimpleButton()
        BtnCollectedLog = New DevExpress.XtraEditors.SimpleButton()
        ProblemStateTimer = New Timer(components)
        CType(supportActorImages, ComponentModel.ISupportInitialize).BeginInit()
        SupportHeaderLayout.SuspendLayout()
        CType(tabsSupport, ComponentModel.ISupportInitialize).BeginInit()
        tabsSupport.SuspendLayout()
        tabNewRequest.SuspendLayout()
        CType(NewRequestSplit, ComponentModel.ISupportInitialize).BeginInit()
        CType(NewRequestSplit.Panel1, ComponentModel.ISupportInitialize).BeginInit()
        CType(NewRequestSplit.Panel2, ComponentModel.ISupportInitialize).BeginInit()
        NewRequestSplit.SuspendLayout()
        NewRequestLayout.SuspendLayout()
        CType(RequesterGroup, ComponentModel.ISupportInitialize).BeginInit()
        RequesterGroup.SuspendLayout()
        RequesterLayout.SuspendLayout()
        CType(txtRequesterName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(txtRequesterContact.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProblemGroup, ComponentModel.ISupportInitialize).BeginInit()
        ProblemGroup.SuspendLayout()
        ProblemLayout.SuspendLayout()
        CType(txtSubject.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(cmbCategory.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(cmbPriority.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(txtDepartment.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(memoDescription.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProblemRecordingGroup, ComponentModel.ISupportInitialize).BeginInit()
        ProblemRecordingGroup.SuspendLayout()
        ProblemRecordingLayout.SuspendLayout()
        ProblemRecordingCommands.SuspendLayout()
        CType(ChAttachBackup.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(StagedAttachmentsGroup, ComponentModel.ISupportInitialize).BeginInit()
        StagedAttachmentsGroup.SuspendLayout()
        StagedAttachmentsLayout.SuspendLayout()
        StagedAttachmentCommandsLayout.SuspendLayout()
        CType(cmbStagedAttachmentKind.Properties, ComponentModel.ISupportInitialize).BeginInit()
        StagedAttachmentButtons.SuspendLayout()
        NewRequestVoiceStateHost.SuspendLayout()
        CType(gridStagedAttachments, ComponentModel.ISupportInitialize).BeginInit()
        CType(viewStagedAttachments, ComponentModel.ISupportInitialize).BeginInit()
        tabHistory.SuspendLayout()
        CType(HistoryWorkspaceLayout, ComponentModel.ISupportInitialize).BeginInit()
        CType(HistoryWorkspaceLayout.Panel1, ComponentModel.ISupportInitialize).BeginInit()
        CType(HistoryWorkspaceLayout.Panel2, ComponentModel.ISupportInitialize).BeginInit()
        HistoryWorkspaceLayout.SuspendLayout()
        CType(TicketListGroup, ComponentModel.ISupportInitialize).BeginInit()
        TicketListGroup.SuspendLayout()
        CType(gridTickets, ComponentModel.ISupportInitialize).BeginInit()
        CType(viewTickets, ComponentModel.ISupportInitialize).BeginInit()
        CType(ConversationGroup, ComponentModel.ISupportInitialize).BeginInit()
        ConversationGroup.SuspendLayout()
        CType(HistoryDetailTabs, ComponentModel.ISupportInitialize).BeginInit()
        HistoryDetailTabs.SuspendLayout()
        tabConversation.SuspendLayout()
        tabAttachments.SuspendLayout()
        ConversationLayout.SuspendLayout()
        ConversationHeaderLayout.SuspendLayout()
        ConversationContextActionsLayout.SuspendLayout()
        CType(gridConversation, ComponentModel.ISupportInitialize).BeginInit()
        CType(viewConversation, ComponentModel.ISupportInitialize).BeginInit()
        CType(conversationPictureEdit, ComponentModel.ISupportInitialize).BeginInit()
        CType(conversationMessageMemo, ComponentModel.ISupportInitialize).BeginInit()
        ConversationComposerLayout.SuspendLayout()
        CType(txtCustomerResponse.Properties, ComponentModel.ISupportInitialize).BeginInit()
        ConversationVoiceStateHost.SuspendLayout()
        CType(AttachmentGroup, ComponentModel.ISupportInitialize).BeginInit()
        AttachmentGroup.SuspendLayout()
        AttachmentLayout.SuspendLayout()
        AttachmentCommandsLayout.SuspendLayout()
        CType(cmbAttachmentKind.Properties, ComponentModel.ISupportInitialize).BeginInit()
        AttachmentButtonsFlow.SuspendLayout()
        CType(gridAttachments, ComponentModel.ISupportInitialize).BeginInit()
        CType(viewAttachments, ComponentModel.ISupportInitialize).BeginInit()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' supportActorImages
        ' 
        supportActorImages.Add("client", LoadSvg(resources, "SupportActorClientSvg"))
        supportActorImages.Add("agent", LoadSvg(resources, "SupportHeaderSvg"))
        supportActorImages.Add("system", LoadSvg(resources, "SupportHeaderSvg"))
        supportActorImages.ImageSize = New Size(32, 32)
        ' 
        ' lblTitle
        ' 
        lblTitle.Name = "lblTitle"
        lblTitle.Dock = DockStyle.Top
        lblTitle.Height = 34
        lblTitle.Padding = New Padding(10, 6, 10, 0)
        lblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblTitle.Appearance.Font = New Font("Segoe UI", 11.0F, FontStyle.Bold)
        lblTitle.Appearance.Options.UseFont = True
        lblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblTitle.Appearance.Options.UseTextOptions = True
        lblTitle.Text = "الدعم الفني لسِـيلا"
        ' 
        ' lblHeaderDescription
        ' 
        lblHeaderDescription.Name = "lblHeaderDescription"
        lblHeaderDescription.Dock = DockStyle.Top
        lblHeaderDescription.Height = 26
        lblHeaderDescription.Padding = New Padding(10, 0, 10, 4)
        lblHeaderDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblHeaderDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblHeaderDescription.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        lblHeaderDescription.Appearance.Options.UseTextOptions = True
        lblHeaderDescription.Text = "اكتب طلبك وأرفق ما يوضح المشكلة، ثم تابع الرد والمحادثة من «طلباتي»."
        ' 
        ' SupportHeaderLayout
        ' 
        SupportHeaderLayout.Name = "SupportHeaderLayout"
        SupportHeaderLayout.Dock = DockStyle.Top
        SupportHeaderLayout.Height = 26
        SupportHeaderLayout.Padding = New Padding(6, 0, 6, 0)
        SupportHeaderLayout.ColumnCount = 2
        SupportHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        SupportHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        SupportHeaderLayout.RowCount = 1
        SupportHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        SupportHeaderLayout.Controls.Add(lblConnectionState, 0, 0)
        SupportHeaderLayout.Controls.Add(lblCompanyValue, 1, 0)
        ' 
        ' lblConnectionState
        ' 
        lblConnectionState.Name = "lblConnectionState"
        lblConnectionState.Dock = DockStyle.Fill
        lblConnectionState.Margin = New Padding(4, 0, 4, 0)
        lblConnectionState.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblConnectionState.Appearance.Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        lblConnectionState.Appearance.Options.UseFont = True
        lblConnectionState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        lblConnectionState.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblConnectionState.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        lblConnectionState.Appearance.Options.UseTextOptions = True
        lblConnectionState.Text = "جاري تجهيز قناة الدعم..."
        ' 
        ' lblCompanyValue
        ' 
        lblCompanyValue.Name = "lblCompanyValue"
        lblCompanyValue.Dock = DockStyle.Fill
        lblCompanyValue.Margin = New Padding(4, 0, 4, 0)
        lblCompanyValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblCompanyValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        lblCompanyValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblCompanyValue.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        lblCompanyValue.Appearance.Options.UseTextOptions = True
        lblCompanyValue.Text = "بدون شركة محلية محددة"
        ' 
        ' tabsSupport
        ' 
        tabsSupport.Name = "tabsSupport"
        tabsSupport.Dock = DockStyle.Fill
        tabsSupport.Padding = New Padding(6, 0, 6, 0)
        tabsSupport.AppearancePage.Header.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        tabsSupport.AppearancePage.Header.Options.UseFont = True
        tabsSupport.AppearancePage.HeaderActive.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        tabsSupport.AppearancePage.HeaderActive.Options.UseFont = True
        tabsSupport.RightToLeftLayout = DevExpress.Utils.DefaultBoolean.True
        tabsSupport.TabIndex = 0
        tabsSupport.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {tabNewRequest, tabHistory})
        tabsSupport.SelectedTabPage = tabNewRequest
        ' 
        ' tabNewRequest
        ' 
        ConfigurePage(tabNewRequest, "tabNewRequest", "طلب جديد", "TabNewRequestSvg", resources)
        ' 
        ' tabHistory
        ' 
        ConfigurePage(tabHistory, "tabHistory", "طلباتي", "TabHistorySvg", resources)
        ' 
        ' NewRequestSplit
        ' 
        tabNewRequest.Controls.Add(NewRequestSplit)
        tabHistory.Controls.Add(HistoryWorkspaceLayout)
        NewRequestSplit.Name = "NewRequestSplit"
        NewRequestSplit.Dock = DockStyle.Fill
        NewRequestSplit.Horizontal = False
        NewRequestSplit.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        NewRequestSplit.CollapsePanel = DevExpress.XtraEditors.SplitCollapsePanel.None
        NewRequestSplit.ShowSplitGlyph = DevExpress.Utils.DefaultBoolean.False
        NewRequestSplit.Panel1.MinSize = 260
        NewRequestSplit.Panel1.AutoScroll = True
        NewRequestSplit.Panel2.MinSize = 190
        NewRequestSplit.SplitterPosition = 300
        NewRequestSplit.Panel1.Controls.Add(NewRequestLayout)
        NewRequestSplit.Panel2.Controls.Add(StagedAttachmentsGroup)
        NewRequestSplit.Size = New Size(1200, 600)
        ' 
        ' NewRequestLayout
        ' 
        NewRequestLayout.Name = "NewRequestLayout"
        NewRequestLayout.Dock = DockStyle.Fill
        NewRequestLayout.MinimumSize = New Size(0, 260)
        NewRequestLayout.ColumnCount = 1
        NewRequestLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        NewRequestLayout.RowCount = 4
        NewRequestLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 45.0F))
        NewRequestLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 0.0F))
        NewRequestLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        NewRequestLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 90.0F))
        NewRequestLayout.Controls.Add(btnAdditionalOptions, 0, 0)
        NewRequestLayout.Controls.Add(RequesterGroup, 0, 1)
        NewRequestLayout.Controls.Add(ProblemGroup, 0, 2)
        NewRequestLayout.Controls.Add(ProblemRecordingGroup, 0, 3)
        ' 
        ' btnAdditionalOptions
        ' 
        ConfigureCommand(btnAdditionalOptions, "btnAdditionalOptions", "خيارات إضافية", "عرض رقم التواصل والتصنيف والأولوية عند الحاجة", "OptionsSvg", resources, 210)
        btnAdditionalOptions.Anchor = AnchorStyles.Left
        ' 
        ' RequesterGroup
        ' 
        RequesterGroup.Visible = False
        ConfigureGroup(RequesterGroup, "RequesterGroup", "خيارات إضافية")
        RequesterGroup.Controls.Add(RequesterLayout)
        ConfigureEditorGrid(RequesterLayout, "RequesterLayout", 3)
        RequesterLayout.RowStyles(2).Height = 45.0F
        RequesterLayout.Controls.Add(ChAttachBackup, 0, 2)
        RequesterLayout.SetColumnSpan(ChAttachBackup, 2)
        RequesterLayout.Controls.Add(BtnProblemDetails, 2, 2)
        RequesterLayout.SetColumnSpan(BtnProblemDetails, 2)
        RequesterLayout.Controls.Add(lblCategory, 0, 0)
        RequesterLayout.Controls.Add(cmbCategory, 1, 0)
        RequesterLayout.Controls.Add(lblPriority, 2, 0)
        RequesterLayout.Controls.Add(cmbPriority, 3, 0)
        RequesterLayout.Controls.Add(lblRequesterContact, 0, 1)
        RequesterLayout.Controls.Add(txtRequesterContact, 1, 1)
        RequesterLayout.SetColumnSpan(txtRequesterContact, 3)
        RequesterGroup.Controls.AddRange(New Control() {lblRequesterName, txtRequesterName, lblDepartment, txtDepartment})
        lblRequesterName.Visible = False
        txtRequesterName.Visible = False
        lblDepartment.Visible = False
        txtDepartment.Visible = False
        ConfigureCaption(lblRequesterName, "lblRequesterName", "اسم الموظف :")
        '
        ' lblRequesterContact
        ' 
        ConfigureCaption(lblRequesterContact, "lblRequesterContact", "رقم التواصل :")
        ' 
        ' txtRequesterName
        ' 
        ConfigureEditor(txtRequesterName, "txtRequesterName", 0)
        '
        ' txtRequesterContact
        ' 
        ConfigureEditor(txtRequesterContact, "txtRequesterContact", 1)
        ' 
        ' ProblemGroup
        ' 
        ConfigureGroup(ProblemGroup, "ProblemGroup", "ما المشكلة؟")
        ProblemGroup.Controls.Add(ProblemLayout)
        ConfigureEditorGrid(ProblemLayout, "ProblemLayout", 2)
        ProblemLayout.RowStyles(1).SizeType = SizeType.Percent
        ProblemLayout.RowStyles(1).Height = 100.0F
        ProblemLayout.Controls.Add(lblSubject, 0, 0)
        ProblemLayout.Controls.Add(txtSubject, 1, 0)
        ProblemLayout.SetColumnSpan(txtSubject, 3)
        ProblemLayout.Controls.Add(lblDescription, 0, 1)
        ProblemLayout.Controls.Add(memoDescription, 1, 1)
        ProblemLayout.SetColumnSpan(memoDescription, 3)
        ' 
        ' lblSubject
        ' 
        ConfigureCaption(lblSubject, "lblSubject", "عنوان المشكلة :")
        ' 
        ' lblCategory
        ' 
        ConfigureCaption(lblCategory, "lblCategory", "التصنيف :")
        ' 
        ' lblPriority
        ' 
        ConfigureCaption(lblPriority, "lblPriority", "الأولوية :")
        ' 
        ' lblDepartment
        ' 
        ConfigureCaption(lblDepartment, "lblDepartment", "القسم (اختياري) :")
        ' 
        ' lblDescription
        ' 
        ConfigureCaption(lblDescription, "lblDescription", "وصف المشكلة :")
        lblDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        lblDescription.Padding = New Padding(0, 6, 0, 0)
        ' 
        ' txtSubject
        ' 
        ConfigureEditor(txtSubject, "txtSubject", 0)
        txtSubject.Properties.NullValuePrompt = "يمكن تركه فارغًا؛ يُؤخذ من أول سطر في الوصف"
        ' 
        ' cmbCategory
        ' 
        ConfigureEditor(cmbCategory, "cmbCategory", 3)
        cmbCategory.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        cmbCategory.Properties.Items.AddRange(New Object() {"عام", "الحسابات", "المخزون", "التفعيل", "تقني"})
        cmbCategory.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ' 
        ' cmbPriority
        ' 
        ConfigureEditor(cmbPriority, "cmbPriority", 4)
        cmbPriority.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        cmbPriority.Properties.Items.AddRange(New Object() {"عادي", "عاجل", "حرج"})
        cmbPriority.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ' 
        ' txtDepartment
        ' 
        ConfigureEditor(txtDepartment, "txtDepartment", 5)
        ' 
        ' memoDescription
        ' 
        ConfigureEditor(memoDescription, "memoDescription", 6)
        memoDescription.EnterMoveNextControl = False
        memoDescription.Properties.AcceptsReturn = True
        memoDescription.Properties.AcceptsTab = False
        memoDescription.Properties.NullValuePrompt = "اشرح ما حدث، وما الذي كنت تتوقعه، وأي رسالة ظهرت لك..."
        memoDescription.Properties.ScrollBars = ScrollBars.Vertical
        memoDescription.Properties.WordWrap = True
        ' 
        ' ProblemRecordingGroup
        ' 
        ConfigureGroup(ProblemRecordingGroup, "ProblemRecordingGroup", "سجّل ما حدث (اختياري)")
        ProblemRecordingGroup.Controls.Add(ProblemRecordingLayout)
        ' 
        ' ProblemRecordingLayout
        ' 
        ProblemRecordingLayout.Name = "ProblemRecordingLayout"
        ProblemRecordingLayout.Dock = DockStyle.Fill
        ProblemRecordingLayout.Padding = New Padding(4, 1, 4, 1)
        ProblemRecordingLayout.ColumnCount = 2
        ProblemRecordingLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 344.0F))
        ProblemRecordingLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ProblemRecordingLayout.RowCount = 2
        ProblemRecordingLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ProblemRecordingLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ProblemRecordingLayout.Controls.Add(ProblemRecordingCommands, 0, 0)
        ProblemRecordingLayout.SetRowSpan(ProblemRecordingCommands, 2)
        ProblemRecordingLayout.Controls.Add(LblProblemRecording, 1, 0)
        ProblemRecordingLayout.SetRowSpan(LblProblemRecording, 2)
        ConfigureRail(ProblemRecordingCommands, "ProblemRecordingCommands")
        ProblemRecordingCommands.Controls.AddRange(New Control() {BtnProblemRecord, BtnProblemExport})
        ConfigureCommand(BtnProblemRecord, "BtnProblemRecord", "بدء التسجيل", "ابدأ تسجيل خطوات المشكلة لمدة 30 دقيقة مع لقطات الأخطاء تلقائيًا. يعمل التسجيل حتى دون اتصال بالدعم.", "RecordSvg", resources, 164)
        ConfigureCommand(BtnProblemStop, "BtnProblemStop", "إيقاف", "إيقاف تسجيل خطوات المشكلة", "StopSvg", resources, 164)
        ConfigureCommand(BtnProblemExport, "BtnProblemExport", "إرفاق التسجيل", "يجمع السجل واللقطات ومرفقات الطلب في ملف واحد ويرفقه بهذا الطلب لتراجعه قبل الإرسال", "ExportSvg", resources, 164)
        ConfigureCommand(BtnProblemDetails, "BtnProblemDetails", "تفاصيل آخر مشكلة", "عرض التفاصيل الآمنة لآخر مشكلة اتصال ونسخها أو فتح ملفها", "DetailsSvg", resources, 164)
        BtnProblemStop.Enabled = False
        BtnProblemStop.Visible = False
        BtnProblemDetails.Enabled = False
        BtnProblemDetails.Visible = False
        ' 
        ' ChAttachBackup
        ' 
        ChAttachBackup.Name = "ChAttachBackup"
        ChAttachBackup.Dock = DockStyle.Fill
        ChAttachBackup.Margin = New Padding(6, 0, 4, 0)
        ChAttachBackup.Properties.Caption = "أرفق نسخة من القاعدة"
        ChAttachBackup.Properties.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        ChAttachBackup.Properties.Appearance.Options.UseTextOptions = True
        ChAttachBackup.ToolTip = "عند الإرسال يُرفع نسخة احتياطية من قاعدة الشركة المفتوحة إلى خادم سيلا مع هذا الطلب. يظهر هذا الخيار للتثبيت المحلي المفعّل فقط."
        ChAttachBackup.Checked = False
        ChAttachBackup.Visible = False
        ' 
        ' LblProblemRecording
        ' 
        LblProblemRecording.Name = "LblProblemRecording"
        LblProblemRecording.Dock = DockStyle.Fill
        LblProblemRecording.Margin = New Padding(8, 0, 6, 0)
        LblProblemRecording.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LblProblemRecording.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        LblProblemRecording.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblProblemRecording.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        LblProblemRecording.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblProblemRecording.Appearance.Options.UseTextOptions = True
        LblProblemRecording.Text = "التسجيل متوقف"
        ' 
        ' ProblemStateTimer
        ' 
        ProblemStateTimer.Interval = 2000
        ProblemStateTimer.Enabled = True
        ' 
        ' StagedAttachmentsGroup
        ' 
        ConfigureGroup(StagedAttachmentsGroup, "StagedAttachmentsGroup", "مرفقات الطلب")
        StagedAttachmentsGroup.Dock = DockStyle.Fill
        StagedAttachmentsGroup.Controls.Add(StagedAttachmentsLayout)
        StagedAttachmentsToggle = CreateAttachmentsToggle(StagedAttachmentsGroup, resources)
        ' 
        ' StagedAttachmentsLayout
        ' 
        StagedAttachmentsLayout.Name = "StagedAttachmentsLayout"
        StagedAttachmentsLayout.Dock = DockStyle.Fill
        StagedAttachmentsLayout.Padding = New Padding(4, 0, 4, 2)
        StagedAttachmentsLayout.ColumnCount = 1
        StagedAttachmentsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        StagedAttachmentsLayout.RowCount = 2
        StagedAttachmentsLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 47.0F))
        StagedAttachmentsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        StagedAttachmentsLayout.Controls.Add(StagedAttachmentCommandsLayout, 0, 0)
        StagedAttachmentsLayout.Controls.Add(gridStagedAttachments, 0, 1)
        ' 
        ' StagedAttachmentCommandsLayout
        ' 
        StagedAttachmentCommandsLayout.Name = "StagedAttachmentCommandsLayout"
        StagedAttachmentCommandsLayout.Dock = DockStyle.Fill
        StagedAttachmentCommandsLayout.Margin = New Padding(0)
        StagedAttachmentCommandsLayout.ColumnCount = 4
        StagedAttachmentCommandsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0.0F))
        StagedAttachmentCommandsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0.0F))
        StagedAttachmentCommandsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        StagedAttachmentCommandsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 200.0F))
        StagedAttachmentCommandsLayout.RowCount = 1
        StagedAttachmentCommandsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        StagedAttachmentCommandsLayout.Controls.Add(lblStagedAttachments, 0, 0)
        StagedAttachmentCommandsLayout.Controls.Add(cmbStagedAttachmentKind, 1, 0)
        StagedAttachmentCommandsLayout.Controls.Add(StagedAttachmentButtons, 2, 0)
        StagedAttachmentCommandsLayout.Controls.Add(NewRequestVoiceStateHost, 3, 0)
        lblStagedAttachments.Visible = False
        cmbStagedAttachmentKind.Visible = False
        ConfigureCaption(lblStagedAttachments, "lblStagedAttachments", "نوع المرفق :")
        ConfigureEditor(cmbStagedAttachmentKind, "cmbStagedAttachmentKind", 7)
        cmbStagedAttachmentKind.Margin = New Padding(3, 10, 3, 10)
        cmbStagedAttachmentKind.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        cmbStagedAttachmentKind.Properties.Items.AddRange(New Object() {"إثبات مشكلة", "مستند آخر"})
        cmbStagedAttachmentKind.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ' 
        ' StagedAttachmentButtons
        ' 
        ConfigureRail(StagedAttachmentButtons, "StagedAttachmentButtons")
        StagedAttachmentButtons.Controls.AddRange(New Control() {btnStageAttachment, btnStageVoice, btnPreviewStagedAttachment, btnRemoveStagedAttachment})
        ' 
        ' btnStageAttachment
        ' 
        ConfigureCommand(btnStageAttachment, "btnStageAttachment", "إضافة مرفق", "إضافة مرفق للطلب (Alt+A)", "AttachSvg", resources, 116)
        ConfigureCommand(btnStageVoice, "btnStageVoice", "تسجيل صوتي", "تسجيل رسالة صوتية للطلب", "VoiceSvg", resources, 116)
        ' 
        ' btnPreviewStagedAttachment
        ' 
        ConfigureCommand(btnPreviewStagedAttachment, "btnPreviewStagedAttachment", "معاينة", "معاينة أو تشغيل المرفق المحدد", "PreviewSvg", resources, 116)
        ' 
        ' btnRemoveStagedAttachment
        ' 
        ConfigureCommand(btnRemoveStagedAttachment, "btnRemoveStagedAttachment", "إزالة", "إزالة المرفق المحدد من الطلب", "RemoveSvg", resources, 116)
        ' 
        ' NewRequestVoiceStateHost
        ' 
        NewRequestVoiceStateHost.Name = "NewRequestVoiceStateHost"
        NewRequestVoiceStateHost.Dock = DockStyle.Fill
        NewRequestVoiceStateHost.Margin = New Padding(2, 4, 2, 4)
        NewRequestVoiceStateHost.RightToLeft = RightToLeft.No
        NewRequestVoiceStateHost.ColumnCount = 3
        NewRequestVoiceStateHost.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        NewRequestVoiceStateHost.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        NewRequestVoiceStateHost.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        NewRequestVoiceStateHost.RowCount = 1
        NewRequestVoiceStateHost.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        NewRequestVoiceStateHost.Controls.Add(lblNewRequestVoiceRecordingState, 0, 0)
        NewRequestVoiceStateHost.Controls.Add(btnRetryNewRequestVoice, 1, 0)
        NewRequestVoiceStateHost.Controls.Add(btnDiscardNewRequestVoice, 2, 0)
        ConfigureVoiceState(lblNewRequestVoiceRecordingState, "lblNewRequestVoiceRecordingState")
        ConfigureVoiceRetry(btnRetryNewRequestVoice, "btnRetryNewRequestVoice", "↻", "إعادة إرسال التسجيل")
        ConfigureVoiceRetry(btnDiscardNewRequestVoice, "btnDiscardNewRequestVoice", "×", "حذف التسجيل")
        ' 
        ' gridStagedAttachments
        ' 
        gridStagedAttachments.Name = "gridStagedAttachments"
        gridStagedAttachments.Dock = DockStyle.Fill
        gridStagedAttachments.MainView = viewStagedAttachments
        gridStagedAttachments.TabIndex = 12
        gridStagedAttachments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {viewStagedAttachments})
        ' 
        ' viewStagedAttachments
        ' 
        viewStagedAttachments.Name = "viewStagedAttachments"
        viewStagedAttachments.GridControl = gridStagedAttachments
        ConfigureReadOnlyView(viewStagedAttachments)
        viewStagedAttachments.RowHeight = 24
        viewStagedAttachments.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colStagedFileName, colStagedKind, colStagedSize})
        ConfigureColumn(colStagedFileName, "colStagedFileName", "FileName", "الملف", 0, 260)
        ConfigureColumn(colStagedKind, "colStagedKind", "KindText", "التصنيف", 1, 130)
        ConfigureColumn(colStagedSize, "colStagedSize", "FileSizeText", "الحجم", 2, 100)
        colStagedKind.OptionsColumn.FixedWidth = True
        colStagedSize.OptionsColumn.FixedWidth = True
        ' 
        ' HistoryWorkspaceLayout
        ' 
        HistoryWorkspaceLayout.Name = "HistoryWorkspaceLayout"
        HistoryWorkspaceLayout.Dock = DockStyle.Fill
        HistoryWorkspaceLayout.Horizontal = True
        HistoryWorkspaceLayout.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        HistoryWorkspaceLayout.Panel1.MinSize = 280
        HistoryWorkspaceLayout.Panel2.MinSize = 560
        HistoryWorkspaceLayout.SplitterPosition = 340
        HistoryWorkspaceLayout.Panel1.Controls.Add(TicketListGroup)
        HistoryWorkspaceLayout.Panel2.Controls.Add(ConversationGroup)
        HistoryWorkspaceLayout.Size = New Size(1200, 600)
        ' 
        ' TicketListGroup
        ' 
        ConfigureGroup(TicketListGroup, "TicketListGroup", "طلبات الدعم")
        TicketListGroup.Dock = DockStyle.Fill
        TicketListGroup.Controls.Add(gridTickets)
        ' 
        ' gridTickets
        ' 
        gridTickets.Name = "gridTickets"
        gridTickets.Dock = DockStyle.Fill
        gridTickets.MainView = viewTickets
        gridTickets.TabIndex = 0
        gridTickets.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {viewTickets})
        ' 
        ' viewTickets
        ' 
        viewTickets.Name = "viewTickets"
        viewTickets.GridControl = gridTickets
        ConfigureReadOnlyView(viewTickets)
        ConfigureFind(viewTickets, "بحث في الطلبات...")
        viewTickets.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colTicketId, colTicketNumber, colTicketSubject, colTicketCompany, colTicketStatus})
        ConfigureColumn(colTicketId, "colTicketId", "TicketId", "المعرّف", -1, 60)
        ConfigureColumn(colTicketNumber, "colTicketNumber", "PublicNumber", "رقم الطلب", 0, 118)
        colTicketNumber.OptionsColumn.FixedWidth = True
        ConfigureColumn(colTicketSubject, "colTicketSubject", "Subject", "العنوان", 1, 160)
        ConfigureColumn(colTicketCompany, "colTicketCompany", "CompanyName", "الشركة", -1, 140)
        ConfigureColumn(colTicketStatus, "colTicketStatus", "StatusText", "الحالة", 2, 124)
        colTicketStatus.OptionsColumn.FixedWidth = True
        colTicketCompany.OptionsColumn.ShowInCustomizationForm = True
        ' 
        ' HistoryDetailTabs
        ' 
        HistoryDetailTabs.Name = "HistoryDetailTabs"
        HistoryDetailTabs.Dock = DockStyle.Fill
        HistoryDetailTabs.AppearancePage.Header.Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        HistoryDetailTabs.AppearancePage.Header.Options.UseFont = True
        HistoryDetailTabs.RightToLeftLayout = DevExpress.Utils.DefaultBoolean.True
        HistoryDetailTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {tabConversation, tabAttachments})
        HistoryDetailTabs.SelectedTabPage = tabConversation
        HistoryDetailTabs.Size = New Size(850, 600)
        ConfigurePage(tabConversation, "tabConversation", "المحادثة", "TabConversationSvg", resources)
        ConfigurePage(tabAttachments, "tabAttachments", "المرفقات (0)", "AttachSvg", resources)
        tabConversation.Padding = New Padding(0)
        tabAttachments.Padding = New Padding(0)
        tabConversation.Controls.Add(ConversationLayout)
        tabAttachments.Controls.Add(AttachmentGroup)
        ' 
        ' ConversationGroup
        ' 
        ConfigureGroup(ConversationGroup, "ConversationGroup", "المحادثة وتفاصيل الطلب")
        ConversationGroup.Dock = DockStyle.Fill
        ConversationGroup.Controls.Add(HistoryDetailTabs)
        ' 
        ' ConversationLayout
        ' 
        ConversationLayout.Name = "ConversationLayout"
        ConversationLayout.Dock = DockStyle.Fill
        ConversationLayout.ColumnCount = 1
        ConversationLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ConversationLayout.RowCount = 4
        ConversationLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 76.0F))
        ConversationLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ConversationLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 0.0F))
        ConversationLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 56.0F))
        ConversationLayout.Controls.Add(ConversationHeaderLayout, 0, 0)
        ConversationLayout.Controls.Add(gridConversation, 0, 1)
        ConversationLayout.Controls.Add(btnUnreadMessages, 0, 2)
        ConversationLayout.Controls.Add(ConversationComposerLayout, 0, 3)
        ' 
        ' ConversationHeaderLayout
        ' 
        ConversationHeaderLayout.Name = "ConversationHeaderLayout"
        ConversationHeaderLayout.Dock = DockStyle.Fill
        ConversationHeaderLayout.Margin = New Padding(0)
        ConversationHeaderLayout.Padding = New Padding(8, 4, 8, 4)
        ConversationHeaderLayout.ColumnCount = 4
        ConversationHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 27.0F))
        ConversationHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 55.0F))
        ConversationHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0F))
        ConversationHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationHeaderLayout.RowCount = 2
        ConversationHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        ConversationHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        ConversationHeaderLayout.Controls.Add(lblSelectedTicket, 0, 0)
        ConversationHeaderLayout.Controls.Add(lblSelectedSubject, 1, 0)
        ConversationHeaderLayout.Controls.Add(lblSelectedStatus, 2, 0)
        ConversationHeaderLayout.Controls.Add(lblSelectedContext, 0, 1)
        ConversationHeaderLayout.SetColumnSpan(lblSelectedContext, 3)
        ConversationHeaderLayout.Controls.Add(ConversationContextActionsLayout, 3, 0)
        ConversationHeaderLayout.SetRowSpan(ConversationContextActionsLayout, 2)
        ConfigureInfoLabel(lblSelectedTicket, "lblSelectedTicket", "اختر طلبًا لعرض المحادثة", True)
        ConfigureInfoLabel(lblSelectedSubject, "lblSelectedSubject", "", False)
        ConfigureInfoLabel(lblSelectedStatus, "lblSelectedStatus", "—", True)
        lblSelectedStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ConfigureInfoLabel(lblSelectedContext, "lblSelectedContext", "مقدم الطلب والتصنيف والأولوية", False)
        ' 
        ' ConversationContextActionsLayout
        ' 
        ConversationContextActionsLayout.Name = "ConversationContextActionsLayout"
        ConversationContextActionsLayout.AutoSize = True
        ConversationContextActionsLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ConversationContextActionsLayout.Anchor = AnchorStyles.None
        ConversationContextActionsLayout.Margin = New Padding(4, 0, 0, 0)
        ConversationContextActionsLayout.RightToLeft = RightToLeft.No
        ConversationContextActionsLayout.ColumnCount = 4
        ConversationContextActionsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationContextActionsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationContextActionsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationContextActionsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationContextActionsLayout.RowCount = 1
        ConversationContextActionsLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ConversationContextActionsLayout.Controls.Add(btnDispute, 0, 0)
        ConversationContextActionsLayout.Controls.Add(btnResolved, 1, 0)
        ConversationContextActionsLayout.Controls.Add(btnReject, 2, 0)
        ConversationContextActionsLayout.Controls.Add(btnApprove, 3, 0)
        ConfigureHeaderAction(btnApprove, "btnApprove", "موافقة", "الموافقة على العرض المالي", "ApproveSvg", resources, 3)
        ConfigureHeaderAction(btnReject, "btnReject", "رفض", "رفض العرض المالي", "RejectSvg", resources, 4)
        ConfigureHeaderAction(btnResolved, "btnResolved", "تم الحل", "تأكيد أن المشكلة حُلّت", "ResolvedSvg", resources, 5)
        ConfigureHeaderAction(btnDispute, "btnDispute", "اعتراض", "تسجيل اعتراض على الحل", "DisputeSvg", resources, 6)
        ' 
        ' gridConversation
        ' 
        gridConversation.Name = "gridConversation"
        gridConversation.Dock = DockStyle.Fill
        gridConversation.MainView = viewConversation
        gridConversation.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {conversationPictureEdit, conversationMessageMemo})
        gridConversation.TabIndex = 1
        gridConversation.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {viewConversation})
        ' 
        ' viewConversation
        ' 
        viewConversation.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        viewConversation.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colConversationActorIcon, colConversationActorName, colConversationCaption, colConversationMessage, colConversationTime})
        viewConversation.GridControl = gridConversation
        viewConversation.Name = "viewConversation"
        viewConversation.HtmlImages = supportActorImages
        viewConversation.HtmlTemplate.Template = "<div class='message'><div class='avatar-slot'><img class='avatar' src='client'/></div><div class='bubble'><div class='meta'><span class='actor'>${ActorName}</span><span class='caption'>${Caption}</span><span class='time'>${DisplayTime}</span></div><div class='text'>${Message}</div></div></div>"
        viewConversation.HtmlTemplate.Styles = ".message{direction:ltr;display:flex;flex-direction:row-reverse;justify-content:flex-start;align-items:flex-start;width:auto;min-height:52px;padding:7px 0;margin-right:24px;gap:8px}.avatar-slot{width:32px;height:32px;min-width:32px;min-height:32px;flex-shrink:0;margin-top:5px}.avatar{width:32px;height:32px}.bubble{direction:rtl;text-align:right;width:auto;max-width:50%;min-width:160px;padding:10px 14px;border-radius:10px;background-color:@Window}.meta{direction:rtl;text-align:right;display:flex;flex-direction:row-reverse;gap:10px}.actor{font-weight:bold}.time{color:@WindowText/0.72}.text{direction:rtl;text-align:right;overflow-wrap:anywhere}"
        viewConversation.OptionsBehavior.AutoPopulateColumns = False
        viewConversation.OptionsBehavior.Editable = False
        viewConversation.OptionsSelection.AllowContentSelection = DevExpress.Utils.DefaultBoolean.True
        colConversationActorIcon.FieldName = "ActorImage"
        colConversationActorIcon.Name = "colConversationActorIcon"
        colConversationActorIcon.OptionsColumn.FixedWidth = True
        colConversationActorIcon.AppearanceCell.Options.UseTextOptions = True
        colConversationActorIcon.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationActorIcon.AppearanceHeader.Options.UseTextOptions = True
        colConversationActorIcon.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationActorIcon.Visible = True
        colConversationActorIcon.VisibleIndex = 0
        colConversationActorIcon.Width = 48
        colConversationActorName.FieldName = "ActorName"
        colConversationActorName.Name = "colConversationActorName"
        colConversationActorName.AppearanceCell.Font = New Font("Segoe UI Semibold", 10.0F, FontStyle.Bold)
        colConversationActorName.AppearanceCell.Options.UseFont = True
        colConversationActorName.OptionsColumn.FixedWidth = True
        colConversationActorName.AppearanceCell.Options.UseTextOptions = True
        colConversationActorName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationActorName.AppearanceHeader.Options.UseTextOptions = True
        colConversationActorName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationActorName.Visible = True
        colConversationActorName.VisibleIndex = 1
        colConversationActorName.Width = 125
        colConversationCaption.FieldName = "Caption"
        colConversationCaption.Name = "colConversationCaption"
        colConversationCaption.AppearanceCell.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Information
        colConversationCaption.AppearanceCell.Options.UseForeColor = True
        colConversationCaption.OptionsColumn.FixedWidth = True
        colConversationCaption.AppearanceCell.Options.UseTextOptions = True
        colConversationCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationCaption.AppearanceHeader.Options.UseTextOptions = True
        colConversationCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationCaption.Visible = True
        colConversationCaption.VisibleIndex = 2
        colConversationCaption.Width = 125
        colConversationMessage.FieldName = "Message"
        colConversationMessage.Name = "colConversationMessage"
        colConversationMessage.ColumnEdit = conversationMessageMemo
        colConversationMessage.AppearanceCell.Options.UseTextOptions = True
        colConversationMessage.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationMessage.AppearanceHeader.Options.UseTextOptions = True
        colConversationMessage.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationMessage.Visible = True
        colConversationMessage.VisibleIndex = 3
        colConversationTime.FieldName = "DisplayTime"
        colConversationTime.Name = "colConversationTime"
        colConversationTime.AppearanceCell.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.DisabledText
        colConversationTime.AppearanceCell.Options.UseForeColor = True
        colConversationTime.OptionsColumn.FixedWidth = True
        colConversationTime.AppearanceCell.Options.UseTextOptions = True
        colConversationTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationTime.AppearanceHeader.Options.UseTextOptions = True
        colConversationTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colConversationTime.Visible = True
        colConversationTime.VisibleIndex = 4
        colConversationTime.Width = 132
        conversationPictureEdit.Name = "conversationPictureEdit"
        conversationPictureEdit.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        conversationPictureEdit.PictureStoreMode = DevExpress.XtraEditors.Controls.PictureStoreMode.Image
        conversationPictureEdit.ShowMenu = False
        conversationPictureEdit.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        conversationMessageMemo.Appearance.Font = New Font("Segoe UI", 10.5F)
        conversationMessageMemo.Appearance.Options.UseFont = True
        conversationMessageMemo.Name = "conversationMessageMemo"
        conversationMessageMemo.ReadOnly = True
        conversationMessageMemo.ScrollBars = ScrollBars.None
        conversationMessageMemo.WordWrap = True
        ' 
        ' btnUnreadMessages
        ' 
        btnUnreadMessages.Name = "btnUnreadMessages"
        btnUnreadMessages.Dock = DockStyle.Fill
        btnUnreadMessages.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btnUnreadMessages.TabIndex = 2
        btnUnreadMessages.Text = "رسائل جديدة ↓"
        btnUnreadMessages.Visible = False
        ' 
        ' ConversationComposerLayout
        ' 
        ConversationComposerLayout.Name = "ConversationComposerLayout"
        ConversationComposerLayout.Dock = DockStyle.Fill
        ConversationComposerLayout.Margin = New Padding(0)
        ConversationComposerLayout.Padding = New Padding(6, 4, 6, 4)
        ConversationComposerLayout.RightToLeft = RightToLeft.No
        ConversationComposerLayout.ColumnCount = 4
        ConversationComposerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ConversationComposerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190.0F))
        ConversationComposerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 44.0F))
        ConversationComposerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 104.0F))
        ConversationComposerLayout.RowCount = 1
        ConversationComposerLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ConversationComposerLayout.TabIndex = 2
        ConversationComposerLayout.Controls.Add(txtCustomerResponse, 0, 0)
        ConversationComposerLayout.Controls.Add(ConversationVoiceStateHost, 1, 0)
        ConversationComposerLayout.Controls.Add(btnVoiceMessage, 2, 0)
        ConversationComposerLayout.Controls.Add(btnAddMessage, 3, 0)
        ' 
        ' txtCustomerResponse
        ' 
        txtCustomerResponse.Name = "txtCustomerResponse"
        txtCustomerResponse.Dock = DockStyle.Fill
        txtCustomerResponse.Margin = New Padding(1)
        txtCustomerResponse.Properties.AcceptsReturn = True
        txtCustomerResponse.Properties.AcceptsTab = False
        txtCustomerResponse.Properties.NullValuePrompt = "اكتب ردك هنا — Enter للإرسال، Shift+Enter لسطر جديد"
        txtCustomerResponse.Properties.ScrollBars = ScrollBars.Vertical
        txtCustomerResponse.Properties.WordWrap = True
        txtCustomerResponse.RightToLeft = RightToLeft.Yes
        txtCustomerResponse.TabIndex = 1
        ' 
        ' ConversationVoiceStateHost
        ' 
        ConversationVoiceStateHost.Name = "ConversationVoiceStateHost"
        ConversationVoiceStateHost.Dock = DockStyle.Fill
        ConversationVoiceStateHost.Margin = New Padding(1)
        ConversationVoiceStateHost.RightToLeft = RightToLeft.No
        ConversationVoiceStateHost.ColumnCount = 3
        ConversationVoiceStateHost.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ConversationVoiceStateHost.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationVoiceStateHost.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ConversationVoiceStateHost.RowCount = 1
        ConversationVoiceStateHost.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ConversationVoiceStateHost.Controls.Add(lblVoiceRecordingState, 0, 0)
        ConversationVoiceStateHost.Controls.Add(btnRetryVoice, 1, 0)
        ConversationVoiceStateHost.Controls.Add(btnDiscardVoice, 2, 0)
        ConfigureVoiceState(lblVoiceRecordingState, "lblVoiceRecordingState")
        ConfigureVoiceRetry(btnRetryVoice, "btnRetryVoice", "↻", "إعادة إرسال التسجيل")
        ConfigureVoiceRetry(btnDiscardVoice, "btnDiscardVoice", "×", "حذف التسجيل")
        ' 
        ' btnVoiceMessage
        ' 
        btnVoiceMessage.Name = "btnVoiceMessage"
        btnVoiceMessage.Dock = DockStyle.Fill
        btnVoiceMessage.Margin = New Padding(1)
        btnVoiceMessage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btnVoiceMessage.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        btnVoiceMessage.ImageOptions.SvgImage = LoadSvg(resources, "VoiceSvg")
        btnVoiceMessage.ImageOptions.SvgImageSize = New Size(20, 20)
        btnVoiceMessage.Size = New Size(42, 40)
        btnVoiceMessage.TabIndex = 3
        btnVoiceMessage.ToolTip = "تسجيل رسالة صوتية مشتركة"
        ' 
        ' btnAddMessage
        ' 
        btnAddMessage.Name = "btnAddMessage"
        btnAddMessage.Dock = DockStyle.Fill
        btnAddMessage.Margin = New Padding(1)
        btnAddMessage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        btnAddMessage.Appearance.Font = New Font("Segoe UI", 9.5F)
        btnAddMessage.Appearance.Options.UseFont = True
        btnAddMessage.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        btnAddMessage.ImageOptions.SvgImage = LoadSvg(resources, "SubmitSvg")
        btnAddMessage.ImageOptions.SvgImageSize = New Size(20, 20)
        btnAddMessage.Size = New Size(100, 40)
        btnAddMessage.TabIndex = 4
        btnAddMessage.Text = "إرسال"
        btnAddMessage.ToolTip = "إرسال الرسالة (Enter)"
        ' 
        ' AttachmentGroup
        ' 
        ConfigureGroup(AttachmentGroup, "AttachmentGroup", "مرفقات المحادثة")
        AttachmentGroup.ShowCaption = False
        AttachmentGroup.Margin = New Padding(0)
        AttachmentGroup.Dock = DockStyle.Fill
        AttachmentGroup.Controls.Add(AttachmentLayout)
        ' 
        ' AttachmentLayout
        ' 
        AttachmentLayout.Name = "AttachmentLayout"
        AttachmentLayout.Dock = DockStyle.Fill
        AttachmentLayout.Padding = New Padding(4, 0, 4, 2)
        AttachmentLayout.ColumnCount = 1
        AttachmentLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        AttachmentLayout.RowCount = 2
        AttachmentLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 47.0F))
        AttachmentLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        AttachmentLayout.Controls.Add(AttachmentCommandsLayout, 0, 0)
        AttachmentLayout.Controls.Add(gridAttachments, 0, 1)
        ' 
        ' AttachmentCommandsLayout
        ' 
        AttachmentCommandsLayout.Name = "AttachmentCommandsLayout"
        AttachmentCommandsLayout.Dock = DockStyle.Fill
        AttachmentCommandsLayout.Margin = New Padding(0)
        AttachmentCommandsLayout.ColumnCount = 2
        AttachmentCommandsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0F))
        AttachmentCommandsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        AttachmentCommandsLayout.RowCount = 1
        AttachmentCommandsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        AttachmentCommandsLayout.Controls.Add(cmbAttachmentKind, 0, 0)
        AttachmentCommandsLayout.Controls.Add(AttachmentButtonsFlow, 1, 0)
        ' 
        ' cmbAttachmentKind
        ' 
        ConfigureEditor(cmbAttachmentKind, "cmbAttachmentKind", 7)
        cmbAttachmentKind.Margin = New Padding(3, 10, 3, 10)
        cmbAttachmentKind.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        cmbAttachmentKind.Properties.Items.AddRange(New Object() {"إثبات مشكلة", "مستند آخر"})
        cmbAttachmentKind.Properties.NullValuePrompt = "نوع المرفق"
        cmbAttachmentKind.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ' 
        ' AttachmentButtonsFlow
        ' 
        ConfigureRail(AttachmentButtonsFlow, "AttachmentButtonsFlow")
        AttachmentButtonsFlow.Controls.AddRange(New Control() {btnAttachmentAdd, btnAttachmentOpen, btnAttachmentSave})
        ' 
        ' btnAttachmentAdd
        ' 
        ConfigureCommand(btnAttachmentAdd, "btnAttachmentAdd", "إضافة", "إضافة مرفق للطلب المحدد", "AttachSvg", resources, 116)
        ConfigureCommand(btnAttachmentOpen, "btnAttachmentOpen", "معاينة", "معاينة المرفق المحدد", "PreviewSvg", resources, 116)
        ' 
        ' btnAttachmentSave
        ' 
        ConfigureCommand(btnAttachmentSave, "btnAttachmentSave", "تنزيل", "تنزيل المرفق المحدد إلى هذا الجهاز", "DownloadSvg", resources, 116)
        ' 
        ' gridAttachments
        ' 
        gridAttachments.Name = "gridAttachments"
        gridAttachments.Dock = DockStyle.Fill
        gridAttachments.MainView = viewAttachments
        gridAttachments.TabIndex = 11
        gridAttachments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {viewAttachments})
        ' 
        ' viewAttachments
        ' 
        viewAttachments.Name = "viewAttachments"
        viewAttachments.GridControl = gridAttachments
        ConfigureReadOnlyView(viewAttachments)
        viewAttachments.RowHeight = 24
        viewAttachments.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colAttId, colAttFileName, colAttKind, colAttSize, colAttCreated})
        ConfigureColumn(colAttId, "colAttId", "AttachmentId", "المعرّف", -1, 60)
        ConfigureColumn(colAttFileName, "colAttFileName", "FileName", "الملف", 0, 220)
        ConfigureColumn(colAttKind, "colAttKind", "Kind", "التصنيف", 1, 120)
        ConfigureColumn(colAttSize, "colAttSize", "FileSizeBytes", "الحجم", 2, 100)
        ConfigureColumn(colAttCreated, "colAttCreated", "CreatedAtUtc", "تاريخ الرفع", 3, 140)
        colAttKind.OptionsColumn.FixedWidth = True
        colAttSize.OptionsColumn.FixedWidth = True
        colAttCreated.OptionsColumn.FixedWidth = True
        ' 
        ' Commands
        ' 
        Commands.Name = "Commands"
        Commands.Dock = DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New Padding(4)
        Commands.ColumnCount = 4
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        Commands.RowCount = 1
        Commands.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Commands.Controls.Add(btnSubmit, 0, 0)
        Commands.Controls.Add(btnRefresh, 1, 0)
        Commands.Controls.Add(BtnCollectedLog, 2, 0)
        ' 
        ' btnSubmit
        ' 
        ConfigureCommand(btnSubmit, "btnSubmit", "إرسال الطلب", "إرسال الطلب إلى فريق الدعم (Ctrl+Enter)", "SubmitSvg", resources, 150)
        ConfigureCommand(btnRefresh, "btnRefresh", "تحديث الطلبات", "تحديث قائمة طلباتي والمحادثة (F5)", "RefreshSvg", resources, 150)
        ConfigureCommand(BtnCollectedLog, "BtnCollectedLog", "ما جمعه الدعم من جهازي", "فتح السجل المحلي لكل ما جمعه فريق دعم سيلا من هذا الجهاز", "CollectedLogSvg", resources, 170)
        btnSubmit.TabIndex = 20
        btnRefresh.TabIndex = 21
        btnRefresh.Visible = False
        BtnCollectedLog.TabIndex = 23
        ' 
        ' FrmZaldaTorClient
        ' 
        Font = New Font("Segoe UI", 9.0F)
        AutoScaleDimensions = New SizeF(7.0F, 15.0F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1220, 780)
        Controls.Add(tabsSupport)
        Controls.Add(Commands)
        Controls.Add(SupportHeaderLayout)
        ' 
        ' lblSupportStatus
        ' 
        lblSupportStatus.Name = "lblSupportStatus"
        lblSupportStatus.Dock = DockStyle.Bottom
        lblSupportStatus.Height = 26
        lblSupportStatus.Padding = New Padding(10, 0, 10, 0)
        lblSupportStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblSupportStatus.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        lblSupportStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblSupportStatus.Appearance.Options.UseTextOptions = True
        Controls.Add(lblSupportStatus)
        Controls.SetChildIndex(lblSupportStatus, 1)
        Controls.Add(lblHeaderDescription)
        Controls.Add(lblTitle)
        IconOptions.Image = My.Resources.OS_png
        KeyPreview = True
        MinimumSize = New Size(1000, 700)
        Name = "FrmZaldaTorClient"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        WindowState = FormWindowState.Maximized
        Text = "الدعم الفني لسِـيلا"
        CType(supportActorImages, ComponentModel.ISupportInitialize).EndInit()
        SupportHeaderLayout.ResumeLayout(False)
        CType(tabsSupport, ComponentModel.ISupportInitialize).EndInit()
        tabsSupport.ResumeLayout(False)
        tabNewRequest.ResumeLayout(False)
        CType(NewRequestSplit.Panel1, ComponentModel.ISupportInitialize).EndInit()
        CType(NewRequestSplit.Panel2, ComponentModel.ISupportInitialize).EndInit()
        CType(NewRequestSplit, ComponentModel.ISupportInitialize).EndInit()
        NewRequestSplit.ResumeLayout(False)
        NewRequestLayout.ResumeLayout(False)
        CType(RequesterGroup, ComponentModel.ISupportInitialize).EndInit()
        RequesterGroup.ResumeLayout(False)
        RequesterLayout.ResumeLayout(False)
        CType(txtRequesterName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(txtRequesterContact.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProblemGroup, ComponentModel.ISupportInitialize).EndInit()
        ProblemGroup.ResumeLayout(False)
        ProblemLayout.ResumeLayout(False)
        CType(txtSubject.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(cmbCategory.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(cmbPriority.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(txtDepartment.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(memoDescription.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProblemRecordingGroup, ComponentModel.ISupportInitialize).EndInit()
        ProblemRecordingGroup.ResumeLayout(False)
        ProblemRecordingLayout.ResumeLayout(False)
        ProblemRecordingCommands.ResumeLayout(False)
        CType(ChAttachBackup.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(StagedAttachmentsGroup, ComponentModel.ISupportInitialize).EndInit()
        StagedAttachmentsGroup.ResumeLayout(False)
        StagedAttachmentsLayout.ResumeLayout(False)
        StagedAttachmentCommandsLayout.ResumeLayout(False)
        CType(cmbStagedAttachmentKind.Properties, ComponentModel.ISupportInitialize).EndInit()
        StagedAttachmentButtons.ResumeLayout(False)
        NewRequestVoiceStateHost.ResumeLayout(False)
        CType(gridStagedAttachments, ComponentModel.ISupportInitialize).EndInit()
        CType(viewStagedAttachments, ComponentModel.ISupportInitialize).EndInit()
        tabHistory.ResumeLayout(False)
        CType(HistoryWorkspaceLayout.Panel1, ComponentModel.ISupportInitialize).EndInit()
        CType(HistoryWorkspaceLayout.Panel2, ComponentModel.ISupportInitialize).EndInit()
        CType(HistoryWorkspaceLayout, ComponentModel.ISupportInitialize).EndInit()
        HistoryWorkspaceLayout.ResumeLayout(False)
        CType(TicketListGroup, ComponentModel.ISupportInitialize).EndInit()
        TicketListGroup.ResumeLayout(False)
        CType(gridTickets, ComponentModel.ISupportInitialize).EndInit()
        CType(viewTickets, ComponentModel.ISupportInitialize).EndInit()
        CType(ConversationGroup, ComponentModel.ISupportInitialize).EndInit()
        ConversationGroup.ResumeLayout(False)
        CType(HistoryDetailTabs, ComponentModel.ISupportInitialize).EndInit()
        HistoryDetailTabs.ResumeLayout(False)
        tabConversation.ResumeLayout(False)
        tabAttachments.ResumeLayout(False)
        ConversationLayout.ResumeLayout(False)
        ConversationHeaderLayout.ResumeLayout(False)
        ConversationHeaderLayout.PerformLayout()
        ConversationContextActionsLayout.ResumeLayout(False)
        CType(gridConversation, ComponentModel.ISupportInitialize).EndInit()
        CType(viewConversation, ComponentModel.ISupportInitialize).EndInit()
        CType(conversationPictureEdit, ComponentModel.ISupportInitialize).EndInit()
        CType(conversationMessageMemo, ComponentModel.ISupportInitialize).EndInit()
        ConversationComposerLayout.ResumeLayout(False)
        CType(txtCustomerResponse.Properties, ComponentModel.ISupportInitialize).EndInit()
        ConversationVoiceStateHost.ResumeLayout(False)
        CType(AttachmentGroup, ComponentModel.ISupportInitialize).EndInit()
        AttachmentGroup.ResumeLayout(False)
        AttachmentLayout.ResumeLayout(False)
        AttachmentCommandsLayout.ResumeLayout(False)
        CType(cmbAttachmentKind.Properties, ComponentModel.ISupportInitialize).EndInit()
        AttachmentButtonsFlow.ResumeLayout(False)
        CType(gridAttachments, ComponentModel.ISupportInitialize).EndInit()
        CType(viewAttachments, ComponentModel.ISupportInitialize).EndInit()
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
