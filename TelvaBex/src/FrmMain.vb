' Declares the main ribbon window's instance state and a native call into user32. The fields are
' grouped by concern. Connection health and cloud status items come first, then branch status
' flags and tray residency handles. These are followed by per-session workspace ribbon, tab and
' shortcut maps and snapshots of the classic shell's visibility and ribbon security. The
' designer-bound ribbon pages, groups and buttons, timers and CRM items close the list. The
' InteropServices import supplies the DllImport attribute used by the ShowWindow declaration.
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' BarStaticItem only shows text in the bar, while the BarButtonItem fields below raise
    ''' ItemClick when pressed.
    ''' </summary>
    Private _connectionHealthItem As DevExpress.XtraBars.BarStaticItem
    Private _cloudTrialItem As DevExpress.XtraBars.BarStaticItem
    Private _cloudActivateItem As DevExpress.XtraBars.BarButtonItem
    Private _cloudSwitchItem As DevExpress.XtraBars.BarButtonItem
    Private _cloudSwitchBusy As Boolean
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread through the message loop, so its handler
    ''' may touch controls directly, but a slow tick freezes the window for its duration.
    ''' </summary>
    Private _connectionHealthTimer As System.Windows.Forms.Timer
    Private _connectionHealthBusy As Boolean
    Private _connectionHealthFailures As Integer
    Private _connectionHealthLastTarget As String
    ''' <summary>
    ''' Created together with the form. A CancellationTokenSource stays cancelled once cancelled, so
    ''' the field is not ReadOnly and can be swapped for a fresh source before new work is started.
    ''' </summary>
    Private _connectionHealthCancellation As New System.Threading.CancellationTokenSource
    ''' <summary>
    ''' ReadOnly fixes only the reference, which must be assigned at declaration or in a
    ''' constructor; the queue's contents can still be enqueued and dequeued freely.
    ''' </summary>
    Private ReadOnly _connectionHealthSamples As System.Collections.Generic.Queue(Of Long)
    Private _branchItems As VelratoBranchStatusItems
    Private _branchCoordinator As VelratoOfflineLossCoordinator
    Private _branchSwitchBusy As Boolean
    Private _branchOnlineProbeBusy As Boolean
    Private _branchReturnReady As Boolean
    Private _branchReturnAsked As Boolean
    ''' <summary>
    ''' Both counters start at 0 and use Long, so large totals cannot overflow the 32-bit range.
    ''' </summary>
    Private _branchPending As Long
    Private _branchInCloud As Long
    Private _branchPendingBusy As Boolean
    ''' <summary>
    ''' Date fields start at DateTime.MinValue, which lies before any real clock reading, so an
    ''' elapsed-time check against such a stamp passes on first use.
    ''' </summary>
    Private _branchPendingStamp As Date
    Private _branchLost As Boolean
    Private _branchBindingBusy As Boolean
    Private _branchBindingDoneKey As String
    Private _branchBindingStamp As Date
    ''' <summary>
    ''' Shared, so one value is seen by every FrmMain instance on every thread; both delegates stay
    ''' Nothing until assigned.
    ''' </summary>
    Friend Shared BranchAskOverride As Func(Of Boolean)
    Friend Shared BranchReturnAskOverride As Func(Of Boolean)
    Private _branchNoteStamp As Date
    Private _branchSyncBusy As Boolean
    Private _privateShellRefreshPending As Boolean
    Private _privatePresentationFingerprint As String
    Private residentExitRequested As Boolean
    Private residentAutomaticExit As Boolean
    ''' <summary>
    ''' The list reference is fixed, but windows can still be added to and removed from it.
    ''' </summary>
    Private ReadOnly residentHiddenWindows As System.Collections.Generic.List(Of System.Windows.Forms.Form)
    ''' <summary>
    ''' The "Local\" prefix places the named kernel object in the current logon session's namespace,
    ''' so instances in other sessions use separate objects. Friend lets other code in the assembly
    ''' open the same names.
    ''' </summary>
    Friend Const TrayResidentLeaseName As String = "Local\TelvaBex.TrayResident"
    Friend Const TrayResidentExitEventName As String = "Local\TelvaBex.TrayResident.Exit"
    ''' <summary>
    ''' A Mutex is owned by the thread that acquires it and must be released on that same thread. If
    ''' the owning thread ends without releasing it, the next waiter gets an
    ''' AbandonedMutexException.
    ''' </summary>
    Private _trayLease As System.Threading.Mutex
    ''' <summary>
    ''' A named EventWaitHandle can be opened and Set from another process using the same name,
    ''' which signals waiters in this one.
    ''' </summary>
    Private _trayExitEvent As System.Threading.EventWaitHandle
    ''' <summary>
    ''' Callbacks registered through the thread pool run on a pool thread, not the UI thread, so any
    ''' control access from them has to be marshalled back with Invoke or BeginInvoke.
    ''' </summary>
    Private _trayExitWait As System.Threading.RegisteredWaitHandle
    Private _trayPeerExitRequested As Boolean
    Private _trayTakeoverTimer As System.Windows.Forms.Timer
    Private _workspaceStartupPresentation As VelratoWorkspaceStartupPresentation
    ''' <summary>
    ''' ThreadStatic gives each thread its own copy of this Shared field, starting at False, so a
    ''' value set on one thread is invisible on another. The flag sits beside a String so that a
    ''' stored Nothing can be told apart from no stored value.
    ''' </summary>
    <System.ThreadStatic>
    Private Shared _reportStudioDenialMemoActive As Boolean
    <System.ThreadStatic>
    Private Shared _reportStudioDenialMemoValue As String
    Private _companyLinkSubscribed As Boolean
    Private _closedDocumentText As String
    Private _closedDocumentCompany As String
    Private _closedDocumentPanel As DevExpress.XtraEditors.PanelControl
    Private _periodicPaused As Boolean
    Private _alertsWereRunning As Boolean
    Private _remindersWereRunning As Boolean
    Private _logoutWasRunning As Boolean
    Private _whatsAppWasRunning As Boolean
    ''' <summary>
    ''' Starts at DateTime.MinValue, so comparing it to the current UTC time finds it already passed
    ''' until a later time is assigned.
    ''' </summary>
    Private _documentsRetryUtc As DateTime
    Private ReadOnly _displayedUnresolved As System.Collections.Generic.HashSet(Of String)
    Private _pausedSession As String
    Private _lastDocumentsGeneration As Long
    Private _lastDocumentsSession As Long
    ''' <summary>
    ''' SemaphoreSlim is not reentrant. A holder that waits on it again before calling Release
    ''' blocks itself, and every Wait needs exactly one matching Release.
    ''' </summary>
    Private ReadOnly _returnedDocumentsGate As System.Threading.SemaphoreSlim
    Private _religiousRuntime As VelratoReligiousRuntimeService
    Private _religiousRuntimeVersion As Integer
    Private _religiousToast As FrmVelratoReligiousToast
    Private _reminderTimer As System.Windows.Forms.Timer
    Private _reminderToast As FrmSilaReminderToast
    Private _reminderRunning As Boolean
    Private _reminderSessionKey As String
    Private _storeOrderBackgroundActive As Boolean
    ''' <summary>
    ''' The values are seconds: 300 is five minutes, which as a Windows Forms timer Interval would
    ''' be written 300000 milliseconds.
    ''' </summary>
    Private Const ReminderIdleSeconds As Integer = 300
    Private Const ReminderToastsPerRound As Integer = 5
    Private Const ReminderSyncMinSeconds As Integer = 300
    ''' <summary>
    ''' Until assigned the array is Nothing, not an empty array, so reading Length on it throws.
    ''' </summary>
    Private _workspaceCatalogAuditIssues() As String
    Private _workspaceCatalogAuditResult As VelratoWorkspaceRibbonProjectionAuditResult
    Private _workspaceCatalogSessionKey As String
    Private _workspaceCatalogBuildStamp As String
    Private _permissionLayoutOnly As Boolean
    ''' <summary>
    ''' Each module definition maps to a pair, so one lookup returns a String together with the
    ''' authorization snapshot it was stored with.
    ''' </summary>
    Private ReadOnly _workspaceAuthorizationMemo As Dictionary(Of VelratoWorkspaceModuleDefinition, KeyValuePair(Of String, SilaWorkspaceAuthorizationSnapshot))
    Private _workspaceRibbonItemIndex As Dictionary(Of String, DevExpress.XtraBars.BarItem)
    Private _workspaceRibbonItemIndexCount As Integer
    Private _workspaceReflectedCatalogPages As List(Of DevExpress.XtraBars.Ribbon.RibbonPage)
    ''' <summary>
    ''' These three maps are keyed by the ribbon objects themselves, while the baseline maps further
    ''' down are keyed by String.
    ''' </summary>
    Private ReadOnly _workspaceLitePageVisibility As Dictionary(Of DevExpress.XtraBars.Ribbon.RibbonPage, Boolean)
    Private ReadOnly _workspaceLiteGroupVisibility As Dictionary(Of DevExpress.XtraBars.Ribbon.RibbonPageGroup, Boolean)
    Private ReadOnly _workspaceLiteItemVisibility As Dictionary(Of DevExpress.XtraBars.BarItem, DevExpress.XtraBars.BarItemVisibility)
    ''' <summary>
    ''' Records a String against each open form; entries remain until removed, even after the form
    ''' closes.
    ''' </summary>
    Private ReadOnly _workspaceLiteFormModules As Dictionary(Of System.Windows.Forms.Form, String)
    Private _workspaceLiteActiveModuleKey As String
    Private _workspaceLiteApplyingProjection As Boolean
    Private _workspaceLiteProjectionApplied As Boolean

    Private _workspaceActiveModuleForm As System.Windows.Forms.Form
    Private _workspaceHomeForm As FrmWorkspaceHomePage
    Private _workspaceHomeTabImageSource As Object
    Private _workspaceHomeTabImage As System.Drawing.Image
    ''' <summary>
    ''' Images and their source objects are kept in parallel maps with the same form keys, so an
    ''' entry added or removed in one should be matched in the other.
    ''' </summary>
    Private ReadOnly _workspaceTabImages As Dictionary(Of System.Windows.Forms.Form, System.Drawing.Image)
    Private ReadOnly _workspaceTabImageSources As Dictionary(Of System.Windows.Forms.Form, Object)
    Private ReadOnly _workspaceModuleForms As HashSet(Of System.Windows.Forms.Form)
    Private ReadOnly _workspaceFormRoots As Dictionary(Of System.Windows.Forms.Form, System.Windows.Forms.Form)
    Private ReadOnly _workspaceHiddenFloatingForms As HashSet(Of System.Windows.Forms.Form)
    Private ReadOnly _workspaceLastFocusedFloatingForm As Dictionary(Of System.Windows.Forms.Form, System.Windows.Forms.Form)
    ''' <summary>
    ''' FormWindowState holds Normal, Minimized or Maximized for each floating form.
    ''' </summary>
    Private ReadOnly _workspaceFloatingWindowStates As Dictionary(Of System.Windows.Forms.Form, System.Windows.Forms.FormWindowState)
    Private _workspaceSynchronizingFloatingForms As Boolean
    Private _workspaceMdiAdoptionTimer As System.Windows.Forms.Timer
    Private _workspacePendingCommandRoot As System.Windows.Forms.Form
    ''' <summary>
    ''' Not ReadOnly, so the whole set may be replaced. The Until stamp stays at DateTime.MinValue
    ''' until assigned, which is earlier than any real time.
    ''' </summary>
    Private _workspacePendingCommandForms As System.Collections.Generic.HashSet(Of System.Windows.Forms.Form)
    Private _workspacePendingCommandUntil As Date
    Private _workspaceMainTitleBarStateCaptured As Boolean
    Private _classicRibbonVisibility As DevExpress.XtraBars.Ribbon.RibbonVisibility
    Private ReadOnly _workspaceNavigationService As VelratoWorkspaceNavigationService
    Private _workspaceSynchronizingSelection As Boolean
    Private _workspacePreparedSessionKey As String
    Private _workspaceHomePreparation As System.Threading.Tasks.Task
    Private _workspaceContentTransitionCoordinator As VelratoWorkspaceNavigationTransitionCoordinator
    Private _workspaceContentTransitionOwner As System.Windows.Forms.Control
    Private _workspaceTabThemeAttached As Boolean
    Private ReadOnly _workspaceShortcutService As VelratoWorkspaceSessionShortcutService
    Private ReadOnly _workspaceResolvedShortcuts As Generic.List(Of SilaWorkspaceShortcutDefinition)
    ''' <summary>
    ''' Keyed by Integer. A lookup with a missing key through the indexer throws
    ''' KeyNotFoundException, while TryGetValue returns False.
    ''' </summary>
    Private ReadOnly _workspaceShortcutSheets As Generic.Dictionary(Of Integer, DataRow)
    Private ReadOnly _workspaceShortcutDocumentTypeNames As Generic.Dictionary(Of Integer, String)
    Private ReadOnly _workspaceShortcutBinders As Dictionary(Of System.Windows.Forms.Form, VelratoWorkspaceShortcutRibbonBinder)
    Private ReadOnly _workspaceRoutes As Dictionary(Of System.Windows.Forms.Form, SilaWorkspaceRouteDescriptor)
    Private _workspaceCurrentRoute As SilaWorkspaceRouteDescriptor
    Private _workspaceShortcutRefreshVersion As Integer
    Private _workspaceShortcutSessionKey As VelratoWorkspaceShortcutSessionKey
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to this page or group.
    ''' </summary>
    Friend RibbonPageArchive As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend RibbonGroupArchive As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    ''' <summary>
    ''' With WithEvents, methods declared with Handles on these fields are wired to whichever object
    ''' the field holds. Assigning a new object moves those handlers from the old object to the new
    ''' one.
    ''' </summary>
    Friend WithEvents BarHospitalLabNormal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_Haraka As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarHospitalSick As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalFileEnter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalEsalSick As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalKhedma As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalDoctorCard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalOperationSchedule As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalAdmissionBoard As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalNursing As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalAmalya As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalEsteqbalHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalKhedmaHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalTreeHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalEiadaHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalDoctorHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalCompanyHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalAmalyaHaraka As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalLabResult As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarHospitalDoctorReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_HospitalReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_HospitalClinics As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_HospitalClinicsReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_HospitalInpatient As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_HospitalInpatientReport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageHospitalHaraka As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents BarShiftOpen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarShiftJoin As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarShiftClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarShiftArchive As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarShiftAnalysis As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup_ShiftAccounting As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPagePayroll As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_Payroll As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageFixedAssets As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup_FixedAssetCards As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_FixedAssetOperations As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_FixedAssetReports As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup_ShiftSetting As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Private _newerDatabaseAlert As DevExpress.XtraBars.Alerter.AlertControl
    Private Show_Msg As Boolean
    ''' <summary>
    ''' Typed As Object, these are late-bound and start as Nothing.
    ''' </summary>
    Private Skip_Event As Object
    Private ALT_F4 As Object

    Private SystemAlertsRefreshTimer As System.Windows.Forms.Timer
    Private SystemAlertsBadgeRefreshRunning As Boolean
    Private ThemeHandlerAttached As Boolean
    Private _preparingAuthenticatedPresentation As Boolean
    Private MainActivatedCheckRunning As Boolean
    Private _authenticatedShellStartedUtc As Date
    Private _sessionPollVersion As Long
    Private _sessionPollCancellation As System.Threading.CancellationTokenSource
    Private LogoutCheckRunning As Boolean
    Private AutoBackupRunning As Boolean
    Private FixedAssetAutoDepreciationChecked As Boolean
    Private ShiftExitPromptHandled As Boolean
    Private AtomicSessionPrepared As Boolean
    Private AuthenticatedSessionInitialized As Boolean
    Private DeferredUserServicesStarted As Boolean
    ''' <summary>
    ''' A HashSet ignores duplicates: the first Add of a key returns True and a second Add of the
    ''' same key returns False.
    ''' </summary>
    Private ReadOnly PendingInvoiceOpens As HashSet(Of String)
    Private _idleInvoicePreparationTimer As System.Windows.Forms.Timer
    Private _idleInvoicePreparationSession As String
    Private _invoiceSpare As FrmFatora
    Private _salesWorkspaceSpare As FrmWorkspaceSales
    Private _salesWorkspaceSparePrepared As Boolean
    Private RibbonSecurityBaselineReady As Boolean
    ''' <summary>
    ''' The baselines are keyed by String names rather than control references, with a ready flag
    ''' beside them.
    ''' </summary>
    Private ReadOnly RibbonPageVisibleBaseline As Dictionary(Of String, Boolean)
    Private ReadOnly RibbonGroupVisibleBaseline As Dictionary(Of String, Boolean)
    Private ReadOnly RibbonItemEnabledBaseline As Dictionary(Of String, Boolean)
    Private ReadOnly RibbonItemVisibilityBaseline As Dictionary(Of String, DevExpress.XtraBars.BarItemVisibility)
    Private ReadOnly ExcludedSystemRibbonItems As HashSet(Of String)

    ''' <summary>
    ''' Arabic text held as a literal constant, so every use of the name sees this exact spelling.
    ''' </summary>
    Private Const PayrollLicenseName As String = "المرتبات"

    Private _useSilaWorkspace As Boolean
    Private _shellDisplayState As SilaMainShellDisplayState
    Private _mainShellTransitionCoordinator As VelratoWorkspaceNavigationTransitionCoordinator

    ''' <summary>
    ''' Each Boolean stores one element's visibility under a captured flag; the flag starts False,
    ''' so the stored values mean nothing until a capture has set it.
    ''' </summary>
    Private ClassicMainShellStateCaptured As Boolean
    Private WorkspaceMainShellApplied As Boolean
    Private ClassicRibbonControlVisible As Boolean
    Private ClassicRibbonStatusBarVisible As Boolean
    Private ClassicSidePanelLeftVisible As Boolean
    Private ClassicSidePanel2Visible As Boolean
    Private ClassicSidePanel1Visible As Boolean
    Private ClassicSidePanelFillVisible As Boolean
    Private ClassicCompanyLabelVisible As Boolean
    Private ClassicPictureEditLogoVisible As Boolean
    Private ClassicPictureBoxQRVisible As Boolean
    Private ClassicPictureSideLogoVisible As Boolean
    Private ClassicSidePanel4Visible As Boolean

    Private WorkspaceRibbonStateCaptured As Boolean
    ''' <summary>
    ''' ReadOnly maps keyed by String hold the ribbon's page, group and item state as a separate set
    ''' from the security baselines above.
    ''' </summary>
    Private ReadOnly WorkspaceRibbonPageVisibleState As Dictionary(Of String, Boolean)
    Private ReadOnly WorkspaceRibbonGroupVisibleState As Dictionary(Of String, Boolean)
    Private ReadOnly WorkspaceRibbonItemEnabledState As Dictionary(Of String, Boolean)
    Private ReadOnly WorkspaceRibbonItemVisibilityState As Dictionary(Of String, DevExpress.XtraBars.BarItemVisibility)
    Private ReadOnly WorkspaceModules As Dictionary(Of String, VelratoWorkspaceModuleDefinition)
    Private ReadOnly WorkspaceShortcutRibbonItems As HashSet(Of String)

    ''' <summary>
    ''' Each constant's value equals its own name, so the text compared is the same as the
    ''' identifier.
    ''' </summary>
    Private Const SalesModuleType As String = "Sales"
    Private Const PurchasesModuleType As String = "Purchases"
    Private Const StoresModuleType As String = "Stores"
    Private Const InventoryModuleType As String = "Inventory"
    Private Const ReceiptsModuleType As String = "Receipts"
    Private Const PaymentsModuleType As String = "Payments"
    Private Const SettlementsModuleType As String = "Settlements"
    Private Const ManufacturingModuleType As String = "Manufacturing"


    Private ActiveOBJ As PrivaFen.SecurityLibalary.FingerPrint
    ''' <summary>
    ''' Unlike the ReadOnly maps this dictionary is not created at declaration and can be replaced
    ''' wholesale; it is Nothing until assigned.
    ''' </summary>
    Private _securityColumnMemo As Dictionary(Of String, Boolean)
    Private _securityMemoLicensePasses As Integer
    Private _systemAlertsRefreshSkippedWhileMinimized As Boolean
    Private _systemAlertsLastRefreshStartUtc As Date
    Private _approvalLedgerCloseWaiting As Boolean
    Private _sessionPollStartUtc As Date
    Private _lastSessionSignalUtc As Date
    ''' <summary>
    ''' These CRM items are neither WithEvents nor designer-bound, so Handles clauses cannot reach
    ''' them and their events have to be attached with AddHandler.
    ''' </summary>
    Private crmButton As DevExpress.XtraBars.BarButtonItem
    Private crmCustomerFileButton As DevExpress.XtraBars.BarButtonItem
    Private crmDealsButton As DevExpress.XtraBars.BarButtonItem
    Private crmCasesButton As DevExpress.XtraBars.BarButtonItem
    Private crmRibbonPage As DevExpress.XtraBars.Ribbon.RibbonPage

    ''' <summary>
    ''' Wraps the Win32 ShowWindow, which takes a window handle and a show command. Its Boolean
    ''' result tells whether the window was visible before the call, not whether the call succeeded.
    ''' </summary>
    <DllImport("user32.dll")> Private Shared Function ShowWindow(ByVal handle As IntPtr, ByVal command As Integer) As Boolean
    End Function

End Class
