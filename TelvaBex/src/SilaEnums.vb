''' <summary>
''' وضع شاشة مكتب الجلسة التي يُحدَّد شكلها (ستايلها) من إعداداتها.
''' </summary>
Public Enum SilaDeskMode
	''' <summary>
	''' Numbering starts at 1, so 0, the value of an unassigned SilaDeskMode, matches no mode.
	''' Each member has an explicit number, so reordering lines does not change values.
	''' </summary>
	Sale = 1              ' مبيعات
	SaleReturn = 2        ' مرتجع مبيعات
	Collection = 3        ' تحصيل
	Payment = 4           ' دفع
	PurchaseInvoice = 5   ' مشتريات
	PurchaseReturn = 6    ' مرتجع مشتريات
	PurchaseQuotation = 7 ' عرض سعر مشتريات
	PurchaseOrder = 8     ' أمر شراء
	SaleQuotation = 9     ' عرض سعر مبيعات
	SupplyOrder = 10      ' أمر توريد
	StockTransfer = 11    ' تحويل مخزني
	StockIssue = 12       ' صرف مخزني
	StockReceipt = 13     ' استلام مخزني
	StockOpening = 14     ' رصيد أول المدة
	Journal = 15          ' قيد
	CustomerCard = 16     ' بطاقة عميل
	SupplierCard = 17     ' بطاقة مورد
	ItemCard = 18         ' بطاقة صنف
	CategoryCard = 19     ' بطاقة فئة
	CurrencyPurchase = 20 ' شراء عملة
	Voucher = 21          ' سند صرف او قبض
	StockCount = 22       ' جرد مخزني
	CashSettlement = 23   ' تسوية نقدية
	CardSettlement = 24   ' تسوية بطاقات آجلة
	ShiftOpen = 25        ' فتح وردية
	ShiftClose = 26       ' غلق وردية
	CurrencySale = 27     ' بيع عملة
	Transfer = 28         ' تحويل بنكي - تنزيل عميل
	ItemStocktake = 29     ' جرد صنف مخزوني
	Customer
	Supplier
End Enum

''' <summary>
''' وضع الاتصال في جلسة المستخدم (محلي أو اون لاين).
''' </summary>
Public Enum SilaConnectionMode
	Local = 0
	Online = 1
	Cloud
End Enum

''' <summary>
''' وضع عرض الشاشة الرئيسية المعتمد للمستخدم الحالي.
''' </summary>
Public Enum SilaMainShellMode
	Classic = 0
	Workspace = 1
End Enum

''' <summary>
''' أطار عرض الشاشة الرئيسية المتاح حاليًا.
''' </summary>
Public Enum SilaMainShellDisplayState
	PreLogin = 0
	Classic = 1
	Workspace = 2
	None
	Loading
	Hidden
	' The state of a main window that no sign-in has prepared (the coordinator shows it so before the login): PreLogin.
	Uninitialized = PreLogin
End Enum

''' <summary>
''' نوع الملف المدار داخل أرشيف المريض.
''' </summary>
Public Enum MedicalPatientFileKind
	Visits = 0
	Admissions = 1
	Invoices = 2
	Results = 3
	Attachments = 4
End Enum

Public Enum PatientClinicalFormFieldKind
	Text
	Memo
	[Date]
	Flag
	Doctor
	MdtForm
End Enum

Public Enum PatientClinicalFormKind
	DischargeSheet
	MdtTumorBoard
	CancerRegistry
End Enum

Public Enum MedicalSaveIntent
	SaveOnly = 0
	SaveAndComplete = 1
	Draft
	SaveDraft
	CompleteVisit
End Enum

Public Enum SilaArchiveStorageKind
	Document = 0
	General = 1
	Source
	ServiceRecord
End Enum

''' <summary>
''' صلاحيات إعلامية لمستوى مجلد الأرشيف.
''' القرار الفعلي قبل الكتابة يكون من طبقة الخدمة عبر العضوية الصريحة.
''' </summary>
<Flags>
Public Enum SilaArchiveFolderRights
	None = 0
	View = 1
	Add = 2
	Edit = 4
	Delete = 8
	Export = 16
	Manage = 32
	All = View Or Add Or Edit Or Delete Or Export Or Manage
End Enum

''' <summary>
''' Backed by Byte, so values must stay within 0 to 255.
''' </summary>
Public Enum SilaDocumentClassificationLevel As Byte
	Normal = 0
	Confidential = 1
	TopSecret = 2
