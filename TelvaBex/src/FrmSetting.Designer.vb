Partial Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSetting))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New System.Windows.Forms.Panel()
        ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        SaveStatus = New SilaSaveStatusBar()
        Commands = New System.Windows.Forms.TableLayoutPanel()
        btn_save = New DevExpress.XtraEditors.SimpleButton()
        BtnHospitalBootstrap = New DevExpress.XtraEditors.SimpleButton()
        btn_stop_prog = New DevExpress.XtraEditors.SimpleButton()
        btn_message = New DevExpress.XtraEditors.SimpleButton()
        BtnClose = New DevExpress.XtraEditors.SimpleButton()
        BtnMainDevice = New DevExpress.XtraEditors.SimpleButton()
        GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        CardMasrofNisba = New DevExpress.XtraEditors.LabelControl()
        ProgLogOut = New DevExpress.XtraEditors.LabelControl()
        VerNumber = New DevExpress.XtraEditors.LabelControl()
        LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        ProgGroupName = New DevExpress.XtraEditors.ComboBoxEdit()
        ProgGroupNo = New DevExpress.XtraEditors.TextEdit()
        BtnShowUser = New DevExpress.XtraEditors.SimpleButton()
        BtnDeleteProg = New DevExpress.XtraEditors.SimpleButton()
        XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageInvoices = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageInventory = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageDimensions = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageNumbers = New DevExpress.XtraTab.XtraTabPage()
        NumberFormatGroup = New DevExpress.XtraEditors.GroupControl()
        NumberFormatQuantityLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatAmountLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatCostLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatPriceLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatRateLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatPercentLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatHintLabel = New DevExpress.XtraEditors.LabelControl()
        NumberFormatPreviewLabel = New DevExpress.XtraEditors.LabelControl()
        DisplayDecimalsQuantity = New DevExpress.XtraEditors.SpinEdit()
        DisplayDecimalsAmount = New DevExpress.XtraEditors.SpinEdit()
        DisplayDecimalsCost = New DevExpress.XtraEditors.SpinEdit()
        DisplayDecimalsPrice = New DevExpress.XtraEditors.SpinEdit()
        DisplayDecimalsRate = New DevExpress.XtraEditors.SpinEdit()
        DisplayDecimalsPercent = New DevExpress.XtraEditors.SpinEdit()
        XtraTabPageDevices = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageHospital = New DevExpress.XtraTab.XtraTabPage()
        HospitalInpatientGroup = New DevExpress.XtraEditors.GroupControl()
        HospitalAutoRoomInvoiceToggle = New DevExpress.XtraEditors.ToggleSwitch()
        HospitalStructuredPrescriptionToggle = New DevExpress.XtraEditors.ToggleSwitch()
        HospitalNoteLabel = New DevExpress.XtraEditors.LabelControl()
        HospitalPharmacyGroup = New DevExpress.XtraEditors.GroupControl()
        HospitalPharmacySheetLabel = New DevExpress.XtraEditors.LabelControl()
        HospitalPharmacySheetName = New DevExpress.XtraEditors.ButtonEdit()
        HospitalOverdueLabel = New DevExpress.XtraEditors.LabelControl()
        HospitalOverdueMinutesSpin = New DevExpress.XtraEditors.SpinEdit()
        HospitalCatalogLabel = New DevExpress.XtraEditors.LabelControl()
        HospitalCatalogStatus = New DevExpress.XtraEditors.LabelControl()
        HospitalAdmissionFeeLabel = New DevExpress.XtraEditors.LabelControl()
        HospitalAdmissionFeeName = New DevExpress.XtraEditors.ButtonEdit()
        BtnHospitalPharmacyCatalog = New DevExpress.XtraEditors.SimpleButton()
        XtraTabPageSystemSetting = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageStore = New DevExpress.XtraTab.XtraTabPage()
        GeneralCompanyGroup = New DevExpress.XtraEditors.GroupControl()
        GeneralOperationGroup = New DevExpress.XtraEditors.GroupControl()
        GeneralRemindersGroup = New DevExpress.XtraEditors.GroupControl()
        LabelReminderLead = New DevExpress.XtraEditors.LabelControl()
        ReminderDefaultLeadMinutes = New DevExpress.XtraEditors.SpinEdit()
        CalendarReminders = New DevExpress.XtraEditors.ToggleSwitch()
        ReminderSound = New DevExpress.XtraEditors.ToggleSwitch()
        ReminderNotifyAllUsers = New DevExpress.XtraEditors.ToggleSwitch()
        LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        YearStartDate = New DevExpress.XtraEditors.DateEdit()
        LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        CurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        CurrID = New DevExpress.XtraEditors.TextEdit()
        LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        DefultUnity = New DevExpress.XtraEditors.TextEdit()
        LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        WorkHouer = New DevExpress.XtraEditors.SpinEdit()
        LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        EventTime = New DevExpress.XtraEditors.TextEdit()
        LabelControl100 = New DevExpress.XtraEditors.LabelControl()
        defult_lang = New DevExpress.XtraEditors.TextEdit()
        LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        BackupPath = New DevExpress.XtraEditors.TextEdit()
        LabelBackupDailyTime = New DevExpress.XtraEditors.LabelControl()
        BackupDailyTime = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelBackupIntervalHours = New DevExpress.XtraEditors.LabelControl()
        BackupIntervalHours = New DevExpress.XtraEditors.SpinEdit()
        LabelBackupKeepDays = New DevExpress.XtraEditors.LabelControl()
        BackupKeepDays = New DevExpress.XtraEditors.SpinEdit()
        StopAutoBackup = New DevExpress.XtraEditors.ToggleSwitch()
        AllowLocalUpdate = New DevExpress.XtraEditors.ToggleSwitch()
        StopAutoClose = New DevExpress.XtraEditors.ToggleSwitch()
        SendDiagnosticsToVelrato = New DevExpress.XtraEditors.ToggleSwitch()
        DocumentClassificationToggle = New DevExpress.XtraEditors.ToggleSwitch()
        ClassicShellToggle = New DevExpress.XtraEditors.ToggleSwitch()
        AutoUpdateCheck = New DevExpress.XtraEditors.ToggleSwitch()
        InvoiceEntryGroup = New DevExpress.XtraEditors.GroupControl()
        InvoicePostingGroup = New DevExpress.XtraEditors.GroupControl()
        InvoicePrintGroup = New DevExpress.XtraEditors.GroupControl()
        ChFatoraLiveEnter = New DevExpress.XtraEditors.ToggleSwitch()
        ChFatoraBarcode = New DevExpress.XtraEditors.ToggleSwitch()
        SearchWithOutEnter = New DevExpress.XtraEditors.ToggleSwitch()
        ChSmartItemSearch = New DevExpress.XtraEditors.ToggleSwitch()
        AlowRepeateItem = New DevExpress.XtraEditors.ToggleSwitch()
        StopAutoSelectUnity = New DevExpress.XtraEditors.ToggleSwitch()
        ShowMaxUnityKmia = New DevExpress.XtraEditors.ToggleSwitch()
        ShowAlbaad = New DevExpress.XtraEditors.ToggleSwitch()
        HideFatoraDetails = New DevExpress.XtraEditors.ToggleSwitch()
        AllowTaqreep = New DevExpress.XtraEditors.ToggleSwitch()
        NewAfterSave = New DevExpress.XtraEditors.ToggleSwitch()
        ShowSadadForm = New DevExpress.XtraEditors.ToggleSwitch()
        ConvertFatoraWithSameDate = New DevExpress.XtraEditors.ToggleSwitch()
        SetMandobSarNisbaPay = New DevExpress.XtraEditors.ToggleSwitch()
        SetNisbaTreeByFatora = New DevExpress.XtraEditors.ToggleSwitch()
        LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        TempCardMasrofNisba = New DevExpress.XtraEditors.TextEdit()
        PrintAfterSave = New DevExpress.XtraEditors.ToggleSwitch()
        PrintFatoraDirect = New DevExpress.XtraEditors.ToggleSwitch()
        HideFatoraQR = New DevExpress.XtraEditors.ToggleSwitch()
        HideTreeMelsavel = New DevExpress.XtraEditors.ToggleSwitch()
        GroupTalabyaPrinter = New DevExpress.XtraEditors.ToggleSwitch()
        InventoryCostGroup = New DevExpress.XtraEditors.GroupControl()
        InventoryItemsGroup = New DevExpress.XtraEditors.GroupControl()
        CostAsSarShra = New DevExpress.XtraEditors.ToggleSwitch()
        SkipSetItemOrHesabMelsavel = New DevExpress.XtraEditors.ToggleSwitch()
        SkipCheackItemMelsavel = New DevExpress.XtraEditors.ToggleSwitch()
        AllowGift = New DevExpress.XtraEditors.ToggleSwitch()
        AutoFatoraTempShra = New DevExpress.XtraEditors.ToggleSwitch()
        EnterFatoraGarmetra = New DevExpress.XtraEditors.ToggleSwitch()
        ManufacturingEffectiveCorrectionToggle = New DevExpress.XtraEditors.ToggleSwitch()
        OrderWorkflowGroup = New DevExpress.XtraEditors.GroupControl()
        OrderWorkflowToggle = New DevExpress.XtraEditors.ToggleSwitch()
        OrderAutoPermitCheck = New DevExpress.XtraEditors.CheckEdit()
        AskCurrencyRate = New DevExpress.XtraEditors.ToggleSwitch()
        OrderApprovalLimitLabel = New DevExpress.XtraEditors.LabelControl()
        OrderApprovalLimitEditor = New DevExpress.XtraEditors.SpinEdit()
        PurchaseVarianceLabel = New DevExpress.XtraEditors.LabelControl()
        PurchaseVarianceEditor = New DevExpress.XtraEditors.SpinEdit()
        OrderReceiptBookLabel = New DevExpress.XtraEditors.LabelControl()
        OrderReceiptBookName = New DevExpress.XtraEditors.ComboBoxEdit()
        OrderReceiptBookID = New DevExpress.XtraEditors.TextEdit()
        OrderIssueBookLabel = New DevExpress.XtraEditors.LabelControl()
        OrderIssueBookName = New DevExpress.XtraEditors.ComboBoxEdit()
        OrderIssueBookID = New DevExpress.XtraEditors.TextEdit()
        OrderWorkOrderToggle = New DevExpress.XtraEditors.ToggleSwitch()
        OrderProductionValuationLabel = New DevExpress.XtraEditors.LabelControl()
        OrderProductionValuationEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        OrderProductionBookLabel = New DevExpress.XtraEditors.LabelControl()
        OrderProductionBookName = New DevExpress.XtraEditors.ComboBoxEdit()
        OrderProductionBookID = New DevExpress.XtraEditors.TextEdit()
        OrderProductionCreditLabel = New DevExpress.XtraEditors.LabelControl()
        OrderProductionCreditName = New DevExpress.XtraEditors.ComboBoxEdit()
        OrderProductionCreditID = New DevExpress.XtraEditors.TextEdit()
        OrderWorkflowNoteLabel = New DevExpress.XtraEditors.LabelControl()
        OrderWorkflowSetupButton = New DevExpress.XtraEditors.SimpleButton()
        OrderLegacyLinkButton = New DevExpress.XtraEditors.SimpleButton()
        DimensionsCompanyGroup = New DevExpress.XtraEditors.GroupControl()
        DimensionsAccountsGroup = New DevExpress.XtraEditors.GroupControl()
        UseCostCentersToggle = New DevExpress.XtraEditors.ToggleSwitch()
        UseBranchesToggle = New DevExpress.XtraEditors.ToggleSwitch()
        UseProjectsToggle = New DevExpress.XtraEditors.ToggleSwitch()
        EnterProjectToggle = New DevExpress.XtraEditors.ToggleSwitch()
        ProjectBudgetAlertLabel = New DevExpress.XtraEditors.LabelControl()
        ProjectBudgetAlertEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        UseItemExpiryDatesToggle = New DevExpress.XtraEditors.ToggleSwitch()
        DimensionsNoteLabel = New DevExpress.XtraEditors.LabelControl()
        EnterTreeCost = New DevExpress.XtraEditors.ToggleSwitch()
        ShowTreeAsTreeCost = New DevExpress.XtraEditors.ToggleSwitch()
        DevicesPrintersGroup = New DevExpress.XtraEditors.GroupControl()
        DevicesBarcodeGroup = New DevExpress.XtraEditors.GroupControl()
        LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        CasherPrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        CodePrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        PaperType = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        CodeLabelSize = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        MezanCode = New DevExpress.XtraEditors.TextEdit()
        LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        BarcodeReaderImagePath = New DevExpress.XtraEditors.TextEdit()
        BtnSelectImage = New DevExpress.XtraEditors.SimpleButton()
        CashierAgentGroup = New DevExpress.XtraEditors.GroupControl()
        CashierAgentToggle = New DevExpress.XtraEditors.ToggleSwitch()
        CashierAgentStatusLabel = New DevExpress.XtraEditors.LabelControl()
        OfflineWorkGroup = New DevExpress.XtraEditors.GroupControl()
        OfflineWorkToggle = New DevExpress.XtraEditors.ToggleSwitch()
        OfflineStatusLabel = New DevExpress.XtraEditors.LabelControl()
        OfflineNoteLabel = New DevExpress.XtraEditors.LabelControl()
        OfflinePrepareButton = New DevExpress.XtraEditors.SimpleButton()
        CloudMailboxToggle = New DevExpress.XtraEditors.ToggleSwitch()
        CloudMailboxHintLabel = New DevExpress.XtraEditors.LabelControl()
        XtraTabControl2 = New DevExpress.XtraTab.XtraTabControl()
        XtraTabPageActivity = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageBioTime = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPage5 = New DevExpress.XtraTab.XtraTabPage()
        XtraTabPageMaintenance = New DevExpress.XtraTab.XtraTabPage()
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        SystemType = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        TreeType = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelJardType = New DevExpress.XtraEditors.LabelControl()
        TreeJardType = New DevExpress.XtraEditors.ComboBoxEdit()
        GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        SystemEdit_Resturant = New DevExpress.XtraEditors.ToggleSwitch()
        SystemEdit_Car = New DevExpress.XtraEditors.ToggleSwitch()
        SystemEdit_Service = New DevExpress.XtraEditors.ToggleSwitch()
        SystemEdit_Gartefen = New DevExpress.XtraEditors.ToggleSwitch()
        SystemEdit_Welvezo = New DevExpress.XtraEditors.ToggleSwitch()
        SystemEdit_PelteZa = New DevExpress.XtraEditors.ToggleSwitch()
        SystemEdit_Marble = New DevExpress.XtraEditors.ToggleSwitch()
        ActivityChoice = New DevExpress.XtraEditors.RadioGroup()
        ActivityFlagsHost = New System.Windows.Forms.Panel()
        LabelBioServerType = New DevExpress.XtraEditors.LabelControl()
        BioTimeServerType = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelBioVersion = New DevExpress.XtraEditors.LabelControl()
        BioTimeVersion = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        BioTimeUrl = New DevExpress.XtraEditors.TextEdit()
        LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        BioServerName = New System.Windows.Forms.TextBox()
        LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        BioDatabaseName = New System.Windows.Forms.TextBox()
        LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        BioUserName = New System.Windows.Forms.TextBox()
        LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        BioPassword = New System.Windows.Forms.TextBox()
        LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        TOKEN = New DevExpress.XtraEditors.TextEdit()
        LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        HomeAssistantURL = New DevExpress.XtraEditors.TextEdit()
        LabelControl25 = New DevExpress.XtraEditors.LabelControl()
        SilaAiApiKey = New DevExpress.XtraEditors.TextEdit()
        LabelSilaAiProvider = New DevExpress.XtraEditors.LabelControl()
        SilaAiProvider = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelSilaAiModel = New DevExpress.XtraEditors.LabelControl()
        SilaAiModel = New DevExpress.XtraEditors.TextEdit()
        LabelSilaAiAgentMode = New DevExpress.XtraEditors.LabelControl()
        SilaAiAgentMode = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelSilaAiReadonlySqlMode = New DevExpress.XtraEditors.LabelControl()
        SilaAiReadonlySqlMode = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelSilaAiStatusCaption = New DevExpress.XtraEditors.LabelControl()
        LabelSilaAiStatus = New DevExpress.XtraEditors.LabelControl()
        LabelControl28 = New DevExpress.XtraEditors.LabelControl()
        SMSApiKey = New DevExpress.XtraEditors.TextEdit()
        LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        SMSSecretKey = New DevExpress.XtraEditors.TextEdit()
        LabelControl29 = New DevExpress.XtraEditors.LabelControl()
        SMSCallerID = New DevExpress.XtraEditors.TextEdit()
        MaintenanceCommandsGroup = New DevExpress.XtraEditors.GroupControl()
        MaintenanceHintLabel = New DevExpress.XtraEditors.LabelControl()
        MaintenanceCommands = New System.Windows.Forms.FlowLayoutPanel()
        SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        SimpleButton4 = New DevExpress.XtraEditors.SimpleButton()
        MaintenanceMessageGroup = New DevExpress.XtraEditors.GroupControl()
        txt_msg = New DevExpress.XtraEditors.MemoEdit()
        PerformanceLogGroup = New DevExpress.XtraEditors.GroupControl()
        PerformanceLogCommands = New System.Windows.Forms.FlowLayoutPanel()
        BtnPerfRecord = New DevExpress.XtraEditors.SimpleButton()
        BtnPerfStop = New DevExpress.XtraEditors.SimpleButton()
        BtnPerfExport = New DevExpress.XtraEditors.SimpleButton()
        LabelPerfStatus = New DevExpress.XtraEditors.LabelControl()
        TogglePerfScreenshots = New DevExpress.XtraEditors.ToggleSwitch()
        PerformanceStatusTimer = New System.Windows.Forms.Timer(components)
        Dim editors() As DevExpress.XtraEditors.BaseEdit = {DisplayDecimalsQuantity, DisplayDecimalsAmount, DisplayDecimalsCost, DisplayDecimalsPrice, DisplayDecimalsRate, DisplayDecimalsPercent, ProgGroupName, ProgGroupNo, YearStartDate, CurrName, CurrID, DefultUnity, WorkHouer, EventTime, defult_lang, BackupPath, BackupDailyTime, BackupIntervalHours, BackupKeepDays, StopAutoBackup, AllowLocalUpdate, StopAutoClose, SendDiagnosticsToVelrato, AutoUpdateCheck, ReminderDefaultLeadMinutes, CalendarReminders, ReminderSound, ReminderNotifyAllUsers, ChFatoraLiveEnter, ChFatoraBarcode, SearchWithOutEnter, ChSmartItemSearch, AlowRepeateItem, StopAutoSelectUnity, ShowMaxUnityKmia, ShowAlbaad, HideFatoraDetails, AllowTaqreep, NewAfterSave, ShowSadadForm, ConvertFatoraWithSameDate, SetMandobSarNisbaPay, SetNisbaTreeByFatora, TempCardMasrofNisba, PrintAfterSave, PrintFatoraDirect, HideFatoraQR, HideTreeMelsavel, GroupTalabyaPrinter, CostAsSarShra, SkipSetItemOrHesabMelsavel, SkipCheackItemMelsavel, AllowGift, AutoFatoraTempShra, EnterFatoraGarmetra, ManufacturingEffectiveCorrectionToggle, OrderWorkflowToggle, OrderApprovalLimitEditor, PurchaseVarianceEditor, OrderReceiptBookName, OrderReceiptBookID, OrderIssueBookName, OrderIssueBookID, UseCostCentersToggle, UseBranchesToggle, UseProjectsToggle, EnterProjectToggle, UseItemExpiryDatesToggle, EnterTreeCost, ShowTreeAsTreeCost, HospitalAutoRoomInvoiceToggle, HospitalStructuredPrescriptionToggle, HospitalPharmacySheetName, HospitalOverdueMinutesSpin, HospitalAdmissionFeeName, CasherPrinter, CodePrinter, PaperType, CodeLabelSize, MezanCode, BarcodeReaderImagePath, CashierAgentToggle, TogglePerfScreenshots, SystemType, TreeType, TreeJardType, SystemEdit_Resturant, SystemEdit_Car, SystemEdit_Service, SystemEdit_Gartefen, SystemEdit_Welvezo, SystemEdit_PelteZa, SystemEdit_Marble, ActivityChoice, OfflineWorkToggle, CloudMailboxToggle, BioTimeServerType, BioTimeVersion, BioTimeUrl, TOKEN, HomeAssistantURL, SilaAiApiKey, SilaAiProvider, SilaAiModel, SilaAiAgentMode, SilaAiReadonlySqlMode, SMSApiKey, SMSSecretKey, SMSCallerID, txt_msg}
        Dim groups() As DevExpress.XtraEditors.GroupControl = {NumberFormatGroup, OfflineWorkGroup, ScopeGroup, GroupInVisibleField, GeneralCompanyGroup, GeneralOperationGroup, GeneralRemindersGroup, InvoiceEntryGroup, InvoicePostingGroup, InvoicePrintGroup, InventoryCostGroup, InventoryItemsGroup, OrderWorkflowGroup, DimensionsCompanyGroup, DimensionsAccountsGroup, DevicesPrintersGroup, DevicesBarcodeGroup, CashierAgentGroup, HospitalInpatientGroup, HospitalPharmacyGroup, GroupControl1, GroupControl2, MaintenanceCommandsGroup, MaintenanceMessageGroup, PerformanceLogGroup}
        For Each control As DevExpress.XtraEditors.BaseEdit In editors
            CType(control.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Next
        CType(YearStartDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        For Each group As DevExpress.XtraEditors.GroupControl In groups
            CType(group, System.ComponentModel.ISupportInitialize).BeginInit()
            group.SuspendLayout()
        Next
        CType(XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        XtraTabControl1.SuspendLayout()
        CType(XtraTabControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        XtraTabControl2.SuspendLayout()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()
        '
        'HeaderLabel
        '
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "إعدادات النظام"
        '
        'DescriptionLabel
        '
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "الإعدادات العامة تسري على كل المستخدمين، واختيار مجموعة يخصّص نسختها. للدفاتر المالية إعدادات خاصة في شاشاتها."
        '
        'Body
        '
        Body.Name = "Body"
        Body.Dock = System.Windows.Forms.DockStyle.Fill
        Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'ScopeGroup
        '
        ConfigureGroup(ScopeGroup, "ScopeGroup", "نطاق الإعدادات")
        ScopeGroup.Dock = System.Windows.Forms.DockStyle.Top
        ScopeGroup.Height = 64
        Dim scopeTable As New System.Windows.Forms.TableLayoutPanel
        scopeTable.Name = "ScopeTable"
        scopeTable.Dock = System.Windows.Forms.DockStyle.Fill
        scopeTable.Padding = New System.Windows.Forms.Padding(8, 1, 8, 1)
        scopeTable.ColumnCount = 4
        scopeTable.RowCount = 1
        scopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        scopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        scopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        scopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        scopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        PlaceLabel(scopeTable, LabelControl15, "LabelControl15", "المجموعة :", 0, 0)
        ProgGroupName.Name = "ProgGroupName"
        ProgGroupName.Properties.Appearance.Options.UseTextOptions = True
        ProgGroupName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProgGroupName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ProgGroupName.Properties.AutoComplete = False
        ProgGroupName.Properties.Buttons.Clear()
        ProgGroupName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ProgGroupName.Properties.NullValuePrompt = "الإعدادات العامة للشركة — اختر مجموعة لتخصيص إعداداتها"
        ProgGroupName.Properties.NullValuePromptShowForEmptyValue = True
        ProgGroupName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProgGroupName.TabStop = False
        ProgGroupName.Tag = "CLEAR"
        ProgGroupName.ToolTip = "فارغ = الإعدادات العامة للشركة. اختيار مجموعة صلاحيات يعرض إعداداتها الخاصة أو يعرض نسخ الإعدادات العامة لها."
        PlaceEditor(scopeTable, ProgGroupName, 1, 0, 1)
        BtnShowUser.Name = "BtnShowUser"
        BtnShowUser.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnShowUser.ImageOptions.SvgImage = CType(resources.GetObject("BtnShowUser.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnShowUser.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        BtnShowUser.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnShowUser.Size = New System.Drawing.Size(32, 32)
        BtnShowUser.Anchor = System.Windows.Forms.AnchorStyles.None
        BtnShowUser.TabStop = False
        BtnShowUser.ToolTip = "عرض المستخدمين في المجموعة"
        BtnShowUser.AccessibleName = BtnShowUser.ToolTip
        scopeTable.Controls.Add(BtnShowUser, 2, 0)
        BtnDeleteProg.Name = "BtnDeleteProg"
        BtnDeleteProg.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnDeleteProg.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteProg.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnDeleteProg.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        BtnDeleteProg.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnDeleteProg.Size = New System.Drawing.Size(32, 32)
        BtnDeleteProg.Anchor = System.Windows.Forms.AnchorStyles.None
        BtnDeleteProg.TabStop = False
        BtnDeleteProg.ToolTip = "حذف إعدادات المجموعة"
        BtnDeleteProg.AccessibleName = BtnDeleteProg.ToolTip
        scopeTable.Controls.Add(BtnDeleteProg, 3, 0)
        ScopeGroup.Controls.Add(scopeTable)
        '
        'XtraTabPage1 : عام — الإعدادات العامة تسري على كل المستخدمين؛
        'وعند اختيار مجموعة تُنسخ هذه الإعدادات عنها ويخصّص نسختها.
        '
        ConfigurePage(XtraTabPage1, "XtraTabPage1", "عام", "TabGeneralSvg", resources)
        '
        'GeneralCompanyGroup: بيانات الشركة الأساسية
        '
        ConfigureGroup(GeneralCompanyGroup, "GeneralCompanyGroup", "الشركة والسنة المالية")
        GeneralCompanyGroup.Dock = System.Windows.Forms.DockStyle.Top
        GeneralCompanyGroup.Height = GroupHeight(3)
        Dim GeneralCompanyTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("GeneralCompanyTable", 3)
        PlaceLabel(GeneralCompanyTable, LabelControl9, "LabelControl9", "بداية العام المالي :", 0, 0)
        YearStartDate.Name = "YearStartDate"
        YearStartDate.EditValue = Nothing
        YearStartDate.Properties.Buttons.Clear()
        YearStartDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        YearStartDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        YearStartDate.Properties.Appearance.Options.UseTextOptions = True
        YearStartDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        YearStartDate.Tag = "CLEAR"
        YearStartDate.ToolTip = "إلزامي للحفظ."
        PlaceEditor(GeneralCompanyTable, YearStartDate, 1, 0, 1)
        PlaceLabel(GeneralCompanyTable, LabelControl6, "LabelControl6", "العملة الافتراضية :", 2, 0)
        CurrName.Name = "CurrName"
        CurrName.Properties.Appearance.Options.UseTextOptions = True
        CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CurrName.Properties.Buttons.Clear()
        CurrName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CurrName.TabStop = False
        CurrName.Tag = "CLEAR"
        PlaceEditor(GeneralCompanyTable, CurrName, 3, 0, 1)
        PlaceLabel(GeneralCompanyTable, LabelControl8, "LabelControl8", "الوحدة الافتراضية :", 0, 1)
        ConfigureCenteredText(DefultUnity, "DefultUnity")
        DefultUnity.TabStop = False
        DefultUnity.Tag = "CLEAR"
        PlaceEditor(GeneralCompanyTable, DefultUnity, 1, 1, 1)
        PlaceLabel(GeneralCompanyTable, LabelControl10, "LabelControl10", "ساعات العمل :", 2, 1)
        WorkHouer.Name = "WorkHouer"
        WorkHouer.EditValue = CType(1, Decimal)
        WorkHouer.Properties.Appearance.Options.UseTextOptions = True
        WorkHouer.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        WorkHouer.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        WorkHouer.Properties.Buttons.Clear()
        WorkHouer.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        WorkHouer.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        WorkHouer.Properties.MaxValue = CType(24, Decimal)
        WorkHouer.Properties.MinValue = CType(1, Decimal)
        WorkHouer.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        WorkHouer.TabStop = False
        WorkHouer.Tag = "CLEAR"
        PlaceEditor(GeneralCompanyTable, WorkHouer, 3, 1, 1)
        PlaceLabel(GeneralCompanyTable, LabelControl24, "LabelControl24", "ساعات الحدث في التقويم :", 0, 2)
        ConfigureCenteredText(EventTime, "EventTime")
        EventTime.EnterMoveNextControl = True
        EventTime.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        EventTime.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        EventTime.Properties.MaxLength = 50
        PlaceEditor(GeneralCompanyTable, EventTime, 1, 2, 1)
        PlaceLabel(GeneralCompanyTable, LabelControl100, "LabelControl100", "اللغة الافتراضية :", 2, 2)
        ConfigureCenteredText(defult_lang, "defult_lang")
        defult_lang.TabStop = False
        defult_lang.Properties.ReadOnly = True
        defult_lang.Tag = "CLEAR"
        PlaceEditor(GeneralCompanyTable, defult_lang, 3, 2, 1)
        GeneralCompanyGroup.Controls.Add(GeneralCompanyTable)
        '
        'GeneralOperationGroup: تشغيل النظام — مربعات تفعيل + النسخ الاحتياطي
        '
        ConfigureGroup(GeneralOperationGroup, "GeneralOperationGroup", "التشغيل والنسخ الاحتياطي")
        GeneralOperationGroup.Dock = System.Windows.Forms.DockStyle.Top
        GeneralOperationGroup.Height = GroupHeight(4)
        Dim GeneralOperationTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("GeneralOperationToggles", 2)
        PlaceToggle(GeneralOperationTable, StopAutoBackup, "StopAutoBackup", "إيقاف النسخ الاحتياطي", 0, 0)
        PlaceToggle(GeneralOperationTable, AllowLocalUpdate, "AllowLocalUpdate", "تفعيل التحديث على الشبكة", 1, 0)
        PlaceToggle(GeneralOperationTable, StopAutoClose, "StopAutoClose", "إيقاف الإغلاق التلقائي عند فقد الاتصال", 2, 0)
        PlaceToggle(GeneralOperationTable, SendDiagnosticsToVelrato, "SendDiagnosticsToVelrato", "إرسال بلاغات الأخطاء إلى سيلا", 0, 1)
        SendDiagnosticsToVelrato.ToolTip = "عند ظهور خطأ تقني يرسل البرنامج تفاصيله الفنية إلى شركة سيلا تلقائيًا لتحسين البرنامج ودعمك، مع مواصفات جهازك مرة واحدة يوميًا. لا يُرسل فواتير ولا أسماء ولا مبالغ ولا أي بيانات محاسبية."
        PlaceToggle(GeneralOperationTable, AutoUpdateCheck, "AutoUpdateCheck", "التحقق من التحديثات تلقائيًا", 1, 1)
        AutoUpdateCheck.ToolTip = "يفحص البرنامج مرة واحدة يوميًا بعد الدخول إن كان لاشتراكك إصدار أحدث، فتظهر رسالة «يوجد تحديث جديد» وزرّا «حدّث الآن» و«لاحقًا». لا يُطبَّق شيء قبل موافقتك، وزر «البحث عن تحديثات» يعمل دائمًا."
        PlaceToggle(GeneralOperationTable, DocumentClassificationToggle, "DocumentClassificationToggle", "تفعيل سرية المستندات", 2, 1)
        DocumentClassificationToggle.ToolTip = "يظهر في الفواتير والإيصالات والقيود والسندات خيار «السرية»: عادي أو سري أو سري للغاية. المستند السري لا يراه إلا من أُعطي صلاحيته في شاشة الصلاحيات. يُطبَّق بعد إعادة الدخول، ويصبح اعتماد المستندات على أكثر من جهاز أبطأ قليلًا لأن البرنامج يتحقق من السرية في كل اعتماد."
        Dim GeneralBackupTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("GeneralBackupTable", 2)
        GeneralBackupTable.Dock = System.Windows.Forms.DockStyle.Top
        GeneralBackupTable.Height = 68
        PlaceLabel(GeneralBackupTable, LabelBackupDailyTime, "LabelBackupDailyTime", "النسخة اليومية الساعة :", 0, 0)
        BackupDailyTime.Name = "BackupDailyTime"
        BackupDailyTime.EditValue = "02:00"
        BackupDailyTime.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BackupDailyTime.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        BackupDailyTime.Properties.Appearance.Options.UseTextOptions = True
        BackupDailyTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BackupDailyTime.Properties.Items.AddRange(New Object() {"00:00", "01:00", "02:00", "03:00", "04:00", "05:00", "06:00", "07:00", "08:00", "09:00", "10:00", "11:00", "12:00", "13:00", "14:00", "15:00", "16:00", "17:00", "18:00", "19:00", "20:00", "21:00", "22:00", "23:00"})
        BackupDailyTime.TabStop = False
        BackupDailyTime.ToolTip = "وقت النسخة اليومية التلقائية على الجهاز الرئيسي (الافتراضي 02:00). إن كان الجهاز مطفأً وقتها تؤخذ عند أول تشغيل."
        PlaceEditor(GeneralBackupTable, BackupDailyTime, 1, 0, 1)
        PlaceLabel(GeneralBackupTable, LabelBackupIntervalHours, "LabelBackupIntervalHours", "نسخة دورية كل (ساعة) :", 2, 0)
        BackupIntervalHours.Name = "BackupIntervalHours"
        BackupIntervalHours.EditValue = CType(6, Decimal)
        BackupIntervalHours.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        BackupIntervalHours.Properties.Appearance.Options.UseTextOptions = True
        BackupIntervalHours.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BackupIntervalHours.Properties.IsFloatValue = False
        BackupIntervalHours.Properties.MinValue = CType(0, Decimal)
        BackupIntervalHours.Properties.MaxValue = CType(24, Decimal)
        BackupIntervalHours.TabStop = False
        BackupIntervalHours.ToolTip = "نسخة إضافية خلال اليوم كل هذا العدد من الساعات (الافتراضي 6، وصفر = اليومية فقط). تُحفظ يومين."
        PlaceEditor(GeneralBackupTable, BackupIntervalHours, 3, 0, 1)
        PlaceLabel(GeneralBackupTable, LabelBackupKeepDays, "LabelBackupKeepDays", "الاحتفاظ بالنسخ (يوم) :", 0, 1)
        BackupKeepDays.Name = "BackupKeepDays"
        BackupKeepDays.EditValue = CType(7, Decimal)
        BackupKeepDays.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        BackupKeepDays.Properties.Appearance.Options.UseTextOptions = True
        BackupKeepDays.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BackupKeepDays.Properties.IsFloatValue = False
        BackupKeepDays.Properties.MinValue = CType(1, Decimal)
        BackupKeepDays.Properties.MaxValue = CType(365, Decimal)
        BackupKeepDays.TabStop = False
        BackupKeepDays.ToolTip = "عدد أيام الاحتفاظ بالنسخ اليومية (الافتراضي 7)، وتبقى آخر نسخة من كل شهر لمدة سنة. النسخ اليدوية لا تُحذف أبدًا."
        PlaceEditor(GeneralBackupTable, BackupKeepDays, 1, 1, 1)
        PlaceLabel(GeneralBackupTable, LabelControl7, "LabelControl7", "مسار النسخة الثانية :", 2, 1)
        ConfigureCenteredText(BackupPath, "BackupPath")
        BackupPath.TabStop = False
        BackupPath.Tag = "CLEAR"
        BackupPath.ToolTip = "مسار ثانٍ تُنسخ إليه النسخة اليومية مضغوطة: فلاشة مثل E:\VelratoBackup أو مسار شبكي \\الجهاز\المجلد. فارغ = لا نسخة ثانية."
        PlaceEditor(GeneralBackupTable, BackupPath, 3, 1, 1)
        GeneralOperationGroup.Controls.Add(GeneralOperationTable)
        GeneralOperationGroup.Controls.Add(GeneralBackupTable)
        '
        'GeneralRemindersGroup: التنبيهات والتقويم
        '
        ConfigureGroup(GeneralRemindersGroup, "GeneralRemindersGroup", "التنبيهات والتقويم")
        GeneralRemindersGroup.Dock = System.Windows.Forms.DockStyle.Top
        GeneralRemindersGroup.Height = GroupHeight(2)
        Dim GeneralRemindersTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("GeneralRemindersToggles", 1)
        PlaceToggle(GeneralRemindersTable, CalendarReminders, "CalendarReminders", "تنبيهات التقويم والمواعيد", 0, 0)
        CalendarReminders.ToolTip = "تنبيه قبل مواعيد التسليم ونشاطات العملاء والعمليات بالدقائق المحددة، ولو كان البرنامج مغلقًا وقتها (يظهر عند الفتح)."
        PlaceToggle(GeneralRemindersTable, ReminderSound, "ReminderSound", "صوت مع التذكير", 1, 0)
        PlaceToggle(GeneralRemindersTable, ReminderNotifyAllUsers, "ReminderNotifyAllUsers", "التذكير لكل المستخدمين", 2, 0)
        ReminderNotifyAllUsers.ToolTip = "مطفأ: يصل التذكير لمن أنشأ المستند أو صاحب النشاط فقط. مفعّل: لكل مستخدم."
        Dim GeneralRemindersEditors As System.Windows.Forms.TableLayoutPanel = NewEditorTable("GeneralRemindersTable", 1)
        GeneralRemindersEditors.Dock = System.Windows.Forms.DockStyle.Top
        GeneralRemindersEditors.Height = 36
        PlaceLabel(GeneralRemindersEditors, LabelReminderLead, "LabelReminderLead", "التنبيه قبل الموعد (دقيقة) :", 0, 0)
        ReminderDefaultLeadMinutes.Name = "ReminderDefaultLeadMinutes"
        ReminderDefaultLeadMinutes.EditValue = CType(30, Decimal)
        ReminderDefaultLeadMinutes.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        ReminderDefaultLeadMinutes.Properties.Appearance.Options.UseTextOptions = True
        ReminderDefaultLeadMinutes.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ReminderDefaultLeadMinutes.Properties.IsFloatValue = False
        ReminderDefaultLeadMinutes.Properties.MaxValue = CType(1440, Decimal)
        ReminderDefaultLeadMinutes.Properties.MinValue = CType(0, Decimal)
        ReminderDefaultLeadMinutes.Properties.Increment = CType(5, Decimal)
        ReminderDefaultLeadMinutes.TabStop = False
        ReminderDefaultLeadMinutes.ToolTip = "الافتراضي 30 دقيقة. يُطبَّق على مواعيد التقويم وعلى تذكير المستند الذي له وقت؛ التذكير بلا وقت يظهر في التاسعة صباحًا."
        PlaceEditor(GeneralRemindersEditors, ReminderDefaultLeadMinutes, 1, 0, 1)
        GeneralRemindersGroup.Controls.Add(GeneralRemindersTable)
        GeneralRemindersGroup.Controls.Add(GeneralRemindersEditors)
        '
        'OfflineWorkGroup: تبويب الأجهزة — العمل دون اتصال بين الشركة والفروع
        '
        ConfigureGroup(OfflineWorkGroup, "OfflineWorkGroup", "العمل دون اتصال")
        OfflineWorkGroup.Dock = System.Windows.Forms.DockStyle.Top
        OfflineWorkGroup.Height = GroupHeight(5)
        Dim OfflineWorkTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("OfflineWorkTable", 5)
        PlaceToggle(OfflineWorkTable, OfflineWorkToggle, "OfflineWorkToggle", "تفعيل العمل دون اتصال", 0, 0)
        OfflineWorkTable.SetColumnSpan(OfflineWorkToggle, 2)
        OfflineWorkToggle.ToolTip = "للشركة كلها: يعمل الفرع متصلًا بقاعدة الشركة، وعند انقطاع الاتصال يكمل على نسخته المحلية ثم يرسل مستنداته عند عودته. عند التفعيل تظهر شروط يجب قبولها. إطفاؤه لا يحذف أي مستند لم يُرسل."
        OfflineWorkToggle.Tag = "SKIP_Save"
        PlaceToggle(OfflineWorkTable, CloudMailboxToggle, "CloudMailboxToggle", "المزامنة عبر سحابة سيلا", 0, 1)
        OfflineWorkTable.SetColumnSpan(CloudMailboxToggle, 2)
        CloudMailboxToggle.ToolTip = "للشركة كلها: يرسل الفرع عمله إلى سحابة سيلا ويستلم منها جواب الشركة وبياناتها حين لا يصل إلى جهاز الشركة مباشرة. يعمل بعد تفعيل العمل دون اتصال."
        CloudMailboxToggle.Tag = "SKIP_Save"
        CloudMailboxHintLabel.Name = "CloudMailboxHintLabel"
        CloudMailboxHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        CloudMailboxHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        CloudMailboxHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CloudMailboxHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        CloudMailboxHintLabel.Appearance.Options.UseTextOptions = True
        CloudMailboxHintLabel.Text = "فروعك تزامن مع الشركة عبر سحابة سيلا حين لا تصل إلى جهاز الشركة مباشرة؛ كل جهة ترسل وتستلم متى توفر عندها الإنترنت."
        OfflineWorkTable.Controls.Add(CloudMailboxHintLabel, 0, 2)
        OfflineWorkTable.SetColumnSpan(CloudMailboxHintLabel, 4)
        OfflineStatusLabel.Name = "OfflineStatusLabel"
        OfflineStatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        OfflineStatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        OfflineStatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        OfflineStatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        OfflineStatusLabel.Appearance.Options.UseTextOptions = True
        OfflineStatusLabel.Text = "لم تُجهَّز نسخة محلية لأي فرع بعد"
        OfflineWorkTable.Controls.Add(OfflineStatusLabel, 0, 3)
        OfflineWorkTable.SetColumnSpan(OfflineStatusLabel, 4)
        OfflineNoteLabel.Name = "OfflineNoteLabel"
        OfflineNoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        OfflineNoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        OfflineNoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        OfflineNoteLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        OfflineNoteLabel.Appearance.Options.UseTextOptions = True
        OfflineNoteLabel.Text = "للشركة كلها. يُجهَّز جهاز واحد في كل فرع من زر «تجهيز العمل دون اتصال»."
        OfflineWorkTable.Controls.Add(OfflineNoteLabel, 0, 4)
        OfflineWorkTable.SetColumnSpan(OfflineNoteLabel, 3)
        OfflinePrepareButton.Name = "OfflinePrepareButton"
        OfflinePrepareButton.AccessibleName = "تجهيز العمل دون اتصال"
        OfflinePrepareButton.Text = "تجهيز العمل دون اتصال"
        OfflinePrepareButton.ToolTip = "يفتح معالج تجهيز هذا الجهاز ليحمل النسخة المحلية للفرع"
        OfflinePrepareButton.Size = New System.Drawing.Size(190, 26)
        OfflinePrepareButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        OfflinePrepareButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        OfflinePrepareButton.Appearance.Options.UseFont = True
        OfflinePrepareButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        OfflinePrepareButton.ImageOptions.SvgImage = LoadSvg(resources, "OfflineDevicesSvg")
        OfflinePrepareButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        PlaceEditor(OfflineWorkTable, OfflinePrepareButton, 3, 4, 1)
        OfflineWorkGroup.Controls.Add(OfflineWorkTable)
        XtraTabPageDevices.Controls.Add(OfflineWorkGroup)
        XtraTabPage1.Controls.Add(GeneralRemindersGroup)
        XtraTabPage1.Controls.Add(GeneralOperationGroup)
        XtraTabPage1.Controls.Add(GeneralCompanyGroup)

        '
        'XtraTabPageInvoices : الفواتير والمبيعات — إعدادات شاشات الفاتورة.
        '
        ConfigurePage(XtraTabPageInvoices, "XtraTabPageInvoices", "الفواتير والمبيعات", "TabInvoicesSvg", resources)
        '
        'InvoiceEntryGroup: شاشة الفاتورة أثناء الإدخال
        '
        ConfigureGroup(InvoiceEntryGroup, "InvoiceEntryGroup", "شاشة الفاتورة")
        InvoiceEntryGroup.Dock = System.Windows.Forms.DockStyle.Top
        InvoiceEntryGroup.Height = GroupHeight(4)
        Dim InvoiceEntryTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("InvoiceEntryToggles", 4)
        PlaceToggle(InvoiceEntryTable, ChFatoraLiveEnter, "ChFatoraLiveEnter", "إدخال مباشر للفاتورة", 0, 0)
        PlaceToggle(InvoiceEntryTable, ChFatoraBarcode, "ChFatoraBarcode", "البحث بالباركود", 1, 0)
        PlaceToggle(InvoiceEntryTable, SearchWithOutEnter, "SearchWithOutEnter", "البحث بدون مفتاح ENTER", 2, 0)
        PlaceToggle(InvoiceEntryTable, ChSmartItemSearch, "ChSmartItemSearch", "البحث الذكي عن الأصناف", 0, 1)
        ChSmartItemSearch.Tag = "No"
        PlaceToggle(InvoiceEntryTable, AlowRepeateItem, "AlowRepeateItem", "تكرار الصنف في الفاتورة", 1, 1)
        AlowRepeateItem.Tag = "No"
        AlowRepeateItem.ToolTip = "السماح بإدراج الصنف نفسه أكثر من مرة في الفاتورة. عند الإيقاف يُنبَّه المستخدم ويُنقل إلى سطر الصنف الموجود"
        PlaceToggle(InvoiceEntryTable, StopAutoSelectUnity, "StopAutoSelectUnity", "عرض شاشة اختيار الوحدة", 2, 1)
        PlaceToggle(InvoiceEntryTable, ShowMaxUnityKmia, "ShowMaxUnityKmia", "عرض حقل الكمية بالوحدة الكبرى", 0, 2)
        PlaceToggle(InvoiceEntryTable, ShowAlbaad, "ShowAlbaad", "عرض حقول أبعاد الصنف", 1, 2)
        PlaceToggle(InvoiceEntryTable, AskCurrencyRate, "AskCurrencyRate", "السؤال عن سعر الصرف عند اختيار العملة", 2, 2)
        PlaceToggle(InvoiceEntryTable, HideFatoraDetails, "HideFatoraDetails", "إخفاء تفاصيل الفاتورة", 0, 3)
        HideFatoraDetails.Tag = "No"
        PlaceToggle(InvoiceEntryTable, AllowTaqreep, "AllowTaqreep", "التقريب لأقرب كسر صحيح", 1, 3)
        AskCurrencyRate.ToolTip = "عند التشغيل يُسأل المستخدم عن السعر في كل مستند كما في الإصدارات السابقة. عند الإيقاف يؤخذ سعر النظام آليًا، والزر الأيمن على العملة يغيّره."
        InvoiceEntryGroup.Controls.Add(InvoiceEntryTable)
        '
        'InvoicePostingGroup: الاعتماد والسداد
        '
        ConfigureGroup(InvoicePostingGroup, "InvoicePostingGroup", "الاعتماد والسداد")
        InvoicePostingGroup.Dock = System.Windows.Forms.DockStyle.Top
        InvoicePostingGroup.Height = GroupHeight(3)
        Dim InvoicePostingTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("InvoicePostingToggles", 2)
        PlaceToggle(InvoicePostingTable, NewAfterSave, "NewAfterSave", "فتح فاتورة جديدة بعد الاعتماد", 0, 0)
        PlaceToggle(InvoicePostingTable, ShowSadadForm, "ShowSadadForm", "عرض شاشة السداد", 1, 0)
        PlaceToggle(InvoicePostingTable, ConvertFatoraWithSameDate, "ConvertFatoraWithSameDate", "اعتماد المبدئية بنفس التاريخ", 2, 0)
        PlaceToggle(InvoicePostingTable, SetMandobSarNisbaPay, "SetMandobSarNisbaPay", "ترصيد المندوب عند السداد", 0, 1)
        PlaceToggle(InvoicePostingTable, SetNisbaTreeByFatora, "SetNisbaTreeByFatora", "ربط نسب المبيعات بالفاتورة", 1, 1)
        SetNisbaTreeByFatora.ToolTip = "عند التفعيل: لا يتم تكرار نفس حساب النسبة داخل الفاتورة، وتُحسب النسبة على إجمالي الفاتورة. عند الإيقاف: تنزل النسبة لكل بند صنف، وتُحسب حسب مجموع/كمية البند."
        Dim InvoiceCardTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("InvoiceCardTable", 1)
        InvoiceCardTable.Dock = System.Windows.Forms.DockStyle.Bottom
        InvoiceCardTable.Height = 36
        PlaceLabel(InvoiceCardTable, LabelControl18, "LabelControl18", "عمولات البطاقة المصرفية :", 0, 0)
        ConfigureCenteredText(TempCardMasrofNisba, "TempCardMasrofNisba")
        TempCardMasrofNisba.EnterMoveNextControl = True
        TempCardMasrofNisba.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TempCardMasrofNisba.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        TempCardMasrofNisba.Properties.MaxLength = 50
        TempCardMasrofNisba.ToolTip = "نسبة عمولة البطاقة المصرفية، مثل 1.5 %"
        PlaceEditor(InvoiceCardTable, TempCardMasrofNisba, 1, 0, 1)
        InvoicePostingGroup.Controls.Add(InvoicePostingTable)
        InvoicePostingGroup.Controls.Add(InvoiceCardTable)
        '
        'InvoicePrintGroup: طباعة الفاتورة والطلبية — مربعات تفعيل
        '
        ConfigureGroup(InvoicePrintGroup, "InvoicePrintGroup", "طباعة الفاتورة والطلبية")
        InvoicePrintGroup.Dock = System.Windows.Forms.DockStyle.Top
        InvoicePrintGroup.Height = GroupHeight(2)
        Dim InvoicePrintTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("InvoicePrintToggles", 2)
        PlaceToggle(InvoicePrintTable, PrintAfterSave, "PrintAfterSave", "طباعة آلية بعد الاعتماد", 0, 0)
        PlaceToggle(InvoicePrintTable, PrintFatoraDirect, "PrintFatoraDirect", "إيقاف المعاينة قبل الطباعة", 1, 0)
        PlaceToggle(InvoicePrintTable, HideFatoraQR, "HideFatoraQR", "إخفاء الشعار والـ QR من الفاتورة", 2, 0)
        HideFatoraQR.Tag = "No"
        PlaceToggle(InvoicePrintTable, HideTreeMelsavel, "HideTreeMelsavel", "إخفاء رصيد الحساب عند الطباعة", 0, 1)
        HideTreeMelsavel.Tag = "No"
        HideTreeMelsavel.ToolTip = "إخفاء رصيد الحساب من الفاتورة والإيصال عند الطباعة (يُفعَّل خيار «إخفاء رصيد الحساب» افتراضيًا)"
        PlaceToggle(InvoicePrintTable, GroupTalabyaPrinter, "GroupTalabyaPrinter", "دمـج الأصناف في الطلبية", 1, 1)
        GroupTalabyaPrinter.ToolTip = "دمج الأصناف عند الطباعة حسب الفئة وطابعة الصنف"
        InvoicePrintGroup.Controls.Add(InvoicePrintTable)
        XtraTabPageInvoices.Controls.Add(InvoicePrintGroup)
        XtraTabPageInvoices.Controls.Add(InvoicePostingGroup)
        XtraTabPageInvoices.Controls.Add(InvoiceEntryGroup)

        '
        'XtraTabPageInventory : المخزون والمشتريات — إعدادات التكلفة والأصناف.
        '
        ConfigurePage(XtraTabPageInventory, "XtraTabPageInventory", "المخزون والمشتريات", "TabInventorySvg", resources)
        '
        'InventoryCostGroup: حساب التكلفة والأرصدة
        '
        ConfigureGroup(InventoryCostGroup, "InventoryCostGroup", "التكلفة والأرصدة")
        InventoryCostGroup.Dock = System.Windows.Forms.DockStyle.Top
        InventoryCostGroup.Height = GroupHeight(2)
        Dim InventoryCostTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("InventoryCostToggles", 2)
        PlaceToggle(InventoryCostTable, CostAsSarShra, "CostAsSarShra", "حساب التكلفة على آخر سعر شراء", 0, 0)
        PlaceToggle(InventoryCostTable, SkipSetItemOrHesabMelsavel, "SkipSetItemOrHesabMelsavel", "إيقاف ترصيد الأصناف والحسابات", 1, 0)
        PlaceToggle(InventoryCostTable, SkipCheackItemMelsavel, "SkipCheackItemMelsavel", "إيقاف التحقق من رصيد الأصناف", 2, 0)
        PlaceToggle(InventoryCostTable, ManufacturingEffectiveCorrectionToggle, "ManufacturingEffectiveCorrectionToggle", "التصحيح التلقائي لمذكرات التصنيع", 0, 1)
        ManufacturingEffectiveCorrectionToggle.ToolTip = "عند التفعيل لا تتوقف مذكرة التصنيع بسبب قيد مقفل أو جرد لاحق، بل يُسجّل تصحيح مرتبط في أول تاريخ مفتوح"
        InventoryCostGroup.Controls.Add(InventoryCostTable)
        '
        'InventoryItemsGroup: الأصناف والمشتريات
        '
        ConfigureGroup(InventoryItemsGroup, "InventoryItemsGroup", "الأصناف والمشتريات")
        InventoryItemsGroup.Dock = System.Windows.Forms.DockStyle.Top
        InventoryItemsGroup.Height = GroupHeight(1)
        Dim InventoryItemsTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("InventoryItemsToggles", 1)
        PlaceToggle(InventoryItemsTable, AllowGift, "AllowGift", "تفعيل الأصناف المرتبطة", 0, 0)
        PlaceToggle(InventoryItemsTable, AutoFatoraTempShra, "AutoFatoraTempShra", "تفعيل طلبيات الشراء الآلية", 1, 0)
        AutoFatoraTempShra.Tag = "No"
        AutoFatoraTempShra.ToolTip = "ترصيد تلقائي للأرصدة في لحظة إدخال الأصناف لحساب الكمية الحقيقية قبل الإعتماد"
        PlaceToggle(InventoryItemsTable, EnterFatoraGarmetra, "EnterFatoraGarmetra", "اختيار أمر التوريد/الشراء إجباري", 2, 0)
        InventoryItemsGroup.Controls.Add(InventoryItemsTable)
        '
        'OrderWorkflowGroup: دورة أوامر الشراء والبيع — تبديل الإعداد العام ودفتري فواتير الاستلام والتسليم
        '
        ConfigureGroup(OrderWorkflowGroup, "OrderWorkflowGroup", "دورة أوامر الشراء والبيع")
        OrderWorkflowGroup.Dock = System.Windows.Forms.DockStyle.Top
        OrderWorkflowGroup.Height = GroupHeight(6)
        Dim OrderWorkflowTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("OrderWorkflowTable", 6)
        PlaceToggle(OrderWorkflowTable, OrderWorkflowToggle, "OrderWorkflowToggle", "تفعيل دورة الأوامر", 0, 0)
        OrderWorkflowTable.SetColumnSpan(OrderWorkflowToggle, 2)
        OrderWorkflowToggle.ToolTip = "إعداد عام للشركة: طلب ← أمر ← استلام/تسليم ← فاتورة بمتابعة المتبقي. يعمل فقط على الدفاتر المفعّل فيها «داخل دورة الأوامر» من شاشة «الدفاتر»؛ بقية الدفاتر والفاتورة المباشرة تبقى كما هي. إيقافه يعيد العمل كما كان ولا يحذف شيئًا."
        OrderAutoPermitCheck.Name = "OrderAutoPermitCheck"
        OrderAutoPermitCheck.Text = "إنشاء إذن معلّق تلقائيًا عند تأكيد الأمر"
        OrderAutoPermitCheck.Dock = System.Windows.Forms.DockStyle.Fill
        OrderAutoPermitCheck.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        OrderAutoPermitCheck.ToolTip = "عند تأكيد أمر الشراء أو البيع يُنشأ إذن الاستلام أو التسليم معلّقًا بكل الكمية المتبقية بانتظار أمين المخزن. إيقافه يعيد الإنشاء اليدوي من زر «إنشاء استلام/تسليم»."
        OrderAutoPermitCheck.Tag = "SKIP_Save"
        OrderWorkflowTable.Controls.Add(OrderAutoPermitCheck, 2, 0)
        OrderWorkflowTable.SetColumnSpan(OrderAutoPermitCheck, 2)
        PlaceLabel(OrderWorkflowTable, OrderApprovalLimitLabel, "OrderApprovalLimitLabel", "حد اعتماد الأوامر :", 0, 1)
        ConfigureCenteredText(OrderApprovalLimitEditor, "OrderApprovalLimitEditor")
        OrderApprovalLimitEditor.Tag = "SKIP_Save"
        OrderApprovalLimitEditor.Properties.IsFloatValue = True
        OrderApprovalLimitEditor.Properties.MinValue = 0D
        OrderApprovalLimitEditor.Properties.MaxValue = 999999999D
        OrderApprovalLimitEditor.Properties.Increment = 100D
        OrderApprovalLimitEditor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        OrderApprovalLimitEditor.Properties.DisplayFormat.FormatString = "n3"
        OrderApprovalLimitEditor.Properties.Buttons.Clear()
        OrderApprovalLimitEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Minus))
        OrderApprovalLimitEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        OrderApprovalLimitEditor.ToolTip = "صافي الأمر فوق هذا المبلغ (بعملة الأساس) يؤكده من يملك «اعتماد الأوامر الكبيرة». 0 = بلا حد."
        PlaceEditor(OrderWorkflowTable, OrderApprovalLimitEditor, 1, 1, 1)
        PlaceLabel(OrderWorkflowTable, PurchaseVarianceLabel, "PurchaseVarianceLabel", "نسبة سماح فروق الشراء % :", 2, 1)
        ConfigureCenteredText(PurchaseVarianceEditor, "PurchaseVarianceEditor")
        PurchaseVarianceEditor.Tag = "SKIP_Save"
        PurchaseVarianceEditor.Properties.IsFloatValue = True
        PurchaseVarianceEditor.Properties.MinValue = 0D
        PurchaseVarianceEditor.Properties.MaxValue = 100D
        PurchaseVarianceEditor.Properties.Increment = 0.5D
        PurchaseVarianceEditor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        PurchaseVarianceEditor.Properties.DisplayFormat.FormatString = "0.##"
        PurchaseVarianceEditor.Properties.Buttons.Clear()
        PurchaseVarianceEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Minus))
        PurchaseVarianceEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        PurchaseVarianceEditor.ToolTip = "فاتورة المشتريات التي يخالف سعرها أو كميتها الأمر أو المستلَم بأكثر من هذه النسبة يعتمدها من يملك «قبول فروق الشراء». 0 = أي فرق."
        PlaceEditor(OrderWorkflowTable, PurchaseVarianceEditor, 3, 1, 1)
        PlaceLabel(OrderWorkflowTable, OrderReceiptBookLabel, "OrderReceiptBookLabel", "دفتر فواتير الاستلام :", 0, 2)
        ConfigureMarblePicker(OrderReceiptBookName, "OrderReceiptBookName", "فاتورة المشتريات من الكميات المستلَمة تُنشأ في هذا الدفتر دائمًا. يظهر هنا دفتر «فاتورة مشتريات» داخل دورة الأوامر ومفعّل فيه «إيـقـاف التأثير المخزني للفاتورة»، فالإذن وحده يحرك المخزون.")
        OrderReceiptBookName.Tag = "SKIP_Save"
        CType(OrderReceiptBookName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).ContextImageOptions.SvgImage = CType(resources.GetObject("OrderJournalBookContextSvg"), DevExpress.Utils.Svg.SvgImage)
        PlaceEditor(OrderWorkflowTable, OrderReceiptBookName, 1, 2, 1)
        PlaceLabel(OrderWorkflowTable, OrderIssueBookLabel, "OrderIssueBookLabel", "دفتر فواتير التسليم :", 2, 2)
        ConfigureMarblePicker(OrderIssueBookName, "OrderIssueBookName", "فاتورة المبيعات من الكميات المسلَّمة تُنشأ في هذا الدفتر دائمًا. يظهر هنا دفتر «فاتورة مبيعات» داخل دورة الأوامر ومفعّل فيه «إيـقـاف التأثير المخزني للفاتورة»، فالإذن وحده يحرك المخزون.")
        OrderIssueBookName.Tag = "SKIP_Save"
        CType(OrderIssueBookName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).ContextImageOptions.SvgImage = CType(resources.GetObject("OrderJournalBookContextSvg"), DevExpress.Utils.Svg.SvgImage)
        PlaceEditor(OrderWorkflowTable, OrderIssueBookName, 3, 2, 1)
        For Each hiddenId As DevExpress.XtraEditors.TextEdit In New DevExpress.XtraEditors.TextEdit() {OrderReceiptBookID, OrderIssueBookID}
            hiddenId.Text = "0"
            hiddenId.Tag = "SKIP_Save"
            hiddenId.Visible = False
            hiddenId.Enabled = False
            hiddenId.Size = New System.Drawing.Size(10, 10)
        Next
        OrderReceiptBookID.Name = "OrderReceiptBookID"
        OrderIssueBookID.Name = "OrderIssueBookID"
        PlaceToggle(OrderWorkflowTable, OrderWorkOrderToggle, "OrderWorkOrderToggle", "أمر عمل لكل أمر بيع (النشاط الصناعي)", 0, 4)
        OrderWorkflowTable.SetColumnSpan(OrderWorkOrderToggle, 2)
        OrderWorkOrderToggle.ToolTip = "لشركات التصنيع فقط: تأكيد أمر بيع فيه أصناف إنتاج يفتح له أمر عمل واحدًا، والإنتاج يُسجَّل استلامات إنتاج يعتمدها أمين المخزن. إيقافه يعيد العمل كما كان ولا يحذف شيئًا."
        OrderWorkOrderToggle.Tag = "SKIP_Save"
        PlaceLabel(OrderWorkflowTable, OrderProductionValuationLabel, "OrderProductionValuationLabel", "قيمة الإنتاج عند الاستلام :", 2, 4)
        OrderProductionValuationEditor.Name = "OrderProductionValuationEditor"
        OrderProductionValuationEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        OrderProductionValuationEditor.Properties.Buttons.Clear()
        OrderProductionValuationEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        OrderProductionValuationEditor.Properties.Items.AddRange(New Object() {"بالتكلفة", "بسعر أمر البيع"})
        OrderProductionValuationEditor.ToolTip = "بالتكلفة = تكلفة بطاقة الصنف (الافتراضي)؛ بسعر أمر البيع = سعر سطر الأمر، والسعر صفر يبقى بانتظار التقييم."
        OrderProductionValuationEditor.Tag = "SKIP_Save"
        PlaceEditor(OrderWorkflowTable, OrderProductionValuationEditor, 3, 4, 1)
        PlaceLabel(OrderWorkflowTable, OrderProductionBookLabel, "OrderProductionBookLabel", "دفتر استلام الإنتاج :", 0, 5)
        ConfigureMarblePicker(OrderProductionBookName, "OrderProductionBookName", "استلام إنتاج أمر البيع يُنشأ في هذا الدفتر دائمًا (إن حُدد). يظهر هنا دفتر «إذن استلام» داخل دورة الأوامر.")
        OrderProductionBookName.Tag = "SKIP_Save"
        CType(OrderProductionBookName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).ContextImageOptions.SvgImage = CType(resources.GetObject("OrderJournalBookContextSvg"), DevExpress.Utils.Svg.SvgImage)
        PlaceEditor(OrderWorkflowTable, OrderProductionBookName, 1, 5, 1)
        PlaceLabel(OrderWorkflowTable, OrderProductionCreditLabel, "OrderProductionCreditLabel", "الحساب المقابل لاستلام الإنتاج :", 2, 5)
        ConfigureMarblePicker(OrderProductionCreditName, "OrderProductionCreditName", "الحساب الذي يُقابله الإنتاج عند الاعتماد؛ فارغ = حساب «تحت التشغيل» في الحسابات الثابتة.")
        OrderProductionCreditName.Tag = "SKIP_Save"
        CType(OrderProductionCreditName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).ContextImageOptions.SvgImage = CType(resources.GetObject("OrderJournalBookContextSvg"), DevExpress.Utils.Svg.SvgImage)
        PlaceEditor(OrderWorkflowTable, OrderProductionCreditName, 3, 5, 1)
        For Each hiddenId As DevExpress.XtraEditors.TextEdit In New DevExpress.XtraEditors.TextEdit() {OrderProductionBookID, OrderProductionCreditID}
            hiddenId.Text = "0"
            hiddenId.Tag = "SKIP_Save"
            hiddenId.Visible = False
            hiddenId.Enabled = False
            hiddenId.Size = New System.Drawing.Size(10, 10)
        Next
        OrderProductionBookID.Name = "OrderProductionBookID"
        OrderProductionCreditID.Name = "OrderProductionCreditID"
        OrderWorkflowNoteLabel.Name = "OrderWorkflowNoteLabel"
        OrderWorkflowNoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        OrderWorkflowNoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        OrderWorkflowNoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        OrderWorkflowNoteLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        OrderWorkflowNoteLabel.Appearance.Options.UseTextOptions = True
        OrderWorkflowNoteLabel.Text = OrderWorkflowDefaultNote
        OrderWorkflowTable.Controls.Add(OrderWorkflowNoteLabel, 0, 3)
        OrderWorkflowTable.SetColumnSpan(OrderWorkflowNoteLabel, 2)
        OrderWorkflowSetupButton.Name = "OrderWorkflowSetupButton"
        OrderWorkflowSetupButton.AccessibleName = "تهيئة الدورة"
        OrderWorkflowSetupButton.Text = "تهيئة الدورة"
        OrderWorkflowSetupButton.ToolTip = "يفتح «تهيئة دورة الأوامر»: الدفاتر وفواتير الاستلام والتسليم والصلاحيات في خطوة واحدة"
        OrderWorkflowSetupButton.Size = New System.Drawing.Size(112, 26)
        OrderWorkflowSetupButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        OrderWorkflowSetupButton.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        OrderWorkflowSetupButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        OrderWorkflowSetupButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        OrderWorkflowSetupButton.Appearance.Options.UseFont = True
        OrderWorkflowSetupButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        OrderWorkflowSetupButton.ImageOptions.SvgImage = LoadSvg(resources, "OrderWorkflowSetupSvg")
        OrderWorkflowSetupButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        OrderWorkflowTable.Controls.Add(OrderWorkflowSetupButton, 2, 3)
        OrderLegacyLinkButton.Name = "OrderLegacyLinkButton"
        OrderLegacyLinkButton.AccessibleName = "ربط مستندات الأوامر القديمة"
        OrderLegacyLinkButton.Text = "ربط مستندات الأوامر القديمة"
        OrderLegacyLinkButton.ToolTip = "يعرض المستندات القديمة (استلام الإنتاج والتسليم والفواتير) المرتبطة برقم أمر البيع، ثم يربطها بسطور أوامرها بعد موافقتك؛ القيود والمخزون لا تتغير"
        OrderLegacyLinkButton.Size = New System.Drawing.Size(220, 26)
        OrderLegacyLinkButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        OrderLegacyLinkButton.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        OrderLegacyLinkButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        OrderLegacyLinkButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        OrderLegacyLinkButton.Appearance.Options.UseFont = True
        OrderLegacyLinkButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        OrderLegacyLinkButton.ImageOptions.SvgImage = LoadSvg(resources, "OrderLegacyLinkSvg")
        OrderLegacyLinkButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        OrderWorkflowTable.Controls.Add(OrderLegacyLinkButton, 3, 3)
        OrderWorkflowGroup.Controls.Add(OrderWorkflowTable)
        OrderWorkflowGroup.Controls.Add(OrderReceiptBookID)
        OrderWorkflowGroup.Controls.Add(OrderIssueBookID)
        OrderWorkflowGroup.Controls.Add(OrderProductionBookID)
        OrderWorkflowGroup.Controls.Add(OrderProductionCreditID)
        XtraTabPageInventory.Controls.Add(OrderWorkflowGroup)
        XtraTabPageInventory.Controls.Add(InventoryItemsGroup)
        XtraTabPageInventory.Controls.Add(InventoryCostGroup)

        '
        'XtraTabPageDimensions : الحسابات والأبعاد — تفعيلات وإلزامات أبعاد
        'القيود (مراكز التكلفة / الفروع / المشاريع / تواريخ الصلاحية)
        'والحسابات (عرض الحسابات حسب مراكز التكلفة).
        '
        ConfigurePage(XtraTabPageDimensions, "XtraTabPageDimensions", "الحسابات والأبعاد", "TabDimensionsSvg", resources)
        '
        'DimensionsCompanyGroup: التفعيلات العامة للشركة — مربعات تفعيل
        '
        ConfigureGroup(DimensionsCompanyGroup, "DimensionsCompanyGroup", "التفعيلات العامة للشركة")
        DimensionsCompanyGroup.Dock = System.Windows.Forms.DockStyle.Top
        DimensionsCompanyGroup.Height = GroupHeight(3)
        Dim DimensionsCompanyTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("DimensionsCompanyToggles", 3)
        PlaceToggle(DimensionsCompanyTable, UseCostCentersToggle, "UseCostCentersToggle", "تفعيل مراكز التكلفة", 0, 0)
        UseCostCentersToggle.ToolTip = "إعداد عام للشركة. يُظهر فلاتر وأعمدة مركز التكلفة في التقارير وشاشات البحث، ويُفعَّل تلقائيًا مع حفظ أول مركز تكلفة. إيقافه يخفيها ولا يحذف أي بيانات."
        PlaceToggle(DimensionsCompanyTable, UseBranchesToggle, "UseBranchesToggle", "تفعيل الفروع", 1, 0)
        UseBranchesToggle.ToolTip = "إعداد عام للشركة. يُظهر اختيار الفرع عند الدخول وخانة الفرع في المستندات، ويُفعَّل تلقائيًا مع حفظ أول فرع. إيقافه يخفيها ولا يحذف أي بيانات."
        PlaceToggle(DimensionsCompanyTable, UseProjectsToggle, "UseProjectsToggle", "تفعيل المشاريع", 2, 0)
        UseProjectsToggle.ToolTip = "إعداد عام للشركة. يُظهر خانة المشروع في المستندات ويُفعَّل تلقائيًا مع حفظ أول مشروع. إيقافه يخفي الخانة ولا يحذف أي بيانات."
        PlaceToggle(DimensionsCompanyTable, EnterProjectToggle, "EnterProjectToggle", "إلزام اختيار المشروع", 0, 1)
        EnterProjectToggle.ToolTip = "إعداد عام للشركة يعمل مع «تفعيل المشاريع»: يُطلب المشروع في سطر القيد والإيصال الذي حسابه من الإيرادات أو التكلفة أو المصروفات أو الإهلاك بحسب «تصنيف الحساب»، ويُفتح منتقي المشاريع لمن يملك تغييره. الفواتير وأوامر العمل لا تُلزم."
        Dim ProjectBudgetAlertCell As New System.Windows.Forms.TableLayoutPanel
        ProjectBudgetAlertCell.Name = "ProjectBudgetAlertCell"
        ProjectBudgetAlertCell.Dock = System.Windows.Forms.DockStyle.Fill
        ProjectBudgetAlertCell.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        ProjectBudgetAlertCell.ColumnCount = 2
        ProjectBudgetAlertCell.RowCount = 1
        ProjectBudgetAlertCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 128.0!))
        ProjectBudgetAlertCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ProjectBudgetAlertCell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ProjectBudgetAlertLabel.Name = "ProjectBudgetAlertLabel"
        ProjectBudgetAlertLabel.Text = "تنبيه تجاوز البنود :"
        ProjectBudgetAlertLabel.Dock = System.Windows.Forms.DockStyle.Fill
        ProjectBudgetAlertLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ProjectBudgetAlertLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ProjectBudgetAlertLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ProjectBudgetAlertLabel.Appearance.Options.UseTextOptions = True
        ConfigureCenteredText(ProjectBudgetAlertEditor, "ProjectBudgetAlertEditor")
        ProjectBudgetAlertEditor.Dock = System.Windows.Forms.DockStyle.Fill
        ProjectBudgetAlertEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        ProjectBudgetAlertEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProjectBudgetAlertEditor.Properties.Items.AddRange(New Object() {"بلا تنبيه", "تنبيه مرة لكل حد", "منع التجاوز إلا بصلاحية"})
        ProjectBudgetAlertEditor.ToolTip = "عند بلوغ صرف بند المشروع 25% و50% و75% من مخططه وعند تجاوزه: تنبيه مرة واحدة لكل حد، أو منع الحفظ إلا لمن يملك «تجاوز موازنة بنود المشروع». يُغيَّر لكل مشروع من بطاقته."
        ProjectBudgetAlertCell.Controls.Add(ProjectBudgetAlertLabel, 0, 0)
        ProjectBudgetAlertCell.Controls.Add(ProjectBudgetAlertEditor, 1, 0)
        DimensionsCompanyTable.Controls.Add(ProjectBudgetAlertCell, 2, 1)
        PlaceToggle(DimensionsCompanyTable, UseItemExpiryDatesToggle, "UseItemExpiryDatesToggle", "تفعيل تواريخ الصلاحية", 1, 1)
        UseItemExpiryDatesToggle.ToolTip = "إعداد عام للشركة. يتحكم في تواريخ الصلاحية بالأصناف والفواتير دون حذف التواريخ السابقة. يُطبق بعد الحفظ وإعادة فتح الشاشة."
        DimensionsNoteLabel.Name = "DimensionsNoteLabel"
        DimensionsNoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        DimensionsNoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DimensionsNoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DimensionsNoteLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        DimensionsNoteLabel.Appearance.Options.UseTextOptions = True
        DimensionsNoteLabel.Text = "هذه التفعيلات للشركة كلها، وتُغلق عند اختيار مجموعة. إيقاف أي منها يخفي خاناته فقط ولا يحذف بيانات."
        DimensionsCompanyTable.Controls.Add(DimensionsNoteLabel, 0, 2)
        DimensionsCompanyTable.SetColumnSpan(DimensionsNoteLabel, 3)
        DimensionsCompanyGroup.Controls.Add(DimensionsCompanyTable)
        '
        'DimensionsAccountsGroup: مراكز التكلفة في المستندات والحسابات
        '
        ConfigureGroup(DimensionsAccountsGroup, "DimensionsAccountsGroup", "مراكز التكلفة في المستندات والحسابات")
        DimensionsAccountsGroup.Dock = System.Windows.Forms.DockStyle.Top
        DimensionsAccountsGroup.Height = GroupHeight(1)
        Dim DimensionsAccountsTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("DimensionsAccountsToggles", 1)
        PlaceToggle(DimensionsAccountsTable, EnterTreeCost, "EnterTreeCost", "اختيار مركز التكلفة إجباري", 0, 0)
        PlaceToggle(DimensionsAccountsTable, ShowTreeAsTreeCost, "ShowTreeAsTreeCost", "عرض الحسابات حسب مراكز التكلفة", 1, 0)
        DimensionsAccountsGroup.Controls.Add(DimensionsAccountsTable)
        XtraTabPageDimensions.Controls.Add(DimensionsAccountsGroup)
        XtraTabPageDimensions.Controls.Add(DimensionsCompanyGroup)

        '
        'XtraTabPageNumbers : الأرقام والخانات العشرية في العرض.
        '
        ConfigurePage(XtraTabPageNumbers, "XtraTabPageNumbers", "الأرقام والخانات العشرية", "NumberFormatTabSvg", resources)
        '
        'NumberFormatGroup: الإعدادات — عدد الخانات في العرض لكل نوع رقم
        '
        ConfigureGroup(NumberFormatGroup, "NumberFormatGroup", "عدد الخانات في العرض")
        NumberFormatGroup.Dock = System.Windows.Forms.DockStyle.Top
        NumberFormatGroup.Height = GroupHeight(6)
        Dim NumberFormatTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("NumberFormatTable", 6)
        PlaceLabel(NumberFormatTable, NumberFormatQuantityLabel, "NumberFormatQuantityLabel", "الكمية :", 0, 0)
        ConfigureNumberFormatSpinner(DisplayDecimalsQuantity, "DisplayDecimalsQuantity", 3)
        PlaceEditor(NumberFormatTable, DisplayDecimalsQuantity, 1, 0, 1)
        PlaceLabel(NumberFormatTable, NumberFormatAmountLabel, "NumberFormatAmountLabel", "المبالغ :", 2, 0)
        ConfigureNumberFormatSpinner(DisplayDecimalsAmount, "DisplayDecimalsAmount", 3)
        PlaceEditor(NumberFormatTable, DisplayDecimalsAmount, 3, 0, 1)
        PlaceLabel(NumberFormatTable, NumberFormatCostLabel, "NumberFormatCostLabel", "التكلفة :", 0, 1)
        ConfigureNumberFormatSpinner(DisplayDecimalsCost, "DisplayDecimalsCost", 6)
        PlaceEditor(NumberFormatTable, DisplayDecimalsCost, 1, 1, 1)
        PlaceLabel(NumberFormatTable, NumberFormatPriceLabel, "NumberFormatPriceLabel", "الأسعار :", 2, 1)
        ConfigureNumberFormatSpinner(DisplayDecimalsPrice, "DisplayDecimalsPrice", 6)
        PlaceEditor(NumberFormatTable, DisplayDecimalsPrice, 3, 1, 1)
        PlaceLabel(NumberFormatTable, NumberFormatRateLabel, "NumberFormatRateLabel", "سعر الصرف :", 0, 2)
        ConfigureNumberFormatSpinner(DisplayDecimalsRate, "DisplayDecimalsRate", 4)
        PlaceEditor(NumberFormatTable, DisplayDecimalsRate, 1, 2, 1)
        PlaceLabel(NumberFormatTable, NumberFormatPercentLabel, "NumberFormatPercentLabel", "النسب المئوية :", 2, 2)
        ConfigureNumberFormatSpinner(DisplayDecimalsPercent, "DisplayDecimalsPercent", 2)
        PlaceEditor(NumberFormatTable, DisplayDecimalsPercent, 3, 2, 1)
        NumberFormatHintLabel.Name = "NumberFormatHintLabel"
        NumberFormatHintLabel.Text = "اترك الخانة فارغة لاستعمال عرض كل شاشة كما هو. تغييرها يؤثر في العرض فقط؛ لا يغيّر القيم المحفوظة."
        NumberFormatHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        NumberFormatHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        NumberFormatHintLabel.Appearance.Options.UseTextOptions = True
        NumberFormatHintLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NumberFormatHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NumberFormatHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        NumberFormatTable.Controls.Add(NumberFormatHintLabel, 0, 3)
        NumberFormatTable.SetColumnSpan(NumberFormatHintLabel, 4)
        NumberFormatPreviewLabel.Name = "NumberFormatPreviewLabel"
        NumberFormatPreviewLabel.Text = "معاينة: حسب العرض الحالي في كل شاشة"
        NumberFormatPreviewLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        NumberFormatPreviewLabel.Dock = System.Windows.Forms.DockStyle.Fill
        NumberFormatPreviewLabel.Appearance.Options.UseTextOptions = True
        NumberFormatPreviewLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NumberFormatPreviewLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NumberFormatPreviewLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        NumberFormatTable.Controls.Add(NumberFormatPreviewLabel, 0, 4)
        NumberFormatTable.SetColumnSpan(NumberFormatPreviewLabel, 4)
        NumberFormatTable.SetRowSpan(NumberFormatPreviewLabel, 2)
        NumberFormatGroup.Controls.Add(NumberFormatTable)
        XtraTabPageNumbers.Controls.Add(NumberFormatGroup)

        '
        'XtraTabPageDevices : الطباعة والأجهزة — طابعات الفواتير والباركود،
        'مساعد الكاشير، وشعار الشاشة.
        '
        ConfigurePage(XtraTabPageDevices, "XtraTabPageDevices", "الطباعة والأجهزة", "TabDevicesSvg", resources)
        '
        'DevicesPrintersGroup: الطابعات والورق
        '
        ConfigureGroup(DevicesPrintersGroup, "DevicesPrintersGroup", "الطابعات والورق")
        DevicesPrintersGroup.Dock = System.Windows.Forms.DockStyle.Top
        DevicesPrintersGroup.Height = GroupHeight(2)
        Dim DevicesPrintersTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("DevicesPrintersTable", 2)
        PlaceLabel(DevicesPrintersTable, LabelControl12, "LabelControl12", "طابعة نقطة البيع :", 0, 0)
        ConfigurePrinter(CasherPrinter, "CasherPrinter")
        PlaceEditor(DevicesPrintersTable, CasherPrinter, 1, 0, 1)
        PlaceLabel(DevicesPrintersTable, LabelControl1, "LabelControl1", "طابعة الباركود :", 2, 0)
        ConfigurePrinter(CodePrinter, "CodePrinter")
        PlaceEditor(DevicesPrintersTable, CodePrinter, 3, 0, 1)
        PlaceLabel(DevicesPrintersTable, LabelControl14, "LabelControl14", "نوع الورق :", 0, 1)
        PaperType.Name = "PaperType"
        PaperType.EditValue = "A4"
        PaperType.Properties.Appearance.Options.UseTextOptions = True
        PaperType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PaperType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        PaperType.Properties.Buttons.Clear()
        PaperType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        PaperType.Properties.Items.AddRange(New Object() {"الإفتراضي", "A4", "A5", "80*80"})
        PaperType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        PaperType.TabStop = False
        PaperType.Tag = "index"
        PlaceEditor(DevicesPrintersTable, PaperType, 1, 1, 1)
        DevicesPrintersGroup.Controls.Add(DevicesPrintersTable)
        '
        'DevicesBarcodeGroup: الباركود والميزان وشعار الشاشة
        '
        ConfigureGroup(DevicesBarcodeGroup, "DevicesBarcodeGroup", "الباركود والميزان وشعار الشاشة")
        DevicesBarcodeGroup.Dock = System.Windows.Forms.DockStyle.Top
        DevicesBarcodeGroup.Height = GroupHeight(2)
        Dim DevicesBarcodeTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("DevicesBarcodeTable", 2)
        PlaceLabel(DevicesBarcodeTable, LabelControl3, "LabelControl3", "مقاس الباركود :", 0, 0)
        CodeLabelSize.Name = "CodeLabelSize"
        CodeLabelSize.EditValue = "الإفتراضي"
        CodeLabelSize.Properties.Appearance.Options.UseTextOptions = True
        CodeLabelSize.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CodeLabelSize.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CodeLabelSize.Properties.Buttons.Clear()
        CodeLabelSize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        CodeLabelSize.Properties.Items.AddRange(New Object() {"الإفتراضي", "الـميــــــزان"})
        CodeLabelSize.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CodeLabelSize.TabStop = False
        CodeLabelSize.Tag = "index"
        PlaceEditor(DevicesBarcodeTable, CodeLabelSize, 1, 0, 1)
        PlaceLabel(DevicesBarcodeTable, LabelControl2, "LabelControl2", "رمز ميزان الباركود :", 2, 0)
        ConfigureCenteredText(MezanCode, "MezanCode")
        MezanCode.TabStop = False
        PlaceEditor(DevicesBarcodeTable, MezanCode, 3, 0, 1)
        PlaceLabel(DevicesBarcodeTable, LabelControl4, "LabelControl4", "شعار الشاشة :", 0, 1)
        Dim devicesImageTable As New System.Windows.Forms.TableLayoutPanel
        devicesImageTable.Name = "DevicesImageTable"
        devicesImageTable.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        devicesImageTable.Height = 32
        devicesImageTable.Margin = New System.Windows.Forms.Padding(0)
        devicesImageTable.ColumnCount = 2
        devicesImageTable.RowCount = 1
        devicesImageTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        devicesImageTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        devicesImageTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureCenteredText(BarcodeReaderImagePath, "BarcodeReaderImagePath")
        BarcodeReaderImagePath.Properties.ReadOnly = True
        BarcodeReaderImagePath.ToolTip = "صورة تظهر في الشاشة الرئيسية؛ زر Delete يمسحها."
        PlaceEditor(devicesImageTable, BarcodeReaderImagePath, 0, 0, 1)
        BtnSelectImage.Name = "BtnSelectImage"
        BtnSelectImage.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSelectImage.ImageOptions.SvgImage = CType(resources.GetObject("BtnSelectImage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSelectImage.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        BtnSelectImage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSelectImage.Size = New System.Drawing.Size(32, 30)
        BtnSelectImage.Anchor = System.Windows.Forms.AnchorStyles.None
        BtnSelectImage.ToolTip = "اختيار صورة الشعار"
        BtnSelectImage.AccessibleName = BtnSelectImage.ToolTip
        devicesImageTable.Controls.Add(BtnSelectImage, 1, 0)
        DevicesBarcodeTable.Controls.Add(devicesImageTable, 1, 1)
        DevicesBarcodeTable.SetColumnSpan(devicesImageTable, 3)
        DevicesBarcodeGroup.Controls.Add(DevicesBarcodeTable)
        '
        'CashierAgentGroup: مساعد كاشير سيلا ويب — تفعيل فردي على جهاز واحد
        '
        ConfigureGroup(CashierAgentGroup, "CashierAgentGroup", "مساعد كاشير سيلا ويب")
        CashierAgentGroup.Dock = System.Windows.Forms.DockStyle.Top
        CashierAgentGroup.Height = GroupHeight(1)
        Dim CashierAgentTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("CashierAgentToggles", 1)
        PlaceToggle(CashierAgentTable, CashierAgentToggle, "CashierAgentToggle", "مساعد كاشير سيلا ويب على هذا الجهاز", 0, 0)
        CashierAgentToggle.Tag = "CLEAR"
        CashierAgentToggle.ToolTip = "يطبع فواتير سيلا ويب على طابعات هذا الجهاز بلا نافذة، ويفتح درج النقود، ويحفظ نسخة من العمل دون اتصال. يخص مستخدم Windows الحالي على هذا الجهاز فقط."
        CashierAgentStatusLabel.Name = "CashierAgentStatusLabel"
        CashierAgentStatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        CashierAgentStatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        CashierAgentStatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        CashierAgentStatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        CashierAgentStatusLabel.Appearance.Options.UseTextOptions = True
        CashierAgentStatusLabel.Text = "غير مفعّل على هذا الجهاز."
        CashierAgentTable.Controls.Add(CashierAgentStatusLabel, 1, 0)
        CashierAgentTable.SetColumnSpan(CashierAgentStatusLabel, 2)
        CashierAgentGroup.Controls.Add(CashierAgentTable)
        XtraTabPageDevices.Controls.Add(CashierAgentGroup)
        XtraTabPageDevices.Controls.Add(DevicesBarcodeGroup)
        XtraTabPageDevices.Controls.Add(DevicesPrintersGroup)

        '
        'XtraTabPageHospital : المستشفى والإيواء — إعدادات الفواتير الطبية
        'والإيواء (مخفي افتراضيًا).
        '
        ConfigurePage(XtraTabPageHospital, "XtraTabPageHospital", "المستشفى والإيواء", "TabHospitalSvg", resources)
        XtraTabPageHospital.PageVisible = False
        '
        'HospitalInpatientGroup: الإيواء والوصفة — تفعيلات
        '
        ConfigureGroup(HospitalInpatientGroup, "HospitalInpatientGroup", "الإيواء والوصفة")
        HospitalInpatientGroup.Dock = System.Windows.Forms.DockStyle.Top
        HospitalInpatientGroup.Height = GroupHeight(3)
        Dim HospitalInpatientTable As System.Windows.Forms.TableLayoutPanel = NewToggleTable("HospitalInpatientToggles", 3)
        PlaceToggle(HospitalInpatientTable, HospitalAutoRoomInvoiceToggle, "HospitalAutoRoomInvoiceToggle", "فاتورة الإيواء عند الخروج", 0, 0)
        HospitalAutoRoomInvoiceToggle.ToolTip = "عند إثبات الخروج تُفتح فاتورة خدمة آجلة جاهزة بأيام الإقامة × سعر الغرفة، وتُحفظ بضغطة «تخزين»، ولا تتكرر لنفس ملف الدخول."
        PlaceToggle(HospitalInpatientTable, HospitalStructuredPrescriptionToggle, "HospitalStructuredPrescriptionToggle", "الوصفة من المخزن وجدول العلاج", 1, 0)
        HospitalStructuredPrescriptionToggle.ToolTip = "الطبيب يختار الأدوية من فئة «الصيدلية» ويحدد الجرعة والتكرار والمدة؛ الحفظ يكوّن جدول العلاج للتمريض وطلبًا معلقًا للصيدلية."
        HospitalNoteLabel.Name = "HospitalNoteLabel"
        HospitalNoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        HospitalNoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HospitalNoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HospitalNoteLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        HospitalNoteLabel.Appearance.Options.UseTextOptions = True
        HospitalNoteLabel.Text = HospitalDefaultNote
        HospitalInpatientTable.Controls.Add(HospitalNoteLabel, 0, 1)
        HospitalInpatientTable.SetColumnSpan(HospitalNoteLabel, 3)
        PlaceLabel(HospitalInpatientTable, HospitalAdmissionFeeLabel, "HospitalAdmissionFeeLabel", "رسم ملف الدخول :", 0, 2)
        ConfigureCenteredText(HospitalAdmissionFeeName, "HospitalAdmissionFeeName")
        HospitalAdmissionFeeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HospitalAdmissionFeeName.Properties.Buttons.Clear()
        HospitalAdmissionFeeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        CType(HospitalAdmissionFeeName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).NullValuePrompt = "بلا رسم = لا يُضاف سطر"
        HospitalAdmissionFeeName.ToolTip = "صنف خدمة ثابت يُضاف سطرًا واحدًا إلى فاتورة إيواء كل ملف دخول عند تفعيله؛ الفراغ يطفئه."
        HospitalAdmissionFeeName.TabStop = False
        PlaceEditor(HospitalInpatientTable, HospitalAdmissionFeeName, 1, 2, 2)
        HospitalInpatientGroup.Controls.Add(HospitalInpatientTable)
        '
        'HospitalPharmacyGroup: الصيدلية والتمريض — دفتر طلبات الصيدلية
        '
        ConfigureGroup(HospitalPharmacyGroup, "HospitalPharmacyGroup", "الصيدلية والتمريض")
        HospitalPharmacyGroup.Dock = System.Windows.Forms.DockStyle.Top
        HospitalPharmacyGroup.Height = GroupHeight(2)
        Dim HospitalPharmacyTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("HospitalPharmacyTable", 2)
        PlaceLabel(HospitalPharmacyTable, HospitalPharmacySheetLabel, "HospitalPharmacySheetLabel", "دفتر طلبات الصيدلية :", 0, 0)
        ConfigureCenteredText(HospitalPharmacySheetName, "HospitalPharmacySheetName")
        HospitalPharmacySheetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        HospitalPharmacySheetName.Properties.Buttons.Clear()
        HospitalPharmacySheetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        CType(HospitalPharmacySheetName.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit).NullValuePrompt = "بلا دفتر = لا طلب صيدلية"
        HospitalPharmacySheetName.ToolTip = "دفتر مبيعات تُنشأ فيه فاتورة الصيدلية المعلقة الآجلة باسم المريض عند حفظ الوصفة؛ تعتمدها الصيدلية من شاشة المبيعات."
        HospitalPharmacySheetName.TabStop = False
        PlaceEditor(HospitalPharmacyTable, HospitalPharmacySheetName, 1, 0, 1)
        PlaceLabel(HospitalPharmacyTable, HospitalOverdueLabel, "HospitalOverdueLabel", "مهلة تأخر الجرعة (دقيقة) :", 2, 0)
        HospitalOverdueMinutesSpin.Name = "HospitalOverdueMinutesSpin"
        HospitalOverdueMinutesSpin.EditValue = 30
        HospitalOverdueMinutesSpin.Properties.IsFloatValue = False
        HospitalOverdueMinutesSpin.Properties.MinValue = 5
        HospitalOverdueMinutesSpin.Properties.MaxValue = 720
        HospitalOverdueMinutesSpin.Properties.Mask.EditMask = "N00"
        HospitalOverdueMinutesSpin.Properties.Buttons.Clear()
        HospitalOverdueMinutesSpin.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Minus))
        HospitalOverdueMinutesSpin.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        HospitalOverdueMinutesSpin.Properties.Appearance.Options.UseTextOptions = True
        HospitalOverdueMinutesSpin.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        HospitalOverdueMinutesSpin.ToolTip = "بعد هذه المدة من موعد الجرعة تظهر «متأخرة» في محطة التمريض ويُنبَّه لها."
        HospitalOverdueMinutesSpin.TabStop = False
        PlaceEditor(HospitalPharmacyTable, HospitalOverdueMinutesSpin, 3, 0, 1)
        PlaceLabel(HospitalPharmacyTable, HospitalCatalogLabel, "HospitalCatalogLabel", "كتالوج الصيدلية :", 0, 1)
        HospitalCatalogStatus.Name = "HospitalCatalogStatus"
        HospitalCatalogStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HospitalCatalogStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HospitalCatalogStatus.Appearance.Options.UseTextOptions = True
        HospitalCatalogStatus.Text = ""
        PlaceEditor(HospitalPharmacyTable, HospitalCatalogStatus, 1, 1, 2)
        ConfigureCommand(BtnHospitalPharmacyCatalog, "BtnHospitalPharmacyCatalog", "استيراد الكتالوج", "استيراد أدوية الصيدلية بأسعارها وباركوداتها تحت فئة «الصيدلية»؛ التشغيل الثاني لا يكرر ولا يعيد ما حذفته.", 150)
        BtnHospitalPharmacyCatalog.ImageOptions.SvgImage = LoadSvg(resources, "HospitalCatalogSvg")
        BtnHospitalPharmacyCatalog.Size = New System.Drawing.Size(150, 28)
        BtnHospitalPharmacyCatalog.Anchor = System.Windows.Forms.AnchorStyles.None
        HospitalPharmacyTable.Controls.Add(BtnHospitalPharmacyCatalog, 3, 1)
        HospitalPharmacyGroup.Controls.Add(HospitalPharmacyTable)
        XtraTabPageHospital.Controls.Add(HospitalPharmacyGroup)
        XtraTabPageHospital.Controls.Add(HospitalInpatientGroup)

        ConfigurePage(XtraTabPageStore, "XtraTabPageStore", "المتجر الإلكتروني", "TabStoreSvg", resources)
        XtraTabPageStore.PageVisible = False

        'XtraTabPageSystemSetting : إعدادات المبرمج — تبويب مخفي يضم تبويبات
        'النشاط، BioTime، المنزل الذكي، الذكاء الاصطناعي، الرسائل، والصيانة.
        ConfigurePage(XtraTabPageSystemSetting, "XtraTabPageSystemSetting", "إعدادات المبرمج", "TabProgrammerSvg", resources)
        XtraTabPageSystemSetting.PageVisible = False
        XtraTabControl2.Name = "XtraTabControl2"
        XtraTabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        XtraTabControl2.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {XtraTabPageActivity, XtraTabPageBioTime, XtraTabPage3, XtraTabPage4, XtraTabPage5, XtraTabPageMaintenance})
        XtraTabControl2.SelectedTabPage = XtraTabPageActivity
        XtraTabPageSystemSetting.Controls.Add(XtraTabControl2)

        '
        'XtraTabPageActivity : النشاط والتخصيصات — ترخيص النظام ونوع الدليل
        '+ اختيار تخصيص واحد للشركة.
        '
        ConfigurePage(XtraTabPageActivity, "XtraTabPageActivity", "النشاط والتخصيصات", "TabActivitySvg", resources)
        '
        'GroupControl1: ترخيص النظام وأنواعه
        '
        ConfigureGroup(GroupControl1, "GroupControl1", "ترخيص النظام")
        GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        GroupControl1.Height = GroupHeight(2)
        Dim ActivityLicenseTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("ActivityLicenseTable", 2)
        PlaceLabel(ActivityLicenseTable, LabelControl11, "LabelControl11", "نوع النشاط :", 0, 0)
        SystemType.Name = "SystemType"
        SystemType.EditValue = "نشاط تجاري"
        SystemType.Properties.Buttons.Clear()
        SystemType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        SystemType.Properties.Items.AddRange(New Object() {"نظام تجاري", "نظام خدمي", "نظام صناعي", "نظام تجاري صناعي", "نظام محاسبي", "نظام مخازن ومستودعات", "نظام طبي", "نظام فندقي"})
        SystemType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SystemType.Properties.Appearance.Options.UseTextOptions = True
        SystemType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SystemType.Tag = "index"
        SystemType.ToolTip = "أوامر العمل وبياناتها تظهر فقط عندما يكون نوع النظام صناعي أو تجاري صناعي."
        PlaceEditor(ActivityLicenseTable, SystemType, 1, 0, 1)
        PlaceLabel(ActivityLicenseTable, LabelControl5, "LabelControl5", "نوع دليل الحسابات :", 2, 0)
        TreeType.Name = "TreeType"
        TreeType.Enabled = False
        TreeType.Properties.Buttons.Clear()
        TreeType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        TreeType.Properties.Items.AddRange(New Object() {"بــــدون دليل حسابات", "دلـيل تجاري مصغر", "دلـيل حسابــات محاسبي"})
        TreeType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeType.Properties.Appearance.Options.UseTextOptions = True
        TreeType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeType.Tag = "index"
        PlaceEditor(ActivityLicenseTable, TreeType, 3, 0, 1)
        PlaceLabel(ActivityLicenseTable, LabelJardType, "LabelJardType", "طريقة الجرد :", 0, 1)
        TreeJardType.Name = "TreeJardType"
        TreeJardType.Properties.Buttons.Clear()
        TreeJardType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        TreeJardType.Properties.Items.AddRange(New Object() {"جرد دوري", "جرد مستمر"})
        TreeJardType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeJardType.Properties.Appearance.Options.UseTextOptions = True
        TreeJardType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeJardType.Tag = "index"
        TreeJardType.ToolTip = "الجرد المستمر يقيّد تكلفة المبيعات والمخزون مع كل فاتورة، ويُقفل على الجرد الدوري مع الدليل التجاري المصغر."
        PlaceEditor(ActivityLicenseTable, TreeJardType, 1, 1, 1)
        PlaceToggle(ActivityLicenseTable, ClassicShellToggle, "ClassicShellToggle", "الواجهة الجديدة لهذه الشركة", 2, 1)
        ActivityLicenseTable.SetColumnSpan(ClassicShellToggle, 2)
        ClassicShellToggle.ToolTip = "تعمل تلقائيًا لشركة سيلا بكود اشتراك. لغيرها تُفعَّل يدويًا من هنا بحساب إدارة سيلا فقط. يسري على الشركة كلها بعد إعادة الدخول."
        GroupControl1.Controls.Add(ActivityLicenseTable)
        '
        'GroupControl2: اختيار التخصيص (SystemEdit_*) من قائمة واحدة
        '
        ConfigureGroup(GroupControl2, "GroupControl2", "تخصيصات الأنشطة (تخصيص واحد للشركة)")
        GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        ActivityChoice.Name = "ActivityChoice"
        ActivityChoice.Dock = System.Windows.Forms.DockStyle.Fill
        ActivityChoice.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        ActivityChoice.Properties.ItemsLayout = DevExpress.XtraEditors.RadioGroupItemsLayout.Column
        ActivityChoice.Properties.Columns = 1
        ActivityChoice.Properties.ItemHorzAlignment = DevExpress.XtraEditors.RadioItemHorzAlignment.Near
        ActivityChoice.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("", "بدون تخصيص"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_Resturant", "منظومة المطاعم والمقاهي"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_Car", "منظومة معارض السيارات"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_Service", "منظومة مراكز خدمات السيارات"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_Marble", "مصانع قص الرخام"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_Gartefen", "تعديلات زجاج السيارات"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_Welvezo", "تعديلات نقابة النقل البري"), New DevExpress.XtraEditors.Controls.RadioGroupItem("SystemEdit_PelteZa", "تعديلات النهضة لصناعة الكرتون")})
        ActivityChoice.EditValue = ""
        ActivityChoice.ToolTip = "اختر تخصيصًا واحدًا للشركة. الأنظمة العامة أولًا، وتعديلات العملاء في أسفل القائمة."
        ActivityFlagsHost.Name = "ActivityFlagsHost"
        ActivityFlagsHost.Visible = False
        ActivityFlagsHost.Size = New System.Drawing.Size(10, 10)
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_Resturant, "SystemEdit_Resturant", "منظومة المطاعم والمقاهي")
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_Car, "SystemEdit_Car", "منظومة معارض السيارات")
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_Service, "SystemEdit_Service", "منظومة مراكز خدمات السيارات")
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_Marble, "SystemEdit_Marble", "مصانع قص الرخام")
        SystemEdit_Marble.EditValue = False
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_Gartefen, "SystemEdit_Gartefen", "تعديلات زجاج السيارات")
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_Welvezo, "SystemEdit_Welvezo", "تعديلات نقابة النقل البري")
        PlaceHiddenFlag(ActivityFlagsHost, SystemEdit_PelteZa, "SystemEdit_PelteZa", "تعديلات النهضة لصناعة الكرتون")
        Dim ActivityLayout As New System.Windows.Forms.TableLayoutPanel
        ActivityLayout.Name = "ActivityLayout"
        ActivityLayout.Dock = System.Windows.Forms.DockStyle.Fill
        ActivityLayout.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        ActivityLayout.ColumnCount = 1
        ActivityLayout.RowCount = 1
        ActivityLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ActivityLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ActivityLayout.Controls.Add(ActivityChoice, 0, 0)
        GroupControl2.Controls.Add(ActivityLayout)
        GroupControl2.Controls.Add(ActivityFlagsHost)
        XtraTabPageActivity.Controls.Add(GroupControl2)
        XtraTabPageActivity.Controls.Add(GroupControl1)

        '
        'XtraTabPageBioTime : إعدادات البصمة — BioTimeServerType/Version/
        'Url وبيانات الاتصال (ServerName, Database, UserName, Password).
        '
        ConfigurePage(XtraTabPageBioTime, "XtraTabPageBioTime", "البصمة BioTime", "TabBioTimeSvg", resources)
        Dim BioTimeTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("BioTimeTable", 4)
        BioTimeTable.Dock = System.Windows.Forms.DockStyle.Top
        BioTimeTable.Height = 140
        PlaceLabel(BioTimeTable, LabelBioServerType, "LabelBioServerType", "نوع الخادم :", 0, 0)
        ConfigureIndexCombo(BioTimeServerType, "BioTimeServerType", "SQL Server", New Object() {"SQL Server", "PostgreSQL"})
        PlaceEditor(BioTimeTable, BioTimeServerType, 1, 0, 1)
        PlaceLabel(BioTimeTable, LabelBioVersion, "LabelBioVersion", "الإصدار :", 2, 0)
        ConfigureIndexCombo(BioTimeVersion, "BioTimeVersion", "9.0.4", New Object() {"9.0.4"})
        PlaceEditor(BioTimeTable, BioTimeVersion, 3, 0, 1)
        PlaceLabel(BioTimeTable, LabelControl23, "LabelControl23", "BioTime URL :", 0, 1)
        ConfigureCenteredText(BioTimeUrl, "BioTimeUrl")
        BioTimeUrl.TabStop = False
        PlaceEditor(BioTimeTable, BioTimeUrl, 1, 1, 3)
        PlaceLabel(BioTimeTable, LabelControl22, "LabelControl22", "Server Name :", 0, 2)
        ConfigurePlainText(BioServerName, "BioServerName")
        PlaceEditor(BioTimeTable, BioServerName, 1, 2, 1)
        PlaceLabel(BioTimeTable, LabelControl21, "LabelControl21", "Database :", 2, 2)
        ConfigurePlainText(BioDatabaseName, "BioDatabaseName")
        PlaceEditor(BioTimeTable, BioDatabaseName, 3, 2, 1)
        PlaceLabel(BioTimeTable, LabelControl19, "LabelControl19", "User Name :", 0, 3)
        ConfigurePlainText(BioUserName, "BioUserName")
        PlaceEditor(BioTimeTable, BioUserName, 1, 3, 1)
        PlaceLabel(BioTimeTable, LabelControl20, "LabelControl20", "Password :", 2, 3)
        ConfigurePlainText(BioPassword, "BioPassword")
        PlaceEditor(BioTimeTable, BioPassword, 3, 3, 1)
        XtraTabPageBioTime.Controls.Add(BioTimeTable)

        '
        'XtraTabPage3 : المنزل الذكي — HomeAssistant TOKEN/URL.
        '
        ConfigurePage(XtraTabPage3, "XtraTabPage3", "المنزل الذكي HomeAssistant", "TabHomeSvg", resources)
        Dim HomeAssistantTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("HomeAssistantTable", 2)
        HomeAssistantTable.Dock = System.Windows.Forms.DockStyle.Top
        HomeAssistantTable.Height = 76
        PlaceLabel(HomeAssistantTable, LabelControl16, "LabelControl16", "HomeAssistant TOKEN :", 0, 0)
        ConfigureCenteredText(TOKEN, "TOKEN")
        TOKEN.TabStop = False
        PlaceEditor(HomeAssistantTable, TOKEN, 1, 0, 3)
        PlaceLabel(HomeAssistantTable, LabelControl17, "LabelControl17", "HomeAssistant URL :", 0, 1)
        ConfigureCenteredText(HomeAssistantURL, "HomeAssistantURL")
        HomeAssistantURL.TabStop = False
        PlaceEditor(HomeAssistantTable, HomeAssistantURL, 1, 1, 3)
        XtraTabPage3.Controls.Add(HomeAssistantTable)

        '
        'XtraTabPage4 : سيلا AI (مفتاح API والمزود والنموذج والصلاحيات).
        '
        ConfigurePage(XtraTabPage4, "XtraTabPage4", "سيلا AI", "TabVelratoAiSvg", resources)
        Dim VelratoBotTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("VelratoBotTable", 5)
        VelratoBotTable.Dock = System.Windows.Forms.DockStyle.Top
        VelratoBotTable.Height = 172
        PlaceLabel(VelratoBotTable, LabelControl25, "LabelControl25", "مفتاح الذكاء الاصطناعي :", 0, 0)
        ConfigureCenteredText(SilaAiApiKey, "VelratoAiApiKey")
        SilaAiApiKey.Properties.UseSystemPasswordChar = True
        SilaAiApiKey.Properties.NullValuePrompt = "فارغ = خدمة سيلا السحابية (لا حاجة لمفتاح)"
        SilaAiApiKey.Properties.NullValuePromptShowForEmptyValue = True
        SilaAiApiKey.TabStop = False
        PlaceEditor(VelratoBotTable, SilaAiApiKey, 1, 0, 3)
        PlaceLabel(VelratoBotTable, LabelSilaAiProvider, "LabelVelratoAiProvider", "مزود الذكاء الاصطناعي :", 0, 1)
        ConfigureCenteredText(SilaAiProvider, "VelratoAiProvider")
        SilaAiProvider.Properties.Buttons.Clear()
        SilaAiProvider.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        SilaAiProvider.Properties.Items.AddRange(New Object() {"velrato", "claude"})
        SilaAiProvider.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SilaAiProvider.Properties.NullValuePrompt = "velrato (الافتراضي: خدمة سيلا السحابية)"
        SilaAiProvider.Properties.NullValuePromptShowForEmptyValue = True
        SilaAiProvider.TabStop = False
        PlaceEditor(VelratoBotTable, SilaAiProvider, 1, 1, 1)
        PlaceLabel(VelratoBotTable, LabelSilaAiModel, "LabelVelratoAiModel", "نموذج المساعد :", 2, 1)
        ConfigureCenteredText(SilaAiModel, "VelratoAiModel")
        SilaAiModel.Properties.NullValuePrompt = "تلقائي حسب السؤال (أو sonnet / opus)"
        SilaAiModel.Properties.NullValuePromptShowForEmptyValue = True
        SilaAiModel.TabStop = False
        PlaceEditor(VelratoBotTable, SilaAiModel, 3, 1, 1)
        PlaceLabel(VelratoBotTable, LabelSilaAiAgentMode, "LabelVelratoAiAgentMode", "وضع المساعد الذكي :", 0, 2)
        ConfigureIndexCombo(SilaAiAgentMode, "VelratoAiAgentMode", "البوت التقليدي كما هو", New Object() {"البوت التقليدي كما هو", "المساعد الذكي أولًا ثم التقليدي", "المساعد الذكي فقط"})
        SilaAiAgentMode.TabStop = False
        PlaceEditor(VelratoBotTable, SilaAiAgentMode, 1, 2, 3)
        PlaceLabel(VelratoBotTable, LabelSilaAiReadonlySqlMode, "LabelVelratoAiReadonlySqlMode", "استعلامات القراءة الحرة :", 0, 3)
        ConfigureIndexCombo(SilaAiReadonlySqlMode, "VelratoAiReadonlySqlMode", "المدير ومن تملك مجموعته الصلاحية", New Object() {"المدير ومن تملك مجموعته الصلاحية", "لمجموعة المدير فقط", "لمن تملك مجموعته الصلاحية"})
        SilaAiReadonlySqlMode.TabStop = False
        PlaceEditor(VelratoBotTable, SilaAiReadonlySqlMode, 1, 3, 3)
        PlaceLabel(VelratoBotTable, LabelSilaAiStatusCaption, "LabelVelratoAiStatusCaption", "حالة سيلا AI :", 0, 4)
        LabelSilaAiStatus.Name = "LabelVelratoAiStatus"
        LabelSilaAiStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LabelSilaAiStatus.Appearance.Options.UseTextOptions = True
        LabelSilaAiStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        LabelSilaAiStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LabelSilaAiStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LabelSilaAiStatus.Height = 28
        LabelSilaAiStatus.Text = ""
        PlaceEditor(VelratoBotTable, LabelSilaAiStatus, 1, 4, 3)
        'صف وضع المساعد الذكي مخفي: ارتفاعه صفر وخاناته غير مرئية.
        For Each hiddenRow As Integer In {2}
            VelratoBotTable.RowStyles(hiddenRow).Height = 0
        Next
        For Each hiddenControl As System.Windows.Forms.Control In New System.Windows.Forms.Control() {LabelSilaAiAgentMode, SilaAiAgentMode}
            hiddenControl.Visible = False
        Next
        VelratoBotTable.Height = 140
        XtraTabPage4.Controls.Add(VelratoBotTable)

        '
        'XtraTabPage5 : رسائل SMS — SMSApiKey/SecretKey/CallerID.
        '
        ConfigurePage(XtraTabPage5, "XtraTabPage5", "الرسائل SMS", "TabSmsSvg", resources)
        Dim SmsTable As System.Windows.Forms.TableLayoutPanel = NewEditorTable("SmsTable", 3)
        SmsTable.Dock = System.Windows.Forms.DockStyle.Top
        SmsTable.Height = 108
        PlaceLabel(SmsTable, LabelControl28, "LabelControl28", "SMS ApiKey :", 0, 0)
        ConfigureCenteredText(SMSApiKey, "SMSApiKey")
        SMSApiKey.TabStop = False
        PlaceEditor(SmsTable, SMSApiKey, 1, 0, 3)
        PlaceLabel(SmsTable, LabelControl27, "LabelControl27", "SMS SecretKey :", 0, 1)
        ConfigureCenteredText(SMSSecretKey, "SMSSecretKey")
        SMSSecretKey.TabStop = False
        PlaceEditor(SmsTable, SMSSecretKey, 1, 1, 3)
        PlaceLabel(SmsTable, LabelControl29, "LabelControl29", "SMS CallerID :", 0, 2)
        ConfigureCenteredText(SMSCallerID, "SMSCallerID")
        SMSCallerID.TabStop = False
        PlaceEditor(SmsTable, SMSCallerID, 1, 2, 3)
        XtraTabPage5.Controls.Add(SmsTable)

        '
        'XtraTabPageMaintenance : الصيانة — عمليات الصيانة ورسالة الإدارة.
        '
        ConfigurePage(XtraTabPageMaintenance, "XtraTabPageMaintenance", "الصيانة والرسائل", "TabMaintenanceSvg", resources)
        '
        'MaintenanceCommandsGroup: أزرار الصيانة (SimpleButton1..4)
        '
        ConfigureGroup(MaintenanceCommandsGroup, "MaintenanceCommandsGroup", "عمليات صيانة قاعدة البيانات")
        MaintenanceCommandsGroup.Dock = System.Windows.Forms.DockStyle.Top
        MaintenanceCommandsGroup.Height = 116
        MaintenanceHintLabel.Name = "MaintenanceHintLabel"
        MaintenanceHintLabel.Dock = System.Windows.Forms.DockStyle.Top
        MaintenanceHintLabel.Height = 30
        MaintenanceHintLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        MaintenanceHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        MaintenanceHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        MaintenanceHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        MaintenanceHintLabel.Appearance.Options.UseTextOptions = True
        MaintenanceHintLabel.Text = "عمليات تعدّل بيانات الشركة مباشرة بعد تأكيدك؛ خذ نسخة احتياطية قبل تشغيلها."
        MaintenanceCommands.Name = "MaintenanceCommands"
        MaintenanceCommands.Dock = System.Windows.Forms.DockStyle.Fill
        MaintenanceCommands.Padding = New System.Windows.Forms.Padding(4)
        MaintenanceCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        MaintenanceCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        MaintenanceCommands.WrapContents = False
        ConfigureCommand(SimpleButton1, "SimpleButton1", "إعادة ترصيد تكلفة الفواتير", "إعادة ترصيد أسعار التكلفة في الفواتير", 200)
        SimpleButton1.ImageOptions.SvgImage = LoadSvg(resources, "RefreshSvg")
        ConfigureCommand(SimpleButton2, "SimpleButton2", "الباركود الافتراضي للأصناف", "إعادة حفظ الباركود الافتراضي للصنف", 200)
        SimpleButton2.ImageOptions.SvgImage = LoadSvg(resources, "LabelSvg")
        ConfigureCommand(SimpleButton3, "SimpleButton3", "أسعار البيع للوحدة الافتراضية", "إعادة حفظ اسعار البيع للأصناف", 215)
        SimpleButton3.ImageOptions.SvgImage = LoadSvg(resources, "EditSvg")
        ConfigureCommand(SimpleButton4, "SimpleButton4", "حذف الأصناف الصفرية بلا حركة", "حذف الأصناف التي رصيدها صفر وليس لديها حركة", 215)
        SimpleButton4.ImageOptions.SvgImage = LoadSvg(resources, "DeleteSvg")
        MaintenanceCommands.Controls.AddRange(New System.Windows.Forms.Control() {SimpleButton1, SimpleButton2, SimpleButton3, SimpleButton4})
        MaintenanceCommandsGroup.Controls.Add(MaintenanceCommands)
        MaintenanceCommandsGroup.Controls.Add(MaintenanceHintLabel)
        'PerformanceLogGroup: سجل الأداء — أزرار التسجيل ولقطات الشاشة
        'في صف، وعدّاد الحالة تحتها.
        ConfigureGroup(PerformanceLogGroup, "PerformanceLogGroup", "سجل الأداء والأخطاء")
        PerformanceLogGroup.Dock = System.Windows.Forms.DockStyle.Top
        PerformanceLogGroup.Height = 112
        PerformanceLogCommands.Name = "PerformanceLogCommands"
        PerformanceLogCommands.Dock = System.Windows.Forms.DockStyle.Top
        PerformanceLogCommands.Height = 45
        PerformanceLogCommands.Padding = New System.Windows.Forms.Padding(4)
        PerformanceLogCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        PerformanceLogCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        PerformanceLogCommands.WrapContents = False
        ConfigureCommand(BtnPerfRecord, "BtnPerfRecord", "ابدأ التسجيل (30 دقيقة)", "يسجل على هذا الجهاز لمدة 30 دقيقة: الأداء، ورسائل الخطأ كما تظهر للمستخدم، وأسماء الشاشات والأزرار المستخدمة. لا يسجل بيانات الفواتير أو الحسابات.", 220)
        BtnPerfRecord.ImageOptions.SvgImage = LoadSvg(resources, "RefreshSvg")
        ConfigureCommand(BtnPerfStop, "BtnPerfStop", "أوقف التسجيل", "إيقاف تسجيل الأداء على هذا الجهاز", 160)
        BtnPerfStop.ImageOptions.SvgImage = LoadSvg(resources, "CloseSvg")
        ConfigureCommand(BtnPerfExport, "BtnPerfExport", "تصدير للدعم", "تصدير السجل ولقطات الأخطاء (إن وُجدت) وفتح طلب الدعم الفني معها", 160)
        BtnPerfExport.ImageOptions.SvgImage = LoadSvg(resources, "TabSmsSvg")
        TogglePerfScreenshots.Name = "TogglePerfScreenshots"
        TogglePerfScreenshots.Properties.OnText = "مع لقطات الشاشة"
        TogglePerfScreenshots.Properties.OffText = "بلا لقطات"
        TogglePerfScreenshots.Properties.AutoWidth = False
        TogglePerfScreenshots.Size = New System.Drawing.Size(190, 24)
        TogglePerfScreenshots.Margin = New System.Windows.Forms.Padding(6, 8, 6, 0)
        TogglePerfScreenshots.Tag = "CLEAR"
        TogglePerfScreenshots.IsOn = True
        TogglePerfScreenshots.ToolTip = "عند ظهور رسالة خطأ أثناء التسجيل يحفظ صورة للرسالة والشاشة خلفها (حتى 9 صور) وتُرفق بطلب الدعم. مفعّل افتراضيًا؛ أطفئه إن كانت الشاشة تعرض بيانات لا تريد إرسالها."
        PerformanceLogCommands.Controls.AddRange(New System.Windows.Forms.Control() {BtnPerfRecord, BtnPerfStop, BtnPerfExport, TogglePerfScreenshots})
        LabelPerfStatus.Name = "LabelPerfStatus"
        LabelPerfStatus.Dock = System.Windows.Forms.DockStyle.Fill
        LabelPerfStatus.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        LabelPerfStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LabelPerfStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LabelPerfStatus.Appearance.Options.UseTextOptions = True
        LabelPerfStatus.Text = "لا يسجّل"
        PerformanceStatusTimer.Interval = 5000
        PerformanceLogGroup.Controls.Add(LabelPerfStatus)
        PerformanceLogGroup.Controls.Add(PerformanceLogCommands)

        '
        'MaintenanceMessageGroup: رسالة الإدارة للمستخدمين (txt_msg) تملأ
        'الجزء المتبقي من التبويب.
        '
        ConfigureGroup(MaintenanceMessageGroup, "MaintenanceMessageGroup", "رسالة الإدارة للمستخدمين")
        MaintenanceMessageGroup.Dock = System.Windows.Forms.DockStyle.Fill
        txt_msg.Name = "txt_msg"
        txt_msg.Dock = System.Windows.Forms.DockStyle.Fill
        txt_msg.EditValue = ""
        MaintenanceMessageGroup.Controls.Add(txt_msg)
        XtraTabPageMaintenance.Controls.Add(MaintenanceMessageGroup)
        XtraTabPageMaintenance.Controls.Add(PerformanceLogGroup)
        XtraTabPageMaintenance.Controls.Add(MaintenanceCommandsGroup)

        '
        'XtraTabControl1
        '
        XtraTabControl1.Name = "XtraTabControl1"
        XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        XtraTabControl1.TabStop = False
        XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {XtraTabPage1, XtraTabPageInvoices, XtraTabPageInventory, XtraTabPageDimensions, XtraTabPageNumbers, XtraTabPageDevices, XtraTabPageHospital, XtraTabPageStore, XtraTabPageSystemSetting})
        XtraTabControl1.SelectedTabPage = XtraTabPage1
        '
        'GroupInVisibleField : خانات مخفية للكود (VerNumber/ProgLogOut/
        'CardMasrofNisba/CurrID/ProgGroupNo).
        '
        GroupInVisibleField.Name = "GroupInVisibleField"
        GroupInVisibleField.ShowCaption = False
        GroupInVisibleField.Visible = False
        GroupInVisibleField.Size = New System.Drawing.Size(10, 10)
        CardMasrofNisba.Name = "CardMasrofNisba"
        CardMasrofNisba.Text = "CardMasrofNisba"
        CardMasrofNisba.Visible = False

        ProgLogOut.Name = "ProgLogOut"
        ProgLogOut.Text = "ProgLogOut"

        VerNumber.Name = "VerNumber"
        VerNumber.Text = "VerNumber"

        CurrID.Name = "CurrID"
        CurrID.EnterMoveNextControl = True
        CurrID.Properties.ReadOnly = True
        CurrID.TabStop = False
        CurrID.Tag = "CLEAR"
        CurrID.ToolTip = "رقم العملية"
        CurrID.Visible = False
        ProgGroupNo.Name = "ProgGroupNo"
        ProgGroupNo.TabStop = False
        ProgGroupNo.Tag = "CLEAR"
        ProgGroupNo.Visible = False
        GroupInVisibleField.Controls.AddRange(New System.Windows.Forms.Control() {CardMasrofNisba, ProgLogOut, VerNumber, CurrID, ProgGroupNo})
        '
        'Body : نطاق الإعدادات + التبويبات + الخانات المخفية.
        '
        Body.Controls.Add(XtraTabControl1)
        Body.Controls.Add(ScopeGroup)
        Body.Controls.Add(GroupInVisibleField)
        '
        'SaveStatus : شريط تتبع تقدم التعديل عند ترك أي خانة محفوظة.
        '
        SaveStatus.Name = "SaveStatus"
        SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        SaveStatus.Height = 32
        SaveStatus.IsSettings = True
        SaveStatus.RecordTitleControlName = "ProgGroupName"
        SaveStatus.TrackedInputControlNames = "ActivityChoice;AllowGift;AllowLocalUpdate;AllowTaqreep;AlowRepeateItem;AutoFatoraTempShra;AskCurrencyRate;BackupPath;BarcodeReaderImagePath;BioDatabaseName;BioPassword;BioServerName;BioTimeServerType;BioTimeUrl;BioTimeVersion;BioUserName;CardMasrofNisba;CasherPrinter;ChFatoraBarcode;ChFatoraLiveEnter;ChSmartItemSearch;CodeLabelSize;CodePrinter;ConvertFatoraWithSameDate;CostAsSarShra;CurrID;CurrName;DefultUnity;DisplayDecimalsAmount;DisplayDecimalsCost;DisplayDecimalsPercent;DisplayDecimalsPrice;DisplayDecimalsQuantity;DisplayDecimalsRate;EnterFatoraGarmetra;EnterProjectToggle;EnterTreeCost;EventTime;GroupTalabyaPrinter;HideFatoraDetails;HideFatoraQR;HideTreeMelsavel;HomeAssistantURL;HospitalAutoRoomInvoiceToggle;HospitalStructuredPrescriptionToggle;ManufacturingEffectiveCorrectionToggle;MezanCode;NewAfterSave;PaperType;PrintAfterSave;PrintFatoraDirect;ProgLogOut;ProjectBudgetAlertEditor;SMSApiKey;SMSCallerID;SMSSecretKey;SearchWithOutEnter;AutoUpdateCheck;SendDiagnosticsToVelrato;SetMandobSarNisbaPay;SetNisbaTreeByFatora;ShowAlbaad;ShowMaxUnityKmia;ShowSadadForm;ShowTreeAsTreeCost;VelratoAiApiKey;SkipCheackItemMelsavel;SkipSetItemOrHesabMelsavel;StopAutoBackup;StopAutoClose;StopAutoSelectUnity;SystemEdit_PelteZa;SystemEdit_Car;SystemEdit_Welvezo;SystemEdit_Gartefen;SystemEdit_Resturant;SystemEdit_Service;SystemType;TOKEN;TempCardMasrofNisba;TreeJardType;TreeType;UseBranchesToggle;UseCostCentersToggle;UseItemExpiryDatesToggle;UseProjectsToggle;VerNumber;WorkHouer;YearStartDate"
        '
        'Commands
        '
        ' شبكة من سبعة أعمدة: ستة أعمدة بحجم أزرارها وعمود أخير يملأ الباقي.
        Commands.Name = "Commands"
        Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New System.Windows.Forms.Padding(4)
        Commands.ColumnCount = 7
        Commands.RowCount = 1
        For i As Integer = 1 To 6
            Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureCommand(btn_save, "btn_save", "حفظ", "حفظ الإعدادات (F10)", 95)
        btn_save.ImageOptions.SvgImage = CType(resources.GetObject("btn_save.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ConfigureCommand(BtnHospitalBootstrap, "BtnHospitalBootstrap", "الدليل الطبي", "استكمال إعداد واستيراد الدليل الطبي الكامل للشركة", 125)
        BtnHospitalBootstrap.ImageOptions.SvgImage = CType(resources.GetObject("BtnHospitalBootstrap.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnHospitalBootstrap.ToolTip = "استكمال إعداد واستيراد الدليل الطبي الكامل للشركة"
        BtnHospitalBootstrap.Enabled = False
        BtnHospitalBootstrap.Visible = False
        ConfigureCommand(btn_stop_prog, "btn_stop_prog", "إيقاف/تشغيل المنظومة", "تشغيل/ إيقاف تشغيل المنظومة", 170)
        btn_stop_prog.ImageOptions.SvgImage = CType(resources.GetObject("btn_stop_prog.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        btn_stop_prog.Visible = False
        ConfigureCommand(btn_message, "btn_message", "رسالة للمستخدمين", "إرسال نص «رسالة الإدارة» لكل المستخدمين", 150)
        btn_message.ImageOptions.SvgImage = CType(resources.GetObject("btn_message.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        btn_message.Visible = False
        ConfigureCommand(BtnMainDevice, "BtnMainDevice", "الجهاز الرئيسي", "الجهاز الرئيسي وخدمات سيلا والنسخ الاحتياطي التلقائي", 125)
        BtnMainDevice.ImageOptions.SvgImage = LoadSvg(resources, "MainDeviceSvg")
        ConfigureCommand(BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة (Esc)", 90)
        BtnClose.ImageOptions.SvgImage = LoadSvg(resources, "CloseSvg")
        Commands.Controls.Add(btn_save, 0, 0)
        Commands.Controls.Add(BtnHospitalBootstrap, 1, 0)
        Commands.Controls.Add(btn_stop_prog, 2, 0)
        Commands.Controls.Add(btn_message, 3, 0)
        Commands.Controls.Add(BtnMainDevice, 4, 0)
        Commands.Controls.Add(BtnClose, 5, 0)
        '
        'FrmSetting
        '
        Font = New System.Drawing.Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(1000, 660)
        MinimumSize = New System.Drawing.Size(976, 690)
        Controls.Add(Body)
        Controls.Add(SaveStatus)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        CancelButton = BtnClose
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmSetting"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "الإعدادات | إعدادات النظام"
        CType(XtraTabControl2, System.ComponentModel.ISupportInitialize).EndInit()
        XtraTabControl2.ResumeLayout(False)
        CType(XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        XtraTabControl1.ResumeLayout(False)
        For Each group As DevExpress.XtraEditors.GroupControl In groups
            CType(group, System.ComponentModel.ISupportInitialize).EndInit()
            group.ResumeLayout(False)
        Next
        CType(YearStartDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        For Each control As DevExpress.XtraEditors.BaseEdit In editors
            CType(control.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Next
        Commands.ResumeLayout(False)
        Body.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

End Class
