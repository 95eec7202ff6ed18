' Keeps a SQL Server outbox of WhatsApp jobs and moves each job through leased states. Enqueue
' writes a job keyed by its request id in one serializable transaction, along with source guard
' checks, an optional temporary attachment and an optional account phone save. When the same
' request arrives again with identical content, Enqueue returns the earlier job instead of
' inserting a second one. A dispatcher first takes a session-wide worker lease, then ClaimOne
' hands out one queued job under a new job lease token. Transition or
' ReturnClaimForSessionRecovery move that job only while its status and token still match.
' RecoverExpired, the purge methods and the session deletion steps clean up after expired leases,
' finished jobs and removed sessions.
Imports System.Data.SqlClient
Imports System.IO

''' <summary>Persists WhatsApp jobs and their temporary attachments in SQL Server.</summary>
Public NotInheritable Class SilaWhatsAppQueueRepository
    Implements ISilaWhatsAppQueueStore, ISilaWhatsAppSourceDispatchGate, ISilaWhatsAppSessionStatusSink

    Friend Sub RecordSessionStatus(deviceFingerprint As String, sessionId As String,
                                   status As SilaWhatsAppSessionStatus) _
        Implements ISilaWhatsAppSessionStatusSink.RecordSessionStatus
        If String.IsNullOrWhiteSpace(deviceFingerprint) OrElse String.IsNullOrWhiteSpace(sessionId) Then Return
        Using connection As New SqlConnection(_connectionString),
              command As New SqlCommand("UPDATE dbo.TblWhatsAppDeviceConfig SET SessionStatus=@Status,UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device AND SessionId=@Session AND SessionStatus<>@Status", connection)
            ' The status is stored as its integer enum value, so the column and the enum must keep
            ' the same numbering.
            command.Parameters.Add("@Status", SqlDbType.Int).Value = CInt(status)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
            command.Parameters.Add("@Session", SqlDbType.NVarChar, 200).Value = sessionId
            connection.Open()
            ' The affected-row count is discarded: an unknown device, a stale session or an
            ' unchanged status all end silently.
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Enqueue calls this for every SourceKind starting with "CRM." after the outbox row is
    ''' inserted, inside the same serializable transaction. It refuses by throwing, which makes
    ''' Enqueue roll the insert back. Leaving it unset makes every CRM enqueue fail with an
    ''' InvalidOperationException.
    ''' </summary>
    Public Property SourceEnqueueGuard As Action(Of SqlConnection, SqlTransaction, SilaWhatsAppEnqueueRequest)
    ''' <summary>
    ''' SourceDispatchAllowed calls this for "CRM." jobs, passing an open connection that has no
    ''' transaction and the job's RequestId. When it is unset, those jobs are never allowed to
    ''' dispatch.
    ''' </summary>
    Public Property SourceDispatchGuard As Func(Of SqlConnection, Guid, Boolean)
    ''' <summary>
    ''' Enqueue-time check for SourceKind "SilaAi.WebDocument", run inside the enqueue transaction
    ''' after the insert. It refuses by throwing. When it is unset, Enqueue throws
    ''' UnauthorizedAccessException for that kind.
    ''' </summary>
    Public Property AiSourceEnqueueGuard As Action(Of SqlConnection, SqlTransaction, SilaWhatsAppEnqueueRequest)
    ''' <summary>
    ''' Dispatch-time check for "SilaAi.WebDocument" jobs. It receives the connection, the
    ''' RequestId, the creating user id (-1 when CreatedByUser is NULL) and the SourceId. When it is
    ''' unset, those jobs are refused.
    ''' </summary>
    Public Property AiSourceDispatchGuard As Func(Of SqlConnection, Guid, Long, String, Boolean)
    ''' <summary>
    ''' Used for Archive jobs whose SourceId starts with "center:", at enqueue with the enqueue
    ''' transaction and at dispatch with Nothing as the transaction. It signals refusal by throwing.
    ''' Enqueue lets that exception roll back the insert, while SourceDispatchAllowed turns any
    ''' exception into False.
    ''' </summary>
    Public Property ArchiveSharingGuard As Action(Of SqlConnection, SqlTransaction, String, Long)
    ''' <summary>
    ''' Fallback permission for saving a missing account phone. SaveMissingAccountPhone consults it
    ''' only when the transaction-aware delegate below is unset and the request carries a user id.
    ''' </summary>
    Public Property AccountPhoneSaveAllowed As Func(Of Long, Boolean)
    ''' <summary>
    ''' Preferred permission for saving a missing account phone. It receives the enqueue connection
    ''' and transaction, so its own reads join the serialized enqueue. When it is set, it alone
    ''' decides and the fallback above is ignored.
    ''' </summary>
    Public Property AccountPhoneSaveWithinAllowed As Func(Of SqlConnection, SqlTransaction, Long, Boolean)

    ''' <summary>Authorizes dispatch of a queued job according to its source kind.</summary>
    Public Function SourceDispatchAllowed(outboxId As Long) As Boolean _
        Implements ISilaWhatsAppSourceDispatchGate.SourceDispatchAllowed
        ' Reads the job's source fields first, then routes by SourceKind, and the branch order
        ' matters. Only Archive rows whose SourceId starts with "center:" reach the archive guard;
        ' any other Archive row falls through to the final rule and is allowed. Example:
        ' SourceKind "Archive", SourceId "center:12" and NULL CreatedByUser give actor -1 and
        ' return False. With SourceId "file:3" the row skips every branch, is not "CRM.", and
        ' returns True. An OutboxId with no row returns False.
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT SourceKind,RequestId,SourceId,CreatedByUser FROM dbo.TblWhatsAppOutbox WHERE OutboxId=@id", connection)
                command.Parameters.AddWithValue("@id", outboxId)
                Dim sourceKind As String
                Dim requestId As Guid
                Dim sourceId As String
                Dim actorUserId As Long
                ' The reader is disposed before any guard runs, so every guard gets the connection
                ' with no result set still open.
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return False
                    ' Convert.ToString turns a NULL column into an empty string. A NULL SourceKind
                    ' therefore matches no branch and ends at the final rule, which allows it. A
                    ' NULL SourceId likewise reaches the guards as an empty string.
                    sourceKind = Convert.ToString(reader(0))
                    requestId = reader.GetGuid(1)
                    sourceId = Convert.ToString(reader(2))
                    ' -1 stands for "no creating user". The archive branch refuses it outright,
                    ' while the AI, report and financial checks receive it as given.
                    actorUserId = If(reader.IsDBNull(3), -1L, Convert.ToInt64(reader(3)))
                End Using
                If sourceKind = "Archive" AndAlso sourceId.StartsWith("center:", StringComparison.Ordinal) Then
                    If actorUserId < 0 OrElse ArchiveSharingGuard Is Nothing Then Return False
                    ' A denial and any other failure inside the guard both become False, so an
                    ' archive job dispatches only when the guard returns normally.
                    Try : ArchiveSharingGuard.Invoke(connection, Nothing, sourceId, actorUserId) : Return True : Catch : Return False : End Try
                End If
                If sourceKind = "SilaAi.WebDocument" Then
                    Return AiSourceDispatchGuard IsNot Nothing AndAlso
                           AiSourceDispatchGuard.Invoke(connection, requestId, actorUserId, sourceId)
                End If
                If sourceKind = "SilaAi.Report" Then
                    ' Report and financial jobs are judged by fixed routines rather than
                    ' replaceable delegates, and these routines also receive the connection
                    ' string.
                    Return SilaReportStudioDelivery.CanDispatch(connection, requestId, actorUserId, sourceId, _connectionString)
                End If
                If sourceKind = "SilaWeb.Financial" Then
                    Return SilaWebRequests.CanDispatchFinancialMessage(
                        connection, requestId, actorUserId, sourceId, _connectionString)
                End If
                ' Anything not handled above and not prefixed "CRM." is allowed, including the
                ' empty kind produced from a NULL column.
                If Not sourceKind.StartsWith("CRM.", StringComparison.Ordinal) Then Return True
                If SourceDispatchGuard Is Nothing Then Return False
                Return SourceDispatchGuard.Invoke(connection, requestId)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Backing field for the hook below. It is Shared, so one value applies to every repository
    ''' instance in the process.
    ''' </summary>
    Private Shared _beforeAcquireBatchTransitionLockForTests As Action(Of Guid)

    ''' <summary>
    ''' Hook invoked with the batch id just before AcquireBatchTransitionLock requests its app lock.
    ''' It lets a caller observe the moment a Transition or session-recovery return is about to wait
    ''' on a batch. It is Nothing by default, and then nothing is invoked.
    ''' </summary>
    Friend Shared Property BeforeAcquireBatchTransitionLockForTests As Action(Of Guid)
        Get
            Return _beforeAcquireBatchTransitionLockForTests
        End Get
        Set(value As Action(Of Guid))
            _beforeAcquireBatchTransitionLockForTests = value
        End Set
    End Property
    ''' <summary>
    ''' Used to open a fresh connection in every public method; no connection is kept between calls.
    ''' </summary>
    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Enqueue consults this before any database work. The batch pause, resume and cancel methods
    ''' also hand it to VelratoWhatsAppCampaignRepository.
    ''' </summary>
    Private ReadOnly _authorizationPolicy As ISilaWhatsAppQueueAuthorizationPolicy
    ''' <summary>
    ''' Thrown for every kind of mismatch when a request id is replayed with different content, or
    ''' when the stored rows are not in the expected shape.
    ''' </summary>
    Private Const RequestConflictDiagnostic As String = "SILA_WHATSAPP_REQUEST_ID_CONFLICT"

    ''' <summary>Creates a repository for the supplied SQL Server.</summary>
    ''' <remarks>A blank connection string or missing policy fails closed.</remarks>
    Public Sub New(connectionString As String, authorizationPolicy As ISilaWhatsAppQueueAuthorizationPolicy)
        ' Both checks run before anything is stored, so an instance cannot exist with a blank
        ' connection string or a missing policy.
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("A SQL connection string is required.", NameOf(connectionString))
        If authorizationPolicy Is Nothing Then Throw New ArgumentNullException(NameOf(authorizationPolicy))
        _connectionString = connectionString
        _authorizationPolicy = authorizationPolicy
    End Sub

    ''' <summary>
    ''' Hashes the connection string with the same scheme used for session lock names. This gives a
    ''' fixed-length key that is equal for repositories built on the same connection string. The key
    ''' holds the SHA-256 hex digest, not the connection string text.
    ''' </summary>
    Friend ReadOnly Property MaintenanceOwnerKey As String
        Get
            Return SessionLeaseResource(_connectionString)
        End Get
    End Property

    ''' <summary>
    ''' Shared callback raised by Enqueue after a new job has committed; it is not raised when an
    ''' existing request id is replayed. Enqueue copies it to a local first, so a concurrent reset
    ''' between the null check and the call cannot cause a NullReferenceException. If the callback
    ''' throws, the caller receives the exception although the job is already committed, because
    ''' Enqueue skips the rollback once the transaction has completed.
    ''' </summary>
    Public Shared Property EnqueueCommitted As Action
    ''' <summary>Atomically persists a validated queued request and its optional temporary attachment.</summary>
    Public Function Enqueue(request As SilaWhatsAppEnqueueRequest) As SilaWhatsAppOutboxJob Implements ISilaWhatsAppQueueStore.Enqueue
        ' A missing request is reported with the same request-id message as an empty id.
        If request Is Nothing Then Throw New ArgumentException("A request id is required.", NameOf(request))
        ' All later steps read this private copy. A caller that changes its request object or
        ' attachment array during the call therefore cannot make the stored values differ from the
        ' validated ones.
        Dim queueRequest = SnapshotQueueRequest(request)
        If queueRequest.RequestId = Guid.Empty Then Throw New ArgumentException("A request id is required.", NameOf(request))
        If String.IsNullOrWhiteSpace(queueRequest.CreatingDeviceFingerprint) Then Throw New ArgumentException("A creating device fingerprint is required.", NameOf(request))
        ' Length limits are checked before a connection is opened, so oversize fields fail with a
        ' diagnostic code instead of a SQL truncation error part way through the transaction.
        ValidateQueueStorageLengths(queueRequest)
        ' The authorization policy sees only the user id, SourceKind and SourceId; source-specific
        ' guards run later, after the row exists.
        If Not _authorizationPolicy.CanEnqueue(queueRequest.UserId, queueRequest.SourceKind, queueRequest.SourceId) Then
            Throw New InvalidOperationException("SILA_WHATSAPP_ENQUEUE_UNAUTHORIZED")
        End If
        ' The normalized recipient is what gets stored and what a replay is compared against, so
        ' the raw text supplied by the caller never reaches the table.
        Dim normalizedRecipient As String = VelratoWhatsAppE164.Normalize(queueRequest.RecipientE164)
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            ' Serializable isolation, together with the request app lock, keeps the existence
            ' check, the insert, every guard read and the phone save in one unit that commits or
            ' rolls back together.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' Serializes all enqueues that share this request id, waiting up to 30
                    ' seconds. The lock belongs to the transaction and is released at commit or
                    ' rollback.
                    AcquireRequestLock(connection, transaction, queueRequest.RequestId)
                    ' Idempotent replay: when the id already exists, VerifyExistingRequest must
                    ' prove every durable field and the attachment identical before the stored job
                    ' is returned; otherwise it throws the conflict diagnostic. A replay runs no
                    ' source guard, saves no phone and does not raise EnqueueCommitted.
                    Dim existing = ReadByRequestId(connection, transaction, queueRequest.RequestId)
                    If existing IsNot Nothing Then
                        VerifyExistingRequest(connection, transaction, existing, queueRequest, normalizedRecipient)
                        transaction.Commit()
                        Return existing
                    End If
                    ' The creating device must already have a configuration row; otherwise nothing
                    ' is inserted.
                    Dim creator = GetDeviceWithin(connection, transaction, queueRequest.CreatingDeviceFingerprint)
                    If creator Is Nothing Then Throw New InvalidOperationException("SILA_WHATSAPP_DEVICE_NOT_CONFIGURED")
                    ' A SharedQueueMember hands its jobs to its configured dispatcher device,
                    ' while any other mode dispatches its own jobs. Example: member device M with
                    ' DispatcherFingerprint D stores D as the assigned dispatcher along with D's
                    ' SessionId. A device in another mode stores itself and its own SessionId.
                    Dim dispatcherFingerprint = If(creator.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember,
                        creator.DispatcherFingerprint, creator.DeviceFingerprint)
                    If String.IsNullOrWhiteSpace(dispatcherFingerprint) Then Throw New InvalidOperationException("SILA_WHATSAPP_DISPATCHER_NOT_CONFIGURED")
                    ' The dispatcher row is looked up again only for shared members; otherwise the
                    ' creator row already read is reused.
                    Dim dispatcher = If(creator.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember,
                        GetDeviceWithin(connection, transaction, dispatcherFingerprint), creator)
                    ' The dispatcher's current SessionId is copied onto the job, and ClaimOne
                    ' hands the job only to a worker using that same session. A job queued before
                    ' a session change therefore stays with the old session id.
                    If dispatcher Is Nothing OrElse String.IsNullOrWhiteSpace(dispatcher.SessionId) Then Throw New InvalidOperationException("SILA_WHATSAPP_DISPATCHER_SESSION_NOT_CONFIGURED")
                    Dim outboxId As Long
                    Try
                        Using command As New SqlCommand(
                            "INSERT dbo.TblWhatsAppOutbox(RequestId,BatchId,RecipientE164,MessageText,MessageKind,SourceKind,SourceId,CreatedDeviceFingerprint,AssignedDispatcherFingerprint,SessionId,JobStatus,IsPaused,AttemptCount,CreatedByUser,UpdatedByUser) OUTPUT INSERTED.OutboxId VALUES(@RequestId,@BatchId,@Recipient,@Text,@Kind,@SourceKind,@SourceId,@CreatedDevice,@Dispatcher,@SessionId,0,0,0,@User,@User);", connection, transaction)
                            command.Parameters.Add("@RequestId", SqlDbType.UniqueIdentifier).Value = queueRequest.RequestId
                            command.Parameters.Add("@BatchId", SqlDbType.UniqueIdentifier).Value = DbValue(queueRequest.BatchId)
                            command.Parameters.Add("@Recipient", SqlDbType.NVarChar, 32).Value = normalizedRecipient
                            ' The defaults here (empty text, MessageKind "Text") and the trimmed
                            ' fingerprint below are the same ones VerifyExistingRequest applies. A
                            ' replay with Nothing in these fields therefore still matches the
                            ' stored row.
                            command.Parameters.Add("@Text", SqlDbType.NVarChar).Value = If(queueRequest.Text, String.Empty)
                            command.Parameters.Add("@Kind", SqlDbType.NVarChar, 30).Value = If(queueRequest.MessageKind, "Text")
                            command.Parameters.Add("@SourceKind", SqlDbType.NVarChar, 100).Value = DbValue(queueRequest.SourceKind)
                            command.Parameters.Add("@SourceId", SqlDbType.NVarChar, 200).Value = DbValue(queueRequest.SourceId)
                            command.Parameters.Add("@CreatedDevice", SqlDbType.NVarChar, 200).Value = queueRequest.CreatingDeviceFingerprint.Trim()
                            command.Parameters.Add("@Dispatcher", SqlDbType.NVarChar, 200).Value = dispatcherFingerprint
                            command.Parameters.Add("@SessionId", SqlDbType.NVarChar, 200).Value = dispatcher.SessionId
                            command.Parameters.Add("@User", SqlDbType.BigInt).Value = DbValue(queueRequest.UserId)
                            outboxId = Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                        End Using
                    Catch exception As SqlException When exception.Number = 2601 OrElse exception.Number = 2627
                        ' A duplicate-key error (2601 or 2627) means another row with this request
                        ' id appeared despite the app lock, so the stored row is re-read and
                        ' treated as a replay. If the re-read still finds nothing, the original
                        ' SqlException is rethrown and the outer handler rolls back.
                        Dim raced = ReadByRequestId(connection, transaction, queueRequest.RequestId)
                        If raced Is Nothing Then Throw
                        VerifyExistingRequest(connection, transaction, raced, queueRequest, normalizedRecipient)
                        transaction.Commit()
                        Return raced
                    End Try
                    ' Source guards run after the insert, inside the same transaction, so they can
                    ' see the new row. Any exception they throw is caught below and rolls back the
                    ' insert together with everything else.
                    If If(queueRequest.SourceKind, "").StartsWith("CRM.", StringComparison.Ordinal) Then
                        If SourceEnqueueGuard Is Nothing Then Throw New InvalidOperationException("CRM source policy is unavailable")
                        SourceEnqueueGuard.Invoke(connection, transaction, queueRequest)
                    End If
                    ' Archive sharing from a "center:" source needs both a user id and the guard;
                    ' without either, the enqueue is refused before the guard is called.
                    If queueRequest.SourceKind = "Archive" AndAlso
                       If(queueRequest.SourceId, "").StartsWith("center:", StringComparison.Ordinal) Then
                        If Not queueRequest.UserId.HasValue OrElse ArchiveSharingGuard Is Nothing Then _
                            Throw New UnauthorizedAccessException("Archive sharing policy is unavailable")
                        ArchiveSharingGuard.Invoke(connection, transaction, queueRequest.SourceId, queueRequest.UserId.Value)
                    End If
                    ' Report and financial sources are checked by fixed routines that receive the
                    ' enqueue transaction and fail the enqueue by throwing.
                    If queueRequest.SourceKind = "SilaAi.Report" Then
                        SilaReportStudioDelivery.VerifyQueue(connection, transaction, queueRequest, _connectionString)
                    End If
                    If queueRequest.SourceKind = "SilaAi.WebDocument" Then
                        If AiSourceEnqueueGuard Is Nothing Then Throw New UnauthorizedAccessException("AI document authority is unavailable")
                        AiSourceEnqueueGuard.Invoke(connection, transaction, queueRequest)
                    End If
                    If queueRequest.SourceKind = "SilaWeb.Financial" Then
                        SilaWebRequests.VerifyFinancialMessageQueue(connection, transaction, queueRequest)
                    End If
                    ' The attachment is inserted only after every guard has passed.
                    ' InsertAttachment may itself throw a validation diagnostic, which rolls back
                    ' the whole job.
                    If queueRequest.Attachment IsNot Nothing Then
                        InsertAttachment(connection, transaction, outboxId, queueRequest.Attachment)
                    End If
                    ' Keep the missing-account phone save inside the same serialized
                    ' enqueue transaction. The stored recipient is canonical, while
                    ' the optional guard cannot authorize a different account.
                    Dim job = ReadById(connection, transaction, outboxId)
                    ' The phone-save outcome is reported only through flags set on this job
                    ' object. They are not columns of the outbox row, so a later replay of the
                    ' same request id returns a job without them.
                    SaveMissingAccountPhone(connection, transaction, queueRequest,
                        normalizedRecipient, job)
                    ' Commit comes before the callback, so the callback only ever observes
                    ' committed jobs.
                    transaction.Commit()
                    Dim onCommitted = EnqueueCommitted
                    If onCommitted IsNot Nothing Then onCommitted()
                    Return job
                Catch
                    ' A transaction that has committed, or that SQL Server has already rolled
                    ' back, no longer has a connection. The check keeps a second exception from
                    ' Rollback from hiding the original one.
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>Takes a private copy of the request and its attachment bytes.</summary>
    Private Shared Function SnapshotQueueRequest(source As SilaWhatsAppEnqueueRequest) _
        As SilaWhatsAppEnqueueRequest
        ' The attachment is rebuilt field by field and its byte array cloned, so later changes to
        ' the caller's array cannot alter what is hashed and stored.
        Dim attachment As SilaWhatsAppOutboxAttachment = Nothing
        If source.Attachment IsNot Nothing Then
            Dim temporaryBytes As Byte() = Nothing
            If source.Attachment.TemporaryBytes IsNot Nothing Then _
                temporaryBytes = DirectCast(source.Attachment.TemporaryBytes.Clone(), Byte())
            ' ActualSizeBytes is recomputed from the cloned array rather than copied, so a caller
            ' cannot report a size that differs from the bytes. A Nothing array gives Nothing
            ' here, which InsertAttachment later turns into 0.
            attachment = New SilaWhatsAppOutboxAttachment With {
                .AttachmentKind = source.Attachment.AttachmentKind,
                .SafeFileName = source.Attachment.SafeFileName,
                .MimeType = source.Attachment.MimeType,
                .SizeBytes = source.Attachment.SizeBytes,
                .Sha256 = source.Attachment.Sha256,
                .TemporaryBytes = temporaryBytes,
                .ActualSizeBytes = If(temporaryBytes Is Nothing,
                                      CType(Nothing, Long?),
                                      CType(temporaryBytes.LongLength, Long?)),
                .ValidationDiagnosticCode = source.Attachment.ValidationDiagnosticCode
            }
        End If
        ' Only the listed fields are carried over; strings are shared as they are, since they are
        ' immutable.
        Return New SilaWhatsAppEnqueueRequest With {
            .RequestId = source.RequestId,
            .BatchId = source.BatchId,
            .RecipientE164 = source.RecipientE164,
            .Text = source.Text,
            .MessageKind = source.MessageKind,
            .SourceKind = source.SourceKind,
            .SourceId = source.SourceId,
            .CreatingDeviceFingerprint = source.CreatingDeviceFingerprint,
            .UserId = source.UserId,
            .ConsentAccountId = source.ConsentAccountId,
            .AccountPhoneToSaveId = source.AccountPhoneToSaveId,
            .Attachment = attachment
        }
    End Function

    ''' <summary>
    ''' Fills in an account's phone from the job recipient when the account has none. It runs inside
    ''' the enqueue transaction, so the phone write commits or rolls back with the job. The outcome
    ''' goes to the job's AccountPhoneSaveDenied and AccountPhoneWasSaved flags. A missing, deleted
    ''' or already-phoned account leaves both flags untouched and does not fail the enqueue.
    ''' </summary>
    Private Sub SaveMissingAccountPhone(connection As SqlConnection,
                                        transaction As SqlTransaction,
                                        request As SilaWhatsAppEnqueueRequest,
                                        recipient As String,
                                        job As SilaWhatsAppOutboxJob)
        ' No account id, or an id of zero or less, means no phone save was requested.
        If Not request.AccountPhoneToSaveId.HasValue OrElse
           request.AccountPhoneToSaveId.Value <= 0 Then Return
        Dim country As String
        Dim mobile As String
        ' UPDLOCK,HOLDLOCK keep the account row locked until the enqueue commits, so another
        ' writer cannot fill the phone between this check and the update below.
        Using select1 As New SqlCommand(
            "SELECT ContCode,MobileNo FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) " &
            "WHERE TreeID=@Account AND ISNULL(Del,0)<>1",
            connection, transaction)
            select1.Parameters.Add("@Account", SqlDbType.BigInt).Value =
                request.AccountPhoneToSaveId.Value
            Using reader As SqlDataReader = select1.ExecuteReader()
                ' An account that does not exist or is marked deleted (Del=1) is skipped silently.
                If Not reader.Read() Then Return
                country = If(reader.IsDBNull(0), String.Empty, reader.GetString(0))
                mobile = If(reader.IsDBNull(1), String.Empty, reader.GetString(1))
            End Using
        End Using
        ' Only an account that VelratoWhatsAppE164.IsMissingAccountPhone reports as lacking a
        ' phone is changed; an existing phone is never overwritten here.
        If Not VelratoWhatsAppE164.IsMissingAccountPhone(country, mobile) Then Return
        ' With a user id and the transaction-aware delegate set, that delegate decides. Otherwise
        ' the fallback delegate decides if it is set. With no user id, or no delegate at all, the
        ' save is denied. Example: UserId 7 with only AccountPhoneSaveAllowed set calls
        ' AccountPhoneSaveAllowed(7). UserId Nothing is denied without calling anything.
        If Not If(request.UserId.HasValue AndAlso AccountPhoneSaveWithinAllowed IsNot Nothing,
        AccountPhoneSaveWithinAllowed.Invoke(connection,
            transaction, request.UserId.Value),
        request.UserId.HasValue AndAlso AccountPhoneSaveAllowed IsNot Nothing AndAlso
            AccountPhoneSaveAllowed.Invoke(request.UserId.Value)) Then
            ' A denial is reported on the job, but the enqueue itself continues and commits.
            job.AccountPhoneSaveDenied = True
            Return
        End If
        ' The UPDATE below writes country and mobile as they stand after this call, which receives
        ' the normalized recipient.
        VelratoWhatsAppE164.ToAccountFields(recipient, country, mobile)
        ' The edit stamp uses local time split into separate date and time columns, unlike the UTC
        ' timestamps used by the outbox tables.
        Dim saveDate As Date = Date.Now
        Using update As New SqlCommand(
            "UPDATE dbo.TblTree SET ContCode=@Country,MobileNo=@Mobile," &
            "EditUser=@User,EditDate=@Date,EditTime=@Time " &
            "WHERE TreeID=@Account AND ISNULL(Del,0)<>1",
            connection, transaction)
            update.Parameters.Add("@Account", SqlDbType.BigInt).Value =
                request.AccountPhoneToSaveId.Value
            update.Parameters.Add("@Country", SqlDbType.NVarChar, 10).Value = country
            update.Parameters.Add("@Mobile", SqlDbType.NVarChar, 20).Value = mobile
            update.Parameters.Add("@User", SqlDbType.BigInt).Value = request.UserId.Value
            update.Parameters.Add("@Date", SqlDbType.Date).Value = saveDate.Date
            update.Parameters.Add("@Time", SqlDbType.Time).Value = saveDate.TimeOfDay
            ' The flag is True only when exactly one account row changed.
            job.AccountPhoneWasSaved = update.ExecuteNonQuery() = 1
        End Using
    End Sub

    ''' <summary>
    ''' Rejects values longer than the SQL parameters that will carry them: MessageKind 30 (Nothing
    ''' counts as "Text"), SourceKind 100, SourceId 200, trimmed device fingerprint 200, attachment
    ''' file name 255. Example: a 201-character SourceId throws SILA_WHATSAPP_REQUEST_FIELD_TOO_LONG
    ''' before any connection opens. The fingerprint must already be non-null, which Enqueue checks
    ''' first.
    ''' </summary>
    Private Shared Sub ValidateQueueStorageLengths(
        request As SilaWhatsAppEnqueueRequest)
        If (If(request.MessageKind, "Text")).Length > 30 OrElse
           (request.SourceKind IsNot Nothing AndAlso request.SourceKind.Length > 100) OrElse
           (request.SourceId IsNot Nothing AndAlso request.SourceId.Length > 200) OrElse
           request.CreatingDeviceFingerprint.Trim().Length > 200 Then _
            Throw New InvalidOperationException("SILA_WHATSAPP_REQUEST_FIELD_TOO_LONG")
        ' An over-long file name uses the same diagnostic as InsertAttachment's file-name check,
        ' so callers see one code for both problems.
        If request.Attachment IsNot Nothing AndAlso request.Attachment.SafeFileName IsNot Nothing AndAlso
           request.Attachment.SafeFileName.Length > 255 Then
            Throw New InvalidOperationException("WA_ATTACHMENT_FILENAME_INVALID")
        End If
    End Sub

    ''' <summary>Compares all durable fields before replaying an existing request id.</summary>
    Private Shared Sub VerifyExistingRequest(connection As SqlConnection,
                                             transaction As SqlTransaction,
                                             existing As SilaWhatsAppOutboxJob,
                                             request As SilaWhatsAppEnqueueRequest,
                                             normalizedRecipient As String)
        ' Serializable request locking prevents a concurrent duplicate insert;
        ' this read proves the stored payload is semantically identical.
        Dim outboxId As Long
        ' Kept for the attachment check, which accepts a purged payload only for certain job
        ' statuses.
        Dim status As VelratoWhatsAppJobStatus
        ' Re-reads the full stored row, including columns ReadByRequestId does not return, and
        ' compares each one with the request after applying Enqueue's defaults. Text is compared
        ' ordinally, against the normalized recipient, with empty text for Nothing, "Text" for a
        ' missing kind and the trimmed fingerprint. BatchId and UserId use nullable equality.
        ' Example: stored text "Hi" and requested text "Hi " throw the conflict diagnostic.
        Using command As New SqlCommand(
            "SELECT OutboxId,BatchId,RecipientE164,MessageText,MessageKind," &
            "SourceKind,SourceId,CreatedDeviceFingerprint,CreatedByUser,JobStatus " &
            "FROM dbo.TblWhatsAppOutbox WHERE RequestId=@RequestId", connection, transaction)
            command.Parameters.Add("@RequestId", SqlDbType.UniqueIdentifier).Value = request.RequestId
            Using reader As SqlDataReader = command.ExecuteReader()
                ' The row found a moment earlier must still exist and have the same OutboxId;
                ' otherwise the replay is treated as a conflict.
                If Not reader.Read() Then Throw New InvalidOperationException(RequestConflictDiagnostic)
                outboxId = reader.GetInt64(0)
                status = CType(reader.GetInt32(9), VelratoWhatsAppJobStatus)
                If outboxId <> existing.OutboxId OrElse
                   Not Nullable.Equals(QueueNullableGuid(reader, 1), request.BatchId) OrElse
                   Not String.Equals(reader.GetString(2), normalizedRecipient, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(3), If(request.Text, String.Empty), StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(4), If(request.MessageKind, "Text"), StringComparison.Ordinal) OrElse
                   Not String.Equals(QueueNullableText(reader, 5), request.SourceKind, StringComparison.Ordinal) OrElse
                   Not String.Equals(QueueNullableText(reader, 6), request.SourceId, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(7), request.CreatingDeviceFingerprint.Trim(), StringComparison.Ordinal) OrElse
                   Not Nullable.Equals(QueueNullableLong(reader, 8), request.UserId) Then
                    Throw New InvalidOperationException(RequestConflictDiagnostic)
                End If
                ' Request ids are expected to be unique, so a second row is also a conflict.
                If reader.Read() Then Throw New InvalidOperationException(RequestConflictDiagnostic)
            End Using
        End Using
        VerifyExistingAttachment(connection, transaction, outboxId, status, request.Attachment)
    End Sub

    Private Shared Sub VerifyExistingAttachment(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                outboxId As Long,
                                                status As VelratoWhatsAppJobStatus,
                                                requested As SilaWhatsAppOutboxAttachment)
        ' Decides whether the request's attachment matches the one stored with the existing job.
        ' The query returns the first attachment row, its optional media blob and four link counts
        ' for that blob. Ordinal 16 counts links whose jobs are in status 0 to 3, 17 counts all
        ' links, 18 counts links in status 4, and 19 counts links in status 5 to 7 still inside
        ' their retention. When MediaBlobId is NULL, every count is 0.
        Using command As New SqlCommand(
            "SELECT a.AttachmentKind,a.SafeFileName,a.MimeType,a.SizeBytes,a.Sha256," &
            "a.TemporaryBytes,a.PurgedAtUtc,a.RetainUntilUtc,a.MediaBlobId," &
            "b.MediaBlobId,b.Sha256,b.SafeFileName,b.MimeType,b.SizeBytes,b.TemporaryBytes,b.RetainUntilUtc," &
            "(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId AND o.JobStatus IN (0,1,2,3))," &
            "(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar WHERE ar.MediaBlobId=a.MediaBlobId)," &
            "(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId AND o.JobStatus=4)," &
            "(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId AND o.JobStatus IN (5,6,7) AND (ar.RetainUntilUtc IS NULL OR ar.RetainUntilUtc>SYSUTCDATETIME())) " &
            "FROM dbo.TblWhatsAppOutboxAttachment a " &
            "LEFT JOIN dbo.TblWhatsAppMediaBlob b ON b.MediaBlobId=a.MediaBlobId " &
            "WHERE a.OutboxId=@Outbox ORDER BY a.AttachmentId", connection, transaction)
            command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
            Using reader As SqlDataReader = command.ExecuteReader()
                Dim hasStoredAttachment = reader.Read()
                ' When no attachment is requested, any stored attachment is a conflict.
                If requested Is Nothing Then
                    If hasStoredAttachment Then Throw New InvalidOperationException(RequestConflictDiagnostic)
                    Return
                End If
                ' A replay that names an attachment must carry its bytes, because the stored hash
                ' and any stored bytes still present are compared against them.
                If Not hasStoredAttachment OrElse requested.TemporaryBytes Is Nothing Then _
                    Throw New InvalidOperationException(RequestConflictDiagnostic)

                Dim requestedBytes = requested.TemporaryBytes
                ' The requested bytes are hashed here and compared case-insensitively with the
                ' stored lowercase hex digest.
                Dim requestedBlobSha = QueueComputeSha256(requestedBytes)
                Dim outboxSha As String = If(reader.IsDBNull(4), Nothing, reader.GetString(4))
                ' Metadata must match exactly, and the requested SizeBytes must equal the real
                ' length of the requested bytes. Example: 1,024 bytes sent with SizeBytes 1,000 is
                ' a conflict even if the stored row also says 1,000.
                If requestedBytes.Length <> requested.SizeBytes OrElse
                   Not String.Equals(reader.GetString(0), requested.AttachmentKind, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(1), requested.SafeFileName, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(2), requested.MimeType, StringComparison.Ordinal) OrElse
                   reader.GetInt64(3) <> requested.SizeBytes OrElse
                   Not String.Equals(outboxSha, requestedBlobSha, StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException(RequestConflictDiagnostic)
                End If

                Dim durableBytes As Byte() = Nothing
                ' Ordinal 8 is the attachment's own MediaBlobId; a non-NULL value means the
                ' payload lives in the shared blob row.
                Dim hasBlob = Not reader.IsDBNull(8)
                If hasBlob Then
                    ' For a blob-backed attachment, the attachment row must hold no bytes of its
                    ' own and the blob row must exist with the same id. The blob's hash, file
                    ' name, MIME type and size must all be present and equal to the request.
                    If Not reader.IsDBNull(5) OrElse reader.IsDBNull(9) OrElse
                       reader.GetInt64(8) <> reader.GetInt64(9) OrElse
                       reader.IsDBNull(10) OrElse reader.IsDBNull(11) OrElse
                       reader.IsDBNull(12) OrElse reader.IsDBNull(13) OrElse
                       Not String.Equals(reader.GetString(10), requestedBlobSha, StringComparison.OrdinalIgnoreCase) OrElse
                       Not String.Equals(reader.GetString(11), requested.SafeFileName, StringComparison.Ordinal) OrElse
                       Not String.Equals(reader.GetString(12), requested.MimeType, StringComparison.Ordinal) OrElse
                       reader.GetInt64(13) <> requested.SizeBytes Then _
                        Throw New InvalidOperationException(RequestConflictDiagnostic)
                    ' Durable bytes come from the blob when one is linked, otherwise from the
                    ' attachment row; either may already have been purged to NULL.
                    If Not reader.IsDBNull(14) Then durableBytes = CType(reader.GetValue(14), Byte())
                ElseIf Not reader.IsDBNull(5) Then
                    durableBytes = CType(reader.GetValue(5), Byte())
                End If

                ' While bytes remain, they must match the request byte for byte and by hash.
                If durableBytes IsNot Nothing Then
                    If durableBytes.LongLength <> requestedBytes.LongLength OrElse
                       Not QueueByteArraysEqual(durableBytes, requestedBytes) OrElse
                       Not String.Equals(QueueComputeSha256(durableBytes), requestedBlobSha,
                                         StringComparison.OrdinalIgnoreCase) Then _
                        Throw New InvalidOperationException(RequestConflictDiagnostic)
                Else
                    ' With no bytes left, the replay is accepted only if the job's or blob's
                    ' history explains the purge, as judged below.
                    Dim blobPurgedAtUtc As Date? =
                        If(reader.IsDBNull(6), CType(Nothing, Date?), reader.GetDateTime(6))
                    Dim blobRetainUntilUtc As Date? =
                        If(reader.IsDBNull(7), CType(Nothing, Date?), reader.GetDateTime(7))
                    ' For a blob, no linked job may be in status 0 to 3. In addition, either every
                    ' link must be in status 4, or no terminal link may still be retained and the
                    ' blob's RetainUntilUtc must have passed. Example: a blob with three links all
                    ' in status 4 passes; a blob with three links, one of them in status 2, fails
                    ' whatever the dates are.
                    If hasBlob Then
                        ' totalLinks receives ordinal 16 (links in status 0 to 3) and
                        ' activeQueuedLinks receives ordinal 17 (all links). acceptedLinks
                        ' receives ordinal 18, and expiredTerminalLinks receives ordinal 19, the
                        ' terminal links still retained.
                        Dim totalLinks = reader.GetInt32(16)
                        Dim activeQueuedLinks = reader.GetInt32(17)
                        Dim acceptedLinks = reader.GetInt32(18)
                        Dim expiredTerminalLinks = reader.GetInt32(19)
                        Dim retainUntil As Date? =
                            If(reader.IsDBNull(15), CType(Nothing, Date?), reader.GetDateTime(15))
                        Dim historicallyAcknowledged = activeQueuedLinks > 0 AndAlso
                            acceptedLinks = activeQueuedLinks
                        Dim expiredWithoutBytes = activeQueuedLinks > 0 AndAlso
                            expiredTerminalLinks = 0 AndAlso
                            retainUntil.HasValue AndAlso
                            Not retainUntil.Value > Date.UtcNow
                        If totalLinks <> 0 OrElse
                           Not historicallyAcknowledged AndAlso Not expiredWithoutBytes Then _
                            Throw New InvalidOperationException(RequestConflictDiagnostic)
                    Else
                        ' For an attachment without a blob, a job in Accepted with PurgedAtUtc set
                        ' passes. A job in Failed, UnknownOutcome or Cancelled passes only when
                        ' the purge happened at or after RetainUntilUtc. Example: retention until
                        ' day 8 and a purge on day 9 pass; a purge on day 5 is a conflict.
                        Dim nonBlobanAcknowledged = status = VelratoWhatsAppJobStatus.Accepted AndAlso
                            blobPurgedAtUtc.HasValue
                        Dim nonBlobanExpired =
                            (status = VelratoWhatsAppJobStatus.Failed OrElse
                             status = VelratoWhatsAppJobStatus.UnknownOutcome OrElse
                             status = VelratoWhatsAppJobStatus.Cancelled) AndAlso
                            blobPurgedAtUtc.HasValue AndAlso blobRetainUntilUtc.HasValue AndAlso
                            blobPurgedAtUtc.Value >= blobRetainUntilUtc.Value
                        If Not nonBlobanAcknowledged AndAlso Not nonBlobanExpired Then _
                            Throw New InvalidOperationException(RequestConflictDiagnostic)
                    End If
                End If
                ' Only the first attachment by AttachmentId is compared; a second stored
                ' attachment is a conflict.
                If reader.Read() Then Throw New InvalidOperationException(RequestConflictDiagnostic)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' These three readers return Nothing for a NULL column instead of throwing, as the typed
    ''' getters would.
    ''' </summary>
    Private Shared Function QueueNullableGuid(reader As SqlDataReader, ordinal As Integer) As Guid?
        Return If(reader.IsDBNull(ordinal), CType(Nothing, Guid?), reader.GetGuid(ordinal))
    End Function

    Private Shared Function QueueNullableLong(reader As SqlDataReader, ordinal As Integer) As Long?
        Return If(reader.IsDBNull(ordinal), CType(Nothing, Long?), reader.GetInt64(ordinal))
    End Function

    Private Shared Function QueueNullableText(reader As SqlDataReader, ordinal As Integer) As String
        Return If(reader.IsDBNull(ordinal), Nothing, reader.GetString(ordinal))
    End Function

    ''' <summary>
    ''' Produces the 64-character lowercase hex SHA-256 digest, the same format InsertAttachment
    ''' stores.
    ''' </summary>
    Private Shared Function QueueComputeSha256(bytes As Byte()) As String
        Using sha = System.Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Nothing on either side, or different lengths, counts as unequal; otherwise the arrays are
    ''' compared element by element.
    ''' </summary>
    Private Shared Function QueueByteArraysEqual(left As Byte(), right As Byte()) As Boolean
        If left Is Nothing OrElse right Is Nothing OrElse left.Length <> right.Length Then Return False
        For i = 0 To left.Length - 1
            If left(i) <> right(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Validates attachment metadata and file name, then stores the bytes with their SHA-256.</summary>
    Private Shared Sub InsertAttachment(connection As SqlConnection, transaction As SqlTransaction, outboxId As Long, attachment As SilaWhatsAppOutboxAttachment)
        ' ActualSizeBytes is rewritten from the bytes actually held (0 when there are none), so
        ' ValidateMetadata judges the real payload rather than the declared SizeBytes.
        attachment.ActualSizeBytes = If(attachment.TemporaryBytes Is Nothing, 0L, CLng(attachment.TemporaryBytes.Length))
        Dim validation = VelratoWhatsAppAttachmentPolicy.ValidateMetadata(attachment)
        ' A non-blank result from the policy is itself the diagnostic code thrown, and it rolls
        ' back the whole enqueue.
        If Not String.IsNullOrWhiteSpace(validation) Then Throw New InvalidOperationException(validation)
        ' The name must be a bare file name. Path.GetFileName drops directory parts, so
        ' "docs/a.pdf" yields "a.pdf", differs from the input and is rejected, while "a.pdf"
        ' passes.
        If String.IsNullOrWhiteSpace(attachment.SafeFileName) OrElse
           Path.GetFileName(attachment.SafeFileName) <> attachment.SafeFileName Then
            Throw New InvalidOperationException("WA_ATTACHMENT_FILENAME_INVALID")
        End If
        Dim hash As String
        ' Reaching this point requires non-null TemporaryBytes, since ComputeHash rejects Nothing.
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            hash = BitConverter.ToString(sha.ComputeHash(attachment.TemporaryBytes)).Replace("-", String.Empty).ToLowerInvariant()
        End Using
        Using command As New SqlCommand(
            "INSERT dbo.TblWhatsAppOutboxAttachment(OutboxId,AttachmentKind,SafeFileName,MimeType,SizeBytes,Sha256,TemporaryBytes) " &
            "VALUES(@Outbox,@Kind,@Name,@Mime,@Size,@Hash,@Bytes);", connection, transaction)
            command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
            command.Parameters.Add("@Kind", SqlDbType.NVarChar, 30).Value = attachment.AttachmentKind
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 255).Value = attachment.SafeFileName
            command.Parameters.Add("@Mime", SqlDbType.NVarChar, 200).Value = attachment.MimeType
            ' The declared SizeBytes is stored, not the actual length; VerifyExistingAttachment
            ' later requires the two to agree on replay.
            command.Parameters.Add("@Size", SqlDbType.BigInt).Value = attachment.SizeBytes
            command.Parameters.Add("@Hash", SqlDbType.NVarChar, 64).Value = hash
            ' Size -1 maps to varbinary(max), so the parameter does not truncate the payload.
            command.Parameters.Add("@Bytes", SqlDbType.VarBinary, -1).Value = attachment.TemporaryBytes
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Loads a device configuration.</summary>
    Public Function GetDevice(deviceFingerprint As String) As SilaWhatsAppDeviceConfiguration Implements ISilaWhatsAppQueueStore.GetDevice
        ' Reads outside any transaction; a blank fingerprint returns Nothing without a query.
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Return GetDeviceWithin(connection, Nothing, deviceFingerprint)
        End Using
    End Function

    ''' <summary>Returns the fencing token only when the session-wide worker lease is acquired.</summary>
    Public Function TryAcquireWorkerLease(deviceFingerprint As String, sessionId As String, owner As String,
                                          nowUtc As DateTime, expiresUtc As DateTime) As String _
        Implements ISilaWhatsAppQueueStore.TryAcquireWorkerLease
        ' Worker leases require IsEnabled=1 on the device row. The returned token string is the
        ' fencing value that ClaimOne, RenewWorkerLease and ReleaseWorkerLease must present.
        Return TryAcquireLease(deviceFingerprint, sessionId, owner, nowUtc, expiresUtc, requireEnabled:=True)
    End Function

    ''' <summary>
    ''' The same lease as the worker lease, but it is also granted when the device is disabled, so
    ''' administration can hold the session while dispatch is off.
    ''' </summary>
    Friend Function TryAcquireAdministrationLease(deviceFingerprint As String, sessionId As String,
                                                   owner As String, nowUtc As Date,
                                                   expiresUtc As Date) As String
        Return TryAcquireLease(deviceFingerprint, sessionId, owner, nowUtc,
                               expiresUtc, requireEnabled:=False)
    End Function

    ''' <summary>
    ''' Acquires the session-wide lease in one serializable transaction in four steps. It takes an
    ''' app lock on the hashed session id, checks that no device row for this session holds a live
    ''' lease, clears expired leases for the session, then makes a conditional claim on the given
    ''' device row. It returns the new token in "D" format, or Nothing on any contention. Example:
    ''' devices A and B share session S and A's lease is valid for another minute; B's call finds
    ''' one live lease and returns Nothing.
    ''' </summary>
    Private Function TryAcquireLease(deviceFingerprint As String, sessionId As String, owner As String,
                                     nowUtc As DateTime, expiresUtc As DateTime,
                                     requireEnabled As Boolean) As String
        ' A fresh token each time means a holder whose lease lapsed cannot continue with its old
        ' token after someone else has acquired the lease.
        Dim token As Guid = Guid.NewGuid()
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' Lock timeout 0 makes a concurrent acquisition for the same session give up
                    ' at once instead of waiting.
                    Using lockCommand As New SqlCommand(
                        "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=0; SELECT @r;", connection, transaction)
                        lockCommand.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = SessionLeaseResource(sessionId)
                        ' sp_getapplock returns a negative value when the lock is not granted.
                        If Convert.ToInt32(lockCommand.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) < 0 Then
                            transaction.Rollback()
                            Return Nothing
                        End If
                    End Using
                    ' Counts live leases on every device row of the session, not only this device,
                    ' so one session never has two holders. A live lease held by this same device
                    ' also blocks; extending it goes through RenewWorkerLease.
                    Using ownerCheck As New SqlCommand(
                        "SELECT COUNT(*) FROM dbo.TblWhatsAppDeviceConfig WHERE SessionId=@Session AND WorkerLeaseToken IS NOT NULL AND WorkerLeaseExpiresAtUtc>SYSUTCDATETIME()", connection, transaction)
                        ownerCheck.Parameters.Add("@Session", SqlDbType.NVarChar, 200).Value = sessionId
                        ownerCheck.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                        If Convert.ToInt32(ownerCheck.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) <> 0 Then
                            transaction.Rollback()
                            Return Nothing
                        End If
                    End Using
                    ' Expired leases are cleared for all rows of the session, so a stale owner and
                    ' token left by a crashed holder do not linger once someone tries again.
                    ExecuteInTransaction(connection, transaction,
                        "UPDATE dbo.TblWhatsAppDeviceConfig SET WorkerLeaseOwner=NULL,WorkerLeaseToken=NULL,WorkerLeaseExpiresAtUtc=NULL,WorkerLeaseActive=0 WHERE SessionId=@Session AND WorkerLeaseExpiresAtUtc<=SYSUTCDATETIME()",
                        New SqlParameter("@Session", SqlDbType.NVarChar, 200) With {.Value = sessionId},
                        New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc})
                    ' The enabled filter is the only difference between worker and administration
                    ' leases.
                    Dim enabledPredicate As String =
                        If(requireEnabled, " AND IsEnabled=1", String.Empty)
                    ' Expiry is computed from the SQL Server clock; only the duration comes from
                    ' the caller's nowUtc and expiresUtc, clamped by LeaseMilliseconds.
                    Using command As New SqlCommand(
                        "UPDATE dbo.TblWhatsAppDeviceConfig SET WorkerLeaseOwner=@Owner,WorkerLeaseToken=@Token," &
                        "WorkerLeaseExpiresAtUtc=DATEADD(millisecond,@LeaseMs,SYSUTCDATETIME()),WorkerLeaseActive=1,UpdatedAtUtc=SYSUTCDATETIME() " &
                        "WHERE DeviceFingerprint=@Device AND SessionId=@Session" & enabledPredicate & " AND (WorkerLeaseExpiresAtUtc IS NULL OR WorkerLeaseExpiresAtUtc<=SYSUTCDATETIME() OR WorkerLeaseToken IS NULL); SELECT @@ROWCOUNT;", connection, transaction)
                        command.Parameters.Add("@Owner", SqlDbType.NVarChar, 200).Value = owner
                        command.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = token
                        command.Parameters.Add("@LeaseMs", SqlDbType.Int).Value = LeaseMilliseconds(nowUtc, expiresUtc)
                        command.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                        command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
                        command.Parameters.Add("@Session", SqlDbType.NVarChar, 200).Value = sessionId
                        ' Exactly one changed row means this device now holds the lease. Zero
                        ' means the device row is missing, disabled for a worker lease, or bound
                        ' to another session. The transaction commits either way, which keeps the
                        ' expired-lease cleanup.
                        Dim acquired = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                        transaction.Commit()
                        Return If(acquired, token.ToString("D"), Nothing)
                    End Using
                Catch exception As SqlException When exception.Number = 2601 OrElse exception.Number = 2627
                    ' A duplicate-key error during the update is treated as losing the race and
                    ' reported as Nothing rather than as an exception.
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Return Nothing
                Catch
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Converts the requested lease window into milliseconds, clamped to 5 seconds through 30
    ''' minutes. Examples: 10:00:00 to 10:00:02 gives 2000, raised to 5000. 10:00:00 to 10:01:00
    ''' gives 60000. 10:00:00 to 11:00:00 gives 3600000, lowered to 1800000. A window ending before
    ''' it starts also gives 5000. CInt rounds any fractional millisecond.
    ''' </summary>
    Friend Shared Function LeaseMilliseconds(fromUtc As DateTime, untilUtc As DateTime) As Integer
        Dim leaseMs As Double = (untilUtc - fromUtc).TotalMilliseconds
        If Double.IsNaN(leaseMs) OrElse leaseMs < 5000 Then Return 5000
        If leaseMs > 1800000 Then Return 1800000
        Return CInt(leaseMs)
    End Function

    ''' <summary>
    ''' Extends only a lease that is still live for this device and token. Once the lease has
    ''' expired, renewal fails even if nobody else took it, and the holder must acquire again and
    ''' receive a new token. An unparsable token returns False without touching the database.
    ''' </summary>
    Public Function RenewWorkerLease(deviceFingerprint As String, token As String, expiresUtc As DateTime) As Boolean _
        Implements ISilaWhatsAppQueueStore.RenewWorkerLease
        Dim parsedToken As Guid
        If Not Guid.TryParse(token, parsedToken) Then Return False
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "UPDATE dbo.TblWhatsAppDeviceConfig SET WorkerLeaseExpiresAtUtc=DATEADD(millisecond,@LeaseMs,SYSUTCDATETIME())," &
                "UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device AND WorkerLeaseToken=@Token AND WorkerLeaseExpiresAtUtc>SYSUTCDATETIME(); SELECT @@ROWCOUNT;", connection)
                ' The window is measured from the local UtcNow, while the new expiry is added to
                ' the SQL Server clock.
                command.Parameters.Add("@LeaseMs", SqlDbType.Int).Value = LeaseMilliseconds(Date.UtcNow, expiresUtc)
                command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
                command.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
                Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Extends a job lease only while the job is still in expectedStatus with the same token and
    ''' the lease has not expired. A job that RecoverExpired recovered, or that Transition moved on,
    ''' therefore cannot be renewed.
    ''' </summary>
    Public Function RenewJobLease(outboxId As Long, expectedStatus As VelratoWhatsAppJobStatus,
                                  leaseToken As String, expiresUtc As Date) As Boolean _
        Implements ISilaWhatsAppQueueStore.RenewJobLease
        Dim parsedToken As Guid
        If Not Guid.TryParse(leaseToken, parsedToken) Then Return False
        Using connection As New SqlConnection(_connectionString),
              command As New SqlCommand(
                "UPDATE dbo.TblWhatsAppOutbox SET JobLeaseExpiresAtUtc=DATEADD(millisecond,@LeaseMs,SYSUTCDATETIME())," &
                "UpdatedAtUtc=SYSUTCDATETIME() WHERE OutboxId=@Id AND JobStatus=@Status AND JobLeaseToken=@Token " &
                "AND JobLeaseExpiresAtUtc>SYSUTCDATETIME(); SELECT @@ROWCOUNT;", connection)
            command.Parameters.Add("@LeaseMs", SqlDbType.Int).Value =
                LeaseMilliseconds(Date.UtcNow, expiresUtc)
            command.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
            command.Parameters.Add("@Status", SqlDbType.Int).Value = CInt(expectedStatus)
            command.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
            connection.Open()
            Return Convert.ToInt32(
                command.ExecuteScalar(),
                Globalization.CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Clears the lease when the token matches, whether or not it has already expired. It returns
    ''' False when another token now owns the row or when the token text is not a Guid.
    ''' </summary>
    Public Function ReleaseWorkerLease(deviceFingerprint As String, token As String) As Boolean _
        Implements ISilaWhatsAppQueueStore.ReleaseWorkerLease
        Dim parsedToken As Guid
        If Not Guid.TryParse(token, parsedToken) Then Return False
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "UPDATE dbo.TblWhatsAppDeviceConfig SET WorkerLeaseOwner=NULL,WorkerLeaseToken=NULL,WorkerLeaseExpiresAtUtc=NULL,WorkerLeaseActive=0,UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device AND WorkerLeaseToken=@Token; SELECT @@ROWCOUNT;", connection)
                command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
                command.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
                Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Claims at most one job for a dispatcher and session in a single UPDATE, taking the oldest
    ''' OutboxId that qualifies. The job must be queued (status 0), not paused, due, and either
    ''' outside any batch or in a live batch (status 0 or 1) with no pause or cancel request. The
    ''' caller's worker lease must also still be live. The row moves to status 1 under a new job
    ''' lease token and gains one attempt. A batch in status 0 is marked started, and a
    ''' Pending-to-Claimed event is written.
    ''' </summary>
    Public Function ClaimOne(dispatcherFingerprint As String, sessionId As String, workerLeaseToken As String, owner As String, nowUtc As DateTime, expiresUtc As DateTime) As SilaWhatsAppOutboxJob Implements ISilaWhatsAppQueueStore.ClaimOne
        Dim jobLeaseToken As Guid = Guid.NewGuid()
        Dim workerToken As Guid
        ' An unparsable worker token returns Nothing without opening a connection.
        If Not Guid.TryParse(workerLeaseToken, workerToken) Then Return Nothing
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    Dim sourceRows As New DataTable()
                    ' READPAST skips rows that another claimer has locked instead of waiting, and
                    ' UPDLOCK keeps the chosen row reserved until commit. The batch row is locked
                    ' too, so its pause and cancel flags cannot change under the claim. The
                    ' worker-lease EXISTS means a lapsed worker cannot claim even with a correct
                    ' token.
                    Using command As New SqlCommand(";WITH candidate AS (" &
                        "SELECT TOP(1) o.* FROM dbo.TblWhatsAppOutbox o WITH(UPDLOCK,READPAST,ROWLOCK) " &
                        "WHERE o.AssignedDispatcherFingerprint=@Dispatcher AND o.SessionId=@Session AND o.JobStatus=0 " &
                        "AND o.IsPaused=0 AND (o.NextAttemptAtUtc IS NULL OR o.NextAttemptAtUtc<=@Now) " &
                        "AND (o.BatchId IS NULL OR EXISTS(SELECT 1 FROM dbo.TblWhatsAppBatch b WITH(UPDLOCK,HOLDLOCK) " &
                        "WHERE b.BatchId=o.BatchId AND b.Status IN (0,1) AND b.PauseRequested=0 AND b.CancellationRequested=0)) " &
                        "AND EXISTS(SELECT 1 FROM dbo.TblWhatsAppDeviceConfig WHERE DeviceFingerprint=@Dispatcher AND SessionId=@Session AND WorkerLeaseToken=@WorkerToken AND WorkerLeaseExpiresAtUtc>SYSUTCDATETIME()) " &
                        "ORDER BY o.OutboxId) " &
                        "UPDATE candidate SET JobStatus=1,JobLeaseOwner=@Owner,JobLeaseToken=@Token," &
                        "JobLeaseExpiresAtUtc=DATEADD(millisecond,@LeaseMs,SYSUTCDATETIME()),AttemptCount=AttemptCount+1,UpdatedAtUtc=SYSUTCDATETIME() " &
                        "OUTPUT inserted.OutboxId,inserted.RequestId,inserted.BatchId,inserted.RecipientE164,inserted.MessageText,inserted.MessageKind,inserted.AssignedDispatcherFingerprint,inserted.SessionId,inserted.JobStatus,inserted.JobLeaseToken,inserted.NextAttemptAtUtc,inserted.AttemptCount,inserted.CancellationRequested;", connection, transaction)
                        command.Parameters.Add("@Dispatcher", SqlDbType.NVarChar, 200).Value = dispatcherFingerprint
                        ' A Nothing session becomes NULL, and o.SessionId=NULL is never true, so
                        ' nothing is claimed.
                        command.Parameters.Add("@Session", SqlDbType.NVarChar, 200).Value = DbValue(sessionId)
                        command.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                        command.Parameters.Add("@Owner", SqlDbType.NVarChar, 200).Value = owner
                        command.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = jobLeaseToken
                        command.Parameters.Add("@WorkerToken", SqlDbType.UniqueIdentifier).Value = workerToken
                        command.Parameters.Add("@LeaseMs", SqlDbType.Int).Value = LeaseMilliseconds(nowUtc, expiresUtc)
                        Using adapter As New SqlDataAdapter(command)
                            ' The OUTPUT rows are buffered into a DataTable, which the DataRow
                            ' overload of ToJob reads by column name.
                            adapter.Fill(sourceRows)
                        End Using
                    End Using
                    ' When no job is eligible, the empty transaction commits and Nothing is
                    ' returned.
                    If sourceRows.Rows.Count = 0 Then transaction.Commit() : Return Nothing
                    Dim claimed = ToJob(sourceRows.Rows(0))
                    If claimed.BatchId.HasValue Then
                        ' Only a batch still in status 0 moves to 1, and COALESCE keeps the first
                        ' StartedUtc.
                        ExecuteInTransaction(connection, transaction,
                            "UPDATE dbo.TblWhatsAppBatch SET Status=1,StartedUtc=COALESCE(StartedUtc,@Now) " &
                            "WHERE BatchId=@Batch AND Status=0",
                            New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc},
                            New SqlParameter("@Batch", SqlDbType.UniqueIdentifier) With {.Value = claimed.BatchId.Value})
                    End If
                    ' The event carries the post-increment AttemptCount, so a first claim is
                    ' recorded as attempt 1; no user id is recorded for claims.
                    AppendEvent(connection, transaction, claimed.OutboxId, VelratoWhatsAppJobStatus.Pending, VelratoWhatsAppJobStatus.Claimed, claimed.AttemptCount, Nothing, Nothing, dispatcherFingerprint, Nothing)
                    transaction.Commit()
                    Return claimed
                Catch
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>Records the transition only when job status, lease token, and authoritative lifetime agree.</summary>
    Public Function Transition(outboxId As Long, expectedStatus As VelratoWhatsAppJobStatus,
                               leaseToken As String, nextStatus As VelratoWhatsAppJobStatus,
                               nowUtc As DateTime, diagnosticCode As String,
                               retryAtUtc As DateTime?, providerMessageId As String,
                               Optional providerStatus As String = Nothing,
                               Optional userMessage As String = Nothing) As Boolean Implements ISilaWhatsAppQueueStore.Transition
        ' Moves a leased job from expectedStatus to nextStatus. It checks the token and the move's
        ' legality first, then locks the batch by name and reads the job under update locks, still
        ' requiring the same status and token. Next it applies the cancellation override, updates
        ' the row, writes the event, purges or retains attachment bytes, and closes the batch once
        ' everything in it is terminal. It returns False for a bad token, an illegal move, a lost
        ' lease or a cancellation override.
        Dim parsedToken As Guid
        If Not Guid.TryParse(leaseToken, parsedToken) Then Return False
        If Not IsLegalTransition(expectedStatus, nextStatus, diagnosticCode) Then Return False
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction()
                Dim batchId As Guid? = Nothing
                ' The batch id is read without locks only to name the batch lock; the locked read
                ' below takes it again as currentBatchId.
                Using batchCommand As New SqlCommand("SELECT BatchId FROM dbo.TblWhatsAppOutbox WHERE OutboxId=@Id", connection, transaction)
                    batchCommand.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                    Dim value = batchCommand.ExecuteScalar()
                    If value IsNot Nothing AndAlso value IsNot DBNull.Value Then batchId = DirectCast(value, Guid)
                End Using
                ' Lock the batch before retrieving its cancellation intent so an
                ' accepted/transient/definite outcome cannot observe a stale flag.
                If batchId.HasValue Then AcquireBatchTransitionLock(connection, transaction, batchId.Value)
                Dim currentAttempt = -1
                Dim eventDevice As String = Nothing
                Dim currentBatchId As Guid?
                Dim eventUser As Long?
                Dim batchCancellationRequested As Boolean
                ' Reads under UPDLOCK,HOLDLOCK with the status and token in the WHERE clause, so a
                ' job that has moved on or changed hands returns no row. The job and batch
                ' cancellation flags are combined into one bit.
                Using eventCommand As New SqlCommand(
                    "SELECT o.AttemptCount,o.BatchId,o.AssignedDispatcherFingerprint,o.UpdatedByUser," &
                    "CASE WHEN o.CancellationRequested=1 OR COALESCE(b.CancellationRequested,0)=1 THEN 1 ELSE 0 END " &
                    "FROM dbo.TblWhatsAppOutbox o WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblWhatsAppBatch b " &
                    "WITH(UPDLOCK,HOLDLOCK) ON b.BatchId=o.BatchId " &
                    "WHERE o.OutboxId=@Id AND o.JobStatus=@Expected AND o.JobLeaseToken=@Token", connection, transaction)
                    eventCommand.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                    eventCommand.Parameters.Add("@Expected", SqlDbType.Int).Value = CInt(expectedStatus)
                    eventCommand.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
                    Using reader As SqlDataReader = eventCommand.ExecuteReader()
                        ' Returning here disposes the uncommitted transaction, which rolls it back
                        ' and releases the batch lock.
                        If Not reader.Read() Then Return False
                        currentAttempt = reader.GetInt32(0)
                        currentBatchId = If(reader.IsDBNull(1), CType(Nothing, Guid?), reader.GetGuid(1))
                        eventDevice = If(reader.IsDBNull(2), Nothing, reader.GetString(2))
                        eventUser = If(reader.IsDBNull(3), CType(Nothing, Long?), reader.GetInt64(3))
                        batchCancellationRequested = reader.GetInt32(4) = 1
                    End Using
                End Using
                Dim effectiveNextStatus = nextStatus
                Dim effectiveDiagnosticCode = diagnosticCode
                Dim effectiveRetryAtUtc = retryAtUtc
                ' From Sending, the only legal way back to Pending is with the exact diagnostic
                ' "WA_RATE_LIMITED", matched ordinally.
                Dim rateLimitedClaim =
                    nextStatus = VelratoWhatsAppJobStatus.Pending AndAlso
                    String.Equals(diagnosticCode, "WA_RATE_LIMITED",
                                  StringComparison.Ordinal)
                ' If cancellation was requested while the job was in Sending, a report of
                ' Accepted, Failed or a rate-limited requeue is replaced. The job becomes
                ' UnknownOutcome with diagnostic WA_SEND_CANCELLED_AFTER_DISPATCH_UNKNOWN and no
                ' retry time. Example: a worker reports Accepted for a sending job whose batch was
                ' just cancelled. The row is stored as UnknownOutcome, its bytes are kept under
                ' retention rather than purged, and the method returns False.
                Dim cancellationInvalidatesSend =
                    expectedStatus = VelratoWhatsAppJobStatus.Sending AndAlso
                    batchCancellationRequested AndAlso
                    (nextStatus = VelratoWhatsAppJobStatus.Accepted OrElse
                     nextStatus = VelratoWhatsAppJobStatus.Failed OrElse
                     rateLimitedClaim)
                If cancellationInvalidatesSend Then
                    effectiveNextStatus = VelratoWhatsAppJobStatus.UnknownOutcome
                    effectiveDiagnosticCode = "WA_SEND_CANCELLED_AFTER_DISPATCH_UNKNOWN"
                    effectiveRetryAtUtc = Nothing
                End If
                ' A rate-limited requeue gives back the attempt ClaimOne added, never going below
                ' zero. CompletedAtUtc is set for statuses 4 to 7 and cleared otherwise. The lease
                ' is cleared for 0 and 4 to 7 and kept otherwise, so one token follows a job from
                ' claim through upload and send. The last clause refuses entry into status 3 while
                ' the job or its batch has a cancellation request.
                Using update As New SqlCommand(
                    "UPDATE dbo.TblWhatsAppOutbox SET JobStatus=@Next," &
                    "AttemptCount=CASE WHEN @Next=0 AND @Diagnostic=N'WA_RATE_LIMITED' AND AttemptCount>0 THEN AttemptCount-1 ELSE AttemptCount END," &
                    "DiagnosticCode=@Diagnostic,UserMessage=@UserMessage,NextAttemptAtUtc=@Retry,ProviderMessageId=@Provider," &
                    "ProviderStatus=@ProviderStatus,CompletedAtUtc=CASE WHEN @Next IN (4,5,6,7) THEN @Now ELSE NULL END," &
                    "JobLeaseOwner=CASE WHEN @Next IN (0,4,5,6,7) THEN NULL ELSE JobLeaseOwner END," &
                    "JobLeaseToken=CASE WHEN @Next IN (0,4,5,6,7) THEN NULL ELSE JobLeaseToken END," &
                    "JobLeaseExpiresAtUtc=CASE WHEN @Next IN (0,4,5,6,7) THEN NULL ELSE JobLeaseExpiresAtUtc END,UpdatedAtUtc=SYSUTCDATETIME() " &
                    "WHERE OutboxId=@Id AND JobStatus=@Expected AND JobLeaseToken=@Token " &
                    "AND (@Next<>3 OR (CancellationRequested=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppBatch b " &
                    "WHERE b.BatchId=dbo.TblWhatsAppOutbox.BatchId AND b.CancellationRequested=1))); SELECT @@ROWCOUNT;", connection, transaction)
                    update.Parameters.Add("@Next", SqlDbType.Int).Value = CInt(effectiveNextStatus)
                    update.Parameters.Add("@Diagnostic", SqlDbType.NVarChar, 100).Value = DbValue(effectiveDiagnosticCode)
                    update.Parameters.Add("@UserMessage", SqlDbType.NVarChar, 1000).Value = DbValue(userMessage)
                    update.Parameters.Add("@Retry", SqlDbType.DateTime2).Value = DbValue(effectiveRetryAtUtc)
                    update.Parameters.Add("@Provider", SqlDbType.NVarChar, 300).Value = DbValue(providerMessageId)
                    update.Parameters.Add("@ProviderStatus", SqlDbType.NVarChar, 100).Value = DbValue(providerStatus)
                    update.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                    update.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                    update.Parameters.Add("@Expected", SqlDbType.Int).Value = CInt(expectedStatus)
                    update.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
                    Dim updated = Convert.ToInt32(update.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                    ' The event records the requested previous status, the effective next status
                    ' and the attempt count read before the update, so a rate-limited requeue
                    ' shows the attempt that was just given back.
                    If updated Then _
                        AppendEvent(connection, transaction, outboxId, expectedStatus,
                                    effectiveNextStatus,
                                    currentAttempt, effectiveDiagnosticCode, providerMessageId, eventDevice, eventUser)
                    ' On acceptance, the job's attachment bytes are cleared and stamped with a
                    ' purge time. A shared blob is cleared only when every job linking to it is in
                    ' status 4, counting the update this job has just made. Example: a blob used
                    ' by job 10, accepted now, and by job 11, still queued, keeps its bytes.
                    If updated AndAlso effectiveNextStatus = VelratoWhatsAppJobStatus.Accepted Then
                        Using purge As New SqlCommand(
                            "UPDATE dbo.TblWhatsAppOutboxAttachment SET TemporaryBytes=NULL,PurgedAtUtc=@Now " &
                            "WHERE OutboxId=@Id AND TemporaryBytes IS NOT NULL", connection, transaction)
                            purge.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                            purge.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                            purge.ExecuteNonQuery()
                        End Using
                        Using purgeBlobs As New SqlCommand(
                            "UPDATE b SET TemporaryBytes=NULL FROM dbo.TblWhatsAppMediaBlob b " &
                            "WHERE b.TemporaryBytes IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a " &
                            "WHERE a.OutboxId=@Id AND a.MediaBlobId=b.MediaBlobId) AND NOT EXISTS(" &
                            "SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId " &
                            "WHERE a.MediaBlobId=b.MediaBlobId AND o.JobStatus<>4)", connection, transaction)
                            purgeBlobs.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                            purgeBlobs.ExecuteNonQuery()
                        End Using
                    End If
                    If updated Then
                        ' Failed, unknown and cancelled outcomes keep their bytes for at least
                        ' seven days from nowUtc; an existing later RetainUntilUtc is never
                        ' shortened.
                        If effectiveNextStatus = VelratoWhatsAppJobStatus.Failed OrElse
                           effectiveNextStatus = VelratoWhatsAppJobStatus.UnknownOutcome OrElse
                           effectiveNextStatus = VelratoWhatsAppJobStatus.Cancelled Then
                            Using retain As New SqlCommand(
                                "UPDATE dbo.TblWhatsAppOutboxAttachment SET RetainUntilUtc=CASE " &
                                "WHEN RetainUntilUtc IS NULL OR RetainUntilUtc<DATEADD(day,7,@Now) THEN DATEADD(day,7,@Now) " &
                                "ELSE RetainUntilUtc END WHERE OutboxId=@Id", connection, transaction)
                                retain.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                                retain.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                                retain.ExecuteNonQuery()
                            End Using
                            ' Each blob linked to this job takes the latest RetainUntilUtc among
                            ' all its attachments, again never moving backwards.
                            Using retainBlob As New SqlCommand(
                                "UPDATE b SET RetainUntilUtc=CASE WHEN b.RetainUntilUtc IS NULL OR b.RetainUntilUtc<" &
                                "d.MaxRetainUntilUtc THEN d.MaxRetainUntilUtc ELSE b.RetainUntilUtc END FROM " &
                                "dbo.TblWhatsAppMediaBlob b CROSS APPLY(SELECT MAX(a2.RetainUntilUtc) AS MaxRetainUntilUtc " &
                                "FROM dbo.TblWhatsAppOutboxAttachment a2 WHERE a2.MediaBlobId=b.MediaBlobId) d " &
                                "WHERE d.MaxRetainUntilUtc IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment " &
                                "currentAttachment WHERE currentAttachment.MediaBlobId=b.MediaBlobId AND currentAttachment.OutboxId=@Id)",
                                connection, transaction)
                                retainBlob.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                                retainBlob.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                                retainBlob.ExecuteNonQuery()
                            End Using
                        End If
                    End If
                    ' The batch becomes status 3 once none of its jobs is outside statuses 4 to 7.
                    ' A batch in status 4 is left as it is, and COALESCE keeps the first
                    ' completion time.
                    If updated AndAlso currentBatchId.HasValue AndAlso IsTerminal(effectiveNextStatus) Then
                        Using close As New SqlCommand("UPDATE dbo.TblWhatsAppBatch SET Status=3,CompletedUtc=COALESCE(CompletedUtc,@Now) WHERE BatchId=@Batch AND Status<>4 AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutbox WHERE BatchId=@Batch AND JobStatus NOT IN (4,5,6,7))", connection, transaction)
                            close.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                            close.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = currentBatchId.Value
                            close.ExecuteNonQuery()
                        End Using
                    End If
                    ' Commit happens even when the update matched no row; in that case it only
                    ' releases the locks.
                    transaction.Commit()
                    ' An overridden send reports False even though the row changed, so the caller
                    ' does not treat its own reported outcome as recorded.
                    Return updated AndAlso Not cancellationInvalidatesSend
                End Using
            End Using
        End Using
    End Function

    ''' <summary>Loads attachment metadata and, when present, temporary payload bytes.</summary>
    Public Function GetAttachment(outboxId As Long) As SilaWhatsAppOutboxAttachment Implements ISilaWhatsAppQueueStore.GetAttachment
        ' Returns the first attachment by AttachmentId, or Nothing when the job has none.
        ' ActualSizeBytes comes from DATALENGTH of the effective bytes, the blob's when one is
        ' linked, so it is Nothing after a purge.
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT TOP(1) a.AttachmentId,a.MediaBlobId,a.AttachmentKind,a.SafeFileName,a.MimeType,a.SizeBytes,a.Sha256," &
                "DATALENGTH(CASE WHEN a.MediaBlobId IS NULL THEN a.TemporaryBytes ELSE b.TemporaryBytes END) " &
                "FROM dbo.TblWhatsAppOutboxAttachment a LEFT JOIN dbo.TblWhatsAppMediaBlob b ON b.MediaBlobId=a.MediaBlobId " &
                "WHERE a.OutboxId=@OutboxId ORDER BY a.AttachmentId", connection)
                command.Parameters.Add("@OutboxId", SqlDbType.BigInt).Value = outboxId
                Using reader As SqlDataReader = command.ExecuteReader()
                    If Not reader.Read() Then Return Nothing
                    Dim attachment As New SilaWhatsAppOutboxAttachment With {
                        .AttachmentId = reader.GetInt64(0),
                        .MediaBlobId = If(reader.IsDBNull(1), CType(Nothing, Long?), reader.GetInt64(1)),
                        .AttachmentKind = reader.GetString(2),
                        .SafeFileName = reader.GetString(3),
                        .MimeType = reader.GetString(4),
                        .SizeBytes = reader.GetInt64(5),
                        .Sha256 = reader.GetString(6),
                        .ActualSizeBytes = If(reader.IsDBNull(7), CType(Nothing, Long?), reader.GetInt64(7))
                    }
                    ' Metadata that fails validation is returned with its diagnostic and without
                    ' bytes, so a caller never receives a payload the policy rejects.
                    attachment.ValidationDiagnosticCode = VelratoWhatsAppAttachmentPolicy.ValidateMetadata(attachment)
                    If Not String.IsNullOrWhiteSpace(attachment.ValidationDiagnosticCode) Then
                        Return attachment
                    End If
                    ' MARS is intentionally not required by the shared connection
                    ' policy. Close the metadata reader before fetching image bytes.
                    reader.Close()
                    Using readBytes As New SqlCommand(
                        "SELECT CASE WHEN a.MediaBlobId IS NULL THEN a.TemporaryBytes ELSE b.TemporaryBytes END " &
                        "FROM dbo.TblWhatsAppOutboxAttachment a LEFT JOIN dbo.TblWhatsAppMediaBlob b ON b.MediaBlobId=a.MediaBlobId " &
                        "WHERE a.AttachmentId=@AttachmentId", connection)
                        readBytes.Parameters.Add("@AttachmentId", SqlDbType.BigInt).Value = attachment.AttachmentId
                        Dim value = readBytes.ExecuteScalar()
                        ' Purged bytes come back as Nothing rather than as an empty array.
                        attachment.TemporaryBytes = If(value Is Nothing OrElse value Is DBNull.Value, Nothing, CType(value, Byte()))
                    End Using
                    Return attachment
                End Using
            End Using
        End Using
    End Function

    ''' <summary>Reports direct or inherited batch cancellation.</summary>
    Public Function IsCancellationRequested(outboxId As Long) As Boolean Implements ISilaWhatsAppQueueStore.IsCancellationRequested
        ' A job flagged directly, or whose batch is flagged, counts as cancelled. An unknown
        ' OutboxId returns no row and therefore False.
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT CASE WHEN o.CancellationRequested=1 OR b.CancellationRequested=1 THEN 1 ELSE 0 END " &
                "FROM dbo.TblWhatsAppOutbox o LEFT JOIN dbo.TblWhatsAppBatch b ON b.BatchId=o.BatchId WHERE o.OutboxId=@Id", connection)
                command.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                Dim value = command.ExecuteScalar()
                Return value IsNot Nothing AndAlso value IsNot DBNull.Value AndAlso Convert.ToBoolean(value, Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>Loads the persisted execution policy of a batch.</summary>
    ''' <remarks>A missing parent returns Nothing so the single claimed job can fail closed.</remarks>
    Public Function GetBatchExecutionPolicy(batchId As Guid?) As SilaWhatsAppBatchExecutionPolicy Implements ISilaWhatsAppQueueStore.GetBatchExecutionPolicy
        ' A job without a batch gets the standalone policy; a batch id with no row returns
        ' Nothing.
        If Not batchId.HasValue Then Return SilaWhatsAppBatchExecutionPolicy.ForStandalone()
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT b.RetryDefiniteFailures,b.DelayMinSeconds,b.DelayMaxSeconds,b.PauseEveryCount," &
                "b.PauseMinSeconds,b.PauseMaxSeconds," &
                "(SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox o WHERE o.BatchId=b.BatchId AND o.JobStatus=4) " &
                "FROM dbo.TblWhatsAppBatch b WHERE b.BatchId=@Batch", connection)
                command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId.Value
                Using reader As SqlDataReader = command.ExecuteReader()
                    If Not reader.Read() Then Return Nothing
                    ' AcceptedCount is the number of the batch's jobs in status 4 at the moment of
                    ' reading.
                    Dim policy As New SilaWhatsAppBatchExecutionPolicy With {
                        .BatchId = batchId,
                        .RetryDefiniteFailures = reader.GetBoolean(0),
                        .DelayMinSeconds = reader.GetInt32(1),
                        .DelayMaxSeconds = reader.GetInt32(2),
                        .PauseEveryCount = If(reader.IsDBNull(3), CType(Nothing, Integer?), reader.GetInt32(3)),
                        .PauseMinSeconds = If(reader.IsDBNull(4), CType(Nothing, Integer?), reader.GetInt32(4)),
                        .PauseMaxSeconds = If(reader.IsDBNull(5), CType(Nothing, Integer?), reader.GetInt32(5)),
                        .AcceptedCount = reader.GetInt32(6)
                    }
                    Return policy
                End Using
            End Using
        End Using
    End Function

    ''' <summary>Publishes one coordinator-authored pause notBefore to every still-queued row of a batch.</summary>
    ''' <remarks>Rows that are no longer queued are never rewritten, and a later retry time is kept.</remarks>
    Public Function PersistBatchNotBefore(batchId As Guid, notBeforeUtc As DateTime) As Integer _
        Implements ISilaWhatsAppQueueStore.PersistBatchNotBefore
        ' Moves the not-before time of queued rows forward only. For a 10:03 notBefore, a row due
        ' at 10:05 is left alone, while rows with NULL or earlier times become 10:03. Returns the
        ' number of rows changed.
        Return ExecuteNonQuery(
            "UPDATE dbo.TblWhatsAppOutbox SET NextAttemptAtUtc=@NotBefore," &
            "UpdatedAtUtc=SYSUTCDATETIME() WHERE BatchId=@Batch AND JobStatus=0 AND " &
            "(NextAttemptAtUtc IS NULL OR NextAttemptAtUtc<@NotBefore)",
            New SqlParameter("@Batch", SqlDbType.UniqueIdentifier) With {.Value = batchId},
            New SqlParameter("@NotBefore", SqlDbType.DateTime2) With {.Value = notBeforeUtc})
    End Function

    ''' <summary>Returns a claimed job to the queue for session recovery without consuming an attempt.</summary>
    Public Function ReturnClaimForSessionRecovery(outboxId As Long, expectedStatus As VelratoWhatsAppJobStatus, leaseToken As String,
                                                  nowUtc As DateTime,
                                                  Optional diagnosticCode As String = "WA_SESSION_KEY_RECOVERY_REQUIRED",
                                                  Optional userMessage As String = "يلزم إكمال استعادة مفتاح جلسة واتساب قبل الإرسال.") _
        As Boolean Implements ISilaWhatsAppQueueStore.ReturnClaimForSessionRecovery
        ' Only Claimed and Uploading jobs can be handed back; any later status returns False at
        ' once.
        If expectedStatus <> VelratoWhatsAppJobStatus.Claimed AndAlso
           expectedStatus <> VelratoWhatsAppJobStatus.Uploading Then Return False
        Dim parsedToken As Guid
        If Not Guid.TryParse(leaseToken, parsedToken) Then Return False
        ' Blank inputs fall back to fixed texts. Values are trimmed and capped at 120 and 500
        ' characters to fit the parameters below.
        Dim safeDiagnostic As String = If(String.IsNullOrWhiteSpace(diagnosticCode),
            "WA_SESSION_KEY_RECOVERY_REQUIRED", diagnosticCode.Trim())
        If safeDiagnostic.Length > 120 Then safeDiagnostic = safeDiagnostic.Substring(0, 120)
        Dim safeMessage As String = If(String.IsNullOrWhiteSpace(userMessage),
            "توقف الإرسال مؤقتًا حتى تصبح جلسة واتساب جاهزة.", userMessage.Trim())
        If safeMessage.Length > 500 Then safeMessage = safeMessage.Substring(0, 500)
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            ' The batch id is read before the transaction only to name the batch lock; the locked
            ' read below checks that it is still the same.
            Dim batchId As Guid? = Nothing
            Using batchCommand As New SqlCommand("SELECT BatchId FROM dbo.TblWhatsAppOutbox WHERE OutboxId=@Id", connection)
                batchCommand.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                Dim value = batchCommand.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then batchId = DirectCast(value, Guid)
            End Using
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    If batchId.HasValue Then AcquireBatchTransitionLock(connection, transaction, batchId.Value)
                    Dim attempt = -1
                    Dim device As String = Nothing
                    Dim user As Long? = Nothing
                    Dim cancellation = False
                    Dim currentBatchId As Guid? = Nothing
                    Using read As New SqlCommand(
                        "SELECT o.BatchId,o.AttemptCount,o.AssignedDispatcherFingerprint,o.UpdatedByUser," &
                        "CASE WHEN o.CancellationRequested=1 OR COALESCE(b.CancellationRequested,0)=1 THEN 1 ELSE 0 END " &
                        "FROM dbo.TblWhatsAppOutbox o WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblWhatsAppBatch b " &
                        "WITH(UPDLOCK,HOLDLOCK) ON b.BatchId=o.BatchId " &
                        "WHERE o.OutboxId=@Id AND o.JobStatus=@Expected AND o.JobLeaseToken=@Token", connection, transaction)
                        read.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                        read.Parameters.Add("@Expected", SqlDbType.Int).Value = CInt(expectedStatus)
                        read.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
                        Using reader As SqlDataReader = read.ExecuteReader()
                            If reader.Read() Then
                                currentBatchId = If(reader.IsDBNull(0), CType(Nothing, Guid?), reader.GetGuid(0))
                                attempt = reader.GetInt32(1)
                                device = If(reader.IsDBNull(2), Nothing, reader.GetString(2))
                                user = If(reader.IsDBNull(3), CType(Nothing, Long?), reader.GetInt64(3))
                                cancellation = reader.GetInt32(4) = 1
                            End If
                        End Using
                    End Using
                    ' No matching row (attempt still -1), a cancellation request, or a batch id
                    ' that changed since the first read all end without any change. The empty
                    ' transaction commits to release its locks. Two Nothing batch ids count as
                    ' equal.
                    If attempt < 0 OrElse cancellation OrElse Not currentBatchId.Equals(batchId) Then
                        transaction.Commit()
                        Return False
                    End If
                    ' Returns the job to status 0, due immediately, takes back the attempt
                    ' ClaimOne added (floor 0) and clears the lease. The cancellation clauses
                    ' repeat the check above inside the UPDATE itself.
                    Using update As New SqlCommand(
                        "UPDATE dbo.TblWhatsAppOutbox SET JobStatus=0," &
                        "AttemptCount=CASE WHEN AttemptCount>0 THEN AttemptCount-1 ELSE 0 END," &
                        "DiagnosticCode=@Diagnostic,UserMessage=@UserMessage,NextAttemptAtUtc=@Now," &
                        "CompletedAtUtc=NULL,JobLeaseOwner=NULL,JobLeaseToken=NULL,JobLeaseExpiresAtUtc=NULL," &
                        "UpdatedAtUtc=SYSUTCDATETIME() " &
                        "WHERE OutboxId=@Id AND JobStatus=@Expected AND JobLeaseToken=@Token " &
                        "AND CancellationRequested=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppBatch b " &
                        "WHERE b.BatchId=dbo.TblWhatsAppOutbox.BatchId AND b.CancellationRequested=1); SELECT @@ROWCOUNT;",
                        connection, transaction)
                        update.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                        update.Parameters.Add("@Diagnostic", SqlDbType.NVarChar, 120).Value = safeDiagnostic
                        update.Parameters.Add("@UserMessage", SqlDbType.NVarChar, 500).Value = safeMessage
                        update.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
                        update.Parameters.Add("@Expected", SqlDbType.Int).Value = CInt(expectedStatus)
                        update.Parameters.Add("@Token", SqlDbType.UniqueIdentifier).Value = parsedToken
                        Dim returned = Convert.ToInt32(update.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                        ' The event records the attempt count from before the decrement.
                        If returned Then _
                            AppendEvent(connection, transaction, outboxId, expectedStatus,
                                        VelratoWhatsAppJobStatus.Pending, attempt, safeDiagnostic, Nothing,
                                        device, user)
                        transaction.Commit()
                        Return returned
                    End Using
                Catch
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Clears one job's bytes only when the job is in status 4, all in one server-side transaction.
    ''' Any blob it links to is cleared too, once every job using that blob is in status 4. Returns
    ''' attachment rows cleared plus blob rows cleared; a job in another status returns 0.
    ''' </summary>
    Public Function PurgeAcceptedAttachmentBytes(outboxId As Long, nowUtc As DateTime) As Integer _
        Implements ISilaWhatsAppQueueStore.PurgeAcceptedAttachmentBytes
        Return ExecuteScalarInt(
            "BEGIN TRAN; DECLARE @Changed int=0; " &
            "UPDATE a SET TemporaryBytes=NULL,PurgedAtUtc=@Now FROM dbo.TblWhatsAppOutboxAttachment a " &
            "JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId WHERE a.OutboxId=@OutboxId AND o.JobStatus=4 " &
            "AND a.TemporaryBytes IS NOT NULL; SET @Changed=@@ROWCOUNT; " &
            "UPDATE b SET TemporaryBytes=NULL FROM dbo.TblWhatsAppMediaBlob b " &
            "WHERE b.TemporaryBytes IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a " &
            "WHERE a.OutboxId=@OutboxId AND a.MediaBlobId=b.MediaBlobId) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId " &
            "WHERE a.MediaBlobId=b.MediaBlobId AND o.JobStatus<>4); SET @Changed=@Changed+@@ROWCOUNT; " &
            "COMMIT; SELECT @Changed;",
            New SqlParameter("@OutboxId", SqlDbType.BigInt) With {.Value = outboxId},
            New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc})
    End Function

    ''' <summary>
    ''' Runs one server-side transaction over every job whose lease has expired, in this order. Rows
    ''' in status 1 or 2 with a job or batch cancellation request become status 7. Other rows in 1
    ''' or 2 return to status 0, due at nowUtc, keeping their AttemptCount. Rows in status 3 become
    ''' status 6 whatever their flags. Each move writes an event stamped nowUtc. Batches touched by
    ''' the moves to 7 and 6 close as status 3 when all their jobs are in 4 to 7. Those jobs'
    ''' attachments and blobs gain at least seven days of retention.
    ''' </summary>
    Public Sub RecoverExpired(nowUtc As DateTime) Implements ISilaWhatsAppQueueStore.RecoverExpired
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "BEGIN TRAN; " &
                "DECLARE @Cancelled TABLE(OutboxId bigint PRIMARY KEY,PreviousStatus tinyint,AttemptNo int,DeviceFingerprint nvarchar(200),UserId bigint,BatchId uniqueidentifier); " &
                "UPDATE o SET JobStatus=7,DiagnosticCode=N'WA_CANCELLED_LEASE_EXPIRED',CompletedAtUtc=@Now,JobLeaseOwner=NULL," &
                "JobLeaseToken=NULL,JobLeaseExpiresAtUtc=NULL,UpdatedAtUtc=SYSUTCDATETIME() OUTPUT inserted.OutboxId," &
                "deleted.JobStatus,inserted.AttemptCount,inserted.AssignedDispatcherFingerprint,inserted.UpdatedByUser,inserted.BatchId " &
                "INTO @Cancelled FROM dbo.TblWhatsAppOutbox o LEFT JOIN dbo.TblWhatsAppBatch parentBatch " &
                "ON parentBatch.BatchId=o.BatchId WHERE o.JobStatus IN (1,2) AND o.JobLeaseExpiresAtUtc<=SYSUTCDATETIME() " &
                "AND (o.CancellationRequested=1 OR COALESCE(parentBatch.CancellationRequested,0)=1); " &
                "INSERT dbo.TblWhatsAppOutboxEvent(OutboxId,PreviousStatus,NextStatus,AttemptNo,DiagnosticCode,DeviceFingerprint,UserId,CreatedUtc) " &
                "SELECT OutboxId,PreviousStatus,7,AttemptNo,N'WA_CANCELLED_LEASE_EXPIRED',DeviceFingerprint,UserId,@Now FROM @Cancelled; " &
                "DECLARE @Pre TABLE(OutboxId bigint PRIMARY KEY,PreviousStatus tinyint,AttemptNo int,DeviceFingerprint nvarchar(200),UserId bigint); " &
                "UPDATE o SET JobStatus=0,JobLeaseOwner=NULL,JobLeaseToken=NULL,JobLeaseExpiresAtUtc=NULL," &
                "NextAttemptAtUtc=@Now,UpdatedAtUtc=SYSUTCDATETIME() OUTPUT inserted.OutboxId,deleted.JobStatus,inserted.AttemptCount," &
                "inserted.AssignedDispatcherFingerprint,inserted.UpdatedByUser INTO @Pre FROM dbo.TblWhatsAppOutbox o " &
                "LEFT JOIN dbo.TblWhatsAppBatch parentBatch ON parentBatch.BatchId=o.BatchId " &
                "WHERE o.JobStatus IN (1,2) AND o.JobLeaseExpiresAtUtc<=SYSUTCDATETIME() AND o.CancellationRequested=0 " &
                "AND COALESCE(parentBatch.CancellationRequested,0)=0; " &
                "INSERT dbo.TblWhatsAppOutboxEvent(OutboxId,PreviousStatus,NextStatus,AttemptNo,DiagnosticCode,DeviceFingerprint,UserId,CreatedUtc) " &
                "SELECT OutboxId,PreviousStatus,0,AttemptNo,N'WA_JOB_LEASE_EXPIRED_RECOVERED',DeviceFingerprint,UserId,@Now FROM @Pre; " &
                "DECLARE @Recovered TABLE(OutboxId bigint PRIMARY KEY,AttemptNo int,DeviceFingerprint nvarchar(200),UserId bigint,BatchId uniqueidentifier); " &
                "UPDATE dbo.TblWhatsAppOutbox SET JobStatus=6,DiagnosticCode=N'WA_SEND_LEASE_EXPIRED_UNKNOWN'," &
                "CompletedAtUtc=@Now,JobLeaseOwner=NULL,JobLeaseToken=NULL,JobLeaseExpiresAtUtc=NULL,UpdatedAtUtc=SYSUTCDATETIME() " &
                "OUTPUT inserted.OutboxId,inserted.AttemptCount,inserted.AssignedDispatcherFingerprint,inserted.UpdatedByUser,inserted.BatchId INTO @Recovered " &
                "WHERE JobStatus=3 AND JobLeaseExpiresAtUtc<=SYSUTCDATETIME(); " &
                "INSERT dbo.TblWhatsAppOutboxEvent(OutboxId,PreviousStatus,NextStatus,AttemptNo,DiagnosticCode,DeviceFingerprint,UserId,CreatedUtc) " &
                "SELECT OutboxId,3,6,AttemptNo,N'WA_SEND_LEASE_EXPIRED_UNKNOWN',DeviceFingerprint,UserId,@Now FROM @Recovered; " &
                "UPDATE b SET Status=3,CompletedUtc=COALESCE(CompletedUtc,@Now) FROM dbo.TblWhatsAppBatch b " &
                "WHERE b.Status<>4 AND (EXISTS(SELECT 1 FROM @Recovered r WHERE r.BatchId=b.BatchId) " &
                "OR EXISTS(SELECT 1 FROM @Cancelled c WHERE c.BatchId=b.BatchId)) " &
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutbox o WHERE o.BatchId=b.BatchId AND o.JobStatus NOT IN (4,5,6,7)); " &
                "DECLARE @Terminal TABLE(OutboxId bigint PRIMARY KEY); " &
                "INSERT @Terminal SELECT OutboxId FROM @Cancelled UNION ALL SELECT OutboxId FROM @Recovered; " &
                "DECLARE @Deadline datetime2=DATEADD(day,7,@Now); UPDATE a SET RetainUntilUtc=CASE WHEN a.RetainUntilUtc IS NULL " &
                "OR a.RetainUntilUtc<@Deadline THEN @Deadline ELSE a.RetainUntilUtc END FROM dbo.TblWhatsAppOutboxAttachment a " &
                "JOIN @Terminal r ON r.OutboxId=a.OutboxId; UPDATE b SET RetainUntilUtc=CASE WHEN b.RetainUntilUtc IS NULL OR " &
                "b.RetainUntilUtc<d.MaxRetainUntilUtc THEN d.MaxRetainUntilUtc ELSE b.RetainUntilUtc END FROM dbo.TblWhatsAppMediaBlob b " &
                "CROSS APPLY(SELECT MAX(a2.RetainUntilUtc) AS MaxRetainUntilUtc FROM dbo.TblWhatsAppOutboxAttachment a2 " &
                "WHERE a2.MediaBlobId=b.MediaBlobId) d WHERE d.MaxRetainUntilUtc IS NOT NULL AND EXISTS(SELECT 1 " &
                "FROM dbo.TblWhatsAppOutboxAttachment currentAttachment JOIN @Terminal r ON r.OutboxId=currentAttachment.OutboxId " &
                "WHERE currentAttachment.MediaBlobId=b.MediaBlobId); COMMIT;", connection)
                ' nowUtc only stamps completion, retry, event and retention times; lease expiry is
                ' compared with the SQL Server clock. Example: a job in status 2 whose lease ended
                ' at 09:59, with nowUtc 10:00 and no cancellation, becomes status 0 with
                ' NextAttemptAtUtc 10:00 and event WA_JOB_LEASE_EXPIRED_RECOVERED. Because the
                ' cancellation pass runs first, a flagged row never reaches the requeue pass.
                command.Parameters.Add("@Now", SqlDbType.DateTime2).Value = nowUtc
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
    ''' <summary>Requests a provider-independent pause for a batch and returns the queued jobs it freezes.</summary>
    ''' <remarks>Failures propagate; an unchanged request returns 0.</remarks>
    Friend Function PauseBatch(batchId As Guid) As Integer
        ' The count is read on its own connection before the campaign repository pauses the batch.
        ' It therefore reports the queued rows seen just before the request, not rows locked by
        ' it. An unchanged request reports 0.
        Dim count = ExecuteScalarInt(
            "SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox WHERE BatchId=@Batch AND JobStatus=0",
            New SqlParameter("@Batch", SqlDbType.UniqueIdentifier) With {.Value = batchId})
        If Not New VelratoWhatsAppCampaignRepository(_connectionString, _authorizationPolicy).Pause(batchId) Then Return 0
        Return count
    End Function

    ''' <summary>Requests a provider-independent resume for a batch and returns the queued jobs it may release.</summary>
    ''' <remarks>Failures propagate; an unchanged request returns 0.</remarks>
    Friend Function ResumeBatch(batchId As Guid) As Integer
        ' Same snapshot count as PauseBatch, taken before the resume request. Queued rows still
        ' held back by their own NextAttemptAtUtc are counted too.
        Dim count = ExecuteScalarInt(
            "SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox WHERE BatchId=@Batch AND JobStatus=0",
            New SqlParameter("@Batch", SqlDbType.UniqueIdentifier) With {.Value = batchId})
        If Not New VelratoWhatsAppCampaignRepository(_connectionString, _authorizationPolicy).Resume(batchId) Then Return 0
        Return count
    End Function
    ''' <summary>Cancels all queued/claimed jobs and lifetime-cancels any live batch.</summary>
    ''' <remarks>Failures propagate; sending work remains protected by its leased state machine.</remarks>
    Friend Function CancelBatch(batchId As Guid) As Integer
        ' Counts jobs in statuses 0, 1 and 2, the ones cancellation can still stop; rows in later
        ' statuses are not counted.
        Dim count = ExecuteScalarInt(
            "SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox WHERE BatchId=@Batch AND JobStatus IN (0,1,2)",
            New SqlParameter("@Batch", SqlDbType.UniqueIdentifier) With {.Value = batchId})
        If Not New VelratoWhatsAppCampaignRepository(_connectionString, _authorizationPolicy).Cancel(batchId) Then Return 0
        Return count
    End Function

    ''' <summary>
    ''' Second step of a confirmed deletion. It requires the session already cleared and both
    ''' pending markers equal to sessionId. It then clears only the remote marker and leaves the
    ''' device disabled with local cleanup pending. Because it needs the local marker still set, it
    ''' must run before CompleteLocalCleanup for the same session. In the other order it matches no
    ''' row and throws WA_SESSION_RECOVERY_STATE_CHANGED.
    ''' </summary>
    Friend Sub CompleteRemoteSessionDeletion(deviceFingerprint As String,
                                             sessionId As String,
                                             userId As Long)
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(
                "UPDATE dbo.TblWhatsAppDeviceConfig SET " &
                "PendingRemoteCleanupSessionId=NULL," &
                "PendingLocalCleanupSessionId=@Pending," &
                "SessionId=NULL,ConnectedNumber=NULL,SessionStatus=0," &
                "IsEnabled=0,WorkerLeaseOwner=NULL,WorkerLeaseToken=NULL,WorkerLeaseExpiresAtUtc=NULL,WorkerLeaseActive=0," &
                "UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() " &
                "WHERE DeviceFingerprint=@Device AND SessionId IS NULL " &
                "AND PendingRemoteCleanupSessionId=@Pending " &
                "AND PendingLocalCleanupSessionId=@Pending", connection)
                command.Parameters.Add("@User", SqlDbType.BigInt).Value = userId
                command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
                command.Parameters.Add("@Pending", SqlDbType.NVarChar, 200).Value = sessionId
                RequireSingleRecoveryRow(command.ExecuteNonQuery())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' First step of a confirmed deletion; only a device still bound to sessionId with nothing
    ''' pending matches. It records sessionId as both the pending remote and pending local cleanup,
    ''' and clears the session and connected number. It also disables the device and drops any
    ''' worker lease, so ClaimOne and lease renewal stop working for that device at once.
    ''' </summary>
    Friend Sub BeginConfirmedSessionDeletion(deviceFingerprint As String,
                                             sessionId As String,
                                             userId As Long)
        RequireSingleRecoveryRow(ExecuteNonQuery(
            "UPDATE dbo.TblWhatsAppDeviceConfig SET " &
            "PendingRemoteCleanupSessionId=@Session," &
            "PendingLocalCleanupSessionId=@Session," &
            "SessionId=NULL,ConnectedNumber=NULL,SessionStatus=0," &
            "IsEnabled=0,WorkerLeaseOwner=NULL,WorkerLeaseToken=NULL,WorkerLeaseExpiresAtUtc=NULL,WorkerLeaseActive=0," &
            "UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() " &
            "WHERE DeviceFingerprint=@Device AND SessionId=@Session " &
            "AND PendingRemoteCleanupSessionId IS NULL AND PendingLocalCleanupSessionId IS NULL",
            New SqlParameter("@Session", SqlDbType.NVarChar, 200) With {.Value = sessionId},
            New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId},
            New SqlParameter("@Device", SqlDbType.NVarChar, 200) With {.Value = deviceFingerprint}))
    End Sub

    ''' <summary>
    ''' Records pending cleanup for a device whose session is already cleared and which has nothing
    ''' pending. Each flag decides whether sessionId is stored as the remote or the local marker.
    ''' With both flags False, the row ends disabled with no marker, a state that neither completion
    ''' method matches.
    ''' </summary>
    Friend Sub MarkSessionRecovery(deviceFingerprint As String, sessionId As String,
                                   remotePending As Boolean, localPending As Boolean,
                                   userId As Long)
        Const sql As String =
            "UPDATE dbo.TblWhatsAppDeviceConfig SET " &
            "PendingRemoteCleanupSessionId=@Remote," &
            "PendingLocalCleanupSessionId=@Local," &
            "SessionId=NULL,ConnectedNumber=NULL,SessionStatus=0," &
            "IsEnabled=0,WorkerLeaseOwner=NULL,WorkerLeaseToken=NULL,WorkerLeaseExpiresAtUtc=NULL,WorkerLeaseActive=0," &
            "UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() " &
            "WHERE DeviceFingerprint=@Device AND SessionId IS NULL " &
            "AND PendingRemoteCleanupSessionId IS NULL " &
            "AND PendingLocalCleanupSessionId IS NULL"
        RequireSingleRecoveryRow(ExecuteNonQuery(sql,
            New SqlParameter("@Remote", SqlDbType.NVarChar, 200) With {.Value = If(remotePending, CType(sessionId, Object), DBNull.Value)},
            New SqlParameter("@Local", SqlDbType.NVarChar, 200) With {.Value = If(localPending, CType(sessionId, Object), DBNull.Value)},
            New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId},
            New SqlParameter("@Device", SqlDbType.NVarChar, 200) With {.Value = deviceFingerprint}))
    End Sub

    ''' <summary>
    ''' Returns the pending remote cleanup session, or Nothing when the device row is missing or
    ''' nothing is pending.
    ''' </summary>
    Friend Function PendingRemoteCleanup(deviceFingerprint As String) As String
        Using connection As New SqlConnection(_connectionString),
              command As New SqlCommand(
                "SELECT PendingRemoteCleanupSessionId FROM dbo.TblWhatsAppDeviceConfig " &
                "WHERE DeviceFingerprint=@Device", connection)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value =
                deviceFingerprint
            connection.Open()
            Dim value As Object = command.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value),
                      Nothing, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Returns the pending local cleanup session, or Nothing when the device row is missing or
    ''' nothing is pending.
    ''' </summary>
    Friend Function PendingLocalCleanup(deviceFingerprint As String) As String
        Using connection As New SqlConnection(_connectionString),
              command As New SqlCommand(
                "SELECT PendingLocalCleanupSessionId FROM dbo.TblWhatsAppDeviceConfig " &
                "WHERE DeviceFingerprint=@Device", connection)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value =
                deviceFingerprint
            connection.Open()
            Dim value As Object = command.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value),
                      Nothing, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Final step: clears the local marker for this session and re-enables the device only if no
    ''' remote cleanup is still pending. Example: remote NULL and local S gives IsEnabled 1. Remote
    ''' S and local S clears the local marker but leaves the device disabled.
    ''' </summary>
    Friend Sub CompleteLocalCleanup(deviceFingerprint As String, sessionId As String)
        RequireSingleRecoveryRow(ExecuteNonQuery(
            "UPDATE dbo.TblWhatsAppDeviceConfig SET " &
            "PendingLocalCleanupSessionId=NULL," &
            "IsEnabled=CASE WHEN PendingRemoteCleanupSessionId IS NULL THEN 1 ELSE 0 END," &
            "UpdatedAtUtc=SYSUTCDATETIME() " &
            "WHERE DeviceFingerprint=@Device AND SessionId IS NULL " &
            "AND IsEnabled=0 AND PendingLocalCleanupSessionId=@Session " &
            "AND (PendingRemoteCleanupSessionId IS NULL OR PendingRemoteCleanupSessionId=@Session)",
            New SqlParameter("@Device", SqlDbType.NVarChar, 200) With {.Value = deviceFingerprint},
            New SqlParameter("@Session", SqlDbType.NVarChar, 200) With {.Value = sessionId}))
    End Sub

    ''' <summary>
    ''' Every recovery update must change exactly one device row. Zero means the state moved on or
    ''' the device is missing, and any other count is refused as well.
    ''' </summary>
    Private Shared Sub RequireSingleRecoveryRow(affectedRows As Integer)
        If affectedRows <> 1 Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Sweeps all jobs in status 4 and clears their attachment bytes. It also clears any blob used
    ''' by at least one accepted job and by no job in another status. Returns the total rows
    ''' cleared.
    ''' </summary>
    Public Function PurgeAcceptedAttachmentBytes(nowUtc As DateTime) As Integer _
        Implements ISilaWhatsAppQueueStore.PurgeAcceptedAttachmentBytes
        Return ExecuteScalarInt(
            "BEGIN TRAN; DECLARE @Changed int=0; " &
            "UPDATE a SET TemporaryBytes=NULL,PurgedAtUtc=@Now FROM dbo.TblWhatsAppOutboxAttachment a " &
            "JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId WHERE o.JobStatus=4 AND a.TemporaryBytes IS NOT NULL; " &
            "SET @Changed=@@ROWCOUNT; " &
            "UPDATE b SET TemporaryBytes=NULL FROM dbo.TblWhatsAppMediaBlob b " &
            "WHERE b.TemporaryBytes IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a " &
            "JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId WHERE a.MediaBlobId=b.MediaBlobId AND o.JobStatus=4) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId " &
            "WHERE a.MediaBlobId=b.MediaBlobId AND o.JobStatus<>4); SET @Changed=@Changed+@@ROWCOUNT; COMMIT; SELECT @Changed;",
            New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc})
    End Function

    ''' <summary>Removes expired temporary attachment payloads and preserves retained durable metadata.</summary>
    Public Function CleanupExpiredAttachmentBytes(nowUtc As DateTime) As Integer _
        Implements ISilaWhatsAppQueueStore.CleanupExpiredAttachmentBytes
        ' First clears the bytes of jobs in status 5 to 7 whose attachment retention has passed.
        ' It then clears blobs whose own retention has passed, provided no linked job is in 0 to 3
        ' and no terminal link is still retained. Example: a blob retained until yesterday, linked
        ' only to a cancelled job whose attachment retention also ended, is cleared. The same blob
        ' with one queued job keeps its bytes.
        Dim removed = ExecuteScalarInt(
            "BEGIN TRAN; DECLARE @Changed int=0; " &
            "UPDATE a SET TemporaryBytes=NULL,PurgedAtUtc=@Now FROM dbo.TblWhatsAppOutboxAttachment a " &
            "JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId WHERE a.TemporaryBytes IS NOT NULL " &
            "AND a.RetainUntilUtc IS NOT NULL AND a.RetainUntilUtc<=@Now AND o.JobStatus IN (5,6,7); " &
            "SET @Changed=@@ROWCOUNT; " &
            "UPDATE b SET TemporaryBytes=NULL FROM dbo.TblWhatsAppMediaBlob b " &
            "WHERE b.TemporaryBytes IS NOT NULL AND b.RetainUntilUtc IS NOT NULL " &
            "AND b.RetainUntilUtc<=@Now AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a " &
            "JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId WHERE a.MediaBlobId=b.MediaBlobId AND o.JobStatus IN (0,1,2,3)) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment a JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=a.OutboxId " &
            "WHERE a.MediaBlobId=b.MediaBlobId AND o.JobStatus IN (5,6,7) " &
            "AND (a.RetainUntilUtc IS NULL OR a.RetainUntilUtc>@Now)); SET @Changed=@Changed+@@ROWCOUNT; " &
            "COMMIT; SELECT @Changed;",
            New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc})
        ' The report table is optional: when it does not exist, the batch returns 0. The UPDATE
        ' runs through sp_executesql, so the batch still compiles without the table.
        Dim removedArtifacts = ExecuteScalarInt(
            "IF OBJECT_ID(N'dbo.SilaReportStudioArtifact',N'U') IS NULL BEGIN SELECT 0; RETURN; END; " &
            "EXEC sys.sp_executesql N'UPDATE dbo.SilaReportStudioArtifact SET Pdf=NULL WHERE Pdf IS NOT NULL " &
            "AND ExpiresUtc<=@Now; SELECT @@ROWCOUNT;',N'@Now datetime2(7)',@Now=@Now;",
            New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc})
        ' The result is the sum of attachment rows, blob rows, report artifacts and financial
        ' snapshots cleared.
        Return removed + removedArtifacts + PurgeFinancialSnapshotBytes(nowUtc)
    End Function

    ''' <summary>Clears only terminal, queue-owned Financial PDF payload in deterministic capped batches.</summary>
    Friend Function PurgeFinancialSnapshotBytes(nowUtc As DateTime) As Integer
        ' Clears the PDF of at most 250 financial WhatsApp snapshots per call, chosen in RequestId
        ' order. A snapshot qualifies only when the matching job's document attachment, and its
        ' blob if linked, already has no bytes. The job must be in status 4, or in 5 to 7 with
        ' retention passed. The snapshot must also belong to the job's creating user. XACT_ABORT
        ' rolls the whole batch back on any error, and a backlog larger than 250 needs repeated
        ' calls.
        Return ExecuteScalarInt(
            "IF OBJECT_ID(N'sila_web.FinancialMessageSnapshot',N'U') IS NULL BEGIN SELECT 0; RETURN; END; " &
            "EXEC sys.sp_executesql N'SET XACT_ABORT ON; BEGIN TRAN; " &
            "DECLARE @eligible TABLE(RequestID uniqueidentifier PRIMARY KEY); " &
            "INSERT @eligible SELECT TOP(250) o.RequestId FROM dbo.TblWhatsAppOutbox o WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN dbo.TblWhatsAppOutboxAttachment a WITH(UPDLOCK,HOLDLOCK) ON a.OutboxId=o.OutboxId " &
            "LEFT JOIN dbo.TblWhatsAppMediaBlob b WITH(HOLDLOCK) ON b.MediaBlobId=a.MediaBlobId " &
            "JOIN sila_web.FinancialMessageSnapshot s WITH(UPDLOCK,HOLDLOCK) ON s.RequestID=o.RequestId AND s.UserNo=o.CreatedByUser " &
            "WHERE o.SourceKind=N''SilaWeb.Financial'' AND s.Channel=''whatsapp'' AND s.Pdf IS NOT NULL " &
            "AND a.AttachmentKind=''Document'' AND a.MimeType=''application/pdf'' AND a.TemporaryBytes IS NULL " &
            "AND (a.MediaBlobId IS NULL OR (b.MediaBlobId IS NOT NULL AND b.TemporaryBytes IS NULL)) " &
            "AND (o.JobStatus=4 OR (o.JobStatus IN(5,6,7) AND a.RetainUntilUtc IS NOT NULL AND a.RetainUntilUtc<=@Now)) " &
            "GROUP BY o.RequestId ORDER BY o.RequestId; " &
            "UPDATE s SET Pdf=NULL FROM sila_web.FinancialMessageSnapshot s JOIN @eligible e ON e.RequestID=s.RequestID WHERE s.Pdf IS NOT NULL; " &
            "DECLARE @changed int=@@ROWCOUNT; COMMIT; SELECT @changed;',N'@Now datetime2(7)',@Now=@Now;",
            New SqlParameter("@Now", SqlDbType.DateTime2) With {.Value = nowUtc})
    End Function

    ''' <summary>
    ''' Runs one statement on its own connection with no transaction and returns the affected-row
    ''' count, which the recovery methods rely on.
    ''' </summary>
    Private Function ExecuteNonQuery(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.Parameters.AddRange(parameters)
                Return command.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs on its own connection with no client-side transaction; scripts that need atomicity open
    ''' their own with BEGIN TRAN. A missing result converts to 0, while a NULL result makes
    ''' Convert.ToInt32 throw.
    ''' </summary>
    Private Function ExecuteScalarInt(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.Parameters.AddRange(parameters)
                Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Locks a name built from the 32-digit form of the request id. The lock is owned by the
    ''' transaction and waits up to 30 seconds. A negative result (timeout, deadlock or other
    ''' refusal) becomes SILA_WHATSAPP_REQUEST_LOCK_FAILED.
    ''' </summary>
    Private Shared Sub AcquireRequestLock(connection As SqlConnection, transaction As SqlTransaction, requestId As Guid)
        Using command As New SqlCommand(
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive'," &
            "@LockOwner=N'Transaction',@LockTimeout=30000; SELECT @r;", connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value =
                "TelvaBex:WhatsApp:Request:" & requestId.ToString("N")
            If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) < 0 _
                Then Throw New InvalidOperationException("SILA_WHATSAPP_REQUEST_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Serializes Transition and ReturnClaimForSessionRecovery calls for jobs of the same batch;
    ''' both take this lock before their locked read of the job and batch. It waits up to 30
    ''' seconds, then throws SILA_WHATSAPP_BATCH_LOCK_FAILED.
    ''' </summary>
    Private Shared Sub AcquireBatchTransitionLock(connection As SqlConnection, transaction As SqlTransaction, batchId As Guid)
        ' The hook marks a genuine wait without exposing the internal
        ' transaction to production callers.
        Dim beforeLock = BeforeAcquireBatchTransitionLockForTests
        If beforeLock IsNot Nothing Then beforeLock.Invoke(batchId)
        Using command As New SqlCommand(
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive'," &
            "@LockOwner=N'Transaction',@LockTimeout=30000; SELECT @r;", connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value =
                "TelvaBex:WhatsApp:Batch:" & batchId.ToString("N")
            If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) < 0 _
                Then Throw New InvalidOperationException("SILA_WHATSAPP_BATCH_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Builds the app-lock name for a session: the id is trimmed, Nothing becomes empty, and the
    ''' UTF-8 bytes are hashed. The result is the prefix plus 64 uppercase hex digits, 90 characters
    ''' in all, within the 255-character lock name limit. Ids that differ only by surrounding spaces
    ''' share one lock.
    ''' </summary>
    Private Shared Function SessionLeaseResource(sessionId As String) As String
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Dim bytes = sha.ComputeHash(Text.Encoding.UTF8.GetBytes((If(sessionId, String.Empty)).Trim()))
            Return "TelvaBex:WhatsApp:Session:" & BitConverter.ToString(bytes).Replace("-", String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement on the caller's transaction and ignores its row count.
    ''' </summary>
    Private Shared Sub ExecuteInTransaction(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter)
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddRange(parameters)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Appends one audit row on the caller's transaction, so the event commits or rolls back with
    ''' the state change it records. Statuses are stored as tinyint. Texts are trimmed, blank texts
    ''' become NULL and long texts are cut to the column size. CreatedUtc is not supplied here,
    ''' unlike the event inserts in RecoverExpired, which write nowUtc.
    ''' </summary>
    Friend Shared Sub AppendEvent(connection As SqlConnection, transaction As SqlTransaction,
                                  outboxId As Long, previousStatus As VelratoWhatsAppJobStatus?,
                                  nextStatus As VelratoWhatsAppJobStatus, attemptNo As Integer,
                                  diagnosticCode As String, providerMessageId As String, deviceFingerprint As String,
                                  userId As Long?)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If transaction Is Nothing Then Throw New ArgumentNullException(NameOf(transaction))
        ' -1 is the value the callers use for "row not found", so it must never reach the event
        ' table.
        If attemptNo < 0 Then Throw New ArgumentOutOfRangeException(NameOf(attemptNo))
        Using command As New SqlCommand(
            "INSERT dbo.TblWhatsAppOutboxEvent(OutboxId,PreviousStatus,NextStatus,AttemptNo,DiagnosticCode,ProviderMessageId,DeviceFingerprint,UserId) " &
            "VALUES(@Outbox,@Previous,@Next,@Attempt,@Diagnostic,@Provider,@Device,@User)", connection, transaction)
            command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
            command.Parameters.Add("@Previous", SqlDbType.TinyInt).Value = If(previousStatus.HasValue, CType(CByte(previousStatus.Value), Object), DBNull.Value)
            command.Parameters.Add("@Next", SqlDbType.TinyInt).Value = CByte(CInt(nextStatus))
            command.Parameters.Add("@Attempt", SqlDbType.Int).Value = attemptNo
            command.Parameters.Add("@Diagnostic", SqlDbType.NVarChar, 100).Value = LimitedDbText(diagnosticCode, 100)
            command.Parameters.Add("@Provider", SqlDbType.NVarChar, 200).Value = LimitedDbText(providerMessageId, 200)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = LimitedDbText(deviceFingerprint, 200)
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = If(userId.HasValue, CType(userId.Value, Object), DBNull.Value)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Examples: "  WA_X  " becomes "WA_X". A 250-character provider id with a limit of 200 keeps
    ''' its first 200 characters. An empty or all-space value becomes NULL.
    ''' </summary>
    Private Shared Function LimitedDbText(value As String, maximumLength As Integer) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Dim result = value.Trim()
        Return If(result.Length <= maximumLength, result, result.Substring(0, maximumLength))
    End Function

    ''' <summary>Allows only the production lifecycle and its deliberate any-time lifetime cancellations.</summary>
    Private Shared Function IsLegalTransition(expectedStatus As VelratoWhatsAppJobStatus, nextStatus As VelratoWhatsAppJobStatus, diagnosticCode As String) As Boolean
        ' Claimed may move to Uploading, Sending, Pending, Failed or Cancelled. Uploading may move
        ' to Sending, Pending, Failed or Cancelled. Sending may move to Accepted, Failed or
        ' UnknownOutcome, or to Pending only with "WA_RATE_LIMITED". Every other starting status,
        ' including Pending and the terminal states, allows nothing, so Transition returns False
        ' before opening a connection.
        If expectedStatus = VelratoWhatsAppJobStatus.Claimed Then
            Return nextStatus = VelratoWhatsAppJobStatus.Uploading OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Sending OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Pending OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Failed OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Cancelled
        End If
        If expectedStatus = VelratoWhatsAppJobStatus.Uploading Then
            Return nextStatus = VelratoWhatsAppJobStatus.Sending OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Pending OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Failed OrElse
                   nextStatus = VelratoWhatsAppJobStatus.Cancelled
        End If
        Return expectedStatus = VelratoWhatsAppJobStatus.Sending AndAlso
               (nextStatus = VelratoWhatsAppJobStatus.Accepted OrElse
                nextStatus = VelratoWhatsAppJobStatus.Failed OrElse
                nextStatus = VelratoWhatsAppJobStatus.UnknownOutcome OrElse
                (nextStatus = VelratoWhatsAppJobStatus.Pending AndAlso
                 String.Equals(diagnosticCode, "WA_RATE_LIMITED", StringComparison.Ordinal)))
    End Function

    ''' <summary>
    ''' These four outcomes are the ones Transition stamps with CompletedAtUtc and that can close a
    ''' batch.
    ''' </summary>
    Private Shared Function IsTerminal(status As VelratoWhatsAppJobStatus) As Boolean
        Return status = VelratoWhatsAppJobStatus.Accepted OrElse
               status = VelratoWhatsAppJobStatus.Failed OrElse
               status = VelratoWhatsAppJobStatus.UnknownOutcome OrElse
               status = VelratoWhatsAppJobStatus.Cancelled
    End Function

    ''' <summary>
    ''' Trims the fingerprint before matching; TOP(1) without ORDER BY takes one row if several
    ''' share the fingerprint. A blank fingerprint returns Nothing without a query.
    ''' </summary>
    Private Shared Function GetDeviceWithin(connection As SqlConnection, transaction As SqlTransaction, deviceFingerprint As String) As SilaWhatsAppDeviceConfiguration
        If String.IsNullOrWhiteSpace(deviceFingerprint) Then Return Nothing
        Using command As New SqlCommand(
            "SELECT TOP(1) DeviceFingerprint,DeviceMode,DispatcherFingerprint,SessionId,IsEnabled " &
            "FROM dbo.TblWhatsAppDeviceConfig WHERE DeviceFingerprint=@Device", connection, transaction)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint.Trim()
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Return New SilaWhatsAppDeviceConfiguration With {
                    .DeviceFingerprint = reader.GetString(0),
                    .Mode = CType(reader.GetInt32(1), VelratoWhatsAppDeviceMode),
                    .DispatcherFingerprint = If(reader.IsDBNull(2), Nothing, reader.GetString(2)),
                    .SessionId = If(reader.IsDBNull(3), Nothing, reader.GetString(3)),
                    .Enabled = reader.GetBoolean(4)
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The column order must match the ordinals in ToJob(SqlDataReader). Returns Nothing when the
    ''' request id is unknown.
    ''' </summary>
    Private Shared Function ReadByRequestId(connection As SqlConnection, transaction As SqlTransaction, requestId As Guid) As SilaWhatsAppOutboxJob
        Using command As New SqlCommand(
            "SELECT TOP(1) OutboxId,RequestId,BatchId,RecipientE164,MessageText,MessageKind,AssignedDispatcherFingerprint,SessionId," &
            "JobStatus,JobLeaseToken,NextAttemptAtUtc,AttemptCount,CancellationRequested " &
            "FROM dbo.TblWhatsAppOutbox WHERE RequestId=@RequestId", connection, transaction)
            command.Parameters.Add("@RequestId", SqlDbType.UniqueIdentifier).Value = requestId
            Using reader As SqlDataReader = command.ExecuteReader()
                Return If(reader.Read(), ToJob(reader), Nothing)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Used right after Enqueue's insert, so a missing row is treated as an internal failure with
    ''' SILA_WHATSAPP_OUTBOX_INSERT_MISSING.
    ''' </summary>
    Private Shared Function ReadById(connection As SqlConnection, transaction As SqlTransaction, outboxId As Long) As SilaWhatsAppOutboxJob
        Using command As New SqlCommand(
            "SELECT OutboxId,RequestId,BatchId,RecipientE164,MessageText,MessageKind,AssignedDispatcherFingerprint,SessionId," &
            "JobStatus,JobLeaseToken,NextAttemptAtUtc,AttemptCount,CancellationRequested " &
            "FROM dbo.TblWhatsAppOutbox WHERE OutboxId=@Id", connection, transaction)
            command.Parameters.Add("@Id", SqlDbType.BigInt).Value = outboxId
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Throw New InvalidOperationException("SILA_WHATSAPP_OUTBOX_INSERT_MISSING")
                Return ToJob(reader)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads ClaimOne's OUTPUT by column name. A NULL NextAttemptAtUtc becomes Date.MinValue. The
    ''' lease token is formatted "D", the same format the lease methods parse back with
    ''' Guid.TryParse.
    ''' </summary>
    Private Shared Function ToJob(row As DataRow) As SilaWhatsAppOutboxJob
        Return New SilaWhatsAppOutboxJob With {
            .OutboxId = CType(row("OutboxId"), Long),
            .RequestId = CType(row("RequestId"), Guid),
            .BatchId = If(row.IsNull("BatchId"), CType(Nothing, Guid?), CType(row("BatchId"), Guid)),
            .RecipientE164 = CType(row("RecipientE164"), String),
            .Text = CType(row("MessageText"), String),
            .MessageKind = CType(row("MessageKind"), String),
            .AssignedDispatcherFingerprint = CType(row("AssignedDispatcherFingerprint"), String),
            .SessionId = If(row.IsNull("SessionId"), CType(Nothing, String), CType(row("SessionId"), String)),
            .Status = CType(CType(row("JobStatus"), Integer), VelratoWhatsAppJobStatus),
            .LeaseToken = If(row.IsNull("JobLeaseToken"), CType(Nothing, String),
                CType(row("JobLeaseToken"), Guid).ToString("D")),
            .NextAttemptAtUtc = If(row.IsNull("NextAttemptAtUtc"), Date.MinValue,
                CType(row("NextAttemptAtUtc"), Date)),
            .AttemptCount = CType(row("AttemptCount"), Integer),
            .CancellationRequested = CType(row("CancellationRequested"), Boolean)
        }
    End Function

    ''' <summary>
    ''' Same mapping by ordinal for the SELECTs in ReadByRequestId and ReadById; reordering their
    ''' column lists breaks it.
    ''' </summary>
    Private Shared Function ToJob(reader As SqlDataReader) As SilaWhatsAppOutboxJob
        Return New SilaWhatsAppOutboxJob With {
            .OutboxId = reader.GetInt64(0),
            .RequestId = reader.GetGuid(1),
            .BatchId = If(reader.IsDBNull(2), CType(Nothing, Guid?), reader.GetGuid(2)),
            .RecipientE164 = reader.GetString(3),
            .Text = reader.GetString(4),
            .MessageKind = reader.GetString(5),
            .AssignedDispatcherFingerprint = reader.GetString(6),
            .SessionId = If(reader.IsDBNull(7), CType(Nothing, String), reader.GetString(7)),
            .Status = CType(reader.GetInt32(8), VelratoWhatsAppJobStatus),
            .LeaseToken = If(reader.IsDBNull(9), CType(Nothing, String),
                reader.GetGuid(9).ToString("D")),
            .NextAttemptAtUtc = If(reader.IsDBNull(10), Date.MinValue,
                reader.GetDateTime(10)),
            .AttemptCount = reader.GetInt32(11),
            .CancellationRequested = reader.GetBoolean(12)
        }
    End Function

    ''' <summary>
    ''' Maps Nothing, including a Nullable without a value, which boxes to Nothing, to DBNull.Value
    ''' for parameters.
    ''' </summary>
    Private Shared Function DbValue(value As Object) As Object
        Return If(value Is Nothing, DBNull.Value, value)
    End Function
End Class