End Enum

Public Enum SilaBackupKind
	Daily = 1
	Interval = 2
End Enum


Public Enum SilaBranchCard
	Account = 0
	Item = 1
End Enum
''' <summary>
''' There are no explicit values, so SaleInvoice is 0 and each line adds one, up to
''' ManufacturingSpecs at 23. Inserting a member mid-list shifts every later number.
''' </summary>
Public Enum SilaOpenWindowDocumentType
	SaleInvoice
	ReturnSale
	PurchaseInvoice
	ReturnPurchase
	PurchaseQuotation
	PurchaseOrder
	SaleQuotation
	SupplyOrder
	StockTransfer
	StockReceipt
	StockIssue
	StockOpening
	Journal
	FinancialVoucher
	ExpenseVoucher
	IncomeVoucher
	CurrencyPurchase
	CurrencySale
	StockCount
	ItemStocktake
	BundlePacking
	BundleUnpacking
	ManufacturingWorkOrder
	ManufacturingSpecs
End Enum

''' <summary>
''' Recorded is 1 and the rest follow as 2 to 5, so 0 is not a member.
''' </summary>
Public Enum SilaDocumentLinkOutcome
	Recorded = 1
	WorkflowOff
	Refused
	NothingToRecord
	Removed
End Enum

Public Enum SilaDocumentLinkKind As Byte
	Fulfil = 1
	Bill = 2
	OrderFromRequest = 3
	Produce = 4
End Enum

Public Enum SilaFatoraOrderPathStatus As Byte
	Received = 1
	UnderReview = 2
	Confirmed = 3
	Delivered = 4
End Enum

''' <summary>
''' Changed is 1, then NoChange 2 through StateConflict 8.
''' </summary>
Public Enum SilaFatoraOrderPathChangeOutcome
	Changed = 1
	NoChange
	NotFound
	UnsupportedDocument
	PermissionDenied
	DeletedDocument
	InvalidStatus
	StateConflict
End Enum

Public Enum SilaFatoraOrderPathLinkOutcome
	''' <summary>
	''' Linked is 1, then NoChange 2 through TargetAlreadyLinked 7.
	''' </summary>
	Linked = 1
	NoChange
	SourceNotFound
	TargetNotFound
	SourceHasNoPath
	UnsupportedDocument
	TargetAlreadyLinked
End Enum

''' <summary>
''' مصدر مساهمة الحساب داخل كروت الملخص التحليلي.
''' </summary>
Public Enum SilaAccountClassSource
	None = 0
	Manual = 1
	StaticRoot = 2
	SheetRoot = 3
	FinancialMap = 4
	SubLedger = 5
	ChartNumber = 6
	Ancestor = 7
	Keyword = 8
	TreeType = 9
End Enum
''' <summary>
''' Reachable is the implicit 0, so an unassigned probe result reads as Reachable.
''' </summary>
Public Enum SilaBranchProbeResult
	Reachable   ' الفرع متاح
	Denied      ' الفرع يرفض
	Unreachable ' الفرع غير متاح
	Online
End Enum
''' <summary>
''' عملية التحديث اللي نفذها العميل مع الفرع
''' </summary>
Public Enum SilaBranchRefreshTrigger
	''' <summary>
	''' None is the implicit 0, so an unassigned trigger reads as None.
	''' </summary>
	None
	Nightly
	Returned 'العميل عاد بعد غياب
	Periodic 'فترة
	OnDemand 'امر مباشر
End Enum

Public Enum SilaBranchHeader
	Invoice = 0
	Receipt = 1
	Journal = 2
	FinancialVoucher = 3
End Enum

Public Enum SilaBranchSeedCode
	Ok = 0
	Failed = 1
	NotSilaBackup = 2
	PlainBackup = 3
	NewerSqlServer = 4
	SchemaNewer = 5
	OlderBackup = 6
	OtherCompany = 7
	OtherBranch = 8
	PendingDocuments = 9
	SessionsOpen = 10
	SessionsUnknown = 11
	NotBranchDatabase = 12
	AlreadyBranch = 13
	NameTaken = 14
	RegistryMismatch = 15
	NoDiskSpace = 16
	Missing
	Ahead
	Incompatible
End Enum


''' <summary>
''' Saved is the implicit 0, so an unassigned SilaDeskSaveStatus reads as Saved.
''' </summary>
Public Enum SilaDeskSaveStatus
	Saved
	NeedsConfirm
	Refused
	Stopped
	Failed
