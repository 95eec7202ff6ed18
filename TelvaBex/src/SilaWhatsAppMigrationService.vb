' Brings a SQL Server database up to the WhatsApp schema this code expects, adding tables,
' columns, keys, indexes, checks and foreign keys only where they are missing or do not match, and
' seeding default automation rules. EnsureSchema runs every step in one serializable transaction
' behind a transaction-owned application lock, so concurrent callers take turns and any failure
' rolls the whole run back. Each helper reads the system catalog before acting, so rerunning on a
' current database changes nothing. A mismatched index or constraint is left in place, and a new
' one is added under a versioned name found by comparing normalized definitions.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' All members are Shared and the constructor is Private, so the class keeps no per-instance state;
''' the only shared state is the two delegate properties.
''' </summary>
Public NotInheritable Class SilaWhatsAppMigrationService
    ''' <summary>
    ''' Passed to sp_getapplock as the resource name, so every process calling EnsureSchema against
    ''' the same database queues on this one name; runs using a different name would not wait for
    ''' each other.
    ''' </summary>
    Public Const MigrationLockResource As String = "TelvaBex:WhatsApp:SchemaV1"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Optional check consulted before any database work: given the connection string, returning
    ''' True makes EnsureSchema return at once without opening a connection. Nothing in this class
    ''' sets it or records anything for it to read.
    ''' </summary>
    Public Shared Property SchemaRememberedProbe As Func(Of String, Boolean)

    ''' <summary>
    ''' Order of work: argument check, optional probe, then one connection and one transaction
    ''' holding the lock and all Ensure steps, and finally the optional notifier. A null, empty or
    ''' whitespace connection string throws ArgumentException before the probe is consulted. Any SQL
    ''' error, or an InvalidOperationException raised by a helper, undoes every change and
    ''' propagates to the caller.
    ''' </summary>
    Public Shared Sub EnsureSchema(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("A SQL connection string is required.", "connectionString")
        ' Read into a local once, so the Nothing test and the call use the same delegate even if
        ' another thread reassigns the property in between.
        Dim probe As Func(Of String, Boolean) = SchemaRememberedProbe
        If probe IsNot Nothing Then
            Dim remembered As Boolean
            Try
                remembered = probe(connectionString)
            Catch
                ' Any exception from the probe counts as not remembered, so a failing probe costs
                ' a full run instead of skipping the schema work.
                remembered = False
            End Try
            If remembered Then Return
        End If

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Every helper receives this transaction, so each catalog read, data backfill and DDL
            ' statement commits or rolls back together; the lock taken first inside it is held
            ' until Commit or Rollback.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The lock must come before any catalog read; otherwise two processes could
                    ' both see a column as missing and both try to add it.
                    AcquireLock(connection, transaction)
                    ' Step order carries dependencies: the outbox table must exist before
                    ' EnsureBatches adds the outbox-to-batch foreign key, media blobs before
                    ' attachments reference them, the outbox before its attachments and events,
                    ' templates before automation rules reference them, and automation rules
                    ' before EnsureIntegrationCapabilities seeds rows into them.
                    EnsureDeviceConfig(connection, transaction)
                    EnsureOutbox(connection, transaction)
                    EnsureBatches(connection, transaction)
                    EnsureMediaBlobs(connection, transaction)
                    EnsureAttachments(connection, transaction)
                    EnsureOutboxEvents(connection, transaction)
                    EnsureTemplates(connection, transaction)
                    EnsureAutomationRules(connection, transaction)
                    EnsureConsent(connection, transaction)
                    EnsureIntegrationCapabilities(connection, transaction)
                    ' Because the lock is owned by the transaction, Commit also releases it.
                    transaction.Commit()
                Catch
                    ' Rollback undoes every step of this run, including data backfills, and
                    ' releases the lock; Throw then rethrows the original exception unchanged.
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
        ' Reached only after a successful commit, since every failure above rethrows; the probe
        ' path returns earlier, so the notifier hears nothing about skipped runs. Read into a
        ' local for the same reason as the probe.
        Dim notifier As Action(Of String) = SchemaEnsuredNotifier
        If notifier IsNot Nothing Then
            Try
                ' Exceptions from the notifier are swallowed, so a schema change that has already
                ' committed is never reported to the caller as a failure.
                notifier(connectionString)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Optional callback invoked with the connection string after each run that committed; not
    ''' invoked when the probe short-circuits or when any step fails.
    ''' </summary>
    Public Shared Property SchemaEnsuredNotifier As Action(Of String)

    ''' <summary>
    ''' Takes an exclusive application lock owned by the current transaction, waiting up to 60000
    ''' milliseconds. sp_getapplock returns 0 or 1 when the lock is granted and a negative code on
    ''' timeout, cancellation, deadlock or error, so any negative result ends the run with
    ''' SILA_WHATSAPP_SCHEMA_LOCK_FAILED and EnsureSchema rolls back.
    ''' </summary>
    Private Shared Sub AcquireLock(connection As SqlConnection, transaction As SqlTransaction)
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;", connection, transaction)
            ' Sent as a parameter sized 255, the longest resource name sp_getapplock accepts.
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = MigrationLockResource
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then Throw New InvalidOperationException("SILA_WHATSAPP_SCHEMA_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Every column added here is either nullable or NOT NULL with a default, so ALTER TABLE ADD
    ''' succeeds on a table that already has rows, with the default written into them. The
    ''' fingerprint is then backfilled, made NOT NULL and uniquely indexed in that order, since a
    ''' unique index cannot be built over duplicate values.
    ''' </summary>
    Private Shared Sub EnsureDeviceConfig(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppDeviceConfig", "DeviceConfigId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppDeviceConfig PRIMARY KEY")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "DeviceFingerprint", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "DeviceMode", "int NOT NULL CONSTRAINT DF_TblWhatsAppDeviceConfig_DeviceMode DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "DispatcherFingerprint", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "OriginalFingerprint", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "SessionId", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "ConnectedNumber", "nvarchar(32) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "SessionStatus", "int NOT NULL CONSTRAINT DF_TblWhatsAppDeviceConfig_SessionStatus DEFAULT(0)")
        ' Must be evaluated before the EnsureColumn call that follows, because once the column
        ' exists ColumnExists returns True and the one-time enable further down would never run.
        ' Existing rows receive 0 from the column default, which is what that UPDATE's IsEnabled=0
        ' test selects.
        Dim isEnabledAdded As Boolean = Not ColumnExists(connection, transaction, "TblWhatsAppDeviceConfig", "IsEnabled")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "IsEnabled", "bit NOT NULL CONSTRAINT DF_TblWhatsAppDeviceConfig_IsEnabled DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "WorkerLeaseOwner", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "WorkerLeaseToken", "uniqueidentifier NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "WorkerLeaseExpiresAtUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "WorkerLeaseActive", "bit NOT NULL CONSTRAINT DF_TblWhatsAppDeviceConfig_WorkerLeaseActive DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "PendingLocalCleanupSessionId", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppDeviceConfig", "PendingRemoteCleanupSessionId", "nvarchar(200) NULL")
        EnsureAuditColumns(connection, transaction, "TblWhatsAppDeviceConfig")
        EnsureRowVersion(connection, transaction, "TblWhatsAppDeviceConfig")
        ' Runs before the NOT NULL change and the unique index, neither of which can succeed over
        ' NULL or repeated fingerprints; replaced values take the form 'device-' followed by the
        ' DeviceConfigId.
        BackfillUniqueText(connection, transaction, "TblWhatsAppDeviceConfig", "DeviceConfigId", "DeviceFingerprint", "device")
        MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppDeviceConfig", "DeviceFingerprint", "nvarchar(200)")
        EnsureUniqueIndex(connection, transaction, "TblWhatsAppDeviceConfig", "UX_TblWhatsAppDeviceConfig_DeviceFingerprint", "DeviceFingerprint")
        ' The filter limits uniqueness to rows with WorkerLeaseActive=1 and a SessionId, so at
        ' most one such row can hold any given SessionId while inactive rows may share one or have
        ' none.
        EnsureUniqueFilteredIndex(connection, transaction, "TblWhatsAppDeviceConfig", "UX_TblWhatsAppDeviceConfig_ActiveSession", "SessionId", "WorkerLeaseActive=1 AND SessionId IS NOT NULL")
        ' Added WITH CHECK, so an existing row with any other DeviceMode makes the ALTER fail and
        ' the whole run roll back.
        EnsureCheck(connection, transaction, "TblWhatsAppDeviceConfig", "CK_TblWhatsAppDeviceConfig_DeviceMode", "DeviceMode IN (0,1,2)")
        ' Disabled devices in mode 0 or 1 are enabled when they have no session, no pending
        ' cleanup, and both audit users set. This runs only in the run that adds IsEnabled, so a
        ' device disabled later stays disabled.
        If isEnabledAdded Then Execute(connection, transaction, "UPDATE dbo.TblWhatsAppDeviceConfig SET IsEnabled=1,UpdatedAtUtc=SYSUTCDATETIME() WHERE IsEnabled=0 AND DeviceMode IN (0,1) AND SessionId IS NULL AND PendingRemoteCleanupSessionId IS NULL AND PendingLocalCleanupSessionId IS NULL AND CreatedByUser IS NOT NULL AND UpdatedByUser IS NOT NULL")
    End Sub

    Private Shared Sub EnsureOutbox(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppOutbox", "OutboxId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppOutbox PRIMARY KEY")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "RequestId", "uniqueidentifier NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "BatchId", "uniqueidentifier NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "RecipientE164", "nvarchar(32) NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_RecipientE164 DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "MessageText", "nvarchar(max) NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_MessageText DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "MessageKind", "nvarchar(30) NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_MessageKind DEFAULT(N'Text')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "SourceKind", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "SourceId", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "CreatedDeviceFingerprint", "nvarchar(200) NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_CreatedDevice DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "AssignedDispatcherFingerprint", "nvarchar(200) NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_AssignedDispatcher DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "SessionId", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "JobStatus", "int NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_JobStatus DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "IsPaused", "bit NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_IsPaused DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "AttemptCount", "int NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_AttemptCount DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "NextAttemptAtUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "JobLeaseOwner", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "JobLeaseToken", "uniqueidentifier NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "JobLeaseExpiresAtUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "ProviderMessageId", "nvarchar(300) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "ProviderStatus", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "DiagnosticCode", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "UserMessage", "nvarchar(1000) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "CancellationRequested", "bit NOT NULL CONSTRAINT DF_TblWhatsAppOutbox_CancellationRequested DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "CancellationRequestedAtUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "CancellationRequestedByUser", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutbox", "CompletedAtUtc", "datetime2(7) NULL")
        EnsureAuditColumns(connection, transaction, "TblWhatsAppOutbox")
        EnsureRowVersion(connection, transaction, "TblWhatsAppOutbox")
        ' Must run before the NOT NULL change and the unique index on RequestId; with prefix
        ' 'request', OutboxId 7 holding a NULL RequestId receives the hash of 'request:7' as its
        ' GUID.
        BackfillUniqueGuid(connection, transaction, "TblWhatsAppOutbox", "OutboxId", "RequestId", "request")
        MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppOutbox", "RequestId", "uniqueidentifier")
        EnsureUniqueIndex(connection, transaction, "TblWhatsAppOutbox", "UX_TblWhatsAppOutbox_RequestId", "RequestId")
        ' Column order in this list is the key order IndexMatches compares, so reordering it here
        ' makes an existing index stop matching and a _V2 index gets created beside it.
        EnsureIndex(connection, transaction, "TblWhatsAppOutbox", "IX_TblWhatsAppOutbox_Claim", "AssignedDispatcherFingerprint,SessionId,JobStatus,IsPaused,NextAttemptAtUtc")
        EnsureIndex(connection, transaction, "TblWhatsAppOutbox", "IX_TblWhatsAppOutbox_Batch", "BatchId,JobStatus")
        ' Allows JobStatus 0 through 7, the same range the event table's PreviousStatus and
        ' NextStatus checks accept.
        EnsureCheck(connection, transaction, "TblWhatsAppOutbox", "CK_TblWhatsAppOutbox_JobStatus", "JobStatus IN (0,1,2,3,4,5,6,7)")
    End Sub

    ''' <summary>
    ''' Attachment rows point at an outbox row and optionally at a media blob; each foreign key is
    ''' added only when existing data already satisfies it, otherwise the step silently leaves the
    ''' key out and a later run tries again.
    ''' </summary>
    Private Shared Sub EnsureAttachments(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppOutboxAttachment", "AttachmentId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppOutboxAttachment PRIMARY KEY")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "OutboxId", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "MediaBlobId", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "AttachmentKind", "nvarchar(30) NOT NULL CONSTRAINT DF_TblWhatsAppOutboxAttachment_Kind DEFAULT(N'Document')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "SafeFileName", "nvarchar(255) NOT NULL CONSTRAINT DF_TblWhatsAppOutboxAttachment_FileName DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "MimeType", "nvarchar(200) NOT NULL CONSTRAINT DF_TblWhatsAppOutboxAttachment_Mime DEFAULT(N'application/octet-stream')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "SizeBytes", "bigint NOT NULL CONSTRAINT DF_TblWhatsAppOutboxAttachment_Size DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "Sha256", "nvarchar(64) NOT NULL CONSTRAINT DF_TblWhatsAppOutboxAttachment_Hash DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "TemporaryBytes", "varbinary(max) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "RetainUntilUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxAttachment", "PurgedAtUtc", "datetime2(7) NULL")
        EnsureRowVersion(connection, transaction, "TblWhatsAppOutboxAttachment")
        EnsureIndex(connection, transaction, "TblWhatsAppOutboxAttachment", "IX_TblWhatsAppOutboxAttachment_Outbox", "OutboxId")
        EnsureIndex(connection, transaction, "TblWhatsAppOutboxAttachment", "IX_TblWhatsAppOutboxAttachment_MediaBlob", "MediaBlobId")
        ' Uses the stricter pre-check: a single attachment with a NULL OutboxId, or one whose
        ' outbox row no longer exists, keeps this key from being created, although the key itself
        ' would accept NULL.
        EnsureForeignKeyWhenSafe(connection, transaction, "TblWhatsAppOutboxAttachment", "FK_TblWhatsAppOutboxAttachment_Outbox", "OutboxId", "TblWhatsAppOutbox", "OutboxId")
        ' Here NULL MediaBlobId values are ignored and only non-NULL ids missing from
        ' TblWhatsAppMediaBlob block the key; this relies on EnsureMediaBlobs having run earlier.
        EnsureForeignKeyWhenNonNullValuesAreSafe(connection, transaction, "TblWhatsAppOutboxAttachment", "FK_TblWhatsAppOutboxAttachment_MediaBlob", "MediaBlobId", "TblWhatsAppMediaBlob", "MediaBlobId")
    End Sub

    Private Shared Sub EnsureBatches(connection As SqlConnection, transaction As SqlTransaction)
        ' Only creates the table when it is absent; EnsureGuidPrimaryKey then verifies or repairs
        ' an existing table whose BatchId column or primary key differ from what this statement
        ' would have created.
        EnsureTable(connection, transaction, "TblWhatsAppBatch", "BatchId uniqueidentifier NOT NULL CONSTRAINT PK_TblWhatsAppBatch PRIMARY KEY")
        EnsureGuidPrimaryKey(connection, transaction, "TblWhatsAppBatch", "BatchId", "PK_TblWhatsAppBatch")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "Status", "tinyint NOT NULL CONSTRAINT DF_TblWhatsAppBatch_Status DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "ValidateNumbers", "bit NOT NULL CONSTRAINT DF_TblWhatsAppBatch_ValidateNumbers DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "RetryDefiniteFailures", "bit NOT NULL CONSTRAINT DF_TblWhatsAppBatch_RetryDefiniteFailures DEFAULT(0)")
        ' Existing rows get the defaults 5 and 6, which satisfy the delay policy check added
        ' further down.
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "DelayMinSeconds", "int NOT NULL CONSTRAINT DF_TblWhatsAppBatch_DelayMinSeconds DEFAULT(5)")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "DelayMaxSeconds", "int NOT NULL CONSTRAINT DF_TblWhatsAppBatch_DelayMaxSeconds DEFAULT(6)")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "PauseEveryCount", "int NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "PauseMinSeconds", "int NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "PauseMaxSeconds", "int NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "PauseRequested", "bit NOT NULL CONSTRAINT DF_TblWhatsAppBatch_PauseRequested DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "CancellationRequested", "bit NOT NULL CONSTRAINT DF_TblWhatsAppBatch_CancellationRequested DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "CreatedBy", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "CreatedDeviceFingerprint", "nvarchar(200) NOT NULL CONSTRAINT DF_TblWhatsAppBatch_CreatedDeviceFingerprint DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "CreatedUtc", "datetime2(7) NOT NULL CONSTRAINT DF_TblWhatsAppBatch_CreatedUtc DEFAULT(SYSUTCDATETIME())")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "StartedUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppBatch", "CompletedUtc", "datetime2(7) NULL")
        EnsureRowVersion(connection, transaction, "TblWhatsAppBatch")
        EnsureCheck(connection, transaction, "TblWhatsAppBatch", "CK_TblWhatsAppBatch_Status", "Status IN (0,1,2,3,4)")
        ' Requires 0 <= DelayMinSeconds <= DelayMaxSeconds, and either all three pause columns
        ' NULL or all three set with PauseEveryCount > 0 and 0 <= PauseMinSeconds <=
        ' PauseMaxSeconds. For example, PauseEveryCount 10 with only PauseMinSeconds set fails.
        ' Added WITH CHECK, so existing rows must already comply.
        EnsureCheck(connection, transaction, "TblWhatsAppBatch", "CK_TblWhatsAppBatch_DelayPolicy", "DelayMinSeconds>=0 AND DelayMaxSeconds>=DelayMinSeconds AND ((PauseEveryCount IS NULL AND PauseMinSeconds IS NULL AND PauseMaxSeconds IS NULL) OR (PauseEveryCount IS NOT NULL AND PauseMinSeconds IS NOT NULL AND PauseMaxSeconds IS NOT NULL AND PauseEveryCount>0 AND PauseMinSeconds>=0 AND PauseMaxSeconds>=PauseMinSeconds))")
        ' Placed here rather than in EnsureOutbox because the batch table must exist first; only
        ' outbox rows whose non-NULL BatchId has no batch row block it.
        EnsureForeignKeyWhenNonNullValuesAreSafe(connection, transaction, "TblWhatsAppOutbox", "FK_TblWhatsAppOutbox_Batch", "BatchId", "TblWhatsAppBatch", "BatchId")
    End Sub

    ''' <summary>
    ''' Created with an identity bigint key, which EnsureIdentityPrimaryKey verifies on an older
    ''' table; the Sha256 index is not unique, so the same hash may appear on several rows.
    ''' </summary>
    Private Shared Sub EnsureMediaBlobs(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppMediaBlob", "MediaBlobId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppMediaBlob PRIMARY KEY")
        ' Fails the whole run with SILA_WHATSAPP_SCHEMA_KEY_SHAPE_INVALID if an existing
        ' MediaBlobId is not an identity bigint.
        EnsureIdentityPrimaryKey(connection, transaction, "TblWhatsAppMediaBlob", "MediaBlobId", "PK_TblWhatsAppMediaBlob")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "Sha256", "varchar(64) NOT NULL CONSTRAINT DF_TblWhatsAppMediaBlob_Sha256 DEFAULT('')")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "SafeFileName", "nvarchar(260) NOT NULL CONSTRAINT DF_TblWhatsAppMediaBlob_SafeFileName DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "MimeType", "nvarchar(200) NOT NULL CONSTRAINT DF_TblWhatsAppMediaBlob_MimeType DEFAULT(N'application/octet-stream')")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "SizeBytes", "bigint NOT NULL CONSTRAINT DF_TblWhatsAppMediaBlob_SizeBytes DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "TemporaryBytes", "varbinary(max) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "RetainUntilUtc", "datetime2(7) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppMediaBlob", "CreatedUtc", "datetime2(7) NOT NULL CONSTRAINT DF_TblWhatsAppMediaBlob_CreatedUtc DEFAULT(SYSUTCDATETIME())")
        EnsureRowVersion(connection, transaction, "TblWhatsAppMediaBlob")
        EnsureIndex(connection, transaction, "TblWhatsAppMediaBlob", "IX_TblWhatsAppMediaBlob_Sha256", "Sha256")
        EnsureCheck(connection, transaction, "TblWhatsAppMediaBlob", "CK_TblWhatsAppMediaBlob_SizeBytes", "SizeBytes>=0")
    End Sub

    Private Shared Sub EnsureOutboxEvents(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppOutboxEvent", "EventId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppOutboxEvent PRIMARY KEY")
        EnsureIdentityPrimaryKey(connection, transaction, "TblWhatsAppOutboxEvent", "EventId", "PK_TblWhatsAppOutboxEvent")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "OutboxId", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "PreviousStatus", "tinyint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "NextStatus", "tinyint NOT NULL CONSTRAINT DF_TblWhatsAppOutboxEvent_NextStatus DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "AttemptNo", "int NOT NULL CONSTRAINT DF_TblWhatsAppOutboxEvent_AttemptNo DEFAULT(0)")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "DiagnosticCode", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "ProviderMessageId", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "DeviceFingerprint", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "UserId", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppOutboxEvent", "CreatedUtc", "datetime2(7) NOT NULL CONSTRAINT DF_TblWhatsAppOutboxEvent_CreatedUtc DEFAULT(SYSUTCDATETIME())")
        ' There is no backfill, so OutboxId stays nullable while any event row has NULL. Once the
        ' OutboxId index or foreign key exists, ALTER COLUMN would fail, so it then stays nullable.
        If GetIndexSiblingNames(connection, transaction, "TblWhatsAppOutboxEvent", "IX_TblWhatsAppOutboxEvent_Outbox").Count = 0 AndAlso GetConstraintSiblingNames(connection, transaction, "TblWhatsAppOutboxEvent", "FK_TblWhatsAppOutboxEvent_Outbox", "F").Count = 0 Then MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppOutboxEvent", "OutboxId", "bigint")
        ' Keyed on OutboxId then EventId, so a seek by OutboxId reads that outbox's events in
        ' EventId order.
        EnsureIndex(connection, transaction, "TblWhatsAppOutboxEvent", "IX_TblWhatsAppOutboxEvent_Outbox", "OutboxId,EventId")
        ' PreviousStatus may be NULL, while NextStatus, which defaults to 0, must always fall in
        ' the 0 to 7 range.
        EnsureCheck(connection, transaction, "TblWhatsAppOutboxEvent", "CK_TblWhatsAppOutboxEvent_PreviousStatus", "PreviousStatus IS NULL OR PreviousStatus IN (0,1,2,3,4,5,6,7)")
        EnsureCheck(connection, transaction, "TblWhatsAppOutboxEvent", "CK_TblWhatsAppOutboxEvent_NextStatus", "NextStatus IN (0,1,2,3,4,5,6,7)")
        EnsureCheck(connection, transaction, "TblWhatsAppOutboxEvent", "CK_TblWhatsAppOutboxEvent_AttemptNo", "AttemptNo>=0")
        ' Only non-NULL OutboxId values are checked against the outbox, so events with a NULL
        ' OutboxId do not block this key.
        EnsureForeignKeyWhenNonNullValuesAreSafe(connection, transaction, "TblWhatsAppOutboxEvent", "FK_TblWhatsAppOutboxEvent_Outbox", "OutboxId", "TblWhatsAppOutbox", "OutboxId")
    End Sub

    ''' <summary>
    ''' NULL, blank or repeated template codes are rewritten as 'template-' plus the TemplateId
    ''' before the unique index is built; IsActive defaults to 1 for existing rows.
    ''' </summary>
    Private Shared Sub EnsureTemplates(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppTemplate", "TemplateId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppTemplate PRIMARY KEY")
        EnsureColumn(connection, transaction, "TblWhatsAppTemplate", "TemplateCode", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppTemplate", "TemplateName", "nvarchar(200) NOT NULL CONSTRAINT DF_TblWhatsAppTemplate_Name DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppTemplate", "TemplateBody", "nvarchar(max) NOT NULL CONSTRAINT DF_TblWhatsAppTemplate_Body DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppTemplate", "SourceKind", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppTemplate", "IsActive", "bit NOT NULL CONSTRAINT DF_TblWhatsAppTemplate_Active DEFAULT(1)")
        EnsureAuditColumns(connection, transaction, "TblWhatsAppTemplate")
        EnsureRowVersion(connection, transaction, "TblWhatsAppTemplate")
        BackfillUniqueText(connection, transaction, "TblWhatsAppTemplate", "TemplateId", "TemplateCode", "template")
        MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppTemplate", "TemplateCode", "nvarchar(100)")
        EnsureUniqueIndex(connection, transaction, "TblWhatsAppTemplate", "UX_TblWhatsAppTemplate_Code", "TemplateCode")
    End Sub

    ''' <summary>
    ''' Rule codes follow the same backfill-then-unique pattern with prefix 'rule'; IsEnabled
    ''' defaults to 0, so rules that existed before the column was added start disabled.
    ''' </summary>
    Private Shared Sub EnsureAutomationRules(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppAutomationRule", "AutomationRuleId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppAutomationRule PRIMARY KEY")
        EnsureColumn(connection, transaction, "TblWhatsAppAutomationRule", "RuleCode", "nvarchar(100) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppAutomationRule", "TriggerCode", "nvarchar(100) NOT NULL CONSTRAINT DF_TblWhatsAppAutomationRule_Trigger DEFAULT(N'')")
        EnsureColumn(connection, transaction, "TblWhatsAppAutomationRule", "TemplateId", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppAutomationRule", "ConfigurationJson", "nvarchar(max) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppAutomationRule", "IsEnabled", "bit NOT NULL CONSTRAINT DF_TblWhatsAppAutomationRule_Enabled DEFAULT(0)")
        EnsureAuditColumns(connection, transaction, "TblWhatsAppAutomationRule")
        EnsureRowVersion(connection, transaction, "TblWhatsAppAutomationRule")
        BackfillUniqueText(connection, transaction, "TblWhatsAppAutomationRule", "AutomationRuleId", "RuleCode", "rule")
        MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppAutomationRule", "RuleCode", "nvarchar(100)")
        EnsureUniqueIndex(connection, transaction, "TblWhatsAppAutomationRule", "UX_TblWhatsAppAutomationRule_RuleCode", "RuleCode")
        ' Unlike the other keys, this one is added without a data pre-check: a TemplateId naming
        ' no template makes the WITH CHECK ALTER fail and the whole run roll back. NULL TemplateId
        ' values are allowed.
        EnsureForeignKey(connection, transaction, "TblWhatsAppAutomationRule", "FK_TblWhatsAppAutomationRule_Template", "TemplateId", "TblWhatsAppTemplate", "TemplateId")
    End Sub

    ''' <summary>
    ''' Consent rows are keyed by the pair RecipientE164 and AccountId, which must be filled and
    ''' unique before the two NOT NULL changes and the unique index can succeed; BackfillConsentKeys
    ''' provides both.
    ''' </summary>
    Private Shared Sub EnsureConsent(connection As SqlConnection, transaction As SqlTransaction)
        EnsureTable(connection, transaction, "TblWhatsAppConsent", "ConsentId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWhatsAppConsent PRIMARY KEY")
        EnsureColumn(connection, transaction, "TblWhatsAppConsent", "RecipientE164", "nvarchar(32) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppConsent", "AccountId", "bigint NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppConsent", "ConsentStatus", "nvarchar(20) NOT NULL CONSTRAINT DF_TblWhatsAppConsent_Status DEFAULT(N'Unknown')")
        EnsureColumn(connection, transaction, "TblWhatsAppConsent", "Source", "nvarchar(200) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppConsent", "Evidence", "nvarchar(1000) NULL")
        EnsureColumn(connection, transaction, "TblWhatsAppConsent", "EvidenceAtUtc", "datetime2(7) NULL")
        EnsureAuditColumns(connection, transaction, "TblWhatsAppConsent")
        EnsureRowVersion(connection, transaction, "TblWhatsAppConsent")
        BackfillConsentKeys(connection, transaction)
        MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppConsent", "RecipientE164", "nvarchar(32)")
        MakeNotNullWhenSafe(connection, transaction, "TblWhatsAppConsent", "AccountId", "bigint")
        EnsureUniqueIndex(connection, transaction, "TblWhatsAppConsent", "UX_TblWhatsAppConsent_RecipientAccount", "RecipientE164,AccountId")
        ' Only 'Unknown', 'Consented' and 'Stopped' are accepted; the column default 'Unknown'
        ' already satisfies it for existing rows.
        EnsureCheck(connection, transaction, "TblWhatsAppConsent", "CK_TblWhatsAppConsent_Status", "ConsentStatus IN (N'Unknown',N'Consented',N'Stopped')")
    End Sub

    ''' <summary>
    ''' Adds an optional column to TblProgSetting only when that table is present, since this code
    ''' never creates it, and then seeds the automation rules.
    ''' </summary>
    Private Shared Sub EnsureIntegrationCapabilities(connection As SqlConnection, transaction As SqlTransaction)
        If TableExists(connection, transaction, "TblProgSetting") Then EnsureColumn(connection, transaction, "TblProgSetting", "WhatsAppLastMelsavelMessage", "nvarchar(max) NULL")

        ' Each row pairs a RuleCode with its TriggerCode; the values are concatenated straight
        ' into SQL text, so they must not contain a single quote.
        Dim rules As String(,) = {
            {"INVOICE_RECEIPT_PDF", "POST_COMMIT_INVOICE_RECEIPT"},
            {"STATEMENT_DEBT", "POST_COMMIT_STATEMENT_DEBT"},
            {"CHEQUE_DUE", "POST_COMMIT_CHEQUE_DUE"},
            {"WORK_ORDER_ORDER", "POST_COMMIT_WORK_ORDER_ORDER"},
            {"OWNER_SHIFT", "POST_COMMIT_OWNER_SHIFT"},
            {"STOCK_ALERT", "POST_COMMIT_STOCK_ALERT"}
        }
        For i = 0 To rules.GetLength(0) - 1
            ' Inserts only codes that are missing, so a rule already present keeps its IsEnabled,
            ' TriggerCode and TemplateId; new rows start disabled with no TemplateId.
            Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppAutomationRule WHERE RuleCode=N'" & rules(i, 0) & "') INSERT dbo.TblWhatsAppAutomationRule(RuleCode,TriggerCode,IsEnabled) VALUES(N'" & rules(i, 0) & "',N'" & rules(i, 1) & "',0)")
        Next
    End Sub

    ''' <summary>
    ''' Constraint names are built from the table name, for example
    ''' DF_TblWhatsAppTemplate_CreatedAt. Both timestamps default to the current UTC time, so
    ''' existing rows get the time of the run that adds the columns; the user columns stay nullable.
    ''' </summary>
    Private Shared Sub EnsureAuditColumns(connection As SqlConnection, transaction As SqlTransaction, tableName As String)
        EnsureColumn(connection, transaction, tableName, "CreatedAtUtc", "datetime2(7) NOT NULL CONSTRAINT DF_" & tableName & "_CreatedAt DEFAULT(SYSUTCDATETIME())")
        EnsureColumn(connection, transaction, tableName, "CreatedByUser", "bigint NULL")
        EnsureColumn(connection, transaction, tableName, "UpdatedAtUtc", "datetime2(7) NOT NULL CONSTRAINT DF_" & tableName & "_UpdatedAt DEFAULT(SYSUTCDATETIME())")
        EnsureColumn(connection, transaction, tableName, "UpdatedByUser", "bigint NULL")
    End Sub

    ''' <summary>
    ''' A rowversion column needs no default: the server fills it for existing rows and changes it
    ''' on every update.
    ''' </summary>
    Private Shared Sub EnsureRowVersion(connection As SqlConnection, transaction As SqlTransaction, tableName As String)
        EnsureColumn(connection, transaction, tableName, "RowVersion", "rowversion NOT NULL")
    End Sub

    Private Shared Sub EnsureTable(connection As SqlConnection, transaction As SqlTransaction, tableName As String, firstColumn As String)
        ' The CREATE goes through EXEC, so its text is parsed only when the table is missing. The
        ' definition sits inside an N'...' literal, so each single quote in it is doubled; for
        ' example DEFAULT(N'') becomes DEFAULT(N''''). An existing table is never altered here,
        ' whatever its first column.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo." & tableName & "',N'U') IS NULL EXEC(N'CREATE TABLE dbo." & tableName & "(" & Replace(firstColumn, "'", "''") & ")')")
    End Sub

    ''' <summary>
    ''' Brings a table to a single-column uniqueidentifier primary key: it adds the column if
    ''' needed, rejects a column of another type or one with identity, gives every NULL row a
    ''' NEWID(), refuses duplicates, then makes the column NOT NULL and adds or verifies the key. On
    ''' a freshly created table each step finds nothing to change.
    ''' </summary>
    Private Shared Sub EnsureGuidPrimaryKey(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String, constraintName As String)
        EnsureColumn(connection, transaction, tableName, columnName, "uniqueidentifier NULL")
        ' 36 is the system_type_id of uniqueidentifier, the type the preceding EnsureColumn adds.
        EnsureKeyColumnShape(connection, transaction, tableName, columnName, 36, False)
        Execute(connection, transaction, "UPDATE dbo." & tableName & " SET " & columnName & "=NEWID() WHERE " & columnName & " IS NULL")
        ' COUNT(DISTINCT) skips NULLs, but none remain after the update above. For example, three
        ' rows holding a, a and b give 3 - 2 = 1, and the run fails with
        ' SILA_WHATSAPP_SCHEMA_KEY_DUPLICATE instead of attempting a key it cannot build.
        Using command As New SqlCommand("SELECT COUNT(*)-COUNT(DISTINCT " & columnName & ") FROM dbo." & tableName, connection, transaction)
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("SILA_WHATSAPP_SCHEMA_KEY_DUPLICATE")
        End Using
        MakeNotNullWhenSafe(connection, transaction, tableName, columnName, "uniqueidentifier")
        EnsurePrimaryKey(connection, transaction, tableName, columnName, constraintName)
    End Sub

    ''' <summary>
    ''' An existing column is never converted: it must already be an identity bigint (system_type_id
    ''' 127) or EnsureKeyColumnShape throws. A missing column is added as an identity, which numbers
    ''' the existing rows.
    ''' </summary>
    Private Shared Sub EnsureIdentityPrimaryKey(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String, constraintName As String)
        If Not ColumnExists(connection, transaction, tableName, columnName) Then Execute(connection, transaction, "ALTER TABLE dbo." & tableName & " ADD " & columnName & " bigint IDENTITY(1,1) NOT NULL")
        EnsureKeyColumnShape(connection, transaction, tableName, columnName, 127, True)
        EnsurePrimaryKey(connection, transaction, tableName, columnName, constraintName)
    End Sub

    ''' <summary>
    ''' Throws SILA_WHATSAPP_SCHEMA_KEY_SHAPE_INVALID when the column is missing, has a different
    ''' system_type_id, or has an identity flag that differs from requiredIdentity; it never changes
    ''' the column.
    ''' </summary>
    Private Shared Sub EnsureKeyColumnShape(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String, systemTypeId As Integer, requiredIdentity As Boolean)
        Using command As New SqlCommand("SELECT system_type_id,is_identity FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=@Name", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = columnName
            Using reader = command.ExecuteReader()
                If Not reader.Read() OrElse Convert.ToInt32(reader.GetValue(0), CultureInfo.InvariantCulture) <> systemTypeId OrElse Convert.ToBoolean(reader.GetValue(1), CultureInfo.InvariantCulture) <> requiredIdentity Then Throw New InvalidOperationException("SILA_WHATSAPP_SCHEMA_KEY_SHAPE_INVALID")
            End Using
        End Using
    End Sub

    Private Shared Sub EnsurePrimaryKey(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String, constraintName As String)
        ' Lists the key columns of the table's primary key in key order; included columns are
        ' excluded, so only real key columns are counted.
        Using command As New SqlCommand("SELECT kc.name,c.name,ic.key_ordinal,i.is_disabled,i.is_hypothetical FROM sys.key_constraints kc JOIN sys.indexes i ON i.object_id=kc.parent_object_id AND i.index_id=kc.unique_index_id JOIN sys.index_columns ic ON ic.object_id=kc.parent_object_id AND ic.index_id=kc.unique_index_id JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE kc.parent_object_id=OBJECT_ID(N'dbo." & tableName & "') AND kc.type=N'PK' AND ic.is_included_column=0 ORDER BY ic.key_ordinal", connection, transaction)
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    ' An existing key passes only if its first and only key column is columnName,
                    ' compared case-insensitively, and its index is neither disabled nor
                    ' hypothetical. The trailing reader.Read() detects a second key column, so a
                    ' composite key also raises SILA_WHATSAPP_SCHEMA_PRIMARY_KEY_CONFLICT. No key
                    ' is ever dropped or replaced.
                    If Convert.ToInt32(reader.GetValue(2), CultureInfo.InvariantCulture) <> 1 OrElse reader.GetBoolean(3) OrElse reader.GetBoolean(4) OrElse Not String.Equals(reader.GetString(1), columnName, StringComparison.OrdinalIgnoreCase) OrElse reader.Read() Then Throw New InvalidOperationException("SILA_WHATSAPP_SCHEMA_PRIMARY_KEY_CONFLICT")
                    Return
                End If
            End Using
        End Using
        ' Reached only when the table has no primary key at all.
        Execute(connection, transaction, "ALTER TABLE dbo." & tableName & " ADD CONSTRAINT [" & constraintName & "] PRIMARY KEY(" & columnName & ")")
    End Sub

    Private Shared Function TableExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        ' OBJECT_ID with type N'U' matches user tables only, so a view or other object with the
        ' same name reads as absent.
        Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo." & tableName & "',N'U') IS NULL THEN 0 ELSE 1 END", connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Only presence is checked, by name; an existing column with a different type, nullability or
    ''' default is kept as it is.
    ''' </summary>
    Private Shared Sub EnsureColumn(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String, definition As String)
        If Not ColumnExists(connection, transaction, tableName, columnName) Then Execute(connection, transaction, "ALTER TABLE dbo." & tableName & " ADD " & columnName & " " & definition)
    End Sub

    Private Shared Sub EnsureIndex(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, columns As String)
        EnsureIndexShape(connection, transaction, tableName, indexName, columns, False)
    End Sub

    Private Shared Sub EnsureUniqueIndex(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, columns As String)
        EnsureIndexShape(connection, transaction, tableName, indexName, columns, True)
    End Sub

    ''' <summary>
    ''' Looks at the base name and every versioned sibling (_V2, _V3, ...). If any already has the
    ''' wanted shape, nothing is done; otherwise a new index is created under the next free name,
    ''' and mismatched ones are left in place. For example, if IX_A exists on different columns,
    ''' IX_A_V2 is created.
    ''' </summary>
    Private Shared Sub EnsureIndexShape(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, columns As String, unique As Boolean)
        Dim siblings As List(Of String) = GetIndexSiblingNames(connection, transaction, tableName, indexName)
        For Each sibling As String In siblings
            If IndexMatches(connection, transaction, tableName, sibling, columns, unique) Then Return
        Next

        Dim actualName As String = NextVersionedName(indexName, siblings)
        Execute(connection, transaction, "CREATE " & If(unique, "UNIQUE ", String.Empty) & "INDEX [" & actualName & "] ON dbo." & tableName & "(" & columns & ")")
    End Sub

    Private Shared Function IndexExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String) As Boolean
        Using command As New SqlCommand("SELECT COUNT(*) FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=@Name", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = indexName
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0
        End Using
    End Function

    ''' <summary>
    ''' Rows come back with key columns first in key order, then included columns. A match needs an
    ''' enabled, non-hypothetical index with the same uniqueness, no filter, no included columns,
    ''' and exactly the desired key columns in the same order, with names compared
    ''' case-insensitively. A name that is not found yields an empty list, which cannot equal the
    ''' desired columns.
    ''' </summary>
    Private Shared Function IndexMatches(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, columns As String, unique As Boolean) As Boolean
        Using command As New SqlCommand("SELECT i.is_unique,i.filter_definition,i.is_disabled,i.is_hypothetical,ic.key_ordinal,ic.is_included_column,c.name FROM sys.indexes i JOIN sys.index_columns ic ON ic.object_id=i.object_id AND ic.index_id=i.index_id JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE i.object_id=OBJECT_ID(N'dbo." & tableName & "') AND i.name=@Name ORDER BY ic.is_included_column,ic.key_ordinal", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = indexName
            Dim existing As New List(Of String)()
            Dim existingUnique As Boolean = False
            Dim hasIncluded As Boolean = False
            Dim hasFilter As Boolean = False
            Dim usable As Boolean = True
            Using reader = command.ExecuteReader()
                While reader.Read()
                    existingUnique = reader.GetBoolean(0)
                    hasFilter = Not reader.IsDBNull(1)
                    usable = usable AndAlso Not reader.GetBoolean(2) AndAlso Not reader.GetBoolean(3)
                    If reader.GetBoolean(5) Then
                        hasIncluded = True
                    Else
                        existing.Add(reader.GetString(6))
                    End If
                End While
            End Using

            ' The desired list is split on commas and trimmed, so "BatchId, JobStatus" and
            ' "BatchId,JobStatus" compare alike.
            Dim desired As String() = columns.Split(","c)
            For i As Integer = 0 To desired.Length - 1
                desired(i) = desired(i).Trim()
            Next

            Return usable AndAlso existingUnique = unique AndAlso Not hasIncluded AndAlso Not hasFilter AndAlso existing.SequenceEqual(desired, StringComparer.OrdinalIgnoreCase)
        End Using
    End Function

    ''' <summary>
    ''' Uses the same versioned-name search as EnsureIndexShape, but the wanted shape also includes
    ''' the WHERE filter, and the index it creates is always unique.
    ''' </summary>
    Private Shared Sub EnsureUniqueFilteredIndex(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, columns As String, filter As String)
        Dim siblings As List(Of String) = GetIndexSiblingNames(connection, transaction, tableName, indexName)
        For Each sibling As String In siblings
            If FilteredIndexMatches(connection, transaction, tableName, sibling, columns, filter) Then Return
        Next

        Dim actualName As String = NextVersionedName(indexName, siblings)
        Execute(connection, transaction, "CREATE UNIQUE INDEX [" & actualName & "] ON dbo." & tableName & "(" & columns & ") WHERE " & filter)
    End Sub

    Private Shared Function FilteredIndexMatches(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, columns As String, filter As String) As Boolean
        Using command As New SqlCommand("SELECT i.is_unique,i.filter_definition,i.is_disabled,i.is_hypothetical,ic.key_ordinal,ic.is_included_column,c.name FROM sys.indexes i JOIN sys.index_columns ic ON ic.object_id=i.object_id AND ic.index_id=i.index_id JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE i.object_id=OBJECT_ID(N'dbo." & tableName & "') AND i.name=@Name ORDER BY ic.is_included_column,ic.key_ordinal", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = indexName
            Dim existing As New List(Of String)()
            Dim existingFilter As String = Nothing
            Dim usable As Boolean = True
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Every row must report a unique, enabled, non-hypothetical index and a key
                    ' column, so a single included column makes the whole index fail to match.
                    usable = usable AndAlso reader.GetBoolean(0) AndAlso Not reader.GetBoolean(2) AndAlso Not reader.GetBoolean(3) AndAlso Not reader.GetBoolean(5)
                    existingFilter = If(reader.IsDBNull(1), Nothing, reader.GetString(1))
                    If Not reader.GetBoolean(5) Then existing.Add(reader.GetString(6))
                End While
            End Using

            Dim desired As String() = columns.Split(","c)
            For i As Integer = 0 To desired.Length - 1
                desired(i) = desired(i).Trim()
            Next
            ' Filters are compared after NormalizeSqlPredicate on both sides, so a stored
            ' definition such as ([WorkerLeaseActive]=(1) AND [SessionId] IS NOT NULL) and the
            ' text WorkerLeaseActive=1 AND SessionId IS NOT NULL both become
            ' workerleaseactive=1andsessionidisnotnull.
            Return usable AndAlso existing.SequenceEqual(desired, StringComparer.OrdinalIgnoreCase) AndAlso String.Equals(NormalizeSqlPredicate(existingFilter), NormalizeSqlPredicate(filter), StringComparison.Ordinal)
        End Using
    End Function

    Private Shared Function GetIndexSiblingNames(connection As SqlConnection, transaction As SqlTransaction, tableName As String, baseName As String) As List(Of String)
        Dim result As New List(Of String)()
        ' A heap appears in sys.indexes with a NULL name, so only named indexes reach the sibling
        ' test.
        Using command As New SqlCommand("SELECT name FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name IS NOT NULL", connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim name As String = reader.GetString(0)
                    If IsBaseOrVersionedName(name, baseName) Then result.Add(name)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Rewrites NULL, blank or repeated values as prefix, '-' and the id, keeping the value on the
    ''' row with the lowest id in each group of equal values. Example with prefix 'template': ids 4
    ''' and 9 both holding 'X' leave 4 as 'X' and set 9 to 'template-9', and a NULL on id 12 becomes
    ''' 'template-12'.
    ''' </summary>
    Private Shared Sub BackfillUniqueText(connection As SqlConnection, transaction As SqlTransaction, tableName As String, idColumn As String, valueColumn As String, prefix As String)
        ' The UPDATE goes through the ranked CTE, so only rows with rn > 1 or an empty value
        ' change. All NULLs fall into one partition, but the IS NULL test rewrites each of them
        ' regardless of rank.
        Execute(connection, transaction, ";WITH ranked AS (SELECT " & idColumn & "," & valueColumn & ",ROW_NUMBER() OVER(PARTITION BY " & valueColumn & " ORDER BY " & idColumn & ") AS rn FROM dbo." & tableName & ") UPDATE ranked SET " & valueColumn & "=N'" & prefix & "-' + CONVERT(nvarchar(30)," & idColumn & ") WHERE " & valueColumn & " IS NULL OR LTRIM(RTRIM(" & valueColumn & "))=N'' OR rn>1")
    End Sub

    ''' <summary>
    ''' First gives each NULL a GUID hashed from the prefix and the id, then replaces the value on
    ''' every later row of a duplicate group with a GUID hashed from the prefix, ':duplicate:' and
    ''' the id. Both steps are deterministic, so a rerun assigns the same row the same value.
    ''' </summary>
    Private Shared Sub BackfillUniqueGuid(connection As SqlConnection, transaction As SqlTransaction, tableName As String, idColumn As String, valueColumn As String, prefix As String)
        ' HASHBYTES('MD5') returns 16 bytes, exactly the size of a uniqueidentifier, so the
        ' CONVERT uses the whole hash; the nvarchar input is hashed as its UTF-16 bytes.
        Execute(connection, transaction, "UPDATE dbo." & tableName & " SET " & valueColumn & "=CONVERT(uniqueidentifier,HASHBYTES('MD5',CONVERT(varbinary(max),N'" & prefix & ":'+CONVERT(nvarchar(30)," & idColumn & ")))) WHERE " & valueColumn & " IS NULL")
        Execute(connection, transaction, ";WITH ranked AS (SELECT " & idColumn & "," & valueColumn & ",ROW_NUMBER() OVER(PARTITION BY " & valueColumn & " ORDER BY " & idColumn & ") AS rn FROM dbo." & tableName & ") UPDATE ranked SET " & valueColumn & "=CONVERT(uniqueidentifier,HASHBYTES('MD5',CONVERT(varbinary(max),N'" & prefix & ":duplicate:'+CONVERT(nvarchar(30)," & idColumn & ")))) WHERE rn>1")
    End Sub

    ''' <summary>
    ''' Runs three statements in order: blank recipients become '+990' followed by ConsentId
    ''' left-padded with zeros to 19 digits; a NULL AccountId becomes the negated ConsentId; then
    ''' every later row of a duplicate (RecipientE164, AccountId) pair gets '+991' plus the padded
    ''' id. Example: ConsentId 42 becomes '+990', seventeen zeros and '42', 23 characters in all,
    ''' within nvarchar(32).
    ''' </summary>
    Private Shared Sub BackfillConsentKeys(connection As SqlConnection, transaction As SqlTransaction)
        Execute(connection, transaction, "UPDATE dbo.TblWhatsAppConsent SET RecipientE164=N'+990'+RIGHT(REPLICATE(N'0',19)+CONVERT(nvarchar(30),ConsentId),19) WHERE RecipientE164 IS NULL OR LTRIM(RTRIM(RecipientE164))=N''; UPDATE dbo.TblWhatsAppConsent SET AccountId=-ConsentId WHERE AccountId IS NULL; WITH ranked AS (SELECT ConsentId,RecipientE164,AccountId,ROW_NUMBER() OVER(PARTITION BY RecipientE164,AccountId ORDER BY ConsentId) AS rn FROM dbo.TblWhatsAppConsent) UPDATE ranked SET RecipientE164=N'+991'+RIGHT(REPLICATE(N'0',19)+CONVERT(nvarchar(30),ConsentId),19) WHERE rn>1")
    End Sub

    ''' <summary>
    ''' Does nothing when any NULL remains or the column is already NOT NULL, so it can run on every
    ''' pass. sqlType must repeat the column's current type, because ALTER COLUMN restates type and
    ''' nullability together.
    ''' </summary>
    Private Shared Sub MakeNotNullWhenSafe(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String, sqlType As String)
        Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo." & tableName & " WHERE " & columnName & " IS NULL) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=N'" & columnName & "' AND is_nullable=1) ALTER TABLE dbo." & tableName & " ALTER COLUMN " & columnName & " " & sqlType & " NOT NULL")
    End Sub

    ''' <summary>
    ''' Looks for an enabled, trusted check among the base name and its _V siblings whose canonical
    ''' text matches. If none matches, it adds one WITH CHECK under the next free name, which
    ''' validates every existing row; mismatched old checks remain on the table.
    ''' </summary>
    Private Shared Sub EnsureCheck(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, expression As String)
        Dim siblings As List(Of String) = GetConstraintSiblingNames(connection, transaction, tableName, constraintName, "C")
        For Each sibling As String In siblings
            If CheckConstraintMatches(connection, transaction, tableName, sibling, expression) Then Return
        Next

        Dim actualName As String = NextVersionedName(constraintName, siblings)
        Execute(connection, transaction, "ALTER TABLE dbo." & tableName & " WITH CHECK ADD CONSTRAINT [" & actualName & "] CHECK(" & expression & ")")
    End Sub

    ''' <summary>
    ''' Uses the same versioned-name search for foreign keys; a new key is added WITH CHECK, so any
    ''' existing value missing from the target makes the ALTER fail and the run roll back.
    ''' </summary>
    Private Shared Sub EnsureForeignKey(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, columnName As String, targetTable As String, targetColumn As String)
        Dim siblings As List(Of String) = GetConstraintSiblingNames(connection, transaction, tableName, constraintName, "F")
        For Each sibling As String In siblings
            If ForeignKeyMatches(connection, transaction, tableName, sibling, columnName, targetTable, targetColumn) Then Return
        Next

        Dim actualName As String = NextVersionedName(constraintName, siblings)
        Execute(connection, transaction, "ALTER TABLE dbo." & tableName & " WITH CHECK ADD CONSTRAINT [" & actualName & "] FOREIGN KEY(" & columnName & ") REFERENCES dbo." & targetTable & "(" & targetColumn & ")")
    End Sub

    ''' <summary>
    ''' Counts rows whose column is NULL or has no target row; any such row makes this return
    ''' silently without a key, leaving it for a later run.
    ''' </summary>
    Private Shared Sub EnsureForeignKeyWhenSafe(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, columnName As String, targetTable As String, targetColumn As String)
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo." & tableName & " source WHERE source." & columnName & " IS NULL OR NOT EXISTS(SELECT 1 FROM dbo." & targetTable & " target WHERE target." & targetColumn & "=source." & columnName & ")", connection, transaction)
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Return
        End Using
        EnsureForeignKey(connection, transaction, tableName, constraintName, columnName, targetTable, targetColumn)
    End Sub

    ''' <summary>
    ''' Unlike EnsureForeignKeyWhenSafe, NULLs do not block here: only non-NULL values missing from
    ''' the target table stop the key from being added.
    ''' </summary>
    Private Shared Sub EnsureForeignKeyWhenNonNullValuesAreSafe(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, columnName As String, targetTable As String, targetColumn As String)
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo." & tableName & " source WHERE source." & columnName & " IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo." & targetTable & " target WHERE target." & targetColumn & "=source." & columnName & ")", connection, transaction)
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Return
        End Using
        EnsureForeignKey(connection, transaction, tableName, constraintName, columnName, targetTable, targetColumn)
    End Sub

    ''' <summary>
    ''' Column names are unique within a table, so a count of exactly 1 means present and 0 means
    ''' absent.
    ''' </summary>
    Private Shared Function ColumnExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        Using command As New SqlCommand("SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=@Name", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = columnName
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Lists the table's constraints of one sys.objects type, such as 'C' for check and 'F' for
    ''' foreign key, keeping only the base name and its versioned siblings.
    ''' </summary>
    Private Shared Function GetConstraintSiblingNames(connection As SqlConnection, transaction As SqlTransaction, tableName As String, baseName As String, constraintType As String) As List(Of String)
        Dim result As New List(Of String)()
        Using command As New SqlCommand("SELECT name FROM sys.objects WHERE parent_object_id=OBJECT_ID(N'dbo." & tableName & "') AND type=@Type", connection, transaction)
            command.Parameters.Add("@Type", SqlDbType.Char, 2).Value = constraintType
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim name As String = reader.GetString(0)
                    If IsBaseOrVersionedName(name, baseName) Then result.Add(name)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A check counts only when it is enabled and trusted, so one added WITH NOCHECK or later
    ''' disabled never matches, and EnsureCheck adds a fresh versioned copy. A name that is not
    ''' found returns False.
    ''' </summary>
    Private Shared Function CheckConstraintMatches(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, expression As String) As Boolean
        Using command As New SqlCommand("SELECT is_disabled,is_not_trusted,definition FROM sys.check_constraints WHERE parent_object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=@Name", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = constraintName
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return False
                ' Both the stored definition and the wanted expression go through
                ' CanonicalizeCheckPredicate, because the server stores its own rewritten text,
                ' with added brackets and parentheses, which would not equal the source text.
                Return Not reader.GetBoolean(0) AndAlso Not reader.GetBoolean(1) AndAlso String.Equals(CanonicalizeCheckPredicate(reader.GetString(2)), CanonicalizeCheckPredicate(expression), StringComparison.Ordinal)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Produces one grouped row per key: it must be enabled, trusted and use NO ACTION (0) for
    ''' delete and update, have exactly one column pair (COUNT 1), and that pair must map columnName
    ''' to targetTable.targetColumn (SUM 1). A composite or cascading key never matches; a missing
    ''' name returns no row and False.
    ''' </summary>
    Private Shared Function ForeignKeyMatches(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, columnName As String, targetTable As String, targetColumn As String) As Boolean
        Using command As New SqlCommand("SELECT fk.is_disabled,fk.is_not_trusted,fk.delete_referential_action,fk.update_referential_action,COUNT(*),SUM(CASE WHEN pc.name=@Column AND rt.object_id=OBJECT_ID(N'dbo." & targetTable & "') AND rc.name=@TargetColumn THEN 1 ELSE 0 END) FROM sys.foreign_keys fk JOIN sys.foreign_key_columns fkc ON fkc.constraint_object_id=fk.object_id JOIN sys.columns pc ON pc.object_id=fkc.parent_object_id AND pc.column_id=fkc.parent_column_id JOIN sys.tables rt ON rt.object_id=fkc.referenced_object_id JOIN sys.columns rc ON rc.object_id=fkc.referenced_object_id AND rc.column_id=fkc.referenced_column_id WHERE fk.parent_object_id=OBJECT_ID(N'dbo." & tableName & "') AND fk.name=@Name GROUP BY fk.is_disabled,fk.is_not_trusted,fk.delete_referential_action,fk.update_referential_action", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = constraintName
            command.Parameters.Add("@Column", SqlDbType.NVarChar, 128).Value = columnName
            command.Parameters.Add("@TargetColumn", SqlDbType.NVarChar, 128).Value = targetColumn
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return False
                Return Not reader.GetBoolean(0) AndAlso Not reader.GetBoolean(1) AndAlso Convert.ToInt32(reader.GetValue(2), CultureInfo.InvariantCulture) = 0 AndAlso Convert.ToInt32(reader.GetValue(3), CultureInfo.InvariantCulture) = 0 AndAlso reader.GetInt32(4) = 1 AndAlso reader.GetInt32(5) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns baseName when it is unused, otherwise the lowest free suffix from 2 upward, compared
    ''' case-insensitively. Examples: {IX_A, IX_A_V2} gives IX_A_V3, and {IX_A, IX_A_V3} gives
    ''' IX_A_V2.
    ''' </summary>
    Private Shared Function NextVersionedName(baseName As String, siblings As IEnumerable(Of String)) As String
        Dim used As New HashSet(Of String)(siblings, StringComparer.OrdinalIgnoreCase)
        If Not used.Contains(baseName) Then Return baseName
        Dim version As Integer = 2
        While used.Contains(baseName & "_V" & version.ToString(CultureInfo.InvariantCulture))
            version += 1
        End While
        Return baseName & "_V" & version.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Accepts baseName itself, or baseName + '_V' + an integer of at least 2 written in plain
    ''' digits, since NumberStyles.None forbids signs and spaces. IX_A_V02 counts as version 2;
    ''' IX_A_V1, IX_A_Vx and a suffix too large for Integer do not.
    ''' </summary>
    Private Shared Function IsBaseOrVersionedName(candidate As String, baseName As String) As Boolean
        If String.Equals(candidate, baseName, StringComparison.OrdinalIgnoreCase) Then Return True
        Dim prefix As String = baseName & "_V"
        If Not candidate.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim version As Integer
        Return Integer.TryParse(candidate.Substring(prefix.Length), NumberStyles.None, CultureInfo.InvariantCulture, version) AndAlso version >= 2
    End Function

    ''' <summary>
    ''' Lowercases the text and removes brackets, parentheses and whitespace; null or whitespace
    ''' input gives an empty string, so a missing filter compares as empty.
    ''' </summary>
    Private Shared Function NormalizeSqlPredicate(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return String.Empty
        Return value.ToLowerInvariant().Replace("[", String.Empty).Replace("]", String.Empty).Replace("(", String.Empty).Replace(")", String.Empty).Replace(" ", String.Empty).Replace(ControlChars.Tab, String.Empty).Replace(ControlChars.Cr, String.Empty).Replace(ControlChars.Lf, String.Empty)
    End Function

    ''' <summary>
    ''' Brings a check predicate to one canonical text, so the server's stored definition and the
    ''' source expression compare equal. Brackets and whitespace are removed first, and parentheses
    ''' are kept so an OR group stays recognizable. Then needless pairs are unwrapped, the
    ''' null-or-list form is tried, and finally an IN list or a one-column OR chain of equalities
    ''' becomes a sorted "columnin" list.
    ''' </summary>
    Private Shared Function CanonicalizeCheckPredicate(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return String.Empty
        Dim result As String = value.ToLowerInvariant().Replace("[", String.Empty).Replace("]", String.Empty).Replace(" ", String.Empty).Replace(ControlChars.Tab, String.Empty).Replace(ControlChars.Cr, String.Empty).Replace(ControlChars.Lf, String.Empty)
        Dim index As Integer = result.Length - 1
        ' Scans for '(' from the right: a pair whose contents do not contain the text "or" is
        ' unwrapped and the scan restarts at the end, while a pair containing "or" is kept and the
        ' scan moves left of it. Example: "(devicemode=(0)ordevicemode=(1))" loses the parentheses
        ' around 0 and 1 but keeps the outer pair.
        While index >= 0
            Dim open As Integer = result.LastIndexOf("("c, index)
            If open < 0 Then Exit While
            Dim close As Integer = result.IndexOf(")"c, open + 1)
            If close < 0 Then
                index = open - 1
                Continue While
            End If

            Dim inner As String = result.Substring(open + 1, close - open - 1)
            If inner.IndexOf("or", StringComparison.Ordinal) < 0 Then
                result = result.Substring(0, open) & inner & result.Substring(close + 1)
                index = result.Length - 1
            Else
                index = open - 1
            End If
        End While

        ' Strips pairs that wrap the whole text, so "(a=1ora=2)" becomes "a=1ora=2", but
        ' "(a)or(b)", whose first pair closes early, is left alone.
        While IsWholeExpressionParenthesized(result)
            result = result.Substring(1, result.Length - 2)
        End While

        Dim nullOrList As String = CanonicalizeNullOrEqualityList(result)
        If nullOrList IsNot Nothing Then Return nullOrList

        ' Only predicates without "and" are rewritten further; anything containing "and" is
        ' returned as cleaned so far.
        If result.IndexOf("and", StringComparison.Ordinal) < 0 Then
            Dim inIndex As Integer = result.IndexOf("in", StringComparison.Ordinal)
            ' An "in" found after the first character splits off the column, and the list after it
            ' is sorted ordinally, so "devicemodein0,1,2" results whatever order the values were
            ' written in.
            If inIndex > 0 Then
                Dim prefix As String = result.Substring(0, inIndex)
                Dim list As String() = result.Substring(inIndex + 2).Split(","c)
                Array.Sort(list, StringComparer.Ordinal)
                Return prefix & "in" & String.Join(",", list)
            End If

            ' Otherwise the text must be an OR chain of equalities on one column; a part lacking
            ' text on either side of '=' or naming another column returns the text unchanged.
            ' Example: "devicemode=0ordevicemode=1ordevicemode=2" becomes "devicemodein0,1,2", the
            ' same as the IN form above, so the two spellings match.
            Dim items As New List(Of String)()
            Dim column As String = Nothing
            Dim parts As String() = result.Split({"or"}, StringSplitOptions.None)
            For Each part As String In parts
                Dim equals As Integer = part.IndexOf("="c)
                If equals <= 0 OrElse equals = part.Length - 1 Then Return result
                Dim left As String = part.Substring(0, equals)
                If column Is Nothing Then column = left
                If Not String.Equals(column, left, StringComparison.Ordinal) Then Return result
                items.Add(part.Substring(equals + 1))
            Next
            ' A single equality is left as it is rather than turned into a one-item list.
            If items.Count > 1 Then
                items.Sort(StringComparer.Ordinal)
                Return column & "in" & String.Join(",", items.ToArray())
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Recognizes "column IS NULL OR (column=n OR ...)" after cleaning:
    ''' "previousstatusisnullor(previousstatus=0orpreviousstatus=1)" returns
    ''' "previousstatusisnullorpreviousstatusin0,1", which is also what the IN-list branch produces
    ''' for "PreviousStatus IS NULL OR PreviousStatus IN (0,1)". Returns Nothing whenever the shape
    ''' differs, so the caller tries its other forms.
    ''' </summary>
    Private Shared Function CanonicalizeNullOrEqualityList(normalized As String) As String
        Dim start As Integer = normalized.IndexOf("isnullor(", StringComparison.Ordinal)
        If start <= 0 OrElse Not normalized.EndsWith(")", StringComparison.Ordinal) Then Return Nothing
        Dim column As String = normalized.Substring(0, start)
        ' The column part must consist only of letters, digits and underscores.
        If column.Any(Function(character) Not Char.IsLetterOrDigit(character) AndAlso character <> "_"c) Then Return Nothing
        Dim parts As String() = normalized.Substring(start + "isnullor(".Length, normalized.Length - start - "isnullor(".Length - 1).Split({"or"}, StringSplitOptions.None)
        If parts.Length = 0 Then Return Nothing
        Dim equality As String = column & "="
        For i As Integer = 0 To parts.Length - 1
            If Not parts(i).StartsWith(equality, StringComparison.Ordinal) Then Return Nothing
            Dim value As String = parts(i).Substring(equality.Length)
            ' Values must be non-empty strings of digits; quoted or signed values make this return
            ' Nothing.
            If value.Length = 0 OrElse value.Any(Function(character) Not Char.IsDigit(character)) Then Return Nothing
            parts(i) = value
        Next
        ' Values sort as text, so "10" comes before "2"; both compared sides are sorted the same
        ' way, so they still agree.
        Array.Sort(parts, StringComparer.Ordinal)
        Return column & "isnullor" & column & "in" & String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Tracks nesting depth and returns False if the depth reaches zero before the last character
    ''' or goes negative, so only a single pair enclosing everything counts: "((a)or(b))" is True
    ''' and "(a)or(b)" is False.
    ''' </summary>
    Private Shared Function IsWholeExpressionParenthesized(value As String) As Boolean
        If String.IsNullOrEmpty(value) OrElse value.Length < 2 OrElse value(0) <> "("c OrElse value(value.Length - 1) <> ")"c Then Return False
        Dim depth As Integer = 0
        For i As Integer = 0 To value.Length - 1
            If value(i) = "("c Then depth += 1
            If value(i) = ")"c Then depth -= 1
            If depth = 0 AndAlso i < value.Length - 1 Then Return False
            If depth < 0 Then Return False
        Next
        Return depth = 0
    End Function

    ''' <summary>
    ''' Every statement runs on the shared connection and transaction, so its effects commit or roll
    ''' back with the rest of EnsureSchema, and its errors reach the Catch there as exceptions.
    ''' </summary>
    Private Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
