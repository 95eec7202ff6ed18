' Turns raw HL7 text from lab analyzers into stored messages and per-value device result rows,
' then carries those rows through review until they are applied to a saved lab report. Receive
' stores each payload once per instrument by content hash and, for result messages, calls Stage
' inside the same transaction. Stage matches a specimen, maps each observation through the
' instrument's code map to a template field of a requested service, and gives every value a
' status: Pending, Quarantine, Unrequested, Superseded or Ignored. Restage, Reprocess,
' RestageCodes and the batch catch-ups supersede a message's live rows and run Stage again.
' ReadPendingDraft hands Pending values to the result screen, and ApplyInTransaction or
' MarkApplied settle them. A message's own status is always re-derived from the statuses of its
' result rows, and the read methods feed the inbox lists and counters.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Only shared members exist and the constructor is private, so the class is never instantiated;
''' every method opens or receives its own connection.
''' </summary>
Public NotInheritable Class LabDeviceIngestService
    ''' <summary>
    ''' Look-back window in days used by automatic matching of legacy and free-text codes, by the
    ''' generic quarantine reason, by ReadReprocessCandidates and by ReprocessForCodes;
    ''' ReprocessUnitHeld writes its own 7 into its SQL instead.
    ''' </summary>
    Friend Const AutoMatchDays As Integer = 7
    ''' <summary>
    ''' Stored as the draft's CorrectionReason when ReadPendingDraft offers device values for a
    ''' service that already has a current saved report.
    ''' </summary>
    Friend Const DeviceCorrectionReason As String = "قيمة جديدة من الجهاز"
    ''' <summary>
    ''' Status reason for a Superseded row that lost its field to an earlier code of the same
    ''' message, either during a full Stage or when only some codes are restaged.
    ''' </summary>
    Private Const ContestedLaterReason As String = "كود آخر مربوط بالحقل نفسه في الرسالة نفسها؛ أُخذت قيمة الكود الأول."
    ''' <summary>
    ''' Upper bound on held rows pulled by one ReprocessForCodes or ReprocessUnitHeld run, keeping a
    ''' single batch restage bounded.
    ''' </summary>
    Private Const AutoRestageLimit As Integer = 2000
    Private Const MessageRerateSql As String = "UPDATE m SET Status=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status=N'Applied') THEN N'Applied'" &
        " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN N'Quarantine'" &
        " ELSE N'Ignored' END,ErrorText=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status IN (N'Applied',N'Quarantine',N'Unrequested')) THEN m.ErrorText ELSE @reason END" &
        " FROM dbo.TblLabDeviceMessage m WHERE m.IDNumber=@message AND m.Status IN (N'Parsed',N'Quarantine')" &
        " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.Status=N'Pending')"
    ''' <summary>
    ''' Select list shared by ReadRequestAttention and ReadMessageAttention; it expects aliases r,
    ''' i, e, f and m, and ends with a comma so callers append the sample code column. NULLIF makes
    ''' an empty converted value or target unit fall back to the raw one, so the operator always
    ''' sees what the device sent when nothing was converted.
    ''' </summary>
    Private Const AttentionColumns As String = "r.IDNumber ResultID,r.MessageID,r.InstrumentID,i.InstrumentName,r.SpecimenID,r.MedicalServiceID,ISNULL(e.ItemName,N'') TestName," &
        "ISNULL(f.FieldLabel,ISNULL(r.FieldKey,N'')) FieldLabel,r.DeviceCode,ISNULL(r.DeviceName,N'') DeviceName," &
        "ISNULL(NULLIF(r.ConvertedValue,N''),ISNULL(r.RawValue,N'')) ValueText," &
        "ISNULL(NULLIF(r.TargetUnit,N''),ISNULL(r.RawUnit,N'')) UnitText,ISNULL(r.RawUnit,N'') RawUnit,r.Status,ISNULL(r.StatusReason,N'') StatusReason,m.ReceivedAt,ISNULL(m.SampleID,N'') SampleID,m.Status MessageStatus,ISNULL(m.ErrorText,N'') ErrorText,"
    Private Const AttentionMessageFrom As String = "FROM dbo.TblLabDeviceMessage m JOIN dbo.TblLabInstrument i ON i.IDNumber=m.InstrumentID AND i.EiadaNo=@clinic AND i.Del=0 "
    ''' <summary>
    ''' Keeps result messages (type starting with ORU, processing ID other than Q) that still have a
    ''' Quarantine or Unrequested row on that instrument. The list query and the counter reuse the
    ''' same FROM and WHERE, so the badge count and the list stay in step.
    ''' </summary>
    Private Const AttentionMessageWhere As String = "WHERE ISNULL(m.MessageType,N'') LIKE N'ORU%' AND ISNULL(m.ProcessingID,N'')<>N'Q' AND m.IDNumber IN" &
        " (SELECT q.MessageID FROM dbo.TblLabDeviceResult q WHERE q.InstrumentID=i.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) "

    ''' <summary>
    ''' Blocks construction; all members are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens the connection and checks, through a cached inspection, that the lab device schema
    ''' exists before any query runs. The caller owns the returned connection and disposes it.
    ''' </summary>
    Private Shared Function OpenReady(connectionString As String) As SqlConnection
        Dim connection As New SqlConnection(connectionString)
        Try
            connection.Open()
            Dim readiness = MedicalSchemaReadinessService.InspectLaboratoryDevicesCached(connection)
            If Not readiness.IsReady Then Throw New MedicalSchemaNotReadyException(readiness)
            Return connection
        Catch
            ' Disposes the connection on any failure, including the not-ready exception, so a
            ' failed open never leaks a connection the caller cannot see.
            connection.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The helpers down to ReadTable delegate command creation, parameter binding, typed column
    ''' reads and table loading to MedicalServiceExecutionService, so SQL here is built the same way
    ''' as in that service.
    ''' </summary>
    Private Shared Function Cmd(connection As SqlConnection, tx As SqlTransaction, sql As String) As SqlCommand
        Return MedicalServiceExecutionService.CreateCommand(connection, tx, sql)
    End Function

    Private Shared Sub Add(command As SqlCommand, name As String, kind As SqlDbType, value As Object, Optional size As Integer = 0)
        MedicalServiceExecutionService.Add(command, name, kind, value, size)
    End Sub

    Private Shared Function N(row As DataRow, column As String) As Long
        Return MedicalServiceExecutionService.Number(row, column)
    End Function

    Private Shared Function S(row As DataRow, column As String) As String
        Return MedicalServiceExecutionService.Str(row, column)
    End Function

    Private Shared Function ReadTable(command As SqlCommand) As DataTable
        Return MedicalServiceExecutionService.Table(command)
    End Function

    ''' <summary>
    ''' Blank or whitespace text becomes DBNull, so optional columns store NULL rather than empty
    ''' text; other text is trimmed and then clipped. Example: "  AB  " with maxLength 1 gives "A",
    ''' and maxLength 0 means no limit.
    ''' </summary>
    Private Shared Function DbText(value As String, Optional maxLength As Integer = 0) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Return Clip(value.Trim(), maxLength)
    End Function

    ''' <summary>
    ''' Null becomes an empty string rather than DBNull, for columns such as DeviceCode that are
    ''' bound even when empty; maxLength of 0 or less leaves the text whole.
    ''' </summary>
    Private Shared Function Clip(value As String, maxLength As Integer) As String
        Dim text = If(value, "")
        If maxLength > 0 AndAlso text.Length > maxLength Then Return text.Substring(0, maxLength)
        Return text
    End Function

    ''' <summary>
    ''' Lets Receive bind header fields of a message that failed to parse: a missing message yields
    ''' NULL instead of invoking the selector on Nothing.
    ''' </summary>
    Private Shared Function TextOrNull(message As LabHl7Message, selector As Func(Of LabHl7Message, String), maxLength As Integer) As Object
        If message Is Nothing Then Return DBNull.Value
        Return DbText(selector.Invoke(message), maxLength)
    End Function

    ''' <summary>
    ''' SHA-256 over the UTF-8 bytes, written as 64 uppercase hex characters with the dashes of
    ''' BitConverter removed, so it fits the Char(64) RawHash column. Null text hashes like an empty
    ''' string. Receive uses it with InstrumentID as the duplicate key, so byte-identical payloads
    ''' from one instrument map to one message row.
    ''' </summary>
    Public Shared Function HashOf(rawText As String) As String
        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(If(rawText, "")))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Requires exactly one non-deleted instrument row and throws otherwise. IsActive is read but
    ''' not checked here; ModelName and DeviceFamily are selected so LabAnalyzerFamily.OfRow and
    ''' IsBarcodeFamily can classify the row.
    ''' </summary>
    Private Shared Function ReadInstrument(connection As SqlConnection, tx As SqlTransaction, instrumentId As Long) As DataRow
        Using command = Cmd(connection, tx, "SELECT IDNumber,InstrumentName,EiadaNo,IsActive,ISNULL(ModelName,N'') ModelName,ISNULL(DeviceFamily,N'') DeviceFamily FROM dbo.TblLabInstrument WHERE IDNumber=@id AND Del=0")
            Add(command, "@id", SqlDbType.BigInt, instrumentId)
            Dim table = ReadTable(command)
            If table.Rows.Count <> 1 Then Throw New InvalidOperationException("جهاز التحاليل غير معرف أو محذوف.")
            Return table.Rows(0)
        End Using
    End Function

    ''' <summary>
    ''' Returns False for rows lacking a ModelName column, such as rows from ReadMessageRow, so only
    ''' rows from ReadInstrument can count as barcode-family instruments.
    ''' </summary>
    Friend Shared Function IsBarcodeFamily(instrument As DataRow) As Boolean
        Return instrument IsNot Nothing AndAlso instrument.Table.Columns.Contains("ModelName") AndAlso LabAnalyzerFamily.UsesBarcodeOnly(LabAnalyzerFamily.OfRow(instrument))
    End Function

    ''' <summary>
    ''' Reports a change only when both names are non-blank and judged to be different analytes, so
    ''' a first sighting or a blank name never raises the note. Example: if "GLU" and "Glucose"
    ''' resolve to the same Chemistry key, the result is False.
    ''' </summary>
    Private Shared Function ChannelNameChanged(catalog As LabAnalyteResolver, storedName As String, incomingName As String) As Boolean
        Dim stored = If(storedName, "").Trim()
        Dim incoming = If(incomingName, "").Trim()
        If stored.Length = 0 OrElse incoming.Length = 0 Then Return False

        ' Honor the analyzer's own family resolver over Chemistry aliases: the Chemistry catalog must never
        ' judge another instrument family's channel names.
        If catalog IsNot Nothing AndAlso catalog.SameAnalyte IsNot Nothing Then
            ' A family resolver, when present, decides alone; the Chemistry fallback below runs
            ' only without one.
            Return Not catalog.SameAnalyte.Invoke(stored, incoming)
        End If

        ' Both names are resolved through the Chemistry catalog; matching keys mean the same
        ' analyte even when the spellings differ.
        Dim storedAnalyte = LabChemistryCatalog.Resolve(stored)
        Dim incomingAnalyte = LabChemistryCatalog.Resolve(incoming)
        If storedAnalyte IsNot Nothing AndAlso incomingAnalyte IsNot Nothing Then
            Return Not String.Equals(storedAnalyte.Key, incomingAnalyte.Key, StringComparison.Ordinal)
        End If
        ' Exactly one side resolving counts as a change, since a known analyte cannot be proven
        ' equal to an unknown name.
        If storedAnalyte IsNot Nothing OrElse incomingAnalyte IsNot Nothing Then Return True

        ' Neither name is known to the catalog, so the normalized titles are compared ordinally.
        Return Not String.Equals(LabChemistryCatalog.NormalizeTitle(stored),
                                 LabChemistryCatalog.NormalizeTitle(incoming), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Supplies the codes tried for automatic matching, in priority order. Barcode instruments use
    ''' only barcode candidates, other instruments the message's sample ID candidates. The first
    ''' candidate also becomes the message's SampleID and the label in quarantine texts, and an
    ''' empty list means no automatic match is attempted.
    ''' </summary>
    Friend Shared Function AutoMatchCandidates(instrument As DataRow, message As LabHl7Message) As List(Of String)
        If message Is Nothing Then Return New List(Of String)()
        If IsBarcodeFamily(instrument) Then
            ' Quality controls are never matched to a patient's sample.
            Return If(message.IsQualityControl, New List(Of String)(), message.BarcodeCandidates())
        End If
        Return message.SampleIdCandidates()
    End Function

    ''' <summary>
    ''' Parsing happens before any database work, and the instrument is read outside the
    ''' transaction, so an unknown or deleted instrument throws before anything is written.
    ''' Everything else (message row, LastMessageAt and staging) commits or rolls back together. The
    ''' returned receipt carries the HL7 acknowledgement code and text, any reply, the message ID
    ''' and a status word.
    ''' </summary>
    Public Shared Function Receive(connectionString As String, instrumentId As Long, remoteIp As String, hostMachine As String, rawText As String) As LabDeviceReceipt
        Dim receipt As New LabDeviceReceipt()
        Dim parsed As LabHl7Message = Nothing
        Dim parseError As String = ""
        ' The Boolean result is not needed: on failure parsed stays Nothing and parseError holds
        ' the text later stored on the message.
        LabHl7Message.TryParse(rawText, parsed, parseError)
        receipt.Message = parsed
        Dim notification As LabDeviceReceivedEventArgs = Nothing
        Using connection = OpenReady(connectionString)
            Dim instrument = ReadInstrument(connection, Nothing, instrumentId)
            Using tx = connection.BeginTransaction()
                Try
                    Dim digest = HashOf(rawText)
                    ' UPDLOCK with HOLDLOCK holds the range for the hash until commit, so two
                    ' concurrent deliveries of the same payload cannot both insert. Either branch
                    ' returns one row: the message ID plus bit 1 for a new row or 0 for an
                    ' existing one.
                    Using command = Cmd(connection, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceMessage WITH(UPDLOCK,HOLDLOCK) WHERE InstrumentID=@instrument AND RawHash=@hash) INSERT dbo.TblLabDeviceMessage(InstrumentID,RemoteIp,HostMachine,MessageControlID,MessageType,ProcessingID,SampleID,RawText,RawHash,Status,ErrorText) OUTPUT INSERTED.IDNumber,CONVERT(bit,1) VALUES(@instrument,@ip,@host,@control,@type,@processing,@sample,@raw,@hash,N'Received',@error) ELSE SELECT IDNumber,CONVERT(bit,0) FROM dbo.TblLabDeviceMessage WHERE InstrumentID=@instrument AND RawHash=@hash")
                        Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
                        Add(command, "@ip", SqlDbType.NVarChar, DbText(remoteIp, 50), 50)
                        Add(command, "@host", SqlDbType.NVarChar, DbText(hostMachine, 100), 100)
                        Add(command, "@control", SqlDbType.NVarChar, TextOrNull(parsed, Function(m) m.MessageControlId, 100), 100)
                        Add(command, "@type", SqlDbType.NVarChar, TextOrNull(parsed, Function(m) m.MessageType, 20), 20)
                        Add(command, "@processing", SqlDbType.NVarChar, TextOrNull(parsed, Function(m) m.ProcessingId, 10), 10)
                        ' The SampleID column gets the first automatic-match candidate; the lambda
                        ' closes over the instrument row because candidate rules depend on the
                        ' instrument family.
                        Add(command, "@sample", SqlDbType.NVarChar, TextOrNull(parsed, Function(m) AutoMatchCandidates(instrument, m).FirstOrDefault(), 50), 50)
                        ' Size -1 binds nvarchar(max), so the raw payload is stored whole rather
                        ' than clipped.
                        Add(command, "@raw", SqlDbType.NVarChar, If(rawText, ""), -1)
                        Add(command, "@hash", SqlDbType.Char, digest, 64)
                        Add(command, "@error", SqlDbType.NVarChar, DbText(parseError, 500), 500)
                        Dim table = ReadTable(command)
                        If table.Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر حفظ رسالة الجهاز.")
                        receipt.MessageID = Convert.ToInt64(table.Rows(0)(0), CultureInfo.InvariantCulture)
                        ' Bit 0 from the existing-row branch marks a repeated payload.
                        receipt.Duplicate = Not Convert.ToBoolean(table.Rows(0)(1), CultureInfo.InvariantCulture)
                    End Using

                    ' Runs for every stored message, duplicates and unreadable ones included, so
                    ' the instrument shows activity whenever it sends anything.
                    Using command = Cmd(connection, tx, "UPDATE dbo.TblLabInstrument SET LastMessageAt=SYSUTCDATETIME() WHERE IDNumber=@id")
                        Add(command, "@id", SqlDbType.BigInt, instrumentId)
                        command.ExecuteNonQuery()
                    End Using

                    ' A duplicate is acknowledged with AA, the HL7 accept code, but is never
                    ' staged again. A repeated query or order request still gets its no-data
                    ' reply; if both flags were set, the order reply wins because it is assigned
                    ' last.
                    If receipt.Duplicate Then
                        receipt.AckCode = "AA"
                        receipt.AckText = "Already received"
                        receipt.Status = "Duplicate"
                        ' A repeated query or order request still gets a no-data reply.
                        If parsed IsNot Nothing AndAlso parsed.IsSampleQuery Then
                            receipt.ReplyText = LabHl7Message.BuildQueryNoData(parsed)
                        End If
                        If parsed IsNot Nothing AndAlso parsed.IsOrderRequest Then
                            receipt.ReplyText = LabHl7Message.BuildOrderNoData(parsed)
                        End If
                    ElseIf parsed Is Nothing Then
                        ' An unparsable payload is kept with status Error and its parse error, and
                        ' is answered with AE, the HL7 application-error code.
                        SetMessageStatus(connection, tx, receipt.MessageID, "Error", Nothing, parseError)
                        receipt.AckCode = "AE"
                        receipt.AckText = "Unreadable HL7 message"
                        receipt.Status = "Error"
                    ElseIf parsed.IsQualityControl Then
                        ' Quality-control results are stored and acknowledged but never staged, so
                        ' they cannot reach a patient.
                        SetMessageStatus(connection, tx, receipt.MessageID, "QC", Nothing, Nothing)
                        receipt.AckCode = "AA"
                        receipt.AckText = "QC stored"
                        receipt.Status = "QC"
                    ElseIf Not parsed.IsResult Then
                        ' Other message types are recorded as Ignored with the type in ErrorText;
                        ' queries and order requests still get their no-data replies.
                        SetMessageStatus(connection, tx, receipt.MessageID, "Ignored", Nothing, "Unsupported message type " & parsed.MessageType)
                        receipt.AckCode = "AA"
                        receipt.AckText = "Message type not used"
                        receipt.Status = "Ignored"
                        If parsed.IsSampleQuery Then receipt.ReplyText = LabHl7Message.BuildQueryNoData(parsed)
                        If parsed.IsOrderRequest Then receipt.ReplyText = LabHl7Message.BuildOrderNoData(parsed)
                    Else
                        ' The notification is built only for patient result messages, so only
                        ' those raise LabDeviceNotifications after commit; Stage fills in its
                        ' specimen and service IDs.
                        notification = New LabDeviceReceivedEventArgs() With {
                            .CompanyKey = MedicalInvoiceNotifications.CompanyIdentity(connectionString),
                            .InstrumentID = instrumentId,
                            .InstrumentName = S(instrument, "InstrumentName"),
                            .EiadaNo = N(instrument, "EiadaNo"),
                            .MessageID = receipt.MessageID}
                        ' A forced specimen of 0 lets Stage auto-match; its return value becomes
                        ' both the receipt status and the notification status.
                        receipt.Status = Stage(connection, tx, instrument, receipt.MessageID, parsed, 0, notification)
                        notification.Status = receipt.Status
                        receipt.AckCode = "AA"
                        receipt.AckText = "Received by Sila"
                    End If
                    tx.Commit()
                Catch
                    ' A failed rollback, for example on an already-dead connection, is swallowed
                    ' so that the original exception is the one rethrown.
                    Try
                        tx.Rollback()
                    Catch ex As InvalidOperationException
                    Catch ex As SqlException
                    End Try
                    Throw
                End Try
            End Using
        End Using
        ' Runs only after commit and after the connection is disposed, so listeners reading the
        ' database see the staged rows.
        If notification IsNot Nothing Then LabDeviceNotifications.Notify(notification)
        ' Called after every successful receipt, but the background catch-up starts at most once
        ' per connection string in this process.
        QueueUnitHeldCatchUp(connectionString)
        Return receipt
    End Function

    ''' <summary>
    ''' Also stamps ParsedAt. A Nothing sampleId keeps the stored SampleID, while a Nothing
    ''' errorText clears ErrorText; for example, the QC branch in Receive leaves ErrorText NULL.
    ''' </summary>
    Private Shared Sub SetMessageStatus(connection As SqlConnection, tx As SqlTransaction, messageId As Long, status As String, sampleId As String, errorText As String)
        Using command = Cmd(connection, tx, "UPDATE dbo.TblLabDeviceMessage SET Status=@status,ParsedAt=SYSUTCDATETIME(),SampleID=CASE WHEN @sample IS NULL THEN SampleID ELSE @sample END,ErrorText=@error WHERE IDNumber=@id")
            Add(command, "@status", SqlDbType.NVarChar, status, 20)
            Add(command, "@sample", SqlDbType.NVarChar, DbText(sampleId, 50), 50)
            Add(command, "@error", SqlDbType.NVarChar, DbText(errorText, 500), 500)
            Add(command, "@id", SqlDbType.BigInt, messageId)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Treats ReceivedAt as UTC and shifts it by the server's current local-minus-UTC offset in
    ''' minutes. Example: with a +180 offset, 22:30 stored becomes 01:30 on the next local day. A
    ''' missing message falls back to the server's current local time.
    ''' </summary>
    Private Shared Function ReceivedLocal(connection As SqlConnection, tx As SqlTransaction, messageId As Long) As Date
        Using command = Cmd(connection, tx, "SELECT ISNULL((SELECT DATEADD(minute,DATEDIFF(minute,SYSUTCDATETIME(),SYSDATETIME()),ReceivedAt) FROM dbo.TblLabDeviceMessage WHERE IDNumber=@id),SYSDATETIME())")
            Add(command, "@id", SqlDbType.BigInt, messageId)
            Return Convert.ToDateTime(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Function SpecimenRows(connection As SqlConnection, tx As SqlTransaction, clinic As Long, condition As String,
                                         day As Date?, dailyNo As Integer, code As String, recentOnly As Boolean) As List(Of DataRow)
        ' CreatedAt joins SaveDate and SaveTime into one datetime so DayNumberGuard can compare it
        ' with the analyzer's time.
        Using command = Cmd(connection, tx, "SELECT TOP(2) s.IDNumber,s.SpecimenStatus," & LabResultService.SampleCodeColumn("s") & " SampleCode,s.SickNo," &
                            "ISNULL((SELECT TOP(1) k.SickName FROM dbo.TblSick k WHERE k.SickNo=s.SickNo),N'') SickName," &
                            "CONVERT(datetime2(0),CONVERT(varchar(10),s.SaveDate,120)+' '+CONVERT(varchar(8),s.SaveTime,108)) CreatedAt " &
                            "FROM dbo.TblLabSpecimen s WHERE s.EiadaNo=@clinic AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected' AND " & condition &
                            If(recentOnly, " AND s.SaveDate>=DATEADD(day,-" & AutoMatchDays.ToString(CultureInfo.InvariantCulture) & ",CONVERT(date,GETDATE()))", "") &
                            " ORDER BY s.IDNumber DESC")
            Add(command, "@clinic", SqlDbType.BigInt, clinic)
            ' A missing day binds NULL, and an equality test against NULL matches no row, so
            ' day-based conditions find nothing without a date.
            Add(command, "@day", SqlDbType.Date, If(day.HasValue, CObj(day.Value.Date), DBNull.Value))
            Add(command, "@no", SqlDbType.Int, dailyNo)
            Add(command, "@code", SqlDbType.NVarChar, If(code, ""), 50)
            Return ReadTable(command).Rows.Cast(Of DataRow)().ToList()
        End Using
    End Function

    ''' <summary>
    ''' Result of one matching attempt. SpecimenID 0 means no match and Reason then explains why;
    ''' Ambiguous marks several possible specimens. ReceivedLocal is filled even when nothing
    ''' matches, since the day-number rules depend on it.
    ''' </summary>
    Private NotInheritable Class SpecimenMatch
        Public SpecimenID As Long
        Public Code As String = ""
        Public Kind As LabSampleKeyKind
        Public SpecimenStatus As String = ""
        Public CreatedAt As Date?
        Public ReceivedLocal As Date
        Public Patient As String = ""
        Public Reason As String = ""
        Public Ambiguous As Boolean
    End Class

    ''' <summary>
    ''' Tries the candidates in order. The first one that yields rows wins; a result that is
    ''' ambiguous returns at once; the first "missing" explanation is kept for when nothing matches.
    ''' manual=True, used by DescribeLinkTarget and Restage, widens the day-number search and drops
    ''' the recency limits.
    ''' </summary>
    Private Shared Function MatchSpecimen(connection As SqlConnection, tx As SqlTransaction, clinic As Long, candidates As IEnumerable(Of String),
                                          messageId As Long, manual As Boolean) As SpecimenMatch
        Dim match As New SpecimenMatch() With {.ReceivedLocal = ReceivedLocal(connection, tx, messageId)}
        Dim missing = ""

        ' Matches specimens that have no daily number by their sample code.
        Dim laneCondition = "s.DailyNo IS NULL AND " & LabResultService.SampleCodeColumn("s") & "=@code"
        ' Automatic variant: the sample must be saved no earlier than the day before @day and
        ' still have a pending or in-progress linked test, so an old lane number cannot catch a
        ' new result.
        Dim laneRecent = laneCondition &
            " AND s.SaveDate>=DATEADD(day,-1,@day)" &
            " AND EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService l" &
            " JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=l.MedicalServiceID" &
            " WHERE l.SpecimenID=s.IDNumber AND ISNULL(l.Del,0)=0 AND e.Status IN (N'Pending',N'InProgress'))"

        For Each candidate In candidates
            Dim key = LabResultService.ParseSampleKey(candidate)
            Dim rows As List(Of DataRow) = Nothing
            Select Case key.Kind
                ' A Daily key carries its own date and number; when it also carries a bill and
                ' tube index, the tube's own sample code is accepted as an alternative.
                Case LabSampleKeyKind.Daily
                    ' A full code also matches its tube's own sample code.
                    Dim predicate = "s.DailyDate=@day AND s.DailyNo=@no"
                    If key.FatoraID > 0 AndAlso key.TubeIndex > 0 Then
                        predicate = "(" & predicate & " OR (s.TubeIndex IS NOT NULL AND " & LabResultService.SampleCodeColumn("s") & "=@code))"
                    End If
                    rows = SpecimenRows(connection, tx, clinic, predicate, key.DailyDate, key.DailyNo, key.Text, False)
                Case LabSampleKeyKind.DayNumber
                    ' A day number is matched on the day the message was received.
                    Dim sameDay = SpecimenRows(connection, tx, clinic, "s.DailyDate=@day AND s.DailyNo=@no", match.ReceivedLocal.Date, key.DailyNo, Nothing, False)
                    ' issuedToday is True when this clinic has that number today or NumberIssued
                    ' finds any specimen with it that day; in the second case the number is not
                    ' borrowed from another day.
                    Dim issuedToday = sameDay.Count > 0 OrElse NumberIssued(connection, tx, match.ReceivedLocal.Date, key.DailyNo)
                    Dim hits As New List(Of DataRow)(sameDay)
                    If Not issuedToday Then
                        ' The previous day counts only when linking manually or for a message received before 06:00.
                        If manual OrElse match.ReceivedLocal.Hour < 6 Then
                            hits.AddRange(SpecimenRows(connection, tx, clinic, "s.DailyDate=@day AND s.DailyNo=@no", match.ReceivedLocal.Date.AddDays(-1), key.DailyNo, Nothing, False))
                        End If
                    End If
                    If manual Then
                        ' Manual linking may also name a sample without a day number.
                        If hits.Count = 0 AndAlso Not issuedToday Then
                            ' Padded to five digits, so 42 is looked for as sample code "00042";
                            ' Take(1) keeps this manual fallback from ever becoming ambiguous.
                            hits.AddRange(SpecimenRows(connection, tx, clinic, laneCondition, Nothing, 0, key.DailyNo.ToString("D5", CultureInfo.InvariantCulture), False).Take(1))
                        End If
                    Else
                        ' Automatically, a sample without a day number counts only while its tests are pending or in progress.
                        hits.AddRange(SpecimenRows(connection, tx, clinic, laneRecent, match.ReceivedLocal.Date, 0, key.DailyNo.ToString("D5", CultureInfo.InvariantCulture), False))
                    End If
                    ' Issued today but not visible here, so the explanation says it belongs to a
                    ' rejected sample or another section and must be linked by hand.
                    If hits.Count = 0 AndAlso issuedToday AndAlso missing.Length = 0 Then missing = "الرقم " & LabResultService.DailyCodeOf(match.ReceivedLocal.Date, key.DailyNo) & " لعينة مرفوضة أو لقسم مختبر آخر؛ لا يُربط بعينة يوم آخر. اربط الرسالة بالعينة الصحيحة يدويًا."
                    ' Exactly one hit is accepted; several hits stop matching at once, because
                    ' taking the newest could post results to the wrong patient.
                    If hits.Count = 1 Then
                        rows = hits
                    ElseIf hits.Count > 1 Then
                        match.Reason = "الرقم " & key.DailyNo.ToString(CultureInfo.InvariantCulture) & " يطابق أكثر من عينة (" & String.Join("، ", hits.Select(Function(row) S(row, "SampleCode"))) & ")؛ لا تُربط تلقائيًا. اربط الرسالة بالعينة الصحيحة من «ربط الرسالة بعينة» بالرقم الكامل."
                        match.Ambiguous = True
                        Return match
                    ElseIf missing.Length = 0 Then
                        ' Not issued today and not found: the reason names the local receipt day
                        ' and the full daily code, and the next candidate is still tried.
                        missing = "الرقم " & key.DailyNo.ToString(CultureInfo.InvariantCulture) & " لم يُسجَّل يوم " & match.ReceivedLocal.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " في القسم (" & LabResultService.DailyCodeOf(match.ReceivedLocal.Date, key.DailyNo) & ")؛ اربط الرسالة بالعينة الصحيحة يدويًا."
                    End If
                Case LabSampleKeyKind.RequestTube
                    ' A request tube matches by its sample code or by the tube code of its request.
                    Dim tubeCondition = "s.TubeIndex IS NOT NULL AND (" & LabResultService.SampleCodeColumn("s") &
                                        "=@code OR (s.DocumentType=" & 900001L & " AND " &
                                        LabResultService.RequestTubeCodeSql("s") & "=@code))"
                    rows = SpecimenRows(connection, tx, clinic, tubeCondition, Nothing, 0, key.Text, False)
                Case LabSampleKeyKind.Legacy
                    ' Legacy and free-text codes are limited to recent registrations when matching
                    ' automatically; manual linking searches every registration of the clinic.
                    rows = SpecimenRows(connection, tx, clinic, laneCondition, Nothing, 0, key.Text, Not manual)
                Case LabSampleKeyKind.Text
                    rows = SpecimenRows(connection, tx, clinic, "s.AccessionText=@code", Nothing, 0, key.Text, Not manual)
            End Select
            ' A request tube or full code that matches more than one tube is ambiguous.
            If rows IsNot Nothing AndAlso rows.Count > 1 AndAlso
               (key.Kind = LabSampleKeyKind.RequestTube OrElse key.FatoraID > 0) Then
                match.Reason = "رقم العينة يطابق أكثر من أنبوب؛ تحقق من الطلب واربط الرسالة بالعينة الصحيحة يدويًا."
                match.Ambiguous = True
                Return match
            End If
            ' Uses the newest row, because SpecimenRows orders by IDNumber descending.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                Dim row = rows(0)
                match.SpecimenID = N(row, "IDNumber")
                match.Code = S(row, "SampleCode")
                match.Kind = key.Kind
                match.SpecimenStatus = S(row, "SpecimenStatus")
                match.CreatedAt = If(row.IsNull("CreatedAt"), CType(Nothing, Date?), CDate(row("CreatedAt")))
                ' The patient label reads as the name followed by the file number in the current
                ' culture, for the link preview.
                match.Patient = S(row, "SickName") & " (ملف " & N(row, "SickNo").ToString(CultureInfo.CurrentCulture) & ")"
                Return match
            End If
        Next

        ' No candidate matched: Reason is the first explanation collected, or empty when no
        ' candidate left one.
        match.Reason = missing
        Return match
    End Function

    ''' <summary>
    ''' Not filtered by clinic, deletion or rejection, so a number taken that day by a rejected
    ''' specimen or another section's specimen still counts as issued.
    ''' </summary>
    Private Shared Function NumberIssued(connection As SqlConnection, tx As SqlTransaction, day As Date, dailyNo As Integer) As Boolean
        Using command = Cmd(connection, tx, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabSpecimen WHERE DailyDate=@day AND DailyNo=@no) THEN 1 ELSE 0 END")
            Add(command, "@day", SqlDbType.Date, day.Date)
            Add(command, "@no", SqlDbType.Int, dailyNo)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Returns a rejection text or "". The guard acts only when both times are known, the analyzer
    ''' time lies within 24 hours of receipt (so a badly set device clock skips it), and the
    ''' analysis is more than three hours older than the specimen's registration. Example:
    ''' registered 10:00, analyzed 06:30 and received 06:35 is rejected; analyzed 07:30 passes.
    ''' </summary>
    Private Shared Function DayNumberGuard(match As SpecimenMatch, analyzedAt As Date?) As String
        If Not analyzedAt.HasValue OrElse Not match.CreatedAt.HasValue Then Return ""
        If Math.Abs((analyzedAt.Value - match.ReceivedLocal).TotalHours) > 24 Then Return ""
        If analyzedAt.Value >= match.CreatedAt.Value.AddHours(-3) Then Return ""
        Return "وقت التحليل على الجهاز (" & analyzedAt.Value.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) &
               ") أقدم من تسجيل العينة " & match.Code & "؛ قد تكون نتيجة عينة سابقة بالرقم نفسه. اربط الرسالة يدويًا."
    End Function

    ''' <summary>
    ''' The automatic path only: MatchSpecimen without manual relaxations, then the day-number
    ''' guard. Manual linking in DescribeLinkTarget and Restage never runs the guard.
    ''' </summary>
    Private Shared Function AutoMatch(connection As SqlConnection, tx As SqlTransaction, clinic As Long,
                                      candidates As IEnumerable(Of String), message As LabHl7Message, messageId As Long) As SpecimenMatch
        Dim match = MatchSpecimen(connection, tx, clinic, candidates, messageId, False)

        ' A day number is rejected when the device analyzed the sample well before the matched specimen was
        ' registered: the result may belong to an earlier sample with the same number.
        If match.SpecimenID > 0 AndAlso match.Kind = LabSampleKeyKind.DayNumber Then
            Dim rejection = DayNumberGuard(match, If(message Is Nothing, CType(Nothing, Date?), message.AnalyzedAt()))
            If rejection.Length > 0 Then
                match.Reason = rejection
                ' Only the ID is cleared; Code stays set, so Stage still shows the matched sample
                ' code in its quarantine label.
                match.SpecimenID = 0
            End If
        End If
        Return match
    End Function

    ''' <summary>
    ''' The service that will receive a template field's value. Linked means the service is tied to
    ''' the specimen itself, Ambiguous that two untied services both claim the field, and SharedWith
    ''' lists other tied services with the same field.
    ''' </summary>
    Private NotInheritable Class FieldTarget
        Public ServiceID As Guid
        Public ServiceStatus As String = ""
        Public ServiceName As String = ""
        Public Field As LabFieldDefinition
        Public Linked As Boolean
        Public Ambiguous As Boolean
        Public ReadOnly SharedWith As New List(Of String)()
    End Class

    ''' <summary>
    ''' The analyzer catalog judges code, coding system and value type first; the family resolver
    ''' can then also rule a name out as non-result.
    ''' </summary>
    Private Shared Function IsNonResult(catalog As LabAnalyteResolver, observation As LabHl7Observation) As Boolean
        If LabAnalyzerCatalog.IsNonResultCode(observation.Code, observation.CodingSystem, observation.ValueType) Then Return True
        Return catalog IsNot Nothing AndAlso catalog.IsNonResultName.Invoke(observation.Name)
    End Function

    ''' <summary>
    ''' The first service to claim a field keeps it. Stage adds linked services before bill
    ''' services, so a linked service is never displaced. Two unlinked services marks the field
    ''' ambiguous; two linked services records the later one in SharedWith. A service whose template
    ''' cannot be resolved (InvalidOperationException) simply contributes no fields.
    ''' </summary>
    Private Shared Sub AddServiceTargets(connection As SqlConnection, tx As SqlTransaction, service As DataRow, linked As Boolean, targets As Dictionary(Of Long, FieldTarget))
        Dim serviceId = CType(service("MedicalServiceID"), Guid)
        Try
            For Each field In LabResultTemplates.ResolveTemplateForItem(connection, tx, N(service, "ItemID")).Fields
                If field.IDNumber <= 0 Then Continue For
                Dim current As FieldTarget = Nothing
                If targets.TryGetValue(field.IDNumber, current) Then
                    If Not linked AndAlso Not current.Linked AndAlso current.ServiceID <> serviceId Then current.Ambiguous = True
                    If linked AndAlso current.Linked AndAlso current.ServiceID <> serviceId Then current.SharedWith.Add(S(service, "ItemName"))
                Else
                    targets(field.IDNumber) = New FieldTarget() With {.ServiceID = serviceId, .ServiceStatus = S(service, "Status"), .ServiceName = S(service, "ItemName"), .Field = field, .Linked = linked}
                End If
            Next
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the analyzer's date only when it lies within 30 minutes of receipt; otherwise the
    ''' receipt date, and without a receipt time the analyzer date or today. Example: analyzed at
    ''' 23:50 and received at 00:10 the next day gives the analysis day, but an analysis three hours
    ''' earlier gives the receipt day.
    ''' </summary>
    Friend Shared Function TestDateFor(analyzedAt As Date?, receivedLocal As Date?) As Date
        Dim date_ As Date
        If receivedLocal.HasValue Then
            date_ = If(analyzedAt.HasValue AndAlso Math.Abs((analyzedAt.Value - receivedLocal.Value).TotalMinutes) <= 30,
                       analyzedAt.Value.Date, receivedLocal.Value.Date)
        Else
            date_ = If(analyzedAt.HasValue, analyzedAt.Value.Date, Date.Today)
        End If
        ' A test is never dated in the future.
        If date_ > Date.Today Then date_ = Date.Today
        Return date_
    End Function

    ''' <summary>
    ''' A unit counts as percent when it normalizes to "%", or when it is blank or "1" and the
    ''' catalog classes the code as Percent. The check is True only when the value then parses above
    ''' 100.
    ''' </summary>
    Private Shared Function IsPercentOverflow(value As String, unit As String, deviceCode As String) As Boolean
        Dim normalized = LabAnalyzerCatalog.NormalizeUnit(unit)
        Dim entry = LabAnalyzerCatalog.Find(deviceCode)
        Dim percentUnit = normalized = "%" OrElse
                          ((normalized.Length = 0 OrElse normalized = "1") AndAlso
                           entry IsNot Nothing AndAlso entry.UnitClass = "Percent")
        If Not percentUnit Then Return False

        Dim measured As Decimal
        Dim fraction As String = Nothing
        Return LabResultService.TryParseMeasuredValue(value, measured, fraction) AndAlso measured > 100D
    End Function

    ''' <summary>
    ''' Leaves the text untouched when it is blank, or when the factor is 1 and no decimals are set;
    ''' non-numeric text comes back trimmed. Examples: "&lt;0.5" with factor 18 and 1 decimal gives
    ''' "&lt;9.0"; "0.125" with factor 1 and 2 decimals gives "0.13"; "5.55" with factor 18.016 and
    ''' no decimals gives "99.9888".
    ''' </summary>
    Friend Shared Function ConvertValue(rawValue As String, factor As Decimal, decimals As Integer?) As String
        Dim value = If(rawValue, "").Trim()
        If value.Length = 0 OrElse (factor = 1D AndAlso Not decimals.HasValue) Then Return value
        Dim marker = ""
        ' Two-character markers are tested before their one-character prefixes, so ">=" is not
        ' split into ">" and "=".
        For Each currentMarker In {">=", "<=", ">", "<"}
            If value.StartsWith(currentMarker, StringComparison.Ordinal) Then
                marker = currentMarker
                value = value.Substring(currentMarker.Length).Trim()
                Exit For
            End If
        Next
        Dim number As Decimal
        ' Invariant culture with Float style means a comma decimal such as "1,5" fails to parse
        ' and is returned as sent.
        If Not Decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return If(rawValue, "").Trim()
        Dim converted = number * factor
        ' Only 0 to 6 places are honored; any other setting falls through to at most six
        ' significant decimals with trailing zeros dropped.
        If decimals.HasValue AndAlso decimals.Value >= 0 AndAlso decimals.Value <= 6 Then
            converted = Math.Round(converted, decimals.Value, MidpointRounding.AwayFromZero)
            Return marker & converted.ToString("F" & decimals.Value.ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        End If
        Return marker & converted.ToString("0.######", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Chooses the unit stored with a staged value. A converted value is already in the field's
    ''' configured unit; a missing device unit, or a catalog factor of exactly 1 between the two
    ''' units, also keeps the configured unit. A unit matching the field's options uses that option.
    ''' Otherwise addOption tells Stage to add the device's unit as a new option.
    ''' </summary>
    Private Shared Function ResolveTargetUnit(field As LabFieldDefinition, deviceUnit As String, unitText As String, factor As Decimal, unitChanged As Boolean, barcodeFamily As Boolean, entry As LabAnalyzerCode, ByRef addOption As Boolean) As String
        addOption = False
        Dim configured = If(field.UnitLabel, "")
        If factor <> 1D Then Return configured
        Dim incoming = (If(deviceUnit, "")).Trim()
        If incoming.Length = 0 Then Return configured

        If entry IsNot Nothing Then
            Dim entryFactor = LabAnalyzerCatalog.UnitFactor(entry, incoming, configured, Nothing)
            If entryFactor.HasValue AndAlso entryFactor.Value = 1D Then Return configured
        End If

        Dim matched = LabChemistryCatalog.MatchFieldUnit(configured, field.ConfigOptions, incoming)
        If matched IsNot Nothing Then Return matched

        ' On other instruments, an unchanged unit against a blank or "1" field unit keeps the
        ' field unit rather than adding options for dimensionless results.
        If Not barcodeFamily AndAlso Not unitChanged AndAlso (configured.Trim().Length = 0 OrElse configured.Trim() = "1") Then Return configured

        addOption = True
        ' The catalog spelling wins over the raw device text, clipped to the 50-character unit
        ' column.
        Return Clip(If(String.IsNullOrWhiteSpace(unitText), incoming, unitText.Trim()), 50)
    End Function

    ''' <summary>
    ''' Records the unit the device now sends for one code-to-field mapping; with resetFactor the
    ''' factor returns to 1 and the decimals are replaced, since the old factor belonged to the old
    ''' unit.
    ''' </summary>
    Private Shared Sub UpdateCodeMapUnit(connection As SqlConnection, tx As SqlTransaction, instrumentId As Long, deviceCode As String, fieldId As Long,
                                         deviceUnit As String, resetFactor As Boolean, decimals As Integer?)
        Using command = Cmd(connection, tx, "UPDATE dbo.TblLabDeviceCodeMap SET DeviceUnit=@unit,UnitFactor=CASE WHEN @reset=1 THEN 1 ELSE UnitFactor END,DecimalPlaces=CASE WHEN @reset=1 THEN @decimals ELSE DecimalPlaces END WHERE InstrumentID=@instrument AND DeviceCode=@code AND TemplateFieldID=@field AND Del=0")
            Add(command, "@unit", SqlDbType.NVarChar, DbText(deviceUnit, 50), 50)
            Add(command, "@reset", SqlDbType.Bit, resetFactor)
            Add(command, "@decimals", SqlDbType.Int, If(decimals.HasValue, CObj(decimals.Value), DBNull.Value))
            Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
            Add(command, "@code", SqlDbType.NVarChar, Clip(deviceCode, 100), 100)
            Add(command, "@field", SqlDbType.BigInt, fieldId)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 for no current report, 1 for a current report without live approvals, and 2 when
    ''' the newest current report has an unrevoked report or line approval.
    ''' </summary>
    Private Shared Function SavedResultState(connection As SqlConnection, tx As SqlTransaction, serviceId As Guid) As Integer
        Using command = Cmd(connection, tx, "SELECT ISNULL((SELECT TOP(1) CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultApproval a WHERE a.ReportID=r.IDNumber AND a.RevokedAt IS NULL AND a.Del=0) OR EXISTS(SELECT 1 FROM dbo.TblLabResultLineApproval l WHERE l.ReportID=r.IDNumber AND l.RevokedAt IS NULL AND l.Del=0) THEN 2 ELSE 1 END FROM dbo.TblLabResultReport r WHERE r.MedicalServiceID=@service AND r.ReportStatus=N'Current' ORDER BY r.IDNumber DESC),0)")
            Add(command, "@service", SqlDbType.UniqueIdentifier, serviceId)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' True when another code of this message already holds a Pending or Applied row for the same
    ''' service and field, which decides first-code-wins when only some codes are restaged.
    ''' </summary>
    Private Shared Function OtherCodeDelivered(connection As SqlConnection, tx As SqlTransaction, messageId As Long, serviceId As Guid, fieldId As Long,
                                               deviceCode As String) As Boolean
        Using command = Cmd(connection, tx, "SELECT COUNT(*) FROM dbo.TblLabDeviceResult WHERE MessageID=@message AND MedicalServiceID=@service AND TemplateFieldID=@field AND Status IN (N'Pending',N'Applied') AND DeviceCode<>@code")
            Add(command, "@message", SqlDbType.BigInt, messageId)
            Add(command, "@service", SqlDbType.UniqueIdentifier, serviceId)
            Add(command, "@field", SqlDbType.BigInt, fieldId)
            Add(command, "@code", SqlDbType.NVarChar, Clip(deviceCode, 100), 100)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
        End Using
    End Function

    ''' <summary>
    ''' Writes one device result row. A specimen of 0 or less and a missing or non-positive field
    ''' are stored as NULL, and every text is clipped to its column width.
    ''' </summary>
    Private Shared Sub InsertResult(connection As SqlConnection, tx As SqlTransaction, messageId As Long, instrumentId As Long, specimenId As Long,
                                    serviceId As Guid?, fieldId As Long?, fieldKey As String, observation As LabHl7Observation, convertedValue As String,
                                    targetUnit As String, analyzedAt As Date?, status As String, reason As String)
        Using command = Cmd(connection, tx, "INSERT dbo.TblLabDeviceResult(MessageID,InstrumentID,SpecimenID,MedicalServiceID,TemplateFieldID,FieldKey,DeviceCode,DeviceName,RawValue,RawUnit,ConvertedValue,TargetUnit,ReferenceText,FlagText,AnalyzedAt,Status,StatusReason) VALUES(@message,@instrument,@specimen,@service,@field,@key,@code,@name,@raw,@rawUnit,@converted,@unit,@reference,@flag,@analyzed,@status,@reason)")
            Add(command, "@message", SqlDbType.BigInt, messageId)
            Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
            Add(command, "@specimen", SqlDbType.BigInt, If(specimenId > 0, CObj(specimenId), DBNull.Value))
            Add(command, "@service", SqlDbType.UniqueIdentifier, If(serviceId.HasValue, CObj(serviceId.Value), DBNull.Value))
            Add(command, "@field", SqlDbType.BigInt, If(fieldId.HasValue AndAlso fieldId.Value > 0, CObj(fieldId.Value), DBNull.Value))
            Add(command, "@key", SqlDbType.NVarChar, DbText(fieldKey, 50), 50)
            Add(command, "@code", SqlDbType.NVarChar, Clip(observation.Code, 100), 100)
            Add(command, "@name", SqlDbType.NVarChar, DbText(observation.Name, 200), 200)
            Add(command, "@raw", SqlDbType.NVarChar, DbText(observation.Value, 200), 200)
            Add(command, "@rawUnit", SqlDbType.NVarChar, DbText(observation.Unit, 50), 50)
            Add(command, "@converted", SqlDbType.NVarChar, DbText(convertedValue, 200), 200)
            Add(command, "@unit", SqlDbType.NVarChar, DbText(targetUnit, 50), 50)
            Add(command, "@reference", SqlDbType.NVarChar, DbText(observation.ReferenceRange, 200), 200)
            Add(command, "@flag", SqlDbType.NVarChar, DbText(observation.Flags, 50), 50)
            Add(command, "@analyzed", SqlDbType.DateTime2, If(analyzedAt.HasValue, CObj(analyzedAt.Value), DBNull.Value))
            Add(command, "@status", SqlDbType.NVarChar, status, 20)
            Add(command, "@reason", SqlDbType.NVarChar, DbText(reason, 300), 300)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' One non-deleted code map row of the instrument; TemplateFieldID 0 means the code is known
    ''' but unmapped. A code may have several rows, which lets one observation feed several fields.
    ''' </summary>
    Private NotInheritable Class CodeMap
        Public TemplateFieldID As Long
        Public UnitFactor As Decimal = 1D
        Public DecimalPlaces As Integer?
        Public IsActive As Boolean
        Public DeviceUnit As String = ""
        Public DeviceName As String = ""
    End Class

    ''' <summary>
    ''' Pairs an observation with one active map and the field target it reached. The whole plan is
    ''' built before any status is chosen, so fields claimed by more than one code can be found
    ''' across the entire message.
    ''' </summary>
    Private NotInheritable Class StagePlan
        Public Observation As LabHl7Observation
        Public Map As CodeMap
        Public Target As FieldTarget
    End Class

    ''' <summary>
    ''' Does its work inside the caller's transaction; callers are Receive, RestageCore and
    ''' RestageCodes. forcedSpecimenId above 0 skips automatic matching and its guard. With
    ''' onlyCodes set, only those codes are staged and the status comes from RerateMessage. The
    ''' returned message status is Parsed, Quarantine or Ignored, or whatever RerateMessage reports.
    ''' </summary>
    Friend Shared Function Stage(connection As SqlConnection, tx As SqlTransaction, instrument As DataRow, messageId As Long, message As LabHl7Message,
                                 forcedSpecimenId As Long, notification As LabDeviceReceivedEventArgs,
                                 Optional user As Long = 0, Optional onlyCodes As ICollection(Of String) = Nothing) As String
        Dim instrumentId = N(instrument, "IDNumber")
        Dim clinic = N(instrument, "EiadaNo")
        Dim barcodeFamily = IsBarcodeFamily(instrument)
        Dim catalog = LabAnalyteResolver.ForFamily(LabAnalyzerFamily.OfRow(instrument))
        Dim analyzedAt = message.AnalyzedAt()
        ' Encapsulated observations and empty values never produce rows.
        Dim observations = message.Observations.Where(Function(o) Not o.IsEncapsulated AndAlso o.Value.Length > 0).ToList()

        ' Restaging a set of codes handles only those codes.
        If onlyCodes IsNot Nothing Then observations = observations.Where(Function(o) onlyCodes.Contains(o.Code)).ToList()

        ' Seen-code registry: every code the instrument sends is recorded with its name and unit.
        For Each observation In observations.GroupBy(Function(o) o.Code, StringComparer.OrdinalIgnoreCase)
            ' Codes are grouped case-insensitively, and the first observation of each group
            ' supplies the name and unit recorded for it.
            Dim row = observation.First()
            ' The lock prevents duplicate map rows when two messages bring a new code at once. A
            ' stored name is kept unless blank; a stored unit is filled only while the code is
            ' unmapped and has none. Because this runs before the maps are loaded below, a new
            ' code is already present there with TemplateFieldID 0.
            Using command = Cmd(connection, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceCodeMap WITH(UPDLOCK,HOLDLOCK) WHERE InstrumentID=@instrument AND DeviceCode=@code AND Del=0) INSERT dbo.TblLabDeviceCodeMap(InstrumentID,DeviceCode,DeviceName,DeviceUnit,IsActive,LastSeenAt,SaveDate,SaveTime,Del) VALUES(@instrument,@code,@name,@unit,@active,SYSUTCDATETIME(),CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0) ELSE UPDATE dbo.TblLabDeviceCodeMap SET LastSeenAt=SYSUTCDATETIME(),DeviceName=CASE WHEN ISNULL(DeviceName,N'')=N'' THEN @name ELSE DeviceName END,DeviceUnit=CASE WHEN ISNULL(DeviceUnit,N'')=N'' AND TemplateFieldID IS NULL THEN @unit ELSE DeviceUnit END WHERE InstrumentID=@instrument AND DeviceCode=@code AND Del=0")
                Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
                Add(command, "@code", SqlDbType.NVarChar, Clip(row.Code, 100), 100)
                Add(command, "@name", SqlDbType.NVarChar, DbText(row.Name, 200), 200)
                Add(command, "@unit", SqlDbType.NVarChar, DbText(row.Unit, 50), 50)
                Add(command, "@active", SqlDbType.Bit, Not IsNonResult(catalog, row))
                command.ExecuteNonQuery()
            End Using
        Next

        ' Measurements are the observations that are not non-result codes.
        Dim measurements = observations.Where(Function(o) Not IsNonResult(catalog, o)).ToList()
        ' Non-result observations that are not device settings form the settings list; device
        ' settings fall in neither list and get no row at all.
        Dim settings = observations.Where(Function(o) Not o.IsDeviceSetting AndAlso IsNonResult(catalog, o)).ToList()

        Dim correlationDays = ""
        Dim missing = ""
        Dim specimenId = forcedSpecimenId
        ' Candidates are computed even when a specimen is forced, because the label and the
        ' barcode check below use them.
        Dim candidates = AutoMatchCandidates(instrument, message)
        If specimenId <= 0 Then
            Dim matched = AutoMatch(connection, tx, clinic, candidates, message, messageId)
            specimenId = matched.SpecimenID
            correlationDays = matched.Code
            missing = matched.Reason
        End If
        ' The notification carries the specimen, or 0 when none matched.
        If notification IsNot Nothing Then notification.SpecimenID = specimenId
        ' The label prefers the matched sample code and falls back to the first candidate; it can
        ' be Nothing when there are no candidates.
        Dim codeLabel = If(correlationDays.Length > 0, correlationDays, candidates.FirstOrDefault())

        If specimenId <= 0 Then
            If barcodeFamily AndAlso candidates.Count = 0 Then
                ' Without the specimen's barcode a barcode instrument's result is never matched automatically; the
                ' device's order number and position are only shown to help the operator link it.
                Dim deviceOrder = (If(message.FillerOrderNumber, "")).Trim()
                Dim position = (If(message.SamplePosition, "")).Trim()
                Dim reason = "لم يقرأ الجهاز باركود ملصق سيلا لهذه العينة (رقمها على الجهاز: " & If(deviceOrder.Length > 0, deviceOrder, "بلا رقم") &
                             If(position.Length > 0, "، الموضع: " & position, "") & ")؛ لا تُربط تلقائيًا. اربطها بالعينة الصحيحة من «ربط الرسالة بعينة»."
                ' These rows have no specimen, so ReprocessForCodes never picks them and
                ' RestageCodes answers NoSpecimen; only a manual link can move them on.
                For Each observation In measurements
                    InsertResult(connection, tx, messageId, instrumentId, 0, Nothing, Nothing, Nothing, observation, observation.Value, Nothing, analyzedAt, "Quarantine", reason)
                Next
                SetMessageStatus(connection, tx, messageId, "Quarantine", Nothing, "وصلت النتائج بلا باركود عينة سيلا؛ تحتاج ربطًا يدويًا بالعينة.")
                Return "Quarantine"
            End If

            ' The matcher's own explanation is preferred; otherwise a generic text names the
            ' look-back window and the label, or a "no number" text.
            Dim quarantineReason = If(missing.Length > 0, missing, "لا توجد عينة بهذا الرقم سُجلت في القسم خلال آخر " & AutoMatchDays.ToString(CultureInfo.InvariantCulture) & " أيام: " & If(codeLabel, "بلا رقم"))
            For Each observation In measurements
                InsertResult(connection, tx, messageId, instrumentId, 0, Nothing, Nothing, Nothing, observation, observation.Value, Nothing, analyzedAt, "Quarantine", quarantineReason)
            Next
            ' The message keeps the label as its SampleID so the inbox shows which code failed;
            ' ErrorText is clipped to its 500 characters.
            SetMessageStatus(connection, tx, messageId, "Quarantine", codeLabel, If(missing.Length > 0, Clip(missing, 500), "لا توجد عينة مطابقة لرقم العينة."))
            Return "Quarantine"
        End If

        ' Field targets are keyed by template field ID, which is what the code maps point at.
        Dim targets As New Dictionary(Of Long, FieldTarget)()
        Dim linkedServiceIds As New List(Of Guid)()
        ' Services tied to the specimen, cancelled ones excepted, in IDNumber order, so an earlier
        ' service keeps a field shared with a later one.
        Using command = Cmd(connection, tx,
                            "SELECT e.MedicalServiceID,e.ItemID,e.Status,e.ItemName FROM dbo.TblLabSpecimenService link" &
                            " JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=link.MedicalServiceID" &
                            " WHERE link.SpecimenID=@specimen AND ISNULL(link.Del,0)=0 AND e.Status<>N'Cancelled' ORDER BY e.IDNumber")
            Add(command, "@specimen", SqlDbType.BigInt, specimenId)
            For Each service In ReadTable(command).Rows.Cast(Of DataRow)()
                linkedServiceIds.Add(CType(service("MedicalServiceID"), Guid))
                AddServiceTargets(connection, tx, service, True, targets)
            Next
        End Using

        ' Open services of the specimen's bill that have no tube of their own and were requested within a day of
        ' the specimen also take its values, unless the bill is being published or a draft report of the service
        ' belongs to another specimen.
        Using command = Cmd(connection, tx,
                            "SELECT e.MedicalServiceID,e.ItemID,e.Status,e.ItemName FROM dbo.TblLabSpecimen s" &
                            " JOIN dbo.TblMedicalServiceExecution e ON e.FatoraID=s.FatoraID AND e.DocumentType=s.DocumentType AND e.SickNo=s.SickNo AND e.EiadaNo=s.EiadaNo" &
                            " JOIN dbo.TblMedicalServiceInvoiceState p ON p.FatoraID=e.FatoraID AND p.DocumentType=e.DocumentType AND p.IsPublishing=0" &
                            " WHERE s.IDNumber=@specimen AND e.Status IN (N'Pending',N'InProgress')" &
                            " AND ABS(DATEDIFF(day,CONVERT(date,e.RequestedDate),ISNULL(s.SaveDate,CONVERT(date,e.RequestedDate))))<=1" &
                            " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService l JOIN dbo.TblLabSpecimen x ON x.IDNumber=l.SpecimenID" &
                            " WHERE l.MedicalServiceID=e.MedicalServiceID AND ISNULL(l.Del,0)=0 AND ISNULL(x.Del,0)=0 AND x.SpecimenStatus<>N'Rejected')" &
                            " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabResultReport r WHERE r.MedicalServiceID=e.MedicalServiceID AND r.ReportStatus=N'Draft' AND r.SpecimenID<>s.IDNumber)" &
                            " ORDER BY e.IDNumber")
            Add(command, "@specimen", SqlDbType.BigInt, specimenId)
            ' Unlinked bill services come second so they can never displace a linked target. The
            ' date test allows one day either way, so a test requested one day and sampled the
            ' next still qualifies.
            For Each service In ReadTable(command).Rows.Cast(Of DataRow)()
                AddServiceTargets(connection, tx, service, False, targets)
            Next
        End Using

        ' Maps each field of a bill service held by another live tube to an explanation naming
        ' that test and tube; the first service seen per field supplies the text, used when a
        ' value finds no target here.
        Dim otherLaneTests As New Dictionary(Of Long, String)()
        Using command = Cmd(connection, tx,
                            "SELECT DISTINCT e.ItemID,e.ItemName," & LabResultService.SampleCodeColumn("x") & " SampleCode FROM dbo.TblLabSpecimen s" &
                            " JOIN dbo.TblMedicalServiceExecution e ON e.FatoraID=s.FatoraID AND e.DocumentType=s.DocumentType AND e.SickNo=s.SickNo AND e.EiadaNo=s.EiadaNo" &
                            " JOIN dbo.TblLabSpecimenService l ON l.MedicalServiceID=e.MedicalServiceID AND ISNULL(l.Del,0)=0" &
                            " JOIN dbo.TblLabSpecimen x ON x.IDNumber=l.SpecimenID AND ISNULL(x.Del,0)=0 AND x.SpecimenStatus<>N'Rejected' AND x.IDNumber<>s.IDNumber" &
                            " WHERE s.IDNumber=@specimen AND e.Status<>N'Cancelled'" &
                            " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService k WHERE k.MedicalServiceID=e.MedicalServiceID AND k.SpecimenID=s.IDNumber AND ISNULL(k.Del,0)=0)")
            Add(command, "@specimen", SqlDbType.BigInt, specimenId)
            For Each service In ReadTable(command).Rows.Cast(Of DataRow)()
                ' A service whose template cannot be resolved adds no explanations instead of
                ' aborting the whole stage.
                Try
                    For Each field In LabResultTemplates.ResolveTemplateForItem(connection, tx, N(service, "ItemID")).Fields
                        If field.IDNumber > 0 AndAlso Not otherLaneTests.ContainsKey(field.IDNumber) Then
                            otherLaneTests(field.IDNumber) = "التحليل «" & S(service, "ItemName") & "» على أنبوب آخر " &
                                S(service, "SampleCode") & "؛ أعد المعالجة بذلك الرقم أو انقل التحليل من نافذة الأنابيب."
                        End If
                    Next
                Catch ex As InvalidOperationException
                End Try
            Next
        End Using

        ' Case-insensitive on device code, matching the registry grouping above. All non-deleted
        ' rows are loaded, unmapped and inactive ones included, since the branches below tell
        ' those cases apart.
        Dim codeMaps As New Dictionary(Of String, List(Of CodeMap))(StringComparer.OrdinalIgnoreCase)
        Using command = Cmd(connection, tx, "SELECT DeviceCode,ISNULL(TemplateFieldID,0) TemplateFieldID,ISNULL(UnitFactor,1) UnitFactor,DecimalPlaces,IsActive,ISNULL(DeviceUnit,N'') DeviceUnit,ISNULL(DeviceName,N'') DeviceName FROM dbo.TblLabDeviceCodeMap WHERE InstrumentID=@instrument AND Del=0")
            Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
            For Each row In ReadTable(command).Rows.Cast(Of DataRow)()
                Dim list As List(Of CodeMap) = Nothing
                If Not codeMaps.TryGetValue(S(row, "DeviceCode"), list) Then
                    list = New List(Of CodeMap)()
                    codeMaps(S(row, "DeviceCode")) = list
                End If
                ' A NULL factor reads as 1, and NULL decimal places stay Nothing so ConvertValue
                ' applies no rounding.
                list.Add(New CodeMap() With {.TemplateFieldID = N(row, "TemplateFieldID"), .UnitFactor = Convert.ToDecimal(row("UnitFactor"), CultureInfo.InvariantCulture),
                                             .DecimalPlaces = If(row.IsNull("DecimalPlaces"), CType(Nothing, Integer?), Convert.ToInt32(row("DecimalPlaces"), CultureInfo.InvariantCulture)),
                                             .IsActive = Convert.ToBoolean(row("IsActive"), CultureInfo.InvariantCulture), .DeviceUnit = S(row, "DeviceUnit"), .DeviceName = S(row, "DeviceName")})
            Next
        End Using

        For Each observation In settings
            Dim maps As List(Of CodeMap) = Nothing
            ' A chart or alarm code gets an explanatory Ignored row only when it is actively
            ' mapped to a field, so the operator sees why that field stayed empty; otherwise it is
            ' only registered.
            If codeMaps.TryGetValue(observation.Code, maps) AndAlso maps.Any(Function(m) m.IsActive AndAlso m.TemplateFieldID > 0) Then
                InsertResult(connection, tx, messageId, instrumentId, specimenId, Nothing, Nothing, Nothing, observation, observation.Value, Nothing, analyzedAt, "Ignored", "كود رسم بياني أو تنبيه من الجهاز وليس نتيجة؛ لا يُرحَّل إلى المريض: " & observation.Code)
            End If
        Next

        Dim applied = 0
        Dim quarantined = 0
        Dim unrequested = 0
        Dim superseded = 0
        Dim plan As New List(Of StagePlan)
        For Each observation In measurements
            Dim maps As List(Of CodeMap) = Nothing
            codeMaps.TryGetValue(observation.Code, maps)
            ' Every map row of the code is switched off, so the value is Ignored and counted in no
            ' total.
            If maps IsNot Nothing AndAlso maps.Count > 0 AndAlso Not maps.Any(Function(m) m.IsActive) Then
                InsertResult(connection, tx, messageId, instrumentId, specimenId, Nothing, Nothing, Nothing, observation, observation.Value, Nothing, analyzedAt, "Ignored", "الكود معطّل في أكواد الجهاز: " & observation.Code)
                Continue For
            End If
            ' Maps switched off, or still without a field, do not count as targets.
            Dim active = If(maps Is Nothing, New List(Of CodeMap)(), maps.Where(Function(m) m.IsActive AndAlso m.TemplateFieldID > 0).ToList())
            ' A value whose code reaches no field waits in quarantine until the code is mapped;
            ' ReprocessForCodes then restages it.
            If active.Count = 0 Then
                InsertResult(connection, tx, messageId, instrumentId, specimenId, Nothing, Nothing, Nothing, observation, observation.Value, Nothing, analyzedAt, "Quarantine", "كود الجهاز غير مربوط بحقل تحليل: " & observation.Code)
                quarantined += 1
                Continue For
            End If

            Dim linkedTarget As Boolean = False
            ' Each active map whose field has a target adds one plan row, so one observation can
            ' fill several fields.
            For Each map In active
                Dim target As FieldTarget = Nothing
                If targets.TryGetValue(map.TemplateFieldID, target) Then
                    linkedTarget = True
                    plan.Add(New StagePlan() With {.Observation = observation, .Map = map, .Target = target})
                End If
            Next
            ' Mapped but no target on this specimen: the value becomes Unrequested. The reason
            ' prefers the other-tube explanation, then the barcode-instrument text, then a generic
            ' pointer to the code mapping.
            If Not linkedTarget Then
                Dim observedName As String = Nothing
                For Each map In active
                    If otherLaneTests.TryGetValue(map.TemplateFieldID, observedName) Then Exit For
                Next
                ' On a barcode instrument an analyte that was not ordered gets a plain explanation.
                If observedName Is Nothing AndAlso barcodeFamily Then
                    observedName = "«" & If(observation.Name.Length > 0, observation.Name, observation.Code) & "» لم يُطلب لهذا المريض في سيلا؛ إن كان مطلوبًا أضفه للطلب ثم «إعادة معالجة»، وإلا تجاهله."
                End If
                InsertResult(connection, tx, messageId, instrumentId, specimenId, Nothing, Nothing, Nothing, observation, observation.Value, Nothing, analyzedAt, "Unrequested", If(observedName, "الكود مربوط بحقل من قالب غير مطلوب في هذا الطلب؛ راجع ربط الكود بقالب الجهاز."))
                unrequested += 1
            End If
        Next

        ' A field settles at most one code per message: the first code wins on every restage; the contested
        ' codes are recorded.
        Dim contested As New Dictionary(Of Long, String)()
        ' A field reached by two or more distinct codes (compared case-insensitively) is
        ' contested, and the list of those codes goes into notes and reasons.
        For Each fieldGroup In plan.GroupBy(Function(p) p.Target.Field.IDNumber)
            Dim labels = fieldGroup.Select(Function(p) p.Observation.Code).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
            If labels.Count > 1 Then contested(fieldGroup.Key) = String.Join("، ", labels)
        Next

        ' Records which code first took each contested field, in plan order, which follows
        ' measurement order and then map order.
        Dim stagedByField As New Dictionary(Of Long, String)()
        ' Caches SavedResultState per completed service so the query runs once per service.
        Dim resultedService As New Dictionary(Of Guid, Integer)()
        For Each row In plan
            Dim target = row.Target
            Dim observation = row.Observation
            Dim status = "Pending"
            Dim reason As String = Nothing
            Dim contestedCodes As String = Nothing

            Dim rawUnit = Clip((If(observation.Unit, "")).Trim(), 50)
            Dim printedUnit = (If(row.Map.DeviceUnit, "")).Trim()
            ' Both units must be known and differ by the catalog's rules; a map without a recorded
            ' unit never counts as a change.
            Dim unitChanged = printedUnit.Length > 0 AndAlso rawUnit.Length > 0 AndAlso Not LabAnalyzerCatalog.SameUnit(printedUnit, rawUnit)
            Dim analyteEntry As LabChemistryAnalyte = Nothing
            ' Analyte facts, which feed decimals and unit spellings, are looked up only for
            ' barcode-family instruments.
            If barcodeFamily AndAlso catalog IsNot Nothing AndAlso catalog.Resolve IsNot Nothing Then analyteEntry = catalog.Resolve.Invoke(observation.Name)
            Dim factor = row.Map.UnitFactor
            Dim decimals = row.Map.DecimalPlaces
            ' The stored factor belonged to the old unit, so the value is kept as sent and rounded
            ' by the catalog's decimals for the new unit.
            If unitChanged Then
                factor = 1D
                decimals = LabChemistryCatalog.DecimalsFor(analyteEntry, rawUnit)
            End If
            Dim converted = ConvertValue(observation.Value, factor, decimals)
            Dim resultUnit = rawUnit
            ' The catalog's spelling of the raw unit, when it knows one, becomes the unit shown
            ' for the result.
            Dim allowed = If(rawUnit.Length = 0, Nothing, LabChemistryCatalog.AllowedUnit(analyteEntry, rawUnit))
            If Not String.IsNullOrEmpty(allowed) Then resultUnit = allowed
            ' The analyzer catalog entry, which can declare two units equivalent, is used only for
            ' other instruments.
            Dim analyzerEntry As LabAnalyzerCode = If(barcodeFamily, Nothing, LabAnalyzerCatalog.Find(observation.Code))
            Dim unitNeedsOption = False
            Dim targetUnit = ResolveTargetUnit(target.Field, rawUnit, resultUnit, factor, unitChanged, barcodeFamily, analyzerEntry, unitNeedsOption)
            Dim percentOverflow = False
            ' A converted percent above 100 shows a wrong factor. Example: factor 100 applied to
            ' 45 with unit "%" gives 4500, so the raw 45 is kept, the unit is resolved again with
            ' factor 1, and a note is added.
            If factor <> 1D AndAlso IsPercentOverflow(converted, targetUnit, observation.Code) Then
                factor = 1D
                converted = ConvertValue(observation.Value, 1D, Nothing)
                targetUnit = ResolveTargetUnit(target.Field, rawUnit, resultUnit, factor, unitChanged, barcodeFamily, analyzerEntry, unitNeedsOption)
                percentOverflow = True
            End If

            ' Only barcode-family instruments compare the device's channel name with the one
            ' recorded on the map.
            Dim nameChanged = barcodeFamily AndAlso ChannelNameChanged(catalog, row.Map.DeviceName, observation.Name)
            Dim savedState = 0
            ' The saved state matters only for completed services.
            If target.ServiceStatus = "Completed" AndAlso Not resultedService.TryGetValue(target.ServiceID, savedState) Then
                savedState = SavedResultState(connection, tx, target.ServiceID)
                resultedService(target.ServiceID) = savedState
            End If
            Dim firstCode As String = Nothing
            ' Statuses are chosen in this order: a later code on a contested field; when restaging
            ' codes, a field already delivered by another code; an ambiguous target; a completed
            ' service with an approved report, or with no current report; a newer message already
            ' holding the field. Anything else stays Pending, including a completed service whose
            ' current report is unapproved (state 1).
            If contested.TryGetValue(target.Field.IDNumber, contestedCodes) AndAlso
               stagedByField.TryGetValue(target.Field.IDNumber, firstCode) AndAlso
               Not String.Equals(firstCode, observation.Code, StringComparison.OrdinalIgnoreCase) Then
                ' Another code of this message already took the field.
                status = "Superseded"
                reason = ContestedLaterReason
            ElseIf onlyCodes IsNot Nothing AndAlso
                   OtherCodeDelivered(connection, tx, messageId, target.ServiceID, target.Field.IDNumber, observation.Code) Then
                ' When restaging codes, another code of this message has already delivered the field.
                status = "Superseded"
                reason = ContestedLaterReason
            ElseIf target.Ambiguous Then
                status = "Unrequested"
                reason = "الحقل «" & target.Field.FieldLabel & "» في أكثر من تحليل بلا أنبوب في هذا الطلب؛ حدد الأنبوب من نافذة الأنابيب ثم أعد المعالجة."
            ElseIf target.ServiceStatus = "Completed" AndAlso savedState = 2 Then
                ' A verified result is never changed by the device; the new value waits for review.
                status = "Quarantine"
                reason = "النتيجة مصادقة؛ قيمة جديدة من الجهاز تنتظر قرارك في وارد الجهاز."
            ElseIf target.ServiceStatus = "Completed" AndAlso savedState = 0 Then
                status = "Quarantine"
                reason = "النتيجة محفوظة مسبقًا لهذا التحليل؛ راجعها قبل أي تصحيح."
            Else
                ' A Pending or Applied value for this service and field from a higher message ID
                ' means this older value is superseded.
                Using command = Cmd(connection, tx, "SELECT COUNT(*) FROM dbo.TblLabDeviceResult WHERE MedicalServiceID=@service AND TemplateFieldID=@field AND Status IN (N'Pending',N'Applied') AND MessageID>@message")
                    Add(command, "@service", SqlDbType.UniqueIdentifier, target.ServiceID)
                    Add(command, "@field", SqlDbType.BigInt, target.Field.IDNumber)
                    Add(command, "@message", SqlDbType.BigInt, messageId)
                    If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 Then
                        status = "Superseded"
                        reason = "توجد قيمة أحدث لهذا الحقل من رسالة لاحقة."
                    End If
                End Using
            End If
            ' The first plan row on a contested field claims it whatever its status, so later
            ' codes lose even when the first code was held back.
            If contestedCodes IsNot Nothing AndAlso firstCode Is Nothing Then stagedByField(target.Field.IDNumber) = observation.Code

            ' Only Pending values update the code map, add unit options, supersede older values
            ' and count toward the Parsed status.
            If status = "Pending" Then
                ' The code map follows the unit the device now sends.
                If unitChanged Then
                    ' The in-memory map is updated as well, so another plan row using the same map
                    ' sees the new unit and factor and does not detect the change again.
                    UpdateCodeMapUnit(connection, tx, instrumentId, observation.Code, row.Map.TemplateFieldID, rawUnit, True, decimals)
                    row.Map.DeviceUnit = rawUnit
                    row.Map.UnitFactor = 1D
                    row.Map.DecimalPlaces = decimals
                ElseIf printedUnit.Length = 0 AndAlso rawUnit.Length > 0 Then
                    UpdateCodeMapUnit(connection, tx, instrumentId, observation.Code, row.Map.TemplateFieldID, rawUnit, False, Nothing)
                    row.Map.DeviceUnit = rawUnit
                End If
                ' A new unit becomes an option of a numeric field; otherwise the field's own unit stays.
                If unitNeedsOption Then
                    Dim optionAdded = False
                    If target.Field.FieldKind = "Numeric" Then
                        Try
                            LabTemplateSettingsService.AddUnitOptionInTransaction(connection, tx, target.Field.IDNumber, targetUnit, user)
                            optionAdded = True
                        Catch ex As InvalidOperationException
                        Catch ex As ArgumentException
                        End Try
                    End If
                    If Not optionAdded Then targetUnit = target.Field.UnitLabel
                End If

                Dim notes As New List(Of String)
                If contestedCodes IsNot Nothing Then notes.Add("أكثر من كود مربوط بالحقل نفسه: " & contestedCodes & "؛ أُخذت قيمة الكود الأول.")
                If nameChanged Then notes.Add("اسم التحليل على الجهاز لهذا الرقم تغيّر («" & row.Map.DeviceName & "» ← «" & observation.Name & "»)؛ تأكد أن القيمة للتحليل الصحيح.")
                If percentOverflow Then notes.Add("القيمة كما أرسلها الجهاز؛ معامل التحويل المسجل أعطى نسبة أكبر من 100.")
                If target.ServiceStatus = "Completed" Then notes.Add("قيمة جديدة من الجهاز لنتيجة محفوظة؛ احفظ الطلب لتُسجَّل.")
                ' Notes are joined into the row's reason; with no notes the reason stays Nothing.
                If notes.Count > 0 Then reason = String.Join(" ", notes)
                ' Older Pending values of the same service and field are superseded with
                ' ResolvedBy left NULL, the mark that later re-rating and ApplyInTransaction treat
                ' as automatic supersession.
                Using command = Cmd(connection, tx, "UPDATE dbo.TblLabDeviceResult SET Status=N'Superseded',ResolvedAt=SYSUTCDATETIME() WHERE MedicalServiceID=@service AND TemplateFieldID=@field AND Status=N'Pending' AND MessageID<@message")
                    Add(command, "@service", SqlDbType.UniqueIdentifier, target.ServiceID)
                    Add(command, "@field", SqlDbType.BigInt, target.Field.IDNumber)
                    Add(command, "@message", SqlDbType.BigInt, messageId)
                    command.ExecuteNonQuery()
                End Using
                applied += 1
                ' Services that received a Pending value are added to the notification, after the
                ' linked services listed earlier.
                If Not linkedServiceIds.Contains(target.ServiceID) Then linkedServiceIds.Add(target.ServiceID)
            ElseIf status = "Quarantine" Then
                quarantined += 1
            ElseIf status = "Unrequested" Then
                unrequested += 1
            ElseIf status = "Superseded" Then
                superseded += 1
            End If
            ' Every plan row is stored with its converted value and target unit, whatever its
            ' status, so the inbox shows exactly what would have been posted.
            InsertResult(connection, tx, messageId, instrumentId, specimenId, target.ServiceID, target.Field.IDNumber, target.Field.FieldKey, observation, converted, targetUnit, analyzedAt, status, reason)
            ' On barcode instruments, each other linked service sharing the field gets an
            ' Unrequested copy of a Pending value, telling the operator to enter it by hand or
            ' cancel the duplicate request.
            If barcodeFamily AndAlso status = "Pending" AndAlso target.SharedWith.Count > 0 Then
                For Each name In target.SharedWith.Distinct()
                    InsertResult(connection, tx, messageId, instrumentId, specimenId, Nothing, Nothing, Nothing, observation, converted, Nothing, analyzedAt, "Unrequested", "القيمة نفسها وصلت لتحليل «" & target.ServiceName & "» على الأنبوب نفسه، والحقل مشترك مع «" & name & "»؛ أدخل «" & name & "» يدويًا أو ألغِ الطلب المكرر.")
                    unrequested += 1
                Next
            End If
        Next

        ' A value staged from a newer message supersedes older pending values of the same field; older messages
        ' left without pending values are re-rated.
        If applied > 0 Then
            ' Applies only to lower-numbered Parsed messages that now have an automatically
            ' superseded row and no Pending rows. Each becomes Applied, Quarantine or Ignored from
            ' its own rows, with ErrorText telling why nothing reached the patient.
            Using command = Cmd(connection, tx,
                                "UPDATE m SET Status=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status=N'Applied') THEN N'Applied'" &
                                " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN N'Quarantine'" &
                                " ELSE N'Ignored' END,ErrorText=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status=N'Applied') THEN m.ErrorText" &
                                " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN N'لم تصل قيم هذه الرسالة إلى المريض؛ راجع الأسباب في الوارد.'" &
                                " ELSE N'قيم هذه الرسالة أقدم من رسالة لاحقة للعينة نفسها.' END" &
                                " FROM dbo.TblLabDeviceMessage m" &
                                " WHERE m.Status=N'Parsed' AND m.IDNumber<@message" &
                                " AND EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult s WHERE s.MessageID=m.IDNumber AND s.Status=N'Superseded' AND s.ResolvedBy IS NULL)" &
                                " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.Status=N'Pending')")
                Add(command, "@message", SqlDbType.BigInt, messageId)
                command.ExecuteNonQuery()
            End Using
        End If
        ' Services are handed over even when nothing was Pending, in which case the list holds the
        ' linked services only.
        If notification IsNot Nothing Then notification.Services.AddRange(linkedServiceIds)

        ' When only some codes were restaged, the message is re-rated from all of its result rows.
        If onlyCodes IsNot Nothing Then Return RerateMessage(connection, tx, messageId)

        ' Example: 3 Pending and 1 quarantined gives Parsed with a "some values need review" text;
        ' 0 Pending, 0 held and 2 superseded gives Ignored with the "older than a later message"
        ' text.
        Dim review = quarantined > 0 OrElse unrequested > 0
        Dim messageStatus = If(applied > 0, "Parsed", If(review, "Quarantine", "Ignored"))
        SetMessageStatus(connection, tx, messageId, messageStatus, codeLabel,
                         If(messageStatus = "Ignored",
                            If(superseded > 0, "قيم هذه الرسالة أقدم من رسالة لاحقة للعينة نفسها.", "لا قيمة نتيجة في الرسالة؛ كل أكوادها معطّلة."),
                            If(messageStatus = "Quarantine", "لم تصل قيم هذه الرسالة إلى المريض؛ راجع الأسباب في الوارد.",
                               If(review, "وصلت القيم؛ بعضها يحتاج مراجعة في الوارد.", Nothing))))
        Return messageStatus
    End Function

    ' Re-rates a message from the current state of its own result rows and returns its new status.
    Private Shared Function RerateMessage(connection As SqlConnection, tx As SqlTransaction, messageId As Long) As String
        ' Unlike MessageRerateSql, a Pending row ranks first and gives Parsed. The batch's second
        ' SELECT returns the new status through ExecuteScalar, because the UPDATE produces no
        ' result set of its own.
        Using command = Cmd(connection, tx,
                            "UPDATE m SET Status=x.NewStatus,ParsedAt=SYSUTCDATETIME()," &
                            "ErrorText=CASE x.NewStatus WHEN N'Parsed' THEN CASE WHEN x.Review=1 THEN N'وصلت القيم؛ بعضها يحتاج مراجعة في الوارد.' ELSE NULL END" &
                            " WHEN N'Quarantine' THEN N'لم تصل قيم هذه الرسالة إلى المريض؛ راجع الأسباب في الوارد.' ELSE m.ErrorText END" &
                            " FROM dbo.TblLabDeviceMessage m" &
                            " CROSS APPLY (SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult p WHERE p.MessageID=m.IDNumber AND p.Status=N'Pending') THEN N'Parsed'" &
                            " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status=N'Applied') THEN N'Applied'" &
                            " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN N'Quarantine'" &
                            " ELSE N'Ignored' END NewStatus," &
                            "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN 1 ELSE 0 END Review) x" &
                            " WHERE m.IDNumber=@message; SELECT Status FROM dbo.TblLabDeviceMessage WHERE IDNumber=@message")
            Add(command, "@message", SqlDbType.BigInt, messageId)
            Return Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing context, a service with no loadable Pending rows, or a current
    ''' report that is locked. Gate, authorization and an identity check against the request's
    ''' patient and clinic run before any device value is read.
    ''' </summary>
    Public Shared Function ReadPendingDraft(context As MedicalServiceContext, user As Long) As LabDevicePendingDraft
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then Return Nothing
        Using connection = OpenReady(context.ConnectionString)
            Dim current = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, current.FatoraID, current.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, current.EiadaNo, "Read", current.SourceEncounterID, current.SickNo, False)
            If Not current.IsLab OrElse current.SickNo <> context.SickNo OrElse current.EiadaNo <> context.EiadaNo Then Throw New UnauthorizedAccessException("هوية التحليل لا تطابق الطلب.")
            ' Takes Pending rows of this service whose field key exists in the service's current
            ' template. A row is dropped when the service is tied to a live specimen other than
            ' the row's. "cur" is the newest template field with that key, HasUnitReference tells
            ' whether it has a reference range in the row's target unit, and Linked whether the
            ' row's specimen is tied to the service.
            Using command = Cmd(connection, Nothing, "SELECT r.IDNumber,r.MessageID,r.SpecimenID,ISNULL(f.FieldKey,r.FieldKey) FieldKey,r.ConvertedValue,r.TargetUnit," &
                                "r.AnalyzedAt,ISNULL(r.RawValue,N'') RawValue,ISNULL(r.RawUnit,N'') RawUnit,ISNULL(r.StatusReason,N'') StatusReason," &
                                "ISNULL(r.ReferenceText,N'') ReferenceText,ISNULL(r.FlagText,N'') FlagText,ISNULL(cur.FieldKind,ISNULL(f.FieldKind,N'')) FieldKind," &
                                "ISNULL(cur.UnitLabel,N'') FieldUnit,ISNULL(cur.FieldLabel,ISNULL(f.FieldLabel,ISNULL(r.FieldKey,N''))) FieldLabel," &
                                "ISNULL(cur.HasUnitReference,0) HasUnitReference," &
                                "m.ReceivedAt,i.InstrumentName,ISNULL(m.SampleID,N'') SampleID,s.AccessionNo,ISNULL(s.AccessionText,N'') AccessionText," & LabResultService.SampleCodeColumn("s") & " SampleCode," &
                                "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService l WHERE l.SpecimenID=r.SpecimenID AND l.MedicalServiceID=r.MedicalServiceID AND ISNULL(l.Del,0)=0) THEN 1 ELSE 0 END Linked" &
                                " FROM dbo.TblLabDeviceResult r" &
                                " JOIN dbo.TblLabDeviceMessage m ON m.IDNumber=r.MessageID" &
                                " JOIN dbo.TblLabInstrument i ON i.IDNumber=r.InstrumentID" &
                                " JOIN dbo.TblLabSpecimen s ON s.IDNumber=r.SpecimenID AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'" &
                                " LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=r.TemplateFieldID" &
                                " OUTER APPLY (SELECT TOP(1) tf.FieldKind,ISNULL(tf.UnitLabel,N'') UnitLabel,tf.FieldLabel," &
                                "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabReferenceRange g WHERE g.TemplateFieldID=tf.IDNumber AND ISNULL(g.Del,0)=0 AND g.UnitLabel COLLATE DATABASE_DEFAULT=r.TargetUnit COLLATE DATABASE_DEFAULT) THEN 1 ELSE 0 END HasUnitReference" &
                                " FROM dbo.TblLabServiceTemplateMap tm JOIN dbo.TblLabResultTemplateField tf ON tf.TemplateID=tm.TemplateID" &
                                " WHERE tm.ItemID=@item AND tm.Del=0 AND ISNULL(tf.Del,0)=0 AND tf.FieldKey=ISNULL(f.FieldKey,r.FieldKey) ORDER BY tf.IDNumber DESC) cur" &
                                " WHERE r.MedicalServiceID=@service AND r.Status=N'Pending'" &
                                " AND EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap tm JOIN dbo.TblLabResultTemplateField tf ON tf.TemplateID=tm.TemplateID" &
                                " WHERE tm.ItemID=@item AND tm.Del=0 AND ISNULL(tf.Del,0)=0 AND tf.FieldKey=ISNULL(f.FieldKey,r.FieldKey))" &
                                " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService o JOIN dbo.TblLabSpecimen os ON os.IDNumber=o.SpecimenID" &
                                " WHERE o.MedicalServiceID=r.MedicalServiceID AND ISNULL(o.Del,0)=0 AND ISNULL(os.Del,0)=0 AND os.SpecimenStatus<>N'Rejected' AND os.IDNumber<>r.SpecimenID)" &
                                " ORDER BY r.MessageID DESC,r.IDNumber")
                Add(command, "@service", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                Add(command, "@item", SqlDbType.BigInt, current.ItemID)
                Dim table = ReadTable(command)
                ' No Pending row is loadable, so there is no draft.
                If table.Rows.Count = 0 Then Return Nothing

                Dim result As New LabDevicePendingDraft() With {.Draft = New LabResultDraft()}
                Dim first = table.Rows(0)
                Dim specimenId = N(first, "SpecimenID")
                result.InstrumentName = S(first, "InstrumentName")
                result.DeviceSampleId = S(first, "SampleID")
                ' The sample code falls back to one derived from the accession text when the
                ' specimen has no code expression value.
                result.SpecimenCode = If(S(first, "SampleCode").Length > 0, S(first, "SampleCode"), LabResultService.SampleCodeFromText(S(first, "AccessionText")))
                result.NeedsLink = N(first, "Linked") = 0
                ' ReceivedAt is stored as UTC and shown in local time.
                If Not first.IsNull("ReceivedAt") Then result.ReceivedAt = DateTime.SpecifyKind(CDate(first("ReceivedAt")), DateTimeKind.Utc).ToLocalTime()
                result.Draft.SpecimenID = specimenId
                ' The test date starts from the newest row's analyzer time and its receipt time; a
                ' saved report's own test date replaces it below.
                result.Draft.TestDate = TestDateFor(If(first.IsNull("AnalyzedAt"), CType(Nothing, Date?), CDate(first("AnalyzedAt"))), result.ReceivedAt)

                ' Header and any already-saved values load before device values, so the operator's own figures
                ' are the starting point.
                Dim allowedKeys As HashSet(Of String) = Nothing
                Dim savedUnits As New Dictionary(Of String, String)(StringComparer.Ordinal)
                Dim reportId = 0L
                ' Locked when the current report has a live report or line approval, or when any
                ' draft report exists for the service; device values are then not offered at all.
                Using headerCommand = Cmd(connection, Nothing, "SELECT TOP(1) r.IDNumber,r.TestDate,ISNULL(r.Method,N'') Method,ISNULL(r.NarrativeResult,N'') NarrativeResult," &
                                    "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultApproval a WHERE a.ReportID=r.IDNumber AND a.RevokedAt IS NULL AND a.Del=0)" &
                                    " OR EXISTS(SELECT 1 FROM dbo.TblLabResultLineApproval l WHERE l.ReportID=r.IDNumber AND l.RevokedAt IS NULL AND l.Del=0)" &
                                    " OR EXISTS(SELECT 1 FROM dbo.TblLabResultReport d WHERE d.MedicalServiceID=r.MedicalServiceID AND d.ReportStatus=N'Draft') THEN 1 ELSE 0 END Locked" &
                                    " FROM dbo.TblLabResultReport r WHERE r.MedicalServiceID=@service AND r.ReportStatus=N'Current' ORDER BY r.IDNumber DESC")
                    Add(headerCommand, "@service", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Dim header = ReadTable(headerCommand)
                    If header.Rows.Count > 0 Then
                        Dim row = header.Rows(0)
                        If N(row, "Locked") = 1 Then Return Nothing
                        reportId = N(row, "IDNumber")
                        ' A current report makes this a correction: its test date, method and
                        ' narrative are kept, and the device correction reason is preset.
                        result.ForSavedResult = True
                        result.Draft.CorrectionReason = DeviceCorrectionReason
                        result.Draft.TestDate = CDate(row("TestDate"))
                        result.Draft.Method = S(row, "Method")
                        result.Draft.NarrativeResult = S(row, "NarrativeResult")
                    End If
                End Using
                ' Saved values load only for fields of the saved report's template.
                If reportId > 0 Then
                    ' Only keys of the saved report's own template count, for saved values and for
                    ' device values alike.
                    Dim template = LabResultTemplates.ResolveTemplateForReport(connection, Nothing, reportId)
                    allowedKeys = New HashSet(Of String)(template.Fields.Select(Function(item) item.FieldKey), StringComparer.Ordinal)
                    Using valueCommand = Cmd(connection, Nothing, "SELECT FieldKey,ISNULL(ValueText,N'') ValueText,ISNULL(ExpectedText,N'') ExpectedText,ReferenceIsOverride," &
                                        "ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ProfileID,0) ProfileID,ISNULL(ReagentLotID,0) ReagentLotID" &
                                        " FROM dbo.TblLabResultValue WHERE ReportID=@report ORDER BY DisplayOrder,IDNumber")
                        Add(valueCommand, "@report", SqlDbType.BigInt, reportId)
                        For Each row In ReadTable(valueCommand).Rows.Cast(Of DataRow)()
                            Dim key = S(row, "FieldKey")
                            If allowedKeys.Contains(key) Then
                                result.Draft.Values(key) = S(row, "ValueText")
                                result.Draft.Units(key) = S(row, "UnitLabel")
                                savedUnits(key) = S(row, "UnitLabel")
                                result.Draft.Profiles(key) = N(row, "ProfileID")
                                result.Draft.ReagentLots(key) = N(row, "ReagentLotID")
                                ' A reference override saved on the report is carried over with
                                ' its unit and expected text.
                                If Not row.IsNull("ReferenceIsOverride") AndAlso CBool(row("ReferenceIsOverride")) Then result.Draft.References(key) = New LabReferenceOverride() With {.UnitLabel = S(row, "UnitLabel"), .ExpectedText = S(row, "ExpectedText")}
                            End If
                        Next
                    End Using
                End If

                ' Rows come newest message first: the first value per field wins, and only rows of the first
                ' row's specimen count.
                Dim done As New HashSet(Of String)(StringComparer.Ordinal)
                Dim values = 0
                Dim notesByReason As New Dictionary(Of String, List(Of String))(StringComparer.Ordinal)
                Dim reasonOrder As New List(Of String)
                For Each row In table.Rows.Cast(Of DataRow)()
                    ' Only rows of the newest row's specimen count, so values from two specimens
                    ' never mix in one draft.
                    If N(row, "SpecimenID") <> specimenId Then Continue For
                    Dim key = S(row, "FieldKey")
                    If key.Length = 0 OrElse done.Contains(key) Then Continue For
                    If allowedKeys IsNot Nothing AndAlso Not allowedKeys.Contains(key) Then Continue For
                    done.Add(key)
                    ' The ID is kept so ApplyInTransaction can later mark exactly the rows this
                    ' draft showed.
                    result.Draft.DeviceResultIds.Add(N(row, "IDNumber"))
                    Dim label = If(S(row, "FieldLabel").Length > 0, S(row, "FieldLabel"), key)
                    Dim reason = S(row, "StatusReason").Trim()
                    ' Rows with the same reason are grouped so the reason appears once with all
                    ' the field labels it covers.
                    If reason.Length > 0 Then
                        Dim group As List(Of String) = Nothing
                        If Not notesByReason.TryGetValue(reason, group) Then
                            group = New List(Of String)()
                            notesByReason(reason) = group
                            reasonOrder.Add(reason)
                        End If
                        group.Add(label)
                    End If
                    Dim numeric = S(row, "FieldKind") = "Numeric"
                    Dim value = S(row, "ConvertedValue")
                    Dim ignoredFraction As String = Nothing
                    Dim ignoredMeasurement = 0D
                    ' A numeric field whose device value does not parse keeps its saved value and
                    ' gets a note showing the raw text instead.
                    If numeric AndAlso value.Trim().Length > 0 AndAlso
                       Not LabResultService.TryParseMeasuredValue(value, ignoredMeasurement, ignoredFraction) Then
                        result.Notes.Add("قيمة غير رقمية من الجهاز لم تُحمَّل: " & label & " = " & If(S(row, "RawValue").Length > 0, S(row, "RawValue"), value))
                        Continue For
                    End If
                    result.Draft.Values(key) = value
                    values += 1
                    ' The device's unit is taken; a unit that differs from the saved one drops the saved profile,
                    ' reagent lot and reference override.
                    Dim targetUnit = S(row, "TargetUnit")
                    ' A numeric field with no configured unit, no device unit and no saved unit
                    ' gets the unit label "1".
                    If targetUnit.Length = 0 Then
                        ' A numeric field without any unit gets the unit label "1".
                        If numeric AndAlso S(row, "FieldUnit").Length = 0 AndAlso S(row, "RawUnit").Trim().Length = 0 AndAlso Not savedUnits.ContainsKey(key) Then targetUnit = "1"
                    End If
                    If targetUnit.Length > 0 Then
                        Dim existingUnit As String = Nothing
                        ' A device unit that differs from the saved one resets the saved profile
                        ' and reagent lot and drops the saved reference override, since they
                        ' belonged to the old unit.
                        If savedUnits.TryGetValue(key, existingUnit) AndAlso Not String.Equals(existingUnit, targetUnit, StringComparison.Ordinal) Then
                            result.Draft.Profiles(key) = 0
                            result.Draft.ReagentLots(key) = 0
                            result.Draft.References.Remove(key)
                        End If
                        result.Draft.Units(key) = targetUnit
                    End If
                    Dim reference = S(row, "ReferenceText").Trim()
                    Dim sourceUnit = S(row, "TargetUnit")
                    ' The device's reference text is offered only for numeric fields when it is
                    ' present and not "-", its unit differs from the field's configured unit, and
                    ' no stored reference range exists for that unit; a flag other than "N" is
                    ' appended to the note.
                    If numeric AndAlso reference.Length > 0 AndAlso reference <> "-" AndAlso sourceUnit.Length > 0 AndAlso Not String.Equals(sourceUnit, S(row, "FieldUnit"), StringComparison.Ordinal) AndAlso N(row, "HasUnitReference") = 0 Then
                        result.DeviceReferences(key) = New LabReferenceOverride() With {.UnitLabel = targetUnit, .ExpectedText = reference}
                        Dim flag = S(row, "FlagText").Trim()
                        result.Notes.Add("معدل الجهاز لـ " & label & " (" & targetUnit & "): " & reference & If(flag.Length > 0 AndAlso Not String.Equals(flag, "N", StringComparison.OrdinalIgnoreCase), " [" & flag & "]", ""))
                    End If
                Next
                For Each reason In reasonOrder
                    Dim group = notesByReason(reason)
                    ' Example: a reason shared by four fields is listed alone; one shared by two
                    ' fields is prefixed by both labels.
                    result.Notes.Add(If(group.Count > 3, reason, String.Join("، ", group) & ": " & reason))
                Next
                result.ValueCount = values
                ' Returns Nothing when no row survived the specimen and key filters.
                Return If(result.Draft.DeviceResultIds.Count = 0, Nothing, result)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs inside the transaction that saves the report. It marks the values the operator loaded
    ''' as Applied, settles every Pending value left for the service, and re-rates the affected
    ''' messages. It exits quietly for an empty service ID or when the device result table does not
    ''' exist.
    ''' </summary>
    Friend Shared Sub ApplyInTransaction(connection As SqlConnection, tx As SqlTransaction, serviceId As Guid, reportId As Long,
                                         loadedIds As IEnumerable(Of Long), user As Long)
        If serviceId = Guid.Empty Then Exit Sub
        ' OBJECT_ID returns NULL when the table is absent, so saving results keeps working on a
        ' database without the lab device tables.
        Using command = Cmd(connection, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabDeviceResult',N'U') IS NULL THEN 0 ELSE 1 END")
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Exit Sub
        End Using

        ' Only positive, distinct IDs are used, at most 500, which bounds the number of SQL
        ' parameters.
        Dim ids = If(loadedIds, Enumerable.Empty(Of Long)()).Where(Function(id) id > 0).Distinct().Take(500).ToList()
        Dim messageId = 0L
        If ids.Count > 0 Then
            ' Each ID gets its own parameter, and the IN list is built from those parameter names.
            Using command = Cmd(connection, tx, "")
                Dim names As New List(Of String)
                For index = 0 To ids.Count - 1
                    Dim name = "@r" & index.ToString(CultureInfo.InvariantCulture)
                    names.Add(name)
                    Add(command, name, SqlDbType.BigInt, ids(index))
                Next
                Add(command, "@report", SqlDbType.BigInt, If(reportId > 0, CObj(reportId), DBNull.Value))
                Add(command, "@user", SqlDbType.BigInt, user)
                Add(command, "@service", SqlDbType.UniqueIdentifier, serviceId)
                ' Besides Pending rows, automatically superseded rows (ResolvedBy NULL) may be
                ' applied, so a value a newer message overtook after the screen opened still
                ' counts when the operator confirmed it.
                command.CommandText = "UPDATE dbo.TblLabDeviceResult SET Status=N'Applied',AppliedReportID=@report,ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME()" &
                                      " OUTPUT INSERTED.MessageID WHERE MedicalServiceID=@service" &
                                      " AND (Status=N'Pending' OR (Status=N'Superseded' AND ResolvedBy IS NULL))" &
                                      " AND IDNumber IN (" & String.Join(",", names) & ")"
                Dim applied = ReadTable(command)
                ' A chosen value that became stale meanwhile must abort the save: silently dropping it would record
                ' a report without the result the operator just confirmed.
                If applied.Rows.Count <> ids.Count Then Throw New System.Data.DBConcurrencyException(
                    "تغيرت قيم الجهاز لهذا التحليل بعد فتح الشاشة (أُعيد ربطها أو أُخرجت أو رُفض أنبوبها)؛ أغلق الطلب وافتحه من جديد لتحميلها.")
                For Each row In applied.Rows.Cast(Of DataRow)()
                    ' The highest message ID among applied rows becomes @newest for settling what
                    ' was left out.
                    messageId = Math.Max(messageId, Convert.ToInt64(row(0), CultureInfo.InvariantCulture))
                Next
            End Using
        End If
        ' Pending values left out of this save leave: values from a message newer than the applied ones, or not
        ' applied from the newest message, go to quarantine; older ones are superseded. Messages without pending
        ' values are then re-rated.
        Using command = Cmd(connection, tx, "UPDATE t SET Status=CASE WHEN x.Late=1 THEN N'Quarantine' ELSE N'Superseded' END," &
                        "StatusReason=CASE WHEN @newest=0 THEN N'حُفظت النتيجة يدويًا دون هذه القيمة؛ راجعها قبل أي تصحيح.'" &
                        " WHEN x.Late=1 THEN N'وصلت بعد فتح النتيجة وحُفظت النتيجة دونها؛ راجعها قبل أي تصحيح.'" &
                        " ELSE N'حُفظت النتيجة بقيم أحدث.' END,ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME()" &
                        " FROM dbo.TblLabDeviceResult t CROSS APPLY (SELECT CASE WHEN t.MessageID>@newest OR (t.MessageID=@newest AND" &
                        " NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MedicalServiceID=@service AND a.MessageID=t.MessageID AND a.TemplateFieldID=t.TemplateFieldID AND a.Status=N'Applied'))" &
                        " THEN 1 ELSE 0 END Late) x WHERE t.MedicalServiceID=@service AND t.Status=N'Pending'; " &
                        "UPDATE m SET Status=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status=N'Applied') THEN N'Applied'" &
                        " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN N'Quarantine'" &
                        " ELSE N'Ignored' END,ErrorText=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult a WHERE a.MessageID=m.IDNumber AND a.Status=N'Applied') THEN m.ErrorText" &
                        " WHEN EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult q WHERE q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')) THEN N'لم تصل قيم هذه الرسالة إلى المريض؛ راجع الأسباب في الوارد.'" &
                        " ELSE N'قيم هذه الرسالة أقدم من رسالة لاحقة للعينة نفسها.' END" &
                        " FROM dbo.TblLabDeviceMessage m WHERE m.Status=N'Parsed'" &
                        " AND EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.MedicalServiceID=@service)" &
                        " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.Status=N'Pending')")
            ' Example: applied rows from messages 40 and 42 give @newest 42. A leftover Pending
            ' row from 43, or from 42 on a field with no Applied row there, goes to Quarantine;
            ' one from 41 is Superseded. With nothing applied, @newest is 0 and every leftover
            ' goes to Quarantine with the "saved by hand without this value" reason.
            Add(command, "@newest", SqlDbType.BigInt, messageId)
            Add(command, "@user", SqlDbType.BigInt, user)
            Add(command, "@service", SqlDbType.UniqueIdentifier, serviceId)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Marks every Pending value of the service Applied without checking which values were loaded,
    ''' then sets Applied on each Parsed message of the service left without Pending rows, in one
    ''' batch on its own connection.
    ''' </summary>
    Public Shared Sub MarkApplied(connectionString As String, serviceId As Guid, reportId As Long, user As Long)
        If serviceId = Guid.Empty Then Exit Sub
        Using connection = OpenReady(connectionString)
            Using command = Cmd(connection, Nothing, "UPDATE dbo.TblLabDeviceResult SET Status=N'Applied',AppliedReportID=@report,ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME()" &
                                " WHERE MedicalServiceID=@service AND Status=N'Pending'; " &
                                "UPDATE m SET Status=N'Applied'" &
                                " FROM dbo.TblLabDeviceMessage m WHERE m.Status=N'Parsed'" &
                                " AND EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.MedicalServiceID=@service)" &
                                " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.Status=N'Pending')")
                Add(command, "@report", SqlDbType.BigInt, If(reportId > 0, CObj(reportId), DBNull.Value))
                Add(command, "@user", SqlDbType.BigInt, user)
                Add(command, "@service", SqlDbType.UniqueIdentifier, serviceId)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Keys are FatoraID and DocumentType joined by "|", for example "1234|2", naming bills with
    ''' Pending device values in the clinic; a clinic of 0 or less returns an empty set without
    ''' querying.
    ''' </summary>
    Public Shared Function ReadPendingRequests(connectionString As String, clinic As Long) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.Ordinal)
        If clinic <= 0 Then Return result
        Using connection = OpenReady(connectionString)
            Using command = Cmd(connection, Nothing, "SELECT DISTINCT e.FatoraID,e.DocumentType FROM dbo.TblLabDeviceResult r" &
                                " JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID" &
                                " WHERE r.Status=N'Pending' AND e.EiadaNo=@clinic AND e.Status<>N'Cancelled'")
                Add(command, "@clinic", SqlDbType.BigInt, clinic)
                For Each row In ReadTable(command).Rows.Cast(Of DataRow)()
                    result.Add(N(row, "FatoraID").ToString(CultureInfo.InvariantCulture) & "|" & N(row, "DocumentType").ToString(CultureInfo.InvariantCulture))
                Next
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The instrument's clinic (EiadaNo) comes with the message so callers can authorize before
    ''' acting; throws when the message ID is unknown.
    ''' </summary>
    Private Shared Function ReadMessageRow(connection As SqlConnection, tx As SqlTransaction, messageId As Long) As DataRow
        Using command = Cmd(connection, tx, "SELECT m.IDNumber,m.InstrumentID,m.RawText,m.Status,i.EiadaNo FROM dbo.TblLabDeviceMessage m" &
                            " JOIN dbo.TblLabInstrument i ON i.IDNumber=m.InstrumentID WHERE m.IDNumber=@id")
            Add(command, "@id", SqlDbType.BigInt, messageId)
            Dim table = ReadTable(command)
            If table.Rows.Count <> 1 Then Throw New InvalidOperationException("رسالة الجهاز غير موجودة.")
            Return table.Rows(0)
        End Using
    End Function

    ' Resolves a code to a sample of its own clinic and describes it; saves nothing.
    Public Shared Function DescribeLinkTarget(connectionString As String, user As Long, messageId As Long, sampleCode As String) As String
        If String.IsNullOrWhiteSpace(sampleCode) Then Throw New ArgumentException("اكتب رقم العينة أو امسح باركودها.")
        Using connection = OpenReady(connectionString)
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            ' Requires the same "Complete" right as Restage, so previewing a link needs the right
            ' to make it.
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(message, "EiadaNo"), "Complete", 0, 0, False)
            Dim instrument = ReadInstrument(connection, Nothing, N(message, "InstrumentID"))
            ' Manual matching is used, with its wider day rules and no recency limit, and the
            ' day-number guard does not apply.
            Dim match = MatchSpecimen(connection, Nothing, N(instrument, "EiadaNo"), {sampleCode}, messageId, True)
            If match.SpecimenID <= 0 Then Throw New InvalidOperationException(If(match.Reason.Length > 0, match.Reason, "رقم العينة غير موجود في قسم هذا الجهاز."))
            Return match.Code & " — " & match.Patient
        End Using
    End Function

    ''' <summary>
    ''' Links a message to the specimen a typed or scanned code resolves to and stages it again. It
    ''' refuses Applied messages, quality control and non-result messages, and codes that match
    ''' nothing or several specimens.
    ''' </summary>
    Public Shared Function Restage(connectionString As String, user As Long, messageId As Long, sampleCode As String) As String
        If String.IsNullOrWhiteSpace(sampleCode) Then Throw New ArgumentException("اكتب رقم العينة أو امسح باركودها.")
        Dim notification As LabDeviceReceivedEventArgs = Nothing
        Dim result As String
        Using connection = OpenReady(connectionString)
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(message, "EiadaNo"), "Complete", 0, 0, False)
            If S(message, "Status") = "Applied" Then Throw New InvalidOperationException("هذه الرسالة طُبقت فعلًا على نتيجة محفوظة.")
            Dim parsed = LabHl7Message.Parse(S(message, "RawText"))
            If parsed.IsQualityControl OrElse Not parsed.IsResult Then Throw New InvalidOperationException("هذه الرسالة ليست نتيجة مريض.")
            Dim instrument = ReadInstrument(connection, Nothing, N(message, "InstrumentID"))
            Dim match = MatchSpecimen(connection, Nothing, N(instrument, "EiadaNo"), {sampleCode}, messageId, True)
            Dim forcedId = match.SpecimenID
            If forcedId <= 0 Then Throw New InvalidOperationException(If(match.Reason.Length > 0, match.Reason, "رقم العينة غير موجود في قسم هذا الجهاز."))
            ' Rows the stage wrote as Ignored stay as they are here (includeAutoIgnored False);
            ' RestageCore fills notification through its ByRef argument.
            result = RestageCore(connection, connectionString, user, instrument, messageId, parsed, forcedId, False, notification)
        End Using
        ' Sent only after the connection is closed and the transaction has committed.
        LabDeviceNotifications.Notify(notification)
        Return result
    End Function

    ''' <summary>
    ''' Supersedes the message's live rows as resolved by the user, then stages again onto the given
    ''' specimen, both in one transaction. Because ResolvedBy is set, those rows never count as
    ''' automatically superseded.
    ''' </summary>
    Private Shared Function RestageCore(connection As SqlConnection, connectionString As String, user As Long, instrument As DataRow,
                                        messageId As Long, parsed As LabHl7Message, specimenId As Long, includeAutoIgnored As Boolean,
                                        ByRef notification As LabDeviceReceivedEventArgs) As String
        Using tx = connection.BeginTransaction()
            Try
                ' When @auto is 1, Ignored rows with no ResolvedBy (those Stage itself wrote) are
                ' superseded too, while values an operator ignored keep their status.
                Using command = Cmd(connection, tx, "UPDATE dbo.TblLabDeviceResult SET Status=N'Superseded',ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME() WHERE MessageID=@message AND (Status IN (N'Pending',N'Quarantine',N'Unrequested') OR (@auto=1 AND Status=N'Ignored' AND ResolvedBy IS NULL))")
                    Add(command, "@user", SqlDbType.BigInt, user)
                    Add(command, "@message", SqlDbType.BigInt, messageId)
                    Add(command, "@auto", SqlDbType.Bit, includeAutoIgnored)
                    command.ExecuteNonQuery()
                End Using
                notification = New LabDeviceReceivedEventArgs() With {.CompanyKey = MedicalInvoiceNotifications.CompanyIdentity(connectionString),
                                                                      .InstrumentID = N(instrument, "IDNumber"),
                                                                      .InstrumentName = S(instrument, "InstrumentName"),
                                                                      .EiadaNo = N(instrument, "EiadaNo"), .MessageID = messageId}
                Dim status = Stage(connection, tx, instrument, messageId, parsed, specimenId, notification, user)
                notification.Status = status
                tx.Commit()
                Return status
            Catch
                Try
                    tx.Rollback()
                Catch ex As InvalidOperationException
                Catch ex As SqlException
                End Try
                Throw
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Lists the instrument's Quarantine or Ignored result messages of the last AutoMatchDays days
    ''' that Reprocess would act on: none with a Pending, Applied or operator-ignored row, and an
    ''' Ignored one only when no row of it was superseded automatically, that is, not ignored
    ''' because a later message won.
    ''' </summary>
    Public Shared Function ReadReprocessCandidates(connectionString As String, user As Long, instrumentId As Long) As DataTable
        Using connection = OpenReady(connectionString)
            Dim instrument = ReadInstrument(connection, Nothing, instrumentId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(instrument, "EiadaNo"), "Read", 0, 0, False)
            Using command = Cmd(connection, Nothing, "SELECT m.IDNumber,m.ReceivedAt,ISNULL(m.SampleID,N'') SampleID,m.Status FROM dbo.TblLabDeviceMessage m" &
                                " WHERE m.InstrumentID=@instrument AND m.Status IN (N'Quarantine',N'Ignored')" &
                                " AND ISNULL(m.MessageType,N'') LIKE N'ORU%' AND ISNULL(m.ProcessingID,N'')<>N'Q'" &
                                " AND m.ReceivedAt>=DATEADD(day,-" & AutoMatchDays.ToString(CultureInfo.InvariantCulture) & ",SYSUTCDATETIME())" &
                                " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND (r.Status IN (N'Pending',N'Applied') OR (r.Status=N'Ignored' AND r.ResolvedBy IS NOT NULL)))" &
                                " AND (m.Status=N'Quarantine' OR NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult s WHERE s.MessageID=m.IDNumber AND s.Status=N'Superseded' AND s.ResolvedBy IS NULL))" &
                                " ORDER BY m.IDNumber")
                Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ' Re-stages a quarantined or ignored message and returns its resulting status.
    Public Shared Function Reprocess(connectionString As String, user As Long, messageId As Long) As String
        Return ReprocessMessage(connectionString, user, messageId, True)
    End Function

    ' authorize=False is reserved for the system's batch paths (catch-up, code map saves).
    Private Shared Function ReprocessMessage(connectionString As String, user As Long, messageId As Long, authorize As Boolean) As String
        Dim notification As LabDeviceReceivedEventArgs = Nothing
        Dim result As String
        Using connection = OpenReady(connectionString)
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            If authorize Then MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(message, "EiadaNo"), "Complete", 0, 0, False)
            ' Messages in any other status are returned unchanged without staging.
            Dim status = S(message, "Status")
            If status <> "Quarantine" AndAlso status <> "Ignored" Then Return status

            ' A message with pending, applied or operator-ignored values is left as it is.
            Using command = Cmd(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblLabDeviceResult WHERE MessageID=@message AND (Status IN (N'Pending',N'Applied') OR (Status=N'Ignored' AND ResolvedBy IS NOT NULL))")
                Add(command, "@message", SqlDbType.BigInt, messageId)
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 Then Return status
            End Using

            Dim parsed As LabHl7Message = Nothing
            Dim parseError As String = ""
            ' Unreadable, quality-control or non-result messages return their current status
            ' untouched.
            If Not LabHl7Message.TryParse(S(message, "RawText"), parsed, parseError) OrElse parsed.IsQualityControl OrElse Not parsed.IsResult Then Return status
            Dim instrument = ReadInstrument(connection, Nothing, N(message, "InstrumentID"))
            ' The specimen the message was already matched to is reused; on barcode instruments only when the
            ' message carries a barcode.
            Dim specimenId As Long = 0
            ' The specimen on the message's newest row is reused when it is still live; barcode
            ' instruments reuse it only if the message carries a barcode, otherwise AutoMatch
            ' finds nothing.
            If Not IsBarcodeFamily(instrument) OrElse AutoMatchCandidates(instrument, parsed).Count > 0 Then
                Using command = Cmd(connection, Nothing, "SELECT TOP(1) r.SpecimenID FROM dbo.TblLabDeviceResult r" &
                                    " JOIN dbo.TblLabSpecimen s ON s.IDNumber=r.SpecimenID AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'" &
                                    " WHERE r.MessageID=@message ORDER BY r.IDNumber DESC")
                    Add(command, "@message", SqlDbType.BigInt, messageId)
                    Dim found = command.ExecuteScalar()
                    If found IsNot Nothing AndAlso Not Convert.IsDBNull(found) Then specimenId = Convert.ToInt64(found, CultureInfo.InvariantCulture)
                End Using
            End If
            If specimenId <= 0 Then specimenId = AutoMatch(connection, Nothing, N(instrument, "EiadaNo"), AutoMatchCandidates(instrument, parsed), parsed, messageId).SpecimenID
            ' "NoSpecimen" is a reply word for callers, not a stored message status.
            If specimenId <= 0 Then Return "NoSpecimen"
            ' includeAutoIgnored True also clears the stage's own Ignored rows, so a code that was
            ' disabled and is now active is staged afresh.
            result = RestageCore(connection, connectionString, user, instrument, messageId, parsed, specimenId, True, notification)
        End Using
        LabDeviceNotifications.Notify(notification)
        Return result
    End Function

    ''' <summary>
    ''' Messages are restaged in ascending ID order, so a newer message is staged after an older one
    ''' and supersedes its values. Each message runs in its own transaction; a failure is traced and
    ''' skipped. Returns how many messages ended as Parsed.
    ''' </summary>
    Private Shared Function RestageHeld(connectionString As String, user As Long, held As DataTable) As Integer
        Dim parsed = 0
        For Each message In held.Rows.Cast(Of DataRow)().GroupBy(Function(item) N(item, "MessageID")).OrderBy(Function(g) g.Key)
            Try
                Dim status As String
                ' Rows with a specimen restage only their own codes; a message without one is
                ' reprocessed whole, with no authorization check, which is reserved for these
                ' batch paths.
                If message.Any(Function(item) N(item, "SpecimenID") > 0) Then
                    ' A message with a matched specimen restages only its held codes.
                    Dim codes = New HashSet(Of String)(message.Select(Function(item) S(item, "DeviceCode")), StringComparer.OrdinalIgnoreCase)
                    status = RestageCodes(connectionString, user, message.Key, codes)
                Else
                    status = ReprocessMessage(connectionString, user, message.Key, False)
                End If
                If status = "Parsed" Then parsed += 1
            Catch ex As Exception
                Trace.TraceWarning("Lab device restage " & message.Key.ToString(CultureInfo.InvariantCulture) & ": " & ex.GetType().Name & ": " & ex.Message)
            End Try
        Next
        Return parsed
    End Function

    ''' <summary>
    ''' Restages only the given codes of one message onto the specimen already recorded on their
    ''' held rows, in one transaction, and returns the status from RerateMessage or the current one
    ''' when nothing is left to do.
    ''' </summary>
    Private Shared Function RestageCodes(connectionString As String, user As Long, messageId As Long, codes As ICollection(Of String)) As String
        Dim result As String
        Dim parsed As LabHl7Message = Nothing
        Dim notification As LabDeviceReceivedEventArgs = Nothing
        Using connection = OpenReady(connectionString)
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            Dim errorText = ""
            If Not LabHl7Message.TryParse(S(message, "RawText"), parsed, errorText) OrElse parsed.IsQualityControl OrElse Not parsed.IsResult Then Return S(message, "Status")
            Dim instrument = ReadInstrument(connection, Nothing, N(message, "InstrumentID"))
            ' A barcode instrument's message without a barcode stays held.
            If IsBarcodeFamily(instrument) AndAlso AutoMatchCandidates(instrument, parsed).Count = 0 Then Return "NoSpecimen"
            Using tx = connection.BeginTransaction()
                Try
                    Dim specimens As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    Dim specimenId As Long = 0
                    Using command = Cmd(connection, tx, "")
                        Dim names As New List(Of String)
                        ' At most 200 codes are bound, each as its own parameter.
                        For Each code In codes.Take(200)
                            Dim name = "@c" & names.Count.ToString(CultureInfo.InvariantCulture)
                            names.Add(name)
                            Add(command, name, SqlDbType.NVarChar, Clip(code, 100), 100)
                        Next
                        Add(command, "@message", SqlDbType.BigInt, messageId)
                        ' UPDLOCK with HOLDLOCK locks the held rows until commit, so two batch
                        ' runs cannot restage the same codes at once. Codes that already have a
                        ' Pending or Applied row in the message are skipped, and the specimen
                        ' comes from the last matching row in IDNumber order.
                        command.CommandText = "SELECT q.DeviceCode,q.SpecimenID FROM dbo.TblLabDeviceResult q WITH(UPDLOCK,HOLDLOCK)" &
                                              " JOIN dbo.TblLabSpecimen s ON s.IDNumber=q.SpecimenID AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'" &
                                              " WHERE q.MessageID=@message AND q.Status IN (N'Quarantine',N'Unrequested')" &
                                              " AND q.DeviceCode IN (" & String.Join(",", names) & ")" &
                                              " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult p WHERE p.MessageID=q.MessageID AND p.DeviceCode=q.DeviceCode AND p.Status IN (N'Pending',N'Applied'))" &
                                              " ORDER BY q.IDNumber"
                        For Each held In ReadTable(command).Rows.Cast(Of DataRow)()
                            specimens.Add(S(held, "DeviceCode"))
                            specimenId = N(held, "SpecimenID")
                        Next
                    End Using
                    ' No held value of these codes remains.
                    If specimens.Count = 0 OrElse specimenId <= 0 Then
                        tx.Rollback()
                        Return S(message, "Status")
                    End If
                    ' The held values of these codes are superseded before they are staged again.
                    Using command = Cmd(connection, tx, "")
                        Dim names As New List(Of String)
                        For Each code In specimens
                            Dim name = "@c" & names.Count.ToString(CultureInfo.InvariantCulture)
                            names.Add(name)
                            Add(command, name, SqlDbType.NVarChar, Clip(code, 100), 100)
                        Next
                        Add(command, "@user", SqlDbType.BigInt, user)
                        Add(command, "@message", SqlDbType.BigInt, messageId)
                        ' Only the held rows of the codes found are superseded, under the acting
                        ' user, before Stage writes fresh rows for them.
                        command.CommandText = "UPDATE dbo.TblLabDeviceResult SET Status=N'Superseded',ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME()" &
                                              " WHERE MessageID=@message AND Status IN (N'Quarantine',N'Unrequested')" &
                                              " AND DeviceCode IN (" & String.Join(",", names) & ")"
                        command.ExecuteNonQuery()
                    End Using
                    notification = New LabDeviceReceivedEventArgs() With {.CompanyKey = MedicalInvoiceNotifications.CompanyIdentity(connectionString),
                                                                          .InstrumentID = N(instrument, "IDNumber"),
                                                                          .InstrumentName = S(instrument, "InstrumentName"),
                                                                          .EiadaNo = N(instrument, "EiadaNo"), .MessageID = messageId}
                    ' Passing the codes as onlyCodes makes Stage stage just these and re-rate the
                    ' message from all of its rows.
                    Dim status = Stage(connection, tx, instrument, messageId, parsed, specimenId, notification, user, specimens)
                    notification.Status = status
                    tx.Commit()
                    result = status
                Catch
                    Try
                        tx.Rollback()
                    Catch ex As InvalidOperationException
                    Catch ex As SqlException
                    End Try
                    Throw
                End Try
            End Using
        End Using
        LabDeviceNotifications.Notify(notification)
        Return result
    End Function

    ' Re-stages held values right after codes of the instrument gained a field mapping. Failures here never
    ' break the save that triggered them.
    Friend Shared Function ReprocessForCodes(connectionString As String, user As Long, instrumentId As Long, codes As IEnumerable(Of String)) As Integer
        Try
            ' Codes are trimmed, blanks dropped and duplicates removed case-insensitively, up to
            ' 200. An empty list or an instrument ID of 0 or less returns 0 without touching the
            ' database.
            Dim codeList = If(codes, Enumerable.Empty(Of String)()).Where(Function(code) Not String.IsNullOrWhiteSpace(code)).Select(Function(code) code.Trim()).Distinct(StringComparer.OrdinalIgnoreCase).Take(200).ToList()
            If instrumentId <= 0 OrElse codeList.Count = 0 Then Return 0
            Dim held As DataTable
            Using connection = OpenReady(connectionString)
                Using command = Cmd(connection, Nothing, "")
                    Dim names As New List(Of String)
                    For index = 0 To codeList.Count - 1
                        Dim name = "@c" & index.ToString(CultureInfo.InvariantCulture)
                        names.Add(name)
                        Add(command, name, SqlDbType.NVarChar, Clip(codeList(index), 100), 100)
                    Next
                    Add(command, "@instrument", SqlDbType.BigInt, instrumentId)
                    ' Picks held rows of the given codes that had no field but do have a specimen,
                    ' from result messages within AutoMatchDays, newest messages first up to
                    ' AutoRestageLimit; RestageHeld then replays them oldest first.
                    command.CommandText = "SELECT TOP(" & AutoRestageLimit.ToString(CultureInfo.InvariantCulture) & ") q.MessageID,q.DeviceCode,q.SpecimenID" &
                                          " FROM dbo.TblLabDeviceMessage m JOIN dbo.TblLabDeviceResult q ON q.MessageID=m.IDNumber AND q.Status IN (N'Quarantine',N'Unrequested')" &
                                          " WHERE m.InstrumentID=@instrument AND m.ReceivedAt>=DATEADD(day,-" & AutoMatchDays.ToString(CultureInfo.InvariantCulture) & ",SYSUTCDATETIME())" &
                                          " AND ISNULL(m.MessageType,N'') LIKE N'ORU%' AND ISNULL(m.ProcessingID,N'')<>N'Q'" &
                                          " AND q.TemplateFieldID IS NULL AND q.SpecimenID IS NOT NULL" &
                                          " AND q.DeviceCode IN (" & String.Join(",", names) & ")" &
                                          " ORDER BY q.MessageID DESC,q.IDNumber"
                    held = ReadTable(command)
                End Using
            End Using
            If held.Rows.Count = 0 Then Return 0
            Return RestageHeld(connectionString, user, held)
        Catch ex As Exception
            Trace.TraceWarning("Lab device reprocess after code map: " & ex.GetType().Name & ": " & ex.Message)
            Return 0
        End Try
    End Function

    ' Reprocesses values of the last seven days that were quarantined for unit, percent or collection reasons,
    ' as long as their service is neither completed nor cancelled.
    Friend Shared Function ReprocessUnitHeld(connectionString As String, instrumentId As Long, user As Long) As Integer
        Dim held As DataTable
        Using connection = OpenReady(connectionString)
            ' An @instrument of 0 covers every non-deleted instrument. Reasons are matched by
            ' their leading text with LIKE, and a row with no service passes the NOT EXISTS test
            ' because no execution row matches a NULL service.
            Using query = Cmd(connection, Nothing, "SELECT TOP(" & AutoRestageLimit.ToString(CultureInfo.InvariantCulture) & ") q.MessageID,q.DeviceCode,q.SpecimenID" &
                            " FROM dbo.TblLabInstrument i" &
                            " JOIN dbo.TblLabDeviceMessage m ON m.InstrumentID=i.IDNumber AND m.ReceivedAt>=DATEADD(day,-7,SYSUTCDATETIME())" &
                            " JOIN dbo.TblLabDeviceResult q ON q.MessageID=m.IDNumber AND q.Status=N'Quarantine'" &
                            " WHERE i.Del=0 AND (@instrument=0 OR i.IDNumber=@instrument)" &
                            " AND ISNULL(m.MessageType,N'') LIKE N'ORU%' AND ISNULL(m.ProcessingID,N'')<>N'Q'" &
                            " AND (q.StatusReason LIKE @unit OR q.StatusReason LIKE @percent OR q.StatusReason LIKE @collect)" &
                            " AND NOT EXISTS(SELECT 1 FROM dbo.TblMedicalServiceExecution e WHERE e.MedicalServiceID=q.MedicalServiceID AND e.Status IN (N'Completed',N'Cancelled'))" &
                            " ORDER BY q.MessageID DESC,q.IDNumber")
                Add(query, "@instrument", SqlDbType.BigInt, instrumentId)
                Add(query, "@unit", SqlDbType.NVarChar, "وحدة الجهاز %", 300)
                Add(query, "@percent", SqlDbType.NVarChar, "النسبة بعد التحويل %", 300)
                Add(query, "@collect", SqlDbType.NVarChar, "العينة % لم %جمع بعد%", 300)
                held = ReadTable(query)
            End Using
        End Using
        If held.Rows.Count = 0 Then Return 0
        Return RestageHeld(connectionString, user, held)
    End Function

    ' Once per process and connection string, the first received message starts the catch-up.
    Private Shared ReadOnly catchUpStarted As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Only the caller that first adds the connection string queues the work, under a lock; the
    ''' catch-up then runs on a thread pool thread for all instruments with user 0, and its
    ''' exceptions are traced, never thrown.
    ''' </summary>
    Friend Shared Sub QueueUnitHeldCatchUp(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        SyncLock catchUpStarted
            If Not catchUpStarted.Add(connectionString) Then Exit Sub
        End SyncLock
        Threading.ThreadPool.QueueUserWorkItem(Sub(state)
                                                   Try
                                                       ReprocessUnitHeld(connectionString, 0, 0)
                                                   Catch ex As Exception
                                                       Trace.TraceWarning("Lab device catch-up: " & ex.GetType().Name & ": " & ex.Message)
                                                   End Try
                                               End Sub)
    End Sub

    ''' <summary>
    ''' Ignores every live row of a message with the operator's reason and marks the message
    ''' Ignored. Applied messages are refused. Because ResolvedBy is set, ReprocessMessage and
    ''' ReadReprocessCandidates leave the message alone afterwards.
    ''' </summary>
    Public Shared Sub IgnoreMessage(connectionString As String, user As Long, messageId As Long, reason As String)
        If String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("اكتب سبب التجاهل.")
        Using connection = OpenReady(connectionString)
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(message, "EiadaNo"), "Complete", 0, 0, False)
            If S(message, "Status") = "Applied" Then Throw New InvalidOperationException("هذه الرسالة طُبقت فعلًا على نتيجة محفوظة.")
            ' Both updates run as one batch on one command, with the reason clipped to 300
            ' characters.
            Using command = Cmd(connection, Nothing, "UPDATE dbo.TblLabDeviceResult SET Status=N'Ignored',ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME(),StatusReason=@reason" &
                                " WHERE MessageID=@message AND Status IN (N'Pending',N'Quarantine',N'Unrequested')" &
                                "; UPDATE dbo.TblLabDeviceMessage SET Status=N'Ignored',ErrorText=@reason WHERE IDNumber=@message")
                Add(command, "@user", SqlDbType.BigInt, user)
                Add(command, "@reason", SqlDbType.NVarChar, Clip(reason.Trim(), 300), 300)
                Add(command, "@message", SqlDbType.BigInt, messageId)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Lists live device values for one request, meaning one bill, document type, patient and
    ''' clinic. It joins values whose service belongs to the request with values on the request's
    ''' tubes from the clinic's instruments, which also catches values that never reached a service;
    ''' UNION removes rows found both ways.
    ''' </summary>
    Public Shared Function ReadRequestAttention(connectionString As String, user As Long, context As MedicalServiceContext) As DataTable
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then Throw New ArgumentException("اختر طلب مختبر محفوظًا.")
        Using connection = OpenReady(connectionString)
            Dim current = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, current.FatoraID, current.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, current.EiadaNo, "Read", current.SourceEncounterID, current.SickNo, False)
            If Not current.IsLab OrElse current.SickNo <> context.SickNo OrElse current.EiadaNo <> context.EiadaNo Then Throw New UnauthorizedAccessException("هوية التحليل لا تطابق الطلب.")
            Using command = Cmd(connection, Nothing, ";WITH svc AS (SELECT e.MedicalServiceID FROM dbo.TblMedicalServiceExecution e WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.SickNo=@sick AND e.EiadaNo=@clinic)," &
                                "tubes AS (SELECT s.IDNumber FROM dbo.TblLabSpecimen s WHERE s.FatoraID=@bill AND s.DocumentType=@type AND s.SickNo=@sick AND s.EiadaNo=@clinic AND ISNULL(s.Del,0)=0)," &
                                "hit AS (SELECT r.IDNumber FROM dbo.TblLabDeviceResult r JOIN svc ON svc.MedicalServiceID=r.MedicalServiceID WHERE r.Status IN (N'Pending',N'Quarantine',N'Unrequested')" &
                                " UNION SELECT r.IDNumber FROM dbo.TblLabDeviceResult r JOIN dbo.TblLabInstrument d ON d.IDNumber=r.InstrumentID AND d.EiadaNo=@clinic JOIN tubes ON tubes.IDNumber=r.SpecimenID WHERE r.Status IN (N'Pending',N'Quarantine',N'Unrequested'))" &
                                " SELECT " & AttentionColumns & LabResultService.SampleCodeColumn("s") & " SampleCode" &
                                " FROM hit JOIN dbo.TblLabDeviceResult r ON r.IDNumber=hit.IDNumber" &
                                " JOIN dbo.TblLabDeviceMessage m ON m.IDNumber=r.MessageID JOIN dbo.TblLabInstrument i ON i.IDNumber=r.InstrumentID LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=r.TemplateFieldID LEFT JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID LEFT JOIN dbo.TblLabSpecimen s ON s.IDNumber=r.SpecimenID ORDER BY m.ReceivedAt DESC,r.MessageID DESC,r.IDNumber")
                Add(command, "@bill", SqlDbType.BigInt, current.FatoraID)
                Add(command, "@type", SqlDbType.BigInt, current.DocumentType)
                Add(command, "@sick", SqlDbType.BigInt, current.SickNo)
                Add(command, "@clinic", SqlDbType.BigInt, current.EiadaNo)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ' Reads one clinic's result messages that still hold values needing the operator's attention.
    Public Shared Function ReadAttentionMessages(connectionString As String, user As Long, clinic As Long) As DataTable
        Using connection = OpenReady(connectionString)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0, 0, False)
            ' Preview joins up to the first three held values as name (or code) and raw value with
            ' the Arabic comma; FOR XML PATH concatenates them and STUFF drops the leading
            ' two-character separator. The specimen shown is the newest one named by a row that is
            ' not Superseded.
            Using command = Cmd(connection, Nothing, "SELECT m.IDNumber MessageID,m.InstrumentID,i.InstrumentName,m.ReceivedAt," &
                                "ISNULL(m.SampleID,N'') SampleID,m.Status,ISNULL(m.ErrorText,N'') ErrorText,ISNULL(c.AttentionCount,0) AttentionCount," &
                                "t.SpecimenID,ISNULL(" & LabResultService.SampleCodeColumn("s") & ",N'') SampleCode," &
                                "ISNULL((SELECT TOP(1) k.SickName FROM dbo.TblSick k WHERE k.SickNo=s.SickNo),N'') SickName," &
                                "ISNULL(STUFF((SELECT TOP(3) N'، '+ISNULL(NULLIF(x.DeviceName,N''),x.DeviceCode)+N' '+ISNULL(x.RawValue,N'')" &
                                " FROM dbo.TblLabDeviceResult x WHERE x.MessageID=m.IDNumber AND x.Status IN (N'Quarantine',N'Unrequested') ORDER BY x.IDNumber" &
                                " FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') Preview " &
                                AttentionMessageFrom &
                                "OUTER APPLY (SELECT COUNT(*) AttentionCount FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.Status IN (N'Quarantine',N'Unrequested')) c" &
                                " OUTER APPLY (SELECT TOP(1) r.SpecimenID FROM dbo.TblLabDeviceResult r WHERE r.MessageID=m.IDNumber AND r.SpecimenID IS NOT NULL AND r.Status<>N'Superseded' ORDER BY r.IDNumber DESC) t" &
                                " LEFT JOIN dbo.TblLabSpecimen s ON s.IDNumber=t.SpecimenID " &
                                AttentionMessageWhere &
                                "ORDER BY m.ReceivedAt DESC,m.IDNumber DESC")
                Add(command, "@clinic", SqlDbType.BigInt, clinic)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the message's live rows, Pending included, so the operator sees values already on
    ''' their way next to those needing a decision.
    ''' </summary>
    Public Shared Function ReadMessageAttention(connectionString As String, user As Long, messageId As Long) As DataTable
        Using connection = OpenReady(connectionString)
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(message, "EiadaNo"), "Read", 0, 0, False)
            Using command = Cmd(connection, Nothing, "SELECT " & AttentionColumns & LabResultService.SampleCodeColumn("s") & " SampleCode" &
                                " FROM dbo.TblLabDeviceResult r JOIN dbo.TblLabDeviceMessage m ON m.IDNumber=r.MessageID" &
                                " JOIN dbo.TblLabInstrument i ON i.IDNumber=r.InstrumentID LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=r.TemplateFieldID" &
                                " LEFT JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID LEFT JOIN dbo.TblLabSpecimen s ON s.IDNumber=r.SpecimenID" &
                                " WHERE r.MessageID=@message AND r.Status IN (N'Pending',N'Quarantine',N'Unrequested') ORDER BY r.IDNumber")
                Add(command, "@message", SqlDbType.BigInt, messageId)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' With a saved request, the clinic, bill, document type and patient come from that request
    ''' before authorization, and only that bill's specimens are offered. Otherwise the clinic's
    ''' live specimens saved since yesterday are listed, newest first and at most 300. Tests lists
    ''' the non-cancelled tests tied to each specimen.
    ''' </summary>
    Public Shared Function ReadLinkCandidates(connectionString As String, user As Long, clinic As Long, request As MedicalServiceContext, sampleHint As String) As DataTable
        Dim table As DataTable
        Dim hint As String
        Dim sampleKind As LabSampleKeyKind
        Dim sampleExact As Boolean
        Using connection = OpenReady(connectionString)
            Dim bill = 0L
            Dim documentType = 0L
            Dim sick = 0L
            If request IsNot Nothing AndAlso request.MedicalServiceID <> Guid.Empty Then
                Dim current = MedicalServiceExecutionService.ReadContext(connection, Nothing, request.MedicalServiceID)
                clinic = current.EiadaNo
                bill = current.FatoraID
                documentType = current.DocumentType
                sick = current.SickNo
            End If
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0, 0, False)
            ' A request links its own bill's specimens; a bare message offers recent registrations of the clinic.
            Using command = Cmd(connection, Nothing, "SELECT TOP(300) s.IDNumber SpecimenID," & LabResultService.SampleCodeColumn("s") & " SampleCode,s.SpecimenStatus,s.SickNo," &
                                "ISNULL((SELECT TOP(1) k.SickName FROM dbo.TblSick k WHERE k.SickNo=s.SickNo),N'') SickName,s.FatoraID," &
                                "ISNULL(STUFF((SELECT N'، '+e.ItemName FROM dbo.TblLabSpecimenService l JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=l.MedicalServiceID" &
                                " WHERE l.SpecimenID=s.IDNumber AND ISNULL(l.Del,0)=0 AND e.Status<>N'Cancelled' ORDER BY e.IDNumber" &
                                " FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') Tests,s.CollectedAt,s.SaveDate" &
                                " FROM dbo.TblLabSpecimen s WHERE s.EiadaNo=@clinic AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'" &
                                " AND (@bill=0 AND s.SaveDate>=DATEADD(day,-1,CONVERT(date,GETDATE())) OR @bill<>0 AND s.FatoraID=@bill AND s.DocumentType=@type AND s.SickNo=@sick)" &
                                " ORDER BY s.SaveDate DESC,s.IDNumber DESC")
                Add(command, "@clinic", SqlDbType.BigInt, clinic)
                Add(command, "@bill", SqlDbType.BigInt, bill)
                Add(command, "@type", SqlDbType.BigInt, documentType)
                Add(command, "@sick", SqlDbType.BigInt, sick)
                table = ReadTable(command)
            End Using
        End Using
        ' A name hint marks the patients of that name; a sample code hint marks none.
        table.Columns.Add("Suggested", GetType(Boolean)).DefaultValue = False
        hint = NormalizePersonName(sampleHint)
        sampleKind = LabResultService.ParseSampleKey(If(sampleHint, "")).Kind
        ' A hint that parses as any sample key other than free text or an insufficient one is
        ' treated as a code, and then no patient is suggested.
        sampleExact = sampleKind <> LabSampleKeyKind.Text AndAlso sampleKind <> LabSampleKeyKind.Insufficient
        For Each item As DataRow In table.Rows
            ' A hint of three or more characters suggests every patient whose normalized name
            ' contains it.
            item("Suggested") = Not sampleExact AndAlso hint.Length >= 3 AndAlso NormalizePersonName(S(item, "SickName")).Contains(hint)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Makes Arabic names comparable: lower-cases, strips harakat and tatweel, folds hamza and
    ''' madda alef forms to bare alef, teh marbuta to heh and alef maksura to yeh, then collapses
    ''' whitespace runs to one space.
    ''' </summary>
    Friend Shared Function NormalizePersonName(value As String) As String
        Dim normalized = (If(value, "")).Trim().ToLowerInvariant()
        normalized = Regex.Replace(normalized, "[ً-ْـ]", "")
        normalized = normalized.Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Replace("ى", "ي")
        Return Regex.Replace(normalized, "\s+", " ")
    End Function

    Public Shared Sub IgnoreValue(connectionString As String, user As Long, resultId As Long, reason As String)
        If String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("اكتب سبب التجاهل.")
        Using connection = OpenReady(connectionString)
            Dim messageId As Long
            Dim status As String
            Using command = Cmd(connection, Nothing, "SELECT MessageID,Status FROM dbo.TblLabDeviceResult WHERE IDNumber=@id")
                Add(command, "@id", SqlDbType.BigInt, resultId)
                Dim table = ReadTable(command)
                If table.Rows.Count <> 1 Then Throw New InvalidOperationException("قيمة الجهاز غير موجودة.")
                messageId = N(table.Rows(0), "MessageID")
                status = S(table.Rows(0), "Status")
            End Using
            Dim message = ReadMessageRow(connection, Nothing, messageId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(message, "EiadaNo"), "Complete", 0, 0, False)
            If status = "Applied" Then Throw New InvalidOperationException("هذه القيمة طُبقت فعلًا على نتيجة محفوظة.")
            If status <> "Pending" AndAlso status <> "Quarantine" AndAlso status <> "Unrequested" Then Return
            Using tx = connection.BeginTransaction()
                Try
                    ' The row update repeats the status condition, so a value that changed status
                    ' after it was read is not ignored twice.
                    Using command = Cmd(connection, tx, "UPDATE dbo.TblLabDeviceResult SET Status=N'Ignored',ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME(),StatusReason=@reason WHERE IDNumber=@id AND Status IN (N'Pending',N'Quarantine',N'Unrequested'); " &
                                        MessageRerateSql)
                        Add(command, "@user", SqlDbType.BigInt, user)
                        Add(command, "@reason", SqlDbType.NVarChar, Clip(reason.Trim(), 300), 300)
                        Add(command, "@id", SqlDbType.BigInt, resultId)
                        Add(command, "@message", SqlDbType.BigInt, messageId)
                        command.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                Catch
                    Try
                        tx.Rollback()
                    Catch ex As InvalidOperationException
                    Catch ex As SqlException
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds per-bill counts of Pending values and of values needing review, plus the number of
    ''' attention messages; a clinic of 0 or less returns empty counts.
    ''' </summary>
    Public Shared Function ReadAttentionCounts(connectionString As String, clinic As Long) As LabDeviceAttentionCounts
        Dim result As New LabDeviceAttentionCounts
        If clinic <= 0 Then Return result
        Using connection = OpenReady(connectionString)
            ' Per bill: pending values and values needing review; then the number of messages needing attention.
            Using command = Cmd(connection, Nothing, "SELECT x.FatoraID,x.DocumentType,SUM(CASE WHEN x.Status=N'Pending' THEN 1 ELSE 0 END) PendingCount," &
                                "SUM(CASE WHEN x.Status IN (N'Quarantine',N'Unrequested') THEN 1 ELSE 0 END) AttentionCount FROM" &
                                " (SELECT r.IDNumber,e.FatoraID,e.DocumentType,r.Status FROM dbo.TblLabDeviceResult r" &
                                " JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID WHERE r.Status IN (N'Pending',N'Quarantine',N'Unrequested') AND e.EiadaNo=@clinic AND e.Status<>N'Cancelled' AND (r.Status=N'Pending' OR e.Status<>N'Completed')" &
                                " UNION ALL SELECT r.IDNumber,s.FatoraID,s.DocumentType,r.Status FROM dbo.TblLabDeviceResult r" &
                                " JOIN dbo.TblLabSpecimen s ON s.IDNumber=r.SpecimenID AND ISNULL(s.Del,0)=0 AND s.EiadaNo=@clinic" &
                                " JOIN dbo.TblLabInstrument d ON d.IDNumber=r.InstrumentID AND d.EiadaNo=@clinic" &
                                " WHERE r.MedicalServiceID IS NULL AND r.Status IN (N'Quarantine',N'Unrequested')) x" &
                                " GROUP BY x.FatoraID,x.DocumentType; SELECT COUNT(*) " & AttentionMessageFrom & AttentionMessageWhere)
                Add(command, "@clinic", SqlDbType.BigInt, clinic)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim key = Convert.ToInt64(reader("FatoraID"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) & "|" & Convert.ToInt64(reader("DocumentType"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                        Dim pending = Convert.ToInt32(reader("PendingCount"), CultureInfo.InvariantCulture)
                        Dim attention = Convert.ToInt32(reader("AttentionCount"), CultureInfo.InvariantCulture)
                        If pending > 0 Then result.Pending(key) = pending
                        If attention > 0 Then result.Attention(key) = attention
                    End While
                    ' The second result set is the message count built from the same FROM and
                    ' WHERE as ReadAttentionMessages.
                    If reader.NextResult() AndAlso reader.Read() Then result.AttentionMessages = Convert.ToInt32(reader(0), CultureInfo.InvariantCulture)
                End Using
            End Using
        End Using
        Return result
    End Function
End Class