End Enum

''' <summary>
''' نتيجة فتح شاشة المكتب بسنابشوت موجود
''' </summary>
Public Enum SilaDeskOpenStatus
	''' <summary>
	''' Ok is the implicit 0.
	''' </summary>
	Ok
	NoSnapshot
	StoreUnavailable
	Ready
End Enum

''' <summary>
''' مرحلة حفظ فاتورة
''' </summary>
Public Enum SilaInvoiceApprovalState
	''' <summary>
	''' Pending is the implicit 0, so an unassigned state reads as Pending.
	''' </summary>
	Pending
	Succeeded
	Failed
End Enum

Public Enum SilaDocumentHistoryStamps
	None
	Invoice
	Receipt
	Journal
	FinancialVoucher
End Enum


''' <summary>
''' رصيد العميل مدين ولا دائن
''' </summary>
Public Enum SilaCustomerBalanceNature
	''' <summary>
	''' Debit is 0 and Zero is 2, so an unassigned balance nature reads as Debit, not Zero.
	''' </summary>
	Debit
	Credit
	Zero
End Enum






''' <summary>حالة منح الترخيص المقيدة.</summary>
Public Enum LicenseKind
	''' <summary>
	''' Starts at 1, so 0 is not a license kind.
	''' </summary>
	Unknown = 0
	Perpetual = 1
	Trial = 2
	Subscription = 3
End Enum

Public Enum LicenseDecisionReason
	None = 0
	ExpiringSoon = 1
	Expired = 2
	OnlineCheckRequired = 3
	ClockRollbackDetected = 4
	MissingExpiration = 5
	UnsupportedLicenseKind = 6
	Valid
	NotLicensed
End Enum

Public Enum SilaLicenseRoute
	NoCompany = 0
	Unknown = 1
	Legacy = 2
	Grouped = 3  ' مسار الترخيص المجمع
	None
End Enum

''' <summary>
''' شريحية التوجيه , العملية تمشي قبل اي منطق
''' </summary>
Public Enum SilaGroupedOperation
	Describe = 0          'وصف
	Activate = 1          ' تفعيل
	DeviceLease = 2       'حجز جهاز
	ResourceLease = 3     'حجز مورد محلي
	StopDevice = 4
	Discovery
	ResolveDevice
End Enum


''' <summary>
''' نتيجة النهائية للشريحة
''' </summary>
Public Enum SilaGroupedOutcome
	Grouped = 0            ' مجموعه
	Ungrouped = 1          'غير مجموعه
	DeviceLease = 2        'جهاز محجوز
	ResourceLease = 3      ' مورد محلي محجوز
	Denied = 4             'مرفوضه
	TransportUnavailable = 5 ' انقطاع الاتصال
	ServerRejected = 6
	InvalidResponse = 7
	Standalone
End Enum

''' <summary>
''' العملية أخذت علي اي مستوي من الاستحقاق
''' </summary>
Public Enum SilaGroupedDenialScope
	None = 0
	Agreement = 1 ' إتفاقية
	Device = 2   ' جهاز
	Business = 3   ' فرع
	Resource = 4   ' مورد محلي
	Feature
End Enum

''' <summary>حالة ربط الشركة المحلية بالإتفاقية المجموعة.</summary>
Friend Enum SilaCompanyLinkStatus
	Online = 0
	Suspect = 1 ' مشكوك فيها
	Lost = 2
