Partial Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabDeviceCenter))
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DetailTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl
        Me.Commands = New System.Windows.Forms.TableLayoutPanel
        Me.BtnGuide = New DevExpress.XtraEditors.SimpleButton
        Me.ContextBar = New System.Windows.Forms.TableLayoutPanel
        Me.ClinicSelector = New DevExpress.XtraEditors.LookUpEdit
        Me.InstrumentSelector = New DevExpress.XtraEditors.LookUpEdit
        Me.FamilyLabel = New DevExpress.XtraEditors.LabelControl
        Me.BtnNewInstrument = New DevExpress.XtraEditors.SimpleButton
        Me.ListenerLabel = New DevExpress.XtraEditors.LabelControl
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl
        Me.ConnectionPage = New DevExpress.XtraTab.XtraTabPage
        Me.CodePage = New DevExpress.XtraTab.XtraTabPage
        Me.InboxPage = New DevExpress.XtraTab.XtraTabPage
        Me.ConnectionHost = New System.Windows.Forms.TableLayoutPanel
        Me.SettingsPanel = New DevExpress.XtraEditors.XtraScrollableControl
        Me.InfoHost = New System.Windows.Forms.Panel
        Me.NewDeviceGroup = New DevExpress.XtraEditors.GroupControl
        Me.NewDeviceLayout = New System.Windows.Forms.TableLayoutPanel
        Me.NewDeviceHint = New DevExpress.XtraEditors.LabelControl
        Me.NewDeviceNameLabel = New DevExpress.XtraEditors.LabelControl
        Me.NewDeviceName = New DevExpress.XtraEditors.TextEdit
        Me.NewDeviceModelLabel = New DevExpress.XtraEditors.LabelControl
        Me.NewDeviceModel = New DevExpress.XtraEditors.TextEdit
        Me.NewDeviceSerialLabel = New DevExpress.XtraEditors.LabelControl
        Me.NewDeviceSerial = New DevExpress.XtraEditors.TextEdit
        Me.NewDeviceButtons = New System.Windows.Forms.FlowLayoutPanel
        Me.BtnAddInstrument = New DevExpress.XtraEditors.SimpleButton
        Me.BtnCancelInstrument = New DevExpress.XtraEditors.SimpleButton
        Me.ConnectionGroup = New DevExpress.XtraEditors.GroupControl
        Me.ConnectionLayout = New System.Windows.Forms.TableLayoutPanel
        Me.FamilySelectorLabel = New DevExpress.XtraEditors.LabelControl
        Me.FamilySelector = New DevExpress.XtraEditors.ComboBoxEdit
        Me.ProtocolLabel = New DevExpress.XtraEditors.LabelControl
        Me.ProtocolSelector = New DevExpress.XtraEditors.ComboBoxEdit
        Me.PortLabel = New DevExpress.XtraEditors.LabelControl
        Me.PortEditor = New DevExpress.XtraEditors.SpinEdit
        Me.HostLabel = New DevExpress.XtraEditors.LabelControl
        Me.HostEditor = New DevExpress.XtraEditors.ButtonEdit
        Me.DeviceIpLabel = New DevExpress.XtraEditors.LabelControl
        Me.DeviceIpEditor = New DevExpress.XtraEditors.TextEdit
        Me.CharsetLabel = New DevExpress.XtraEditors.LabelControl
        Me.CharsetSelector = New DevExpress.XtraEditors.ComboBoxEdit
        Me.ListeningLabel = New DevExpress.XtraEditors.LabelControl
        Me.ListeningCheck = New DevExpress.XtraEditors.CheckEdit
        Me.SampleRuleLabel = New DevExpress.XtraEditors.LabelControl
        Me.SampleRuleText = New DevExpress.XtraEditors.LabelControl
        Me.BtnSaveConnection = New DevExpress.XtraEditors.SimpleButton
        Me.BtnTestPort = New DevExpress.XtraEditors.SimpleButton
        Me.BtnFirewall = New DevExpress.XtraEditors.SimpleButton
        Me.LiveGroup = New DevExpress.XtraEditors.GroupControl
        Me.LiveMemo = New DevExpress.XtraEditors.MemoEdit
        Me.GuideGroup = New DevExpress.XtraEditors.GroupControl
        Me.InfoMemo = New DevExpress.XtraEditors.MemoEdit
        Me.CodeBar = New System.Windows.Forms.TableLayoutPanel
        Me.DeviceTemplateLabel = New DevExpress.XtraEditors.LabelControl
        Me.CodeTemplatePanel = New System.Windows.Forms.Panel
        Me.DeviceTemplateSelector = New DevExpress.XtraEditors.LookUpEdit
        Me.ChemistryNote = New DevExpress.XtraEditors.LabelControl
        Me.BtnAutoMap = New DevExpress.XtraEditors.SimpleButton
        Me.ShowSettingsCheck = New DevExpress.XtraEditors.CheckEdit
        Me.CodeHint = New DevExpress.XtraEditors.LabelControl
        Me.FieldPanel = New System.Windows.Forms.TableLayoutPanel
        Me.FieldPanelLabel = New DevExpress.XtraEditors.LabelControl
        Me.FieldTemplateCaption = New DevExpress.XtraEditors.LabelControl
        Me.FieldTemplateSelector = New DevExpress.XtraEditors.LookUpEdit
        Me.FieldLabelCaption = New DevExpress.XtraEditors.LabelControl
        Me.FieldLabelEditor = New DevExpress.XtraEditors.TextEdit
        Me.FieldUnitCaption = New DevExpress.XtraEditors.LabelControl
        Me.FieldUnitEditor = New DevExpress.XtraEditors.TextEdit
        Me.FieldExpectedCaption = New DevExpress.XtraEditors.LabelControl
        Me.FieldExpectedEditor = New DevExpress.XtraEditors.TextEdit
        Me.BtnCreateField = New DevExpress.XtraEditors.SimpleButton
        Me.BtnCancelField = New DevExpress.XtraEditors.SimpleButton
        Me.CodeGrid = New DevExpress.XtraGrid.GridControl
        Me.CodeView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.ColCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColMapState = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColCodeName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColField = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColServices = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColDeviceUnit = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColTargetUnit = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColFactor = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColDecimals = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColActive = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColLastSeen = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepoField = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.RepoFactor = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.RepoDecimals = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
        Me.RepoText = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.BtnSaveCodes = New DevExpress.XtraEditors.SimpleButton
        Me.BtnAddCode = New DevExpress.XtraEditors.SimpleButton
        Me.BtnAddField = New DevExpress.XtraEditors.SimpleButton
        Me.BtnDeleteCode = New DevExpress.XtraEditors.SimpleButton
        Me.BtnReloadCodes = New DevExpress.XtraEditors.SimpleButton
        Me.InboxFilter = New System.Windows.Forms.TableLayoutPanel
        Me.InboxStatus = New DevExpress.XtraEditors.ComboBoxEdit
        Me.InboxFromLabel = New DevExpress.XtraEditors.LabelControl
        Me.InboxFrom = New DevExpress.XtraEditors.DateEdit
        Me.InboxToLabel = New DevExpress.XtraEditors.LabelControl
        Me.InboxTo = New DevExpress.XtraEditors.DateEdit
        Me.InboxSearch = New DevExpress.XtraEditors.ButtonEdit
        Me.BtnReloadInbox = New DevExpress.XtraEditors.SimpleButton
        Me.BtnReprocess = New DevExpress.XtraEditors.SimpleButton
        Me.InboxSplit = New System.Windows.Forms.SplitContainer
        Me.MessageGrid = New DevExpress.XtraGrid.GridControl
        Me.MessageView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.ColReceived = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColSample = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColMessageStatus = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColValueCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColPendingCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColQuarantineCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColUnrequestedCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColError = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColRemote = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColMessageType = New DevExpress.XtraGrid.Columns.GridColumn
        Me.DetailBar = New System.Windows.Forms.TableLayoutPanel
        Me.DetailCaption = New DevExpress.XtraEditors.LabelControl
        Me.ShowSupersededCheck = New DevExpress.XtraEditors.CheckEdit
        Me.BtnLinkSpecimen = New DevExpress.XtraEditors.SimpleButton
        Me.BtnIgnoreMessage = New DevExpress.XtraEditors.SimpleButton
        Me.DetailTabs = New DevExpress.XtraTab.XtraTabControl
        Me.ValuesPage = New DevExpress.XtraTab.XtraTabPage
        Me.RawPage = New DevExpress.XtraTab.XtraTabPage
        Me.ResultGrid = New DevExpress.XtraGrid.GridControl
        Me.ResultView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.ColResultItem = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColResultField = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColResultCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColResultName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColRawValue = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColRawUnit = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColConverted = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColConvertedUnit = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColFlag = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColReference = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColResultStatus = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColResultReason = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RawMemo = New DevExpress.XtraEditors.MemoEdit
        Me.RawBar = New System.Windows.Forms.TableLayoutPanel
        Me.RawInfo = New DevExpress.XtraEditors.LabelControl
        Me.BtnFullRaw = New DevExpress.XtraEditors.SimpleButton
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClinicSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InstrumentSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewDeviceGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LiveGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GuideGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProtocolSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PortEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HostEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeviceIpEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CharsetSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FamilySelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListeningCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LiveMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewDeviceName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewDeviceModel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewDeviceSerial.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldTemplateSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldLabelEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldUnitEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldExpectedEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeviceTemplateSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowSettingsCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowSupersededCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodeGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoField, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoDecimals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxSearch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InboxSplit.Panel1.SuspendLayout()
        Me.InboxSplit.Panel2.SuspendLayout()
        Me.InboxSplit.SuspendLayout()
        CType(Me.MessageGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResultView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RawMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FrmLabDeviceCenter
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1160, 660)
        Me.MinimumSize = New System.Drawing.Size(920, 600)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmLabDeviceCenter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المختبر | ربط أجهزة التحاليل"
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 400
        '
        'DetailTimer
        '
        Me.DetailTimer.Interval = 200
        '
        'StatusTimer
        '
        Me.StatusTimer.Interval = 2000
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "ربط أجهزة التحاليل")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "اختر القسم والجهاز، اضبط الاتصال، ثم اربط أكواد الجهاز بحقول سيلا وراجع الرسائل الواردة.")
        '
        'ContextBar
        '
        Me.ContextBar.Name = "ContextBar"
        Me.ContextBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContextBar.Height = 49
        Me.ContextBar.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.ContextBar.ColumnCount = 5
        Me.ContextBar.RowCount = 1
        Me.ContextBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 220.0!))
        Me.ContextBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.ContextBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 118.0!))
        Me.ContextBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.ContextBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 128.0!))
        Me.ContextBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'ClinicSelector
        '
        ConfigureLookup(Me.ClinicSelector, "ClinicSelector", "اختر قسم المختبر", "EiadaName", "EiadaNo")
        Me.ClinicSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("EiadaName", "القسم", 300))
        '
        'InstrumentSelector
        '
        ConfigureLookup(Me.InstrumentSelector, "InstrumentSelector", "اختر الجهاز", "InstrumentName", "IDNumber")
        Me.InstrumentSelector.Properties.PopupWidth = 520
        Me.InstrumentSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("InstrumentName", "الجهاز", 210))
        Me.InstrumentSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ModelName", "الموديل", 120))
        Me.InstrumentSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SerialNumber", "الرقم التسلسلي", 150))
        '
        'FamilyLabel
        '
        ConfigureChip(Me.FamilyLabel, "FamilyLabel", "")
        Me.FamilyLabel.ToolTip = "عائلة الجهاز كما تُفهم من الموديل والاسم؛ تحدد طريقة الرد ورقم العينة والربط الت" & _
            "لقائي"
        '
        'BtnNewInstrument
        '
        ConfigureCommand(Me.BtnNewInstrument, "BtnNewInstrument", "جهاز جديد", "إضافة جهاز تحاليل جديد لهذا القسم", "NewSvg", resources, 124)
        Me.BtnNewInstrument.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ListenerLabel
        '
        ConfigureChip(Me.ListenerLabel, "ListenerLabel", "حالة الاتصال: لم تُقرأ بعد")
        Me.ListenerLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ContextBar.Controls.Add(Me.ClinicSelector, 0, 0)
        Me.ContextBar.Controls.Add(Me.InstrumentSelector, 1, 0)
        Me.ContextBar.Controls.Add(Me.FamilyLabel, 2, 0)
        Me.ContextBar.Controls.Add(Me.ListenerLabel, 3, 0)
        Me.ContextBar.Controls.Add(Me.BtnNewInstrument, 4, 0)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.ConnectionPage, Me.CodePage, Me.InboxPage})
        '
        'ConnectionPage
        '
        Me.ConnectionPage.Name = "ConnectionPage"
        Me.ConnectionPage.Text = "الاتصال"
        '
        'CodePage
        '
        Me.CodePage.Name = "CodePage"
        Me.CodePage.Text = "أكواد الجهاز"
        '
        'InboxPage
        '
        Me.InboxPage.Name = "InboxPage"
        Me.InboxPage.Text = "الرسائل الواردة"
        ConfigurePageIcon(Me.ConnectionPage, "TabConnectionSvg", resources)
        ConfigurePageIcon(Me.CodePage, "TabCodesSvg", resources)
        ConfigurePageIcon(Me.InboxPage, "TabInboxSvg", resources)
        Me.Tabs.SelectedTabPage = Me.ConnectionPage
        '
        'ConnectionHost
        '
        Me.ConnectionHost.Name = "ConnectionHost"
        Me.ConnectionHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionHost.Padding = New System.Windows.Forms.Padding(4)
        Me.ConnectionHost.ColumnCount = 2
        Me.ConnectionHost.RowCount = 1
        Me.ConnectionHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 500.0!))
        Me.ConnectionHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ConnectionHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SettingsPanel
        '
        Me.SettingsPanel.Name = "SettingsPanel"
        Me.SettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.SettingsPanel.AutoScroll = True
        '
        'InfoHost
        '
        Me.InfoHost.Name = "InfoHost"
        Me.InfoHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoHost.Margin = New System.Windows.Forms.Padding(4, 0, 0, 0)
        '
        'NewDeviceGroup
        '
        ConfigureGroup(Me.NewDeviceGroup, "NewDeviceGroup", "جهاز جديد")
        Me.NewDeviceGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.NewDeviceGroup.Height = 236
        Me.NewDeviceGroup.Visible = False
        '
        'NewDeviceLayout
        '
        Me.NewDeviceLayout.Name = "NewDeviceLayout"
        Me.NewDeviceLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewDeviceLayout.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.NewDeviceLayout.ColumnCount = 2
        Me.NewDeviceLayout.RowCount = 5
        Me.NewDeviceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.NewDeviceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For row As Integer = 1 To 4
            Me.NewDeviceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Next
        Me.NewDeviceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        '
        'NewDeviceHint
        '
        ConfigureHint(Me.NewDeviceHint, "NewDeviceHint", "اكتب الموديل كما على الجهاز (مثل BC-20 أو BS-240Pro)؛ منه تُعرف طريقة الرد ورقم " & _
                "العينة.")
        '
        'NewDeviceNameLabel
        '
        ConfigureLabel(Me.NewDeviceNameLabel, "NewDeviceNameLabel", "اسم الجهاز :")
        '
        'NewDeviceName
        '
        ConfigureEditor(Me.NewDeviceName, "NewDeviceName")
        Me.NewDeviceName.Properties.MaxLength = 150
        Me.NewDeviceName.Properties.NullValuePrompt = "مثل جهاز الكيمياء أو Mindray BC-20"
        '
        'NewDeviceModelLabel
        '
        ConfigureLabel(Me.NewDeviceModelLabel, "NewDeviceModelLabel", "الموديل :")
        '
        'NewDeviceModel
        '
        ConfigureEditor(Me.NewDeviceModel, "NewDeviceModel")
        Me.NewDeviceModel.Properties.MaxLength = 100
        Me.NewDeviceModel.Properties.NullValuePrompt = "مثل BS-240Pro أو BC-20"
        '
        'NewDeviceSerialLabel
        '
        ConfigureLabel(Me.NewDeviceSerialLabel, "NewDeviceSerialLabel", "الرقم التسلسلي :")
        '
        'NewDeviceSerial
        '
        ConfigureEditor(Me.NewDeviceSerial, "NewDeviceSerial")
        Me.NewDeviceSerial.Properties.MaxLength = 100
        Me.NewDeviceSerial.Properties.NullValuePrompt = "اختياري"
        '
        'NewDeviceButtons
        '
        ConfigureRail(Me.NewDeviceButtons, "NewDeviceButtons", System.Windows.Forms.DockStyle.Fill)
        Me.NewDeviceButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.NewDeviceButtons.Padding = New System.Windows.Forms.Padding(0, 2, 0, 2)
        '
        'BtnAddInstrument
        '
        ConfigureCommand(Me.BtnAddInstrument, "BtnAddInstrument", "إضافة الجهاز", "إضافة الجهاز ثم اختياره لضبط اتصاله", "SaveSvg", resources, 150)
        '
        'BtnCancelInstrument
        '
        ConfigureCommand(Me.BtnCancelInstrument, "BtnCancelInstrument", "إلغاء", "إخفاء خانات الجهاز الجديد", "CloseSvg", resources, 100)
        Me.NewDeviceButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnAddInstrument, Me.BtnCancelInstrument})
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceHint, 0, 0)
        Me.NewDeviceLayout.SetColumnSpan(Me.NewDeviceHint, 2)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceNameLabel, 0, 1)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceName, 1, 1)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceModelLabel, 0, 2)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceModel, 1, 2)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceSerialLabel, 0, 3)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceSerial, 1, 3)
        Me.NewDeviceLayout.Controls.Add(Me.NewDeviceButtons, 1, 4)
        Me.NewDeviceGroup.Controls.Add(Me.NewDeviceLayout)
        '
        'ConnectionGroup
        '
        ConfigureGroup(Me.ConnectionGroup, "ConnectionGroup", "طريقة الاتصال")
        Me.ConnectionGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ConnectionGroup.Height = 336
        '
        'ConnectionLayout
        '
        Me.ConnectionLayout.Name = "ConnectionLayout"
        Me.ConnectionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectionLayout.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        Me.ConnectionLayout.ColumnCount = 2
        Me.ConnectionLayout.RowCount = 8
        Me.ConnectionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.ConnectionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For row As Integer = 1 To 8
            Me.ConnectionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Next
        '
        'FamilySelectorLabel
        '
        ConfigureLabel(Me.FamilySelectorLabel, "FamilySelectorLabel", "عائلة الجهاز :")
        '
        'FamilySelector
        '
        ConfigureEditor(Me.FamilySelector, "FamilySelector")
        Me.FamilySelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.FamilySelector.Properties.Items.AddRange(New Object() {"حسب الموديل والاسم", "دم BC (BC-20 / BC-30)", "كيمياء BS (BS-240Pro)", "مناعة CL (CL-900i" & _
                ")", "جهاز عام (ربط يدوي)"})
        Me.FamilySelector.SelectedIndex = 0
        Me.FamilySelector.ToolTip = "تحدد طريقة الرد ورقم العينة والوحدة والربط التلقائي؛ تُحفظ مع «حفظ الاتصال»"
        '
        'ProtocolLabel
        '
        ConfigureLabel(Me.ProtocolLabel, "ProtocolLabel", "طريقة الاتصال :")
        '
        'PortLabel
        '
        ConfigureLabel(Me.PortLabel, "PortLabel", "منفذ الاستقبال :")
        '
        'HostLabel
        '
        ConfigureLabel(Me.HostLabel, "HostLabel", "كمبيوتر الاستقبال :")
        '
        'DeviceIpLabel
        '
        ConfigureLabel(Me.DeviceIpLabel, "DeviceIpLabel", "عنوان الجهاز (اختياري) :")
        '
        'CharsetLabel
        '
        ConfigureLabel(Me.CharsetLabel, "CharsetLabel", "ترميز النص :")
        '
        'ListeningLabel
        '
        ConfigureLabel(Me.ListeningLabel, "ListeningLabel", "الاستقبال :")
        '
        'SampleRuleLabel
        '
        ConfigureLabel(Me.SampleRuleLabel, "SampleRuleLabel", "رقم العينة :")
        '
        'ProtocolSelector
        '
        ConfigureEditor(Me.ProtocolSelector, "ProtocolSelector")
        Me.ProtocolSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ProtocolSelector.Properties.Items.AddRange(New Object() {"الجهاز يتصل بسيلا (في الجهاز خانة لعنوان الكمبيوتر)", "سيلا يتصل بالجهاز (BC-20 / BC-30)"})
        Me.ProtocolSelector.SelectedIndex = 0
        Me.ProtocolSelector.ToolTip = "HL7 v2.3.1 عبر TCP/IP بتغليف MLLP. اختر «سيلا يتصل بالجهاز» عندما لا توجد في ا" & _
            "لجهاز خانة لعنوان كمبيوتر المختبر."
        '
        'PortEditor
        '
        ConfigureEditor(Me.PortEditor, "PortEditor")
        Me.PortEditor.Properties.IsFloatValue = False
        Me.PortEditor.Properties.Mask.EditMask = "N0"
        Me.PortEditor.Properties.MinValue = New Decimal(0)
        Me.PortEditor.Properties.MaxValue = New Decimal(65535)
        Me.PortEditor.Properties.NullText = "مثال: 5101"
        Me.PortEditor.ToolTip = "المنفذ الذي يتصل به الجهاز؛ كل جهاز بمنفذ مختلف (5101، 5102، 5103)"
        '
        'HostEditor
        '
        ConfigureEditor(Me.HostEditor, "HostEditor")
        Me.HostEditor.Properties.MaxLength = 100
        Me.HostEditor.Properties.NullValuePrompt = "اسم الكمبيوتر في ويندوز"
        Me.HostEditor.Properties.Buttons.Clear()
        Me.HostEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "هذا الكمبيوتر"))
        Me.HostEditor.ToolTip = "الكمبيوتر الذي يستقبل رسائل الجهاز (يجب أن يكون سيلا مفتوحًا عليه)"
        '
        'DeviceIpEditor
        '
        ConfigureEditor(Me.DeviceIpEditor, "DeviceIpEditor")
        Me.DeviceIpEditor.Properties.MaxLength = 50
        Me.DeviceIpEditor.Properties.NullValuePrompt = "للتوثيق فقط، مثل 192.168.1.20"
        '
        'CharsetSelector
        '
        ConfigureEditor(Me.CharsetSelector, "CharsetSelector")
        Me.CharsetSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.CharsetSelector.Properties.Items.AddRange(New Object() {"UTF-8", "ISO-8859-1", "ASCII"})
        Me.CharsetSelector.SelectedIndex = 0
        '
        'ListeningCheck
        '
        Me.ListeningCheck.Name = "ListeningCheck"
        Me.ListeningCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListeningCheck.Margin = New System.Windows.Forms.Padding(4)
        Me.ListeningCheck.Properties.Caption = "استقبال النتائج من هذا الجهاز مفعّل"
        '
        'SampleRuleText
        '
        ConfigureHint(Me.SampleRuleText, "SampleRuleText", "الرقم المطبوع على ملصق سيلا أو باركوده.")
        Me.ConnectionLayout.Controls.Add(Me.FamilySelectorLabel, 0, 0)
        Me.ConnectionLayout.Controls.Add(Me.FamilySelector, 1, 0)
        Me.ConnectionLayout.Controls.Add(Me.ProtocolLabel, 0, 1)
        Me.ConnectionLayout.Controls.Add(Me.ProtocolSelector, 1, 1)
        Me.ConnectionLayout.Controls.Add(Me.PortLabel, 0, 2)
        Me.ConnectionLayout.Controls.Add(Me.PortEditor, 1, 2)
        Me.ConnectionLayout.Controls.Add(Me.HostLabel, 0, 3)
        Me.ConnectionLayout.Controls.Add(Me.HostEditor, 1, 3)
        Me.ConnectionLayout.Controls.Add(Me.DeviceIpLabel, 0, 4)
        Me.ConnectionLayout.Controls.Add(Me.DeviceIpEditor, 1, 4)
        Me.ConnectionLayout.Controls.Add(Me.CharsetLabel, 0, 5)
        Me.ConnectionLayout.Controls.Add(Me.CharsetSelector, 1, 5)
        Me.ConnectionLayout.Controls.Add(Me.ListeningLabel, 0, 6)
        Me.ConnectionLayout.Controls.Add(Me.ListeningCheck, 1, 6)
        Me.ConnectionLayout.Controls.Add(Me.SampleRuleLabel, 0, 7)
        Me.ConnectionLayout.Controls.Add(Me.SampleRuleText, 1, 7)
        Me.ConnectionGroup.Controls.Add(Me.ConnectionLayout)
        '
        'BtnSaveConnection
        '
        ConfigureCommand(Me.BtnSaveConnection, "BtnSaveConnection", "حفظ الاتصال", "حفظ إعداد الاتصال وبدء الاستقبال على هذا الكمبيوتر (Ctrl+S)", "SaveSvg", resources, 130)
        '
        'BtnTestPort
        '
        ConfigureCommand(Me.BtnTestPort, "BtnTestPort", "فحص المنفذ", "فحص المنفذ", "TestPortSvg", resources, 170)
        '
        'BtnFirewall
        '
        ConfigureCommand(Me.BtnFirewall, "BtnFirewall", "جدار الحماية", "فتح المنفذ في جدار حماية ويندوز على هذا الكمبيوتر (يطلب صلاحية المسؤو" & _
                "ل)", "FirewallSvg", resources, 140)
        '
        'BtnGuide
        '
        ConfigureCommand(Me.BtnGuide, "BtnGuide", "دليل الضبط", "خطوات ضبط الجهاز المختار (عنوان الكمبيوتر والمنفذ ورقم العينة) في نافذة للقرا" & _
                "ءة والنسخ", "GuideSvg", resources, 120)
        Me.SettingsPanel.Controls.Add(Me.ConnectionGroup)
        Me.SettingsPanel.Controls.Add(Me.NewDeviceGroup)
        '
        'LiveGroup
        '
        ConfigureGroup(Me.LiveGroup, "LiveGroup", "الحالة الآن")
        Me.LiveGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'LiveMemo
        '
        ConfigureReadOnlyMemo(Me.LiveMemo, "LiveMemo")
        Me.LiveGroup.Controls.Add(Me.LiveMemo)
        '
        'GuideGroup
        '
        ConfigureGroup(Me.GuideGroup, "GuideGroup", "خطوات الضبط على الجهاز")
        Me.GuideGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GuideGroup.Visible = False
        '
        'InfoMemo
        '
        ConfigureReadOnlyMemo(Me.InfoMemo, "InfoMemo")
        Me.GuideGroup.Controls.Add(Me.InfoMemo)
        Me.components.Add(Me.GuideGroup)
        Me.InfoHost.Controls.Add(Me.LiveGroup)
        Me.ConnectionHost.Controls.Add(Me.SettingsPanel, 0, 0)
        Me.ConnectionHost.Controls.Add(Me.InfoHost, 1, 0)
        Me.ConnectionPage.Controls.Add(Me.ConnectionHost)
        '
        'CodeBar
        '
        Me.CodeBar.Name = "CodeBar"
        Me.CodeBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.CodeBar.Height = 49
        Me.CodeBar.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.CodeBar.ColumnCount = 3
        Me.CodeBar.RowCount = 1
        Me.CodeBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 105.0!))
        Me.CodeBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CodeBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 255.0!))
        Me.CodeBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'DeviceTemplateLabel
        '
        ConfigureLabel(Me.DeviceTemplateLabel, "DeviceTemplateLabel", "قالب الجهاز :")
        '
        'CodeTemplatePanel
        '
        Me.CodeTemplatePanel.Name = "CodeTemplatePanel"
        Me.CodeTemplatePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CodeTemplatePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CodeTemplatePanel.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        '
        'DeviceTemplateSelector
        '
        ConfigureLookup(Me.DeviceTemplateSelector, "DeviceTemplateSelector", "اختر قالب التحليل الذي يرسله الجهاز (مثل CBC)", "TemplateTitle", "TemplateID")
        Me.DeviceTemplateSelector.Properties.PopupWidth = 560
        Me.DeviceTemplateSelector.Properties.ShowHeader = True
        Me.DeviceTemplateSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.DeviceTemplateSelector.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.DeviceTemplateSelector.Properties.PopupFilterMode = DevExpress.XtraEditors.PopupFilterMode.Contains
        Me.DeviceTemplateSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TemplateTitle", "القالب", 260))
        Me.DeviceTemplateSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Items", "الخدمات المربوطة به", 280))
        Me.DeviceTemplateSelector.ToolTip = "القالب الذي تذهب إليه نتائج الجهاز؛ «ربط تلقائي» يربط أكواد BC-20/BC-30 بحقوله " & _
            "وينشئ الناقص"
        '
        'ChemistryNote
        '
        ConfigureHint(Me.ChemistryNote, "ChemistryNote", "«ربط تلقائي» يربط كل تحليل بخدمته في قوالب القسم بوحدة الجهاز كما هي.")
        Me.ChemistryNote.Visible = False
        Me.CodeTemplatePanel.Controls.Add(Me.DeviceTemplateSelector)
        Me.CodeTemplatePanel.Controls.Add(Me.ChemistryNote)
        '
        'BtnAutoMap
        '
        ConfigureCommand(Me.BtnAutoMap, "BtnAutoMap", "ربط تلقائي", "ربط أكواد الجهاز بحقول سيلا تلقائيًا: يعرض ملخصًا قبل الحفظ", "AutoLinkSvg", resources, 130)
        '
        'ShowSettingsCheck
        '
        Me.ShowSettingsCheck.Name = "ShowSettingsCheck"
        Me.ShowSettingsCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowSettingsCheck.Margin = New System.Windows.Forms.Padding(4)
        Me.ShowSettingsCheck.Properties.Caption = "إظهار أكواد الإعدادات والرسوم المعطلة"
        Me.CodeBar.Controls.Add(Me.DeviceTemplateLabel, 0, 0)
        Me.CodeBar.Controls.Add(Me.CodeTemplatePanel, 1, 0)
        Me.CodeBar.Controls.Add(Me.ShowSettingsCheck, 2, 0)
        '
        'CodeHint
        '
        ConfigureHint(Me.CodeHint, "CodeHint", "كل كود يرسله الجهاز يظهر هنا تلقائيًا. «ربط تلقائي» يقترح الربط ويعرض ملخصًا قبل " & _
                "الحفظ؛ أو اختر حقل سيلا يدويًا والمعامل 1 عندما لا يوجد تحويل.")
        Me.CodeHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.CodeHint.Height = 30
        Me.CodeHint.Margin = New System.Windows.Forms.Padding(0)
        Me.CodeHint.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.CodeHint.Visible = False
        Me.components.Add(Me.CodeHint)
        '
        'CodeGrid
        '
        ConfigureGrid(Me.CodeGrid, Me.CodeView, "CodeGrid")
        Me.CodeView.OptionsBehavior.Editable = True
        Me.CodeView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        Me.CodeView.OptionsView.ShowAutoFilterRow = True
        Me.CodeGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepoField, Me.RepoFactor, Me.RepoDecimals, Me.RepoText})
        '
        'RepoField
        '
        Me.RepoField.Name = "RepoField"
        Me.RepoField.NullText = "غير مربوط"
        Me.RepoField.DisplayMember = "Display"
        Me.RepoField.ValueMember = "TemplateFieldID"
        Me.RepoField.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.RepoField.PopupFilterMode = DevExpress.XtraEditors.PopupFilterMode.Contains
        Me.RepoField.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.RepoField.PopupWidth = 640
        Me.RepoField.ShowHeader = True
        Me.RepoField.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Display", "الحقل (الوحدة) | القالب", 400))
        Me.RepoField.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Items", "الخدمات", 220))
        Me.RepoField.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        '
        'RepoFactor
        '
        Me.RepoFactor.Name = "RepoFactor"
        Me.RepoFactor.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RepoFactor.Mask.EditMask = "n6"
        Me.RepoFactor.Mask.UseMaskAsDisplayFormat = False
        '
        'RepoDecimals
        '
        Me.RepoDecimals.Name = "RepoDecimals"
        Me.RepoDecimals.IsFloatValue = False
        Me.RepoDecimals.Mask.EditMask = "N0"
        Me.RepoDecimals.MinValue = New Decimal(0)
        Me.RepoDecimals.MaxValue = New Decimal(6)
        Me.RepoDecimals.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.RepoDecimals.NullText = "كما يرسل الجهاز"
        '
        'RepoText
        '
        Me.RepoText.Name = "RepoText"
        Me.RepoText.MaxLength = 200
        '
        'ColCode
        '
        AddColumn(Me.CodeView, Me.ColCode, "DeviceCode", "كود الجهاز", 90)
        '
        'ColMapState
        '
        AddColumn(Me.CodeView, Me.ColMapState, "MapState", "الحالة", 95)
        '
        'ColCodeName
        '
        AddColumn(Me.CodeView, Me.ColCodeName, "DeviceName", "اسم الاختبار على الجهاز", 160)
        '
        'ColField
        '
        AddColumn(Me.CodeView, Me.ColField, "TemplateFieldID", "حقل التحليل في سيلا", 260)
        '
        'ColServices
        '
        AddColumn(Me.CodeView, Me.ColServices, "Services", "الخدمة", 150)
        '
        'ColDeviceUnit
        '
        AddColumn(Me.CodeView, Me.ColDeviceUnit, "DeviceUnit", "وحدة الجهاز", 90)
        '
        'ColTargetUnit
        '
        AddColumn(Me.CodeView, Me.ColTargetUnit, "TargetUnit", "وحدة سيلا", 90)
        '
        'ColFactor
        '
        AddColumn(Me.CodeView, Me.ColFactor, "UnitFactor", "معامل التحويل", 90)
        '
        'ColDecimals
        '
        AddColumn(Me.CodeView, Me.ColDecimals, "DecimalPlaces", "المنازل العشرية", 95)
        '
        'ColActive
        '
        AddColumn(Me.CodeView, Me.ColActive, "IsActive", "مفعّل", 60)
        '
        'ColLastSeen
        '
        AddColumn(Me.CodeView, Me.ColLastSeen, "LastSeenAt", "آخر ورود", 115)
        Me.ColMapState.OptionsColumn.AllowEdit = False
        Me.ColServices.OptionsColumn.AllowEdit = False
        Me.ColCode.ColumnEdit = Me.RepoText
        Me.ColCodeName.ColumnEdit = Me.RepoText
        Me.ColDeviceUnit.ColumnEdit = Me.RepoText
        Me.ColField.ColumnEdit = Me.RepoField
        Me.ColFactor.ColumnEdit = Me.RepoFactor
        Me.ColDecimals.ColumnEdit = Me.RepoDecimals
        Me.ColDecimals.ToolTip = "عدد المنازل العشرية للقيمة في سيلا؛ فارغ = كما يرسلها الجهاز"
        Me.ColTargetUnit.OptionsColumn.AllowEdit = False
        Me.ColTargetUnit.ToolTip = "الوحدة التي تُحفظ بها القيمة في سيلا"
        Me.ColLastSeen.OptionsColumn.AllowEdit = False
        Me.ColLastSeen.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColLastSeen.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.CodeView.OptionsView.ColumnAutoWidth = True
        MirrorColumns(Me.CodeView)
        '
        'FieldPanel
        '
        Me.FieldPanel.Name = "FieldPanel"
        Me.FieldPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.FieldPanel.Width = 330
        Me.FieldPanel.Visible = False
        Me.FieldPanel.AutoScroll = True
        Me.FieldPanel.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.FieldPanel.ColumnCount = 1
        Me.FieldPanel.RowCount = 12
        Me.FieldPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FieldPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        For pair As Integer = 1 To 4
            Me.FieldPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
            Me.FieldPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        Me.FieldPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 47.0!))
        Me.FieldPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 47.0!))
        Me.FieldPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'FieldPanelLabel
        '
        ConfigureHint(Me.FieldPanelLabel, "FieldPanelLabel", "حقل جديد في القالب")
        Me.FieldPanelLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.FieldPanelLabel.Appearance.Options.UseFont = True
        '
        'FieldTemplateCaption
        '
        ConfigureCaption(Me.FieldTemplateCaption, "FieldTemplateCaption", "قالب التحليل")
        '
        'FieldTemplateSelector
        '
        ConfigureLookup(Me.FieldTemplateSelector, "FieldTemplateSelector", "اختر قالب التحليل", "TemplateTitle", "TemplateID")
        Me.FieldTemplateSelector.Margin = New System.Windows.Forms.Padding(4)
        Me.FieldTemplateSelector.Properties.PopupWidth = 520
        Me.FieldTemplateSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TemplateTitle", "القالب", 260))
        Me.FieldTemplateSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Items", "الخدمات", 220))
        Me.FieldTemplateSelector.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.FieldTemplateSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.FieldTemplateSelector.Properties.PopupFilterMode = DevExpress.XtraEditors.PopupFilterMode.Contains
        Me.FieldTemplateSelector.Properties.ShowHeader = True
        '
        'FieldLabelCaption
        '
        ConfigureCaption(Me.FieldLabelCaption, "FieldLabelCaption", "اسم الحقل كما يظهر في التقرير")
        '
        'FieldLabelEditor
        '
        ConfigureEditor(Me.FieldLabelEditor, "FieldLabelEditor")
        Me.FieldLabelEditor.Properties.MaxLength = 200
        Me.FieldLabelEditor.Properties.NullValuePrompt = "مثل Mid% أو CK-MB"
        '
        'FieldUnitCaption
        '
        ConfigureCaption(Me.FieldUnitCaption, "FieldUnitCaption", "الوحدة")
        '
        'FieldUnitEditor
        '
        ConfigureEditor(Me.FieldUnitEditor, "FieldUnitEditor")
        Me.FieldUnitEditor.Properties.MaxLength = 50
        Me.FieldUnitEditor.Properties.NullValuePrompt = "مثل % أو U/L"
        '
        'FieldExpectedCaption
        '
        ConfigureCaption(Me.FieldExpectedCaption, "FieldExpectedCaption", "المدى المرجعي (اختياري)")
        '
        'FieldExpectedEditor
        '
        ConfigureEditor(Me.FieldExpectedEditor, "FieldExpectedEditor")
        Me.FieldExpectedEditor.Properties.MaxLength = 500
        Me.FieldExpectedEditor.Properties.NullValuePrompt = "مثل 3 - 15"
        '
        'BtnCreateField
        '
        ConfigureCommand(Me.BtnCreateField, "BtnCreateField", "إنشاء الحقل وربط الكود", "ينشئ الحقل في آخر القالب ويربط الكود المحدد به", "CreateFieldSvg", resources, 300)
        Me.BtnCreateField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCreateField.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        '
        'BtnCancelField
        '
        ConfigureCommand(Me.BtnCancelField, "BtnCancelField", "إلغاء", "إخفاء لوحة الحقل الجديد", "CloseSvg", resources, 300)
        Me.BtnCancelField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCancelField.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.FieldPanel.Controls.Add(Me.FieldPanelLabel, 0, 0)
        Me.FieldPanel.Controls.Add(Me.FieldTemplateCaption, 0, 1)
        Me.FieldPanel.Controls.Add(Me.FieldTemplateSelector, 0, 2)
        Me.FieldPanel.Controls.Add(Me.FieldLabelCaption, 0, 3)
        Me.FieldPanel.Controls.Add(Me.FieldLabelEditor, 0, 4)
        Me.FieldPanel.Controls.Add(Me.FieldUnitCaption, 0, 5)
        Me.FieldPanel.Controls.Add(Me.FieldUnitEditor, 0, 6)
        Me.FieldPanel.Controls.Add(Me.FieldExpectedCaption, 0, 7)
        Me.FieldPanel.Controls.Add(Me.FieldExpectedEditor, 0, 8)
        Me.FieldPanel.Controls.Add(Me.BtnCreateField, 0, 9)
        Me.FieldPanel.Controls.Add(Me.BtnCancelField, 0, 10)
        '
        'BtnSaveCodes
        '
        ConfigureCommand(Me.BtnSaveCodes, "BtnSaveCodes", "حفظ الأكواد", "حفظ كل تعديلات الأكواد دفعة واحدة (Ctrl+S)", "SaveSvg", resources, 130)
        '
        'BtnAddCode
        '
        ConfigureCommand(Me.BtnAddCode, "BtnAddCode", "إضافة كود", "إضافة سطر كود يدويًا", "AddSvg", resources, 120)
        '
        'BtnAddField
        '
        ConfigureCommand(Me.BtnAddField, "BtnAddField", "إنشاء حقل وربطه", "ينشئ في القالب حقلًا للكود المحدد غير المربوط (بالاسم والوحدة الصحيحة) و" & _
                "يربطه", "CreateFieldSvg", resources, 160)
        '
        'BtnDeleteCode
        '
        ConfigureCommand(Me.BtnDeleteCode, "BtnDeleteCode", "حذف السطر", "حذف تعيين الكود المحدد؛ القيم المحفوظة سابقًا لا تتغير", "DeleteSvg", resources, 120)
        '
        'BtnReloadCodes
        '
        ConfigureCommand(Me.BtnReloadCodes, "BtnReloadCodes", "إعادة التحميل", "إعادة قراءة الأكواد (تلغي التعديلات غير المحفوظة)", "RefreshSvg", resources, 130)
        Me.BtnReloadCodes.Visible = False
        Me.components.Add(Me.BtnReloadCodes)
        Me.CodePage.Controls.Add(Me.CodeGrid)
        Me.CodePage.Controls.Add(Me.FieldPanel)
        Me.CodePage.Controls.Add(Me.CodeBar)
        '
        'InboxFilter
        '
        Me.InboxFilter.Name = "InboxFilter"
        Me.InboxFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.InboxFilter.Height = 49
        Me.InboxFilter.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.InboxFilter.ColumnCount = 6
        Me.InboxFilter.RowCount = 1
        Me.InboxFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 185.0!))
        Me.InboxFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.InboxFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.InboxFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.InboxFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.InboxFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.InboxFilter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'InboxStatus
        '
        ConfigureEditor(Me.InboxStatus, "InboxStatus")
        Me.InboxStatus.Margin = New System.Windows.Forms.Padding(4, 6, 4, 6)
        Me.InboxStatus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.InboxStatus.Properties.Items.AddRange(New Object() {"كل الرسائل", "بانتظار المراجعة", "تحتاج تدخلاً", "طُبقت على نتيجة", "ضبط جودة", "متجاهلة", "غير " & _
                "مقروءة", "فيها تحاليل غير مطلوبة"})
        Me.InboxStatus.SelectedIndex = 0
        '
        'InboxFromLabel
        '
        ConfigureLabel(Me.InboxFromLabel, "InboxFromLabel", "من :")
        '
        'InboxFrom
        '
        ConfigureDate(Me.InboxFrom, "InboxFrom", "أول يوم")
        '
        'InboxToLabel
        '
        ConfigureLabel(Me.InboxToLabel, "InboxToLabel", "إلى :")
        '
        'InboxTo
        '
        ConfigureDate(Me.InboxTo, "InboxTo", "حتى الآن")
        '
        'InboxSearch
        '
        ConfigureEditor(Me.InboxSearch, "InboxSearch")
        Me.InboxSearch.Margin = New System.Windows.Forms.Padding(4, 6, 4, 6)
        Me.InboxSearch.Properties.NullValuePrompt = "رقم العينة أو رقم الرسالة ثم Enter"
        Me.InboxSearch.Properties.MaxLength = 50
        Me.InboxSearch.Properties.Buttons.Clear()
        Me.InboxSearch.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search))
        Me.InboxSearch.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        '
        'BtnReloadInbox
        '
        ConfigureCommand(Me.BtnReloadInbox, "BtnReloadInbox", "تحديث الرسائل", "تحديث الرسائل الواردة (F5)", "RefreshSvg", resources, 140)
        Me.BtnReloadInbox.Visible = False
        Me.components.Add(Me.BtnReloadInbox)
        '
        'BtnReprocess
        '
        ConfigureCommand(Me.BtnReprocess, "BtnReprocess", "إعادة معالجة", "إعادة معالجة رسائل آخر 7 أيام التي لم تصل قيمها للمريض، بالربط الحالي وعلى" & _
                " أنبوبها نفسه", "ReprocessSvg", resources, 136)
        Me.InboxFilter.Controls.Add(Me.InboxStatus, 0, 0)
        Me.InboxFilter.Controls.Add(Me.InboxFromLabel, 1, 0)
        Me.InboxFilter.Controls.Add(Me.InboxFrom, 2, 0)
        Me.InboxFilter.Controls.Add(Me.InboxToLabel, 3, 0)
        Me.InboxFilter.Controls.Add(Me.InboxTo, 4, 0)
        Me.InboxFilter.Controls.Add(Me.InboxSearch, 5, 0)
        '
        'InboxSplit
        '
        Me.InboxSplit.Name = "InboxSplit"
        Me.InboxSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InboxSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.InboxSplit.FixedPanel = System.Windows.Forms.FixedPanel.None
        Me.InboxSplit.SplitterWidth = 6
        Me.InboxSplit.Panel1MinSize = 60
        Me.InboxSplit.Panel2MinSize = 60
        Me.InboxSplit.Size = New System.Drawing.Size(1140, 520)
        Me.InboxSplit.SplitterDistance = 220
        '
        'MessageGrid
        '
        ConfigureGrid(Me.MessageGrid, Me.MessageView, "MessageGrid")
        '
        'ColReceived
        '
        AddColumn(Me.MessageView, Me.ColReceived, "ReceivedAt", "وقت الورود", 130)
        '
        'ColSample
        '
        AddColumn(Me.MessageView, Me.ColSample, "SampleID", "رقم العينة", 95)
        '
        'ColMessageStatus
        '
        AddColumn(Me.MessageView, Me.ColMessageStatus, "Status", "الحالة", 115)
        '
        'ColValueCount
        '
        AddColumn(Me.MessageView, Me.ColValueCount, "ValueCount", "القيم", 55)
        '
        'ColPendingCount
        '
        AddColumn(Me.MessageView, Me.ColPendingCount, "PendingCount", "للمراجعة", 70)
        '
        'ColQuarantineCount
        '
        AddColumn(Me.MessageView, Me.ColQuarantineCount, "QuarantineCount", "تحتاج تدخلاً", 80)
        '
        'ColUnrequestedCount
        '
        AddColumn(Me.MessageView, Me.ColUnrequestedCount, "UnrequestedCount", "غير مطلوب", 75)
        '
        'ColError
        '
        AddColumn(Me.MessageView, Me.ColError, "ErrorText", "ملاحظة", 330)
        '
        'ColRemote
        '
        AddColumn(Me.MessageView, Me.ColRemote, "RemoteIp", "من عنوان", 110)
        '
        'ColMessageType
        '
        AddColumn(Me.MessageView, Me.ColMessageType, "MessageType", "النوع", 80)
        Me.ColReceived.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColReceived.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm:ss"
        Me.MessageView.OptionsView.ColumnAutoWidth = True
        MirrorColumns(Me.MessageView)
        Me.ColRemote.Visible = False
        Me.ColMessageType.Visible = False
        '
        'DetailBar
        '
        Me.DetailBar.Name = "DetailBar"
        Me.DetailBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.DetailBar.Height = 49
        Me.DetailBar.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.DetailBar.ColumnCount = 2
        Me.DetailBar.RowCount = 1
        Me.DetailBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DetailBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 165.0!))
        Me.DetailBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'DetailCaption
        '
        ConfigureHint(Me.DetailCaption, "DetailCaption", "اختر رسالة لعرض قيمها ونصها الخام؛ الرسائل بلا عينة تُربط يدويًا برقم العينة.")
        '
        'ShowSupersededCheck
        '
        Me.ShowSupersededCheck.Name = "ShowSupersededCheck"
        Me.ShowSupersededCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowSupersededCheck.Margin = New System.Windows.Forms.Padding(4)
        Me.ShowSupersededCheck.Properties.Caption = "إظهار القيم المستبدلة"
        Me.ShowSupersededCheck.ToolTip = "القيم التي استبدلتها إعادة المعالجة أو رسالة أحدث تبقى محفوظة للأثر"
        '
        'BtnLinkSpecimen
        '
        ConfigureCommand(Me.BtnLinkSpecimen, "BtnLinkSpecimen", "ربط الرسالة بعينة", "ربط الرسالة المحددة برقم عينة سيلا (امسح الباركود أو اكتب الرقم)", "LinkSvg", resources, 166)
        '
        'BtnIgnoreMessage
        '
        ConfigureCommand(Me.BtnIgnoreMessage, "BtnIgnoreMessage", "تجاهل الرسالة", "تجاهل الرسالة المحددة بسبب مكتوب؛ يبقى نصها الخام محفوظًا", "IgnoreSvg", resources, 136)
        Me.DetailBar.Controls.Add(Me.DetailCaption, 0, 0)
        Me.DetailBar.Controls.Add(Me.ShowSupersededCheck, 1, 0)
        '
        'DetailTabs
        '
        Me.DetailTabs.Name = "DetailTabs"
        Me.DetailTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.ValuesPage, Me.RawPage})
        '
        'ValuesPage
        '
        Me.ValuesPage.Name = "ValuesPage"
        Me.ValuesPage.Text = "القيم"
        '
        'RawPage
        '
        Me.RawPage.Name = "RawPage"
        Me.RawPage.Text = "النص الخام"
        ConfigurePageIcon(Me.ValuesPage, "TabValuesSvg", resources)
        ConfigurePageIcon(Me.RawPage, "TabRawSvg", resources)
        Me.DetailTabs.SelectedTabPage = Me.ValuesPage
        '
        'ResultGrid
        '
        ConfigureGrid(Me.ResultGrid, Me.ResultView, "ResultGrid")
        '
        'ColResultItem
        '
        AddColumn(Me.ResultView, Me.ColResultItem, "ItemName", "التحليل", 140)
        '
        'ColResultField
        '
        AddColumn(Me.ResultView, Me.ColResultField, "FieldLabel", "حقل سيلا", 120)
        '
        'ColResultCode
        '
        AddColumn(Me.ResultView, Me.ColResultCode, "DeviceCode", "كود الجهاز", 75)
        '
        'ColResultName
        '
        AddColumn(Me.ResultView, Me.ColResultName, "DeviceName", "اسم الجهاز للاختبار", 120)
        '
        'ColRawValue
        '
        AddColumn(Me.ResultView, Me.ColRawValue, "RawValue", "قيمة الجهاز", 85)
        '
        'ColRawUnit
        '
        AddColumn(Me.ResultView, Me.ColRawUnit, "RawUnit", "وحدته", 70)
        '
        'ColConverted
        '
        AddColumn(Me.ResultView, Me.ColConverted, "ConvertedValue", "القيمة في سيلا", 90)
        '
        'ColConvertedUnit
        '
        AddColumn(Me.ResultView, Me.ColConvertedUnit, "TargetUnit", "وحدة سيلا", 75)
        '
        'ColFlag
        '
        AddColumn(Me.ResultView, Me.ColFlag, "FlagText", "علم", 50)
        '
        'ColReference
        '
        AddColumn(Me.ResultView, Me.ColReference, "ReferenceText", "مدى الجهاز", 90)
        '
        'ColResultStatus
        '
        AddColumn(Me.ResultView, Me.ColResultStatus, "Status", "الحالة", 100)
        '
        'ColResultReason
        '
        AddColumn(Me.ResultView, Me.ColResultReason, "StatusReason", "السبب", 260)
        Me.ResultView.OptionsView.ColumnAutoWidth = True
        MirrorColumns(Me.ResultView)
        Me.ValuesPage.Controls.Add(Me.ResultGrid)
        '
        'RawMemo
        '
        Me.RawMemo.Name = "RawMemo"
        Me.RawMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RawMemo.Properties.ReadOnly = True
        Me.RawMemo.Properties.WordWrap = False
        Me.RawMemo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.RawMemo.Properties.Appearance.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.RawMemo.Properties.Appearance.Options.UseFont = True
        Me.RawMemo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.RawMemo.Properties.Appearance.Options.UseTextOptions = True
        Me.RawMemo.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'RawBar
        '
        Me.RawBar.Name = "RawBar"
        Me.RawBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RawBar.Height = 49
        Me.RawBar.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.RawBar.ColumnCount = 2
        Me.RawBar.RowCount = 1
        Me.RawBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RawBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.RawBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'RawInfo
        '
        ConfigureHint(Me.RawInfo, "RawInfo", "يُعرض أول 20 ألف حرف من الرسالة؛ «النص كاملًا» يقرأ الباقي.")
        '
        'BtnFullRaw
        '
        ConfigureCommand(Me.BtnFullRaw, "BtnFullRaw", "النص كاملًا", "قراءة نص الرسالة الخام كاملًا (قد يكون كبيرًا)", "TabRawSvg", resources, 196)
        Me.BtnFullRaw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnFullRaw.Enabled = False
        Me.RawBar.Controls.Add(Me.RawInfo, 0, 0)
        Me.RawBar.Controls.Add(Me.BtnFullRaw, 1, 0)
        Me.RawPage.Controls.Add(Me.RawMemo)
        Me.RawPage.Controls.Add(Me.RawBar)
        Me.InboxSplit.Panel1.Controls.Add(Me.MessageGrid)
        Me.InboxSplit.Panel2.Controls.Add(Me.DetailTabs)
        Me.InboxSplit.Panel2.Controls.Add(Me.DetailBar)
        Me.InboxPage.Controls.Add(Me.InboxSplit)
        Me.InboxPage.Controls.Add(Me.InboxFilter)
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "اختر القسم والجهاز.")
        Me.StatusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        '
        'BtnRefresh
        '
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث الأقسام والأجهزة والتبويب المفتوح (F5)", "RefreshSvg", resources, 100)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRailTable(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.BtnSaveConnection, Me.BtnTestPort, Me.BtnFirewall, Me.BtnGuide, Me.BtnSaveCodes, Me.BtnAutoMap, Me.BtnAddCode, Me.BtnAddField, Me.BtnDeleteCode, Me.BtnLinkSpecimen, Me.BtnIgnoreMessage, Me.BtnReprocess}, New System.Windows.Forms.Control() {Me.BtnRefresh}, System.Windows.Forms.DockStyle.Bottom)
        Dim hiddenCommands() As DevExpress.XtraEditors.SimpleButton = {Me.BtnSaveCodes, Me.BtnAutoMap, Me.BtnAddCode, Me.BtnAddField, Me.BtnDeleteCode, Me.BtnLinkSpecimen, Me.BtnIgnoreMessage, Me.BtnReprocess}
        For Each hiddenCommand As DevExpress.XtraEditors.SimpleButton In hiddenCommands
            hiddenCommand.Visible = False
        Next
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.ContextBar)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailTabs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClinicSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InstrumentSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewDeviceGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LiveGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GuideGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProtocolSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PortEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HostEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeviceIpEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CharsetSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FamilySelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListeningCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LiveMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewDeviceName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewDeviceModel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewDeviceSerial.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldTemplateSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldLabelEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldUnitEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldExpectedEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeviceTemplateSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowSettingsCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowSupersededCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodeView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoField, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoFactor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoDecimals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxSearch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InboxSplit.Panel1.ResumeLayout(False)
        Me.InboxSplit.Panel2.ResumeLayout(False)
        Me.InboxSplit.ResumeLayout(False)
        CType(Me.MessageGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResultView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RawMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
