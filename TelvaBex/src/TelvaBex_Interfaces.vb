' Declares the contracts, with no implementation, that workspace modules, dashboards, shortcut
' storage and the WhatsApp outbox pipeline are written against, plus one enum that tags dashboard
' views. A dashboard view raises request events and creates a module context. Providers take that
' context and a CancellationToken and return snapshots, tables or movement pages, which the view's
' Bind members accept. In the WhatsApp outbox store, a worker first takes a lease for a device
' fingerprint and session and gets a token back. It passes that token when claiming a job, and
' each later job call passes the job's lease token and the status the caller expects.
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' بوابة الخروج من وضعية التحويل إلى مقالة بيع.
''' </summary>
Public Interface ISilaSaleConversionGateway
	''' <summary>
	''' Both members return Boolean, so a True from CanCancel does not let a caller assume that
	''' Cancel then succeeded; the result of Cancel has to be checked on its own.
	''' </summary>
	Function CanCancel() As Boolean
	Function Cancel() As Boolean
End Interface

''' <summary>
''' مهيئ نافذة الأصناف الحقيقي لتشغيل مودول بطاقات الأصناف داخل ملتقى الموديولات.
''' </summary>
Public Interface ISilaItemsWindowModuleHost
	''' <summary>
	''' Returns a Form instance rather than showing one, so placing and displaying it is left to the
	''' caller.
	''' </summary>
	Function CreateForm() As Form
End Interface


Public Interface ISilaWorkspaceActivatableModule
	Sub ActivateWorkspaceView()
End Interface

''' <summary>
''' وحدة داخلية تملك شاشة كاملة يجب استعادتها بدل إنشاء نسخة جديدة.
''' </summary>
Public Interface ISilaWorkspacePersistentViewModule
	''' <summary>
	''' Read-only, so a module reports whether it has a full view to restore but cannot be switched
	''' by the caller through this interface.
	''' </summary>
	ReadOnly Property HasPersistentView() As Boolean
End Interface

''' <summary>
''' وحدة داخلية يمكنها تحديث بياناتها عند العودة إلى الكرت.
''' </summary>
Public Interface ISilaWorkspaceRefreshableModule
	Sub RefreshWorkspaceData()
End Interface

''' <summary>
''' Activate and Deactivate come as a pair, CancelPendingLoads stops outstanding loads separately,
''' and CanEvict lets a container ask whether the module may be discarded before it does so.
''' </summary>
Public Interface ISilaWorkspaceModuleLifecycle
	Sub Activate()
	Sub Deactivate()
	Sub CancelPendingLoads()
	ReadOnly Property CanEvict() As Boolean
End Interface

Public Interface ISilaWorkspaceModuleRoot
	''' <summary>
	''' Read-write, so the definition can be assigned to the root after it is constructed.
	''' </summary>
	Property ModuleDefinition() As VelratoWorkspaceModuleDefinition
End Interface

''' <summary>
''' يقوده حراس الحساب الحاسبة لتعطيل الحوسبة عند عدم وجود عميل مفتوح.
''' </summary>
Public Interface ISilaCustomerAccountCalculationGate
	ReadOnly Property CanCalculate() As Boolean
End Interface


Public Interface ISilaWorkspacePagedModuleDashboardProvider
	''' <summary>
	''' Uses the same VelratoWorkspaceModuleDashboardContext type that
	''' ISilaWorkspaceDashboardView.CreateContext returns, so a view's context can be passed
	''' straight in.
	''' </summary>
	Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
End Interface

''' <summary>
''' Only the first four members are numbered, and the rest continue from there: CommandsOnly is 4,
''' SystemStatus 5, and so on up to AccountCards at 13. Unknown is 0, which is also the value of an
''' unassigned field of this type.
''' </summary>
Public Enum SilaWorkspaceDashboardViewKind
	Unknown = 0
	DueDate = 1
	Agreement = 2
	Branch = 3
	CommandsOnly
	SystemStatus
	Rooms
	Projects
	Hospital
	ForeignCurrency
	FixedAssets
	Payroll
	Branches
	AccountCards
End Enum