End Enum

''' <summary>
''' فشل ربط الشركة بالاتفاقية
''' </summary>
Public Enum SilaGroupedSavedBindingStatus
	Bound = 0
	MissingBinding = 1
	AmbiguousBinding = 2 ' لبس في الربط
	StateUnavailable = 3 'بيانات غير جاهزة
	Selected
End Enum

Public Enum SilaLicenseAuthorityKind
	''' <summary>
	''' Active is 0, so an unassigned SilaLicenseAuthorityKind reads as Active.
	''' </summary>
	Active = 0            ' فعال
	AuthoritativeStop = 1 ' (إيقاف الترخيص)
	Inconclusive = 2      ' نتيجة غير حاسمة
	Unavailable = 3
	Authoritative
	Cloud
	ServerDenied
End Enum
''' <summary>
''' لكل نوع من الإيقاف مسار خاص في العميل
''' </summary>
Public Enum SilaLicenseStopScope
	None = 0
	License = 1
	Device = 2
End Enum

Public Enum SilaLicenseRefreshMode
	Startup = 0 ' تشغيل العميل
	Manual = 1 'ضغط لزر
End Enum

Public Enum SilaLicenseRefreshStatus
	''' <summary>
	''' Brackets let a member share a keyword's name, since Error is a Visual Basic keyword.
	''' </summary>
	[Success] = 0              ' الترخيص محدث 
	NoInternet = 1             ' لا  يوجد اتصال
	ServerUnavailable = 2
	InvalidLicenseConfirmed = 3 ' ترخيص غير صالح
	Unchanged = 4              ' ترخيص قديم لسه مقبول
	[Error] = 5
	Inconclusive = 6           ' نتيجه غير متسقة
	Refreshed
	Updated
	Healthy
	Revoked
	Denied
End Enum


''' <summary>
''' أوضاع طباعة شاشة بطاقة الصنف المصورة.
''' </summary>
Public Enum SilaItemJardMemoPrintMode
	Memo
	CountSheet
	Standard
End Enum

''' <summary>
''' نتائج تحقق قيود الأكواد.
''' </summary>
Public Enum SilaItemCodeValidationStatus
	''' <summary>
	''' Undefined takes 0, so an unset result reads as Undefined rather than Valid.
	''' </summary>
	Undefined
	Valid
	Required
	TooLong
	Duplicate
End Enum

''' <summary>
''' نتائج تحقق تسلسل الأكواد قبل توليد الكود الجديد.
''' </summary>
Public Enum SilaItemCodeSeriesValidationStatus
	''' <summary>
	''' Here too Undefined is 0 and Valid is 1.
	''' </summary>
	Undefined
	Valid
	DigitCountInvalid
	NextNumberInvalid
	CodeTooLong
End Enum

''' <summary>
''' نتائج تحقق عناصر استدعاء الصنف في التفاصيل.
''' </summary>
Public Enum SilaItemSelectionValidationStatus
	Undefined
	Valid
	CategoryInactive
End Enum

''' <summary>
''' نتائج حفظ الصنف بعد تنفيذ كود التحرك الحصري.
''' </summary>
Public Enum SilaItemMasterSaveStatus
	''' <summary>
	''' Undefined is 0, Success 1, and Protected the last at 6.
	''' </summary>
	Undefined
	Success
	ValidationFailed
	NotFound
	DuplicateCode
	DuplicateName
	''' <summary>
	''' The brackets escape the keyword Protected.
	''' </summary>
	[Protected]
End Enum


' ═════════════════════════════════════════════════════════════
'  الموارد المحلية، الانتشار، إدارة الجهاز وشاشة رئيسية محلية مفتوحة.
' ═════════════════════════════════════════════════════════════
Public Enum SilaLocalEngineKind
	NeedsInstall = 0
	LocalDb = 1
	ExistingInstance = 2
End Enum

Public Enum SilaLocalEngineCode
	''' <summary>
	''' Ok is 0, then Cancelled 1 through NotStarted 10.
	''' </summary>
	Ok = 0
	Cancelled
	NotInstalled
	ToolMissing
	ToolFailed
	ToolTimeout
	ConnectFailed
	VerifyFailed
	RefusedName
	Failed
	NotStarted
