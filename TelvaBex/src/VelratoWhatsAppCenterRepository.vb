' Reads and writes the SQL Server tables behind a WhatsApp control center: per-device session
' configuration, per-recipient consent records, message templates, automation rules, the outbox
' queue with its event history, and one program setting. Each public call opens its own connection
' through OpenConnection and disposes it before returning. Across calls, the only state shared is
' the connection string and the shared test hooks. Writes that guard against concurrent edits
' compare a RowVersion the caller read earlier through ReadDevice or the consent readers, and
' throw an InvalidOperationException carrying a code when the row has since changed. Text
' parameters go through P, which trims them and turns blank values into NULL.
Imports System.Data.SqlClient

Friend NotInheritable Class VelratoWhatsAppCenterRepository
    ''' <summary>
    ''' Checked in the constructor to be non-blank; every connection this class opens is built from
    ''' it.
    ''' </summary>
    Private ReadOnly _connectionString As String

    ''' <summary>
    ''' Shared test hooks that SaveConsent invokes at fixed points inside its serializable
    ''' transaction, with the normalized recipient and the account id. A hook left as Nothing is
    ''' skipped by the null-conditional call. Being Shared, a hook set once fires for every instance
    ''' until it is cleared.
    ''' </summary>
    Friend Shared Property BeforeConsentLockingReadForTests As Action(Of String, Long)
    Friend Shared Property AfterConsentLockingReadForTests As Action(Of String, Long)
    Friend Shared Property BeforeConsentUpdateForTests As Action(Of String, Long)

    Public Sub New(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentException("A connection is required.", NameOf(connectionString))
        End If
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Returns a state with Exists left unset when no row matches the fingerprint, so callers can
    ''' tell a new device from a configured one. The RowVersion it reads is the value later passed
    ''' back as the expected version to AssociateSession, LinkSession and UpdateSessionMetadata.
    ''' </summary>
    Public Function ReadDevice(deviceFingerprint As String) As SilaWhatsAppCenterDeviceState
        Using connection = OpenConnection()
            Using command As New SqlCommand("SELECT TOP(1) DeviceConfigId,DeviceMode,DispatcherFingerprint,OriginalFingerprint,SessionId,ConnectedNumber,SessionStatus,PendingRemoteCleanupSessionId,PendingLocalCleanupSessionId,IsEnabled,CreatedByUser,UpdatedByUser,CreatedAtUtc,RowVersion FROM dbo.TblWhatsAppDeviceConfig WHERE DeviceFingerprint=@Device", connection)
                command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return New SilaWhatsAppCenterDeviceState()
                    ' Ordinals follow the SELECT list above. Mode and SessionStatus are read as
                    ' int and cast to their enums, IsEnabled must be non-null, and the user and
                    ' creation columns may be NULL.
                    Return New SilaWhatsAppCenterDeviceState With {
                        .DeviceConfigId = reader.GetInt64(0), .DeviceFingerprint = deviceFingerprint, .Exists = True,
                        .Mode = CType(reader.GetInt32(1), VelratoWhatsAppDeviceMode), .DispatcherFingerprint = Value(reader, 2),
                        .OriginalFingerprint = Value(reader, 3), .SessionId = Value(reader, 4), .ConnectedNumber = Value(reader, 5),
                        .SessionStatus = CType(reader.GetInt32(6), SilaWhatsAppSessionStatus), .PendingRemoteCleanupSessionId = Value(reader, 7),
                        .PendingLocalCleanupSessionId = Value(reader, 8), .IsEnabled = reader.GetBoolean(9),
                        .CreatedByUser = If(reader.IsDBNull(10), New Long?(), reader.GetInt64(10)),
                        .UpdatedByUser = If(reader.IsDBNull(11), New Long?(), reader.GetInt64(11)),
                        .CreatedAtUtc = If(reader.IsDBNull(12), New DateTime?(), reader.GetDateTime(12)),
                        .RowVersion = CType(reader.GetValue(13), Byte())
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Looks up the account's contact fields in TblTree by TreeID. A missing account yields an
    ''' empty object, and NULL columns become empty strings after trimming, so callers never see
    ''' Nothing in these three properties.
    ''' </summary>
    Public Function ReadAccountPhone(accountId As Long) As SilaWhatsAppAccountPhone
        Using connection = OpenConnection()
            Using command As New SqlCommand("SELECT TOP (1) ContCode, MobileNo, TreeName" & vbCrLf & "FROM dbo.TblTree" & vbCrLf & "WHERE TreeID = @TreeID", connection)
                command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = accountId
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return New SilaWhatsAppAccountPhone()
                    Return New SilaWhatsAppAccountPhone With {
                        .AccountDisplayName = If(Value(reader, 2), String.Empty).Trim(),
                        .CountryCode = If(Value(reader, 0), String.Empty).Trim(),
                        .MobileNo = If(Value(reader, 1), String.Empty).Trim()
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The recipient is normalized to E.164 before the lookup, so differently formatted inputs for
    ''' the same number hit the same row. With no row or a NULL status the result is the literal
    ''' "Unknown", which is also one of the three statuses SaveConsent accepts.
    ''' </summary>
    Public Function ReadConsent(recipient As String, accountId As Long) As String
        Using connection = OpenConnection(), command As New SqlCommand("SELECT TOP(1) ConsentStatus FROM dbo.TblWhatsAppConsent WHERE RecipientE164=@Recipient AND AccountId=@Account", connection)
            command.Parameters.Add("@Recipient", SqlDbType.NVarChar, 32).Value = VelratoWhatsAppE164.Normalize(recipient)
            command.Parameters.Add("@Account", SqlDbType.BigInt).Value = accountId
            Dim scalar = command.ExecuteScalar()
            Return If(scalar Is Nothing OrElse IsDBNull(scalar), "Unknown", Convert.ToString(scalar, Globalization.CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when no consent row exists. Reads without a transaction or row lock, so the
    ''' returned RowVersion is only a snapshot for a later SaveConsent or ClearConsent call.
    ''' </summary>
    Public Function ReadConsentDetails(recipient As String, accountId As Long) As VelratoWhatsAppConsentSummary
        Using connection = OpenConnection()
            Return ReadConsentWithin(connection, Nothing, VelratoWhatsAppE164.Normalize(recipient), accountId, False)
        End Using
    End Function

    ''' <summary>
    ''' Lists every consent row ordered by recipient and then account. The column list must stay in
    ''' the same order as in ReadConsentWithin, because both feed ToConsent, which reads by ordinal.
    ''' </summary>
    Public Function ReadConsents() As IReadOnlyList(Of VelratoWhatsAppConsentSummary)
        Dim result As New List(Of VelratoWhatsAppConsentSummary)()
        Using connection = OpenConnection(), command As New SqlCommand("SELECT ConsentId,RecipientE164,AccountId,ConsentStatus,Source,Evidence,EvidenceAtUtc,CreatedByUser,UpdatedByUser,CreatedAtUtc,UpdatedAtUtc,RowVersion FROM dbo.TblWhatsAppConsent ORDER BY RecipientE164,AccountId", connection), reader = command.ExecuteReader()
            While reader.Read()
                result.Add(ToConsent(reader))
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Inserts or updates the consent row for one recipient and account under optimistic
    ''' concurrency, and returns the row as stored after the write.
    ''' </summary>
    Public Function SaveConsent(request As VelratoWhatsAppConsentUpdate, userId As Long) As VelratoWhatsAppConsentSummary
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim recipient = VelratoWhatsAppE164.Normalize(request.RecipientE164)
        Dim status = (If(request.ConsentStatus, String.Empty)).Trim()
        ' Matching is ordinal after trimming, so " Consented " passes but "consented" is rejected
        ' before any connection is opened.
        If Not String.Equals(status, "Unknown", StringComparison.Ordinal) AndAlso Not String.Equals(status, "Consented", StringComparison.Ordinal) AndAlso Not String.Equals(status, "Stopped", StringComparison.Ordinal) Then Throw New ArgumentException("VELRATO_WHATSAPP_CONSENT_STATUS_INVALID", NameOf(request))
        Using connection = OpenConnection()
            ' Serializable isolation plus the UPDLOCK,HOLDLOCK read below keeps a second save for
            ' the same recipient and account waiting until this one commits, even when no row
            ' exists yet. Without it, two callers could both see no row and both insert.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    BeforeConsentLockingReadForTests?.Invoke(recipient, request.AccountId)
                    Dim existing = ReadConsentWithin(connection, transaction, recipient, request.AccountId, True)
                    AfterConsentLockingReadForTests?.Invoke(recipient, request.AccountId)
                    ' An expected version on a missing row means the caller saw a row that has
                    ' since been deleted, so this is reported as a state change rather than
                    ' silently inserting.
                    If existing Is Nothing Then
                        If request.ExpectedRowVersion IsNot Nothing Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_STATE_CHANGED")
                        Using command As New SqlCommand("INSERT dbo.TblWhatsAppConsent(RecipientE164,AccountId,ConsentStatus,Source,Evidence,EvidenceAtUtc,CreatedByUser,UpdatedByUser) VALUES(@Recipient,@Account,@Status,@Source,@Evidence,@EvidenceAt,@User,@User)", connection, transaction)
                            AddConsentParameters(command, recipient, request.AccountId, status, request.Source, request.Evidence, request.EvidenceAtUtc, userId)
                            command.ExecuteNonQuery()
                        End Using
                    Else
                        ' ByteArraysEqual returns False when either side is Nothing, so an update
                        ' without the version read earlier always fails here.
                        If request.ExpectedRowVersion Is Nothing OrElse Not ByteArraysEqual(existing.RowVersion, request.ExpectedRowVersion) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_STATE_CHANGED")
                        ' A Stopped row can never go back to Unknown, so ClearConsent fails on it.
                        ' Moving it to Consented or Stopped again needs evidence, a source and an
                        ' evidence time strictly later than the stored one. For example, with
                        ' stored evidence at 10:00, a request at 10:00 is rejected and one at
                        ' 10:01 passes. If the stored time is NULL, any supplied time is accepted.
                        If String.Equals(existing.ConsentStatus, "Stopped", StringComparison.Ordinal) Then
                            If String.Equals(status, "Unknown", StringComparison.Ordinal) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_STOPPED_CLEAR_REJECTED")
                            If String.Equals(status, "Consented", StringComparison.Ordinal) Then
                                If String.IsNullOrWhiteSpace(request.Evidence) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_EVIDENCE_REQUIRED")
                                If String.IsNullOrWhiteSpace(request.Source) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_SOURCE_REQUIRED")
                                If Not request.EvidenceAtUtc.HasValue OrElse (existing.EvidenceAtUtc.HasValue AndAlso request.EvidenceAtUtc.Value <= existing.EvidenceAtUtc.Value) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_EVIDENCE_DATE_REQUIRED")
                            End If
                            If String.Equals(status, "Stopped", StringComparison.Ordinal) Then
                                If String.IsNullOrWhiteSpace(request.Evidence) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_EVIDENCE_REQUIRED")
                                If String.IsNullOrWhiteSpace(request.Source) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_SOURCE_REQUIRED")
                                If Not request.EvidenceAtUtc.HasValue OrElse (existing.EvidenceAtUtc.HasValue AndAlso request.EvidenceAtUtc.Value <= existing.EvidenceAtUtc.Value) Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_EVIDENCE_DATE_REQUIRED")
                            End If
                        End If
                        ' The RowVersion predicate repeats the check done in memory, so the write
                        ' still fails if the row changed between the locking read and this
                        ' statement. SELECT @@ROWCOUNT hands the number of updated rows back
                        ' through ExecuteScalar.
                        Using command As New SqlCommand("UPDATE dbo.TblWhatsAppConsent SET ConsentStatus=@Status,Source=@Source,Evidence=@Evidence,EvidenceAtUtc=@EvidenceAt,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE ConsentId=@ConsentId AND RowVersion=@Expected; SELECT @@ROWCOUNT;", connection, transaction)
                            AddConsentParameters(command, recipient, request.AccountId, status, request.Source, request.Evidence, request.EvidenceAtUtc, userId)
                            command.Parameters.Add("@ConsentId", SqlDbType.BigInt).Value = existing.ConsentId
                            ' The caller's version is sent here, not the one just read; both are
                            ' equal at this point because of the check above.
                            command.Parameters.Add("@Expected", SqlDbType.Timestamp, 8).Value = request.ExpectedRowVersion
                            BeforeConsentUpdateForTests?.Invoke(recipient, request.AccountId)
                            ' Anything other than exactly one updated row is reported as the same
                            ' state-change error as a version mismatch, and the catch block rolls
                            ' the transaction back.
                            If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("VELRATO_WHATSAPP_CONSENT_STATE_CHANGED")
                        End Using
                    End If
                    ' The re-read happens inside the transaction so the result carries the new
                    ' RowVersion and UpdatedAtUtc that the database generated for this write.
                    Dim result = ReadConsentWithin(connection, transaction, recipient, request.AccountId)
                    transaction.Commit()
                    Return result
                Catch
                    ' SqlTransaction.Connection is Nothing once the transaction has already been
                    ' completed or rolled back by the server. Skipping Rollback then keeps the
                    ' original exception from being replaced before it is rethrown.
                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Routes through SaveConsent with status Unknown and no source, evidence or evidence time, so
    ''' those columns are written as NULL. The same version and Stopped rules apply, so clearing a
    ''' Stopped row always throws.
    ''' </summary>
    Public Function ClearConsent(recipient As String, accountId As Long, expectedRowVersion As Byte(), userId As Long) As VelratoWhatsAppConsentSummary
        Return SaveConsent(New VelratoWhatsAppConsentUpdate() With {.RecipientE164 = recipient, .AccountId = accountId, .ConsentStatus = "Unknown", .ExpectedRowVersion = expectedRowVersion}, userId)
    End Function

    ''' <summary>
    ''' Expects an already normalized recipient and returns Nothing when no row matches. The
    ''' transaction may be Nothing for reads outside SaveConsent.
    ''' </summary>
    Private Shared Function ReadConsentWithin(connection As SqlConnection, transaction As SqlTransaction, recipient As String, accountId As Long, Optional lockRow As Boolean = False) As VelratoWhatsAppConsentSummary
        ' With lockRow set, UPDLOCK takes an update lock on the row read and HOLDLOCK keeps the
        ' range locked until the transaction ends, which also blocks inserts for a missing key.
        Dim hint = If(lockRow, " WITH(UPDLOCK,HOLDLOCK)", String.Empty)
        Dim sql = "SELECT ConsentId,RecipientE164,AccountId,ConsentStatus,Source,Evidence,EvidenceAtUtc,CreatedByUser,UpdatedByUser,CreatedAtUtc,UpdatedAtUtc,RowVersion FROM dbo.TblWhatsAppConsent" & hint & " WHERE RecipientE164=@Recipient AND AccountId=@Account"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@Recipient", SqlDbType.NVarChar, 32).Value = recipient
            command.Parameters.Add("@Account", SqlDbType.BigInt).Value = accountId
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Return ToConsent(reader)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads by ordinal in the column order shared by ReadConsents and ReadConsentWithin.
    ''' Recipient, status and both audit timestamps must be non-null, and RowVersion comes back as
    ''' the raw byte array used for later comparisons.
    ''' </summary>
    Private Shared Function ToConsent(reader As SqlDataReader) As VelratoWhatsAppConsentSummary
        Dim result As New VelratoWhatsAppConsentSummary() With {.ConsentId = reader.GetInt64(0), .RecipientE164 = reader.GetString(1), .AccountId = reader.GetInt64(2), .ConsentStatus = reader.GetString(3), .Source = Value(reader, 4), .Evidence = Value(reader, 5)}
        result.EvidenceAtUtc = If(reader.IsDBNull(6), New DateTime?(), reader.GetDateTime(6))
        result.CreatedByUser = If(reader.IsDBNull(7), New Long?(), reader.GetInt64(7))
        result.UpdatedByUser = If(reader.IsDBNull(8), New Long?(), reader.GetInt64(8))
        result.CreatedAtUtc = reader.GetDateTime(9)
        result.UpdatedAtUtc = reader.GetDateTime(10)
        result.RowVersion = CType(reader.GetValue(11), Byte())
        Return result
    End Function

    ''' <summary>
    ''' Used for both the insert and the update. The update text references only some of these
    ''' names, so the same parameter set serves both statements.
    ''' </summary>
    Private Shared Sub AddConsentParameters(command As SqlCommand, recipient As String, accountId As Long, status As String,
                                         source As String, evidence As String, evidenceAtUtc As DateTime?, userId As Long)
        command.Parameters.Add("@Recipient", SqlDbType.NVarChar, 32).Value = recipient
        command.Parameters.Add("@Account", SqlDbType.BigInt).Value = accountId
        command.Parameters.Add("@Status", SqlDbType.NVarChar, 20).Value = status
        ' Blank source or evidence is stored as NULL rather than an empty string, and non-blank
        ' values are trimmed. SaveConsent's IsNullOrWhiteSpace checks therefore treat "   " as
        ' missing.
        command.Parameters.Add("@Source", SqlDbType.NVarChar, 200).Value = If(String.IsNullOrWhiteSpace(source), CObj(DBNull.Value), source.Trim())
        command.Parameters.Add("@Evidence", SqlDbType.NVarChar, 1000).Value = If(String.IsNullOrWhiteSpace(evidence), CObj(DBNull.Value), evidence.Trim())
        command.Parameters.Add("@EvidenceAt", SqlDbType.DateTime2).Value = If(evidenceAtUtc Is Nothing, CObj(DBNull.Value), evidenceAtUtc.Value)
        command.Parameters.Add("@User", SqlDbType.BigInt).Value = userId
    End Sub

    ''' <summary>
    ''' Compares two row versions byte by byte. Nothing on either side, or a length mismatch, counts
    ''' as unequal. For example, an 8-byte version never equals a 7-byte array even if the leading
    ''' bytes match.
    ''' </summary>
    Private Shared Function ByteArraysEqual(left As Byte(), right As Byte()) As Boolean
        If left Is Nothing OrElse right Is Nothing OrElse left.Length <> right.Length Then Return False
        For index = 0 To left.Length - 1
            If left(index) <> right(index) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns a display-ready table whose column names are localized headers, with the IsActive
    ''' flag mapped to text in the query.
    ''' </summary>
    Public Function ReadTemplates() As DataTable
        Return ReadTable("SELECT TemplateCode AS [الرمز],TemplateName AS [اسم القالب],TemplateBody AS [نص القالب],CASE WHEN IsActive=1 THEN N'نشط' ELSE N'معطل' END AS [الحالة] FROM dbo.TblWhatsAppTemplate ORDER BY TemplateName")
    End Function

    Public Function ReadRules() As DataTable
        Return ReadTable("SELECT RuleCode AS [الرمز],TriggerCode AS [المشغل],CASE WHEN IsEnabled=1 THEN N'مفعلة' ELSE N'معطلة' END AS [الحالة] FROM dbo.TblWhatsAppAutomationRule ORDER BY RuleCode")
    End Function

    Public Function ReadQueue(statusIndex As Integer) As DataTable
        Return ReadTable("SELECT OutboxId,RequestId,BatchId,RecipientE164 AS [الرقم],MessageKind AS [النوع],SourceKind AS [المصدر],SourceId AS [معرف المصدر],JobStatus,CASE JobStatus WHEN 0 THEN N'قيد الانتظار' WHEN 1 THEN N'محجوزة للمعالجة' WHEN 2 THEN N'جاري رفع المرفق' WHEN 3 THEN N'جاري الإرسال' WHEN 4 THEN N'مقبولة للإرسال' WHEN 5 THEN N'فشلت' WHEN 6 THEN N'تحتاج مراجعة' WHEN 7 THEN N'ملغاة' END AS [الحالة],AttemptCount AS [المحاولات],ProviderStatus AS [حالة المزود],DiagnosticCode AS [رمز التشخيص],UserMessage AS [رسالة المستخدم],CreatedAtUtc AS [وقت الإضافة],CompletedAtUtc AS [وقت الاكتمال] FROM dbo.TblWhatsAppOutbox WHERE (@Status<0 OR JobStatus=@Status) ORDER BY OutboxId DESC",
                         New SqlParameter("@Status", SqlDbType.Int) With {.Value = statusIndex})
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown outbox id. JobStatus is read as int here and cast to
    ''' VelratoWhatsAppJobStatus, and both fingerprint columns must be non-null.
    ''' </summary>
    Public Function ReadQueueDetail(outboxId As Long) As VelratoWhatsAppQueueDetailSummary
        Using connection = OpenConnection()
            Using command As New SqlCommand("SELECT OutboxId,RequestId,BatchId,RecipientE164,MessageKind,SourceKind,SourceId,CreatedDeviceFingerprint,AssignedDispatcherFingerprint,JobStatus,AttemptCount,ProviderMessageId,ProviderStatus,DiagnosticCode,UserMessage,CreatedAtUtc,CompletedAtUtc FROM dbo.TblWhatsAppOutbox WHERE OutboxId=@Outbox", connection)
                command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return Nothing
                    Return New VelratoWhatsAppQueueDetailSummary With {
                        .OutboxId = reader.GetInt64(0), .RequestId = reader.GetGuid(1),
                        .BatchId = If(reader.IsDBNull(2), New Guid?(), reader.GetGuid(2)),
                        .RecipientE164 = reader.GetString(3), .MessageKind = reader.GetString(4), .SourceKind = Value(reader, 5),
                        .SourceId = Value(reader, 6), .CreatedDeviceFingerprint = reader.GetString(7),
                        .AssignedDispatcherFingerprint = reader.GetString(8), .Status = CType(reader.GetInt32(9),
                            VelratoWhatsAppJobStatus), .AttemptCount = reader.GetInt32(10), .ProviderMessageId = Value(reader, 11),
                        .ProviderStatus = Value(reader, 12), .DiagnosticCode = Value(reader, 13), .UserMessage = Value(reader, 14),
                        .CreatedUtc = reader.GetDateTime(15), .CompletedUtc = If(reader.IsDBNull(16), New DateTime?(),
                            reader.GetDateTime(16))
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the status transitions for one outbox row, oldest first by EventId, and an empty
    ''' list for an unknown id. GetByte means the two status columns are read as tinyint here,
    ''' unlike the int JobStatus in ReadQueueDetail. A NULL PreviousStatus becomes Nothing.
    ''' </summary>
    Public Function ReadOutboxEvents(outboxId As Long) As IReadOnlyList(Of VelratoWhatsAppOutboxEventSummary)
        Dim result As New List(Of VelratoWhatsAppOutboxEventSummary)()
        Using connection = OpenConnection()
            Using command As New SqlCommand("SELECT EventId,OutboxId,PreviousStatus,NextStatus,AttemptNo,DiagnosticCode,ProviderMessageId,DeviceFingerprint,UserId,CreatedUtc FROM dbo.TblWhatsAppOutboxEvent WHERE OutboxId=@Outbox ORDER BY EventId", connection)
                command.Parameters.Add("@Outbox", SqlDbType.BigInt).Value = outboxId
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result.Add(New VelratoWhatsAppOutboxEventSummary With {
                            .EventId = reader.GetInt64(0), .OutboxId = reader.GetInt64(1),
                            .PreviousStatus = If(reader.IsDBNull(2), New VelratoWhatsAppJobStatus?(), CType(reader.GetByte(2), VelratoWhatsAppJobStatus)),
                            .NextStatus = CType(reader.GetByte(3), VelratoWhatsAppJobStatus), .AttemptNo = reader.GetInt32(4),
                            .DiagnosticCode = Value(reader, 5), .ProviderMessageId = Value(reader, 6),
                            .DeviceFingerprint = Value(reader, 7), .UserId = If(reader.IsDBNull(8), New Long?(), reader.GetInt64(8)),
                            .CreatedUtc = reader.GetDateTime(9)
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Lists the fingerprints of all devices with DeviceMode 1, excluding the device passed in, in
    ''' fingerprint order.
    ''' </summary>
    Public Function ReadDispatchers(deviceFingerprint As String) As List(Of String)
        Dim result As New List(Of String)()
        Using connection = OpenConnection()
            Using command As New SqlCommand("SELECT DeviceFingerprint FROM dbo.TblWhatsAppDeviceConfig WHERE DeviceFingerprint<>@Device AND DeviceMode=1 ORDER BY DeviceFingerprint", connection)
                command.Parameters.Add("@Device", SqlDbType.NVarChar, 200).Value = deviceFingerprint
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result.Add(reader.GetString(0))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Creates or updates the device row with the chosen mode and dispatcher, re-enabling it. The
    ''' dispatcher value is also written to OriginalFingerprint.
    ''' </summary>
    Public Sub SaveDevice(device As String, mode As VelratoWhatsAppDeviceMode, dispatcher As String, userId As Long)
        ' HOLDLOCK keeps two concurrent first saves from both taking the insert branch. A matched
        ' row with either pending-cleanup column set is left untouched, so MERGE affects zero rows
        ' and the call throws. Any count other than one is treated as unfinished session recovery.
        If Execute("MERGE dbo.TblWhatsAppDeviceConfig WITH(HOLDLOCK) AS t USING(SELECT @Device AS DeviceFingerprint) AS s ON t.DeviceFingerprint=s.DeviceFingerprint WHEN MATCHED AND t.PendingRemoteCleanupSessionId IS NULL AND t.PendingLocalCleanupSessionId IS NULL THEN UPDATE SET DeviceMode=@Mode,DispatcherFingerprint=@Dispatcher,OriginalFingerprint=@Dispatcher,IsEnabled=1,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHEN NOT MATCHED THEN INSERT(DeviceFingerprint,DeviceMode,DispatcherFingerprint,OriginalFingerprint,IsEnabled,CreatedByUser,UpdatedByUser) VALUES(@Device,@Mode,@Dispatcher,@Dispatcher,1,@User,@User);",
                 P("@Device", device, 200), New SqlParameter("@Mode", SqlDbType.Int) With {.Value = CInt(mode)},
                 P("@Dispatcher", dispatcher, 200), New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId}) <> 1 Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        End If
    End Sub

    Public Sub AssociateSession(device As String, details As VelratoWhatsAppSessionDetails, userId As Long)
        AssociateSession(device, details, Nothing, userId)
    End Sub

    ''' <summary>
    ''' Completes session recovery. The update applies only when both pending cleanup columns
    ''' already equal the new session id, and it clears both. A blank SessionId becomes NULL through
    ''' P, never matches, and throws.
    ''' </summary>
    Public Sub AssociateSession(device As String, details As VelratoWhatsAppSessionDetails, expectedRowVersion As Byte(), userId As Long)
        ' @Expected IS NULL makes the version check optional, and the two-argument overload relies
        ' on that by passing Nothing.
        Const sql = "UPDATE dbo.TblWhatsAppDeviceConfig SET SessionId=@Session,ConnectedNumber=@Number,SessionStatus=@Status,IsEnabled=1,PendingRemoteCleanupSessionId=NULL,PendingLocalCleanupSessionId=NULL,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device AND PendingRemoteCleanupSessionId=@Session AND PendingLocalCleanupSessionId=@Session AND (@Expected IS NULL OR RowVersion=@Expected)"
        If Execute(sql, P("@Session", details.SessionId, 200), P("@Number", details.PhoneNumber, 32),
                         New SqlParameter("@Status", SqlDbType.Int) With {.Value = CInt(details.Status)},
                         New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId}, P("@Device", device, 200),
                         New SqlParameter("@Expected", SqlDbType.Timestamp, 8) With {.Value = If(expectedRowVersion, CObj(DBNull.Value))}) <> 1 Then
            Throw New InvalidOperationException("WA_SESSION_ASSOCIATION_FAILED")
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the device to a new remote session and optionally moves its waiting outbox rows.
    ''' Returns the number of rows moved; the count is zero when moveQueuedMessages is False.
    ''' </summary>
    Public Function LinkSession(device As String, expectedSessionId As String, details As VelratoWhatsAppSessionDetails,
                                expectedRowVersion As Byte(), moveQueuedMessages As Boolean, userId As Long) As Integer
        If details Is Nothing OrElse String.IsNullOrWhiteSpace(details.SessionId) Then Throw New ArgumentException("A remote session is required.", NameOf(details))
        ' An empty or missing version is rejected up front, because RowVersion=@Expected would
        ' never match and the batch would only report -1.
        If expectedRowVersion Is Nothing OrElse expectedRowVersion.Length = 0 Then Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
        ' The device update runs first so that its old SessionId is already replaced when the NOT
        ' EXISTS test runs. Queued rows on that old session then count as orphaned unless another
        ' device still holds the session; rows with no session are orphaned too, as the preview
        ' counts them. XACT_ABORT makes any runtime error roll back both
        ' updates together.
        Using connection = OpenConnection(), command As New SqlCommand("SET XACT_ABORT ON; BEGIN TRAN; UPDATE dbo.TblWhatsAppDeviceConfig SET SessionId=@Session,ConnectedNumber=@Number,SessionStatus=@Status,IsEnabled=1,WorkerLeaseOwner=NULL,WorkerLeaseToken=NULL,WorkerLeaseExpiresAtUtc=NULL,WorkerLeaseActive=0,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device AND ((@Old IS NULL AND SessionId IS NULL) OR SessionId=@Old) AND PendingRemoteCleanupSessionId IS NULL AND PendingLocalCleanupSessionId IS NULL AND RowVersion=@Expected; IF @@ROWCOUNT<>1 BEGIN ROLLBACK; SELECT CAST(-1 AS int); RETURN; END; DECLARE @moved int=0; IF @Move=1 BEGIN UPDATE o SET SessionId=@Session,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() FROM dbo.TblWhatsAppOutbox o WHERE o.AssignedDispatcherFingerprint=@Device AND o.JobStatus=0 AND o.CancellationRequested=0 AND (o.SessionId IS NULL OR o.SessionId<>@Session) AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppDeviceConfig d WHERE d.SessionId=o.SessionId); SET @moved=@@ROWCOUNT; END; COMMIT; SELECT @moved;", connection)
            command.Parameters.Add(P("@Session", details.SessionId, 200))
            command.Parameters.Add(P("@Number", details.PhoneNumber, 32))
            command.Parameters.Add(New SqlParameter("@Status", SqlDbType.Int) With {.Value = CInt(details.Status)})
            ' P turns a blank expectedSessionId into NULL, which the batch matches against a
            ' device with no session at all.
            command.Parameters.Add(U(userId)) : command.Parameters.Add(P("@Device", device, 200)) : command.Parameters.Add(P("@Old", expectedSessionId, 200))
            command.Parameters.Add(New SqlParameter("@Expected", SqlDbType.Timestamp, 8) With {.Value = expectedRowVersion})
            command.Parameters.Add(New SqlParameter("@Move", SqlDbType.Bit) With {.Value = moveQueuedMessages})
            Dim moved = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            ' Only the -1 sentinel is negative, because @@ROWCOUNT from the move is never below
            ' zero.
            If moved < 0 Then Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
            Return moved
        End Using
    End Function

    ''' <summary>
    ''' Counts other devices currently bound to the same session id. A blank session id becomes NULL
    ''' through P, and SessionId=NULL never matches, so the result is then zero.
    ''' </summary>
    Public Function CountOtherDevicesBoundTo(device As String, sessionId As String) As Integer
        Using connection = OpenConnection(), command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblWhatsAppDeviceConfig WHERE SessionId=@Session AND DeviceFingerprint<>@Device", connection)
            command.Parameters.Add(P("@Session", sessionId, 200)) : command.Parameters.Add(P("@Device", device, 200))
            Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Preview count of waiting outbox rows for this device whose session is the device's current
    ''' one, or belongs to no device at all. Rows with a NULL session fall in the second case,
    ''' because the subquery's equality test never matches NULL.
    ''' </summary>
    Public Function CountQueuedToMove(device As String, currentSessionId As String) As Integer
        Using connection = OpenConnection(), command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblWhatsAppOutbox o WHERE o.AssignedDispatcherFingerprint=@Device AND o.JobStatus=0 AND o.CancellationRequested=0 AND ((@Session IS NOT NULL AND o.SessionId=@Session) OR NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppDeviceConfig d WHERE d.SessionId=o.SessionId))", connection)
            command.Parameters.Add(P("@Session", currentSessionId, 200)) : command.Parameters.Add(P("@Device", device, 200))
            Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Overwrites the status regardless of row version or session, and throws only when no device
    ''' row exists.
    ''' </summary>
    Public Sub UpdateSessionStatus(device As String, status As SilaWhatsAppSessionStatus, userId As Long)
        If Execute("UPDATE dbo.TblWhatsAppDeviceConfig SET SessionStatus=@Status,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device",
                   New SqlParameter("@Status", SqlDbType.Int) With {.Value = CInt(status)}, New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId},
                   P("@Device", device, 200)) <> 1 Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
    End Sub

    ''' <summary>
    ''' Updates the number and status only while the device is still bound to the given session at
    ''' the given version. A changed binding or a concurrent edit affects zero rows and throws.
    ''' </summary>
    Public Sub UpdateSessionMetadata(device As String, sessionId As String, expectedRowVersion As Byte(),
                                     connectedNumber As String, status As SilaWhatsAppSessionStatus, userId As Long)
        If expectedRowVersion Is Nothing OrElse expectedRowVersion.Length = 0 Then Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
        If Execute("UPDATE dbo.TblWhatsAppDeviceConfig SET ConnectedNumber=@Number,SessionStatus=@Status,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE DeviceFingerprint=@Device AND SessionId=@Session AND RowVersion=@Expected",
                   P("@Number", connectedNumber, 32), New SqlParameter("@Status", SqlDbType.Int) With {.Value = CInt(status)},
                   New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId}, P("@Device", device, 200),
                   P("@Session", sessionId, 200), New SqlParameter("@Expected", SqlDbType.Timestamp, 8) With {.Value = expectedRowVersion}) <> 1 Then Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
    End Sub

    ''' <summary>
    ''' isNew selects insert or update by code. New templates start active, and updates never change
    ''' the code or the active flag. A size of -1 makes the body parameter nvarchar(max), and a
    ''' blank body is written as NULL.
    ''' </summary>
    Public Sub SaveTemplate(code As String, name As String, body As String, userId As Long, isNew As Boolean)
        If isNew Then
            Execute("INSERT dbo.TblWhatsAppTemplate(TemplateCode,TemplateName,TemplateBody,IsActive,CreatedByUser,UpdatedByUser) VALUES(@Code,@Name,@Body,1,@User,@User)",
                    P("@Code", code, 100), P("@Name", name, 200), P("@Body", body, -1), U(userId))
        Else
            Execute("UPDATE dbo.TblWhatsAppTemplate SET TemplateName=@Name,TemplateBody=@Body,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE TemplateCode=@Code",
                    P("@Code", code, 100), P("@Name", name, 200), P("@Body", body, -1), U(userId))
        End If
    End Sub

    ''' <summary>
    ''' Deletes nothing while any automation rule still references the template. The row count is
    ''' not examined, so that case returns without error.
    ''' </summary>
    Public Sub DeleteTemplate(code As String, userId As Long)
        Execute("DELETE dbo.TblWhatsAppTemplate WHERE TemplateCode=@Code AND NOT EXISTS(SELECT 1 FROM dbo.TblWhatsAppAutomationRule WHERE TemplateId=TblWhatsAppTemplate.TemplateId)", P("@Code", code, 100))
    End Sub

    ''' <summary>
    ''' New rules are inserted disabled with IsEnabled 0, and updates change only the trigger and
    ''' audit columns, so enabling happens elsewhere.
    ''' </summary>
    Public Sub SaveRule(code As String, trigger As String, userId As Long, isNew As Boolean)
        If isNew Then
            Execute("INSERT dbo.TblWhatsAppAutomationRule(RuleCode,TriggerCode,IsEnabled,CreatedByUser,UpdatedByUser) VALUES(@Code,@Trigger,0,@User,@User)",
                    P("@Code", code, 100), P("@Trigger", trigger, 100), U(userId))
        Else
            Execute("UPDATE dbo.TblWhatsAppAutomationRule SET TriggerCode=@Trigger,UpdatedByUser=@User,UpdatedAtUtc=SYSUTCDATETIME() WHERE RuleCode=@Code",
                    P("@Code", code, 100), P("@Trigger", trigger, 100), U(userId))
        End If
    End Sub

    Public Sub DeleteRule(code As String, userId As Long)
        Execute("DELETE dbo.TblWhatsAppAutomationRule WHERE RuleCode=@Code", P("@Code", code, 100))
    End Sub

    ''' <summary>
    ''' No matching settings row throws, while a NULL column reads as an empty string, so callers
    ''' can tell a missing row from an unset message.
    ''' </summary>
    Public Function ReadWhatsAppLastMelsavelMessage(settingId As Decimal) As String
        Using connection = OpenConnection(), command As New SqlCommand("SELECT WhatsAppLastMelsavelMessage FROM dbo.TblProgSetting WHERE IDNumber=@SettingId", connection)
            command.Parameters.Add(SettingIdParameter(settingId))
            Dim scalar = command.ExecuteScalar()
            If scalar Is Nothing Then Throw New InvalidOperationException("WA_PROGRAM_SETTINGS_MISSING")
            Return If(IsDBNull(scalar), String.Empty, Convert.ToString(scalar, Globalization.CultureInfo.InvariantCulture).Trim())
        End Using
    End Function

    ''' <summary>
    ''' An empty or whitespace message is stored as NULL, because P maps blanks to DBNull.
    ''' ReadWhatsAppLastMelsavelMessage reads that back as an empty string.
    ''' </summary>
    Public Sub SaveWhatsAppLastMelsavelMessage(settingId As Decimal, message As String)
        If Execute("UPDATE dbo.TblProgSetting SET WhatsAppLastMelsavelMessage=@Message WHERE IDNumber=@SettingId",
                   P("@Message", If(message, String.Empty), -1), SettingIdParameter(settingId)) <> 1 Then
            Throw New InvalidOperationException("WA_PROGRAM_SETTINGS_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Fills a DataTable on a fresh connection, with SqlDataAdapter running the command. Each
    ''' caller builds new SqlParameter objects, so none is attached to two commands.
    ''' </summary>
    Private Function ReadTable(sql As String, ParamArray parameters As SqlParameter()) As DataTable
        Dim result As New DataTable()
        Using connection = OpenConnection(), command As New SqlCommand(sql, connection)
            If parameters.Length > 0 Then command.Parameters.AddRange(parameters)
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns the affected row count from ExecuteNonQuery, which the guarded writers compare with
    ''' exactly one.
    ''' </summary>
    Private Function Execute(sql As String, ParamArray parameters As SqlParameter()) As Integer
        Using connection = OpenConnection(), command As New SqlCommand(sql, connection)
            If parameters.Length > 0 Then command.Parameters.AddRange(parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' The caller owns the returned open connection and disposes it through its Using block.
    ''' </summary>
    Private Function OpenConnection() As SqlConnection
        Dim connection As New SqlConnection(_connectionString)
        connection.Open()
        Return connection
    End Function

    ''' <summary>
    ''' Maps DB NULL to Nothing. A non-null value must be a string column, or GetString throws.
    ''' </summary>
    Private Shared Function Value(reader As SqlDataReader, ordinal As Integer) As String
        If Not reader.IsDBNull(ordinal) Then Return reader.GetString(ordinal)
        Return Nothing
    End Function

    ''' <summary>
    ''' Blank or whitespace text becomes DBNull and other text is trimmed. For example, "  abc " is
    ''' sent as "abc" and "   " as NULL. A NULL parameter makes every "=" predicate in this class
    ''' fail to match.
    ''' </summary>
    Private Shared Function P(name As String, text As String, size As Integer) As SqlParameter
        Dim parameter As New SqlParameter(name, SqlDbType.NVarChar, size)
        parameter.Value = If(String.IsNullOrWhiteSpace(text), CObj(DBNull.Value), text.Trim())
        Return parameter
    End Function

    Private Shared Function U(userId As Long) As SqlParameter
        Return New SqlParameter("@User", SqlDbType.BigInt) With {.Value = userId}
    End Function

    ''' <summary>
    ''' Rejects zero or negative ids before any query runs, reusing the missing-settings code. The
    ''' id is sent as decimal(18,0).
    ''' </summary>
    Private Shared Function SettingIdParameter(settingId As Decimal) As SqlParameter
        If settingId <= 0 Then Throw New InvalidOperationException("WA_PROGRAM_SETTINGS_MISSING")
        Return New SqlParameter("@SettingId", SqlDbType.Decimal) With {
            .Precision = 18,
            .Scale = 0,
            .Value = settingId
        }
    End Function
End Class