''' <summary>
''' Requests travel outward through the events, one of which carries a page index and another a
''' DataRow. Results come back in through BindSnapshot, BindMovementPage, SetLoading, SetAccessState
''' and ShowError, and the view declares no member that loads data itself.
''' </summary>
Public Interface ISilaWorkspaceDashboardView
	Event ReloadRequested()
	Event MovementReloadRequested()
	Event PageRequested(ByVal pageIndex As Integer)
	Event DetailRowRequested(ByVal row As DataRow)
	Event DrilldownChanged()

	ReadOnly Property ViewKind() As SilaWorkspaceDashboardViewKind
	Sub InitializeDashboard(ByVal title As String, ByVal accentColor As Color, ByVal canViewAmounts As Boolean)
	''' <summary>
	''' Builds the context from a module definition; the module providers' LoadAsync and
	''' LoadMovementPageAsync take this context type.
	''' </summary>
	Function CreateContext(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition) As VelratoWorkspaceModuleDashboardContext
	Sub BindSnapshot(ByVal snapshot As SilaWorkspaceModuleDashboardSnapshot)
	Sub BindMovementPage(ByVal page As VelratoWorkspaceMovementPage)
	''' <summary>
	''' The message is optional and defaults to Nothing, so a state can be set without any text.
	''' </summary>
	Sub SetAccessState(ByVal state As SilaWorkspaceDashboardAccessState, Optional ByVal message As String = Nothing)
	Sub SetLoading(ByVal isLoading As Boolean)
	Sub ShowError(ByVal message As String)
	Sub ClearError()
End Interface

''' <summary>
''' Every call except EnsureReadyAsync is scoped to a user number, and saves and removals return an
''' operation result object instead of a Boolean.
''' </summary>
Public Interface ISilaWorkspaceShortcutService
	Function EnsureReadyAsync() As Task(Of VelratoWorkspaceShortcutOperationResult)
	Function LoadAsync(ByVal userNo As Long) As Task(Of List(Of SilaWorkspaceShortcutDefinition))
	Function SaveAsync(ByVal userNo As Long, ByVal route As SilaWorkspaceRouteDescriptor) As Task(Of VelratoWorkspaceShortcutOperationResult)
	Function RemoveAsync(ByVal userNo As Long, ByVal targetKey As String) As Task(Of VelratoWorkspaceShortcutOperationResult)
	''' <summary>
	''' Takes the same target key strings that RemoveAsync uses, given in the order they should be
	''' stored.
	''' </summary>
	Function SaveOrderAsync(ByVal userNo As Long, ByVal orderedTargetKeys As IEnumerable(Of String)) As Task(Of VelratoWorkspaceShortcutOperationResult)