End Enum

''' <summary>
''' Installed is 0 and the rest count up without explicit numbers to InstalledNotReady at 22.
''' Adding a code before the end renumbers everything after it.
''' </summary>
Public Enum SilaLocalEngineInstallCode
	Installed = 0
	InstalledRebootRequired
	AlreadyInstalled
	NotPublished
	DescriptorInvalid
	InsecureUrl
	HostNotTrusted
	OsNotSupported
	Offline
	DownloadFailed
	TooLarge
	SizeMismatch
	HashMismatch
	SignatureInvalid
	SignerNotMicrosoft
	NotLocalDbPackage
	ConsentDeclined
	InstallBusy
	InstallFailed
	InstallTimeout
	Cancelled
	Failed
	InstalledNotReady
	SizeMissing
	SizeExceeded
End Enum

Friend Enum LocalEngineDownloadStatus
	Ok = 0
	Offline = 1
	HostNotTrusted = 2
	TooLarge = 3
	HttpError = 4
	Interrupted = 5
	Cancelled = 6
	Saved
End Enum

Public Enum SilaLocalLicenseInitializationStatus
	Ready = 0
	ActivationRequired
	InvalidOrExpired
	LoadFailed
	AuthoritativeStop
	DeviceMismatch
	DeviceVerificationRequired
	DeviceUnavailable
	Initialized
	Activated
	NotActivated
	Denied
	ActivationReset
	LocalDataUnreadable
	OnlineCheckRequired
End Enum
Public Enum SilaDeviceBindingStatus
	Matched = 0
	Mismatch
	Unavailable
	VerificationRequired
	Mixed
	MissingDevice
End Enum


Public Enum SilaCompanyStartupIdentityStatus
	LegacySchemaAbsent
	LegacyIdentityUnassigned
	EstablishedIdentity
	CompanyIdentityAvailable
	LegacyBinding
	NoBusinessWrites
End Enum


Public Enum SilaMainDeviceHeartbeatResult
	Renewed
	Lost
	Yielded
	Unavailable
End Enum

Public Enum SilaActivationSupportRoute
	None
	CentralSupport
	RustDesk
End Enum

' ═════════════════════════════════════════════════════════════
'  واتساب: أنواع المهام والمرفقات والحصة المحلية.
' ═════════════════════════════════════════════════════════════
Public Enum SilaWhatsAppJobType
	Text
	Image
	Document
End Enum

Public Enum SilaWhatsAppProviderErrorKind
	Network
	Timeout
	MalformedResponse
	RequestRejected
	SessionNotFound
	SessionUnauthorized
	SessionFailed
	Cancelled
	RateLimited
	TemporaryServerUnavailable
	Unexpected
End Enum

Public Enum SilaWhatsAppAttachmentLifecycleState
	None
	Retained
	PendingCleanup
	Purged
	CleanupRequired
End Enum

Public Enum SilaWhatsAppRiskEventType
	SessionStarting
	SessionWorking
	Challenge
	Rejected
	Contact
	RecoveryWorking
	SessionUnsupported
	SessionClosed
End Enum

Public Enum SilaWhatsAppSessionReferenceKind
	ManagedLocal
	AdoptedGlobal
End Enum


''' <summary>
''' طريقة طباعة الملصق
''' </summary>
Public Enum LabLabelPrintMode
	Preview
	Direct
	SilentPrintDialog
End Enum
Public Enum SilaImportNewValueKind
	''' <summary>
	''' Category is 1, then ItemGroup 2 through Account 5.
	''' </summary>
	Category = 1
	ItemGroup
	ItemClassification
	Item
	Account
