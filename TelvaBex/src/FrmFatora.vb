' Holds the fields of the FrmFatora form, a DevExpress XtraForm: the designer's controls for the
' entry bar, side rail, tip panel and order-workflow strip, Arabic notices shown to the user, and
' the state the form keeps between events. Most of that state is grouped by a name prefix, for
' example window placement, invoice expenses, manufacturing batch and revision, entry-row layout,
' totals, journal saves, type-ahead input and the order strip. Many groups keep a value together
' with the invoice ID, sheet and connection string it was read for, plus version counters and
' pending, busy or failed flags. The class also keeps an HttpClient, a Windows Media Player
' object, and a SendMessage import with the WM_SETREDRAW message number.
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading
Imports System.Text.Json
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Popup
Imports ZaldaTor.Core
Imports TwainDotNet
Imports WMPLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Arabic notice: the lines were copied but some marble details could not be, so the user must
    ''' enter them under «Measurements and Workmanship» before approval.
    ''' </summary>
    Private Const MarbleCopyPartialNotice As String =
        "نُسخت البنود، وتعذر نسخ بعض تفاصيل الرخام؛ أدخلها من «المقاسات والمصنعيات» قبل الاعتماد."
    ''' <summary>
    ''' Arabic notice: the lines were copied without marble details because this book does not use
    ''' marble measurements.
    ''' </summary>
    Private Const MarbleCopyNotSupportedNotice As String =
        "نُسخت البنود دون تفاصيل الرخام؛ هذا الدفتر لا يستخدم مقاسات الرخام."
    ''' <summary>
    ''' Arabic notice: the return reflects the technicians' wages, so anything that is not
    ''' refundable should be deleted before approval.
    ''' </summary>
    Private Const MarbleCopyReturnNotice As String =
        "المردود يعكس أجور الفنيين؛ احذف ما لا يُسترد قبل الاعتماد."

    ''' <summary>
    ''' Window placement state: the design-time size, an automatically computed size, and the last
    ''' size and maximized state that were applied. These are kept apart from the Boolean flags for
    ''' placement in progress, tracking and changes made by the user.
    ''' </summary>
    Private _windowDesignSize As System.Drawing.Size
    Private _windowAutoSize As System.Drawing.Size
    Private _windowPlacing As Boolean
    Private _windowTracking As Boolean
    Private _windowUserChanged As Boolean
    Private _windowSlotPos As Boolean
    Private _windowAppliedSize As System.Drawing.Size
    Private _windowAppliedMax As Boolean
    Private _invoiceNumberDisplay As IDisposable
    Private _expenseSplitter As System.Windows.Forms.Splitter
    Private _expenseGridAllocationPopup As PopupMenu
    Private _expensePresentationUpdating As Boolean
    ''' <summary>
    ''' The 96 suffix marks heights expressed at the 96-DPI baseline, which is Windows 100% scaling.
    ''' At 144 DPI, a stored 200 corresponds to 300 device pixels.
    ''' </summary>
    Private _expenseBaseTabHeight96 As Integer
    Private _expenseBasePanelHeight96 As Integer
    Private _expensePreferredHeight96 As Integer
    ''' <summary>
    ''' The context string records which layout a saved expense height belongs to, so that a height
    ''' stored for one context is kept apart from another.
    ''' </summary>
    Private _expenseHeightContext As String
    Private _expenseQaidLocked As Boolean
    ''' <summary>
    ''' This is a WinForms timer, so its Tick event runs on the UI thread and can touch the expense
    ''' tab's controls without marshalling.
    ''' </summary>
    Private _expenseHeightLayoutTimer As System.Windows.Forms.Timer
    Private _expenseMovementWidth As Integer
    Private _manufacturingProductsPage As XtraTabPage
    Private _manufacturingProductsUi As VelratoManufacturingProductsGridUi
    Private _manufacturingSourcesPanel As System.Windows.Forms.FlowLayoutPanel
    Private _manufacturingFinancialContextBound As Boolean
    Private _manufacturingBatchDocument As VelratoManufacturingBatchDocument
    ''' <summary>
    ''' Integer read version for manufacturing batch reads. It sits beside the pending and failed
    ''' flags and a failure text, which together describe the latest batch read.
    ''' </summary>
    Private _manufacturingBatchReadVersion As Integer
    Private _manufacturingBatchReadPending As Boolean
    Private _manufacturingBatchReadFailed As Boolean
    Private _manufacturingBatchUiMutating As Boolean
    Private _manufacturingBatchActionBusy As Boolean
    Private _manufacturingBatchHeaderCreating As Boolean
    Private _manufacturingBatchReadFailure As String
    Private _manufacturingPreferredHeight96 As Integer
    Private _manufacturingHeightContext As String
    Private _manufacturingHeightWasSaved As Boolean
    Private _manufacturingQuantityAutoApplying As Boolean
    Private _manufacturingExpiryEnabled As Boolean
    ''' <summary>
    ''' Memo of a permission-style setting: the cached Boolean, the key it was read for, and an
    ''' Integer tick recording when it was read.
    ''' </summary>
    Private _manufacturingExpiryEnabledKey As String
    Private _manufacturingExpiryEnabledTick As Integer
    Private _manufacturingEditPermission As Boolean
    Private _manufacturingEditPermissionKey As String
    Private _manufacturingEditPermissionTick As Integer
    ''' <summary>
    ''' 5000 milliseconds is five seconds.
    ''' </summary>
    Private Const ManufacturingSettingMemoMilliseconds As Integer = 5000
    ''' <summary>
    ''' 120000 milliseconds is two minutes.
    ''' </summary>
    Private Const ManufacturingEditPermissionStaleMilliseconds As Integer = 120000
    Private _manufacturingEditPermissionRefreshing As Boolean
    ''' <summary>
    ''' Quantity-acknowledge state: the line, invoice, sheet and connection it applies to, plus
    ''' flags for advancing, for an unchanged value and for restore-only handling.
    ''' </summary>
    Private _quantityAcknowledgeLineID As Long
    Private _quantityAcknowledgeAdvance As Boolean
    Private _quantityAcknowledgeUnchanged As Boolean
    Private _quantityAcknowledgeRestoreOnly As Boolean
    Private _quantityAcknowledgeInvoice As Long
    Private _quantityAcknowledgeSheet As Long
    Private _quantityAcknowledgeConnection As String
    Private _preserveBatchExpenseRead As Boolean
    ''' <summary>
    ''' Pending manufacturing revision. It is stored with the source, sheet, actor and connection it
    ''' belongs to, and with the child FrmFatora instance and that child's published ID.
    ''' </summary>
    Private _manufacturingRevisionPending As SilaManufacturingRevisionResult
    Private _manufacturingRevisionUnknown As Boolean
    Private _manufacturingRevisionSource As Long
    Private _manufacturingRevisionSheet As Long
    Private _manufacturingRevisionActor As Long
    Private _manufacturingRevisionConnection As String
    Private _manufacturingRevisionChild As FrmFatora
    Private _manufacturingRevisionPublishedChild As Long
    ''' <summary>
    ''' Pending manufacturing effect: the revision text, whether it is known, the posting result,
    ''' and the source, sheet, book, actor, approval and connection it is tied to.
    ''' </summary>
    Private _manufacturingEffectPendingRevision As String
    Private _manufacturingEffectPendingKnown As Boolean
    Private _manufacturingEffectPendingResult As VelratoInvoicePostingResult
    Private _manufacturingEffectPendingSource As Long
    Private _manufacturingEffectPendingSheet As Long
    Private _manufacturingEffectPendingBook As Long
    Private _manufacturingEffectPendingActor As Long
    Private _manufacturingEffectPendingApproved As Boolean
    Private _manufacturingEffectPendingConnection As String
    Private _manufacturingReviewRecipient As Long
    Private _manufacturingAutoCorrectionRequested As Boolean
    ''' <summary>
    ''' Invoice line-order state: the invoice and sheet it was read for, the form type, and flags
    ''' for ready, dirty, approved discard, reload needed and reading in progress.
    ''' </summary>
    Private _invoiceOrderInvoice As Long, _invoiceOrderSheet As Long
    Private _invoiceOrderFormType As Integer
    Private _invoiceOrderReady As Boolean, _invoiceOrderDirty As Boolean
    Private _invoiceOrderDiscardApproved As Boolean, _invoiceOrderNeedsReload As Boolean
    Private _invoiceOrderReading As Boolean

#Region "مصروفات الفاتورة"

    Private _expensePage As XtraTabPage
    Private _expenseEntry As SilaInvoiceExpenseGridUi
    Private _expenseMode As ComboBoxEdit
    Private _expenseAllocationMenu As BarSubItem
    ''' <summary>
    ''' The legacy-cost flags, total and source count describe a legacy cost value that coexists
    ''' with the expense grid. Each of the two version counters is kept apart from the general
    ''' expense version.
    ''' </summary>
    Private _expenseHiddenLegacyCost As Boolean
    Private _expenseLegacyCostVisible As Boolean
    Private _expenseFormType As Integer
    Private _expenseLegacyTotal As Decimal
    Private _expenseLegacySourceCount As Integer
    Private _expenseDirty As Boolean
    Private _expenseUpdating As Boolean
    Private _expenseReadPending As Boolean
    Private _expenseReadFailed As Boolean
    Private _expenseReportedReadFailure As String
    ''' <summary>
    ''' Integer version for expense reads. It sits beside the pending and failed flags and the last
    ''' reported failure text.
    ''' </summary>
    Private _expenseVersion As Integer
    Private _expenseLegacySourceVersion As Integer
    ''' <summary>
    ''' Grid columns kept so that the expense grid's percent, before, allocated and after columns
    ''' can be reached directly instead of being looked up by name.
    ''' </summary>
    Private _expenseColumnPercent As GridColumn
    Private _expenseColumnBefore As GridColumn
    Private _expenseColumnAllocated As GridColumn
    Private _expenseColumnAfter As GridColumn