End Interface
''' <summary>
''' Takes SilaWorkspaceDashboardContext, while the module providers below take
''' VelratoWorkspaceModuleDashboardContext. These are separate types.
''' </summary>
Public Interface ISilaWorkspaceDashboardProvider
	Function LoadSheetsAsync(ByVal cancellationToken As CancellationToken) As Task(Of DataTable)
	Function LoadAnalyticsAsync(ByVal context As SilaWorkspaceDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
	Function LoadMovementPageAsync(ByVal context As SilaWorkspaceDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
	ReadOnly Property CanViewAmounts() As Boolean
End Interface
Public Interface ISilaWorkspaceModuleDashboardProvider
	ReadOnly Property ProviderKey() As String
	Function LoadAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
	ReadOnly Property CanViewAmounts() As Boolean
End Interface
''' <summary>
''' Splits dashboard loading into three calls (summary snapshot, alerts as a DataTable, and movement
''' page), each with its own cancellation token, and adds a Capabilities property alongside
''' CanViewAmounts.
''' </summary>
Public Interface ISilaWorkspaceDashboardProviderV3
	ReadOnly Property ProviderKey() As String
	Function LoadSummaryAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
	Function LoadAlertsAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of DataTable)
	Function LoadMovementPageAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
	ReadOnly Property CanViewAmounts() As Boolean
	ReadOnly Property Capabilities() As SilaWorkspaceDashboardCapabilities
End Interface
''' <summary>
''' Inherits the queue policy, so any runtime policy also has to answer CanEnqueue; userId is Long?
''' in both interfaces, which allows a call with no user.
''' </summary>
Public Interface ISilaWhatsAppRuntimeAuthorizationPolicy
	Inherits ISilaWhatsAppQueueAuthorizationPolicy
	Function CanProcessQueue(ByVal userId As Long?) As Boolean
End Interface
Public Interface ISilaWhatsAppQueueAuthorizationPolicy
	Function CanEnqueue(ByVal userId As Long?, ByVal sourceKind As String, ByVal sourceId As String) As Boolean
End Interface
Public Interface ISilaWhatsAppSourceDispatchGate
	Function SourceDispatchAllowed(ByVal outboxId As Long) As Boolean
End Interface
Public Interface ISilaWhatsAppSessionRecoveryGate
	Function IsRecoveryPending(ByVal sessionId As String) As Boolean
End Interface
Public Interface ISilaWhatsAppRandom
	''' <summary>
	''' The parameter names give an inclusive minimum and an exclusive maximum, the same convention
	''' as System.Random.Next(min, max).
	''' </summary>
	Function NextDelayMilliseconds(ByVal minimumInclusive As Integer, ByVal maximumExclusive As Integer) As Integer
End Interface
Public Interface ISilaWhatsAppQueueStore
	Function Enqueue(ByVal request As SilaWhatsAppEnqueueRequest) As SilaWhatsAppOutboxJob
	Function GetDevice(ByVal deviceFingerprint As String) As SilaWhatsAppDeviceConfiguration
	''' <summary>
	''' Returns the worker lease as a String token. RenewWorkerLease and ReleaseWorkerLease take
	''' that token back, and ClaimOne requires it as workerLeaseToken.
	''' </summary>
	Function TryAcquireWorkerLease(ByVal deviceFingerprint As String, ByVal sessionId As String, ByVal owner As String, ByVal nowUtc As DateTime, ByVal expiresUtc As DateTime) As String
	Function RenewWorkerLease(ByVal deviceFingerprint As String, ByVal token As String, ByVal expiresUtc As DateTime) As Boolean
	Function RenewJobLease(ByVal outboxId As Long, ByVal expectedStatus As VelratoWhatsAppJobStatus, ByVal leaseToken As String, ByVal expiresUtc As DateTime) As Boolean
	Function ReleaseWorkerLease(ByVal deviceFingerprint As String, ByVal token As String) As Boolean
	Function ClaimOne(ByVal dispatcherFingerprint As String, ByVal sessionId As String, ByVal workerLeaseToken As String, ByVal owner As String, ByVal nowUtc As DateTime, ByVal expiresUtc As DateTime) As SilaWhatsAppOutboxJob
	''' <summary>
	''' Takes the current and next status together with the lease token and returns a Boolean. The
	''' retry time is nullable, and the provider status and user message are optional.
	''' </summary>
	Function Transition(ByVal outboxId As Long, ByVal expectedStatus As VelratoWhatsAppJobStatus, ByVal leaseToken As String, ByVal nextStatus As VelratoWhatsAppJobStatus, ByVal nowUtc As DateTime, ByVal diagnosticCode As String, ByVal retryAtUtc As Date?, ByVal providerMessageId As String, Optional ByVal providerStatus As String = Nothing, Optional ByVal userMessage As String = Nothing) As Boolean
	Function GetAttachment(ByVal outboxId As Long) As SilaWhatsAppOutboxAttachment
	Function IsCancellationRequested(ByVal outboxId As Long) As Boolean
	Function GetBatchExecutionPolicy(ByVal batchId As Guid?) As SilaWhatsAppBatchExecutionPolicy
	''' <summary>
	''' Overloaded: this form takes one outbox id, while the next form takes only a time and so
	''' covers attachments without naming a job.
	''' </summary>
	Function PurgeAcceptedAttachmentBytes(ByVal outboxId As Long, ByVal nowUtc As DateTime) As Integer
	Function PurgeAcceptedAttachmentBytes(ByVal nowUtc As DateTime) As Integer
	Function CleanupExpiredAttachmentBytes(ByVal nowUtc As DateTime) As Integer
	Function PersistBatchNotBefore(ByVal batchId As Guid, ByVal notBeforeUtc As DateTime) As Integer
	''' <summary>
	''' When no diagnostic code or user message is passed, the defaults are a fixed key-recovery
	''' code and a user-facing Arabic message.
	''' </summary>
	Function ReturnClaimForSessionRecovery(ByVal outboxId As Long, ByVal expectedStatus As VelratoWhatsAppJobStatus, ByVal leaseToken As String, ByVal nowUtc As DateTime, Optional ByVal diagnosticCode As String = "WA_SESSION_KEY_RECOVERY_REQUIRED", Optional ByVal userMessage As String = "يلزم إكمال استعادة مفتاح جلسة واتساب قبل الإرسال.") As Boolean
	Sub RecoverExpired(ByVal nowUtc As DateTime)
End Interface
Public Interface ISilaWhatsAppSecretProtector
	''' <summary>
	''' Protect and Unprotect both take an entropy byte array next to the data.
	''' </summary>
	Function Protect(ByVal data() As Byte, ByVal entropy() As Byte) As Byte()
	Function Unprotect(ByVal data() As Byte, ByVal entropy() As Byte) As Byte()
End Interface
Public Interface ISilaWhatsAppSessionApiKeyResolver
	Function GetSessionApiKey(ByVal sessionId As String) As String
End Interface
Public Interface ISilaWhatsAppRoutingCredentialProvider
	Function TryCreateRoutingCredential(ByVal sessionId As String) As String
	Function AcceptsCredential(ByVal key As String) As Boolean
End Interface
Public Interface ISilaWhatsAppProvider
	''' <summary>
	''' Session management calls such as connect, QR code, disconnect and delete take a sessionId.
	''' Status, media upload and the three send calls take a sessionApiKey instead.
	''' </summary>
	Function CreateSessionAsync(ByVal request As VelratoWhatsAppSessionCreateRequest, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionDetails)
	Function ConnectSessionAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionConnectResult)
	Function GetQrCodeAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppQrCodeResult)
	Function GetSessionStatusAsync(ByVal sessionApiKey As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult)
	Function DisconnectSessionAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult)
	Function DeleteSessionAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task
	Function UploadMediaAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppMediaUploadRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppMediaUploadResult)
	Function SendTextAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppSendRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
	Function SendImageAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppSendRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
	Function SendDocumentAsync(ByVal sessionApiKey As String, ByVal request As SilaWhatsAppSendRequest, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSendResult)
