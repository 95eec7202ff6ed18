' Runs one authenticated user's WhatsApp center for one device. The constructor builds the queue
' worker, its start/stop lifecycle, the session administration object and an
' administration-operation coordinator, all tied to one fingerprint derived from the database
' identity and the device fingerprint. Queue, campaign, consent, template and device calls check
' the user's mutation or administrator rights, then pass to the center repository or the campaign
' store. Most session calls go to the administration object with the user number, but session
' creation runs here: it takes the coordinator's lease, re-checks the device row at several points
' and hands the new session to the creation orchestrator. A pending session recovery blocks worker
' start, enqueueing, batch creation and session creation.
Imports System.Threading

Public NotInheritable Class SilaWhatsAppCenterRuntime
    Implements IDisposable
    Implements ISilaWhatsAppApplicationWorkerRuntime

    ''' <summary>
    ''' Test hooks invoked at fixed points of the administration and create flows. Each is copied
    ''' into a local before the null check, so resetting the property between the check and the call
    ''' cannot lead to invoking Nothing.
    ''' </summary>
    Friend Shared Property TestAfterAdministrationLeaseAcquired As Action(Of String)
    Friend Shared Property TestAfterCreateRecoveryMarkerPersisted As Action
    Friend Shared Property TestAfterCreateAssociationCommitted As Action
    ''' <summary>
    ''' Receives the attempt number: 1 for the first association write, 2 for the single retry.
    ''' </summary>
    Friend Shared Property TestBeforeCreateAssociationWrite As Action(Of Integer)

    ''' <summary>
    ''' Calls the lease hook with the operation name, "create" or "save-device", once the
    ''' administration lease is held.
    ''' </summary>
    Private Shared Sub NotifyAdministrationLeaseAcquired(operationName As String)
        Dim hook = TestAfterAdministrationLeaseAcquired
        If hook IsNot Nothing Then
            hook(operationName)
        End If
    End Sub

    ''' <summary>
    ''' The connection string is stored here and also used by the constructor for the center
    ''' repository and the default campaign repository.
    ''' </summary>
    Private ReadOnly _connectionString As String
    Private ReadOnly _authenticatedUserNumber As Long
    Private ReadOnly _deviceFingerprint As String
    Private ReadOnly _provider As ISilaWhatsAppProvider
    Private ReadOnly _keyStore As VelratoWhatsAppSessionKeyStore
    Private ReadOnly _repository As SilaWhatsAppQueueRepository
    Private ReadOnly _centerRepository As VelratoWhatsAppCenterRepository
    Private ReadOnly _campaignStore As ISilaWhatsAppCampaignStore
    ''' <summary>
    ''' Answers whether session recovery blocks work. It defaults to IsSessionRecoveryPending on
    ''' this instance, and a constructor argument can replace it.
    ''' </summary>
    Private ReadOnly _recoveryPending As Func(Of Boolean)
    Private ReadOnly _authorization As SilaWhatsAppAuthenticatedAuthorizationPolicy
    Private ReadOnly _worker As VelratoWhatsAppQueueWorker
    Private ReadOnly _workerLifecycle As SilaWhatsAppWorkerLifecycle
    ''' <summary>
    ''' Fingerprint built from the database identity and device fingerprint. It serves as the create
    ''' reservation key, the worker lifecycle key, the worker owner key, the quiescence owner key
    ''' and the runtime's OwnerKey.
    ''' </summary>
    Private ReadOnly _sessionCreateReservationKey As String
    ''' <summary>
    ''' Hands out the lease that CreateSessionAsync and SaveDevice hold while they check and change
    ''' device state.
    ''' </summary>
    Private ReadOnly _administrationCoordinator As ISilaWhatsAppAdministrationOperationCoordinator
    Private ReadOnly _administration As VelratoWhatsAppSessionAdministration
    ''' <summary>
    ''' May be Nothing. When present, CreateSessionAsync opens one operation from it and checks that
    ''' operation is still current at each create checkpoint.
    ''' </summary>
    Private ReadOnly _resourceAuthorization As VelratoWhatsAppResourceAuthorization

    Friend Sub New(connectionString As String,
                   authenticatedUserNumber As Long,
                   databaseIdentity As String,
                   deviceFingerprint As String,
                   provider As ISilaWhatsAppProvider,
                   keyStore As VelratoWhatsAppSessionKeyStore,
                   repository As SilaWhatsAppQueueRepository,
                   authorization As SilaWhatsAppAuthenticatedAuthorizationPolicy,
                   Optional campaignStore As ISilaWhatsAppCampaignStore = Nothing,
                   Optional recoveryPending As Func(Of Boolean) = Nothing,
                   Optional resourceAuthorization As VelratoWhatsAppResourceAuthorization = Nothing)
        _connectionString = connectionString
        _authenticatedUserNumber = authenticatedUserNumber
        _deviceFingerprint = deviceFingerprint
        _provider = provider
        _keyStore = keyStore
        _repository = repository
        ' The center repository is always built from the connection string, while the queue
        ' repository comes in through the constructor.
        _centerRepository = New VelratoWhatsAppCenterRepository(connectionString)
        _authorization = authorization
        _resourceAuthorization = resourceAuthorization
        ' Without an injected store, campaigns go to a repository on the same connection string
        ' and authorization policy.
        _campaignStore = If(campaignStore, New VelratoWhatsAppCampaignRepository(connectionString, authorization))
        If recoveryPending Is Nothing Then
            ' The default predicate is bound to this instance's own check, which reads the key
            ' store and center repository assigned above.
            _recoveryPending = New Func(Of Boolean)(AddressOf IsSessionRecoveryPending)
        Else
            _recoveryPending = recoveryPending
        End If
        _sessionCreateReservationKey = SilaWhatsAppDeviceIdentity.BuildFingerprint(databaseIdentity, deviceFingerprint)
        Dim ownerKey = _sessionCreateReservationKey
        ' The coordinator is rooted in the key store's protected directory with a restrictive file
        ' security policy; its last two arguments are Nothing.
        _administrationCoordinator = New VelratoWhatsAppAdministrationOperationCoordinator(
                keyStore.ProtectedDirectoryPath,
                New VelratoWhatsAppRestrictiveFileSecurityPolicy(),
                databaseIdentity,
                deviceFingerprint,
                Nothing,
                Nothing)
        ' One resolver fills both key-resolver slots of the worker. The routing credential
        ' argument is Nothing when the provider doesn't implement the routing credential
        ' interface.
        Dim keyResolver As New SilaWhatsAppProtectedSessionKeyResolver(
            keyStore,
            TryCast(provider, ISilaWhatsAppRoutingCredentialProvider))
        ' The worker gets system clock, random and delay implementations, the owner key and the
        ' optional resource authorization, alongside the same repository, provider and policy this
        ' runtime uses.
        _worker = New VelratoWhatsAppQueueWorker(repository, provider, authorization, authenticatedUserNumber,
                                              New SilaWhatsAppSystemClock(),
                                              New SilaWhatsAppSystemRandom(),
                                              New SilaWhatsAppSystemDelay(),
                                              keyResolver,
                                              Nothing,
                                              Nothing,
                                              ownerKey,
                                              keyResolver,
                                              True,
                                              resourceAuthorization)
        ' The lifecycle gets a gate that asks whether the user may process the queue, and a step
        ' that processes one job for this device fingerprint, with the default maximum idle delay.
        _workerLifecycle = New SilaWhatsAppWorkerLifecycle(
            _sessionCreateReservationKey,
            Function() authorization.CanProcessQueue(authenticatedUserNumber),
            Function(token) _worker.ProcessOneAsync(deviceFingerprint, token),
            Nothing,
            SilaWhatsAppWorkerLifecycle.DefaultMaxIdleDelay)
        ' The administration object shares the key store, both repositories, the provider and the
        ' authorization policy with this runtime. It gets a quiescence controller for the same
        ' owner key as the worker.
        _administration = VelratoWhatsAppSessionAdministrationFactory.Create(
            authenticatedUserNumber, databaseIdentity, deviceFingerprint, authorization, provider, keyStore,
            _centerRepository, repository, VelratoWhatsAppApplicationWorkerHost.CreateQuiescenceController(ownerKey),
            resourceAuthorization)
    End Sub

    Public ReadOnly Property AuthenticatedUserNumber As Long
        Get
            Return _authenticatedUserNumber
        End Get
    End Property

    Public ReadOnly Property DeviceFingerprint As String
        Get
            Return _deviceFingerprint
        End Get
    End Property

    ''' <summary>
    ''' Exposes the reservation fingerprint as the worker runtime's owner key.
    ''' </summary>
    Private ReadOnly Property ISilaWhatsAppApplicationWorkerRuntime_OwnerKey As String _
        Implements ISilaWhatsAppApplicationWorkerRuntime.OwnerKey
        Get
            Return _sessionCreateReservationKey
        End Get
    End Property

    Friend ReadOnly Property Provider As ISilaWhatsAppProvider
        Get
            Return _provider
        End Get
    End Property

    ''' <summary>
    ''' True when the provider implements the cloud-broker interface, whatever its administration
    ''' availability.
    ''' </summary>
    Friend ReadOnly Property UsesSilaCloudBroker As Boolean
        Get
            Return TypeOf _provider Is ISilaWhatsAppCloudBrokerProvider
        End Get
    End Property

    ''' <summary>
    ''' False for non-broker providers; for a broker provider, whatever the provider's
    ''' AdministrationAvailable reports.
    ''' </summary>
    Friend ReadOnly Property SilaCloudBrokerAdministrationAvailable As Boolean
        Get
            Dim brokerProvider = TryCast(_provider, ISilaWhatsAppCloudBrokerProvider)
            Return brokerProvider IsNot Nothing AndAlso
                   brokerProvider.AdministrationAvailable
        End Get
    End Property

    Friend ReadOnly Property SessionKeyStore As VelratoWhatsAppSessionKeyStore
        Get
            Return _keyStore
        End Get
    End Property

    Friend ReadOnly Property QueueRepository As SilaWhatsAppQueueRepository
        Get
            Return _repository
        End Get
    End Property

    ''' <summary>
    ''' Returns False without touching the lifecycle while recovery is pending; otherwise returns
    ''' the lifecycle's Start result.
    ''' </summary>
    Public Function StartWorker() As Boolean Implements ISilaWhatsAppApplicationWorkerRuntime.StartWorker
        If _recoveryPending() Then
            Return False
        End If

        Return _workerLifecycle.Start()
    End Function

    ''' <summary>
    ''' Checks in order: any recovery in the key store means True; a missing device row means False;
    ''' a pending remote or local cleanup id means True; otherwise True only when the row has a
    ''' session id whose key-store recovery status is pending. Example: a row with SessionId set, no
    ''' cleanup ids and a non-pending status yields False.
    ''' </summary>
    Friend Function IsSessionRecoveryPending() As Boolean
        If _keyStore.HasAnyRecovery() Then
            Return True
        End If

        Dim state = _centerRepository.ReadDevice(_deviceFingerprint)
        If state Is Nothing Then
            Return False
        End If

        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
            Return True
        End If

        Return Not String.IsNullOrWhiteSpace(state.SessionId) AndAlso
               _keyStore.GetRecoveryStatus(state.SessionId).Pending
    End Function

    ''' <summary>
    ''' Runs the administration's local recovery and discards the status it returns;
    ''' RecoverSessionKeyLocally returns it.
    ''' </summary>
    Friend Sub RecoverSessionKeyIfPossible()
        _administration.RecoverLocal(_authenticatedUserNumber)
    End Sub

    Friend ReadOnly Property IsWorkerRunning As Boolean Implements ISilaWhatsAppApplicationWorkerRuntime.IsWorkerRunning
        Get
            Return _workerLifecycle.IsRunning
        End Get
    End Property

    Public Sub StopWorker() Implements ISilaWhatsAppApplicationWorkerRuntime.StopWorker
        _workerLifecycle.Stop()
    End Sub

    ''' <summary>
    ''' Gives each call a fresh request id and forwards to the full overload.
    ''' </summary>
    Public Function Enqueue(recipient As String,
                            message As String,
                            sourceKind As String,
                            sourceId As String,
                            Optional batchId As Guid? = Nothing,
                            Optional consentAccountId As Long? = Nothing,
                            Optional attachment As SilaWhatsAppOutboxAttachment = Nothing,
                            Optional accountPhoneToSaveId As Long? = Nothing) As SilaWhatsAppOutboxJob
        Return Enqueue(Guid.NewGuid(), recipient, message,
                       sourceKind, sourceId, batchId, consentAccountId, attachment, accountPhoneToSaveId)
    End Function

    Public Function Enqueue(requestId As Guid,
                            recipient As String,
                            message As String,
                            sourceKind As String,
                            sourceId As String,
                            Optional batchId As Guid? = Nothing,
                            Optional consentAccountId As Long? = Nothing,
                            Optional attachment As SilaWhatsAppOutboxAttachment = Nothing,
                            Optional accountPhoneToSaveId As Long? = Nothing) As SilaWhatsAppOutboxJob
        ' An empty request id is rejected before any rights or recovery check.
        If requestId = Guid.Empty Then Throw New ArgumentException("A request id is required.", NameOf(requestId))

        ' Rights are checked before recovery state, so an unauthorized caller gets
        ' WA_MUTATION_UNAUTHORIZED even during recovery.
        EnsureMutationAccess()
        If _recoveryPending() Then
            Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If

        ' The recipient is passed through without normalization. A null message becomes empty
        ' text, a null source kind becomes "UI" (a blank one is kept as is), and a null source id
        ' becomes empty. The message kind follows the attachment.
        Return _repository.Enqueue(New SilaWhatsAppEnqueueRequest() With {
                .RequestId = requestId,
                .BatchId = batchId,
                .RecipientE164 = recipient,
                .Text = If(message, String.Empty),
                .MessageKind = SilaWhatsAppCenterPresenter.MessageKindForAttachment(attachment),
                .SourceKind = If(sourceKind, "UI"),
                .SourceId = If(sourceId, String.Empty),
                .CreatingDeviceFingerprint = _deviceFingerprint,
                .UserId = _authenticatedUserNumber,
                .ConsentAccountId = consentAccountId,
                .AccountPhoneToSaveId = accountPhoneToSaveId,
                .Attachment = attachment
            })
    End Function

    ''' <summary>
    ''' Builds one enqueue request per recipient and hands them, with a copy of the options, to the
    ''' campaign store in one call. It then wakes the worker lifecycles and returns the identity the
    ''' store reports.
    ''' </summary>
    Friend Function CreateBatch(options As VelratoWhatsAppBatchOptions,
                                recipients As IReadOnlyList(Of SilaWhatsAppBatchRecipient),
                                message As String,
                                sourceKind As String,
                                sourceId As String,
                                attachment As SilaWhatsAppOutboxAttachment) As Guid
        EnsureMutationAccess()
        If _recoveryPending() Then
            Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If
        ' These argument checks run after rights and recovery: first a missing options object or
        ' empty batch id, then a null or empty recipient list. A null entry inside the list fails
        ' in the loop, before anything reaches the store.
        If options Is Nothing OrElse options.BatchId = Guid.Empty Then
            Throw New ArgumentException("A batch id is required.", NameOf(options))
        End If
        If recipients Is Nothing OrElse recipients.Count = 0 Then
            Throw New ArgumentException("At least one campaign recipient is required.", NameOf(recipients))
        End If

        Dim requests = New List(Of SilaWhatsAppEnqueueRequest)(recipients.Count)
        For Each recipient In recipients
            If recipient Is Nothing Then
                Throw New ArgumentException("Every campaign recipient is required.", NameOf(recipients))
            End If

            ' Unlike Enqueue, each batch recipient is normalized to E.164 here.
            Dim normalizedRecipient = VelratoWhatsAppE164.Normalize(recipient.RecipientE164)
            ' Every row uses an empty request id, the shared batch id, no consent account and no
            ' account phone to save. A blank source kind becomes "UI" and any other is trimmed, so
            ' " Auto " is stored as "Auto".
            requests.Add(New SilaWhatsAppEnqueueRequest() With {
                .RequestId = Guid.Empty,
                .BatchId = options.BatchId,
                .RecipientE164 = normalizedRecipient,
                .Text = If(message, String.Empty),
                .MessageKind = SilaWhatsAppCenterPresenter.MessageKindForAttachment(attachment),
                .SourceKind = If(String.IsNullOrWhiteSpace(sourceKind), "UI", sourceKind.Trim()),
                .SourceId = If(sourceId, String.Empty),
                .CreatingDeviceFingerprint = _deviceFingerprint,
                .UserId = _authenticatedUserNumber,
                .ConsentAccountId = Nothing,
                .Attachment = attachment
            })
        Next

        ' The store receives a fresh options object, so the caller's later changes to the passed
        ' object do not reach it.
        Dim identity = _campaignStore.CreateBatch(CopyBatchOptions(options), requests)
        SilaWhatsAppWorkerLifecycle.WakeAll()
        Return identity
    End Function

    Friend Function GetBatch(batchId As Guid) As VelratoWhatsAppBatchSummary
        EnsureMutationAccess()
        Return _campaignStore.GetBatch(batchId)
    End Function

    ''' <summary>
    ''' Turns the store's Boolean into a count: 1 when the batch changed, 0 otherwise. Resume and
    ''' cancel below follow the same rule.
    ''' </summary>
    Public Function PauseBatch(batchId As Guid) As Integer
        EnsureMutationAccess()
        Return If(_campaignStore.Pause(batchId), 1, 0)
    End Function

    Public Function ResumeBatch(batchId As Guid) As Integer
        EnsureMutationAccess()
        Dim changed = _campaignStore.Resume(batchId)
        ' Only a batch that actually resumed wakes the worker lifecycles.
        If changed Then SilaWhatsAppWorkerLifecycle.WakeAll()
        Return If(changed, 1, 0)
    End Function

    Public Function CancelBatch(batchId As Guid) As Integer
        EnsureMutationAccess()
        Return If(_campaignStore.Cancel(batchId), 1, 0)
    End Function

    ''' <summary>
    ''' Device, queue, account-phone and consent lookups need only mutation rights. The consent list
    ''' and details, templates, rules and dispatchers need administrator rights.
    ''' </summary>
    Friend Function ReadDeviceState() As SilaWhatsAppCenterDeviceState
        EnsureMutationAccess()
        Return _centerRepository.ReadDevice(_deviceFingerprint)
    End Function

    Public Function ReadAccountPhone(accountId As Long) As SilaWhatsAppAccountPhone
        EnsureMutationAccess()
        Return _centerRepository.ReadAccountPhone(accountId)
    End Function

    Public Function ReadConsent(recipient As String, accountId As Long) As String
        EnsureMutationAccess()
        Return _centerRepository.ReadConsent(recipient, accountId)
    End Function

    Friend Function ReadConsents() As IReadOnlyList(Of VelratoWhatsAppConsentSummary)
        EnsureAdministratorAccess()
        Return _centerRepository.ReadConsents()
    End Function

    Friend Function ReadConsentDetails(recipient As String, accountId As Long) As VelratoWhatsAppConsentSummary
        EnsureAdministratorAccess()
        Return _centerRepository.ReadConsentDetails(recipient, accountId)
    End Function

    Friend Function SaveConsent(update As VelratoWhatsAppConsentUpdate) As VelratoWhatsAppConsentSummary
        EnsureAdministratorAccess()
        Return _centerRepository.SaveConsent(update, _authenticatedUserNumber)
    End Function

    Public Function ReadTemplates() As System.Data.DataTable
        EnsureAdministratorAccess()
        Return _centerRepository.ReadTemplates()
    End Function

    Public Function ReadRules() As System.Data.DataTable
        EnsureAdministratorAccess()
        Return _centerRepository.ReadRules()
    End Function

    ''' <summary>
    ''' The status index is passed to the repository unchanged.
    ''' </summary>
    Public Function ReadQueue(statusIndex As Integer) As System.Data.DataTable
        EnsureMutationAccess()
        Return _centerRepository.ReadQueue(statusIndex)
    End Function

    Friend Function ReadQueueDetail(outboxId As Long) As VelratoWhatsAppQueueDetailSummary
        EnsureMutationAccess()
        Return _centerRepository.ReadQueueDetail(outboxId)
    End Function

    Friend Function ReadOutboxEvents(outboxId As Long) As IReadOnlyList(Of VelratoWhatsAppOutboxEventSummary)
        EnsureMutationAccess()
        Return _centerRepository.ReadOutboxEvents(outboxId)
    End Function

    ''' <summary>
    ''' Passes this device's fingerprint to the repository.
    ''' </summary>
    Public Function ReadDispatchers() As List(Of String)
        EnsureAdministratorAccess()
        Return _centerRepository.ReadDispatchers(_deviceFingerprint)
    End Function

    ''' <summary>
    ''' The lease is awaited synchronously, blocking the calling thread until the coordinator grants
    ''' it. Rights are checked only once the lease is held, and the Using block releases the lease
    ''' even when the check or the save throws.
    ''' </summary>
    Public Sub SaveDevice(mode As VelratoWhatsAppDeviceMode, dispatcher As String)
        Using lease = _administrationCoordinator.AcquireAsync(CancellationToken.None).GetAwaiter().GetResult()
            NotifyAdministrationLeaseAcquired("save-device")
            EnsureAdministratorAccess()
            _centerRepository.SaveDevice(_deviceFingerprint, mode, dispatcher, _authenticatedUserNumber)
        End Using
    End Sub

    ''' <summary>
    ''' Template and rule edits need administrator rights and pass the current user number to the
    ''' repository with the change.
    ''' </summary>
    Public Sub SaveTemplate(code As String, name As String, body As String, isNew As Boolean)
        EnsureAdministratorAccess()
        _centerRepository.SaveTemplate(code, name, body, _authenticatedUserNumber, isNew)
    End Sub

    Public Sub DeleteTemplate(code As String)
        EnsureAdministratorAccess()
        _centerRepository.DeleteTemplate(code, _authenticatedUserNumber)
    End Sub

    Public Sub SaveRule(code As String, trigger As String, isNew As Boolean)
        EnsureAdministratorAccess()
        _centerRepository.SaveRule(code, trigger, _authenticatedUserNumber, isNew)
    End Sub

    Public Sub DeleteRule(code As String)
        EnsureAdministratorAccess()
        _centerRepository.DeleteRule(code, _authenticatedUserNumber)
    End Sub

    ''' <summary>
    ''' This setting's read and save need only mutation rights.
    ''' </summary>
    Public Function ReadWhatsAppLastMelsavelMessage(settingId As Decimal) As String
        EnsureMutationAccess()
        Return _centerRepository.ReadWhatsAppLastMelsavelMessage(settingId)
    End Function

    Public Sub SaveWhatsAppLastMelsavelMessage(settingId As Decimal, message As String)
        EnsureMutationAccess()
        _centerRepository.SaveWhatsAppLastMelsavelMessage(settingId, message)
    End Sub

    ''' <summary>
    ''' This and the other forwarded session calls pass the user number to the administration
    ''' object; this class makes no rights check before forwarding them.
    ''' </summary>
    Public Function FindUnboundRemoteSessionAsync(phoneNumber As String,
                                                  cancellationToken As CancellationToken) _
                                             As Task(Of VelratoWhatsAppRemoteSessionSummary)
        Return _administration.FindUnboundRemoteSessionAsync(
            _authenticatedUserNumber,
            phoneNumber,
            cancellationToken)
    End Function

    Public Function DeleteUnboundRemoteSessionAsync(sessionId As String,
                                                    phoneNumber As String,
                                                    cancellationToken As CancellationToken) As Task
        Return _administration.DeleteUnboundRemoteSessionAsync(
            _authenticatedUserNumber,
            sessionId,
            phoneNumber,
            cancellationToken)
    End Function

    ''' <summary>
    ''' Gate for creating a session, which throws rather than returning False. Order: the resource
    ''' operation is still current, administrator rights, no key-store recovery, the device row
    ''' exists and is enabled, the mode is Independent or SharedQueueDispatcher, no session is bound
    ''' yet, and no remote or local cleanup is pending. The returned row is the snapshot later
    ''' checks compare against.
    ''' </summary>
    Private Function RequireCreateOperationState(
            Optional operation As VelratoWhatsAppResourceAuthorization = Nothing) _
            As SilaWhatsAppCenterDeviceState
        If operation IsNot Nothing Then operation.EnsureCurrent()
        EnsureAdministratorAccess()
        If _keyStore.HasAnyRecovery() Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        Dim state = _centerRepository.ReadDevice(_deviceFingerprint)
        If state Is Nothing OrElse Not state.Exists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        If Not state.IsEnabled Then Throw New InvalidOperationException("WA_DEVICE_DISABLED")
        If state.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso
           state.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher Then
            Throw New InvalidOperationException("WA_DEVICE_NOT_DISPATCHER")
        End If
        If Not String.IsNullOrWhiteSpace(state.SessionId) Then
            Throw New InvalidOperationException("WA_SESSION_ALREADY_EXISTS")
        End If
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        End If
        Return state
    End Function

    ''' <summary>
    ''' Runs the create gate again after the provider call and requires the row to match the earlier
    ''' snapshot. A failure is returned instead of thrown, so the created session still goes to
    ''' persistence and the association step throws on it. Nothing means the state is unchanged.
    ''' </summary>
    Private Function ValidateCreateStateAfterRemote(before As SilaWhatsAppCenterDeviceState,
                                                    Optional operation As VelratoWhatsAppResourceAuthorization = Nothing) _
                                               As Exception
        Try
            Dim current = RequireCreateOperationState(operation)
            If Not SameCreateSecurityState(before, current) Then _
                Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
            Return Nothing
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Binds the created session to the device row with a write keyed by the row version just read,
    ''' allowing one retry. A failure carried from the post-provider check stops it before any
    ''' write. Before each write the row must show the recovery marker state that
    ''' ValidateCreateRecoverySecurityState checks.
    ''' </summary>
    Private Sub ValidateCreateAssociationAfterRemote(before As SilaWhatsAppCenterDeviceState,
                                                     details As VelratoWhatsAppSessionDetails,
                                                     postProviderFailure As Exception)
        If postProviderFailure IsNot Nothing Then Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
        EnsureAdministratorAccess()
        Dim current = _centerRepository.ReadDevice(_deviceFingerprint)
        ValidateCreateRecoverySecurityState(before, current, details.SessionId, _authenticatedUserNumber)
        Try
            NotifyBeforeCreateAssociationWrite(1)
            _centerRepository.AssociateSession(
                _deviceFingerprint, details, current.RowVersion, _authenticatedUserNumber)
            NotifyCreateAssociationCommitted()
        Catch ex As Exception
            ' A failed write re-reads the row first. If the row already holds exactly this
            ' association by this user, the write took effect and the failure is ignored.
            current = _centerRepository.ReadDevice(_deviceFingerprint)
            If IsExactCreateAssociation(before, current, details, _authenticatedUserNumber) Then Return
            ' Only an InvalidOperationException whose message is exactly
            ' WA_SESSION_ASSOCIATION_FAILED earns a retry; any other failure is rethrown
            ' unchanged.
            If Not TypeOf ex Is InvalidOperationException OrElse
               Not String.Equals(ex.Message, "WA_SESSION_ASSOCIATION_FAILED", StringComparison.Ordinal) Then
                Throw
            End If
            ' The retry repeats the rights and state checks against the freshly read row, so the
            ' second write uses its current row version.
            EnsureAdministratorAccess()
            ValidateCreateRecoverySecurityState(
                before, current, details.SessionId, _authenticatedUserNumber)
            Try
                NotifyBeforeCreateAssociationWrite(2)
                _centerRepository.AssociateSession(
                    _deviceFingerprint, details, current.RowVersion, _authenticatedUserNumber)
                NotifyCreateAssociationCommitted()
            Catch retryEx As Exception
                ' After a failed retry the same exact-match check decides between success and
                ' rethrowing the retry's own error.
                current = _centerRepository.ReadDevice(_deviceFingerprint)
                If IsExactCreateAssociation(before, current, details, _authenticatedUserNumber) Then Return
                Throw
            End Try
        End Try
    End Sub

    Private Shared Sub NotifyCreateAssociationCommitted()
        Dim hook = TestAfterCreateAssociationCommitted
        If hook IsNot Nothing Then hook()
    End Sub

    Private Shared Sub NotifyBeforeCreateAssociationWrite(attempt As Integer)
        Dim hook = TestBeforeCreateAssociationWrite
        If hook IsNot Nothing Then hook(attempt)
    End Sub

    ''' <summary>
    ''' True when the row exists and is enabled, and keeps the snapshot's config id, mode,
    ''' fingerprints and creation fields. It must also carry the session id, phone number and status
    ''' from details, have no pending cleanup, and have been last updated by expectedUser. A row
    ''' matching in all of these but updated by another user yields False.
    ''' </summary>
    Private Shared Function IsExactCreateAssociation(
            before As SilaWhatsAppCenterDeviceState,
            current As SilaWhatsAppCenterDeviceState,
            details As VelratoWhatsAppSessionDetails,
            expectedUser As Long) As Boolean
        Return current IsNot Nothing AndAlso current.Exists AndAlso current.IsEnabled AndAlso
               current.DeviceConfigId = before.DeviceConfigId AndAlso current.Mode = before.Mode AndAlso
               String.Equals(current.DeviceFingerprint, before.DeviceFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(current.OriginalFingerprint, before.OriginalFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(current.DispatcherFingerprint, before.DispatcherFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(current.SessionId, details.SessionId, StringComparison.Ordinal) AndAlso
               String.Equals(current.ConnectedNumber, details.PhoneNumber, StringComparison.Ordinal) AndAlso
               current.SessionStatus = details.Status AndAlso
               String.IsNullOrWhiteSpace(current.PendingRemoteCleanupSessionId) AndAlso
               String.IsNullOrWhiteSpace(current.PendingLocalCleanupSessionId) AndAlso
               Nullable.Equals(current.CreatedByUser, before.CreatedByUser) AndAlso
               Nullable.Equals(current.CreatedAtUtc, before.CreatedAtUtc) AndAlso
               current.UpdatedByUser.HasValue AndAlso
               current.UpdatedByUser.Value = expectedUser
    End Function

    ''' <summary>
    ''' Throws WA_ADMIN_STATE_CHANGED unless the row keeps the snapshot's identity, mode and
    ''' creation fields and shows the recovery marker for this session. That means it exists and is
    ''' not enabled, has no bound session or connected number, has status Unknown, has both cleanup
    ''' ids equal to sessionId, and was last updated by expectedUser.
    ''' </summary>
    Private Shared Sub ValidateCreateRecoverySecurityState(
            before As SilaWhatsAppCenterDeviceState,
            current As SilaWhatsAppCenterDeviceState,
            sessionId As String,
            expectedUser As Long)
        If current Is Nothing OrElse Not current.Exists OrElse current.IsEnabled OrElse
           current.DeviceConfigId <> before.DeviceConfigId OrElse current.Mode <> before.Mode OrElse
           Not String.Equals(current.DeviceFingerprint, before.DeviceFingerprint, StringComparison.Ordinal) OrElse
           Not String.Equals(current.OriginalFingerprint, before.OriginalFingerprint, StringComparison.Ordinal) OrElse
           Not String.Equals(current.DispatcherFingerprint, before.DispatcherFingerprint, StringComparison.Ordinal) OrElse
           Not String.IsNullOrWhiteSpace(current.SessionId) OrElse
           Not String.Equals(current.PendingRemoteCleanupSessionId, sessionId, StringComparison.Ordinal) OrElse
           Not String.Equals(current.PendingLocalCleanupSessionId, sessionId, StringComparison.Ordinal) OrElse
           Not String.IsNullOrWhiteSpace(current.ConnectedNumber) OrElse
           current.SessionStatus <> SilaWhatsAppSessionStatus.Unknown OrElse
           Not Nullable.Equals(current.CreatedByUser, before.CreatedByUser) OrElse
           Not Nullable.Equals(current.CreatedAtUtc, before.CreatedAtUtc) OrElse
           Not current.UpdatedByUser.HasValue OrElse current.UpdatedByUser.Value <> expectedUser Then
            Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Ordinal, field-by-field comparison of two snapshots, covering row presence, enablement,
    ''' bound session, cleanup ids and both user stamps; Nothing on either side yields False. The
    ''' row version is not compared, so a rewrite that leaves these fields unchanged still counts as
    ''' the same.
    ''' </summary>
    Private Shared Function SameCreateSecurityState(before As SilaWhatsAppCenterDeviceState, current As SilaWhatsAppCenterDeviceState) As Boolean
        Return before IsNot Nothing AndAlso
               current IsNot Nothing AndAlso
               current.Exists = before.Exists AndAlso
               current.IsEnabled = before.IsEnabled AndAlso
               current.DeviceConfigId = before.DeviceConfigId AndAlso
               current.Mode = before.Mode AndAlso
               String.Equals(current.DeviceFingerprint, before.DeviceFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(current.OriginalFingerprint, before.OriginalFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(current.DispatcherFingerprint, before.DispatcherFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(current.SessionId, before.SessionId, StringComparison.Ordinal) AndAlso
               String.Equals(current.ConnectedNumber, before.ConnectedNumber, StringComparison.Ordinal) AndAlso
               current.SessionStatus = before.SessionStatus AndAlso
               String.Equals(current.PendingRemoteCleanupSessionId, before.PendingRemoteCleanupSessionId, StringComparison.Ordinal) AndAlso
               String.Equals(current.PendingLocalCleanupSessionId, before.PendingLocalCleanupSessionId, StringComparison.Ordinal) AndAlso
               Nullable.Equals(current.CreatedByUser, before.CreatedByUser) AndAlso
               Nullable.Equals(current.UpdatedByUser, before.UpdatedByUser) AndAlso
               Nullable.Equals(current.CreatedAtUtc, before.CreatedAtUtc)
    End Function

    ''' <summary>
    ''' Any failure of the worker's status sync request is swallowed, so callers never see an
    ''' exception from this call.
    ''' </summary>
    Public Sub RequestStatusSync()
        Try
            _worker.RequestStatusSync()
        Catch
        End Try
    End Sub

    Public Function PreviewLinkSessionAsync(pastedText As String,
                                            cancellationToken As CancellationToken) _
                                       As Task(Of VelratoWhatsAppSessionLinkPreview)
        Return _administration.PreviewLinkAsync(_authenticatedUserNumber, pastedText, cancellationToken)
    End Function

    Public Function LinkSessionAsync(preview As VelratoWhatsAppSessionLinkPreview,
                                     cancellationToken As CancellationToken) _
                                As Task(Of VelratoWhatsAppSessionLinkResult)
        Return _administration.LinkAsync(_authenticatedUserNumber, preview, cancellationToken)
    End Function

    Public Sub RetryPendingLocalCleanup()
        _administration.RetryPendingLocalCleanup(_authenticatedUserNumber)
    End Sub

    ''' <summary>
    ''' True for any non-broker provider, and for a broker provider only when it reports
    ''' administration available.
    ''' </summary>
    Public ReadOnly Property CanAdministerSessions As Boolean
        Get
            Return Not UsesSilaCloudBroker OrElse SilaCloudBrokerAdministrationAvailable
        End Get
    End Property

    Public Function ReadPendingDeletion() As String
        Return _administration.ReadPendingDeletion()
    End Function

    Public Function CompletePendingDeletionAsync(cancellationToken As CancellationToken) _
                                            As Task(Of VelratoWhatsAppPendingDeletionResult)
        Return _administration.CompletePendingDeletionAsync(_authenticatedUserNumber, cancellationToken)
    End Function

    ''' <summary>
    ''' A failure is recorded with WA_PENDING_DELETION_UNLINK_FAILED and reported as False instead
    ''' of propagating.
    ''' </summary>
    Public Function UnlinkPendingDeletionLocally() As Boolean
        Try
            Return _administration.UnlinkPendingDeletionLocally(_authenticatedUserNumber)
        Catch ex As Exception
            VelratoWhatsAppRuntimeComposition.RecordFailure(
                ex,
                "WA_PENDING_DELETION_UNLINK_FAILED")
            Return False
        End Try
    End Function

    Friend Function UpdateAdvancedSessionAsync(request As SilaWhatsAppSessionUpdateRequest,
                                               cancellationToken As CancellationToken) _
                                          As Task(Of SilaWhatsAppSessionAdministrationSummary)
        Return _administration.UpdateAsync(_authenticatedUserNumber, request, cancellationToken)
    End Function

    Friend Function RestartAdvancedSessionAsync(cancellationToken As CancellationToken) As Task
        Return _administration.RestartAsync(_authenticatedUserNumber, cancellationToken)
    End Function

    Friend Function ReadSessionUserAsync(cancellationToken As CancellationToken) _
                                    As Task(Of SilaWhatsAppSessionUserInfo)
        Return _administration.GetUserInfoAsync(_authenticatedUserNumber, cancellationToken)
    End Function

    Friend Function ReadSessionLogsAsync(page As Integer,
                                         perPage As Integer,
                                         cancellationToken As CancellationToken) _
                                    As Task(Of SilaWhatsAppSessionLogPage)
        Return _administration.GetLogsAsync(_authenticatedUserNumber, page, perPage, cancellationToken)
    End Function

    Friend Function CheckWhatsAppPhoneAsync(recipientE164 As String,
                                            cancellationToken As CancellationToken) _
                                       As Task(Of SilaWhatsAppPhoneVerificationResult)
        Return _administration.CheckPhoneAsync(_authenticatedUserNumber, recipientE164, cancellationToken)
    End Function

    Friend Function RegenerateSessionKeyAsync(cancellationToken As CancellationToken) As Task
        Return _administration.RegenerateKeyAsync(_authenticatedUserNumber, cancellationToken)
    End Function

    Friend Function ResolvePreparedSessionKeyByRegenerateAsync(cancellationToken As CancellationToken) As Task
        Return _administration.ResolvePreparedByRegenerateAsync(_authenticatedUserNumber, cancellationToken)
    End Function

    Friend Function ResolvePreparedSessionKeyByDeleteAsync(cancellationToken As CancellationToken) As Task
        Return _administration.ResolvePreparedByDeleteAsync(_authenticatedUserNumber, cancellationToken)
    End Function

    Friend Function ReadSessionKeyRecoveryStatus() As SilaWhatsAppSessionRecoveryStatus
        Return _administration.GetRecoveryStatus(_authenticatedUserNumber)
    End Function

    ''' <summary>
    ''' Same local recovery as RecoverSessionKeyIfPossible, but the resulting status is returned.
    ''' </summary>
    Friend Function RecoverSessionKeyLocally() As SilaWhatsAppSessionRecoveryStatus
        Return _administration.RecoverLocal(_authenticatedUserNumber)
    End Function

    ''' <summary>
    ''' Gate for an operation on the bound session: no key-store recovery, an existing enabled row
    ''' in Independent or SharedQueueDispatcher mode, a bound session id, and no pending cleanup. A
    ''' blank providedSessionId skips the binding check. Otherwise its trimmed value must equal the
    ''' bound id ordinally, so " abc " matches a bound "abc" but "ABC" does not.
    ''' </summary>
    Private Function RequireSessionOperationState(providedSessionId As String) As SilaWhatsAppCenterDeviceState
        If _keyStore.HasAnyRecovery() Then
            Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If
        Dim state = _centerRepository.ReadDevice(_deviceFingerprint)
        If state Is Nothing OrElse Not state.Exists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        If Not state.IsEnabled Then Throw New InvalidOperationException("WA_DEVICE_DISABLED")
        If state.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso
           state.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher Then
            Throw New InvalidOperationException("WA_DEVICE_NOT_DISPATCHER")
        End If
        If String.IsNullOrWhiteSpace(state.SessionId) Then Throw New InvalidOperationException("WA_SESSION_NOT_CONFIGURED")
        If Not String.IsNullOrWhiteSpace(providedSessionId) AndAlso
           Not String.Equals(providedSessionId.Trim(), state.SessionId, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
        End If
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        End If
        Return state
    End Function

    ''' <summary>
    ''' Re-check after an await: administrator rights, then an existing enabled row still bound to
    ''' sessionId, then no key-store recovery. Because the row check comes first, a changed binding
    ''' reports WA_ADMIN_STATE_CHANGED even if recovery is also pending.
    ''' </summary>
    Private Sub RequireSameSessionAfterAwait(sessionId As String)
        EnsureAdministratorAccess()
        Dim current = _centerRepository.ReadDevice(_deviceFingerprint)
        If current Is Nothing OrElse
           Not current.Exists OrElse
           Not current.IsEnabled OrElse
           Not String.Equals(current.SessionId, sessionId, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
        End If
        If _keyStore.HasAnyRecovery() Then
            Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If
    End Sub

    ''' <summary>
    ''' Copies the batch id, validation and retry flags, delay range and pause settings into a new
    ''' options object.
    ''' </summary>
    Private Shared Function CopyBatchOptions(options As VelratoWhatsAppBatchOptions) As VelratoWhatsAppBatchOptions
        Return New VelratoWhatsAppBatchOptions() With {
            .BatchId = options.BatchId,
            .ValidateNumbers = options.ValidateNumbers,
            .RetryDefiniteFailures = options.RetryDefiniteFailures,
            .DelayMinSeconds = options.DelayMinSeconds,
            .DelayMaxSeconds = options.DelayMaxSeconds,
            .PauseEveryCount = options.PauseEveryCount,
            .PauseMinSeconds = options.PauseMinSeconds,
            .PauseMaxSeconds = options.PauseMaxSeconds
        }
    End Function

    ''' <summary>
    ''' Throws WA_MUTATION_UNAUTHORIZED when the policy denies ordinary changes for this user; reads
    ''' of queue and device data use it as well.
    ''' </summary>
    Private Sub EnsureMutationAccess()
        If Not _authorization.CanMutate(_authenticatedUserNumber) Then
            Throw New InvalidOperationException("WA_MUTATION_UNAUTHORIZED")
        End If
    End Sub

    ''' <summary>
    ''' Throws WA_ADMIN_MUTATION_UNAUTHORIZED when the policy denies administrator changes for this
    ''' user.
    ''' </summary>
    Private Sub EnsureAdministratorAccess()
        If Not _authorization.CanAdminMutate(_authenticatedUserNumber) Then
            Throw New InvalidOperationException("WA_ADMIN_MUTATION_UNAUTHORIZED")
        End If
    End Sub

    ''' <summary>
    ''' Only the worker lifecycle is disposed here; the other fields are not.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _workerLifecycle.Dispose()
    End Sub

    ''' <summary>
    ''' Creates a provider session and binds it to this device. The device state is checked after
    ''' the lease is taken, again inside the create reservation, and again after the provider
    ''' returns. The created details, together with callbacks for marking recovery, saving the key,
    ''' associating, remote deletion and local cleanup, then go to the creation orchestrator.
    ''' </summary>
    Public Async Function CreateSessionAsync(request As VelratoWhatsAppSessionCreateRequest,
                                             cancellationToken As CancellationToken) _
                                        As Task(Of VelratoWhatsAppSessionDetails)
        ' Without resource authorization, every create checkpoint skips the resource check.
        Dim resourceOperation = If(_resourceAuthorization Is Nothing,
                                   Nothing,
                                   _resourceAuthorization.BeginOperation())
        Dim details As VelratoWhatsAppSessionDetails = Nothing
        Try
            ' The administration lease is held for the whole create, including the provider call
            ' and persistence, and released on return or exception.
            Using lease = Await _administrationCoordinator.AcquireAsync(cancellationToken) _
                    .ConfigureAwait(False)
                NotifyAdministrationLeaseAcquired("create")
                RequireCreateOperationState(resourceOperation)
                ' The reservation keyed by the owner fingerprint wraps the provider call, and the
                ' gate runs again inside it against the row as it is at that moment.
                details = Await SilaWhatsAppSessionCreateReservation.ExecuteAsync(
                    _sessionCreateReservationKey,
                    Async Function()
                        Dim state = RequireCreateOperationState(resourceOperation)
                        Dim created As VelratoWhatsAppSessionDetails = Nothing
                        Try
                            ' The preflight receives the row's existence, bound session id and
                            ' cleanup ids together with the provider call.
                            created = Await SilaWhatsAppSessionCreatePreflight.ExecuteAsync(
                                state.Exists,
                                state.SessionId,
                                state.PendingRemoteCleanupSessionId,
                                state.PendingLocalCleanupSessionId,
                                Function() _provider.CreateSessionAsync(request, cancellationToken)) _
                                .ConfigureAwait(False)
                            ' Checked before persistence starts, but any failure found here is
                            ' raised only by the association callback.
                            Dim postProviderFailure = ValidateCreateStateAfterRemote(
                                state,
                                resourceOperation)
                            Dim recoveryRowVersion As Byte() = Nothing
                            ' Remote deletion is given CancellationToken.None, so cancelling the
                            ' caller's token does not cancel that cleanup request.
                            Await SilaWhatsAppSessionCreationOrchestrator.PersistAsync(
                                created,
                                Sub()
                                    ' Marks recovery for the new session id with both flags True,
                                    ' then re-reads the row version and fires the test hook.
                                    _repository.MarkSessionRecovery(
                                        _deviceFingerprint,
                                        created.SessionId,
                                        True,
                                        True,
                                        _authenticatedUserNumber)
                                    recoveryRowVersion = _centerRepository.ReadDevice(_deviceFingerprint).RowVersion
                                    Dim recoveryHook = TestAfterCreateRecoveryMarkerPersisted
                                    If recoveryHook IsNot Nothing Then
                                        recoveryHook()
                                    End If
                                End Sub,
                                Sub(id, key) _keyStore.Save(id, key),
                                Sub(persistedDetails)
                                    ' The resource operation is checked once more just before the
                                    ' association write.
                                    If resourceOperation IsNot Nothing Then
                                        resourceOperation.EnsureCurrent()
                                    End If
                                    ValidateCreateAssociationAfterRemote(state,
                                                                         persistedDetails,
                                                                         postProviderFailure)
                                End Sub,
                                Function(id) _provider.DeleteSessionAsync(id, CancellationToken.None),
                                Sub(id) _repository.CompleteRemoteSessionDeletion(
                                    _deviceFingerprint,
                                    id,
                                    _authenticatedUserNumber),
                                Sub(id) _keyStore.Clear(id),
                                Sub(id) _repository.CompleteLocalCleanup(_deviceFingerprint, id)) _
                                .ConfigureAwait(False)
                            Return created
                        Finally
                            ' The API key is cleared on every exit from this block, including when
                            ' persistence throws; it is handed to storage through the key-store
                            ' save callback.
                            If created IsNot Nothing Then
                                created.ApiKey = Nothing
                            End If
                        End Try
                    End Function) _
                    .ConfigureAwait(False)
                Return details
            End Using
        Finally
            ' Runs after the return value is captured. Because details is a reference, the caller
            ' receives it with ApiKey already Nothing.
            If details IsNot Nothing Then
                details.ApiKey = Nothing
            End If
        End Try
    End Function

    Public Async Function ConnectSessionAsync(sessionId As String,
                                              cancellationToken As CancellationToken) _
                                         As Task(Of SilaWhatsAppSessionConnectionResult)
        Return Await _administration.ConnectAsync(
            _authenticatedUserNumber,
            sessionId,
            cancellationToken) _
            .ConfigureAwait(False)
    End Function

    Public Async Function RefreshSessionStatusAsync(sessionId As String,
                                                    cancellationToken As CancellationToken) _
                                               As Task(Of SilaWhatsAppSessionStatusResult)
        Return Await _administration.RefreshStatusAsync(
            _authenticatedUserNumber,
            sessionId,
            cancellationToken) _
            .ConfigureAwait(False)
    End Function

    Public Async Function DisconnectSessionAsync(sessionId As String,
                                                 cancellationToken As CancellationToken) _
                                            As Task(Of SilaWhatsAppSessionStatusResult)
        Return Await _administration.DisconnectAsync(
            _authenticatedUserNumber,
            sessionId,
            cancellationToken) _
            .ConfigureAwait(False)
    End Function

    Public Async Function DeleteSessionAsync(sessionId As String,
                                             cancellationToken As CancellationToken) As Task
        Await _administration.DeleteAsync(_authenticatedUserNumber, sessionId, cancellationToken) _
            .ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Starts a background task that is never awaited. If a deletion is pending, it is completed
    ''' without cancellation. An incomplete result is recorded under its diagnostic code and any
    ''' exception under WA_PENDING_DELETION_REPAIR_FAILED, so nothing reaches the caller.
    ''' </summary>
    Friend Sub BeginBackgroundPendingDeletionRepair()
        Task.Run(Async Function()
                     Try
                         ' When nothing is pending, the task ends without asking the
                         ' administration to complete anything.
                         If ReadPendingDeletion() Is Nothing Then Return

                         Dim result = Await CompletePendingDeletionAsync(CancellationToken.None) _
                             .ConfigureAwait(False)
                         If Not result.Completed Then
                             VelratoWhatsAppRuntimeComposition.RecordFailure(
                                 New InvalidOperationException(result.DiagnosticCode),
                                 result.DiagnosticCode)
                         End If
                     Catch ex As Exception
                         VelratoWhatsAppRuntimeComposition.RecordFailure(
                             ex, "WA_PENDING_DELETION_REPAIR_FAILED")
                     End Try
                 End Function)
    End Sub
End Class