#End Region

    ''' <summary>
    ''' Confirmed production quantity and item, with flags for a pending change and for an
    ''' application in progress.
    ''' </summary>
    Private _confirmedProductionQuantity As Decimal
    Private _confirmedProductionItem As Long
    Private _productionQuantityPending As Boolean
    Private _productionQuantityApplying As Boolean
    Private _integratedDocumentSaving As Boolean
    ''' <summary>
    ''' Document snapshot text, stored with the connection, invoice and sheet it was taken for.
    ''' </summary>
    Private _documentSnapshot As String
    Private _documentSnapshotConnection As String
    Private _documentSnapshotInvoice As Long
    Private _documentSnapshotSheet As Long
    Private _integratedSaveStage As String
    ''' <summary>
    ''' VB allows several variables in one declaration, so these three Booleans are separate flags.
    ''' </summary>
    Private _closingForOutage As Boolean, _interruptedEntry As Boolean, _entryAtOutage As Boolean
    Private _companyLostUtc As DateTime
    Private _activeInputBlock As InvoiceInputBlock
    ''' <summary>
    ''' Two branch leases are held: the current one, and one used while the invoice is opening.
    ''' </summary>
    Private _branchLease As SilaBranchInvoiceLease
    Private _openingBranchLease As SilaBranchInvoiceLease

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' In VB, WithEvents applies to every variable in the statement, so each control listed here
    ''' can be named in a Handles clause.
    ''' </summary>
    Friend WithEvents OrderWorkflowStrip As DevExpress.XtraEditors.PanelControl, OrderWorkflowLayout As System.Windows.Forms.TableLayoutPanel, EntryBar As System.Windows.Forms.FlowLayoutPanel, EntryRowHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CellItem As DevExpress.XtraEditors.PanelControl, CellUnit As DevExpress.XtraEditors.PanelControl, CellQty As DevExpress.XtraEditors.PanelControl, CellAdd As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LblDimCount As DevExpress.XtraEditors.LabelControl, LblDimHeight As DevExpress.XtraEditors.LabelControl, LblDimWidth As DevExpress.XtraEditors.LabelControl, LblDimLength As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarEntryRepeatItem As DevExpress.XtraBars.BarCheckItem, BarEntryNewBarcodeItem As DevExpress.XtraBars.BarButtonItem, PopupMenuEntryRow As DevExpress.XtraBars.PopupMenu
    ''' <summary>
    ''' These editor buttons are declared without WithEvents, so they cannot appear in a Handles
    ''' clause.
    ''' </summary>
    Friend EntryItemSearchButton As DevExpress.XtraEditors.Controls.EditorButton, EntryItemClearButton As DevExpress.XtraEditors.Controls.EditorButton, EntrySlahiaInputButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents PanelItemBoxHost As DevExpress.XtraEditors.PanelControl, PanelSidePanelRail As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSidePanelRail As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Declared without WithEvents, like the editor buttons above.
    ''' </summary>
    Friend SideFoldButton As DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton
    Friend WithEvents EntryTipPanel As DevExpress.XtraEditors.PanelControl, EntryTipLabel As DevExpress.XtraEditors.LabelControl, BtnEntryTipClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OrderWfFulfilBadge As DevExpress.XtraEditors.LabelControl, OrderWfBillBadge As DevExpress.XtraEditors.LabelControl, OrderWfStateBadge As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOrderWfConfirm As DevExpress.XtraEditors.SimpleButton, BtnOrderWfCreateFulfil As DevExpress.XtraEditors.SimpleButton, BtnOrderWfWorkOrder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfProduce As DevExpress.XtraEditors.SimpleButton, BtnOrderWfProduceList As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfPrice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfCreateBill As DevExpress.XtraEditors.SimpleButton, BtnOrderWfCreateOrder As DevExpress.XtraEditors.SimpleButton, BtnOrderWfQuotes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfFulfilList As DevExpress.XtraEditors.SimpleButton, BtnOrderWfBillList As DevExpress.XtraEditors.SimpleButton, BtnOrderWfOrdersList As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfSource As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfClose As DevExpress.XtraEditors.SimpleButton, BtnOrderWfReopen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' SilaSaveStatusBar is a form control declared WithEvents like the DevExpress controls around
    ''' it.
    ''' </summary>
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShiftID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colOrderWfFulfilled As DevExpress.XtraGrid.Columns.GridColumn, colOrderWfBilled As DevExpress.XtraGrid.Columns.GridColumn, colEntrySave As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarInvoiceOrderUp As DevExpress.XtraBars.BarButtonItem, BarInvoiceOrderDown As DevExpress.XtraBars.BarButtonItem, BarInvoiceOrderSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents colItemCurrName As DevExpress.XtraGrid.Columns.GridColumn, colItemCurrID As DevExpress.XtraGrid.Columns.GridColumn

    Private _statusInvoiceID As Long
    Private _statusInvoiceSheet As Long
    Private _statusInvoiceReadFailed As Boolean
    ''' <summary>
    ''' Staged sales posting, plus a read stamp, invoice, sheet and source text that identify the
    ''' read it came from.
    ''' </summary>
    Private _stagedSalesPosting As VelratoSalesInvoicePosting
    Private _salesReadStamp As String
    Private _salesReadInvoice As Long
    Private _salesReadSheet As Long
    Private _salesReadSource As String
    Private _activeSalesPostingContext As FatoraJournalContext
    Private _invoiceCommandsReady As Boolean
    Private _invoiceCommandsRefreshing As Boolean
    Private _atomicSalesPostingActive As Boolean
    Private _entryPlacementActive As Boolean
    Private _sidePanelFolded As Boolean
    Private _entryArranging As Boolean
    Private _entrySyncingRepeat As Boolean
    Private _sideFoldEvaluatedSheet As Long
    Private _entryGroupSarTip As String
    ''' <summary>
    ''' ReadOnly only fixes the dictionary reference. Its entries, keyed by editor instance, can
    ''' still be added and removed.
    ''' </summary>
    Private ReadOnly _entryBaseTips As Dictionary(Of DevExpress.XtraEditors.BaseEdit, String)
    Private _entryItemPrompt As String
    Private _cashierEntryPreviewSuppressed As Boolean
    Private _entryDisplayQueued As Boolean
    Private _entryTipTimer As System.Windows.Forms.Timer
    Private _railHot As Boolean
    Private _entrySlots As List(Of EntrySlot)
    Private _entryRowReady As Boolean
    Private _entryItemInBar As Boolean
    Private _entryLoadedBoxText As String
    Private _entryPlacing As Boolean
    Private _entryPlaceQueued As Boolean
    Private _entryRowHidden As Boolean
    Private _entryLastCount As Integer
    Private _entryRowTint As System.Drawing.Color
    Private _entryRowsArea As System.Drawing.Rectangle
    Private _entryItemSpansBarcode As Boolean
    Private _entryIndicatorRect As System.Drawing.Rectangle
    Private _entrySpanPainted As Boolean
    Private _entryItemEmpty As Boolean
    ''' <summary>
    ''' Width in pixels.
    ''' </summary>
    Private Const EntryLegacyIndicatorWidth As Integer = 28
    ''' <summary>
    ''' Layout version label stored as a plain string constant.
    ''' </summary>
    Private Const EntryLayoutVersion As String = "S-C1153"
    Private Const EntrySaveColumnWidth As Integer = 44
    Private _entryOldLayoutPending As Boolean
    Private _entryAnyLayoutRestored As Boolean
    Private _entryDefaultsDone As Boolean
    ''' <summary>
    ''' Created together with the form instance, so the list starts empty rather than as Nothing.
    ''' </summary>
    Private _entryDenied As New List(Of GridColumn)()
    Private _entryRescuing As Boolean
    Private _entryHeaderSignature As String
    ''' <summary>
    ''' Maps each entry-bar control to an Integer rank. The current and previous ranks are kept in
    ''' the two fields below.
    ''' </summary>
    Private _entryStopRanks As Dictionary(Of System.Windows.Forms.Control, Integer)
    Private _entryCurrentRank As Integer
    Private _entryPreviousRank As Integer
    Private _entryHopQueued As Boolean
    Private _entryBarcodeTimer As System.Windows.Forms.Timer
    Private _entryBarcodeReadId As Long
    ''' <summary>
    ''' ReadOnly dictionary keyed by a Long ID with String values. The entries can change, but the
    ''' dictionary object cannot be replaced.
    ''' </summary>
    Private ReadOnly _entryBarcodeMemo As Dictionary(Of Long, String)
    Private _entryPosItemWaiting As Boolean
    Private _entryPosTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Last known cell rectangles, keyed by grid column.
    ''' </summary>
    Private ReadOnly _entryLastCells As Dictionary(Of GridColumn, System.Drawing.Rectangle)
    ''' <summary>
    ''' An X coordinate of -30000 puts a control's left edge far outside its parent's visible client
    ''' area, which starts at 0.
    ''' </summary>
    Private Const EntryOffscreenX As Integer = -30000
    Private _entrySettingColumnsPending As Boolean
    Private _entryEnterPopupFrom As System.Windows.Forms.Control
    Private _entryKeyFilter As EntryKeyNoteFilter
    Private _entrySaveHiding As Boolean
    Private _entryItemFresh As Boolean
    Private _childRowFont As System.Drawing.Font
    Private _childRowFontBase As System.Drawing.Font
    ''' <summary>
    ''' System.Drawing.Font is IDisposable and holds a GDI+ font. Fonts collected here stay
    ''' reachable until they are disposed.
    ''' </summary>
    Private ReadOnly _childRowFontsToDispose As List(Of System.Drawing.Font)
    Private _entryFirstPlaced As Boolean
    Private _entryStateQueued As Boolean
    Private _entryGridLoadingCount As Integer
    Private _entryDeferredForGrid As Boolean
    ''' <summary>
    ''' Fit state per grid column. It is ReadOnly, so only its contents change.
    ''' </summary>
    Private ReadOnly _entryFit As Dictionary(Of GridColumn, EntryFitState)
    Private _entryScrollQueued As Boolean
    ''' <summary>
    ''' Extra width in pixels.
    ''' </summary>
    Private Const EntryMarbleGlyphExtraWidth As Integer = 28
    ''' <summary>
    ''' The cached bitmap is paired with a key string that identifies what it was drawn for.
    ''' </summary>
    Private _entryMarbleDimBitmap As System.Drawing.Bitmap
    Private _entryMarbleDimKey As String
    Private _entryRowNewRowAttempts As Integer
    ''' <summary>
    ''' Integer design width. The instance field _elasticDesignWidth below can hold a different
    ''' value at run time.
    ''' </summary>
    Private Const ElasticDesignWidth As Integer = 1013
    Private _elastic As VelratoInvoiceElasticLayout
    Private _elasticSpecs As List(Of VelratoInvoiceElasticLayout.Spec)
    Private _elasticReady As Boolean
    Private _elasticQueued As Boolean
    Private _elasticRunning As Boolean
    Private _elasticForce As Boolean
    Private _elasticLastTop As Integer
    ''' <summary>
    ''' An Integer depth rather than a Boolean lets holds nest: two nested holds give 2, and leaving
    ''' the inner one at 1 still leaves a hold in place.
    ''' </summary>
    Private _elasticHoldDepth As Integer
    Private _elasticDesignWidth As Integer
    ''' <summary>
    ''' Totals area state: its atoms, flags for busy, repeat, failed and relayout, the row height, a
    ''' key string, a hold count and a held-dirty flag.
    ''' </summary>
    Private _totalsAtoms As List(Of TotalsAtom)
    Private _totalsBusy As Boolean
    Private _totalsAgain As Boolean
    Private _totalsFailed As Boolean
    Private _totalsRelayout As Boolean
    Private _totalsRowHeight As Integer
    Private _totalsKey As String
    Private _totalsMarginHidden As Boolean
    Private _totalsHold As Integer
    Private _totalsHeldDirty As Boolean
    Private _totalsNetPt As Single
    Private _totalsCashNeed As Integer
    ''' <summary>
    ''' The keys are Single values compared exactly, so 12.0 and 12.000001 give two separate cached
    ''' fonts.
    ''' </summary>
    Private ReadOnly _totalsNetFonts As Dictionary(Of Single, System.Drawing.Font)
    Private _itemCountSyncing As Boolean
    ''' <summary>
    ''' Task(Of String) for a posting started for a new invoice.
    ''' </summary>
    Private _ledgeredPostingNewInvoiceTask As Task(Of String)
    ''' <summary>
    ''' Journal contexts keyed by Guid, so each entry has its own unique key.
    ''' </summary>
    Private ReadOnly _approveNoWaitDisplays As Dictionary(Of Guid, FatoraJournalContext)
    ''' <summary>
    ''' Shared, so a single scheduler value is held for every FrmFatora instance in the process
    ''' rather than one per form.
    ''' </summary>
    Private Shared _approveNoWaitUiScheduler As TaskScheduler
    Private _referenceRefused As Boolean
    Private _branchAccountBalance As SilaScopedAccountBalanceResult
    Private _branchBalanceRefreshVersion As Long
    Private _navigateWithoutWaitSplash As Boolean
    Private _branchBalanceHooksAttached As Boolean
    Private _branchBalanceTree As Long
    Private _branchBalanceDocumentVersion As Long
    Private _approveCheckTransient As Boolean
    Private _documentLabelForNoEdit As Boolean
    Private _approvalNotAllowedShown As Boolean
    Private InvoiceInitialLoadPending As Boolean
    ''' <summary>
    ''' Task(Of Boolean) for the initial invoice load. It is kept beside the pending flag.
    ''' </summary>
    Private InvoiceInitialLoadTask As Task(Of Boolean)
    Private _shiftPreparedForNextQaid As Boolean
    Private _shiftPreparedTick As Long
    Private _itemEntryShiftPrepared As Boolean
    Private _itemEntryShiftPreparedTick As Long
    Private _itemEntryShiftPreparedConnection As String
    Private _itemEntryHeaderInProgress As Boolean
    Private SelectedSheetName As Object
    ''' <summary>
    ''' Per-sheet settings stored as fields. The Long TreeID fields hold IDs, and the Integer fields
    ''' hold numeric options.
    ''' </summary>
    Private Sheet_StopFatoraQaid As Long
    Private Sheet_StopFatoraCostSale As Long
    Private Sheet_TreeID_AlKhasmAlMasmoh As Long
    Private Sheet_TreeID_TotalPay As Long
    Private Sheet_TreeID_MardodPay As Long
    Private Sheet_TreeID_TotalShra As Long
    Private Sheet_TreeID_AlKhasmAlMoktasab As Long
    Private Sheet_TreeID_MardodShra As Long
    Private Sheet_TreeID_Customer As Long
    Private Sheet_TreeID_Supplier As Long
    Private Sheet_TreeID_MandobMasrof As Long
    Private Sheet_TreeID_FatoraTree As Long
    Private Sheet_TreeID_FatoraTree2 As Long
    Private Sheet_TreeID_FatoraTreeMasrof As Long
    ''' <summary>
    ''' An array of Long roots, next to a single Long for a second root.
    ''' </summary>
    Private _explicitInvoiceAccountRoots As Long()
    Private _explicitSecondAccountRoot As Long
    Private Sheet_TreeID_CostSale As Long
    Private Sheet_TreeID_AlKhasmAlMoktasab1 As Long
    Private Sheet_Fatora_DeviceFix As String
    Private Sheet_FatoraAddSarNisba As String
    Private Sheet_FatoraSarType As Long
    Private Sheet_FatoraStoreID As Long
    Private _forceBookPicker As Boolean
    Private Sheet_BranchID As Long
    Private Sheet_FatoraEntajStoreID As Long
    Private Sheet_FatoraCurrID As Long
    Private Sheet_FatoraTreeCostID As Long
    Private Sheet_FatoraTreeID_Mandob As Long
    Private Sheet_FatoraMandobSarNisba As String
    Private Sheet_AllowFatoraItemGroupSheet As Long
    Private Sheet_Fatora_Hajez As Integer
    Private Sheet_FatoraBottomNote As String
    Private Sheet_StopFatoraHaraka As String
    Private Sheet_DocumentSing As String
    Private Sheet_Fatora_POS As Integer
    Private Sheet_NumberPrefix As String
    Private _fatoraNoteBounds As System.Drawing.Rectangle
    Private Sheet_Fatora_Masrof As Integer
    Private Sheet_StopAutoSelectUnity As Integer
    Private Sheet_StopUserHistory As Integer
    Private Sheet_FatoraNaqdyAjel As Integer
    Private Sheet_SkipSetItemOrHesabMelsavel As Integer
    Private Sheet_SkipCheackItemMelsavel As Integer
    Private Sheet_ShowCysarex As Integer
    Private Sheet_ChFatoraBarcode As Integer
    ''' <summary>
    ''' This is Public, unlike the other Sheet_ fields, so code outside the form can read and change
    ''' it.
    ''' </summary>
    Public Sheet_ChFatoraLiveEnter As Integer
    Private Sheet_NewAfterSave As Integer
    Private Sheet_PrintAfterSave As Integer
    Private Sheet_PrintFatoraDirect As Integer
    Private Sheet_ShowMaxUnityKmia As Integer
    Private Sheet_Fatora_Hotel As Integer
    Private Sheet_Fatora_Resturant As Integer
    Private Sheet_PaperType As Integer
    Private Sheet_ShowUserShortCutButton As Integer
    Private Sheet_ShowUserShortCutButtonLegacy As Integer
    Private Sheet_HideFatoraDetails As Integer
    Private Sheet_ShowSadadForm As Integer
    Private Sheet_PrintFatoraTaslem As Integer
    ''' <summary>
    ''' Search forms are held in fields so that each instance can be kept between uses.
    ''' </summary>
    Private _invoiceHelperTempFrmSearchItem As FrmSearchItem
    Private _invoiceHelperTempFrmSearchTree As FrmSearchTree
    Private _invoiceHelperTempFrmSearchTree_2 As FrmSearchTree
    Private _invoiceHelperTempFrmSearchFatora As FrmSearchFatora
    Private _invoiceHelperFrmSearchFatoraPayShra As FrmSearchFatora
    Private _invoiceHelperFrmSearchFatoraGarmetraPayShra As FrmSearchFatora
    Private TempUser_Khazena As Long
    Private _invoiceOriginalHeader As DataRow
    Private _invoiceOriginalHeaderSource As String
    Private _invoiceOriginalHeaderVersion As Long
    Private _shortcutDocumentVersion As Long
    Private _itemCostDisplayVersion As Long
    Private _invoiceProfitDisplayVersion As Long
    Private _unitSelectionActive As Boolean
    Private _pendingItemEntryTask As Task
    Private _itemEntryDispatchActive As Boolean
    Private _itemEntryGroupPriceEnabledAtStart As Boolean
    ''' <summary>
    ''' Type-ahead input is kept as a queue of completed strings and a StringBuilder for partial
    ''' text. Both are ReadOnly references with mutable contents.
    ''' </summary>
    Private ReadOnly _typeAheadBarcodes As Queue(Of String)
    Private ReadOnly _typeAheadBuffer As System.Text.StringBuilder
    Private _typeAheadDraining As Boolean
    ''' <summary>
    ''' A limit of 60.
    ''' </summary>
    Private Const TypeAheadBarcodeLimit As Integer = 60
    ''' <summary>
    ''' Starts with the control character U+0001, so it never equals a string made only of printable
    ''' characters. It is Friend so other types in the assembly can use the same text.
    ''' </summary>
    Friend Const TypeAheadSearchMarker As String = ChrW(1) & "SEARCH"
    ''' <summary>
    ''' Uses the same U+0001 prefix as the search marker and ends with a colon.
    ''' </summary>
    Friend Const TypeAheadItemMarker As String = ChrW(1) & "ITEM:"
    ''' <summary>
    ''' Type-ahead item context: the document version, document type, invoice ID and connection that
    ''' queued items belong to.
    ''' </summary>
    Private _typeAheadItemDocumentVersion As Long
    Private _typeAheadItemDocumentType As Long
    Private _typeAheadItemInvoiceID As Long
    Private _typeAheadItemConnection As String
    Private _itemSaveInFlight As Boolean
    Private _typeAheadKeyRepeat As Boolean
    Private _liveEntryCapture As Boolean
    Private _entryDialogOpen As Boolean
    Private _entryRejectedDuringOperation As Boolean
    Private _itemSaveAttemptedDuringOperation As Boolean
    Private _cashierShortcutOpeningNew As Boolean
    Private _cashierShortcutEntryActive As Boolean
    Private _cashierShortcutEntryRefused As Boolean
    Private _cashierShortcutEntryCommitted As Boolean
    Private _lastCashierEntryHint As Long
    Private _drainBridgeBlock As InvoiceInputBlock
    Private _drainBridgeCapture As Boolean
    Private _entryQueueLabelBase As String
    ''' <summary>
    ''' The queued cashier command is stored with the document version, company, sheet, invoice ID
    ''' and target control it was issued for.
    ''' </summary>
    Private _cashierQueueCommand As CashierQueueCommand
    Private _cashierCommandDocumentVersion As Long
    Private _cashierCommandCompany As String
    Private _cashierCommandSheet As Long
    Private _cashierCommandInvoiceId As Long
    Private _cashierCommandPressTarget As System.Windows.Forms.Control
    Private _invoiceEntryRequiresReopen As Boolean
    ''' <summary>
    ''' A CancellationTokenSource lets a pending invoice-entry read be cancelled through its token.
    ''' </summary>
    Private _invoiceEntryReadCancellation As CancellationTokenSource
    Private _invoiceEntryCompany As String
    Private _invoiceEntryTraceID As String
    Private _invoiceEntryReadCount As Integer
    Private _invoiceEntryWriteCount As Integer
    Private _openItemPickerAfterEntry As Boolean
    Private _openItemPickerAfterEntryText As String
    Private _purchaseItemCheckpointCommitted As Boolean
    Private _purchaseItemCheckpointOriginalWait As Integer
    ''' <summary>
    ''' Friend limit of six words.
    ''' </summary>
    Friend Const ItemEntrySearchMaxWords As Integer = 6
    ''' <summary>
    ''' Arabic message: the document is deleted and shown read-only, and it must be restored before
    ''' it can be edited.
    ''' </summary>
    Friend Const DeletedDocumentReadOnlyMessage As String = "هذا المستند محذوف ومعروض للقراءة فقط. لتعديله استرجعه أولًا."
    Private _pendingHeaderLineFix As List(Of String)
    Private _pendingLineStoreMove As Integer
    Private _pendingLineStoreMoveAllSql As String
    ''' <summary>
    ''' Two-trip entry state: an entry session, a zero-price mismatch flag, draft tools, a user
    ''' number and a flag for a pending grid reload.
    ''' </summary>
    Private _twoTripEntry As SilaInvoiceLineEntrySession
    Private _twoTripZeroPriceMismatch As Boolean
    Private _entryGapOperation As String
    Private _entryGapStart As Long
    Private _entryGapLast As Long
    Private _twoTripAuthority As SilaInvoiceDraftTools
    Private _twoTripUserNo As Long
    Private _twoTripNeedsGridReload As Boolean
    Private _giftSyncTouchedRows As Boolean
    Private _giftPlacementMoved As Boolean
    ''' <summary>
    ''' Shared, so once any FrmFatora instance sets this flag, every instance in the process sees
    ''' the same value.
    ''' </summary>
    Private Shared _giftLinkReady As Boolean
    Private is_Dirty As Boolean
    Private _isFatoraPrintRunning As Boolean
    Private IsSlahiaForm As Object
    Private _expiryEntryAddedHeight As Integer
    Private _expiryEntryFooterSpace As Double
    Private _expiryEntryLayoutReady As Boolean
    Private _expiryEntryLayoutBusy As Boolean
    ''' <summary>
    ''' These fields are typed As Object, so any value can be stored in them.
    ''' </summary>
    Private FormActiveControl As Object
    Private SkipEvent As Object
    Private SkipEventClearCysarex As Object
    Private myCulture As Object
    Private TempFatroaDT As DataTable
    Private FormLoadOk As Object
    Private DirtyEventsBound As Boolean
    Private MaxUnitCacheItemID As Long
    Private MaxUnitCacheUnitID As Long
    Private MaxUnitCacheUnitKmia As Decimal
    Private MaxUnitCacheDefaultUnitID As Long
    Private MaxUnitCacheUnitName As String
    Private MaxUnitCacheUnitsCount As Integer
    Private MaxUnitSyncLocked As Boolean
    Private FillGridRequestVersion As Integer
    ''' <summary>
    ''' The pending grid read state is kept beside an Integer version for grid fill requests.
    ''' </summary>
    Private PendingFatoraGridRead As FatoraGridReadState
    Private LastSerialSelectionKey As String
    Private SerialSelectionReloadRequired As Boolean
    Private SkipFatoraSummaryTextChanged As Boolean
    ''' <summary>
    ''' A depth counter rather than a flag, so programmatic updates can nest without the inner one
    ''' ending the outer one.
    ''' </summary>
    Private ProgrammaticUpdateDepth As Integer
    Private IsLoadingInvoice As Boolean
    Private IsBindingGrid As Boolean
    ''' <summary>
    ''' Windows Media Player COM object from WMPLib.
    ''' </summary>
    Private _invoiceEntrySoundPlayer As WMPLib.WindowsMediaPlayer
    Private _cashierRowSelectionInProgress As Boolean
    Private _itemImageViewLoader As VelratoItemImageViewLoader
    Private _invoiceItemImageRepository As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    ''' <summary>
    ''' Field name for an unbound grid column. It must not match a field in the bound data, or the
    ''' column would bind to that data instead.
    ''' </summary>
    Private Const InvoiceItemImageUnboundFieldName As String = "ItemImageDisplay"
    Private _invoiceItemImageAdjustQueued As Boolean
    ''' <summary>
    ''' Row height in pixels.
    ''' </summary>
    Private Const InvoiceMinimumRowHeight As Integer = 30
    Private _manufacturingCostPreviewQueued As Boolean
    ' Until the first grid fill there is nothing whose presentation could have failed.
    Friend _gridPresentationTask As Task(Of Boolean) = Task.FromResult(True)
    Private FillFatoraListGridVersion As Integer
    ''' <summary>
    ''' Starts as an already completed task, so awaiting it or continuing from it before any save is
    ''' chained goes ahead at once instead of meeting Nothing.
    ''' </summary>
    Private JournalSaveTail As Task = Task.CompletedTask
    ''' <summary>
    ''' Per-document journal state keyed by a document string: the save task, the latest request
    ''' number and the committed snapshot.
    ''' </summary>
    Private ReadOnly JournalSavesByDocument As Dictionary(Of String, Task(Of String))
    Private ReadOnly JournalRequestByDocument As Dictionary(Of String, Long)
    Private ReadOnly JournalCommittedSnapshots As Dictionary(Of String, String)
    Private PendingSaveQaidTask As Task(Of String)
    Private PendingSaveQaidFatoraID As Long
    Private PendingSaveQaidDocumentType As Long
    Private PendingSaveQaidConnectionString As String
    ''' <summary>
    ''' ReadOnly guarantees that every SyncLock on this object uses the same monitor for the whole
    ''' life of the form.
    ''' </summary>
    Private ReadOnly PendingSaveQaidLock As Object
    Private JournalSaveRequestVersion As Long
    Private _legacyPreviousApprovedSnapshot As String
    Private _invoicePrintReadContext As InvoicePrintReadContext
    Private _invoicePostingPreparing As Boolean
    Private _openLeaseFatoraId As Long
    Private _openLeaseSheet As Long
    Private _openLeaseSource As String
    Private _openLeaseTimer As System.Windows.Forms.Timer
    Private _invoiceOpeningWatch As Stopwatch
    Private _invoiceOpenedFromSpare As Boolean
    Private _openingRestaurantDrawerRead As Integer
    Private _cashierReceiptRetry As Boolean
    Private _cashierReceiptRetrySucceeded As Boolean
    Private _cashierReceiptFailureContext As InvoicePrintReadContext
    Private _samePriceSpreadRunning As Boolean
    Private _itemShortcutsLoadedSheetID As Long
    Private FastGridEditEnabled As Boolean
    Private FastGridEditWorking As Boolean
    Private FastGridEditPending As Boolean
    Private _fastGridUserEdited As Boolean
    Private _fastGridSaveWrote As Boolean
    ''' <summary>
    ''' The keys are Decimal, and Decimal equality is numeric, so 1.0 and 1.00 are the same key.
    ''' </summary>
    Private ReadOnly _fastGridRowReadPending As Dictionary(Of Decimal, Integer)
    Private FastGridEditRowHandle As Integer
    Private FastGridEditColumn As GridColumn
    Private FastGridEditOldValue As Object
    Private FastGridEditOldDisplayText As String
    Private FastGridEditIDNumber As String
    ''' <summary>
    ''' ReadOnly, so its value can only be set by an initializer or a constructor and is fixed once
    ''' construction ends.
    ''' </summary>
    Private ReadOnly _gridMoveFastPath As Boolean
    ''' <summary>
    ''' Nullable Boolean, so besides True and False it holds Nothing until it is first assigned.
    ''' </summary>
    Private _gridMoveSerialAccess As Boolean?
    Private _currSarfFixPosted As Boolean
    Private FastGridOldEditable As Boolean
    Private FastGridOldReadOnly As Boolean
    Private FastGridOldEditorShowMode As DevExpress.Utils.EditorShowMode
    ''' <summary>
    ''' These dictionaries are keyed by column name with the default ordinal comparer, so "Price"
    ''' and "price" would be different keys.
    ''' </summary>
    Private FastGridOldAllowEdit As New Dictionary(Of String, Boolean)()
    Private FastGridOldAllowFocus As New Dictionary(Of String, Boolean)()
    Private FastGridOldReadOnlyCol As New Dictionary(Of String, Boolean)()
    Private FastGridOldColumnEdit As New Dictionary(Of String, DevExpress.XtraEditors.Repository.RepositoryItem)()
    Private FastGridTextEditRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Private _fastGridEditorDoubleClickTick As Integer
    ''' <summary>
    ''' A limit of 200 rows.
    ''' </summary>
    Private Const GridMoveAutoRowHeightMaxRows As Integer = 200
    Private _itemCostReplayRunning As Boolean
    ''' <summary>
    ''' Arabic caption: re-balancing the cost of items.
    ''' </summary>
    Private Const ItemCostReplayCaption As String = "إعادة ترصيد تكلفة الأصناف"
    ''' <summary>
    ''' A single HttpClient field, so requests sent through it share one instance and its connection
    ''' pool.
    ''' </summary>
    Private client As HttpClient
    Private HA_URL As Object
    Private TOKEN As Object
    Private _completedNativeItemSaves As Long
    Private _admLinkTableReady As Boolean
    Private _admLinkShownInvoice As Long
    Private _admLinkSavedEnterNo As Long
    Private _ewaaDispenseSheetApplied As Long
    Private _ewaaInvoiceShown As Long
    Private _orderPathSnapshot As VelratoFatoraOrderPathSnapshot
    Private _orderPathUpdatingUi As Boolean
    Private _orderPathRefreshQueued As Boolean
    Private _storeManagedOrderPath As Boolean
    Private _orderPathRefreshInProgress As Boolean
    Private _orderPathRefreshVersion As Integer
    Private _orderPathHeaderWritePending As Boolean
    Private _orderPathHeaderKnownMissing As Boolean
    ''' <summary>
    ''' Starts at -1 instead of the Integer default of 0, so a value that has never been set differs
    ''' from a kind of 0.
    ''' </summary>
    Private _orderPathKind As Integer = -1
    ''' <summary>
    ''' Converted-target details: the target's sheet, record, book, sheet name, number and deleted
    ''' flag, plus a note ID and title.
    ''' </summary>
    Private _convertedTargetSheet As Long
    Private _convertedTargetFatora As Long
    Private _convertedTargetBook As Integer
    Private _convertedTargetSheetName As String
    Private _convertedTargetNumber As String
    Private _convertedTargetDeleted As Boolean
    Private _convertedNoteId As Long
    Private _convertedNoteTitle As String
    Private _convertedWatchReturn As Boolean
    ''' <summary>
    ''' The query reads DocumentType from both tables under different aliases: on TblFatora it is
    ''' the sheet ID used in the join, and on TblSheet it is returned as Book. The trailing space
    ''' lets a clause be appended directly.
    ''' </summary>
    Private Const TargetSelect As String = "SELECT f.DocumentType AS SheetID, s.DocumentType AS Book, s.SheetName, f.FatoraID, f.DocumentNo, f.Del FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType "
    Private _orderWfSnapshot As SilaOrderStripSnapshot
    ''' <summary>
    ''' Integer version for order-strip refreshes. It sits beside the queued and read-failed flags.
    ''' </summary>
    Private _orderWfVersion As Integer
    Private _orderWfRefreshQueued As Boolean
    Private _orderWfReadFailed As Boolean
    Private _orderWfLastState As String = String.Empty
    ''' <summary>
    ''' ID sets for price and quantity variances. Adding the same ID twice leaves a single entry.
    ''' </summary>
    Private ReadOnly _orderWfPriceVariance As HashSet(Of Long)
    Private ReadOnly _orderWfQtyVariance As HashSet(Of Long)
    Private _orderWfAwaiting As Boolean
    Private _orderWfStripLoading As Boolean
    ''' <summary>
    ''' A jagged array: each inner array is one group of strip buttons, and groups may have
    ''' different lengths.
    ''' </summary>
    Private _orderWfGroups As DevExpress.XtraEditors.SimpleButton()()
    Private _orderWfFrameInflate As Integer
    Private _arrangingOrderStrip As Boolean
    Private _orderWfVarianceReason As String
    Private _smartImportBatch As SmartImportBatchState

    ''' <summary>
    ''' Raised with RaiseEvent. The handler signature comes from the CrmHeaderSavedEventHandler
    ''' delegate.
    ''' </summary>
    Public Event CrmHeaderSaved As CrmHeaderSavedEventHandler

    ''' <summary>
    ''' Declare import of the Win32 SendMessage function from user32.dll, taking pointer-sized
    ''' wParam and lParam.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32.dll" (
        ByVal hWnd As IntPtr, ByVal msg As Integer,
        ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' WM_SETREDRAW: sending it with wParam 0 stops a window from repainting, and sending it with a
    ''' nonzero wParam allows repainting again.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11
End Class