End Interface
Public Interface ISilaWhatsAppSessionAdministrationProvider
	Function UpdateSessionAsync(ByVal sessionId As String, ByVal request As SilaWhatsAppSessionUpdateRequest, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionDetails)
	Function RestartSessionAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task
	Function GetSessionUserInfoAsync(ByVal sessionApiKey As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionUserInfo)
	Function GetSessionLogsAsync(ByVal sessionId As String, ByVal page As Integer, ByVal perPage As Integer, ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionLogPage)
	''' <summary>
	''' Returns the new key as a String, which ISilaWhatsAppSessionCredentialSink.Replace accepts
	''' alongside the session id.
	''' </summary>
	Function RegenerateSessionApiKeyAsync(ByVal sessionId As String, ByVal cancellationToken As CancellationToken) As Task(Of String)
End Interface
Public Interface ISilaWhatsAppRemoteSessionDiscoveryProvider
	Function ListRemoteSessionsAsync(ByVal cancellationToken As CancellationToken) As Task(Of IList(Of VelratoWhatsAppRemoteSessionSummary))
End Interface
Friend Interface ISilaWhatsAppSessionAdoptionProvider
	Function ResolveExistingSessionAsync(ByVal reference As VelratoWhatsAppSessionReference, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppRemoteSessionSummary)
End Interface
Friend Interface ISilaWhatsAppSessionCredentialSink
	Sub Replace(ByVal sessionId As String, ByVal key As String)
	Sub Discard(ByVal sessionId As String)
End Interface
Friend Interface ISilaWhatsAppSessionCredentialObserver
	Sub CredentialLoaded(ByVal sessionId As String, ByVal key As String)
End Interface
Friend Interface ISilaWhatsAppSessionStatusSink
	Sub RecordSessionStatus(ByVal deviceFingerprint As String, ByVal sessionId As String, ByVal status As SilaWhatsAppSessionStatus)
End Interface
Friend Interface ISilaWhatsAppWorkerFence
	''' <summary>
	''' The fence comes back as an IDisposable, so a caller can hold it for the length of a Using
	''' block.
	''' </summary>
	Function AcquireFence(ByVal deviceFingerprint As String, ByVal sessionId As String) As IDisposable
End Interface

Friend Interface ISilaWhatsAppWorkerQuiescenceController
	''' <summary>
	''' Returns a reservation whose Release takes a resumeWorker flag, so the caller decides at
	''' release time whether the worker starts again.
	''' </summary>
	Function SuspendAndDrainAsync(ByVal cancellationToken As CancellationToken) As Task(Of ISilaWhatsAppWorkerQuiescenceReservation)
End Interface

Friend Interface ISilaWhatsAppWorkerQuiescenceReservation
	Sub Release(ByVal resumeWorker As Boolean)
End Interface

Friend Interface ISilaWhatsAppProtectedPathGuard
	''' <summary>
	''' A Sub with no return value, so an unsafe path can only be signalled through an exception or
	''' a side effect.
	''' </summary>
	Sub AssertSafe(ByVal pathValue As String)
End Interface

Friend Interface ISilaWhatsAppProtectedHandleValidator
	''' <summary>
	''' Receives an open SafeFileHandle together with the path it was meant to open and the
	''' protected root, so the handle can be checked against both.
	''' </summary>
	Sub Validate(ByVal handle As Microsoft.Win32.SafeHandles.SafeFileHandle, ByVal intendedPath As String, ByVal protectedRoot As String)
End Interface
