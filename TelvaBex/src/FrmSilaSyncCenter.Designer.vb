Partial Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSilaSyncCenter))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Pages = New DevExpress.XtraTab.XtraTabControl()
        Me.RequestsTab = New DevExpress.XtraTab.XtraTabPage()
        Me.AwaitingTab = New DevExpress.XtraTab.XtraTabPage()
        Me.DevicesTab = New DevExpress.XtraTab.XtraTabPage()
        Me.BranchesTab = New DevExpress.XtraTab.XtraTabPage()
        Me.WorkerTab = New DevExpress.XtraTab.XtraTabPage()
        Me.AuditTab = New DevExpress.XtraTab.XtraTabPage()
        Me.FilterGroup = New DevExpress.XtraEditors.GroupControl()
        Me.FilterGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.StateFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UserFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.KindFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DeviceFilter = New DevExpress.XtraEditors.TextEdit()
        Me.PeriodFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SearchFilter = New DevExpress.XtraEditors.TextEdit()
        Me.RequestsGrid = New DevExpress.XtraGrid.GridControl()
        Me.RequestsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColReceived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCaptured = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUser = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAttempts = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColNextAttempt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColError = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDocument = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColResult = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColChain = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RequestsWrap = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.AwaitingGrid = New DevExpress.XtraGrid.GridControl()
        Me.AwaitingView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColAwReceived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAwUser = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAwKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAwSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAwDocument = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAwReview = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AwaitingWrap = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.AwaitingNote = New DevExpress.XtraEditors.LabelControl()
        Me.DevicesGrid = New DevExpress.XtraGrid.GridControl()
        Me.DevicesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColDevCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDevUser = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDevLastSeen = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDevKitchen = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDevAgent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDevReleased = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDevSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BranchesGrid = New DevExpress.XtraGrid.GridControl()
        Me.BranchesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColBrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrMachine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrContact = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrWaiting = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrRefresh = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrVersion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrReconcile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BranchTips = New DevExpress.Utils.ToolTipController(Me.components)
        Me.BranchesNote = New DevExpress.XtraEditors.LabelControl()
        Me.WorkerGroup = New DevExpress.XtraEditors.GroupControl()
        Me.WorkerGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.WorkerMachineValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerKindValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerCycleValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerLeaseValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerStateValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerBatchValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerPollValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerWakeValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerPendingValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerFailedValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerAwaitingValue = New DevExpress.XtraEditors.TextEdit()
        Me.WorkerNote = New DevExpress.XtraEditors.LabelControl()
        Me.AuditGrid = New DevExpress.XtraGrid.GridControl()
        Me.AuditView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColAuAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAuActor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAuAction = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAuEntity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAuDetail = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AuditWrap = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RunNowButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RetryButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelRequestButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DetailsButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ResubmitButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OpenDocumentButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CopyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ApproveSelectedButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ApproveAllButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CompareDocButton = New DevExpress.XtraEditors.SimpleButton()
        Me.StopDeviceButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ResumeDeviceButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ImportFileButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FilterTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.Pages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pages.SuspendLayout()
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StateFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KindFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeviceFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RequestsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RequestsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RequestsWrap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AwaitingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AwaitingView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AwaitingWrap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DevicesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DevicesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AuditGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AuditView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AuditWrap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.HeaderLabel.Text = "سيلا ويب | مركز المزامنة"
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DescriptionLabel.Text = "كل طلبات سيلا ويب والهاتف والعمل بلا اتصال في طابور واحد يعالجه الجهاز الرئيسي. هنا ترى حالة كل طلب ونص خطئه، وتعيد المحاولة أو تلغي أو تعدّل وتعيد بأمان."
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'Pages
        '
        Me.Pages.Name = "Pages"
        Me.Pages.Dock = System.Windows.Forms.DockStyle.Fill
        ConfigurePage(Me.RequestsTab, "RequestsTab", "الطلبات", "TabRequestsSvg", resources)
        ConfigurePage(Me.AwaitingTab, "AwaitingTab", "بانتظار الاعتماد", "TabAwaitingSvg", resources)
        ConfigurePage(Me.DevicesTab, "DevicesTab", "الأجهزة", "TabDevicesSvg", resources)
        ConfigurePage(Me.BranchesTab, "BranchesTab", "حالة الفروع", "TabBranchesSvg", resources)
        ConfigurePage(Me.WorkerTab, "WorkerTab", "العامل", "TabWorkerSvg", resources)
        ConfigurePage(Me.AuditTab, "AuditTab", "السجل", "TabAuditSvg", resources)
        Me.Pages.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.RequestsTab, Me.AwaitingTab, Me.DevicesTab, Me.BranchesTab, Me.WorkerTab, Me.AuditTab})
        Me.Pages.SelectedTabPage = Me.RequestsTab
        '
        'FilterGroup
        '
        Dim filterRows As Integer() = New Integer() {34, 34}
        ConfigureGroup(Me.FilterGroup, "FilterGroup", "تصفية الطلبات", filterRows)
        ConfigureTriplePairs(Me.FilterGrid, "FilterGrid", filterRows)
        ConfigureCombo(Me.StateFilter)
        Me.StateFilter.Properties.Items.AddRange(New Object() {"كل الحالات", "فشل", "بانتظار المعالجة", "بانتظار الاعتماد", "منفّذ", "ملغى"})
        PlaceFilter(Me.FilterGrid, "الحالة :", Me.StateFilter, "StateFilter", 0, 0)
        ConfigureCombo(Me.UserFilter)
        PlaceFilter(Me.FilterGrid, "المستخدم :", Me.UserFilter, "UserFilter", 1, 0)
        ConfigureCombo(Me.KindFilter)
        PlaceFilter(Me.FilterGrid, "النوع :", Me.KindFilter, "KindFilter", 2, 0)
        Me.DeviceFilter.Properties.MaxLength = 3
        Me.DeviceFilter.ToolTip = "رمز الجهاز في رقم الالتقاط بلا اتصال (مثل 03 في 417-03)"
        PlaceFilter(Me.FilterGrid, "الجهاز :", Me.DeviceFilter, "DeviceFilter", 0, 1)
        ConfigureCombo(Me.PeriodFilter)
        Me.PeriodFilter.Properties.Items.AddRange(New Object() {"آخر 24 ساعة", "آخر 7 أيام", "آخر 30 يومًا", "كل الفترات"})
        PlaceFilter(Me.FilterGrid, "الفترة :", Me.PeriodFilter, "PeriodFilter", 1, 1)
        Me.SearchFilter.Properties.MaxLength = 60
        Me.SearchFilter.ToolTip = "رقم المستند أو رقم الالتقاط أو رمز الخطأ أو نصه أو اسم المستخدم"
        Me.SearchFilter.Properties.NullValuePrompt = "رقم المستند أو الالتقاط أو الخطأ"
        PlaceFilter(Me.FilterGrid, "بحث :", Me.SearchFilter, "SearchFilter", 2, 1)
        Me.FilterGroup.Controls.Add(Me.FilterGrid)
        '
        'RequestsGrid
        '
        ConfigureGrid(Me.RequestsGrid, Me.RequestsView, "RequestsGrid", "RequestsView")
        ConfigureColumn(Me.ColReceived, "ColReceived", "ReceivedLocal", "الاستلام", 0, 128)
        ConfigureColumn(Me.ColCaptured, "ColCaptured", "CapturedLocal", "الالتقاط", 1, 128)
        ConfigureColumn(Me.ColUser, "ColUser", "UserName", "المستخدم", 2, 100)
        ConfigureColumn(Me.ColSource, "ColSource", "SourceText", "المصدر", 3, 110)
        ConfigureColumn(Me.ColKind, "ColKind", "KindText", "النوع", 4, 110)
        ConfigureColumn(Me.ColState, "ColState", "StateText", "الحالة", 5, 100)
        ConfigureColumn(Me.ColAttempts, "ColAttempts", "Attempts", "المحاولات", 6, 72)
        ConfigureColumn(Me.ColNextAttempt, "ColNextAttempt", "NextAttemptLocal", "المحاولة التالية", 7, 110)
        ConfigureColumn(Me.ColError, "ColError", "ErrorText", "الخطأ", 8, 280)
        ConfigureColumn(Me.ColDocument, "ColDocument", "DocumentText", "المستند", 9, 110)
        ConfigureColumn(Me.ColResult, "ColResult", "ResultText", "النتيجة", 10, 96)
        ConfigureColumn(Me.ColChain, "ColChain", "ChainText", "الإعادة", 11, 110)
        Me.RequestsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColReceived, Me.ColCaptured, Me.ColUser, Me.ColSource, Me.ColKind, Me.ColState, Me.ColAttempts, Me.ColNextAttempt, Me.ColError, Me.ColDocument, Me.ColResult, Me.ColChain})
        CenterGrid(Me.RequestsView)
        ConfigureDateColumn(Me.ColReceived)
        ConfigureDateColumn(Me.ColCaptured)
        ConfigureDateColumn(Me.ColNextAttempt)
        Me.ColNextAttempt.DisplayFormat.FormatString = "HH:mm:ss"
        Me.ColNextAttempt.MinWidth = 70
        Me.ColError.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RequestsWrap.Name = "RequestsWrap"
        Me.RequestsWrap.WordWrap = True
        Me.RequestsGrid.RepositoryItems.Add(Me.RequestsWrap)
        Me.ColError.ColumnEdit = Me.RequestsWrap
        Me.RequestsTab.Controls.Add(Me.RequestsGrid)
        Me.RequestsTab.Controls.Add(Me.FilterGroup)
        '
        'AwaitingGrid
        '
        ConfigureGrid(Me.AwaitingGrid, Me.AwaitingView, "AwaitingGrid", "AwaitingView")
        Me.AwaitingView.OptionsSelection.MultiSelect = True
        Me.AwaitingView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.AwaitingView.OptionsSelection.CheckBoxSelectorColumnWidth = 34
        ConfigureColumn(Me.ColAwReceived, "ColAwReceived", "ReceivedLocal", "الاستلام", 0, 128)
        ConfigureColumn(Me.ColAwUser, "ColAwUser", "UserName", "المستخدم", 1, 110)
        ConfigureColumn(Me.ColAwKind, "ColAwKind", "KindText", "النوع", 2, 120)
        ConfigureColumn(Me.ColAwSource, "ColAwSource", "SourceText", "المصدر", 3, 130)
        ConfigureColumn(Me.ColAwDocument, "ColAwDocument", "DocumentText", "المستند", 4, 130)
        ConfigureColumn(Me.ColAwReview, "ColAwReview", "ReviewText", "أسباب المراجعة", 5, 420)
        Me.AwaitingView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColAwReceived, Me.ColAwUser, Me.ColAwKind, Me.ColAwSource, Me.ColAwDocument, Me.ColAwReview})
        CenterGrid(Me.AwaitingView)
        ConfigureDateColumn(Me.ColAwReceived)
        Me.ColAwReview.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AwaitingWrap.Name = "AwaitingWrap"
        Me.AwaitingWrap.WordWrap = True
        Me.AwaitingGrid.RepositoryItems.Add(Me.AwaitingWrap)
        Me.ColAwReview.ColumnEdit = Me.AwaitingWrap
        ConfigureNote(Me.AwaitingNote, "AwaitingNote", "اضغط «اعتماد الكل» لاعتماد كل ما في القائمة بسؤال واحد وبترتيب عمله، أو حدّد بمربعات التحديد ثم اضغط «اعتماد المحدد». ما لا يُعتمد يبقى هنا وسببه في عمود «أسباب المراجعة»، وتفتحه بزر «فتح المستند». المستند المحذوف يبقى هنا بعبارة «حُذف المستند».")
        Me.AwaitingNote.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AwaitingNote.Height = 34
        Me.AwaitingTab.Controls.Add(Me.AwaitingGrid)
        Me.AwaitingTab.Controls.Add(Me.AwaitingNote)
        '
        'DevicesGrid
        '
        ConfigureGrid(Me.DevicesGrid, Me.DevicesView, "DevicesGrid", "DevicesView")
        ConfigureColumn(Me.ColDevCode, "ColDevCode", "DeviceCode", "رمز الجهاز", 0, 90)
        ConfigureColumn(Me.ColDevUser, "ColDevUser", "UserName", "المستخدم", 1, 160)
        ConfigureColumn(Me.ColDevLastSeen, "ColDevLastSeen", "LastSeenLocal", "آخر ظهور", 2, 140)
        ConfigureColumn(Me.ColDevKitchen, "ColDevKitchen", "KitchenText", "محطة طباعة المطبخ", 3, 130)
        ConfigureColumn(Me.ColDevAgent, "ColDevAgent", "AgentText", "مساعد الكاشير", 4, 130)
        ConfigureColumn(Me.ColDevReleased, "ColDevReleased", "ReleasedText", "الحالة", 5, 120)
        ConfigureColumn(Me.ColDevSource, "ColDevSource", "SourceText", "المصدر", 6, 100)
        Me.DevicesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColDevCode, Me.ColDevUser, Me.ColDevLastSeen, Me.ColDevKitchen, Me.ColDevAgent, Me.ColDevReleased, Me.ColDevSource})
        CenterGrid(Me.DevicesView)
        Me.ColDevCode.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColDevCode.DisplayFormat.FormatString = "00"
        ConfigureDateColumn(Me.ColDevLastSeen)
        Me.DevicesTab.Controls.Add(Me.DevicesGrid)
        '
        'BranchesGrid
        '
        ConfigureGrid(Me.BranchesGrid, Me.BranchesView, "BranchesGrid", "BranchesView")
        ConfigureColumn(Me.ColBrName, "ColBrName", "BranchName", "الفرع", 0, 150)
        ConfigureColumn(Me.ColBrMachine, "ColBrMachine", "MachineName", "الجهاز الذي يحمل النسخة المحلية", 1, 190)
        ConfigureColumn(Me.ColBrContact, "ColBrContact", "LastContactLocal", "آخر اتصال بالشركة", 2, 140)
        ConfigureColumn(Me.ColBrWaiting, "ColBrWaiting", "WaitingCount", "مستندات بانتظار المعالجة", 3, 120)
        ConfigureColumn(Me.ColBrRefresh, "ColBrRefresh", "LastRefreshLocal", "آخر تحديث للنسخة المحلية", 4, 140)
        ConfigureColumn(Me.ColBrState, "ColBrState", "StateText", "حال النسخة المحلية", 5, 140)
        ConfigureColumn(Me.ColBrReconcile, "ColBrReconcile", "ReconcileText", "مطابقة المستندات مع الشركة", 6, 150)
        ConfigureColumn(Me.ColBrVersion, "ColBrVersion", "ProgramVersion", "إصدار البرنامج", 7, 110)
        Me.BranchesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColBrName, Me.ColBrMachine, Me.ColBrContact, Me.ColBrWaiting, Me.ColBrRefresh, Me.ColBrState, Me.ColBrReconcile, Me.ColBrVersion})
        Me.BranchesGrid.ToolTipController = Me.BranchTips
        CenterGrid(Me.BranchesView)
        ConfigureDateColumn(Me.ColBrContact)
        ConfigureDateColumn(Me.ColBrRefresh)
        ConfigureNote(Me.BranchesNote, "BranchesNote", "كل فرع يظهر هنا بعد أن يُجهَّز جهاز منه للعمل دون اتصال (إعدادات الاتصال ← العمل دون اتصال). «مستندات بانتظار المعالجة» ما وصل إلى الشركة ولم يُعالَج بعد؛ وتصير حال النسخة المحلية «قديمة» بعد 48 ساعة دون تحديث. «مطابقة المستندات» تقارن مستندات آخر ثلاثة أيام عمل في الفرع بما عند الشركة؛ الفرق لا يمنع شيئًا، وما لم يصل يُعاد إرساله وحده.")
        Me.BranchesNote.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BranchesNote.Height = 34
        Me.BranchesTab.Controls.Add(Me.BranchesGrid)
        Me.BranchesTab.Controls.Add(Me.BranchesNote)
        '
        'WorkerGroup
        '
        Dim workerRows As Integer() = New Integer() {34, 34, 34, 34, 34, 34, 44}
        ConfigureGroup(Me.WorkerGroup, "WorkerGroup", "عامل المزامنة على الجهاز الرئيسي", workerRows)
        ConfigurePairs(Me.WorkerGrid, "WorkerGrid", workerRows)
        PlaceValue(Me.WorkerGrid, "الجهاز :", Me.WorkerMachineValue, "WorkerMachineValue", 0, 0, 1)
        PlaceValue(Me.WorkerGrid, "طريقة التشغيل :", Me.WorkerKindValue, "WorkerKindValue", 1, 0, 1)
        PlaceValue(Me.WorkerGrid, "آخر دورة :", Me.WorkerCycleValue, "WorkerCycleValue", 0, 1, 1)
        PlaceValue(Me.WorkerGrid, "الحجز :", Me.WorkerLeaseValue, "WorkerLeaseValue", 1, 1, 1)
        PlaceValue(Me.WorkerGrid, "آخر حالة :", Me.WorkerStateValue, "WorkerStateValue", 0, 2, 2)
        PlaceValue(Me.WorkerGrid, "حجم الدفعة :", Me.WorkerBatchValue, "WorkerBatchValue", 0, 3, 1)
        PlaceValue(Me.WorkerGrid, "فترة الفحص :", Me.WorkerPollValue, "WorkerPollValue", 1, 3, 1)
        PlaceValue(Me.WorkerGrid, "إيقاظ معلّق :", Me.WorkerWakeValue, "WorkerWakeValue", 0, 4, 1)
        PlaceValue(Me.WorkerGrid, "بانتظار المعالجة :", Me.WorkerPendingValue, "WorkerPendingValue", 1, 4, 1)
        PlaceValue(Me.WorkerGrid, "فشل خلال يوم :", Me.WorkerFailedValue, "WorkerFailedValue", 0, 5, 1)
        PlaceValue(Me.WorkerGrid, "بانتظار الاعتماد :", Me.WorkerAwaitingValue, "WorkerAwaitingValue", 1, 5, 1)
        ConfigureNote(Me.WorkerNote, "WorkerNote", "الطلب المرسل يوقظ العامل فيبدأ خلال ثانية. «مزامنة الآن» يوقظه يدويًا. الحجز يُجدَّد كل طلب، فلا يعمل عاملان على الشركة نفسها.")
        PlaceWide(Me.WorkerGrid, Me.WorkerNote, 6)
        Me.WorkerGroup.Controls.Add(Me.WorkerGrid)
        Me.WorkerTab.Controls.Add(Me.WorkerGroup)
        '
        'AuditGrid
        '
        ConfigureGrid(Me.AuditGrid, Me.AuditView, "AuditGrid", "AuditView")
        ConfigureColumn(Me.ColAuAt, "ColAuAt", "AtLocal", "الوقت", 0, 140)
        ConfigureColumn(Me.ColAuActor, "ColAuActor", "ActorName", "الفاعل", 1, 130)
        ConfigureColumn(Me.ColAuAction, "ColAuAction", "ActionText", "الإجراء", 2, 170)
        ConfigureColumn(Me.ColAuEntity, "ColAuEntity", "EntityID", "الطلب", 3, 250)
        ConfigureColumn(Me.ColAuDetail, "ColAuDetail", "DetailText", "التفاصيل", 4, 420)
        Me.AuditView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColAuAt, Me.ColAuActor, Me.ColAuAction, Me.ColAuEntity, Me.ColAuDetail})
        CenterGrid(Me.AuditView)
        ConfigureDateColumn(Me.ColAuAt)
        Me.ColAuDetail.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AuditWrap.Name = "AuditWrap"
        Me.AuditWrap.WordWrap = True
        Me.AuditGrid.RepositoryItems.Add(Me.AuditWrap)
        Me.ColAuDetail.ColumnEdit = Me.AuditWrap
        Me.AuditTab.Controls.Add(Me.AuditGrid)
        Me.Body.Controls.Add(Me.Pages)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.ColumnCount = 15
        For i As Integer = 0 To 13
            Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureCommand(Me.RefreshButton, "RefreshButton", "تحديث", "تحديث القوائم الآن (F5). تتحدث تلقائيًا كل 10 ثوانٍ ما دامت النافذة ظاهرة", "RefreshSvg", resources, 136)
        ConfigureCommand(Me.RunNowButton, "RunNowButton", "مزامنة الآن", "تشغيل المزامنة الآن: يوقظ عامل الجهاز الرئيسي فيعالج الطابور خلال ثانية بدل انتظار فترة الفحص", "RunNowSvg", resources, 136)
        ConfigureCommand(Me.ApproveSelectedButton, "ApproveSelectedButton", "اعتماد المحدد", "اعتماد المستندات المحددة في قائمة «بانتظار الاعتماد» بسؤال واحد، بنفس قواعد الاعتماد في شاشة كل مستند", "ApproveSvg", resources, 136)
        ConfigureCommand(Me.ApproveAllButton, "ApproveAllButton", "اعتماد الكل", "اعتماد كل ما في القائمة بسؤال واحد وبترتيب عمله: الفواتير والإيصالات والقيود والتسويات وأذون العملة والسندات والجرد وإقفال الورديات؛ ما لا يُعتمد يبقى في القائمة مع سببه", "ApproveSvg", resources, 136)
        ConfigureCommand(Me.CompareDocButton, "CompareDocButton", "قارن النسختين", "فتح النسختين جنبًا إلى جنب لمستند عدّله الفرع وغيّرته الشركة أثناء انقطاعه، ثم اختيار النسخة الصحيحة", "CompareDocSvg", resources, 136)
        ConfigureCommand(Me.RetryButton, "RetryButton", "إعادة المحاولة", "يعيد الطلب الفاشل إلى الطابور كما هو (للمستندات والبطاقات فقط؛ الطلب الفاشل لم يكتب شيئًا في سيلا)", "RetrySvg", resources, 136)
        ConfigureCommand(Me.CancelRequestButton, "CancelRequestButton", "إلغاء", "إلغاء طلب لم يُعالج بعد؛ يراه مستخدم الويب «ملغى»", "CancelSvg", resources, 136)
        ConfigureCommand(Me.DetailsButton, "DetailsButton", "عرض التفاصيل", "عرض الحمولة والنتيجة ونص الخطأ والمكدس وسجل الطلب", "DetailsSvg", resources, 136)
        ConfigureCommand(Me.ResubmitButton, "ResubmitButton", "تعديل وإعادة", "تعديل حمولة طلب فاشل أو ملغى ثم إرسالها طلبًا جديدًا باسم مستخدم الويب نفسه (الأصل يبقى في السجل)", "ResubmitSvg", resources, 136)
        ConfigureCommand(Me.OpenDocumentButton, "OpenDocumentButton", "فتح المستند", "فتح مستند سيلا الذي أنشأه الطلب في شاشته (الاعتماد من هناك)", "OpenDocumentSvg", resources, 136)
        ConfigureCommand(Me.CopyButton, "CopyButton", "نسخ للدعم", "نسخ الخطأ للدعم: رقم الطلب ونوعه وحالته ونص الخطأ وأعلى المكدس، بلا محتوى المستند", "CopySvg", resources, 136)
        ConfigureCommand(Me.StopDeviceButton, "StopDeviceButton", "إيقاف الجهاز", "إيقاف جهاز سطح المكتب المحدد: لا يرسل مستندات جديدة حتى تستأنفه، وتبقى مستنداته المحفوظة عليه", "StopDeviceSvg", resources, 136)
        ConfigureCommand(Me.ResumeDeviceButton, "ResumeDeviceButton", "استئناف الجهاز", "إعادة جهاز سطح المكتب الموقوف المحدد إلى العمل وإرسال مستنداته", "ResumeDeviceSvg", resources, 136)
        ConfigureCommand(Me.ImportFileButton, "ImportFileButton", "استيراد ملف مزامنة", "استيراد ملف مزامنة سلّمه فرع لا يصله الاتصال: يفحص البرنامج الملف ثم يحفظ مستنداته مرة واحدة فقط، ولا يتكرر ما وصل من قبل", "ImportFileSvg", resources, 136)
        Me.ApproveSelectedButton.Visible = False
        Me.ApproveAllButton.Visible = False
        Me.CompareDocButton.Visible = False
        Me.StopDeviceButton.Visible = False
        Me.ResumeDeviceButton.Visible = False
        Me.ImportFileButton.Visible = False
        Me.Commands.Controls.Add(Me.RefreshButton, 0, 0)
        Me.Commands.Controls.Add(Me.RunNowButton, 1, 0)
        Me.Commands.Controls.Add(Me.ApproveAllButton, 2, 0)
        Me.Commands.Controls.Add(Me.ApproveSelectedButton, 3, 0)
        Me.Commands.Controls.Add(Me.CompareDocButton, 4, 0)
        Me.Commands.Controls.Add(Me.RetryButton, 5, 0)
        Me.Commands.Controls.Add(Me.CancelRequestButton, 6, 0)
        Me.Commands.Controls.Add(Me.DetailsButton, 7, 0)
        Me.Commands.Controls.Add(Me.ResubmitButton, 8, 0)
        Me.Commands.Controls.Add(Me.OpenDocumentButton, 9, 0)
        Me.Commands.Controls.Add(Me.CopyButton, 10, 0)
        Me.Commands.Controls.Add(Me.StopDeviceButton, 11, 0)
        Me.Commands.Controls.Add(Me.ResumeDeviceButton, 12, 0)
        Me.Commands.Controls.Add(Me.ImportFileButton, 13, 0)
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 10000
        '
        'FilterTimer
        '
        Me.FilterTimer.Interval = 300
        '
        'FrmSilaSyncCenter
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1300, 680)
        Me.MinimumSize = New System.Drawing.Size(1250, 600)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmSilaSyncCenter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "سيلا ويب | مركز المزامنة"
        CType(Me.StateFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KindFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeviceFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RequestsWrap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RequestsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RequestsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AwaitingWrap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AwaitingView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AwaitingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DevicesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DevicesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AuditWrap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AuditView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AuditGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pages.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Pages As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents RequestsTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AwaitingTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DevicesTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents BranchesTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents WorkerTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AuditTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents FilterGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FilterGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StateFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents UserFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents KindFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DeviceFilter As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PeriodFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SearchFilter As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RequestsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents RequestsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColReceived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaptured As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUser As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAttempts As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColNextAttempt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColError As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDocument As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResult As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColChain As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RequestsWrap As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents AwaitingGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AwaitingView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColAwReceived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAwUser As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAwKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAwSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAwDocument As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAwReview As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AwaitingWrap As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents AwaitingNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DevicesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DevicesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColDevCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevUser As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevLastSeen As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevKitchen As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevAgent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevReleased As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BranchesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents BranchesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColBrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrMachine As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrContact As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrWaiting As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrRefresh As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrVersion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrReconcile As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BranchTips As DevExpress.Utils.ToolTipController
    Friend WithEvents BranchesNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkerGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WorkerGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents WorkerMachineValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerKindValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerCycleValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerLeaseValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerStateValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerBatchValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerPollValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerWakeValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerPendingValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerFailedValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerAwaitingValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WorkerNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AuditGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AuditView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColAuAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAuActor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAuAction As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAuEntity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAuDetail As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AuditWrap As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RunNowButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RetryButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelRequestButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DetailsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ResubmitButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OpenDocumentButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CopyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ApproveSelectedButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ApproveAllButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CompareDocButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StopDeviceButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ResumeDeviceButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ImportFileButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents FilterTimer As System.Windows.Forms.Timer
End Class
