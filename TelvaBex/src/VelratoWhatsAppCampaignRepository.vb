' Stores WhatsApp campaign batches in SQL Server as a batch header row, one outbox row per
' recipient, and attachment bytes kept once in media blob rows keyed by SHA-256. CreateBatch
' validates and prepares all requests in memory, then in one serializable transaction holding an
' application lock on the batch id either inserts everything or, if the batch id already exists,
' checks that the stored rows match the replayed input exactly. Pause, Resume and Cancel take the
' same lock, so they never interleave with creation of the same batch. GetBatch reads the header
' and per-status counts without a transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Instances keep only the connection string and authorization policy; each public call opens its
''' own connection, so one instance can serve concurrent callers, while the Shared hook properties
''' below are common to every instance.
''' </summary>
Public NotInheritable Class VelratoWhatsAppCampaignRepository
    Implements ISilaWhatsAppCampaignStore

    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Consulted once per request row during preparation, before any connection is opened, so an
    ''' unauthorized row stops the whole batch without touching the database.
    ''' </summary>
    Private ReadOnly _authorizationPolicy As ISilaWhatsAppQueueAuthorizationPolicy
    ''' <summary>
    ''' One message is used for every mismatch found while replaying an existing batch id, whether
    ''' in the header, an outbox row, an attachment or the initial event count.
    ''' </summary>
    Private Const BatchConflictDiagnostic As String = "VELRATO_WHATSAPP_BATCH_ID_CONFLICT"
    ''' <summary>
    ''' Optional callback run just before the batch application lock is requested; when it is unset,
    ''' nothing is called.
    ''' </summary>
    Friend Shared Property BeforeAcquireBatchLockForTests As Action(Of Guid)
    ''' <summary>
    ''' Optional callback run right after the batch lock has been granted, while the transaction
    ''' still holds it.
    ''' </summary>
    Friend Shared Property AfterAcquireBatchLockForTests As Action(Of Guid)
    ''' <summary>
    ''' Optional callback run with the content hash before the media blob lock is requested.
    ''' </summary>
    Friend Shared Property BeforeAcquireMediaBlobLockForTests As Action(Of String)

    Public Sub New(connectionString As String, authorizationPolicy As ISilaWhatsAppQueueAuthorizationPolicy)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("A SQL connection string is required.", NameOf(connectionString))
        If authorizationPolicy Is Nothing Then Throw New ArgumentNullException(NameOf(authorizationPolicy))
        _connectionString = connectionString
        _authorizationPolicy = authorizationPolicy
    End Sub

    ''' <summary>
    ''' Idempotent for an exact retry: calling again with the same options and the same requests in
    ''' the same order returns the same id and writes nothing. Any difference, including reordered
    ''' rows, which changes the derived request ids, throws the conflict diagnostic.
    ''' </summary>
    Public Function CreateBatch(options As VelratoWhatsAppBatchOptions, requests As IReadOnlyList(Of SilaWhatsAppEnqueueRequest)) As Guid Implements ISilaWhatsAppCampaignStore.CreateBatch
        ValidateOptions(options)
        ' Preparation runs before the connection opens, so validation, authorization and hashing
        ' failures never start a transaction.
        Dim prepared = PrepareRequests(options.BatchId, requests)

        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            ' The serializable transaction and the transaction-owned app lock together make the
            ' existence check and the inserts atomic for this batch id; the lock is released on
            ' commit or rollback.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    AcquireBatchLock(connection, transaction, options.BatchId)
                    Dim existing = ReadBatchIdentity(connection, transaction, options.BatchId)
                    If existing IsNot Nothing Then
                        ' A batch that already exists is never rewritten; its header and every
                        ' saved row are compared with the new input, and the transaction is
                        ' committed only to release the lock.
                        VerifyBatchIdentity(existing, options, prepared)
                        VerifySavedRequests(connection, transaction, options.BatchId, prepared)
                        transaction.Commit()
                        Return options.BatchId
                    End If

                    ' Every prepared row has the same trimmed fingerprint and user as row 0, so
                    ' one device lookup decides the dispatcher and session stamped on every outbox
                    ' row.
                    Dim execution = ResolveExecutionDevice(connection, transaction, prepared(0).Request.CreatingDeviceFingerprint)
                    InsertBatch(connection, transaction, options, prepared(0).Request)
                    ' Caches blob ids by hash, file name, MIME type and declared size for this
                    ' transaction only, so an attachment repeated across recipients is looked up
                    ' or inserted once and then only linked.
                    Dim blobsByIdentity As New Dictionary(Of String, Long)(StringComparer.Ordinal)
                    For Each item In prepared
                        InsertPreparedRequest(connection, transaction, options.BatchId, item, execution, blobsByIdentity)
                    Next
                    transaction.Commit()
                    Return options.BatchId
                Catch
                    ' After a commit or an earlier rollback, SqlTransaction.Connection is Nothing,
                    ' and calling Rollback then would throw and hide the original exception that
                    ' Throw rethrows.
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown batch id but throws for Guid.Empty, unlike Pause, Resume and
    ''' Cancel, which return False for an empty id.
    ''' </summary>
    Public Function GetBatch(batchId As Guid) As VelratoWhatsAppBatchSummary Implements ISilaWhatsAppCampaignStore.GetBatch
        If batchId = Guid.Empty Then Throw New ArgumentException("A batch id is required.", NameOf(batchId))

        Using connection As New SqlConnection(_connectionString)
            ' The LEFT JOIN keeps a batch that has no outbox rows, giving COUNT(o.OutboxId)=0,
            ' while COALESCE turns each NULL SUM into 0; JobStatus 0 through 7 feed the pending,
            ' claimed, uploading, sending, accepted, failed, unknown-outcome and cancelled counts
            ' in that order.
            Using command As New SqlCommand("SELECT b.BatchId,b.Status,b.ValidateNumbers,b.RetryDefiniteFailures,b.DelayMinSeconds,b.DelayMaxSeconds,b.PauseEveryCount,b.PauseMinSeconds,b.PauseMaxSeconds,b.PauseRequested,b.CancellationRequested,b.CreatedBy,b.CreatedDeviceFingerprint,b.CreatedUtc,b.StartedUtc,b.CompletedUtc,b.RowVersion,COUNT(o.OutboxId),COALESCE(SUM(CASE WHEN o.JobStatus=0 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=1 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=2 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=3 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=4 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=5 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=6 THEN 1 ELSE 0 END),0),COALESCE(SUM(CASE WHEN o.JobStatus=7 THEN 1 ELSE 0 END),0) FROM dbo.TblWhatsAppBatch b LEFT JOIN dbo.TblWhatsAppOutbox o ON o.BatchId=b.BatchId WHERE b.BatchId=@Batch GROUP BY b.BatchId,b.Status,b.ValidateNumbers,b.RetryDefiniteFailures,b.DelayMinSeconds,b.DelayMaxSeconds,b.PauseEveryCount,b.PauseMinSeconds,b.PauseMaxSeconds,b.PauseRequested,b.CancellationRequested,b.CreatedBy,b.CreatedDeviceFingerprint,b.CreatedUtc,b.StartedUtc,b.CompletedUtc,b.RowVersion", connection)
                connection.Open()
                command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                Using reader = command.ExecuteReader()
                    ' The WHERE on the key plus GROUP BY yields at most one row, so a single Read
                    ' decides found or not found.
                    If Not reader.Read() Then Return Nothing
                    Return New VelratoWhatsAppBatchSummary With {
                        .BatchId = reader.GetGuid(0),
                        .Status = CType(reader.GetByte(1), VelratoWhatsAppBatchStatus),
                        .ValidateNumbers = reader.GetBoolean(2),
                        .RetryDefiniteFailures = reader.GetBoolean(3),
                        .DelayMinSeconds = reader.GetInt32(4),
                        .DelayMaxSeconds = reader.GetInt32(5),
                        .PauseEveryCount = NullableInt(reader, 6),
                        .PauseMinSeconds = NullableInt(reader, 7),
                        .PauseMaxSeconds = NullableInt(reader, 8),
                        .PauseRequested = reader.GetBoolean(9),
                        .CancellationRequested = reader.GetBoolean(10),
                        .CreatedBy = NullableLong(reader, 11),
                        .CreatedDeviceFingerprint = reader.GetString(12),
                        .CreatedUtc = reader.GetDateTime(13),
                        .StartedUtc = NullableDate(reader, 14),
                        .CompletedUtc = NullableDate(reader, 15),
                        .RowVersion = CType(reader.GetValue(16), Byte()),
                        .TotalCount = Convert.ToInt32(reader.GetValue(17), CultureInfo.InvariantCulture),
                        .PendingCount = Convert.ToInt32(reader.GetValue(18), CultureInfo.InvariantCulture),
                        .ClaimedCount = Convert.ToInt32(reader.GetValue(19), CultureInfo.InvariantCulture),
                        .UploadingCount = Convert.ToInt32(reader.GetValue(20), CultureInfo.InvariantCulture),
                        .SendingCount = Convert.ToInt32(reader.GetValue(21), CultureInfo.InvariantCulture),
                        .AcceptedCount = Convert.ToInt32(reader.GetValue(22), CultureInfo.InvariantCulture),
                        .FailedCount = Convert.ToInt32(reader.GetValue(23), CultureInfo.InvariantCulture),
                        .UnknownOutcomeCount = Convert.ToInt32(reader.GetValue(24), CultureInfo.InvariantCulture),
                        .CancelledCount = Convert.ToInt32(reader.GetValue(25), CultureInfo.InvariantCulture)
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Pause and Resume share one routine that differs only in the UPDATE statement and in the
    ''' IsPaused value written to pending outbox rows.
    ''' </summary>
    Public Function Pause(batchId As Guid) As Boolean Implements ISilaWhatsAppCampaignStore.Pause
        Return ChangePauseState(batchId, True)
    End Function

    Public Function [Resume](batchId As Guid) As Boolean Implements ISilaWhatsAppCampaignStore.Resume
        Return ChangePauseState(batchId, False)
    End Function

    ''' <summary>
    ''' Returns True only for the call that actually moves the batch to cancelled; a missing batch,
    ''' a batch in another status, or one already flagged for cancellation gives False.
    ''' </summary>
    Public Function Cancel(batchId As Guid) As Boolean Implements ISilaWhatsAppCampaignStore.Cancel
        If batchId = Guid.Empty Then Return False

        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    AcquireBatchLock(connection, transaction, batchId)
                    Dim updated As Integer
                    ' The guards make the update a single-winner transition:
                    ' CancellationRequested=0 stops a second cancel from succeeding, and COALESCE
                    ' keeps an existing CompletedUtc. SELECT @@ROWCOUNT returns the affected count
                    ' as the scalar.
                    Using command As New SqlCommand("UPDATE dbo.TblWhatsAppBatch SET Status=@Cancelled,PauseRequested=0,CancellationRequested=1,CompletedUtc=COALESCE(CompletedUtc,SYSUTCDATETIME()) WHERE BatchId=@Batch AND Status IN (@Pending,@Active,@Paused) AND CancellationRequested=0; SELECT @@ROWCOUNT;", connection, transaction)
                        command.Parameters.Add("@Cancelled", SqlDbType.TinyInt).Value = CByte(VelratoWhatsAppBatchStatus.Cancelled)
                        command.Parameters.Add("@Pending", SqlDbType.TinyInt).Value = CByte(VelratoWhatsAppBatchStatus.Pending)
                        command.Parameters.Add("@Active", SqlDbType.TinyInt).Value = CByte(VelratoWhatsAppBatchStatus.Active)
                        command.Parameters.Add("@Paused", SqlDbType.TinyInt).Value = CByte(VelratoWhatsAppBatchStatus.Paused)
                        command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                        updated = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                    End Using

                    If updated <> 1 Then
                        ' Committing instead of rolling back on the no-op path simply ends the
                        ' transaction and releases the batch lock, since nothing was written.
                        transaction.Commit()
                        Return False
                    End If

                    ' Pending rows (JobStatus 0) are cancelled outright first; rows already in
                    ' JobStatus 1 or 2 are not moved but only flagged by the next statement.
                    CancelPendingRowsInOrder(connection, transaction, batchId)
                    ' The requesting user is kept if one was recorded earlier, else the row's
                    ' creator is used; rows already flagged are left alone.
                    Using command As New SqlCommand("UPDATE dbo.TblWhatsAppOutbox SET CancellationRequested=1,CancellationRequestedAtUtc=COALESCE(CancellationRequestedAtUtc,SYSUTCDATETIME()),CancellationRequestedByUser=COALESCE(CancellationRequestedByUser,CreatedByUser),UpdatedAtUtc=SYSUTCDATETIME() WHERE BatchId=@Batch AND JobStatus IN (1,2) AND CancellationRequested=0", connection, transaction)
                        command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                        command.ExecuteNonQuery()
                    End Using

                    transaction.Commit()
                    Return True
                Catch
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Gives a deterministic request id: SHA-256 of the batch id as 32 hex digits, the normalized
    ''' recipient and the row index, joined with "|". The first 32 of the 64 lowercase hex digits
    ''' are split 8-4-4-4-12 and parsed as a GUID. The same batch, recipient and position always
    ''' give the same id, which replay verification relies on; moving a recipient from row 0 to row
    ''' 1 changes the suffix "|0" to "|1" and so the id.
    ''' </summary>
    Public Shared Function DeriveRequestId(batchId As Guid, recipientE164 As String, rowSequence As Integer) As Guid
        If batchId = Guid.Empty Then Throw New ArgumentException("A batch id is required.", NameOf(batchId))
        ' Zero is valid, since PrepareRequests passes the list index, starting at 0.
        If rowSequence < 0 Then Throw New ArgumentOutOfRangeException(NameOf(rowSequence))
        ' Normalizing here, as PrepareRequests also does, keeps the id the same for any input
        ' spelling that normalizes to the same number.
        Dim normalizedRecipient = VelratoWhatsAppE164.Normalize(recipientE164)
        Dim value = batchId.ToString("N") & "|" & normalizedRecipient & "|" & rowSequence.ToString(CultureInfo.InvariantCulture)
        Dim hash As Byte()
        Using sha As SHA256 = SHA256.Create()
            hash = sha.ComputeHash(Encoding.UTF8.GetBytes(value))
        End Using
        Dim hex = BitConverter.ToString(hash).Replace("-", String.Empty).ToLowerInvariant()
        Return Guid.ParseExact(hex.Substring(0, 8) & "-" & hex.Substring(8, 4) & "-" & hex.Substring(12, 4) & "-" & hex.Substring(16, 4) & "-" & hex.Substring(20, 12), "D")
    End Function

    ''' <summary>
    ''' Builds the per-row data used for inserting or verifying. Every row must be non-null, carry a
    ''' fingerprint, be authorized, share row 0's trimmed fingerprint and user id, and have a
    ''' recipient unique after normalization. Attachments are copied and hashed once here, so later
    ''' steps see the same bytes.
    ''' </summary>
    Private Function PrepareRequests(batchId As Guid, requests As IReadOnlyList(Of SilaWhatsAppEnqueueRequest)) As List(Of PreparedRequest)
        If requests Is Nothing OrElse requests.Count = 0 Then Throw New ArgumentException("At least one campaign request is required.", NameOf(requests))
        Dim prepared As New List(Of PreparedRequest)(requests.Count)
        ' Ordinal comparison on normalized numbers; a second row normalizing to the same number
        ' throws the duplicate-recipient diagnostic.
        Dim recipients As New HashSet(Of String)(StringComparer.Ordinal)
        Dim deviceFingerprint As String = Nothing
        Dim userId As Long? = Nothing

        For index = 0 To requests.Count - 1
            Dim request = requests(index)
            If request Is Nothing Then Throw New ArgumentException("Campaign requests cannot contain null rows.", NameOf(requests))
            If String.IsNullOrWhiteSpace(request.CreatingDeviceFingerprint) Then Throw New ArgumentException("A creating device fingerprint is required.", NameOf(requests))
            ' Authorization is checked per row with that row's own user, source kind and source
            ' id, not once for the batch.
            If Not _authorizationPolicy.CanEnqueue(request.UserId, request.SourceKind, request.SourceId) Then
                Throw New InvalidOperationException("VELRATO_WHATSAPP_ENQUEUE_UNAUTHORIZED")
            End If
            Dim fingerprint = request.CreatingDeviceFingerprint.Trim()
            ' Row 0 fixes the execution identity that the batch header records and that
            ' VerifyBatchIdentity later compares against.
            If index = 0 Then
                deviceFingerprint = fingerprint
                userId = request.UserId
            ElseIf Not String.Equals(deviceFingerprint, fingerprint, StringComparison.Ordinal) OrElse
                   Not Nullable.Equals(userId, request.UserId) Then
                Throw New InvalidOperationException("VELRATO_WHATSAPP_BATCH_EXECUTION_IDENTITY_MISMATCH")
            End If
            Dim recipient = VelratoWhatsAppE164.Normalize(request.RecipientE164)
            If Not recipients.Add(recipient) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_BATCH_DUPLICATE_RECIPIENT")
            Dim attachment As SilaWhatsAppOutboxAttachment = Nothing
            Dim hash As String = Nothing
            If request.Attachment IsNot Nothing Then
                attachment = CloneAndValidateAttachment(request.Attachment)
                ' Hashes the cloned bytes, so a caller changing its own array afterwards cannot
                ' make the stored bytes differ from the stored hash.
                hash = ComputeSha256(attachment.TemporaryBytes)
            End If
            Dim messageKind = NormalizeMessageKind(request.MessageKind, attachment)
            prepared.Add(New PreparedRequest With {
                .Request = request,
                .RecipientE164 = recipient,
                .RequestId = DeriveRequestId(batchId, recipient, index),
                .Attachment = attachment,
                .AttachmentHash = hash,
                .MessageKind = messageKind
            })
        Next
        Return prepared
    End Function

    ''' <summary>
    ''' Delay range must satisfy 0 &lt;= min &lt;= max. The periodic pause triple is all-or-nothing:
    ''' PauseEveryCount=10 with PauseMinSeconds missing gives provided=True and complete=False, and
    ''' throws. A complete triple needs count &gt;= 1 and 0 &lt;= min &lt;= max.
    ''' </summary>
    Private Shared Sub ValidateOptions(options As VelratoWhatsAppBatchOptions)
        If options Is Nothing OrElse options.BatchId = Guid.Empty Then Throw New ArgumentException("A batch id is required.", NameOf(options))
        If options.DelayMinSeconds < 0 OrElse options.DelayMaxSeconds < options.DelayMinSeconds Then
            Throw New ArgumentException("The batch delay range is invalid.", NameOf(options))
        End If
        Dim periodicProvided = options.PauseEveryCount.HasValue OrElse options.PauseMinSeconds.HasValue OrElse options.PauseMaxSeconds.HasValue
        Dim periodicComplete = options.PauseEveryCount.HasValue AndAlso options.PauseMinSeconds.HasValue AndAlso options.PauseMaxSeconds.HasValue
        If periodicProvided <> periodicComplete Then Throw New ArgumentException("The periodic pause policy must be completely specified or omitted.", NameOf(options))
        If periodicComplete AndAlso (options.PauseEveryCount.Value <= 0 OrElse
                                     options.PauseMinSeconds.Value < 0 OrElse
                                     options.PauseMaxSeconds.Value < options.PauseMinSeconds.Value) Then
            Throw New ArgumentException("The periodic pause policy is invalid.", NameOf(options))
        End If
    End Sub

    ''' <summary>
    ''' Copies every metadata field and the byte array into a new attachment; ActualSizeBytes is the
    ''' copy's length, or Nothing when there are no bytes.
    ''' </summary>
    Private Shared Function CloneAndValidateAttachment(source As SilaWhatsAppOutboxAttachment) As SilaWhatsAppOutboxAttachment
        Dim bytes = source.TemporaryBytes
        Dim clonedBytes As Byte() = Nothing
        If bytes IsNot Nothing Then clonedBytes = CType(bytes.Clone(), Byte())
        Dim clone As New SilaWhatsAppOutboxAttachment With {
            .AttachmentKind = source.AttachmentKind,
            .SafeFileName = source.SafeFileName,
            .MimeType = source.MimeType,
            .SizeBytes = source.SizeBytes,
            .TemporaryBytes = clonedBytes,
            .ActualSizeBytes = If(clonedBytes Is Nothing, CType(Nothing, Long?), CLng(clonedBytes.Length))
        }
        ' The policy returns a diagnostic string; any non-blank result becomes the exception
        ' message.
        Dim failure = VelratoWhatsAppAttachmentPolicy.ValidateMetadata(clone)
        If Not String.IsNullOrWhiteSpace(failure) Then Throw New InvalidOperationException(failure)
        ' Path.GetFileName returns only the last segment, so a name containing a directory part
        ' differs from itself and is rejected; names over 255 characters, the width of the
        ' attachment row's file name parameter, are rejected too.
        If String.IsNullOrWhiteSpace(clone.SafeFileName) OrElse Path.GetFileName(clone.SafeFileName) <> clone.SafeFileName OrElse clone.SafeFileName.Length > 255 Then
            Throw New InvalidOperationException("WA_ATTACHMENT_FILENAME_INVALID")
        End If
        Return clone
    End Function

    ''' <summary>
    ''' Returns 64 lowercase hex characters, the format stored in the Sha256 columns and compared
    ''' case-insensitively when verifying.
    ''' </summary>
    Private Shared Function ComputeSha256(bytes As Byte()) As String
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Two Nothing arrays are equal; Nothing against a non-null array, or arrays of different
    ''' length, are not. For example, lengths 3 and 4 take the early return with False because
    ''' neither array is Nothing.
    ''' </summary>
    Private Shared Function ByteArraysEqual(first As Byte(), second As Byte()) As Boolean
        If first Is Nothing OrElse second Is Nothing OrElse first.Length <> second.Length Then Return first Is Nothing AndAlso second Is Nothing
        For index = 0 To first.Length - 1
            If first(index) <> second(index) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The four job states counted as finished when a missing blob payload is judged acceptable
    ''' during replay verification.
    ''' </summary>
    Private Shared Function IsTerminalStatus(status As VelratoWhatsAppJobStatus) As Boolean
        Return status = VelratoWhatsAppJobStatus.Accepted OrElse
               status = VelratoWhatsAppJobStatus.Failed OrElse
               status = VelratoWhatsAppJobStatus.UnknownOutcome OrElse
               status = VelratoWhatsAppJobStatus.Cancelled
    End Function

    ''' <summary>
    ''' Takes an exclusive SQL Server application lock named from the batch id (a 24-character
    ''' prefix plus 32 hex digits), owned by the transaction so commit or rollback releases it.
    ''' sp_getapplock returns 0 or 1 when granted and a negative code on timeout after 30 seconds,
    ''' deadlock or error.
    ''' </summary>
    Private Shared Sub AcquireBatchLock(connection As SqlConnection, transaction As SqlTransaction, batchId As Guid)
        Dim beforeLock = BeforeAcquireBatchLockForTests
        If beforeLock IsNot Nothing Then beforeLock(batchId)
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=30000; SELECT @r;", connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = "TelvaBex:WhatsApp:Batch:" & batchId.ToString("N")
            Dim result = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            If result < 0 Then Throw New InvalidOperationException("VELRATO_WHATSAPP_BATCH_LOCK_FAILED")
        End Using
        Dim afterLock = AfterAcquireBatchLockForTests
        If afterLock IsNot Nothing Then afterLock(batchId)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no header exists, which CreateBatch takes as the signal to insert. Only
    ''' the columns fixed at creation are read.
    ''' </summary>
    Private Shared Function ReadBatchIdentity(connection As SqlConnection, transaction As SqlTransaction, batchId As Guid) As BatchIdentity
        ' The READCOMMITTED hint makes this read use read-committed locking instead of the
        ' transaction's serializable range locks; the batch app lock already orders the callers in
        ' this class.
        Using command As New SqlCommand("SELECT ValidateNumbers,RetryDefiniteFailures,DelayMinSeconds,DelayMaxSeconds,PauseEveryCount,PauseMinSeconds,PauseMaxSeconds,CreatedBy,CreatedDeviceFingerprint FROM dbo.TblWhatsAppBatch WITH(READCOMMITTED) WHERE BatchId=@Batch", connection, transaction)
            command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Return New BatchIdentity With {
                    .ValidateNumbers = reader.GetBoolean(0),
                    .RetryDefiniteFailures = reader.GetBoolean(1),
                    .DelayMinSeconds = reader.GetInt32(2),
                    .DelayMaxSeconds = reader.GetInt32(3),
                    .PauseEveryCount = NullableInt(reader, 4),
                    .PauseMinSeconds = NullableInt(reader, 5),
                    .PauseMaxSeconds = NullableInt(reader, 6),
                    .CreatedBy = NullableLong(reader, 7),
                    .CreatedDeviceFingerprint = reader.GetString(8)
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Compares stored creation settings with the new options and with row 0's user and trimmed
    ''' fingerprint, which PrepareRequests has already forced to be the same for every row.
    ''' </summary>
    Private Shared Sub VerifyBatchIdentity(existing As BatchIdentity, options As VelratoWhatsAppBatchOptions, prepared As List(Of PreparedRequest))
        Dim first = prepared(0).Request
        If existing.ValidateNumbers <> options.ValidateNumbers OrElse
           existing.RetryDefiniteFailures <> options.RetryDefiniteFailures OrElse
           existing.DelayMinSeconds <> options.DelayMinSeconds OrElse
           existing.DelayMaxSeconds <> options.DelayMaxSeconds OrElse
           Not Nullable.Equals(existing.PauseEveryCount, options.PauseEveryCount) OrElse
           Not Nullable.Equals(existing.PauseMinSeconds, options.PauseMinSeconds) OrElse
           Not Nullable.Equals(existing.PauseMaxSeconds, options.PauseMaxSeconds) OrElse
           Not Nullable.Equals(existing.CreatedBy, first.UserId) OrElse
           Not String.Equals(existing.CreatedDeviceFingerprint, first.CreatingDeviceFingerprint.Trim(), StringComparison.Ordinal) Then
            Throw New InvalidOperationException(BatchConflictDiagnostic)
        End If
    End Sub

    ''' <summary>
    ''' New batches start Pending with no pause or cancellation requested; the creator columns come
    ''' from the first request, the same values VerifyBatchIdentity checks on replay.
    ''' </summary>
    Private Shared Sub InsertBatch(connection As SqlConnection, transaction As SqlTransaction, options As VelratoWhatsAppBatchOptions, firstRequest As SilaWhatsAppEnqueueRequest)
        Using command As New SqlCommand("INSERT dbo.TblWhatsAppBatch(BatchId,Status,ValidateNumbers,RetryDefiniteFailures,DelayMinSeconds,DelayMaxSeconds,PauseEveryCount,PauseMinSeconds,PauseMaxSeconds,PauseRequested,CancellationRequested,CreatedBy,CreatedDeviceFingerprint) VALUES(@Batch,@Status,@Validate,@Retry,@DelayMin,@DelayMax,@PauseEvery,@PauseMin,@PauseMax,0,0,@User,@Device)", connection, transaction)
            command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = options.BatchId
            command.Parameters.Add("@Status", SqlDbType.TinyInt).Value = CByte(VelratoWhatsAppBatchStatus.Pending)
            command.Parameters.Add("@Validate", SqlDbType.Bit).Value = options.ValidateNumbers
            command.Parameters.Add("@Retry", SqlDbType.Bit).Value = options.RetryDefiniteFailures
            command.Parameters.Add("@DelayMin", SqlDbType.Int).Value = options.DelayMinSeconds
            command.Parameters.Add("@DelayMax", SqlDbType.Int).Value = options.DelayMaxSeconds
            command.Parameters.Add("@PauseEvery", SqlDbType.Int).Value = DbNullableInt(options.PauseEveryCount)
            command.Parameters.Add("@PauseMin", SqlDbType.Int).Value = DbNullableInt(options.PauseMinSeconds)
            command.Parameters.Add("@PauseMax", SqlDbType.Int).Value = DbNullableInt(options.PauseMaxSeconds)
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = DbNullableLong(firstRequest.UserId)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = firstRequest.CreatingDeviceFingerprint.Trim()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A SharedQueueMember device sends through the dispatcher named in its own config row, which
    ''' is read in turn; any other mode dispatches itself. For example, member A pointing at B
    ''' yields B's fingerprint and B's session. A missing config, dispatcher fingerprint or
    ''' dispatcher session throws a distinct diagnostic.
    ''' </summary>
    Private Shared Function ResolveExecutionDevice(connection As SqlConnection, transaction As SqlTransaction, creatingDeviceFingerprint As String) As ExecutionDevice
        Dim queueDevice = ReadDevice(connection, transaction, creatingDeviceFingerprint)
        If queueDevice Is Nothing Then Throw New InvalidOperationException("VELRATO_WHATSAPP_DEVICE_NOT_CONFIGURED")
        Dim dispatcherFingerprint = If(queueDevice.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember,
                                       queueDevice.DispatcherFingerprint,
                                       queueDevice.DeviceFingerprint)
        If String.IsNullOrWhiteSpace(dispatcherFingerprint) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_DISPATCHER_NOT_CONFIGURED")
        Dim dispatcher = If(queueDevice.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember,
                            ReadDevice(connection, transaction, dispatcherFingerprint),
                            queueDevice)
        If dispatcher Is Nothing OrElse String.IsNullOrWhiteSpace(dispatcher.SessionId) Then
            Throw New InvalidOperationException("VELRATO_WHATSAPP_DISPATCHER_SESSION_NOT_CONFIGURED")
        End If
        Return New ExecutionDevice With {
            .DispatcherFingerprint = dispatcherFingerprint,
            .SessionId = dispatcher.SessionId
        }
    End Function

    ''' <summary>
    ''' The fingerprint is trimmed before matching; TOP(1) takes one row if several match. The mode
    ''' column is read as int, and NULL dispatcher or session columns become Nothing.
    ''' </summary>
    Private Shared Function ReadDevice(connection As SqlConnection, transaction As SqlTransaction, deviceFingerprint As String) As DeviceIdentity
        Using command As New SqlCommand("SELECT TOP(1) DeviceFingerprint,DeviceMode,DispatcherFingerprint,SessionId FROM dbo.TblWhatsAppDeviceConfig WHERE DeviceFingerprint=@Device", connection, transaction)
            command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint.Trim()
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Return New DeviceIdentity With {
                    .DeviceFingerprint = reader.GetString(0),
                    .Mode = CType(reader.GetInt32(1), VelratoWhatsAppDeviceMode),
                    .DispatcherFingerprint = If(reader.IsDBNull(2), Nothing, reader.GetString(2)),
                    .SessionId = If(reader.IsDBNull(3), Nothing, reader.GetString(3))
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Inserts one outbox row as JobStatus 0, unpaused, with zero attempts, records the same user
    ''' as creator and updater, then links its attachment if any and appends the initial event, all
    ''' inside the caller's transaction.
    ''' </summary>
    Private Shared Sub InsertPreparedRequest(connection As SqlConnection, transaction As SqlTransaction, batchId As Guid, item As PreparedRequest, execution As ExecutionDevice, blobsByIdentity As Dictionary(Of String, Long))
        Dim outboxId As Long
        Try
            Using command As New SqlCommand("INSERT dbo.TblWhatsAppOutbox(RequestId,BatchId,RecipientE164,MessageText,MessageKind,SourceKind,SourceId,CreatedDeviceFingerprint,AssignedDispatcherFingerprint,SessionId,JobStatus,IsPaused,AttemptCount,CreatedByUser,UpdatedByUser) OUTPUT INSERTED.OutboxId VALUES(@RequestId,@Batch,@Recipient,@Text,@Kind,@SourceKind,@SourceId,@CreatedDevice,@Dispatcher,@Session,0,0,0,@User,@User)", connection, transaction)
                command.Parameters.Add("@RequestId", SqlDbType.UniqueIdentifier).Value = item.RequestId
                command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                command.Parameters.Add("@Recipient", SqlDbType.NVarChar, 32).Value = item.RecipientE164
                ' A missing text is stored as an empty string; VerifySavedRequests applies the
                ' same substitution when comparing.
                command.Parameters.Add("@Text", SqlDbType.NVarChar, -1).Value = If(item.Request.Text, String.Empty)
                command.Parameters.Add("@Kind", SqlDbType.NVarChar, 30).Value = item.MessageKind
                ' DbText stores NULL for blank values and trimmed text otherwise, so "  X " is
                ' stored as "X"; NormalizedText reproduces this when verifying.
                command.Parameters.Add("@SourceKind", SqlDbType.NVarChar, 100).Value = DbText(item.Request.SourceKind)
                command.Parameters.Add("@SourceId", SqlDbType.NVarChar, 200).Value = DbText(item.Request.SourceId)
                command.Parameters.Add("@CreatedDevice", SqlDbType.NVarChar, 200).Value = item.Request.CreatingDeviceFingerprint.Trim()
                command.Parameters.Add("@Dispatcher", SqlDbType.NVarChar, 200).Value = execution.DispatcherFingerprint
                command.Parameters.Add("@Session", SqlDbType.NVarChar, 200).Value = execution.SessionId
                command.Parameters.Add("@User", SqlDbType.BigInt).Value = DbNullableLong(item.Request.UserId)
                ' OUTPUT INSERTED.OutboxId returns the new identity, which the attachment link and
                ' the event row need.
                outboxId = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
            Throw New InvalidOperationException("VELRATO_WHATSAPP_BATCH_REQUEST_ID_CONFLICT", ex)
        End Try

        If item.Attachment IsNot Nothing Then
            Dim blobId As Long
            Dim key = MediaBlobCacheKey(item.Attachment, item.AttachmentHash)
            ' Only the first occurrence of an attachment identity in this batch goes to the
            ' database; later rows reuse the cached blob id.
            If Not blobsByIdentity.TryGetValue(key, blobId) Then
                blobId = GetOrCreateMediaBlob(connection, transaction, item.Attachment, item.AttachmentHash)
                blobsByIdentity.Add(key, blobId)
            End If
            InsertSharedAttachment(connection, transaction, outboxId, blobId, item.Attachment, item.AttachmentHash)
        End If

        ' Records the creation transition with no previous status, Pending as the next status and
        ' attempt 0; replay verification expects exactly one event with no previous status and
        ' next status 0 for each row.
        SilaWhatsAppQueueRepository.AppendEvent(connection, transaction, outboxId, Nothing, VelratoWhatsAppJobStatus.Pending, 0, Nothing, Nothing, item.Request.CreatingDeviceFingerprint.Trim(), item.Request.UserId)
    End Sub

    ''' <summary>
    ''' NUL separators keep fields from running together, so hash "abc" with name "d" cannot produce
    ''' the same key as hash "ab" with name "cd".
    ''' </summary>
    Private Shared Function MediaBlobCacheKey(attachment As SilaWhatsAppOutboxAttachment, hash As String) As String
        Return hash & ControlChars.NullChar & attachment.SafeFileName & ControlChars.NullChar & attachment.MimeType & ControlChars.NullChar & attachment.SizeBytes.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Finds the blob for this content or creates it. The lock on the hash serializes transactions
    ''' racing to create the same content, and UPDLOCK,HOLDLOCK keeps the found row locked until
    ''' commit. An existing blob must match declared size, exact bytes when it still holds them,
    ''' file name and MIME type.
    ''' </summary>
    Private Shared Function GetOrCreateMediaBlob(connection As SqlConnection, transaction As SqlTransaction, attachment As SilaWhatsAppOutboxAttachment, hash As String) As Long
        Dim beforeBlobLock = BeforeAcquireMediaBlobLockForTests
        If beforeBlobLock IsNot Nothing Then beforeBlobLock(hash)
        AcquireMediaBlobLock(connection, transaction, hash)
        Dim existingId As Long?
        Dim existingName As String = Nothing
        Dim existingMime As String = Nothing
        Dim existingSize As Long
        Dim existingActualSize As Long?
        Dim existingExactBytes As Boolean
        ' SQL compares stored and incoming bytes directly (TemporaryBytes=@Bytes), so the payload
        ' is not read back; when stored bytes are NULL, DATALENGTH is NULL and the comparison
        ' yields 0.
        Using command As New SqlCommand("SELECT TOP(1) MediaBlobId,SafeFileName,MimeType,SizeBytes,DATALENGTH(TemporaryBytes),CASE WHEN TemporaryBytes=@Bytes THEN 1 ELSE 0 END FROM dbo.TblWhatsAppMediaBlob WITH(UPDLOCK,HOLDLOCK) WHERE Sha256=@Hash ORDER BY MediaBlobId", connection, transaction)
            command.Parameters.Add("@Hash", SqlDbType.VarChar, 64).Value = hash
            command.Parameters.Add("@Bytes", SqlDbType.VarBinary, -1).Value = attachment.TemporaryBytes
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    existingId = reader.GetInt64(0)
                    existingName = reader.GetString(1)
                    existingMime = reader.GetString(2)
                    existingSize = reader.GetInt64(3)
                    existingActualSize = If(reader.IsDBNull(4), CType(Nothing, Long?), reader.GetInt64(4))
                    existingExactBytes = Not reader.IsDBNull(5) AndAlso reader.GetInt32(5) = 1
                End If
            End Using
        End Using
        If existingId.HasValue Then
            ' Equal hashes with a different declared size or different stored bytes are reported
            ' as a hash conflict; the byte test applies only when the blob still holds its bytes.
            If existingSize <> attachment.SizeBytes OrElse
               (existingActualSize.HasValue AndAlso Not existingExactBytes) Then
                Throw New InvalidOperationException("WA_MEDIA_HASH_CONFLICT")
            End If
            ' Same content saved under another file name or MIME type is not shared; it throws the
            ' metadata conflict instead.
            If Not String.Equals(existingName, attachment.SafeFileName, StringComparison.Ordinal) OrElse
               Not String.Equals(existingMime, attachment.MimeType, StringComparison.Ordinal) Then
                Throw New InvalidOperationException("VELRATO_WHATSAPP_MEDIA_METADATA_CONFLICT")
            End If
            ' Refills a blob whose bytes had been cleared, leaving bytes already present
            ' untouched.
            Using command As New SqlCommand("UPDATE dbo.TblWhatsAppMediaBlob SET TemporaryBytes=CASE WHEN TemporaryBytes IS NULL THEN @Bytes ELSE TemporaryBytes END WHERE MediaBlobId=@Id", connection, transaction)
                command.Parameters.Add("@Bytes", SqlDbType.VarBinary, -1).Value = attachment.TemporaryBytes
                command.Parameters.Add("@Id", SqlDbType.BigInt).Value = existingId.Value
                command.ExecuteNonQuery()
            End Using
            Return existingId.Value
        End If

        ' A new blob starts with no retention deadline; CancelPendingRowsInOrder may set one
        ' later.
        Using command As New SqlCommand("INSERT dbo.TblWhatsAppMediaBlob(Sha256,SafeFileName,MimeType,SizeBytes,TemporaryBytes,RetainUntilUtc) OUTPUT INSERTED.MediaBlobId VALUES(@Hash,@Name,@Mime,@Size,@Bytes,NULL)", connection, transaction)
            command.Parameters.Add("@Hash", SqlDbType.VarChar, 64).Value = hash
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 260).Value = attachment.SafeFileName
            command.Parameters.Add("@Mime", SqlDbType.NVarChar, 200).Value = attachment.MimeType
            command.Parameters.Add("@Size", SqlDbType.BigInt).Value = attachment.SizeBytes
            command.Parameters.Add("@Bytes", SqlDbType.VarBinary, -1).Value = attachment.TemporaryBytes
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Same locking pattern as the batch lock, named from the 64-character hash under a separate
    ''' prefix, so a batch lock never blocks a blob lock.
    ''' </summary>
    Private Shared Sub AcquireMediaBlobLock(connection As SqlConnection, transaction As SqlTransaction, hash As String)
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=30000; SELECT @r;", connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = "TelvaBex:WhatsApp:MediaBlob:" & hash
            Dim result = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            If result < 0 Then Throw New InvalidOperationException("VELRATO_WHATSAPP_MEDIA_BLOB_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Links the outbox row to the shared blob and copies its metadata; the row's own
    ''' TemporaryBytes stays NULL because the bytes live only in the blob.
    ''' </summary>
    Private Shared Sub InsertSharedAttachment(connection As SqlConnection, transaction As SqlTransaction, outboxId As Long, mediaBlobId As Long, attachment As SilaWhatsAppOutboxAttachment, hash As String)
        Using command As New SqlCommand("INSERT dbo.TblWhatsAppOutboxAttachment(OutboxId,MediaBlobId,AttachmentKind,SafeFileName,MimeType,SizeBytes,Sha256,TemporaryBytes) VALUES(@Outbox,@Blob,@Kind,@Name,@Mime,@Size,@Hash,NULL)", connection, transaction)
            command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
            command.Parameters.Add("@Blob", SqlDbType.BigInt).Value = mediaBlobId
            command.Parameters.Add("@Kind", SqlDbType.NVarChar, 30).Value = attachment.AttachmentKind
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 255).Value = attachment.SafeFileName
            command.Parameters.Add("@Mime", SqlDbType.NVarChar, 200).Value = attachment.MimeType
            command.Parameters.Add("@Size", SqlDbType.BigInt).Value = attachment.SizeBytes
            command.Parameters.Add("@Hash", SqlDbType.NVarChar, 64).Value = hash
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Replay check run when the batch id already exists. The saved row count must equal the
    ''' prepared count, then each prepared row is found by batch and derived request id and compared
    ''' field by field, followed by its attachment and its single initial event. Any difference
    ''' throws the batch conflict diagnostic.
    ''' </summary>
    Private Shared Sub VerifySavedRequests(connection As SqlConnection, transaction As SqlTransaction, batchId As Guid, prepared As List(Of PreparedRequest))
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox WHERE BatchId=@Batch", connection, transaction)
            command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> prepared.Count Then
                Throw New InvalidOperationException(BatchConflictDiagnostic)
            End If
        End Using

        For Each item In prepared
            Dim outboxId As Long
            Dim jobStatus As VelratoWhatsAppJobStatus
            Using command As New SqlCommand("SELECT OutboxId,BatchId,RecipientE164,MessageText,MessageKind,SourceKind,SourceId,CreatedDeviceFingerprint,AssignedDispatcherFingerprint,SessionId,CreatedByUser,JobStatus FROM dbo.TblWhatsAppOutbox WHERE BatchId=@Batch AND RequestId=@RequestId", connection, transaction)
                command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                command.Parameters.Add("@RequestId", SqlDbType.UniqueIdentifier).Value = item.RequestId
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Throw New InvalidOperationException(BatchConflictDiagnostic)
                    outboxId = reader.GetInt64(0)
                    jobStatus = CType(reader.GetInt32(11), VelratoWhatsAppJobStatus)
                    ' Dispatcher and session are only required to be present, not equal to the
                    ' current device config, so a config change after creation does not make a
                    ' retry fail.
                    If reader.GetGuid(1) <> batchId OrElse
                       Not String.Equals(reader.GetString(2), item.RecipientE164, StringComparison.Ordinal) OrElse
                       Not String.Equals(reader.GetString(3), If(item.Request.Text, String.Empty), StringComparison.Ordinal) OrElse
                       Not String.Equals(reader.GetString(4), item.MessageKind, StringComparison.Ordinal) OrElse
                       Not String.Equals(ReaderText(reader, 5), NormalizedText(item.Request.SourceKind), StringComparison.Ordinal) OrElse
                       Not String.Equals(ReaderText(reader, 6), NormalizedText(item.Request.SourceId), StringComparison.Ordinal) OrElse
                       Not String.Equals(reader.GetString(7), item.Request.CreatingDeviceFingerprint.Trim(), StringComparison.Ordinal) OrElse
                       String.IsNullOrWhiteSpace(reader.GetString(8)) OrElse reader.IsDBNull(9) OrElse
                       Not Nullable.Equals(NullableLong(reader, 10), item.Request.UserId) Then
                        Throw New InvalidOperationException(BatchConflictDiagnostic)
                    End If
                    ' A second row with the same batch and request id is treated as a conflict.
                    If reader.Read() Then Throw New InvalidOperationException(BatchConflictDiagnostic)
                End Using
            End Using
            ' Passes the current job status, since whether missing blob bytes are acceptable
            ' depends on the row having finished.
            VerifySavedAttachment(connection, transaction, outboxId, jobStatus, item)

            Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxEvent WHERE OutboxId=@Outbox AND PreviousStatus IS NULL AND NextStatus=0", connection, transaction)
                command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then
                    Throw New InvalidOperationException(BatchConflictDiagnostic)
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Checks the outbox row's attachment against the prepared one. The query also counts every
    ''' link to the same blob: open links (JobStatus 0 to 3), all links, accepted links (JobStatus
    ''' 4), and links in JobStatus 5 to 7 whose own retention is unset or still in the future, plus
    ''' the blob's retention deadline.
    ''' </summary>
    Private Shared Sub VerifySavedAttachment(connection As SqlConnection, transaction As SqlTransaction, outboxId As Long, jobStatus As VelratoWhatsAppJobStatus, item As PreparedRequest)
        Dim actualBytes As Byte() = Nothing
        Dim openReferences As Integer
        Dim totalReferences As Integer
        Dim acceptedReferences As Integer
        Dim retainedReferences As Integer
        Dim retainUntil As DateTime?
        Using command As New SqlCommand("SELECT a.AttachmentKind,a.SafeFileName,a.MimeType,a.SizeBytes,a.Sha256,a.MediaBlobId,CASE WHEN a.TemporaryBytes IS NULL THEN 1 ELSE 0 END,b.MediaBlobId,b.Sha256,b.SafeFileName,b.MimeType,b.SizeBytes,b.TemporaryBytes,(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId AND o.JobStatus IN (0,1,2,3)),(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId),(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId AND o.JobStatus=4),(SELECT COUNT(*) FROM dbo.TblWhatsAppOutboxAttachment ar JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=ar.OutboxId WHERE ar.MediaBlobId=a.MediaBlobId AND o.JobStatus IN (5,6,7) AND (ar.RetainUntilUtc IS NULL OR ar.RetainUntilUtc>SYSUTCDATETIME())),b.RetainUntilUtc FROM dbo.TblWhatsAppOutboxAttachment a LEFT JOIN dbo.TblWhatsAppMediaBlob b ON b.MediaBlobId=a.MediaBlobId WHERE a.OutboxId=@Outbox ORDER BY a.AttachmentId", connection, transaction)
            command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
            Using reader = command.ExecuteReader()
                Dim hasAttachment = reader.Read()
                If item.Attachment Is Nothing Then
                    ' A text-only request must have no saved attachment row at all.
                    If hasAttachment Then Throw New InvalidOperationException(BatchConflictDiagnostic)
                    Return
                End If
                ' An expected attachment must be linked to an existing blob, keep no bytes on its
                ' own row (column 6 is 1 when they are NULL), and match kind, name, MIME type,
                ' size and hash on both the link row and the blob row.
                If Not hasAttachment OrElse reader.IsDBNull(5) OrElse reader.GetInt32(6) <> 1 OrElse reader.IsDBNull(7) OrElse
                   Not String.Equals(reader.GetString(0), item.Attachment.AttachmentKind, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(1), item.Attachment.SafeFileName, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(2), item.Attachment.MimeType, StringComparison.Ordinal) OrElse
                   reader.GetInt64(3) <> item.Attachment.SizeBytes OrElse
                   Not String.Equals(reader.GetString(4), item.AttachmentHash, StringComparison.OrdinalIgnoreCase) OrElse
                   Not String.Equals(reader.GetString(8), item.AttachmentHash, StringComparison.OrdinalIgnoreCase) OrElse
                   Not String.Equals(reader.GetString(9), item.Attachment.SafeFileName, StringComparison.Ordinal) OrElse
                   Not String.Equals(reader.GetString(10), item.Attachment.MimeType, StringComparison.Ordinal) OrElse
                   reader.GetInt64(11) <> item.Attachment.SizeBytes Then
                    Throw New InvalidOperationException(BatchConflictDiagnostic)
                End If
                If Not reader.IsDBNull(12) Then actualBytes = CType(reader.GetValue(12), Byte())
                openReferences = reader.GetInt32(13)
                totalReferences = reader.GetInt32(14)
                acceptedReferences = reader.GetInt32(15)
                retainedReferences = reader.GetInt32(16)
                retainUntil = If(reader.IsDBNull(17), CType(Nothing, DateTime?), reader.GetDateTime(17))
                ' More than one attachment row for a single outbox row is a conflict.
                If reader.Read() Then Throw New InvalidOperationException(BatchConflictDiagnostic)
            End Using
        End Using

        ' Missing blob bytes are accepted only when this job is terminal, no link to the blob is
        ' open, and either every link is accepted (3 of 3) or no link is still retained and the
        ' blob's deadline has passed. With 2 accepted out of 3 and the third cancelled with
        ' retention until tomorrow, retained is 1, so it throws.
        If actualBytes Is Nothing Then
            If Not IsTerminalStatus(jobStatus) OrElse openReferences <> 0 Then
                Throw New InvalidOperationException(BatchConflictDiagnostic)
            End If
            If (totalReferences <= 0 OrElse acceptedReferences <> totalReferences) AndAlso
               (totalReferences = 0 OrElse retainedReferences <> 0 OrElse Not retainUntil.HasValue OrElse
                DateTime.Compare(retainUntil.Value, DateTime.UtcNow) > 0) Then
                Throw New InvalidOperationException(BatchConflictDiagnostic)
            End If
        Else
            ' When bytes remain, they must match the declared size, the prepared bytes exactly,
            ' and the prepared hash when recomputed.
            If actualBytes.Length <> item.Attachment.SizeBytes OrElse
               Not ByteArraysEqual(actualBytes, item.Attachment.TemporaryBytes) OrElse
               Not String.Equals(ComputeSha256(actualBytes), item.AttachmentHash, StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException(BatchConflictDiagnostic)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False for an empty id and when the guarded update changes no row, for example
    ''' pausing a batch whose PauseRequested is already 1. Only a successful transition touches
    ''' outbox rows.
    ''' </summary>
    Private Function ChangePauseState(batchId As Guid, shouldPause As Boolean) As Boolean
        If batchId = Guid.Empty Then Return False
        Using connection As New SqlConnection(_connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    AcquireBatchLock(connection, transaction, batchId)
                    ' Pause applies only from raw status 0 or 1 with no pause or cancel requested.
                    ' Resume applies only from raw status 2 with a pause requested, and returns to
                    ' 0 when StartedUtc is NULL, otherwise 1.
                    Dim statement As String = If(shouldPause,
                        "UPDATE dbo.TblWhatsAppBatch SET Status=@NewStatus,PauseRequested=1 WHERE BatchId=@Batch AND Status IN (0,1) AND PauseRequested=0 AND CancellationRequested=0; SELECT @@ROWCOUNT;",
                        "UPDATE dbo.TblWhatsAppBatch SET Status=CASE WHEN StartedUtc IS NULL THEN 0 ELSE 1 END,PauseRequested=0 WHERE BatchId=@Batch AND Status=2 AND PauseRequested=1 AND CancellationRequested=0; SELECT @@ROWCOUNT;")
                    Dim updated As Integer
                    Using command As New SqlCommand(statement, connection, transaction)
                        command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                        If shouldPause Then command.Parameters.Add("@NewStatus", SqlDbType.TinyInt).Value = CByte(VelratoWhatsAppBatchStatus.Paused)
                        updated = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                    End Using
                    If updated = 1 Then
                        ' Only rows still in JobStatus 0 get the IsPaused flag; rows already
                        ' claimed or further along keep theirs.
                        Using command As New SqlCommand("UPDATE dbo.TblWhatsAppOutbox SET IsPaused=@Paused,UpdatedAtUtc=SYSUTCDATETIME() WHERE BatchId=@Batch AND JobStatus=0", connection, transaction)
                            command.Parameters.Add("@Paused", SqlDbType.Bit).Value = shouldPause
                            command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
                            command.ExecuteNonQuery()
                        End Using
                    End If
                    transaction.Commit()
                    Return updated = 1
                Catch
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Cancels the batch's pending rows one by one in OutboxId order. The first query locks them
    ''' with UPDLOCK,HOLDLOCK and buffers them in a list because the reader must be closed before
    ''' more commands run on this connection. Each update is guarded by JobStatus=0, and only rows
    ''' that actually change get an event and a retention extension.
    ''' </summary>
    Private Shared Sub CancelPendingRowsInOrder(connection As SqlConnection, transaction As SqlTransaction, batchId As Guid)
        Dim rows As New List(Of CancelRow)()
        Using command As New SqlCommand("SELECT OutboxId,AttemptCount,CreatedDeviceFingerprint,CreatedByUser FROM dbo.TblWhatsAppOutbox WITH(UPDLOCK,HOLDLOCK) WHERE BatchId=@Batch AND JobStatus=0 ORDER BY OutboxId", connection, transaction)
            command.Parameters.Add("@Batch", SqlDbType.UniqueIdentifier).Value = batchId
            Using reader = command.ExecuteReader()
                While reader.Read()
                    rows.Add(New CancelRow With {
                        .OutboxId = reader.GetInt64(0),
                        .AttemptNo = reader.GetInt32(1),
                        .DeviceFingerprint = reader.GetString(2),
                        .UserId = NullableLong(reader, 3)
                    })
                End While
            End Using
        End Using

        For Each row In rows
            Dim updated As Integer
            ' Clears the lease owner, token and expiry, and marks the row complete as JobStatus 7,
            ' the cancelled count in GetBatch.
            Using command As New SqlCommand("UPDATE dbo.TblWhatsAppOutbox SET JobStatus=7,IsPaused=0,CompletedAtUtc=SYSUTCDATETIME(),JobLeaseOwner=NULL,JobLeaseToken=NULL,JobLeaseExpiresAtUtc=NULL,UpdatedAtUtc=SYSUTCDATETIME() WHERE OutboxId=@Outbox AND JobStatus=0; SELECT @@ROWCOUNT;", connection, transaction)
                command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = row.OutboxId
                updated = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
            If updated = 1 Then
                ' The event keeps the row's attempt count and creating device and user, and
                ' records the reason code WA_BATCH_CANCELLED.
                SilaWhatsAppQueueRepository.AppendEvent(connection, transaction, row.OutboxId, VelratoWhatsAppJobStatus.Pending, VelratoWhatsAppJobStatus.Cancelled, row.AttemptNo, "WA_BATCH_CANCELLED", Nothing, row.DeviceFingerprint, row.UserId)
                ' Pushes each attachment's retention to at least now plus 7 days, keeping a later
                ' deadline, then raises each blob linked to this row to the latest deadline among
                ' all its links. A link with no deadline gets now+7d; a blob due in 3 days moves
                ' to now+7d, or to 10 days if another link already holds that.
                Using command As New SqlCommand("DECLARE @Deadline datetime2=DATEADD(day,7,SYSUTCDATETIME()); UPDATE a SET RetainUntilUtc=CASE WHEN a.RetainUntilUtc IS NULL OR a.RetainUntilUtc<@Deadline THEN @Deadline ELSE a.RetainUntilUtc END FROM dbo.TblWhatsAppOutboxAttachment a WHERE a.OutboxId=@Outbox; UPDATE b SET RetainUntilUtc=CASE WHEN b.RetainUntilUtc IS NULL OR b.RetainUntilUtc<d.MaxRetainUntilUtc THEN d.MaxRetainUntilUtc ELSE b.RetainUntilUtc END FROM dbo.TblWhatsAppMediaBlob b CROSS APPLY(SELECT MAX(a2.RetainUntilUtc) AS MaxRetainUntilUtc FROM dbo.TblWhatsAppOutboxAttachment a2 WHERE a2.MediaBlobId=b.MediaBlobId) d WHERE d.MaxRetainUntilUtc IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblWhatsAppOutboxAttachment currentAttachment WHERE currentAttachment.MediaBlobId=b.MediaBlobId AND currentAttachment.OutboxId=@Outbox)", connection, transaction)
                    command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = row.OutboxId
                    command.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub

    ''' <summary>
    ''' Without an attachment, a blank kind or "Text" in any casing becomes "Text". With one, a
    ''' blank kind or one equal to the attachment kind ignoring case yields the attachment kind's
    ''' own spelling. Anything else throws the mismatch diagnostic.
    ''' </summary>
    Private Shared Function NormalizeMessageKind(value As String, attachment As SilaWhatsAppOutboxAttachment) As String
        Dim normalized = If(value, String.Empty).Trim()
        If attachment Is Nothing Then
            If normalized.Length = 0 OrElse String.Equals(normalized, "Text", StringComparison.OrdinalIgnoreCase) Then Return "Text"
            Throw New InvalidOperationException("VELRATO_WHATSAPP_MESSAGE_KIND_MISMATCH")
        End If
        If normalized.Length = 0 OrElse String.Equals(normalized, attachment.AttachmentKind, StringComparison.OrdinalIgnoreCase) Then
            Return attachment.AttachmentKind
        End If
        Throw New InvalidOperationException("VELRATO_WHATSAPP_MESSAGE_KIND_MISMATCH")
    End Function

    ''' <summary>
    ''' Mirrors DbText on the reading side: blank becomes Nothing and other text is trimmed, so
    ''' verification compares like with like.
    ''' </summary>
    Private Shared Function NormalizedText(value As String) As String
        Return If(String.IsNullOrWhiteSpace(value), Nothing, value.Trim())
    End Function

    Private Shared Function ReaderText(reader As SqlDataReader, ordinal As Integer) As String
        Return If(reader.IsDBNull(ordinal), Nothing, reader.GetString(ordinal))
    End Function

    ''' <summary>
    ''' Blank or Nothing becomes DBNull; other values are trimmed before storing.
    ''' </summary>
    Private Shared Function DbText(value As String) As Object
        Return If(String.IsNullOrWhiteSpace(value), DBNull.Value, CType(value.Trim(), Object))
    End Function

    Private Shared Function DbNullableLong(value As Long?) As Object
        Return If(value.HasValue, CType(value.Value, Object), DBNull.Value)
    End Function

    Private Shared Function DbNullableInt(value As Integer?) As Object
        Return If(value.HasValue, CType(value.Value, Object), DBNull.Value)
    End Function

    Private Shared Function NullableLong(reader As SqlDataReader, ordinal As Integer) As Long?
        Return If(reader.IsDBNull(ordinal), CType(Nothing, Long?), reader.GetInt64(ordinal))
    End Function

    Private Shared Function NullableInt(reader As SqlDataReader, ordinal As Integer) As Integer?
        Return If(reader.IsDBNull(ordinal), CType(Nothing, Integer?), reader.GetInt32(ordinal))
    End Function

    Private Shared Function NullableDate(reader As SqlDataReader, ordinal As Integer) As DateTime?
        Return If(reader.IsDBNull(ordinal), CType(Nothing, DateTime?), reader.GetDateTime(ordinal))
    End Function

    ''' <summary>
    ''' One validated request with its normalized recipient, derived request id, copied attachment,
    ''' lowercase hex hash and resolved message kind; the same instances drive insertion and replay
    ''' verification.
    ''' </summary>
    Private NotInheritable Class PreparedRequest
        Public Property Request As SilaWhatsAppEnqueueRequest
        Public Property RecipientE164 As String
        Public Property RequestId As Guid
        Public Property Attachment As SilaWhatsAppOutboxAttachment
        Public Property AttachmentHash As String
        Public Property MessageKind As String
    End Class

    ''' <summary>
    ''' The header columns fixed at creation that a replay must reproduce exactly.
    ''' </summary>
    Private NotInheritable Class BatchIdentity
        Public Property ValidateNumbers As Boolean
        Public Property RetryDefiniteFailures As Boolean
        Public Property DelayMinSeconds As Integer
        Public Property DelayMaxSeconds As Integer
        Public Property PauseEveryCount As Integer?
        Public Property PauseMinSeconds As Integer?
        Public Property PauseMaxSeconds As Integer?
        Public Property CreatedBy As Long?
        Public Property CreatedDeviceFingerprint As String
    End Class

    ''' <summary>
    ''' One device config row; the dispatcher fingerprint and session are Nothing when their columns
    ''' are NULL.
    ''' </summary>
    Private NotInheritable Class DeviceIdentity
        Public Property DeviceFingerprint As String
        Public Property Mode As VelratoWhatsAppDeviceMode
        Public Property DispatcherFingerprint As String
        Public Property SessionId As String
    End Class

    ''' <summary>
    ''' The dispatcher fingerprint and session written on every outbox row of a new batch.
    ''' </summary>
    Private NotInheritable Class ExecutionDevice
        Public Property DispatcherFingerprint As String
        Public Property SessionId As String
    End Class

    ''' <summary>
    ''' A snapshot of a pending row, read before the reader closes, so the cancel update and its
    ''' event can use the attempt count, device and user afterwards.
    ''' </summary>
    Private NotInheritable Class CancelRow
        Public Property OutboxId As Long
        Public Property AttemptNo As Integer
        Public Property DeviceFingerprint As String
        Public Property UserId As Long?
    End Class
End Class