End Enum
''' <summary>
''' An explicit Integer base, with values from 0 to 6.
''' </summary>
Public Enum SilaImportRowStatus As Integer
	Pending = 0
	Valid = 1
	Warning = 2
	[Error] = 3
	Skipped = 4
	Saved = 5
	Failed = 6
	Created
End Enum

''' <summary>
''' No explicit values, so Text is 0 and YesNo is 4.
''' </summary>
Public Enum SilaImportColumnType
Text
[Decimal]
[Integer]
[Date]
YesNo
End Enum

Public Enum SilaImportEditKind
''' <summary>
''' Paste is 1, then Fill 2 through RemoveRows 6.
''' </summary>
Paste = 1
Fill
Clear
[Edit]
AddRows
RemoveRows
End Enum
Public Enum SilaManufacturingDemandMode
NetSelectedSales = 0
StockShortage = 1
TillDate
End Enum

Public Enum SilaManufacturingReviewReason
MissingHistoricalIncomingCost = 1
ServiceMaterialExpenseOrigin = 2
MissingCostJournal = 3
AmbiguousCostJournalBinding = 4
MissingHistoricalCountBinding = 5
End Enum
Public Enum LabSampleKeyKind
None
Daily
DayNumber
Legacy
Text
RequestTube
Insufficient
End Enum
Friend Enum LabGuidanceKind
Normal
Success
Warning
Danger
Info
Information
Neutral
[Error]
Failure
Published
Sample
End Enum

Public Enum SilaFinancialReadState
Complete
Unavailable
Denied
End Enum

Public Enum SilaAccountCardsAnalysisDimension
BusinessClassification
AccountType
AccountGroup
End Enum

Public Enum SilaInventoryMovementDirectionKind
Unknown = 0
Incoming = 1
Outgoing = 2
Mixed = 3
Excluded = 4
End Enum

Public Enum SilaInventoryAnalysisDimension
IncomingOutgoingDaily
MovementCountDaily
ByStore
ByDocumentType
TopMovingItems
StockStatus
StockValueByStore
End Enum

Public Enum SilaAgentToolKind
ReadOnlyTool = 0
ConfirmRequired = 1
Admin = 2
End Enum

Public Enum SilaAiChatRole
User = 0
Assistant = 1
Tool = 2
End Enum

Public Enum SilaCompanyRegistryLoadFailureKind
None = 0
TransientConnection = 1
StorageUnavailable = 2
General = 3
RegistryAbsent = 4
RegistryTableMissing = 5
End Enum

Public Enum SilaFiscalDatabaseState
Active = 1
ArchivedLocked = 2
ArchivedReopened = 3
End Enum

Public Enum SilaFiscalYearClosingMode
SeparateDatabase = 1
SameDatabase = 2
ZeroOnly = 3
End Enum

Public Enum SilaFiscalYearOpeningMode
Unspecified = 0
LegacyCardBalances = 1
OpeningJournalOnly = 2
OpeningJournalAndInventory = 3
End Enum

Public Enum SilaFiscalYearClosingRunStatus
Analyzed = 1
BackedUp = 2
ArchiveCreated = 3
ArchiveClosed = 4
ActiveInitialized = 5
Verified = 6
Completed = 7
Failed = 8
FailedSafeToRetry
End Enum

Public Enum SilaFiscalYearClosingStepKind
Passed = 0
Accounting = 1
HardBlocker = 2
Warning
[Error]
End Enum

Public Enum SilaFiscalYearClosingActionInputKind
ResumeRun = 1
ReopenArchive = 2
BuildPriorYearAdjustment = 3
PostPriorYearAdjustment = 4
End Enum

Public Enum SilaMarblePrintMode
CustomerInvoice = 0
ServicesInvoice = 1
OperationTicket = 2
InternalWorkerPay = 3
SketchWorkOrder = 4
Commercial
Detailed
Customer
Internal
WithPrice
NoPrice
End Enum

Public Enum SilaMarbleCatalogOutcome
Saved = 0
Deleted = 1
DisabledInUse = 2
NothingChanged = 3
End Enum

Public Enum SilaMarbleRateKind
Value = 0
Percent = 1
Amount
PerUnit
FromInvoice
End Enum

Public Enum SilaMarbleSketchTool
SelectShape = 0
Line = 1
Dimension = 2
Text = 3
Rectangle = 4
Ellipse = 5
Corner = 6
FreeDraw = 7
End Enum


Public Enum SilaMarbleSketchLabelMode
Inline = 0
Numbered = 1
End Enum
''' <summary>
''' Each edge is a single bit. LengthOne Or WidthOne is 5, all four edges give 15, and None means no
''' edge.
''' </summary>
<Flags>
Public Enum SilaMarbleEdges
None = 0
LengthOne = 1
LengthTwo = 2
WidthOne = 4
WidthTwo = 8
AllEdges = LengthOne Or LengthTwo Or WidthOne Or WidthTwo
End Enum
Public Enum SilaItemMasterMigrationStatus
Pending = 0
Migrated = 1
Skipped = 2
Failed = 3
End Enum

Public Enum SilaItemMasterMigrationStartupStatus
Succeeded = 0
AlreadyApplied = 1
DeferredForSessions = 2
Failed = 3
DeferredPackageValidation = 4
' A successful update, and a new company's final schema, are Succeeded (the sign-in reads Succeeded; the startup decision reads Updated).
Updated = Succeeded
Migrated = Succeeded
End Enum

Public Enum SilaItemIdentifierResolutionStatus
NoMatch = 0
CodeMatch = 1
HistoricalNumberMatch = 2
Ambiguous = 3
End Enum

Public Enum SilaItemCreationStatus
''' <summary>
''' Undefined = 0 keeps an unset creation status apart from Success.
''' </summary>
Undefined = 0
Success = 1
ValidationFailed = 2
DuplicateItemCode = 3
MasterNotFound = 4
MasterInactive = 5
MasterAmbiguous = 6
MasterMismatch = 7
Failed = 8
End Enum

