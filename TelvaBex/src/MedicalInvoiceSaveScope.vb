' Tracks one save of an invoice's hospital-service lines against the service execution log,
' holding an invoice lock with a Session owner on its own connection until Dispose releases it.
' The constructor checks the bill, document type and patient, then fixes a baseline of the saved
' lines, either read fresh or restored from the XML snapshot left by an unfinished earlier
' attempt. Callers validate and prepare their drafts, which stamps this attempt's GUID and the
' snapshot on the invoice state row, bind each saved line to its prepared GUID, then finish with
' PublishInvoice or PublishDeletedInvoice. Publishing writes missing execution rows, cancels
' services that left the invoice, and clears the state row only while this attempt still owns it.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Xml

''' <summary>
''' Guards an invoice save: changed service lines need a new service GUID,
''' and removed lines are published to the service execution log.
''' </summary>
Public NotInheritable Class MedicalInvoiceSaveScope
    Implements IDisposable

    ''' <summary>
    ''' Opened by the constructor and used by every query and transaction here, so the session lock
    ''' and all reads and writes share one connection until Dispose.
    ''' </summary>
    Private ReadOnly connection As SqlConnection
    Private ReadOnly bill As Long
    Private ReadOnly documentType As Long
    Private ReadOnly sick As Long
    Private ReadOnly user As Long
    ''' <summary>
    ''' Service lines as they stood when this save began, with SickNo, SourceEncounterID and
    ''' RequestedDate columns; every check and cancellation compares against it, and it is what the
    ''' snapshot XML stores.
    ''' </summary>
    Private ReadOnly baseline As DataTable
    ''' <summary>
    ''' Written to the state row's AttemptID by PrepareInvoiceChanges; the closing update in either
    ''' publish method matches it, so a later scope that re-prepares the same invoice takes
    ''' ownership away from this one.
    ''' </summary>
    Private ReadOnly attempt As Guid = Guid.NewGuid()
    ''' <summary>
    ''' Set only after PrepareInvoiceChanges commits; holds copies keyed by GUID, and PublishInvoice
    ''' requires the persisted lines to be exactly this set.
    ''' </summary>
    Private drafts As Dictionary(Of Guid, MedicalServiceLineDraft)
    ''' <summary>
    ''' Trimmed cancellation reasons from PrepareInvoiceChanges, keyed by service GUID; services
    ''' without an entry get a default or caller-supplied reason when cancelled.
    ''' </summary>
    Private reasons As Dictionary(Of Guid, String)
    ''' <summary>
    ''' sessionLockHeld is set only after LockInvoice returns, so Dispose never tries to release a
    ''' lock this instance did not obtain.
    ''' </summary>
    Private prepared, published, disposed, sessionLockHeld As Boolean

    ''' <summary>
    ''' The actor is not range-checked here; it goes to Authorize and to the UpdatedBy and CreatedBy
    ''' columns of every write.
    ''' </summary>
    Friend Sub New(cs As String, billId As Long, typeId As Long, sickId As Long, actor As Long)
        If billId <= 0 OrElse typeId <= 0 OrElse sickId <= 0 Then Throw New ArgumentException("Invoice, document type and patient identifiers are required.")
        bill = billId : documentType = typeId : sick = sickId : user = actor
        ' Assigned before the Try, so if opening fails nothing is left to dispose; any later
        ' failure disposes the connection and releases the lock through the Catch.
        connection = MedicalServiceExecutionService.OpenConnection(cs)
        Dim replacing As Boolean
        Try
            ' Taken before any read so the baseline and the state row cannot change under a
            ' concurrent save of the same invoice; it stays held until Dispose.
            MedicalServiceExecutionService.LockInvoice(connection, Nothing, bill, "Session", "Exclusive")
            sessionLockHeld = True
            ' Checks that the actor may save invoices, with zero for clinic, encounter and
            ' patient.
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, 0, "InvoiceSave", 0, 0, False)

            ' The document type must be an existing TblSheet entry.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@type")
                ' Exactly one TblSheet row must match; zero or several both reject the type.
                MedicalServiceExecutionService.Add(command, "@type", SqlDbType.BigInt, documentType, 0)
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("Use the saved TblSheet document type identifier.")
            End Using
            ' Visible hospital-service lines of this bill under any other document type block the
            ' save, so the baseline never mixes document types.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@bill AND HospitalInfo=N'fat_khedma' AND ISNULL(HideRow,0)=0 AND ISNULL(DocumentType,0)<>@type")
                MedicalServiceExecutionService.Key(command, bill, documentType)
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("The existing hospital lines belong to another document type.")
            End Using

            Dim stateTable As DataTable
            ' At most one state row per bill is allowed; it records which patient and document
            ' type the bill's publication belongs to and whether an attempt was left mid-publish.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, Nothing, "SELECT DocumentType,SickNo,IsPublishing,SnapshotXml FROM dbo.TblMedicalServiceInvoiceState WHERE FatoraID=@bill")
                MedicalServiceExecutionService.Add(command, "@bill", SqlDbType.BigInt, bill, 0)
                stateTable = MedicalServiceExecutionService.Table(command)
            End Using
            ' Two or more rows mean the bill cannot be tied to a single scope, so the save stops
            ' before reading lines.
            If stateTable.Rows.Count > 1 Then Throw New InvalidOperationException("Ambiguous medical invoice publication scope.")
            If stateTable.Rows.Count = 1 Then
                Dim state = stateTable.Rows(0)
                ' An existing state row pins the bill to its patient and document type; a mismatch
                ' on either field rejects the save.
                If MedicalServiceExecutionService.Number(state, "DocumentType") <> documentType OrElse MedicalServiceExecutionService.Number(state, "SickNo") <> sick Then Throw New InvalidOperationException("The invoice publication scope belongs to another patient or document type.")
                ' IsPublishing left at 1 means an earlier attempt prepared but never cleared its
                ' gate; its snapshot, not the current lines, becomes the baseline, so services
                ' removed by that attempt are still tracked.
                If CBool(state("IsPublishing")) Then
                    replacing = True
                    ' Deserialize throws when the snapshot is blank, so a pending attempt without
                    ' one cannot proceed.
                    baseline = Deserialize(MedicalServiceExecutionService.Str(state, "SnapshotXml"))
                End If
            End If

            ' The header supplies the encounter and requested date copied onto fresh baseline
            ' rows; replacing tells Header that a pending attempt is being taken over.
            Dim header As DataRow = MedicalServiceExecutionService.Header(connection, Nothing, bill, sick, True, replacing)
            ' Only a fresh read needs the extra columns and GUIDs; a restored snapshot already
            ' carries them from when it was written.
            If baseline Is Nothing Then
                baseline = MedicalServiceExecutionService.ReadLines(connection, Nothing, bill, documentType)
                ' These columns make each baseline row self-contained, so a removed service can
                ' later be inserted into the execution log and authorized without re-reading the
                ' header.
                baseline.Columns.Add("SickNo", GetType(Long))
                baseline.Columns.Add("SourceEncounterID", GetType(Long))
                baseline.Columns.Add("RequestedDate", GetType(Date))
                For Each row As DataRow In baseline.Rows
                    ' A saved line without a GUID gets a new in-memory identity; the caller sees
                    ' it through OldLines and must reuse it in its drafts, or the line counts as
                    ' removed.
                    If row.IsNull("MedicalServiceID") Then row("MedicalServiceID") = Guid.NewGuid()
                    row("SickNo") = sick
                    ' With no header the encounter is 0, which InsertExecution stores as NULL; the
                    ' requested date falls back to the current local time.
                    row("SourceEncounterID") = If(header Is Nothing, 0L, MedicalServiceExecutionService.Number(header, "SourceEncounterID"))
                    row("RequestedDate") = If(header Is Nothing OrElse header.IsNull("RequestedDate"), Date.Now, CDate(header("RequestedDate")))
                Next
            End If
        Catch
            ' Releases the lock and closes the connection before rethrowing, because a failed
            ' constructor leaves the caller no instance to dispose.
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The baseline with its assigned GUIDs, which callers need to build drafts that keep unchanged
    ''' services' identities.
    ''' </summary>
    Public ReadOnly Property OldLines As DataTable
        Get
            CheckUsable()
            ' A copy, so caller edits cannot alter the baseline that validation, the snapshot and
            ' cancellation rely on.
            Return baseline.Copy()
        End Get
    End Property

    ''' <summary>
    ''' Every public member calls this first; once published the scope cannot prepare, bind or
    ''' publish again.
    ''' </summary>
    Private Sub CheckUsable()
        If disposed Then Throw New ObjectDisposedException("MedicalInvoiceSaveScope")
        If published Then Throw New InvalidOperationException("This invoice scope has already published.")
    End Sub

    ''' <summary>
    ''' Null input throws; an empty list is valid and yields an empty map, which
    ''' PublishDeletedInvoice requires.
    ''' </summary>
    Private Shared Function DraftsById(lines As IEnumerable(Of MedicalServiceLineDraft)) As Dictionary(Of Guid, MedicalServiceLineDraft)
        If lines Is Nothing Then Throw New ArgumentNullException(NameOf(lines))
        Dim result As New Dictionary(Of Guid, MedicalServiceLineDraft)
        For Each line In lines
            ' DocNo may be 0 while ItemID, EiadaNo and Quantity must be positive; one bad draft
            ' rejects the whole list before anything is recorded.
            If line Is Nothing OrElse line.MedicalServiceID = Guid.Empty OrElse line.ItemID <= 0 OrElse line.EiadaNo <= 0 OrElse line.DocNo < 0 OrElse line.Quantity <= 0D Then Throw New ArgumentException("Each service draft requires a unique GUID, item, provider clinic and positive quantity.")
            If result.ContainsKey(line.MedicalServiceID) Then Throw New ArgumentException("Duplicate medical service GUID in invoice drafts.")
            ' Copy each draft so later changes to the caller's objects
            ' do not alter the prepared service identities.
            result.Add(line.MedicalServiceID, New MedicalServiceLineDraft(line.MedicalServiceID, line.ItemID, line.EiadaNo, line.DocNo, line.Quantity))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Compares the four fields that define a service's identity beyond its GUID; quantities
    ''' compare as decimals, so a stored 2.0 matches a draft quantity of 2.
    ''' </summary>
    Private Shared Function Matches(row As DataRow, line As MedicalServiceLineDraft) As Boolean
        Return MedicalServiceExecutionService.Number(row, "ItemID") = line.ItemID AndAlso MedicalServiceExecutionService.Number(row, "EiadaNo") = line.EiadaNo AndAlso MedicalServiceExecutionService.Number(row, "DocNo") = line.DocNo AndAlso Convert.ToDecimal(row("Quantity"), CultureInfo.InvariantCulture) = line.Quantity
    End Function

    ''' <summary>
    ''' Reports only baseline services that are missing or altered; drafts with GUIDs absent from
    ''' the baseline are new services and never appear in the result.
    ''' </summary>
    Public Function ValidateInvoiceChanges(lines As IEnumerable(Of MedicalServiceLineDraft)) As DataTable
        CheckUsable()
        Dim drafts = DraftsById(lines)
        Dim result As New DataTable("Changes")
        result.Columns.Add("MedicalServiceID", GetType(Guid))
        result.Columns.Add("ChangeType", GetType(String))
        result.Columns.Add("HasEvidence", GetType(Boolean))
        result.Columns.Add("RequiresCancellation", GetType(Boolean))
        ' Example: baseline A and B, drafts A unchanged, B with quantity 2 instead of 1, and new
        ' C: the result holds one row, B as Changed; omitting B instead gives Removed.
        For Each old As DataRow In baseline.Rows
            Dim id = CType(old("MedicalServiceID"), Guid)
            Dim replacement As MedicalServiceLineDraft = Nothing
            ' TryGetValue leaves replacement Nothing when the GUID is absent, and the OrElse keeps
            ' Matches from being called with it.
            Dim removed = Not drafts.TryGetValue(id, replacement)
            If removed OrElse Not Matches(old, replacement) Then
                ' HasEvidence comes from ProtectedLine on the baseline row; RequiresCancellation
                ' is true only when that evidence exists and the service is not already Cancelled.
                Dim evidence = MedicalServiceExecutionService.ProtectedLine(old)
                Dim alreadyCancelled = MedicalServiceExecutionService.Str(old, "Status") = "Cancelled"
                ' Removal of a clean ordered service is an invoice correction,
                ' not a clinical cancellation workflow.
                result.Rows.Add(id, If(removed, "Removed", "Changed"), evidence, evidence AndAlso Not alreadyCancelled)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Must succeed once before binding or publishing; a failure rolls back and leaves prepared
    ''' False, so it can be retried with corrected input.
    ''' </summary>
    Public Sub PrepareInvoiceChanges(lines As IEnumerable(Of MedicalServiceLineDraft), cancellationReasons As Dictionary(Of Guid, String))
        CheckUsable()
        If prepared Then Throw New InvalidOperationException("The invoice mutation was already prepared.")
        Dim current As Dictionary(Of Guid, MedicalServiceLineDraft) = DraftsById(lines)
        ' Validates the copies in current, so the checks and the stored drafts come from the same
        ' snapshot of the caller's list.
        Dim validation = ValidateInvoiceChanges(current.Values)
        Dim selectedReasons As New Dictionary(Of Guid, String)
        For Each change As DataRow In validation.Rows
            Dim id As Guid = CType(change("MedicalServiceID"), Guid)
            ' A changed service must come in under a new GUID, which turns the old one into a
            ' removal and the new one into a fresh service.
            If CStr(change("ChangeType")) = "Changed" Then Throw New InvalidOperationException("Changed item, provider or quantity requires a replacement GUID. Do not reuse a service identity.")
            Dim reason As String = Nothing
            If cancellationReasons IsNot Nothing Then cancellationReasons.TryGetValue(id, reason)
            ' Only a removal of a service with evidence that is not yet cancelled needs a reason;
            ' other removals may still carry one.
            If CBool(change("RequiresCancellation")) AndAlso String.IsNullOrWhiteSpace(reason) Then Throw New InvalidOperationException("Removing a documented or started service requires an explicit cancellation reason.")
            ' A blank reason for a service that does not need one is simply not kept, which then
            ' fails the key check below if it was supplied.
            If Not String.IsNullOrWhiteSpace(reason) Then selectedReasons.Add(id, reason.Trim())
        Next
        ' Every supplied key must be a removed service with a non-blank reason; a key for an
        ' unchanged, new or unknown GUID rejects the whole call. Example: reasons {B: " stopped "}
        ' with B removed stores "stopped".
        If cancellationReasons IsNot Nothing AndAlso cancellationReasons.Keys.Any(Function(id) Not selectedReasons.ContainsKey(id)) Then Throw New ArgumentException("Cancellation reasons must identify removed services only and cannot be blank.")

        ' Serializable isolation keeps the item, clinic and execution rows read here from changing
        ' before the gate is written and committed.
        Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
            For Each draft In current.Values
                ' The count must be exactly one, so a non-service item, a deleted clinic, or any
                ' other count rejects the draft.
                Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT COUNT(*) FROM dbo.TblItem i JOIN dbo.TblEiada c ON c.EiadaNo=@clinic WHERE i.ItemID=@item AND i.ItemType=1 AND ISNULL(c.Del,0)=0")
                    MedicalServiceExecutionService.Add(command, "@clinic", SqlDbType.BigInt, draft.EiadaNo, 0)
                    MedicalServiceExecutionService.Add(command, "@item", SqlDbType.BigInt, draft.ItemID, 0)
                    If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("The draft item is not a hospital service or its provider clinic is unavailable.")
                End Using
                ' An existing execution row must belong to this invoice,
                ' patient and provider, and to a service of the baseline.
                Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT FatoraID,DocumentType,SickNo,ItemID,EiadaNo,DocNo,Quantity FROM dbo.TblMedicalServiceExecution WHERE MedicalServiceID=@id")
                    MedicalServiceExecutionService.Add(command, "@id", SqlDbType.UniqueIdentifier, draft.MedicalServiceID, 0)
                    ' Only a draft whose GUID already has an execution row is checked; a GUID with
                    ' no row is a new service.
                    Dim executions = MedicalServiceExecutionService.Table(command)
                    If executions.Rows.Count > 0 Then
                        Dim row = executions.Rows(0)
                        ' The existing execution row must carry this bill, document type and
                        ' patient and the same item, clinic, doc number and quantity as the draft.
                        If MedicalServiceExecutionService.Number(row, "FatoraID") <> bill OrElse MedicalServiceExecutionService.Number(row, "DocumentType") <> documentType OrElse MedicalServiceExecutionService.Number(row, "SickNo") <> sick OrElse Not Matches(row, draft) Then Throw New InvalidOperationException("A service GUID cannot move between invoices, patients or providers.")
                        ' Identity reuse is blocked by matching against the save-start baseline.
                        If Not baseline.AsEnumerable().Any(Function(old) CType(old("MedicalServiceID"), Guid) = draft.MedicalServiceID) Then Throw New InvalidOperationException("A previously removed service GUID cannot be reintroduced; create a replacement.")
                    End If
                End Using
            Next
            ' Removals that need cancellation are authorized against the
            ' baseline row's clinic and requesting encounter.
            For Each change As DataRow In validation.Rows
                If CBool(change("RequiresCancellation")) Then
                    Dim oldRow = baseline.AsEnumerable().Single(Function(row) CType(row("MedicalServiceID"), Guid) = CType(change("MedicalServiceID"), Guid))
                    ' Passes the removed service's own clinic and requesting encounter, so
                    ' permission is checked where the service was ordered and not for the invoice
                    ' in general.
                    MedicalServiceExecutionService.Authorize(connection, tx, user, MedicalServiceExecutionService.Number(oldRow, "EiadaNo"), "Cancel", MedicalServiceExecutionService.Number(oldRow, "SourceEncounterID"), sick, False)
                End If
            Next
            ' The update also filters on SickNo, so a state row for this bill and type held by
            ' another patient updates zero rows and fails the count check; the snapshot lets a
            ' later scope recover this baseline if publication never finishes.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "IF EXISTS(SELECT 1 FROM dbo.TblMedicalServiceInvoiceState WHERE FatoraID=@bill AND DocumentType=@type) UPDATE dbo.TblMedicalServiceInvoiceState SET IsPublishing=1,AttemptID=@attempt,SnapshotXml=@xml,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE FatoraID=@bill AND DocumentType=@type AND SickNo=@sick; ELSE INSERT dbo.TblMedicalServiceInvoiceState(FatoraID,DocumentType,SickNo,IsPublishing,AttemptID,SnapshotXml,UpdatedAt,UpdatedBy) VALUES(@bill,@type,@sick,1,@attempt,@xml,SYSUTCDATETIME(),@user);")
                MedicalServiceExecutionService.Key(command, bill, documentType)
                MedicalServiceExecutionService.Add(command, "@sick", SqlDbType.BigInt, sick, 0)
                MedicalServiceExecutionService.Add(command, "@attempt", SqlDbType.UniqueIdentifier, attempt, 0)
                MedicalServiceExecutionService.Add(command, "@xml", SqlDbType.NVarChar, Serialize(baseline), -1)
                MedicalServiceExecutionService.Add(command, "@user", SqlDbType.BigInt, user, 0)
                ' Exactly one row must be inserted or updated; any other count rolls back the
                ' whole preparation.
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("The invoice publication gate changed.")
            End Using
            tx.Commit()
        End Using
        ' Stored only after the commit, so a failed preparation never leaves half-set drafts or
        ' reasons behind.
        drafts = current : reasons = selectedReasons : prepared = True
    End Sub

    ''' <summary>
    ''' Expects the caller to have saved the revised lines and bound each to its GUID; it checks
    ''' them against the prepared drafts, then logs and cancels inside one serializable transaction.
    ''' </summary>
    Public Sub PublishInvoice()
        CheckUsable()
        If Not prepared Then Throw New InvalidOperationException("Validate and prepare invoice changes before financial mutation.")
        Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
            ' Reads the header again inside the transaction, so the encounter and requested date
            ' are the ones current at publication.
            Dim header = MedicalServiceExecutionService.Header(connection, tx, bill, sick, False, False)
            Dim encounter = MedicalServiceExecutionService.Number(header, "SourceEncounterID")
            ' An encounter of zero or less means none is linked, and the ownership check is
            ' skipped.
            If encounter > 0 Then
                Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT COUNT(*) FROM dbo.TblDoctorEncounter WHERE IDNumber=@encounter AND SickNo=@sick AND ISNULL(Del,0)=0")
                    MedicalServiceExecutionService.Add(command, "@encounter", SqlDbType.BigInt, encounter, 0)
                    MedicalServiceExecutionService.Add(command, "@sick", SqlDbType.BigInt, sick, 0)
                    If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("The requesting encounter does not belong to this invoice patient.")
                End Using
            End If
            ' The document type is re-checked because the lines were saved after the constructor's
            ' check.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@bill AND HospitalInfo=N'fat_khedma' AND ISNULL(HideRow,0)=0 AND ISNULL(DocumentType,0)<>@type")
                MedicalServiceExecutionService.Key(command, bill, documentType)
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("The persisted hospital lines have a different TblSheet document type.")
            End Using

            Dim persisted = MedicalServiceExecutionService.ReadLines(connection, tx, bill, documentType)
            ' Equal counts plus the unique, known GUID check below make the persisted GUIDs
            ' exactly the drafts' GUIDs; a missing or extra line fails here.
            If persisted.Rows.Count <> drafts.Count Then Throw New InvalidOperationException("Persisted service count differs from the prepared invoice. Publication was not performed.")
            Dim seen As New HashSet(Of Guid)
            For Each row As DataRow In persisted.Rows
                If row.IsNull("MedicalServiceID") Then Throw New InvalidOperationException("Persist the prepared GUID on every hospital service line before publishing.")
                Dim id = CType(row("MedicalServiceID"), Guid), draft As MedicalServiceLineDraft = Nothing
                ' seen.Add fails on a repeated GUID; the collected set later identifies which
                ' baseline services were dropped.
                If Not seen.Add(id) OrElse Not drafts.TryGetValue(id, draft) OrElse Not Matches(row, draft) Then Throw New InvalidOperationException("Persisted service identity or provider does not match the prepared invoice.")
                ' Services carried over from the baseline must keep their lab result and lab
                ' number through the rewrite; new services have no prior row and skip this.
                Dim prior = baseline.AsEnumerable().SingleOrDefault(Function(old) CType(old("MedicalServiceID"), Guid) = id)
                If prior IsNot Nothing AndAlso (MedicalServiceExecutionService.Str(row, "LabResult") <> MedicalServiceExecutionService.Str(prior, "LabResult") OrElse MedicalServiceExecutionService.Number(row, "LabMahlolNo") <> MedicalServiceExecutionService.Number(prior, "LabMahlolNo")) Then
                    Throw New InvalidOperationException("The invoice rewrite did not preserve the service laboratory values.")
                End If
                ' UPDLOCK and HOLDLOCK keep the existing execution row locked until commit, so no
                ' other transaction changes it between this check and the insert.
                Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT FatoraID,DocumentType,SickNo,ItemID,EiadaNo,DocNo,Quantity,EiadaTypeNo,LabResult,LabMahlolNo FROM dbo.TblMedicalServiceExecution WITH(UPDLOCK,HOLDLOCK) WHERE MedicalServiceID=@id")
                    MedicalServiceExecutionService.Add(command, "@id", SqlDbType.UniqueIdentifier, id, 0)
                    Dim existing = MedicalServiceExecutionService.Table(command)
                    If existing.Rows.Count > 0 Then
                        Dim previous = existing.Rows(0)
                        ' Besides the fields checked at preparation, the clinic type recorded at
                        ' first publication must equal the persisted line's.
                        If MedicalServiceExecutionService.Number(previous, "FatoraID") <> bill OrElse MedicalServiceExecutionService.Number(previous, "DocumentType") <> documentType OrElse MedicalServiceExecutionService.Number(previous, "SickNo") <> sick OrElse Not Matches(previous, draft) OrElse MedicalServiceExecutionService.Number(previous, "EiadaTypeNo") <> MedicalServiceExecutionService.Number(row, "EiadaTypeNo") Then Throw New InvalidOperationException("A published service identity cannot be reassigned.")
                        ' Lab values already published for a service must equal the persisted
                        ' ones.
                        If MedicalServiceExecutionService.Str(previous, "LabResult") <> MedicalServiceExecutionService.Str(row, "LabResult") OrElse MedicalServiceExecutionService.Number(previous, "LabMahlolNo") <> MedicalServiceExecutionService.Number(row, "LabMahlolNo") Then Throw New InvalidOperationException("Persisted laboratory values differ from the published service evidence.")
                    End If
                End Using
                ' Writes an execution row and a Published event only for a GUID with no row yet;
                ' an existing row is left as it is.
                InsertExecution(tx, row, encounter, If(header.IsNull("RequestedDate"), Date.Now, CDate(header("RequestedDate"))))
            Next

            ' Baseline services missing from the persisted lines were removed
            ' by this revision and are cancelled in the execution log.
            For Each old As DataRow In baseline.Rows
                Dim id = CType(old("MedicalServiceID"), Guid)
                If Not seen.Contains(id) Then
                    ' The removed service is first inserted if it was never published, so the
                    ' cancellation update below always has a row to change.
                    InsertExecution(tx, old, MedicalServiceExecutionService.Number(old, "SourceEncounterID"), CDate(old("RequestedDate")))
                    ' Baseline status Cancelled means no further update or event is written for
                    ' this service.
                    If MedicalServiceExecutionService.Str(old, "Status") <> "Cancelled" Then
                        Dim reason As String = Nothing
                        ' A service with no stored reason needed none at preparation, so the
                        ' default text marks it as unstarted and undocumented.
                        If Not reasons.TryGetValue(id, reason) Then reason = "Unstarted undocumented service removed by successful invoice revision."
                        ' The Status filter makes the update affect zero rows if the service was
                        ' cancelled after the baseline was taken, and the count check then rolls
                        ' back the whole publication.
                        Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "UPDATE dbo.TblMedicalServiceExecution SET Status=N'Cancelled',UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE MedicalServiceID=@id AND Status<>N'Cancelled'")
                            MedicalServiceExecutionService.Add(command, "@user", SqlDbType.BigInt, user, 0)
                            MedicalServiceExecutionService.Add(command, "@id", SqlDbType.UniqueIdentifier, id, 0)
                            If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("Removed service state changed before publication.")
                        End Using
                        ' Records the move from the baseline status to Cancelled together with the
                        ' documentation and lab values the service had at save start.
                        MedicalServiceExecutionService.EventRow(connection, tx, id, "InvoiceCancellation", MedicalServiceExecutionService.Str(old, "Status"), "Cancelled", reason, MedicalServiceExecutionService.Str(old, "Documentation"), MedicalServiceExecutionService.Str(old, "LabResult"), MedicalServiceExecutionService.Number(old, "LabMahlolNo"), user, 0)
                    End If
                End If
            Next
            ' Clears the gate only while AttemptID is still this instance's and IsPublishing is 1;
            ' the snapshot is dropped because the baseline no longer needs recovery.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "UPDATE dbo.TblMedicalServiceInvoiceState SET IsPublishing=0,SnapshotXml=NULL,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE FatoraID=@bill AND DocumentType=@type AND SickNo=@sick AND AttemptID=@attempt AND IsPublishing=1")
                MedicalServiceExecutionService.Key(command, bill, documentType)
                MedicalServiceExecutionService.Add(command, "@sick", SqlDbType.BigInt, sick, 0)
                MedicalServiceExecutionService.Add(command, "@user", SqlDbType.BigInt, user, 0)
                MedicalServiceExecutionService.Add(command, "@attempt", SqlDbType.UniqueIdentifier, attempt, 0)
                ' Zero rows means another attempt re-prepared the invoice; everything written in
                ' this transaction is rolled back.
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("The invoice publish attempt no longer owns its gate.")
            End Using
            ' published is set only after the commit succeeds, so a failed publish leaves the
            ' scope usable and the gate still set.
            tx.Commit() : published = True
        End Using
    End Sub

    ''' <summary>
    ''' Called once per saved line after preparation and before PublishInvoice, which rejects any
    ''' persisted line still lacking its GUID.
    ''' </summary>
    Public Sub BindPersistedLine(lineIndex As Long, serviceId As Guid)
        CheckUsable()
        If Not prepared Then Throw New InvalidOperationException("Prepare the invoice before binding persisted service lines.")
        Dim draft As MedicalServiceLineDraft = Nothing
        ' lineIndex must be positive and serviceId a prepared draft GUID; removed or unknown GUIDs
        ' are rejected.
        If lineIndex <= 0 OrElse Not drafts.TryGetValue(serviceId, draft) Then Throw New ArgumentException("The line must reference a prepared medical service GUID.")
        ' A baseline row exists only for carried-over services; its lab values are restored onto
        ' the line, while new services keep the line's current values.
        Dim priorRow = baseline.AsEnumerable().SingleOrDefault(Function(row) CType(row("MedicalServiceID"), Guid) = serviceId)

        ' Default isolation suffices because the update checks and writes in one statement; each
        ' bound line commits on its own.
        Using tx = connection.BeginTransaction()
            ' The line must match index, item, clinic, doc number (null read as 0) and quantity,
            ' be a visible hospital service of this type, and be unbound or bound to the same
            ' GUID, so binding the same line twice has the same effect as once.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "UPDATE h SET MedicalServiceID=@id,LabResult=CASE WHEN @restore=1 THEN @lab ELSE h.LabResult END,LabMahlolNo=CASE WHEN @restore=1 THEN @mahlol ELSE h.LabMahlolNo END FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@bill AND h.DocumentType=@type AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 AND i.ItemType=1 AND h.LineIndex=@line AND h.ItemID=@item AND h.EiadaNo=@clinic AND ISNULL(h.DocNo,0)=@doc AND h.Kmia=@quantity AND (h.MedicalServiceID IS NULL OR h.MedicalServiceID=@id)")
                MedicalServiceExecutionService.Key(command, bill, documentType)
                MedicalServiceExecutionService.Add(command, "@id", SqlDbType.UniqueIdentifier, serviceId, 0)
                MedicalServiceExecutionService.Add(command, "@line", SqlDbType.BigInt, lineIndex, 0)
                MedicalServiceExecutionService.Add(command, "@item", SqlDbType.BigInt, draft.ItemID, 0)
                MedicalServiceExecutionService.Add(command, "@clinic", SqlDbType.BigInt, draft.EiadaNo, 0)
                MedicalServiceExecutionService.Add(command, "@doc", SqlDbType.BigInt, draft.DocNo, 0)
                MedicalServiceExecutionService.Add(command, "@quantity", SqlDbType.Decimal, draft.Quantity, 0)
                ' The restore flag drives the CASE expressions; with no prior row the empty lab
                ' result and zero lab number are sent but not written.
                MedicalServiceExecutionService.Add(command, "@restore", SqlDbType.Bit, priorRow IsNot Nothing, 0)
                MedicalServiceExecutionService.Add(command, "@lab", SqlDbType.NVarChar, If(priorRow Is Nothing, "", MedicalServiceExecutionService.Str(priorRow, "LabResult")), -1)
                MedicalServiceExecutionService.Add(command, "@mahlol", SqlDbType.BigInt, If(priorRow Is Nothing, 0L, MedicalServiceExecutionService.Number(priorRow, "LabMahlolNo")), 0)
                ' Zero or several matching lines both roll back, so a GUID is never spread over
                ' lines or bound to a line with different fields.
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("A prepared service must bind exactly one matching saved hospital line.")
            End Using
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' For an invoice whose header was deleted: prepare with an empty draft list, then call this to
    ''' log and cancel every baseline service.
    ''' </summary>
    Public Sub PublishDeletedInvoice(reason As String)
        CheckUsable()
        ' An empty draft list at preparation means every baseline service was a removal, so any
        ' that needed one already has a cancellation reason.
        If Not prepared OrElse drafts.Count <> 0 Then Throw New InvalidOperationException("Prepare an empty service draft list before deleting an invoice.")
        If String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("Invoice deletion publication requires a reason.")
        Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
            ' Header is called with its last argument True here, and the header's Del value must
            ' be exactly 1.
            If MedicalServiceExecutionService.Number(MedicalServiceExecutionService.Header(connection, tx, bill, sick, False, True), "Del") <> 1 Then Throw New InvalidOperationException("The persisted invoice header has not been deleted.")
            ' Unlike the save checks, this counts visible hospital lines of every document type on
            ' the bill, and any of them blocks publication.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@bill AND HospitalInfo=N'fat_khedma' AND ISNULL(HideRow,0)=0")
                MedicalServiceExecutionService.Add(command, "@bill", SqlDbType.BigInt, bill, 0)
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("Deleted invoice still has visible hospital lines.")
            End Using
            ' Every baseline service is logged and cancelled unless already Cancelled; an empty
            ' baseline only clears the gate.
            For Each old As DataRow In baseline.Rows
                Dim id = CType(old("MedicalServiceID"), Guid)
                InsertExecution(tx, old, MedicalServiceExecutionService.Number(old, "SourceEncounterID"), CDate(old("RequestedDate")))
                If MedicalServiceExecutionService.Str(old, "Status") <> "Cancelled" Then
                    Dim selected As String = Nothing
                    ' A reason stored at preparation wins over the deletion reason given here,
                    ' which is trimmed when used.
                    If Not reasons.TryGetValue(id, selected) Then selected = reason.Trim()
                    Using update = MedicalServiceExecutionService.CreateCommand(connection, tx, "UPDATE dbo.TblMedicalServiceExecution SET Status=N'Cancelled',UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE MedicalServiceID=@id AND Status<>N'Cancelled'")
                        MedicalServiceExecutionService.Add(update, "@id", SqlDbType.UniqueIdentifier, id, 0)
                        MedicalServiceExecutionService.Add(update, "@user", SqlDbType.BigInt, user, 0)
                        If update.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("Deleted invoice service changed before publication.")
                    End Using
                    MedicalServiceExecutionService.EventRow(connection, tx, id, "InvoiceDeleted", MedicalServiceExecutionService.Str(old, "Status"), "Cancelled", selected, MedicalServiceExecutionService.Str(old, "Documentation"), MedicalServiceExecutionService.Str(old, "LabResult"), MedicalServiceExecutionService.Number(old, "LabMahlolNo"), user, 0)
                End If
            Next
            ' Same ownership-checked release as in PublishInvoice; losing the gate rolls back all
            ' cancellations.
            Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "UPDATE dbo.TblMedicalServiceInvoiceState SET IsPublishing=0,SnapshotXml=NULL,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE FatoraID=@bill AND DocumentType=@type AND SickNo=@sick AND AttemptID=@attempt AND IsPublishing=1")
                MedicalServiceExecutionService.Key(command, bill, documentType)
                MedicalServiceExecutionService.Add(command, "@sick", SqlDbType.BigInt, sick, 0)
                MedicalServiceExecutionService.Add(command, "@attempt", SqlDbType.UniqueIdentifier, attempt, 0)
                MedicalServiceExecutionService.Add(command, "@user", SqlDbType.BigInt, user, 0)
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("The deletion attempt no longer owns the invoice publication gate.")
            End Using
            tx.Commit() : published = True
        End Using
    End Sub

    ''' <summary>
    ''' Shared by both publish methods; encounter 0 is stored as NULL, and the bill, type, patient
    ''' and actor come from the scope, not the row.
    ''' </summary>
    Private Sub InsertExecution(tx As SqlTransaction, row As DataRow, encounter As Long, requested As Date)
        Dim id As Guid = CType(row("MedicalServiceID"), Guid)
        ' Insert and existence check run in one batch that returns 1 when a row was inserted and 0
        ' when one already existed, and the caller's serializable transaction holds the range
        ' between them.
        Using command = MedicalServiceExecutionService.CreateCommand(connection, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblMedicalServiceExecution WHERE MedicalServiceID=@id) BEGIN INSERT dbo.TblMedicalServiceExecution(MedicalServiceID,FatoraID,DocumentType,SickNo,SourceEncounterID,ItemID,ItemName,EiadaNo,EiadaTypeNo,DocNo,Quantity,RequestedDate,Status,Documentation,LabResult,LabMahlolNo,CreatedAt,CreatedBy,UpdatedAt,UpdatedBy) VALUES(@id,@bill,@type,@sick,NULLIF(@encounter,0),@item,@name,@clinic,@clinicType,@doc,@quantity,@requested,@status,@text,@lab,@mahlol,SYSUTCDATETIME(),@user,SYSUTCDATETIME(),@user); SELECT 1; END ELSE SELECT 0;")
            MedicalServiceExecutionService.Key(command, bill, documentType)
            MedicalServiceExecutionService.Add(command, "@id", SqlDbType.UniqueIdentifier, id, 0)
            MedicalServiceExecutionService.Add(command, "@sick", SqlDbType.BigInt, sick, 0)
            MedicalServiceExecutionService.Add(command, "@encounter", SqlDbType.BigInt, encounter, 0)
            MedicalServiceExecutionService.Add(command, "@item", SqlDbType.BigInt, MedicalServiceExecutionService.Number(row, "ItemID"), 0)
            MedicalServiceExecutionService.Add(command, "@name", SqlDbType.NVarChar, MedicalServiceExecutionService.Str(row, "ItemName"), -1)
            MedicalServiceExecutionService.Add(command, "@clinic", SqlDbType.BigInt, MedicalServiceExecutionService.Number(row, "EiadaNo"), 0)
            MedicalServiceExecutionService.Add(command, "@clinicType", SqlDbType.BigInt, MedicalServiceExecutionService.Number(row, "EiadaTypeNo"), 0)
            MedicalServiceExecutionService.Add(command, "@doc", SqlDbType.BigInt, MedicalServiceExecutionService.Number(row, "DocNo"), 0)
            MedicalServiceExecutionService.Add(command, "@quantity", SqlDbType.Decimal, Convert.ToDecimal(row("Quantity"), CultureInfo.InvariantCulture), 0)
            MedicalServiceExecutionService.Add(command, "@requested", SqlDbType.DateTime2, requested, 0)
            MedicalServiceExecutionService.Add(command, "@status", SqlDbType.NVarChar, MedicalServiceExecutionService.Str(row, "Status"), 20)
            MedicalServiceExecutionService.Add(command, "@text", SqlDbType.NVarChar, MedicalServiceExecutionService.Str(row, "Documentation"), -1)
            MedicalServiceExecutionService.Add(command, "@lab", SqlDbType.NVarChar, MedicalServiceExecutionService.Str(row, "LabResult"), -1)
            MedicalServiceExecutionService.Add(command, "@mahlol", SqlDbType.BigInt, MedicalServiceExecutionService.Number(row, "LabMahlolNo"), 0)
            MedicalServiceExecutionService.Add(command, "@user", SqlDbType.BigInt, user, 0)
            ' The Published event goes from an empty status to the row's status, and only for a
            ' new row, so republishing a service logs nothing.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1 Then MedicalServiceExecutionService.EventRow(connection, tx, id, "Published", "", MedicalServiceExecutionService.Str(row, "Status"), "Explicit successful invoice publication", MedicalServiceExecutionService.Str(row, "Documentation"), MedicalServiceExecutionService.Str(row, "LabResult"), MedicalServiceExecutionService.Number(row, "LabMahlolNo"), user, 0)
        End Using
    End Sub

    ''' <summary>
    ''' WriteSchema keeps the column types, Guid, Long and Date included, so the restored baseline
    ''' compares and converts as the original did.
    ''' </summary>
    Private Shared Function Serialize(table As DataTable) As String
        Using writer As New StringWriter(CultureInfo.InvariantCulture)
            table.WriteXml(writer, XmlWriteMode.WriteSchema)
            Return writer.ToString()
        End Using
    End Function

    ''' <summary>
    ''' A blank snapshot means an attempt is pending with nothing to recover, so the save stops and
    ''' asks for reconciliation.
    ''' </summary>
    Private Shared Function Deserialize(value As String) As DataTable
        If String.IsNullOrWhiteSpace(value) Then Throw New InvalidOperationException("The failed invoice has no recovery snapshot. Reconciliation is required.")
        Dim result As New DataTable("Lines")
        Using textReader As New StringReader(value)
            ' DTD processing is prohibited and no resolver is set, so the stored XML cannot pull
            ' in external entities.
            Using reader = XmlReader.Create(textReader, New XmlReaderSettings() With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
                result.ReadXml(reader)
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Safe to call more than once and from the constructor's failure path.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If disposed Then Return
        ' Set first, so a failure during release still leaves the instance marked disposed.
        disposed = True
        If connection IsNot Nothing Then
            Try
                ' The release goes out only when this instance took the lock and the connection is
                ' still open; the resource name is built from the bill number.
                If sessionLockHeld AndAlso connection.State = ConnectionState.Open Then
                    Using release = MedicalServiceExecutionService.CreateCommand(connection, Nothing, "EXEC sys.sp_releaseapplock @Resource=@resource,@LockOwner='Session'")
                        MedicalServiceExecutionService.Add(release, "@resource", SqlDbType.NVarChar, "Velrato:MedicalInvoice:" & bill.ToString(CultureInfo.InvariantCulture), 255)
                        release.ExecuteNonQuery()
                    End Using
                End If
            Finally
                ' Runs even if the release throws, so the connection is always closed.
                connection.Dispose()
            End Try
        End If
    End Sub
End Class
