Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend RibbonBsMenus As DevExpress.XtraBars.BarSubItem

    Public Sub New()
        Me._connectionHealthSamples = New System.Collections.Generic.Queue(Of Long)()
        Me.residentHiddenWindows = New System.Collections.Generic.List(Of System.Windows.Forms.Form)()
        Me._displayedUnresolved = New System.Collections.Generic.HashSet(Of String)()
        Me._returnedDocumentsGate = New System.Threading.SemaphoreSlim(1, 1)
        Me._workspaceAuthorizationMemo = New System.Collections.Generic.Dictionary(Of VelratoWorkspaceModuleDefinition, System.Collections.Generic.KeyValuePair(Of String, SilaWorkspaceAuthorizationSnapshot))()
        Me._workspaceLitePageVisibility = New System.Collections.Generic.Dictionary(Of DevExpress.XtraBars.Ribbon.RibbonPage, Boolean)()
        Me._workspaceLiteGroupVisibility = New System.Collections.Generic.Dictionary(Of DevExpress.XtraBars.Ribbon.RibbonPageGroup, Boolean)()
        Me._workspaceLiteItemVisibility = New System.Collections.Generic.Dictionary(Of DevExpress.XtraBars.BarItem, DevExpress.XtraBars.BarItemVisibility)()
        Me._workspaceLiteFormModules = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, String)()
        Me._workspaceTabImages = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, System.Drawing.Image)()
        Me._workspaceTabImageSources = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, Object)()
        Me._workspaceModuleForms = New System.Collections.Generic.HashSet(Of System.Windows.Forms.Form)()
        Me._workspaceFormRoots = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, System.Windows.Forms.Form)()
        Me._workspaceHiddenFloatingForms = New System.Collections.Generic.HashSet(Of System.Windows.Forms.Form)()
        Me._workspaceLastFocusedFloatingForm = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, System.Windows.Forms.Form)()
        Me._workspaceFloatingWindowStates = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, System.Windows.Forms.FormWindowState)()
        Me._workspaceNavigationService = New VelratoWorkspaceNavigationService()
        Me._workspaceShortcutService = New VelratoWorkspaceSessionShortcutService()
        Me._workspaceResolvedShortcuts = New System.Collections.Generic.List(Of SilaWorkspaceShortcutDefinition)()
        Me._workspaceShortcutSheets = New System.Collections.Generic.Dictionary(Of Integer, DataRow)()
        Me._workspaceShortcutDocumentTypeNames = New System.Collections.Generic.Dictionary(Of Integer, String)()
        Me._workspaceShortcutBinders = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, VelratoWorkspaceShortcutRibbonBinder)()
        Me._workspaceRoutes = New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Form, SilaWorkspaceRouteDescriptor)()
        Me.PendingInvoiceOpens = New System.Collections.Generic.HashSet(Of String)()
        Me.RibbonPageVisibleBaseline = New System.Collections.Generic.Dictionary(Of String, Boolean)()
        Me.RibbonGroupVisibleBaseline = New System.Collections.Generic.Dictionary(Of String, Boolean)()
        Me.RibbonItemEnabledBaseline = New System.Collections.Generic.Dictionary(Of String, Boolean)()
        Me.RibbonItemVisibilityBaseline = New System.Collections.Generic.Dictionary(Of String, DevExpress.XtraBars.BarItemVisibility)()
        Me.ExcludedSystemRibbonItems = New System.Collections.Generic.HashSet(Of String)()
        Me.WorkspaceRibbonPageVisibleState = New System.Collections.Generic.Dictionary(Of String, Boolean)()
        Me.WorkspaceRibbonGroupVisibleState = New System.Collections.Generic.Dictionary(Of String, Boolean)()
        Me.WorkspaceRibbonItemEnabledState = New System.Collections.Generic.Dictionary(Of String, Boolean)()
        Me.WorkspaceRibbonItemVisibilityState = New System.Collections.Generic.Dictionary(Of String, DevExpress.XtraBars.BarItemVisibility)()
        Me.WorkspaceModules = New System.Collections.Generic.Dictionary(Of String, VelratoWorkspaceModuleDefinition)()
        Me.WorkspaceShortcutRibbonItems = New System.Collections.Generic.HashSet(Of String)()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarItemJard = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItemJardMemo = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageHesabat = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Hesabat = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_Projects = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_Branches = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarTree = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMojmalDakhl = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageAlEsalat = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Esal = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_EsalPayments = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_EsalSettlements = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_FinancialVouchers = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarEsalQabd = New DevExpress.XtraBars.BarButtonItem()
        Me.BarEsalSarf = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItemMelsavel = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_MakhzonReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_HesabatReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_QaidAndPayroll = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarInfo = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeStatic = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubLedgerSetup = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubLedgerParties = New DevExpress.XtraBars.BarButtonItem()
        Me.BarParty = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubLedger = New DevExpress.XtraBars.BarButtonItem()
        Me.BarAccountTransactions = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFinancialTxn = New DevExpress.XtraBars.BarButtonItem()
        Me.BarKhazena = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBackups = New DevExpress.XtraBars.BarButtonItem()
        Me.RecordingStatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RecordingIndicator = New DevExpress.XtraEditors.SimpleButton()
        Me.BarArchiveCenter = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBank = New DevExpress.XtraBars.BarButtonItem()
        Me.BarQuery = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBarcodeReader = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraStore = New DevExpress.XtraBars.BarButtonItem()
        Me.IdleLogoutTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BarEsalHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_EsalReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarUserHistory = New DevExpress.XtraBars.BarButtonItem()
        Me.CloseTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BarQaidMaly = New DevExpress.XtraBars.BarButtonItem()
        Me.BarPayrollRun = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetTypes = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetCard = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetMovement = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetDepreciation = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetDisposal = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetInventoryTransfer = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFixedAssetReports = New DevExpress.XtraBars.BarButtonItem()
        Me.BarWhatsApp = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMakhzonHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFinalReport = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFinancialStatements = New DevExpress.XtraBars.BarButtonItem()
        Me.BarReportStudio = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportStudioPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.ReportStudioGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarQaidTaswya = New DevExpress.XtraBars.BarButtonItem()
        Me.SidePanelLeft = New DevExpress.XtraEditors.SidePanel()
        Me.PictureBoxQR = New PictureBox()
        Me.BarHelp = New DevExpress.XtraBars.BarButtonItem()
        Me.BarGuide = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeCost = New DevExpress.XtraBars.BarButtonItem()
        Me.BarProject = New DevExpress.XtraBars.BarButtonItem()
        Me.BarProjectAllocation = New DevExpress.XtraBars.BarButtonItem()
        Me.BarProjectHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarProjectVariance = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderTrackingShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderTrackingPay = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderQueueFulfil = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderQueueProduce = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderProductionTracking = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderQueueBillShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderQueueBillPay = New DevExpress.XtraBars.BarButtonItem()
        Me.BarPurchaseAnalysis = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSupplierPerformance = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSupplierPriceList = New DevExpress.XtraBars.BarButtonItem()
        Me.BarWebSyncCenter = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBranch = New DevExpress.XtraBars.BarButtonItem()
        Me.BarBranchReports = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSwitchBranch = New DevExpress.XtraBars.BarButtonItem()
        Me.BarEsalTahweel = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSheet = New DevExpress.XtraBars.BarButtonItem()
        Me.BarUpdate = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMezanAlmoraja = New DevExpress.XtraBars.BarButtonItem()
        Me.BarQaidHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BGW_CheckXPath = New System.ComponentModel.BackgroundWorker()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMandob = New DevExpress.XtraBars.BarButtonItem()
        Me.BarClearPrinting = New DevExpress.XtraBars.BarButtonItem()
        Me.BarGarmetraAmal = New DevExpress.XtraBars.BarButtonItem()
        Me.BarScheduler = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraTempShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarCustomerGroup = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_Customer = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.SkinPaletteRibbonGalleryBarItem1 = New DevExpress.XtraBars.SkinPaletteRibbonGalleryBarItem()
        Me.SkinRibbonGalleryBarItem1 = New DevExpress.XtraBars.SkinRibbonGalleryBarItem()
        Me.BarWorkspaceSkin = New DevExpress.XtraBars.SkinDropDownButtonItem()
        Me.BarWorkspacePalette = New DevExpress.XtraBars.SkinPaletteDropDownButtonItem()
        Me.BarWorkspaceShortcut = New DevExpress.XtraBars.BarCheckItem()
        Me.BarTreeHarakaKhazena = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraEntaj = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeMelsavel_Madenon = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraSarf = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraEstelam = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage_GarmetraAmal = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_GarmetraAmal = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_Pay = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarMarbleCatalog = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarbleWorkerStatement = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarbleSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMarbleSlabs = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_Marble = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_Shra = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_ٍStore = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_MakhzonFatora = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarLogout = New DevExpress.XtraBars.BarButtonItem()
        Me.BarTreeMelsavel_Supplier = New DevExpress.XtraBars.BarButtonItem()
        Me.ToastNotificationsManager1 = New DevExpress.XtraBars.ToastNotifications.ToastNotificationsManager(Me.components)
        Me.Timer_CheckPermissionUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.Background_CheckSystemDate = New System.ComponentModel.BackgroundWorker()
        Me.BackGround_CheckActivationStatus = New System.ComponentModel.BackgroundWorker()
        Me.Timer_CheckRemainTrail = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_CheckActivationStatus = New System.Windows.Forms.Timer(Me.components)
        Me.Background_checkPermissionUpdate = New System.ComponentModel.BackgroundWorker()
        Me.lblTrailTitle = New DevExpress.XtraBars.BarButtonItem()
        Me.lblTrailRemain = New DevExpress.XtraBars.BarButtonItem()
        Me.BarActiveInfo = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraGarmetraPayNo = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraGarmetraShraNo = New DevExpress.XtraBars.BarButtonItem()
        Me.BarGarmetraAmalHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_Factory = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarTarkeba = New DevExpress.XtraBars.BarButtonItem()
        Me.WarningTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BarCurrencyEsalShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarCurrencyEsalPay = New DevExpress.XtraBars.BarButtonItem()
        Me.BarRoom = New DevExpress.XtraBars.BarButtonItem()
        Me.BarRoomHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageRoom = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Rooms = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_RoomReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_Curr = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarFatoraHajez = New DevExpress.XtraBars.BarButtonItem()
        Me.BackgroundWorker_AdManager = New System.ComponentModel.BackgroundWorker()
        Me.Timer_CheckAd = New System.Windows.Forms.Timer(Me.components)
        Me.LblSysCompanyName = New System.Windows.Forms.Label()
        Me.BarSysCompanyName = New DevExpress.XtraBars.BarStaticItem()
        Me.BarQaidTaswyaCard = New DevExpress.XtraBars.BarButtonItem()
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel3 = New DevExpress.XtraEditors.SidePanel()
        Me.PictureSideLogo = New DevExpress.XtraEditors.PictureEdit()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.BarBioTime = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraAndHajez = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_Hajez = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarOtherMaden = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOtherDaen = New DevExpress.XtraBars.BarButtonItem()
        Me.BarWelvezoEsalHajez = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_Welvezo = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarWelvezoNaqlList = New DevExpress.XtraBars.BarButtonItem()
        Me.BarWelvezoDriver = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageSecurity = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Security = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarCurrencySarf = New DevExpress.XtraBars.BarButtonItem()
        Me.SidePanelFill = New DevExpress.XtraEditors.SidePanel()
        Me.pnlClassicReligiousHost = New DevExpress.XtraEditors.PanelControl()
        Me.religiousPanelClassic = New UcSilaReligiousPanelHorizontal()
        Me.pnlNewShell = New DevExpress.XtraEditors.PanelControl()
        Me.workspaceHome = New UcSilaWorkspaceHome()
        Me.XtraTabbedMdiManager1 = New DevExpress.XtraTabbedMdi.XtraTabbedMdiManager(Me.components)
        Me.BarHospitalCompany = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageHospitalCard = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_HosbitalCards = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarHospitalDoctor = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalEiada = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.SidePanel4 = New DevExpress.XtraEditors.SidePanel()
        Me.BtnNotification = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWarning = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanel5 = New DevExpress.XtraEditors.SidePanel()
        Me.BarHospitalItem = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalDoctorEiada = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalRooms = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalPriceNisba = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalDoctorNisba = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalCompanyNisba = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalDoctorItemNisba = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalLabDevice = New DevExpress.XtraBars.BarButtonItem()
        Me.LogoutTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ResidentTrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ResidentTrayManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.ResidentTrayMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ResidentRestore = New DevExpress.XtraBars.BarButtonItem()
        Me.ResidentStatus = New DevExpress.XtraBars.BarButtonItem()
        Me.ResidentExit = New DevExpress.XtraBars.BarButtonItem()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.CheckUpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CheackConnectionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CheckSessionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoBackUpTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PictureEditLogo = New DevExpress.XtraEditors.PictureEdit()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.RibbonPageCards = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonStatusBar1 = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.TxtProgVersion = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem2 = New DevExpress.XtraBars.BarStaticItem()
        Me.TxtUserName = New DevExpress.XtraBars.BarStaticItem()
        Me.TxtBranchName = New DevExpress.XtraBars.BarButtonItem()
        Me.BarStaticItem4 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem5 = New DevExpress.XtraBars.BarStaticItem()
        Me.TxtServerName = New DevExpress.XtraBars.BarStaticItem()
        Me.TxtDataBaseName = New DevExpress.XtraBars.BarStaticItem()
        Me.RibbonPageGroup_TreeCards = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarEmployee = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageSetting = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Setting = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarSecurity = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSetting = New DevExpress.XtraBars.BarButtonItem()
        Me.BarCustomer = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSupplier = New DevExpress.XtraBars.BarButtonItem()
        Me.BarMasrof = New DevExpress.XtraBars.BarButtonItem()
        Me.BarItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.BarFatoraPay = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageFatora = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPage3 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.BarFatoraReturnPay = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraReturnShra = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraFirst = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraTempPay = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageAlmakhzon = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Makhzon = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_MakhzonJard = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarItemHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageArchive = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonGroupArchive = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarHospitalLabNormal = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_Haraka = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarHospitalSick = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalFileEnter = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalEsalSick = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalKhedma = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalDoctorCard = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalOperationSchedule = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalAdmissionBoard = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalNursing = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalAmalya = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalEsteqbalHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalKhedmaHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalTreeHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalEiadaHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalDoctorHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalCompanyHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalAmalyaHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalLabResult = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHospitalDoctorReport = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_HospitalReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_HospitalClinics = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_HospitalClinicsReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_HospitalInpatient = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_HospitalInpatientReport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageHospitalHaraka = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.BarShiftOpen = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShiftJoin = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShiftClose = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShiftArchive = New DevExpress.XtraBars.BarButtonItem()
        Me.BarShiftAnalysis = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup_ShiftAccounting = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPagePayroll = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_Payroll = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageFixedAssets = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup_FixedAssetCards = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_FixedAssetOperations = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_FixedAssetReports = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup_ShiftSetting = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonBsMenus = New DevExpress.XtraBars.BarSubItem()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResidentTrayManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResidentTrayMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelFill.SuspendLayout()
        Me.pnlClassicReligiousHost.SuspendLayout()
        Me.pnlNewShell.SuspendLayout()
        Me.SidePanel2.SuspendLayout()
        Me.SidePanel4.SuspendLayout()
        Me.SidePanelLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'RibbonControl1
        '
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarItemJard, Me.BarItemJardMemo, Me.BarTree, Me.BarTreeHaraka, Me.BarMojmalDakhl, Me.BarFatoraHaraka, Me.BarEsalQabd, Me.BarEsalSarf, Me.BarTreeMelsavel, Me.BarItemMelsavel, Me.BarInfo, Me.BarTreeStatic, Me.BarSubLedgerSetup, Me.BarSubLedgerParties, Me.BarParty, Me.BarSubLedger, Me.BarAccountTransactions, Me.BarFinancialTxn, Me.BarKhazena, Me.BarBackups, Me.BarArchiveCenter, Me.BarBank, Me.BarQuery, Me.BarBarcodeReader, Me.BarFatoraStore, Me.BarEsalHaraka, Me.BarUserHistory, Me.BarQaidMaly, Me.BarPayrollRun, Me.BarFixedAssetTypes, Me.BarFixedAssetCard, Me.BarFixedAssetMovement, Me.BarFixedAssetDepreciation, Me.BarFixedAssetDisposal, Me.BarFixedAssetInventoryTransfer, Me.BarFixedAssetReports, Me.BarWhatsApp, Me.BarMakhzonHaraka, Me.BarFinalReport, Me.BarFinancialStatements, Me.BarReportStudio, Me.BarQaidTaswya, Me.BarHelp, Me.BarGuide, Me.BarTreeCost, Me.BarProject, Me.BarProjectAllocation, Me.BarProjectHaraka, Me.BarProjectVariance, Me.BarOrderTrackingShra, Me.BarOrderTrackingPay, Me.BarOrderQueueFulfil, Me.BarOrderQueueProduce, Me.BarOrderProductionTracking, Me.BarOrderQueueBillShra, Me.BarOrderQueueBillPay, Me.BarPurchaseAnalysis, Me.BarSupplierPerformance, Me.BarSupplierPriceList, Me.BarWebSyncCenter, Me.BarBranch, Me.BarBranchReports, Me.BarSwitchBranch, Me.BarEsalTahweel, Me.BarSheet, Me.BarUpdate, Me.BarMezanAlmoraja, Me.BarQaidHaraka, Me.BarButtonItem1, Me.BarMandob, Me.BarClearPrinting, Me.BarGarmetraAmal, Me.BarScheduler, Me.BarFatoraTempShra, Me.BarCustomerGroup, Me.SkinPaletteRibbonGalleryBarItem1, Me.SkinRibbonGalleryBarItem1, Me.BarWorkspaceSkin, Me.BarWorkspacePalette, Me.BarWorkspaceShortcut, Me.BarTreeHarakaKhazena, Me.BarFatoraEntaj, Me.BarTreeMelsavel_Madenon, Me.BarFatoraSarf, Me.BarFatoraEstelam, Me.BarMarbleCatalog, Me.BarMarbleWorkerStatement, Me.BarMarbleSettings, Me.BarMarbleSlabs, Me.BarLogout, Me.BarTreeMelsavel_Supplier, Me.lblTrailTitle, Me.lblTrailRemain, Me.BarActiveInfo, Me.BarFatoraGarmetraPayNo, Me.BarFatoraGarmetraShraNo, Me.BarGarmetraAmalHaraka, Me.BarTarkeba, Me.BarCurrencyEsalShra, Me.BarCurrencyEsalPay, Me.BarRoom, Me.BarRoomHaraka, Me.BarFatoraHajez, Me.BarSysCompanyName, Me.BarQaidTaswyaCard, Me.BarBioTime, Me.BarFatoraAndHajez, Me.BarOtherMaden, Me.BarOtherDaen, Me.BarWelvezoEsalHajez, Me.BarWelvezoNaqlList, Me.BarWelvezoDriver, Me.BarCurrencySarf, Me.BarHospitalCompany, Me.BarHospitalDoctor, Me.BarHospitalEiada, Me.BarButtonItem2, Me.BarHospitalItem, Me.BarHospitalDoctorEiada, Me.BarHospitalRooms, Me.BarHospitalPriceNisba, Me.BarHospitalDoctorNisba, Me.BarHospitalCompanyNisba, Me.BarHospitalDoctorItemNisba, Me.BarHospitalLabDevice, Me.TxtProgVersion, Me.BarStaticItem2, Me.TxtUserName, Me.TxtBranchName, Me.BarStaticItem4, Me.BarStaticItem5, Me.TxtServerName, Me.TxtDataBaseName, Me.BarEmployee, Me.BarSecurity, Me.BarSetting, Me.BarCustomer, Me.BarSupplier, Me.BarMasrof, Me.BarItem, Me.BarFatoraPay, Me.BarFatoraReturnPay, Me.BarFatoraShra, Me.BarFatoraReturnShra, Me.BarFatoraFirst, Me.BarFatoraTempPay, Me.BarItemHaraka, Me.BarHospitalLabNormal, Me.BarHospitalSick, Me.BarHospitalFileEnter, Me.BarHospitalEsalSick, Me.BarHospitalKhedma, Me.BarHospitalDoctorCard, Me.BarHospitalOperationSchedule, Me.BarHospitalAdmissionBoard, Me.BarHospitalNursing, Me.BarHospitalAmalya, Me.BarHospitalEsteqbalHaraka, Me.BarHospitalKhedmaHaraka, Me.BarHospitalTreeHaraka, Me.BarHospitalEiadaHaraka, Me.BarHospitalDoctorHaraka, Me.BarHospitalCompanyHaraka, Me.BarHospitalAmalyaHaraka, Me.BarHospitalLabResult, Me.BarHospitalDoctorReport, Me.BarShiftOpen, Me.BarShiftJoin, Me.BarShiftClose, Me.BarShiftArchive, Me.BarShiftAnalysis, Me.RibbonBsMenus})
        Me.RibbonControl1.CaptionBarItemLinks.Add(Me.BarWorkspaceShortcut)
        Me.RibbonControl1.CaptionBarItemLinks.Add(Me.BarWorkspaceSkin)
        Me.RibbonControl1.CaptionBarItemLinks.Add(Me.BarWorkspacePalette)
        Me.RibbonControl1.CaptionBarItemLinks.Add(Me.RibbonBsMenus)
        Me.RibbonControl1.MaxItemId = 173
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPageFatora, Me.RibbonPageAlmakhzon, Me.RibbonPageAlEsalat, Me.RibbonPageCards, Me.RibbonPageHesabat, Me.RibbonPagePayroll, Me.RibbonPageFixedAssets, Me.RibbonPage_GarmetraAmal, Me.RibbonPageRoom, Me.RibbonPageHospitalCard, Me.RibbonPageHospitalHaraka, Me.ReportStudioPage, Me.RibbonPageArchive, Me.RibbonPageSecurity, Me.RibbonPageSetting})
        Me.RibbonControl1.StatusBar = Me.RibbonStatusBar1
        '
        'BarItemJard
        '
        Me.BarItemJard.Caption = "تسويات جردية"
        Me.BarItemJard.Id = 1
        Me.BarItemJard.Name = "BarItemJard"
        '
        'BarItemJardMemo
        '
        Me.BarItemJardMemo.Caption = "مذكرة الجرد"
        Me.BarItemJardMemo.Id = 2
        Me.BarItemJardMemo.Name = "BarItemJardMemo"
        '
        'BarTree
        '
        Me.BarTree.Caption = "دليل الحسابات"
        Me.BarTree.Id = 3
        Me.BarTree.Name = "BarTree"
        '
        'BarTreeHaraka
        '
        Me.BarTreeHaraka.Caption = "كشف حساب"
        Me.BarTreeHaraka.Id = 4
        Me.BarTreeHaraka.Name = "BarTreeHaraka"
        '
        'BarMojmalDakhl
        '
        Me.BarMojmalDakhl.Caption = "تقرير أرباح الفواتير"
        Me.BarMojmalDakhl.Id = 5
        Me.BarMojmalDakhl.Name = "BarMojmalDakhl"
        '
        'BarFatoraHaraka
        '
        Me.BarFatoraHaraka.Caption = "تقارير المبيعات"
        Me.BarFatoraHaraka.Id = 6
        Me.BarFatoraHaraka.Name = "BarFatoraHaraka"
        '
        'BarEsalQabd
        '
        Me.BarEsalQabd.Caption = "إيصال قبض"
        Me.BarEsalQabd.Id = 7
        Me.BarEsalQabd.Name = "BarEsalQabd"
        '
        'BarEsalSarf
        '
        Me.BarEsalSarf.Caption = "إيصال دفع"
        Me.BarEsalSarf.Id = 8
        Me.BarEsalSarf.Name = "BarEsalSarf"
        '
        'BarTreeMelsavel
        '
        Me.BarTreeMelsavel.Caption = "أرصدة الحسابات"
        Me.BarTreeMelsavel.Id = 9
        Me.BarTreeMelsavel.Name = "BarTreeMelsavel"
        '
        'BarItemMelsavel
        '
        Me.BarItemMelsavel.Caption = "أرصدة الأصناف"
        Me.BarItemMelsavel.Id = 10
        Me.BarItemMelsavel.Name = "BarItemMelsavel"
        '
        'BarInfo
        '
        Me.BarInfo.Caption = "بيانات النشاط"
        Me.BarInfo.Id = 11
        Me.BarInfo.Name = "BarInfo"
        '
        'BarTreeStatic
        '
        Me.BarTreeStatic.Caption = "إعدادات دليل الحسابات"
        Me.BarTreeStatic.Id = 12
        Me.BarTreeStatic.Name = "BarTreeStatic"
        '
        'BarSubLedgerSetup
        '
        Me.BarSubLedgerSetup.Caption = "إعداد الأستاذ المساعد"
        Me.BarSubLedgerSetup.Id = 13
        Me.BarSubLedgerSetup.Name = "BarSubLedgerSetup"
        '
        'BarSubLedgerParties
        '
        Me.BarSubLedgerParties.Caption = "الحسابات التحليلية"
        Me.BarSubLedgerParties.Id = 14
        Me.BarSubLedgerParties.Name = "BarSubLedgerParties"
        '
        'BarParty
        '
        Me.BarParty.Caption = "بطاقة الأستاذ المساعد"
        Me.BarParty.Id = 15
        Me.BarParty.Name = "BarParty"
        '
        'BarSubLedger
        '
        Me.BarSubLedger.Caption = "دفتر الأستاذ المساعد"
        Me.BarSubLedger.Id = 16
        Me.BarSubLedger.Name = "BarSubLedger"
        '
        'BarAccountTransactions
        '
        Me.BarAccountTransactions.Caption = "معاملات الحساب"
        Me.BarAccountTransactions.Id = 17
        Me.BarAccountTransactions.Name = "BarAccountTransactions"
        '
        'BarFinancialTxn
        '
        Me.BarFinancialTxn.Caption = "سند مالي"
        Me.BarFinancialTxn.Id = 18
        Me.BarFinancialTxn.Name = "BarFinancialTxn"
        '
        'BarKhazena
        '
        Me.BarKhazena.Caption = "بطاقة خزينة"
        Me.BarKhazena.Id = 19
        Me.BarKhazena.Name = "BarKhazena"
        '
        'BarBackups
        '
        Me.BarBackups.Caption = "النسخ الاحتياطي"
        Me.BarBackups.Id = 20
        Me.BarBackups.Name = "BarBackups"
        '
        'BarArchiveCenter
        '
        Me.BarArchiveCenter.Caption = "الأرشيف"
        Me.BarArchiveCenter.Id = 21
        Me.BarArchiveCenter.Name = "BarArchiveCenter"
        '
        'BarBank
        '
        Me.BarBank.Caption = "بطاقة مصرف"
        Me.BarBank.Id = 22
        Me.BarBank.Name = "BarBank"
        '
        'BarQuery
        '
        Me.BarQuery.Id = 23
        Me.BarQuery.Name = "BarQuery"
        '
        'BarBarcodeReader
        '
        Me.BarBarcodeReader.Id = 24
        Me.BarBarcodeReader.Name = "BarBarcodeReader"
        '
        'BarFatoraStore
        '
        Me.BarFatoraStore.Caption = "مذكرة مخزون"
        Me.BarFatoraStore.Id = 25
        Me.BarFatoraStore.Name = "BarFatoraStore"
        '
        'BarEsalHaraka
        '
        Me.BarEsalHaraka.Caption = "تقرير حركة الإيصالات"
        Me.BarEsalHaraka.Id = 26
        Me.BarEsalHaraka.Name = "BarEsalHaraka"
        '
        'BarUserHistory
        '
        Me.BarUserHistory.Caption = "حركة المستخدمين"
        Me.BarUserHistory.Id = 27
        Me.BarUserHistory.Name = "BarUserHistory"
        '
        'BarQaidMaly
        '
        Me.BarQaidMaly.Caption = "القيد المالي"
        Me.BarQaidMaly.Id = 28
        Me.BarQaidMaly.Name = "BarQaidMaly"
        '
        'BarPayrollRun
        '
        Me.BarPayrollRun.Caption = "تشغيل المرتبات"
        Me.BarPayrollRun.Id = 29
        Me.BarPayrollRun.Name = "BarPayrollRun"
        '
        'BarFixedAssetTypes
        '
        Me.BarFixedAssetTypes.Caption = "أنواع الأصول"
        Me.BarFixedAssetTypes.Id = 30
        Me.BarFixedAssetTypes.Name = "BarFixedAssetTypes"
        '
        'BarFixedAssetCard
        '
        Me.BarFixedAssetCard.Caption = "بطاقة أصل"
        Me.BarFixedAssetCard.Id = 31
        Me.BarFixedAssetCard.Name = "BarFixedAssetCard"
        '
        'BarFixedAssetMovement
        '
        Me.BarFixedAssetMovement.Caption = "حركات الأصول"
        Me.BarFixedAssetMovement.Id = 32
        Me.BarFixedAssetMovement.Name = "BarFixedAssetMovement"
        '
        'BarFixedAssetDepreciation
        '
        Me.BarFixedAssetDepreciation.Caption = "إهلاك شهري"
        Me.BarFixedAssetDepreciation.Id = 33
        Me.BarFixedAssetDepreciation.Name = "BarFixedAssetDepreciation"
        '
        'BarFixedAssetDisposal
        '
        Me.BarFixedAssetDisposal.Caption = "بيع واستبعاد أصل"
        Me.BarFixedAssetDisposal.Id = 34
        Me.BarFixedAssetDisposal.Name = "BarFixedAssetDisposal"
        '
        'BarFixedAssetInventoryTransfer
        '
        Me.BarFixedAssetInventoryTransfer.Caption = "تحويل مخزون إلى أصل"
        Me.BarFixedAssetInventoryTransfer.Id = 35
        Me.BarFixedAssetInventoryTransfer.Name = "BarFixedAssetInventoryTransfer"
        '
        'BarFixedAssetReports
        '
        Me.BarFixedAssetReports.Caption = "تقارير الأصول"
        Me.BarFixedAssetReports.Id = 36
        Me.BarFixedAssetReports.Name = "BarFixedAssetReports"
        '
        'BarWhatsApp
        '
        Me.BarWhatsApp.Caption = "الواتساب"
        Me.BarWhatsApp.Id = 37
        Me.BarWhatsApp.Name = "BarWhatsApp"
        '
        'BarMakhzonHaraka
        '
        Me.BarMakhzonHaraka.Caption = "حركة المخزون"
        Me.BarMakhzonHaraka.Id = 38
        Me.BarMakhzonHaraka.Name = "BarMakhzonHaraka"
        '
        'BarFinalReport
        '
        Me.BarFinalReport.Caption = "التقارير الختامية"
        Me.BarFinalReport.Id = 39
        Me.BarFinalReport.Name = "BarFinalReport"
        '
        'BarFinancialStatements
        '
        Me.BarFinancialStatements.Caption = "القوائم المالية"
        Me.BarFinancialStatements.Id = 40
        Me.BarFinancialStatements.Name = "BarFinancialStatements"
        '
        'BarReportStudio
        '
        Me.BarReportStudio.Id = 41
        Me.BarReportStudio.Name = "BarReportStudio"
        Me.BarReportStudio.Caption = "استوديو سيلا"
        '
        'BarQaidTaswya
        '
        Me.BarQaidTaswya.Caption = "تسوية خزينة"
        Me.BarQaidTaswya.Id = 42
        Me.BarQaidTaswya.Name = "BarQaidTaswya"
        '
        'BarHelp
        '
        Me.BarHelp.Caption = "المساعدة"
        Me.BarHelp.Id = 43
        Me.BarHelp.Name = "BarHelp"
        '
        'BarGuide
        '
        Me.BarGuide.Caption = "دليل المستخدم"
        Me.BarGuide.Id = 44
        Me.BarGuide.Name = "BarGuide"
        '
        'BarTreeCost
        '
        Me.BarTreeCost.Caption = "مراكز التكلفة"
        Me.BarTreeCost.Id = 45
        Me.BarTreeCost.Name = "BarTreeCost"
        '
        'BarProject
        '
        Me.BarProject.Caption = "بطاقة المشاريع"
        Me.BarProject.Id = 46
        Me.BarProject.Name = "BarProject"
        '
        'BarProjectAllocation
        '
        Me.BarProjectAllocation.Caption = "تخصيص المشاريع"
        Me.BarProjectAllocation.Id = 47
        Me.BarProjectAllocation.Name = "BarProjectAllocation"
        '
        'BarProjectHaraka
        '
        Me.BarProjectHaraka.Caption = "حركة المشاريع وكشف المشروع"
        Me.BarProjectHaraka.Id = 48
        Me.BarProjectHaraka.Name = "BarProjectHaraka"
        '
        'BarProjectVariance
        '
        Me.BarProjectVariance.Caption = "انحرافات المشاريع"
        Me.BarProjectVariance.Id = 49
        Me.BarProjectVariance.Name = "BarProjectVariance"
        '
        'BarOrderTrackingShra
        '
        Me.BarOrderTrackingShra.Id = 50
        Me.BarOrderTrackingShra.Name = "BarOrderTrackingShra"
        Me.BarOrderTrackingShra.Caption = "متابعة الأوامر"
        '
        'BarOrderTrackingPay
        '
        Me.BarOrderTrackingPay.Id = 51
        Me.BarOrderTrackingPay.Name = "BarOrderTrackingPay"
        Me.BarOrderTrackingPay.Caption = "متابعة الأوامر"
        '
        'BarOrderQueueFulfil
        '
        Me.BarOrderQueueFulfil.Id = 52
        Me.BarOrderQueueFulfil.Name = "BarOrderQueueFulfil"
        Me.BarOrderQueueFulfil.Caption = "بانتظار التسليم والاستلام"
        '
        'BarOrderQueueProduce
        '
        Me.BarOrderQueueProduce.Id = 53
        Me.BarOrderQueueProduce.Name = "BarOrderQueueProduce"
        Me.BarOrderQueueProduce.Caption = "بانتظار التصنيع"
        '
        'BarOrderProductionTracking
        '
        Me.BarOrderProductionTracking.Id = 54
        Me.BarOrderProductionTracking.Name = "BarOrderProductionTracking"
        Me.BarOrderProductionTracking.Caption = "متابعة أوامر البيع والتشغيل"
        '
        'BarOrderQueueBillShra
        '
        Me.BarOrderQueueBillShra.Id = 55
        Me.BarOrderQueueBillShra.Name = "BarOrderQueueBillShra"
        Me.BarOrderQueueBillShra.Caption = "بانتظار الفاتورة"
        '
        'BarOrderQueueBillPay
        '
        Me.BarOrderQueueBillPay.Id = 56
        Me.BarOrderQueueBillPay.Name = "BarOrderQueueBillPay"
        Me.BarOrderQueueBillPay.Caption = "بانتظار الفاتورة"
        '
        'BarPurchaseAnalysis
        '
        Me.BarPurchaseAnalysis.Caption = "تحليل المشتريات"
        Me.BarPurchaseAnalysis.Id = 57
        Me.BarPurchaseAnalysis.Name = "BarPurchaseAnalysis"
        '
        'BarSupplierPerformance
        '
        Me.BarSupplierPerformance.Caption = "أداء الموردين"
        Me.BarSupplierPerformance.Id = 58
        Me.BarSupplierPerformance.Name = "BarSupplierPerformance"
        '
        'BarSupplierPriceList
        '
        Me.BarSupplierPriceList.Caption = "اتفاقيات أسعار الموردين"
        Me.BarSupplierPriceList.Id = 59
        Me.BarSupplierPriceList.Name = "BarSupplierPriceList"
        '
        'BarWebSyncCenter
        '
        Me.BarWebSyncCenter.Caption = "مركز المزامنة"
        Me.BarWebSyncCenter.Id = 60
        Me.BarWebSyncCenter.Name = "BarWebSyncCenter"
        '
        'BarBranch
        '
        Me.BarBranch.Caption = "بطاقة الفروع"
        Me.BarBranch.Id = 61
        Me.BarBranch.Name = "BarBranch"
        '
        'BarBranchReports
        '
        Me.BarBranchReports.Caption = "تقارير الفروع"
        Me.BarBranchReports.Id = 62
        Me.BarBranchReports.Name = "BarBranchReports"
        '
        'BarSwitchBranch
        '
        Me.BarSwitchBranch.Id = 63
        Me.BarSwitchBranch.Name = "BarSwitchBranch"
        Me.BarSwitchBranch.Caption = "تبديل الفرع"
        '
        'BarEsalTahweel
        '
        Me.BarEsalTahweel.Caption = "تحويل خزينة"
        Me.BarEsalTahweel.Id = 64
        Me.BarEsalTahweel.Name = "BarEsalTahweel"
        '
        'BarSheet
        '
        Me.BarSheet.Caption = "الدفاتر المالية"
        Me.BarSheet.Id = 65
        Me.BarSheet.Name = "BarSheet"
        '
        'BarUpdate
        '
        Me.BarUpdate.Caption = "التحديثات"
        Me.BarUpdate.Id = 66
        Me.BarUpdate.Name = "BarUpdate"
        '
        'BarMezanAlmoraja
        '
        Me.BarMezanAlmoraja.Caption = "ميزان المراجعة"
        Me.BarMezanAlmoraja.Id = 67
        Me.BarMezanAlmoraja.Name = "BarMezanAlmoraja"
        '
        'BarQaidHaraka
        '
        Me.BarQaidHaraka.Caption = "الحركة اليومية"
        Me.BarQaidHaraka.Id = 68
        Me.BarQaidHaraka.Name = "BarQaidHaraka"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Id = 69
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'BarMandob
        '
        Me.BarMandob.Caption = "مندوب المبيعات"
        Me.BarMandob.Id = 70
        Me.BarMandob.Name = "BarMandob"
        '
        'BarClearPrinting
        '
        Me.BarClearPrinting.Id = 71
        Me.BarClearPrinting.Name = "BarClearPrinting"
        '
        'BarGarmetraAmal
        '
        Me.BarGarmetraAmal.Caption = "أمر عمل"
        Me.BarGarmetraAmal.Id = 72
        Me.BarGarmetraAmal.Name = "BarGarmetraAmal"
        '
        'BarScheduler
        '
        Me.BarScheduler.Id = 73
        Me.BarScheduler.Name = "BarScheduler"
        '
        'BarFatoraTempShra
        '
        Me.BarFatoraTempShra.Caption = "طلب شراء"
        Me.BarFatoraTempShra.Id = 74
        Me.BarFatoraTempShra.Name = "BarFatoraTempShra"
        '
        'BarCustomerGroup
        '
        Me.BarCustomerGroup.Caption = "مجموعات العملاء"
        Me.BarCustomerGroup.Id = 75
        Me.BarCustomerGroup.Name = "BarCustomerGroup"
        '
        'SkinPaletteRibbonGalleryBarItem1
        '
        Me.SkinPaletteRibbonGalleryBarItem1.Id = 76
        Me.SkinPaletteRibbonGalleryBarItem1.Name = "SkinPaletteRibbonGalleryBarItem1"
        '
        'SkinRibbonGalleryBarItem1
        '
        Me.SkinRibbonGalleryBarItem1.Id = 77
        Me.SkinRibbonGalleryBarItem1.Name = "SkinRibbonGalleryBarItem1"
        '
        'BarWorkspaceSkin
        '
        Me.BarWorkspaceSkin.Id = 78
        Me.BarWorkspaceSkin.Name = "BarWorkspaceSkin"
        '
        'BarWorkspacePalette
        '
        Me.BarWorkspacePalette.Id = 79
        Me.BarWorkspacePalette.Name = "BarWorkspacePalette"
        '
        'BarWorkspaceShortcut
        '
        Me.BarWorkspaceShortcut.Caption = "إضافة إلى اختصاراتي"
        Me.BarWorkspaceShortcut.Id = 80
        Me.BarWorkspaceShortcut.Name = "BarWorkspaceShortcut"
        '
        'BarTreeHarakaKhazena
        '
        Me.BarTreeHarakaKhazena.Caption = "كشف خزينة"
        Me.BarTreeHarakaKhazena.Id = 81
        Me.BarTreeHarakaKhazena.Name = "BarTreeHarakaKhazena"
        '
        'BarFatoraEntaj
        '
        Me.BarFatoraEntaj.Caption = "فاتورة إنتاج"
        Me.BarFatoraEntaj.Id = 82
        Me.BarFatoraEntaj.Name = "BarFatoraEntaj"
        '
        'BarTreeMelsavel_Madenon
        '
        Me.BarTreeMelsavel_Madenon.Caption = "ديون العملاء"
        Me.BarTreeMelsavel_Madenon.Id = 83
        Me.BarTreeMelsavel_Madenon.Name = "BarTreeMelsavel_Madenon"
        '
        'BarFatoraSarf
        '
        Me.BarFatoraSarf.Caption = "إذن صرف"
        Me.BarFatoraSarf.Id = 84
        Me.BarFatoraSarf.Name = "BarFatoraSarf"
        '
        'BarFatoraEstelam
        '
        Me.BarFatoraEstelam.Caption = "إذن استلام"
        Me.BarFatoraEstelam.Id = 85
        Me.BarFatoraEstelam.Name = "BarFatoraEstelam"
        '
        'BarMarbleCatalog
        '
        Me.BarMarbleCatalog.Id = 86
        Me.BarMarbleCatalog.Name = "BarMarbleCatalog"
        Me.BarMarbleCatalog.Caption = "تعريف المصنعيات"
        '
        'BarMarbleWorkerStatement
        '
        Me.BarMarbleWorkerStatement.Caption = "كشوف الرخام"
        Me.BarMarbleWorkerStatement.Id = 87
        Me.BarMarbleWorkerStatement.Name = "BarMarbleWorkerStatement"
        '
        'BarMarbleSettings
        '
        Me.BarMarbleSettings.Id = 88
        Me.BarMarbleSettings.Name = "BarMarbleSettings"
        Me.BarMarbleSettings.Caption = "إعدادات الرخام"
        '
        'BarMarbleSlabs
        '
        Me.BarMarbleSlabs.Id = 89
        Me.BarMarbleSlabs.Name = "BarMarbleSlabs"
        Me.BarMarbleSlabs.Caption = "ألواح الصنف"
        '
        'BarLogout
        '
        Me.BarLogout.Caption = "تسجيل الخروج"
        Me.BarLogout.Id = 90
        Me.BarLogout.Name = "BarLogout"
        '
        'BarTreeMelsavel_Supplier
        '
        Me.BarTreeMelsavel_Supplier.Caption = "ديون الموردين"
        Me.BarTreeMelsavel_Supplier.Id = 91
        Me.BarTreeMelsavel_Supplier.Name = "BarTreeMelsavel_Supplier"
        '
        'lblTrailTitle
        '
        Me.lblTrailTitle.Id = 92
        Me.lblTrailTitle.Name = "lblTrailTitle"
        '
        'lblTrailRemain
        '
        Me.lblTrailRemain.Id = 93
        Me.lblTrailRemain.Name = "lblTrailRemain"
        '
        'BarActiveInfo
        '
        Me.BarActiveInfo.Caption = "الترخيص"
        Me.BarActiveInfo.Id = 94
        Me.BarActiveInfo.Name = "BarActiveInfo"
        '
        'BarFatoraGarmetraPayNo
        '
        Me.BarFatoraGarmetraPayNo.Caption = "أمر بيع"
        Me.BarFatoraGarmetraPayNo.Id = 95
        Me.BarFatoraGarmetraPayNo.Name = "BarFatoraGarmetraPayNo"
        '
        'BarFatoraGarmetraShraNo
        '
        Me.BarFatoraGarmetraShraNo.Caption = "أمر شراء"
        Me.BarFatoraGarmetraShraNo.Id = 96
        Me.BarFatoraGarmetraShraNo.Name = "BarFatoraGarmetraShraNo"
        '
        'BarGarmetraAmalHaraka
        '
        Me.BarGarmetraAmalHaraka.Caption = "تقارير أوامر العمل"
        Me.BarGarmetraAmalHaraka.Id = 97
        Me.BarGarmetraAmalHaraka.Name = "BarGarmetraAmalHaraka"
        '
        'BarTarkeba
        '
        Me.BarTarkeba.Caption = "قوالب التصنيع"
        Me.BarTarkeba.Id = 98
        Me.BarTarkeba.Name = "BarTarkeba"
        '
        'BarCurrencyEsalShra
        '
        Me.BarCurrencyEsalShra.Caption = "شراء عملة"
        Me.BarCurrencyEsalShra.Id = 99
        Me.BarCurrencyEsalShra.Name = "BarCurrencyEsalShra"
        '
        'BarCurrencyEsalPay
        '
        Me.BarCurrencyEsalPay.Caption = "بيع عملة"
        Me.BarCurrencyEsalPay.Id = 100
        Me.BarCurrencyEsalPay.Name = "BarCurrencyEsalPay"
        '
        'BarRoom
        '
        Me.BarRoom.Caption = "إدارة الغرف"
        Me.BarRoom.Id = 101
        Me.BarRoom.Name = "BarRoom"
        '
        'BarRoomHaraka
        '
        Me.BarRoomHaraka.Caption = "حركة الغرف"
        Me.BarRoomHaraka.Id = 102
        Me.BarRoomHaraka.Name = "BarRoomHaraka"
        '
        'BarFatoraHajez
        '
        Me.BarFatoraHajez.Caption = "الحجز"
        Me.BarFatoraHajez.Id = 103
        Me.BarFatoraHajez.Name = "BarFatoraHajez"
        '
        'BarSysCompanyName
        '
        Me.BarSysCompanyName.Id = 104
        Me.BarSysCompanyName.Name = "BarSysCompanyName"
        '
        'BarQaidTaswyaCard
        '
        Me.BarQaidTaswyaCard.Caption = "تسوية بطاقة / مصرف"
        Me.BarQaidTaswyaCard.Id = 105
        Me.BarQaidTaswyaCard.Name = "BarQaidTaswyaCard"
        '
        'BarBioTime
        '
        Me.BarBioTime.Caption = "الحضور والانصراف"
        Me.BarBioTime.Id = 106
        Me.BarBioTime.Name = "BarBioTime"
        '
        'BarFatoraAndHajez
        '
        Me.BarFatoraAndHajez.Caption = "فاتورة حجز"
        Me.BarFatoraAndHajez.Id = 107
        Me.BarFatoraAndHajez.Name = "BarFatoraAndHajez"
        '
        'BarOtherMaden
        '
        Me.BarOtherMaden.Caption = "مدينون آخرون"
        Me.BarOtherMaden.Id = 108
        Me.BarOtherMaden.Name = "BarOtherMaden"
        '
        'BarOtherDaen
        '
        Me.BarOtherDaen.Caption = "دائنون مختلفون"
        Me.BarOtherDaen.Id = 109
        Me.BarOtherDaen.Name = "BarOtherDaen"
        '
        'BarWelvezoEsalHajez
        '
        Me.BarWelvezoEsalHajez.Caption = "إيصال حجز إسمنت"
        Me.BarWelvezoEsalHajez.Id = 110
        Me.BarWelvezoEsalHajez.Name = "BarWelvezoEsalHajez"
        '
        'BarWelvezoNaqlList
        '
        Me.BarWelvezoNaqlList.Caption = "قوائم أسعار النقل"
        Me.BarWelvezoNaqlList.Id = 111
        Me.BarWelvezoNaqlList.Name = "BarWelvezoNaqlList"
        '
        'BarWelvezoDriver
        '
        Me.BarWelvezoDriver.Caption = "السائقون"
        Me.BarWelvezoDriver.Id = 112
        Me.BarWelvezoDriver.Name = "BarWelvezoDriver"
        '
        'BarCurrencySarf
        '
        Me.BarCurrencySarf.Caption = "العملات وأسعار الصرف"
        Me.BarCurrencySarf.Id = 113
        Me.BarCurrencySarf.Name = "BarCurrencySarf"
        '
        'BarHospitalCompany
        '
        Me.BarHospitalCompany.Caption = "شركات التأمين"
        Me.BarHospitalCompany.Id = 114
        Me.BarHospitalCompany.Name = "BarHospitalCompany"
        '
        'BarHospitalDoctor
        '
        Me.BarHospitalDoctor.Caption = "الأطباء والفنيون"
        Me.BarHospitalDoctor.Id = 115
        Me.BarHospitalDoctor.Name = "BarHospitalDoctor"
        '
        'BarHospitalEiada
        '
        Me.BarHospitalEiada.Caption = "الأقسام والعيادات"
        Me.BarHospitalEiada.Id = 116
        Me.BarHospitalEiada.Name = "BarHospitalEiada"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Id = 117
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'BarHospitalItem
        '
        Me.BarHospitalItem.Caption = "الخدمات والتشخيصات"
        Me.BarHospitalItem.Id = 118
        Me.BarHospitalItem.Name = "BarHospitalItem"
        '
        'BarHospitalDoctorEiada
        '
        Me.BarHospitalDoctorEiada.Caption = "الأطباء والأقسام"
        Me.BarHospitalDoctorEiada.Id = 119
        Me.BarHospitalDoctorEiada.Name = "BarHospitalDoctorEiada"
        '
        'BarHospitalRooms
        '
        Me.BarHospitalRooms.Caption = "الحجرات والإيواء"
        Me.BarHospitalRooms.Id = 120
        Me.BarHospitalRooms.Name = "BarHospitalRooms"
        '
        'BarHospitalPriceNisba
        '
        Me.BarHospitalPriceNisba.Caption = "الفئات السعرية"
        Me.BarHospitalPriceNisba.Id = 121
        Me.BarHospitalPriceNisba.Name = "BarHospitalPriceNisba"
        '
        'BarHospitalDoctorNisba
        '
        Me.BarHospitalDoctorNisba.Caption = "قوائم أسعار الأطباء"
        Me.BarHospitalDoctorNisba.Id = 122
        Me.BarHospitalDoctorNisba.Name = "BarHospitalDoctorNisba"
        '
        'BarHospitalCompanyNisba
        '
        Me.BarHospitalCompanyNisba.Caption = "قوائم أسعار الشركات"
        Me.BarHospitalCompanyNisba.Id = 123
        Me.BarHospitalCompanyNisba.Name = "BarHospitalCompanyNisba"
        '
        'BarHospitalDoctorItemNisba
        '
        Me.BarHospitalDoctorItemNisba.Caption = "نسبة الطبيب حسب الخدمة"
        Me.BarHospitalDoctorItemNisba.Id = 124
        Me.BarHospitalDoctorItemNisba.Name = "BarHospitalDoctorItemNisba"
        '
        'BarHospitalLabDevice
        '
        Me.BarHospitalLabDevice.Caption = "إعداد المختبر"
        Me.BarHospitalLabDevice.Id = 125
        Me.BarHospitalLabDevice.Name = "BarHospitalLabDevice"
        '
        'TxtProgVersion
        '
        Me.TxtProgVersion.Id = 126
        Me.TxtProgVersion.Name = "TxtProgVersion"
        '
        'BarStaticItem2
        '
        Me.BarStaticItem2.Id = 127
        Me.BarStaticItem2.Name = "BarStaticItem2"
        '
        'TxtUserName
        '
        Me.TxtUserName.Id = 128
        Me.TxtUserName.Name = "TxtUserName"
        '
        'TxtBranchName
        '
        Me.TxtBranchName.Id = 129
        Me.TxtBranchName.Name = "TxtBranchName"
        '
        'BarStaticItem4
        '
        Me.BarStaticItem4.Id = 130
        Me.BarStaticItem4.Name = "BarStaticItem4"
        '
        'BarStaticItem5
        '
        Me.BarStaticItem5.Id = 131
        Me.BarStaticItem5.Name = "BarStaticItem5"
        '
        'TxtServerName
        '
        Me.TxtServerName.Id = 132
        Me.TxtServerName.Name = "TxtServerName"
        '
        'TxtDataBaseName
        '
        Me.TxtDataBaseName.Id = 133
        Me.TxtDataBaseName.Name = "TxtDataBaseName"
        '
        'BarEmployee
        '
        Me.BarEmployee.Caption = "بطاقة موظف"
        Me.BarEmployee.Id = 134
        Me.BarEmployee.Name = "BarEmployee"
        '
        'BarSecurity
        '
        Me.BarSecurity.Caption = "صلاحيات المستخدمين"
        Me.BarSecurity.Id = 135
        Me.BarSecurity.Name = "BarSecurity"
        '
        'BarSetting
        '
        Me.BarSetting.Caption = "إعدادات النظام"
        Me.BarSetting.Id = 136
        Me.BarSetting.Name = "BarSetting"
        '
        'BarCustomer
        '
        Me.BarCustomer.Caption = "بطاقة عميل"
        Me.BarCustomer.Id = 137
        Me.BarCustomer.Name = "BarCustomer"
        '
        'BarSupplier
        '
        Me.BarSupplier.Caption = "بطاقة مورد"
        Me.BarSupplier.Id = 138
        Me.BarSupplier.Name = "BarSupplier"
        '
        'BarMasrof
        '
        Me.BarMasrof.Caption = "بطاقة مصروف"
        Me.BarMasrof.Id = 139
        Me.BarMasrof.Name = "BarMasrof"
        '
        'BarItem
        '
        Me.BarItem.Caption = "بطاقة الصنف"
        Me.BarItem.Id = 140
        Me.BarItem.Name = "BarItem"
        '
        'BarFatoraPay
        '
        Me.BarFatoraPay.Caption = "فاتورة مبيعات"
        Me.BarFatoraPay.Id = 141
        Me.BarFatoraPay.Name = "BarFatoraPay"
        '
        'BarFatoraReturnPay
        '
        Me.BarFatoraReturnPay.Caption = "مردود مبيعات"
        Me.BarFatoraReturnPay.Id = 142
        Me.BarFatoraReturnPay.Name = "BarFatoraReturnPay"
        '
        'BarFatoraShra
        '
        Me.BarFatoraShra.Caption = "فاتورة مشتريات"
        Me.BarFatoraShra.Id = 143
        Me.BarFatoraShra.Name = "BarFatoraShra"
        '
        'BarFatoraReturnShra
        '
        Me.BarFatoraReturnShra.Caption = "مردود مشتريات"
        Me.BarFatoraReturnShra.Id = 144
        Me.BarFatoraReturnShra.Name = "BarFatoraReturnShra"
        '
        'BarFatoraFirst
        '
        Me.BarFatoraFirst.Caption = "رصيد افتتاحي"
        Me.BarFatoraFirst.Id = 145
        Me.BarFatoraFirst.Name = "BarFatoraFirst"
        '
        'BarFatoraTempPay
        '
        Me.BarFatoraTempPay.Caption = "عرض سعر"
        Me.BarFatoraTempPay.Id = 146
        Me.BarFatoraTempPay.Name = "BarFatoraTempPay"
        '
        'BarItemHaraka
        '
        Me.BarItemHaraka.Caption = "حركة صنف"
        Me.BarItemHaraka.Id = 147
        Me.BarItemHaraka.Name = "BarItemHaraka"
        '
        'BarHospitalLabNormal
        '
        Me.BarHospitalLabNormal.Caption = "القيم الطبيعية للمختبر"
        Me.BarHospitalLabNormal.Id = 148
        Me.BarHospitalLabNormal.Name = "BarHospitalLabNormal"
        '
        'BarHospitalSick
        '
        Me.BarHospitalSick.Caption = "ملف المريض"
        Me.BarHospitalSick.Id = 149
        Me.BarHospitalSick.Name = "BarHospitalSick"
        '
        'BarHospitalFileEnter
        '
        Me.BarHospitalFileEnter.Caption = "ملف الدخول"
        Me.BarHospitalFileEnter.Id = 150
        Me.BarHospitalFileEnter.Name = "BarHospitalFileEnter"
        '
        'BarHospitalEsalSick
        '
        Me.BarHospitalEsalSick.Caption = "إيصال زيارة"
        Me.BarHospitalEsalSick.Id = 151
        Me.BarHospitalEsalSick.Name = "BarHospitalEsalSick"
        '
        'BarHospitalKhedma
        '
        Me.BarHospitalKhedma.Caption = "الخدمات الطبية"
        Me.BarHospitalKhedma.Id = 152
        Me.BarHospitalKhedma.Name = "BarHospitalKhedma"
        '
        'BarHospitalDoctorCard
        '
        Me.BarHospitalDoctorCard.Caption = "عيادتي"
        Me.BarHospitalDoctorCard.Id = 153
        Me.BarHospitalDoctorCard.Name = "BarHospitalDoctorCard"
        '
        'BarHospitalOperationSchedule
        '
        Me.BarHospitalOperationSchedule.Caption = "جدول العمليات"
        Me.BarHospitalOperationSchedule.Id = 154
        Me.BarHospitalOperationSchedule.Name = "BarHospitalOperationSchedule"
        '
        'BarHospitalAdmissionBoard
        '
        Me.BarHospitalAdmissionBoard.Caption = "لوحة الإيواء"
        Me.BarHospitalAdmissionBoard.Id = 155
        Me.BarHospitalAdmissionBoard.Name = "BarHospitalAdmissionBoard"
        '
        'BarHospitalNursing
        '
        Me.BarHospitalNursing.Caption = "محطة التمريض"
        Me.BarHospitalNursing.Id = 156
        Me.BarHospitalNursing.Name = "BarHospitalNursing"
        '
        'BarHospitalAmalya
        '
        Me.BarHospitalAmalya.Caption = "العمليات الجراحية"
        Me.BarHospitalAmalya.Id = 157
        Me.BarHospitalAmalya.Name = "BarHospitalAmalya"
        '
        'BarHospitalEsteqbalHaraka
        '
        Me.BarHospitalEsteqbalHaraka.Caption = "تقرير حركة الاستقبال"
        Me.BarHospitalEsteqbalHaraka.Id = 158
        Me.BarHospitalEsteqbalHaraka.Name = "BarHospitalEsteqbalHaraka"
        '
        'BarHospitalKhedmaHaraka
        '
        Me.BarHospitalKhedmaHaraka.Caption = "تقرير حركة الخدمات"
        Me.BarHospitalKhedmaHaraka.Id = 159
        Me.BarHospitalKhedmaHaraka.Name = "BarHospitalKhedmaHaraka"
        '
        'BarHospitalTreeHaraka
        '
        Me.BarHospitalTreeHaraka.Caption = "تقرير حركة حساب"
        Me.BarHospitalTreeHaraka.Id = 160
        Me.BarHospitalTreeHaraka.Name = "BarHospitalTreeHaraka"
        '
        'BarHospitalEiadaHaraka
        '
        Me.BarHospitalEiadaHaraka.Caption = "تقرير حركة العيادات"
        Me.BarHospitalEiadaHaraka.Id = 161
        Me.BarHospitalEiadaHaraka.Name = "BarHospitalEiadaHaraka"
        '
        'BarHospitalDoctorHaraka
        '
        Me.BarHospitalDoctorHaraka.Caption = "تقرير حركة الأطباء"
        Me.BarHospitalDoctorHaraka.Id = 162
        Me.BarHospitalDoctorHaraka.Name = "BarHospitalDoctorHaraka"
        '
        'BarHospitalCompanyHaraka
        '
        Me.BarHospitalCompanyHaraka.Caption = "تقرير حركة شركات التأمين"
        Me.BarHospitalCompanyHaraka.Id = 163
        Me.BarHospitalCompanyHaraka.Name = "BarHospitalCompanyHaraka"
        '
        'BarHospitalAmalyaHaraka
        '
        Me.BarHospitalAmalyaHaraka.Caption = "تقرير حركة العمليات"
        Me.BarHospitalAmalyaHaraka.Id = 164
        Me.BarHospitalAmalyaHaraka.Name = "BarHospitalAmalyaHaraka"
        '
        'BarHospitalLabResult
        '
        Me.BarHospitalLabResult.Caption = "نتائج المختبر"
        Me.BarHospitalLabResult.Id = 165
        Me.BarHospitalLabResult.Name = "BarHospitalLabResult"
        '
        'BarHospitalDoctorReport
        '
        Me.BarHospitalDoctorReport.Caption = "تقرير يومية الأطباء"
        Me.BarHospitalDoctorReport.Id = 166
        Me.BarHospitalDoctorReport.Name = "BarHospitalDoctorReport"
        '
        'BarShiftOpen
        '
        Me.BarShiftOpen.Caption = "فتح وردية"
        Me.BarShiftOpen.Id = 167
        Me.BarShiftOpen.Name = "BarShiftOpen"
        '
        'BarShiftJoin
        '
        Me.BarShiftJoin.Caption = "الدخول في وردية"
        Me.BarShiftJoin.Id = 168
        Me.BarShiftJoin.Name = "BarShiftJoin"
        '
        'BarShiftClose
        '
        Me.BarShiftClose.Caption = "إقفال وردية"
        Me.BarShiftClose.Id = 169
        Me.BarShiftClose.Name = "BarShiftClose"
        '
        'BarShiftArchive
        '
        Me.BarShiftArchive.Caption = "أرشيف الورديات"
        Me.BarShiftArchive.Id = 170
        Me.BarShiftArchive.Name = "BarShiftArchive"
        '
        'BarShiftAnalysis
        '
        Me.BarShiftAnalysis.Caption = "تحليل الورديات"
        Me.BarShiftAnalysis.Id = 171
        Me.BarShiftAnalysis.Name = "BarShiftAnalysis"
        '
        'RibbonBsMenus
        '
        Me.RibbonBsMenus.Id = 172
        Me.RibbonBsMenus.Name = "RibbonBsMenus"
        '
        'RibbonPageFatora
        '
        Me.RibbonPageFatora.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Pay, Me.RibbonPageGroup_Shra, Me.RibbonPageGroup_ٍStore, Me.RibbonPageGroup_Marble})
        Me.RibbonPageFatora.Name = "RibbonPageFatora"
        Me.RibbonPageFatora.Text = "الفواتير"
        '
        'RibbonPageGroup_Pay
        '
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarFatoraPay)
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarFatoraReturnPay)
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarFatoraTempPay)
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarFatoraGarmetraPayNo)
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarOrderTrackingPay)
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarOrderQueueBillPay)
        Me.RibbonPageGroup_Pay.ItemLinks.Add(Me.BarFatoraHaraka)
        Me.RibbonPageGroup_Pay.Name = "RibbonPageGroup_Pay"
        Me.RibbonPageGroup_Pay.Text = "المبيعات"
        '
        'RibbonPageGroup_Shra
        '
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarFatoraShra)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarFatoraReturnShra)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarFatoraTempShra)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarFatoraGarmetraShraNo)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarOrderTrackingShra)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarOrderQueueBillShra)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarPurchaseAnalysis)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarSupplierPerformance)
        Me.RibbonPageGroup_Shra.ItemLinks.Add(Me.BarSupplierPriceList)
        Me.RibbonPageGroup_Shra.Name = "RibbonPageGroup_Shra"
        Me.RibbonPageGroup_Shra.Text = "المشتريات"
        '
        'RibbonPageGroup_ٍStore
        '
        Me.RibbonPageGroup_ٍStore.ItemLinks.Add(Me.BarFatoraFirst)
        Me.RibbonPageGroup_ٍStore.ItemLinks.Add(Me.BarFatoraStore)
        Me.RibbonPageGroup_ٍStore.ItemLinks.Add(Me.BarFatoraEstelam)
        Me.RibbonPageGroup_ٍStore.ItemLinks.Add(Me.BarFatoraSarf)
        Me.RibbonPageGroup_ٍStore.Name = "RibbonPageGroup_ٍStore"
        Me.RibbonPageGroup_ٍStore.Text = "المستندات المخزنية"
        '
        'RibbonPageGroup_Marble
        '
        Me.RibbonPageGroup_Marble.ItemLinks.Add(Me.BarMarbleCatalog)
        Me.RibbonPageGroup_Marble.ItemLinks.Add(Me.BarMarbleSlabs)
        Me.RibbonPageGroup_Marble.ItemLinks.Add(Me.BarMarbleWorkerStatement)
        Me.RibbonPageGroup_Marble.ItemLinks.Add(Me.BarMarbleSettings)
        Me.RibbonPageGroup_Marble.Name = "RibbonPageGroup_Marble"
        Me.RibbonPageGroup_Marble.Text = "مصانع قص الرخام"
        '
        'RibbonPageAlmakhzon
        '
        Me.RibbonPageAlmakhzon.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Makhzon, Me.RibbonPageGroup_MakhzonFatora, Me.RibbonPageGroup_MakhzonJard, Me.RibbonPageGroup_MakhzonReports})
        Me.RibbonPageAlmakhzon.Name = "RibbonPageAlmakhzon"
        Me.RibbonPageAlmakhzon.Text = "المخزون"
        '
        'RibbonPageGroup_Makhzon
        '
        Me.RibbonPageGroup_Makhzon.ItemLinks.Add(Me.BarItem)
        Me.RibbonPageGroup_Makhzon.Name = "RibbonPageGroup_Makhzon"
        Me.RibbonPageGroup_Makhzon.Text = "الأصناف والمواد"
        '
        'RibbonPageGroup_MakhzonFatora
        '
        Me.RibbonPageGroup_MakhzonFatora.ItemLinks.Add(Me.BarMakhzonHaraka)
        Me.RibbonPageGroup_MakhzonFatora.Name = "RibbonPageGroup_MakhzonFatora"
        Me.RibbonPageGroup_MakhzonFatora.Text = "حركة المواد"
        '
        'RibbonPageGroup_MakhzonJard
        '
        Me.RibbonPageGroup_MakhzonJard.ItemLinks.Add(Me.BarItemJard)
        Me.RibbonPageGroup_MakhzonJard.ItemLinks.Add(Me.BarItemJardMemo)
        Me.RibbonPageGroup_MakhzonJard.Name = "RibbonPageGroup_MakhzonJard"
        Me.RibbonPageGroup_MakhzonJard.Text = "الجرد والتسويات"
        '
        'RibbonPageGroup_MakhzonReports
        '
        Me.RibbonPageGroup_MakhzonReports.ItemLinks.Add(Me.BarItemHaraka)
        Me.RibbonPageGroup_MakhzonReports.ItemLinks.Add(Me.BarItemMelsavel)
        Me.RibbonPageGroup_MakhzonReports.ItemLinks.Add(Me.BarMojmalDakhl)
        Me.RibbonPageGroup_MakhzonReports.Name = "RibbonPageGroup_MakhzonReports"
        Me.RibbonPageGroup_MakhzonReports.Text = "الحركة والأرصدة والتقارير"
        '
        'RibbonPageAlEsalat
        '
        Me.RibbonPageAlEsalat.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Esal, Me.RibbonPageGroup_EsalPayments, Me.RibbonPageGroup_EsalSettlements, Me.RibbonPageGroup_FinancialVouchers, Me.RibbonPageGroup_Curr, Me.RibbonPageGroup_EsalReports, Me.RibbonPageGroup_Hajez, Me.RibbonPageGroup_Welvezo})
        Me.RibbonPageAlEsalat.Name = "RibbonPageAlEsalat"
        Me.RibbonPageAlEsalat.Text = "الإيصالات"
        '
        'RibbonPageGroup_Esal
        '
        Me.RibbonPageGroup_Esal.ItemLinks.Add(Me.BarEsalQabd)
        Me.RibbonPageGroup_Esal.Name = "RibbonPageGroup_Esal"
        Me.RibbonPageGroup_Esal.Text = "المقبوضات"
        '
        'RibbonPageGroup_EsalPayments
        '
        Me.RibbonPageGroup_EsalPayments.ItemLinks.Add(Me.BarEsalSarf)
        Me.RibbonPageGroup_EsalPayments.Name = "RibbonPageGroup_EsalPayments"
        Me.RibbonPageGroup_EsalPayments.Text = "المدفوعات"
        '
        'RibbonPageGroup_EsalSettlements
        '
        Me.RibbonPageGroup_EsalSettlements.ItemLinks.Add(Me.BarEsalTahweel)
        Me.RibbonPageGroup_EsalSettlements.ItemLinks.Add(Me.BarQaidTaswya)
        Me.RibbonPageGroup_EsalSettlements.ItemLinks.Add(Me.BarQaidTaswyaCard)
        Me.RibbonPageGroup_EsalSettlements.Name = "RibbonPageGroup_EsalSettlements"
        Me.RibbonPageGroup_EsalSettlements.Text = "التسويات"
        '
        'RibbonPageGroup_FinancialVouchers
        '
        Me.RibbonPageGroup_FinancialVouchers.ItemLinks.Add(Me.BarFinancialTxn)
        Me.RibbonPageGroup_FinancialVouchers.ItemLinks.Add(Me.BarAccountTransactions)
        Me.RibbonPageGroup_FinancialVouchers.Name = "RibbonPageGroup_FinancialVouchers"
        Me.RibbonPageGroup_FinancialVouchers.Text = "السندات المالية"
        '
        'RibbonPageGroup_Curr
        '
        Me.RibbonPageGroup_Curr.ItemLinks.Add(Me.BarCurrencyEsalShra)
        Me.RibbonPageGroup_Curr.ItemLinks.Add(Me.BarCurrencyEsalPay)
        Me.RibbonPageGroup_Curr.ItemLinks.Add(Me.BarCurrencySarf)
        Me.RibbonPageGroup_Curr.Name = "RibbonPageGroup_Curr"
        Me.RibbonPageGroup_Curr.Text = "إدارة العملات الأجنبية"
        '
        'RibbonPageGroup_EsalReports
        '
        Me.RibbonPageGroup_EsalReports.ItemLinks.Add(Me.BarEsalHaraka)
        Me.RibbonPageGroup_EsalReports.Name = "RibbonPageGroup_EsalReports"
        Me.RibbonPageGroup_EsalReports.Text = "تقارير الإيصالات"
        '
        'RibbonPageGroup_Hajez
        '
        Me.RibbonPageGroup_Hajez.ItemLinks.Add(Me.BarFatoraAndHajez)
        Me.RibbonPageGroup_Hajez.Name = "RibbonPageGroup_Hajez"
        Me.RibbonPageGroup_Hajez.Text = "الحجوزات والفوترة"
        '
        'RibbonPageGroup_Welvezo
        '
        Me.RibbonPageGroup_Welvezo.ItemLinks.Add(Me.BarWelvezoEsalHajez)
        Me.RibbonPageGroup_Welvezo.ItemLinks.Add(Me.BarWelvezoNaqlList)
        Me.RibbonPageGroup_Welvezo.ItemLinks.Add(Me.BarWelvezoDriver)
        Me.RibbonPageGroup_Welvezo.Name = "RibbonPageGroup_Welvezo"
        Me.RibbonPageGroup_Welvezo.Text = "إيصالات الحجز"
        '
        'RibbonPageCards
        '
        Me.RibbonPageCards.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_TreeCards, Me.RibbonPageGroup_Customer})
        Me.RibbonPageCards.Name = "RibbonPageCards"
        Me.RibbonPageCards.Text = "بطاقات الحسابات"
        '
        'RibbonPageGroup_TreeCards
        '
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarCustomer)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarSupplier)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarEmployee)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarMasrof)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarKhazena)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarBank)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarMandob)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarOtherMaden)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarOtherDaen)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarParty)
        Me.RibbonPageGroup_TreeCards.ItemLinks.Add(Me.BarSubLedgerParties)
        Me.RibbonPageGroup_TreeCards.Name = "RibbonPageGroup_TreeCards"
        Me.RibbonPageGroup_TreeCards.Text = "الحسابات الأساسية"
        '
        'RibbonPageGroup_Customer
        '
        Me.RibbonPageGroup_Customer.ItemLinks.Add(Me.BarCustomerGroup)
        Me.RibbonPageGroup_Customer.Name = "RibbonPageGroup_Customer"
        Me.RibbonPageGroup_Customer.Text = "مجموعات الحسابات"
        '
        'RibbonPageHesabat
        '
        Me.RibbonPageHesabat.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Hesabat, Me.RibbonPageGroup_QaidAndPayroll, Me.RibbonPageGroup_HesabatReport, Me.RibbonPageGroup_ShiftAccounting, Me.RibbonPageGroup_Projects, Me.RibbonPageGroup_Branches})
        Me.RibbonPageHesabat.Name = "RibbonPageHesabat"
        Me.RibbonPageHesabat.Text = "الحسابات"
        '
        'RibbonPageGroup_Hesabat
        '
        Me.RibbonPageGroup_Hesabat.ItemLinks.Add(Me.BarTree)
        Me.RibbonPageGroup_Hesabat.ItemLinks.Add(Me.BarTreeCost)
        Me.RibbonPageGroup_Hesabat.Name = "RibbonPageGroup_Hesabat"
        Me.RibbonPageGroup_Hesabat.Text = "دليل الحسابات ومراكز التكلفة"
        '
        'RibbonPageGroup_QaidAndPayroll
        '
        Me.RibbonPageGroup_QaidAndPayroll.ItemLinks.Add(Me.BarQaidMaly)
        Me.RibbonPageGroup_QaidAndPayroll.ItemLinks.Add(Me.BarPayrollRun)
        Me.RibbonPageGroup_QaidAndPayroll.Name = "RibbonPageGroup_QaidAndPayroll"
        Me.RibbonPageGroup_QaidAndPayroll.Text = "عمليات الحسابات"
        '
        'RibbonPageGroup_HesabatReport
        '
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarTreeHaraka)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarTreeHarakaKhazena)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarTreeMelsavel)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarTreeMelsavel_Madenon)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarTreeMelsavel_Supplier)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarMezanAlmoraja)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarQaidHaraka)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarSubLedger)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarFinalReport)
        Me.RibbonPageGroup_HesabatReport.ItemLinks.Add(Me.BarFinancialStatements)
        Me.RibbonPageGroup_HesabatReport.Name = "RibbonPageGroup_HesabatReport"
        Me.RibbonPageGroup_HesabatReport.Text = "التقارير المالية"
        '
        'RibbonPageGroup_ShiftAccounting
        '
        Me.RibbonPageGroup_ShiftAccounting.ItemLinks.Add(Me.BarShiftArchive)
        Me.RibbonPageGroup_ShiftAccounting.ItemLinks.Add(Me.BarShiftAnalysis)
        Me.RibbonPageGroup_ShiftAccounting.Name = "RibbonPageGroup_ShiftAccounting"
        Me.RibbonPageGroup_ShiftAccounting.Text = "تقارير الورديات"
        '
        'RibbonPageGroup_Projects
        '
        Me.RibbonPageGroup_Projects.ItemLinks.Add(Me.BarProject)
        Me.RibbonPageGroup_Projects.ItemLinks.Add(Me.BarProjectAllocation)
        Me.RibbonPageGroup_Projects.ItemLinks.Add(Me.BarProjectHaraka)
        Me.RibbonPageGroup_Projects.ItemLinks.Add(Me.BarProjectVariance)
        Me.RibbonPageGroup_Projects.Name = "RibbonPageGroup_Projects"
        Me.RibbonPageGroup_Projects.Text = "المشاريع"
        '
        'RibbonPageGroup_Branches
        '
        Me.RibbonPageGroup_Branches.ItemLinks.Add(Me.BarBranch)
        Me.RibbonPageGroup_Branches.ItemLinks.Add(Me.BarBranchReports)
        Me.RibbonPageGroup_Branches.ItemLinks.Add(Me.BarSwitchBranch)
        Me.RibbonPageGroup_Branches.Name = "RibbonPageGroup_Branches"
        Me.RibbonPageGroup_Branches.Text = "الفروع"
        '
        'RibbonPagePayroll
        '
        Me.RibbonPagePayroll.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Payroll})
        Me.RibbonPagePayroll.Name = "RibbonPagePayroll"
        Me.RibbonPagePayroll.Text = "المرتبات"
        '
        'RibbonPageGroup_Payroll
        '
        Me.RibbonPageGroup_Payroll.ItemLinks.Add(Me.BarPayrollRun)
        Me.RibbonPageGroup_Payroll.Name = "RibbonPageGroup_Payroll"
        Me.RibbonPageGroup_Payroll.Text = "كشف المرتبات"
        '
        'RibbonPageFixedAssets
        '
        Me.RibbonPageFixedAssets.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_FixedAssetCards, Me.RibbonPageGroup_FixedAssetOperations, Me.RibbonPageGroup_FixedAssetReports})
        Me.RibbonPageFixedAssets.Name = "RibbonPageFixedAssets"
        Me.RibbonPageFixedAssets.Text = "الأصول الثابتة"
        '
        'RibbonPageGroup_FixedAssetCards
        '
        Me.RibbonPageGroup_FixedAssetCards.ItemLinks.Add(Me.BarFixedAssetTypes)
        Me.RibbonPageGroup_FixedAssetCards.ItemLinks.Add(Me.BarFixedAssetCard)
        Me.RibbonPageGroup_FixedAssetCards.ItemLinks.Add(Me.BarFixedAssetMovement)
        Me.RibbonPageGroup_FixedAssetCards.Name = "RibbonPageGroup_FixedAssetCards"
        Me.RibbonPageGroup_FixedAssetCards.Text = "البطاقات والحركات"
        '
        'RibbonPageGroup_FixedAssetOperations
        '
        Me.RibbonPageGroup_FixedAssetOperations.ItemLinks.Add(Me.BarFixedAssetDepreciation)
        Me.RibbonPageGroup_FixedAssetOperations.ItemLinks.Add(Me.BarFixedAssetDisposal)
        Me.RibbonPageGroup_FixedAssetOperations.ItemLinks.Add(Me.BarFixedAssetInventoryTransfer)
        Me.RibbonPageGroup_FixedAssetOperations.Name = "RibbonPageGroup_FixedAssetOperations"
        Me.RibbonPageGroup_FixedAssetOperations.Text = "العمليات"
        '
        'RibbonPageGroup_FixedAssetReports
        '
        Me.RibbonPageGroup_FixedAssetReports.ItemLinks.Add(Me.BarFixedAssetReports)
        Me.RibbonPageGroup_FixedAssetReports.Name = "RibbonPageGroup_FixedAssetReports"
        Me.RibbonPageGroup_FixedAssetReports.Text = "التقارير"
        '
        'RibbonPage_GarmetraAmal
        '
        Me.RibbonPage_GarmetraAmal.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_GarmetraAmal, Me.RibbonPageGroup_Factory})
        Me.RibbonPage_GarmetraAmal.Name = "RibbonPage_GarmetraAmal"
        Me.RibbonPage_GarmetraAmal.Text = "أوامر العمل والتصنيع"
        '
        'RibbonPageGroup_GarmetraAmal
        '
        Me.RibbonPageGroup_GarmetraAmal.ItemLinks.Add(Me.BarGarmetraAmal)
        Me.RibbonPageGroup_GarmetraAmal.ItemLinks.Add(Me.BarFatoraEntaj)
        Me.RibbonPageGroup_GarmetraAmal.ItemLinks.Add(Me.BarOrderQueueFulfil)
        Me.RibbonPageGroup_GarmetraAmal.ItemLinks.Add(Me.BarOrderQueueProduce)
        Me.RibbonPageGroup_GarmetraAmal.ItemLinks.Add(Me.BarOrderProductionTracking)
        Me.RibbonPageGroup_GarmetraAmal.ItemLinks.Add(Me.BarGarmetraAmalHaraka)
        Me.RibbonPageGroup_GarmetraAmal.Name = "RibbonPageGroup_GarmetraAmal"
        Me.RibbonPageGroup_GarmetraAmal.Text = "أوامر العمل والتصنيع"
        '
        'RibbonPageGroup_Factory
        '
        Me.RibbonPageGroup_Factory.ItemLinks.Add(Me.BarTarkeba)
        Me.RibbonPageGroup_Factory.Name = "RibbonPageGroup_Factory"
        Me.RibbonPageGroup_Factory.Text = "التصنيع"
        '
        'RibbonPageRoom
        '
        Me.RibbonPageRoom.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Rooms, Me.RibbonPageGroup_RoomReports})
        Me.RibbonPageRoom.Name = "RibbonPageRoom"
        Me.RibbonPageRoom.Text = "الغرف"
        '
        'RibbonPageGroup_Rooms
        '
        Me.RibbonPageGroup_Rooms.ItemLinks.Add(Me.BarRoom)
        Me.RibbonPageGroup_Rooms.ItemLinks.Add(Me.BarFatoraHajez)
        Me.RibbonPageGroup_Rooms.Name = "RibbonPageGroup_Rooms"
        Me.RibbonPageGroup_Rooms.Text = "إدارة الغرف"
        '
        'RibbonPageGroup_RoomReports
        '
        Me.RibbonPageGroup_RoomReports.ItemLinks.Add(Me.BarRoomHaraka)
        Me.RibbonPageGroup_RoomReports.Name = "RibbonPageGroup_RoomReports"
        Me.RibbonPageGroup_RoomReports.Text = "التقارير"
        '
        'RibbonPageHospitalCard
        '
        Me.RibbonPageHospitalCard.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_HosbitalCards})
        Me.RibbonPageHospitalCard.Name = "RibbonPageHospitalCard"
        Me.RibbonPageHospitalCard.Text = "المستشفى"
        '
        'RibbonPageGroup_HosbitalCards
        '
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalCompany)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalCompanyNisba)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalDoctor)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalDoctorEiada)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalDoctorNisba)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalDoctorItemNisba)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalEiada)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalItem)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalPriceNisba)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalRooms)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalLabDevice)
        Me.RibbonPageGroup_HosbitalCards.ItemLinks.Add(Me.BarHospitalLabNormal)
        Me.RibbonPageGroup_HosbitalCards.Name = "RibbonPageGroup_HosbitalCards"
        Me.RibbonPageGroup_HosbitalCards.Text = "بطاقات المستشفى"
        '
        'RibbonPageHospitalHaraka
        '
        Me.RibbonPageHospitalHaraka.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Haraka, Me.RibbonPageGroup_HospitalReport, Me.RibbonPageGroup_HospitalClinics, Me.RibbonPageGroup_HospitalClinicsReport, Me.RibbonPageGroup_HospitalInpatient, Me.RibbonPageGroup_HospitalInpatientReport})
        Me.RibbonPageHospitalHaraka.Name = "RibbonPageHospitalHaraka"
        Me.RibbonPageHospitalHaraka.Text = "حركات المستشفى"
        '
        'RibbonPageGroup_Haraka
        '
        Me.RibbonPageGroup_Haraka.ItemLinks.Add(Me.BarHospitalSick)
        Me.RibbonPageGroup_Haraka.ItemLinks.Add(Me.BarHospitalEsalSick)
        Me.RibbonPageGroup_Haraka.ItemLinks.Add(Me.BarHospitalKhedma)
        Me.RibbonPageGroup_Haraka.Name = "RibbonPageGroup_Haraka"
        Me.RibbonPageGroup_Haraka.Text = "الاستقبال والفوترة"
        '
        'RibbonPageGroup_HospitalReport
        '
        Me.RibbonPageGroup_HospitalReport.ItemLinks.Add(Me.BarHospitalEsteqbalHaraka)
        Me.RibbonPageGroup_HospitalReport.ItemLinks.Add(Me.BarHospitalKhedmaHaraka)
        Me.RibbonPageGroup_HospitalReport.ItemLinks.Add(Me.BarHospitalTreeHaraka)
        Me.RibbonPageGroup_HospitalReport.ItemLinks.Add(Me.BarHospitalCompanyHaraka)
        Me.RibbonPageGroup_HospitalReport.Name = "RibbonPageGroup_HospitalReport"
        Me.RibbonPageGroup_HospitalReport.Text = "تقارير الاستقبال"
        '
        'RibbonPageGroup_HospitalClinics
        '
        Me.RibbonPageGroup_HospitalClinics.ItemLinks.Add(Me.BarHospitalDoctorCard)
        Me.RibbonPageGroup_HospitalClinics.ItemLinks.Add(Me.BarHospitalLabResult)
        Me.RibbonPageGroup_HospitalClinics.Name = "RibbonPageGroup_HospitalClinics"
        Me.RibbonPageGroup_HospitalClinics.Text = "العيادات والمختبر"
        '
        'RibbonPageGroup_HospitalClinicsReport
        '
        Me.RibbonPageGroup_HospitalClinicsReport.ItemLinks.Add(Me.BarHospitalEiadaHaraka)
        Me.RibbonPageGroup_HospitalClinicsReport.ItemLinks.Add(Me.BarHospitalDoctorHaraka)
        Me.RibbonPageGroup_HospitalClinicsReport.ItemLinks.Add(Me.BarHospitalDoctorReport)
        Me.RibbonPageGroup_HospitalClinicsReport.Name = "RibbonPageGroup_HospitalClinicsReport"
        Me.RibbonPageGroup_HospitalClinicsReport.Text = "تقارير العيادات"
        '
        'RibbonPageGroup_HospitalInpatient
        '
        Me.RibbonPageGroup_HospitalInpatient.ItemLinks.Add(Me.BarHospitalAdmissionBoard)
        Me.RibbonPageGroup_HospitalInpatient.ItemLinks.Add(Me.BarHospitalFileEnter)
        Me.RibbonPageGroup_HospitalInpatient.ItemLinks.Add(Me.BarHospitalNursing)
        Me.RibbonPageGroup_HospitalInpatient.ItemLinks.Add(Me.BarHospitalOperationSchedule)
        Me.RibbonPageGroup_HospitalInpatient.ItemLinks.Add(Me.BarHospitalAmalya)
        Me.RibbonPageGroup_HospitalInpatient.Name = "RibbonPageGroup_HospitalInpatient"
        Me.RibbonPageGroup_HospitalInpatient.Text = "الإيواء والعمليات"
        '
        'RibbonPageGroup_HospitalInpatientReport
        '
        Me.RibbonPageGroup_HospitalInpatientReport.ItemLinks.Add(Me.BarHospitalAmalyaHaraka)
        Me.RibbonPageGroup_HospitalInpatientReport.Name = "RibbonPageGroup_HospitalInpatientReport"
        Me.RibbonPageGroup_HospitalInpatientReport.Text = "تقارير الإيواء"
        '
        'ReportStudioPage
        '
        Me.ReportStudioPage.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ReportStudioGroup})
        Me.ReportStudioPage.Name = "ReportStudioPage"
        Me.ReportStudioPage.Text = "استوديو سيلا"
        '
        'ReportStudioGroup
        '
        Me.ReportStudioGroup.ItemLinks.Add(Me.BarReportStudio)
        Me.ReportStudioGroup.Name = "ReportStudioGroup"
        Me.ReportStudioGroup.Text = "استوديو سيلا"
        '
        'RibbonPageArchive
        '
        Me.RibbonPageArchive.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonGroupArchive})
        Me.RibbonPageArchive.Name = "RibbonPageArchive"
        Me.RibbonPageArchive.Text = "الأرشيف"
        '
        'RibbonGroupArchive
        '
        Me.RibbonGroupArchive.ItemLinks.Add(Me.BarArchiveCenter)
        Me.RibbonGroupArchive.Name = "RibbonGroupArchive"
        Me.RibbonGroupArchive.Text = "مركز الأرشيف"
        '
        'RibbonPageSecurity
        '
        Me.RibbonPageSecurity.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Security})
        Me.RibbonPageSecurity.Name = "RibbonPageSecurity"
        Me.RibbonPageSecurity.Text = "الصلاحيات والأمان"
        '
        'RibbonPageGroup_Security
        '
        Me.RibbonPageGroup_Security.ItemLinks.Add(Me.BarSecurity)
        Me.RibbonPageGroup_Security.ItemLinks.Add(Me.BarUserHistory)
        Me.RibbonPageGroup_Security.Name = "RibbonPageGroup_Security"
        Me.RibbonPageGroup_Security.Text = "الصلاحيات والأمان"
        '
        'RibbonPageSetting
        '
        Me.RibbonPageSetting.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup_Setting, Me.RibbonPageGroup_ShiftSetting})
        Me.RibbonPageSetting.Name = "RibbonPageSetting"
        Me.RibbonPageSetting.Text = "الإعدادات والأمان"
        '
        'RibbonPageGroup_Setting
        '
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarSetting)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarInfo)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarTreeStatic)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarSubLedgerSetup)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarSheet)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarBackups)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarWhatsApp)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarWebSyncCenter)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarBioTime)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarUpdate)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarActiveInfo)
        Me.RibbonPageGroup_Setting.ItemLinks.Add(Me.BarLogout)
        Me.RibbonPageGroup_Setting.Name = "RibbonPageGroup_Setting"
        Me.RibbonPageGroup_Setting.Text = "الإعدادات"
        '
        'RibbonPageGroup_ShiftSetting
        '
        Me.RibbonPageGroup_ShiftSetting.ItemLinks.Add(Me.BarShiftOpen)
        Me.RibbonPageGroup_ShiftSetting.ItemLinks.Add(Me.BarShiftJoin)
        Me.RibbonPageGroup_ShiftSetting.ItemLinks.Add(Me.BarShiftClose)
        Me.RibbonPageGroup_ShiftSetting.Name = "RibbonPageGroup_ShiftSetting"
        Me.RibbonPageGroup_ShiftSetting.Text = "الورديات"
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Name = "RibbonPage2"
        '
        'RibbonPage3
        '
        Me.RibbonPage3.Name = "RibbonPage3"
        '
        'RibbonStatusBar1
        '
        Me.RibbonStatusBar1.ItemLinks.Add(Me.TxtProgVersion)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.BarStaticItem2)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.TxtUserName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.TxtBranchName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.BarStaticItem4)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.BarSysCompanyName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.BarStaticItem5)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.TxtServerName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.TxtDataBaseName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lblTrailTitle)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lblTrailRemain)
        Me.RibbonStatusBar1.Name = "RibbonStatusBar1"
        Me.RibbonStatusBar1.Ribbon = Me.RibbonControl1
        '
        'ResidentTrayManager
        '
        Me.ResidentTrayManager.Form = Me
        Me.ResidentTrayManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ResidentRestore, Me.ResidentStatus, Me.ResidentExit})
        Me.ResidentTrayManager.MaxItemId = 3
        '
        'ResidentRestore
        '
        Me.ResidentRestore.Id = 0
        Me.ResidentRestore.Name = "ResidentRestore"
        '
        'ResidentStatus
        '
        Me.ResidentStatus.Id = 1
        Me.ResidentStatus.Name = "ResidentStatus"
        Me.ResidentStatus.Caption = "خدمات سيلا"
        '
        'ResidentExit
        '
        Me.ResidentExit.Id = 2
        Me.ResidentExit.Name = "ResidentExit"
        '
        'ResidentTrayMenu
        '
        Me.ResidentTrayMenu.ItemLinks.Add(Me.ResidentRestore)
        Me.ResidentTrayMenu.ItemLinks.Add(Me.ResidentStatus)
        Me.ResidentTrayMenu.ItemLinks.Add(Me.ResidentExit)
        Me.ResidentTrayMenu.Manager = Me.ResidentTrayManager
        Me.ResidentTrayMenu.Name = "ResidentTrayMenu"
        '
        'ResidentTrayIcon
        '
        Me.ResidentTrayIcon.Visible = False
        '
        'XtraTabbedMdiManager1
        '
        Me.XtraTabbedMdiManager1.MdiParent = Me
        '
        'SidePanelFill
        '
        Me.SidePanelFill.Controls.Add(Me.pnlClassicReligiousHost)
        Me.SidePanelFill.Controls.Add(Me.RecordingIndicator)
        Me.SidePanelFill.Controls.Add(Me.PictureBoxQR)
        Me.SidePanelFill.Controls.Add(Me.PictureSideLogo)
        Me.SidePanelFill.Controls.Add(Me.PictureEditLogo)
        Me.SidePanelFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanelFill.Location = New System.Drawing.Point(0, 160)
        Me.SidePanelFill.Name = "SidePanelFill"
        Me.SidePanelFill.Size = New System.Drawing.Size(1280, 494)
        '
        'PictureEditLogo
        '
        Me.PictureEditLogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureEditLogo.Name = "PictureEditLogo"
        '
        'PictureSideLogo
        '
        Me.PictureSideLogo.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureSideLogo.Name = "PictureSideLogo"
        Me.PictureSideLogo.Size = New System.Drawing.Size(180, 494)
        '
        'PictureBoxQR
        '
        Me.PictureBoxQR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxQR.Location = New System.Drawing.Point(12, 362)
        Me.PictureBoxQR.Name = "PictureBoxQR"
        Me.PictureBoxQR.Size = New System.Drawing.Size(120, 120)
        Me.PictureBoxQR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'RecordingIndicator
        '
        Me.RecordingIndicator.Dock = System.Windows.Forms.DockStyle.Top
        Me.RecordingIndicator.Name = "RecordingIndicator"
        Me.RecordingIndicator.Size = New System.Drawing.Size(1280, 30)
        Me.RecordingIndicator.Visible = False
        '
        'pnlClassicReligiousHost
        '
        Me.pnlClassicReligiousHost.Controls.Add(Me.religiousPanelClassic)
        Me.pnlClassicReligiousHost.Location = New System.Drawing.Point(12, 12)
        Me.pnlClassicReligiousHost.Name = "pnlClassicReligiousHost"
        Me.pnlClassicReligiousHost.Size = New System.Drawing.Size(400, 120)
        Me.pnlClassicReligiousHost.Visible = False
        '
        'religiousPanelClassic
        '
        Me.religiousPanelClassic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.religiousPanelClassic.Name = "religiousPanelClassic"
        '
        'pnlNewShell
        '
        Me.pnlNewShell.Controls.Add(Me.workspaceHome)
        Me.pnlNewShell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNewShell.Name = "pnlNewShell"
        Me.pnlNewShell.Visible = False
        '
        'workspaceHome
        '
        Me.workspaceHome.Dock = System.Windows.Forms.DockStyle.Fill
        Me.workspaceHome.Name = "workspaceHome"
        '
        'SidePanel2
        '
        Me.SidePanel2.Controls.Add(Me.LblSysCompanyName)
        Me.SidePanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel2.Name = "SidePanel2"
        Me.SidePanel2.Size = New System.Drawing.Size(1280, 36)
        Me.SidePanel2.Visible = False
        '
        'LblSysCompanyName
        '
        Me.LblSysCompanyName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSysCompanyName.Name = "LblSysCompanyName"
        Me.LblSysCompanyName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblSysCompanyName.Visible = False
        '
        'SidePanel4
        '
        Me.SidePanel4.Controls.Add(Me.BtnNotification)
        Me.SidePanel4.Controls.Add(Me.BtnWarning)
        Me.SidePanel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel4.Name = "SidePanel4"
        Me.SidePanel4.Size = New System.Drawing.Size(1280, 36)
        '
        'BtnNotification
        '
        Me.BtnNotification.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNotification.Name = "BtnNotification"
        Me.BtnNotification.Size = New System.Drawing.Size(40, 36)
        '
        'BtnWarning
        '
        Me.BtnWarning.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnWarning.Name = "BtnWarning"
        Me.BtnWarning.Size = New System.Drawing.Size(40, 36)
        '
        'SidePanelLeft
        '
        Me.SidePanelLeft.Controls.Add(Me.SidePanel3)
        Me.SidePanelLeft.Controls.Add(Me.SidePanel5)
        Me.SidePanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanelLeft.Name = "SidePanelLeft"
        Me.SidePanelLeft.Size = New System.Drawing.Size(200, 494)
        Me.SidePanelLeft.Visible = False
        '
        'SidePanel3
        '
        Me.SidePanel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel3.Name = "SidePanel3"
        '
        'SidePanel5
        '
        Me.SidePanel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel5.Name = "SidePanel5"
        '
        'SidePanel1
        '
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(200, 494)
        Me.SidePanel1.Visible = False
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 720)
        Me.Controls.Add(Me.SidePanelFill)
        Me.Controls.Add(Me.pnlNewShell)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanelLeft)
        Me.Controls.Add(Me.SidePanel2)
        Me.Controls.Add(Me.SidePanel4)
        Me.Controls.Add(Me.RibbonStatusBar1)
        Me.Controls.Add(Me.RibbonControl1)
        Me.IsMdiContainer = True
        Me.Name = "FrmMain"
        Me.Ribbon = Me.RibbonControl1
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StatusBar = Me.RibbonStatusBar1
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResidentTrayManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResidentTrayMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelFill.ResumeLayout(False)
        Me.pnlClassicReligiousHost.ResumeLayout(False)
        Me.pnlNewShell.ResumeLayout(False)
        Me.SidePanel2.ResumeLayout(False)
        Me.SidePanel4.ResumeLayout(False)
        Me.SidePanelLeft.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