Public Enum SilaCashFlowActivityCode 
Unclassified = 0
CashEquivalent = 1
Operating = 2
Investing = 3
Financing = 4
ExchangeEffect = 5
End Enum

Public Enum SilaInvoiceExpenseAllocationMode 
ByValue = 0
ByBaseQuantity = 1
ByPercentage = 2
ByPrice
ByCurrentUnit
Relative
End Enum

''' <summary>
''' A value type, so a new instance has Width and Height at 0 and Maximized False. Assigning it
''' copies all three fields.
''' </summary>
Friend Structure SilaInvoiceWindowChoice
Public Width As Integer
Public Height As Integer
Public Maximized As Boolean
End Structure

Public Enum SilaFinancialPeriodKind 
Annual = 1
Interim = 2
End Enum

Public Enum SilaFinancialIssueStatus 
Prepared = 1
Approved = 2
Superseded = 3
Imported = 4
Draft
Revised
End Enum
Friend Enum SilaFinalAccountsSide 
Debit = 0
Credit = 1
End Enum

Friend Enum SilaFinalAccountsLineKind 
Account = 0
InventoryOpening = 1
InventoryClosing = 2
GrossProfit = 3
NetProfit = 4
BalanceDifference = 5
OperatingDetail = 6
RoundingDifference = 7
End Enum

Friend Enum SilaFinalAccountsStatement 
Trading = 0
ProfitAndLoss = 1
BalanceSheet = 2
Operating = 3
IncomeSummary = 4
End Enum
''' <summary>
''' Explicit values run from 0 to 14 without gaps.
''' </summary>
Friend Enum SilaFinalAccountsRead 
ClosingInventory = 0
OpeningInventory = 1
OpeningInventoryJournal = 2
OpeningInventoryName = 3
OpeningInventoryBooked = 4
OpeningInventoryDocs = 5
Trading = 6
ProfitAndLoss = 7
BalanceSheet = 8
OperatingBalance = 9
OperatingOpening = 10
OperatingMovement = 11
OperatingCurrent = 12
AccountCatalog = 13
BalanceAccounts = 14
End Enum

Public Enum SilaFinancialReportingProfile 
Sme2015 = 1
Sme2025 = 2
FullIas1 = 3
FullIfrs18 = 4
End Enum
