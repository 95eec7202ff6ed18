' Stores and reports a structured history-and-physical record kept in TblDoctorEncounter, with one
' row per field in TblDoctorEncounterFieldValue, and mirrors a text summary into the TblKhedma
' row. Each save runs in a single serializable transaction. It first checks that the needed
' columns exist, then locks the invoice or admission row, the patient row and the matching
' encounters before it changes anything. It then either inserts a new Draft encounter or checks
' version, rowversion and status on the current one. After that it updates the header, replaces
' each submitted field value and writes the compatibility text. Reads reuse the same helpers, and
' report loaders turn the field dictionary into fourteen titled sections plus patient, doctor and
' clinic headers. Callers that pass a MedicalVisitContext must keep the RowVersion and VersionNo
' it returns, because the next save compares them with the database.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class GeneralHistoryPhysicalService

''' <summary>
''' One normalized input field as it will be written: Kind is the definition kind, or "Text" for
''' keys that have no definition, and Text is the canonical string that is stored.
''' </summary>
Private Class FieldValue
    Public Key As String
    Public Kind As String
    Public Text As String
    ''' <summary>
    ''' Both start as DBNull so that P sends SQL NULL for every kind that does not fill them; only
    ''' "Number" sets Number and only "Date" sets ValueDate.
    ''' </summary>
    Public Number As Object = DBNull.Value
    Public ValueDate As Object = DBNull.Value
End Class

''' <summary>
''' Filter for live, top-level field values: not soft-deleted, FormID 0 and RepeatIndex 0. These are
''' the only rows this class writes, and the same condition is repeated inline in ReadFields and
''' LoadProfile.
''' </summary>
Private Const ActiveFields As String = "ISNULL(v.Del,0)<>1 AND ISNULL(v.FormID,0)=0 AND ISNULL(v.RepeatIndex,0)=0"
''' <summary>
''' The column lists below are split on commas by RequireColumns without trimming, so entries must
''' not have spaces after the commas.
''' </summary>
Private Const EncounterColumns As String = "IDNumber,FatoraID,SickNo,DocNo,EiadaNo,EiadaTypeNo,EncounterDate,EncounterTime,EncounterType,Status,VersionNo,Del"
Private Const FieldColumns As String = "IDNumber,EncounterID,FormID,FormVersionNo,FieldKey,RepeatIndex,ValueType,ValueText,ValueNumber,ValueDate,Del"
Private Const AuditColumns As String = "SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,DeleteUser,DeleteDate,DeleteTime"
''' <summary>
''' TblKhedma text columns that SaveCore overwrites from BuildCompatibility and that
''' AddLegacyFallback reads back for older records.
''' </summary>
Private Const CompatibilityColumns As String = "PatientHistory,MainComplain,Examination,UltraSound,Advice,Prescription"
Private Const CompletionColumns As String = "IsCompleted,CompletedUser,CompletedDate,CompletedTime"
Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

''' <summary>
''' Runs the same key, kind and value checks as a save, without touching the database, and discards
''' the result. The first bad field throws ArgumentException.
''' </summary>
Public Shared Sub ValidateValues(values As Dictionary(Of String, String))
    If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))
    Call NormalizeFields(values)
End Sub

''' <summary>
''' Save without a visit context: the encounter is found by FatoraID alone, there is no RowVersion
''' comparison, and the completion columns are left alone because intent is Nothing.
''' </summary>
Public Shared Function Save(connectionString As String, snapshot As MedicalEncounterSnapshot, values As Dictionary(Of String, String), userId As Long) As Long
    Return SaveCore(connectionString, snapshot, values, userId, Nothing, Nothing)
End Function

''' <summary>
''' Context save without an intent: the completion columns are not written and TblKhedma.VisitDon is
''' set to 1. On success the context is overwritten with the committed row.
''' </summary>
Public Shared Function SaveContext(connectionString As String,
                                   context As MedicalVisitContext,
                                   snapshot As MedicalEncounterSnapshot,
                                   values As Dictionary(Of String, String),
                                   userId As Long) As Long
    ValidateSaveContext(context, snapshot)
    Return SaveCore(connectionString, snapshot, values, userId, context, Nothing)
End Function

Public Shared Function SaveContext(connectionString As String,
                                   context As MedicalVisitContext,
                                   snapshot As MedicalEncounterSnapshot,
                                   values As Dictionary(Of String, String),
                                   userId As Long,
                                   intent As MedicalSaveIntent) As Long
    ' Only the two save intents are accepted here; any other enum value is rejected before
    ' validation or database work.
    If intent <> MedicalSaveIntent.SaveDraft AndAlso
       intent <> MedicalSaveIntent.SaveAndComplete Then
        Throw New ArgumentOutOfRangeException(NameOf(intent))
    End If
    ValidateSaveContext(context, snapshot)
    Return SaveCore(connectionString, snapshot, values, userId, context, intent)
End Function

''' <summary>
''' Same as the intent overload, but the acting doctor is checked against the signed-in user and the
''' clinic before saving. That doctor number is then passed on for the cross-doctor check, revision
''' capture and auditing.
''' </summary>
Public Shared Function SaveContext(connectionString As String,
                                   context As MedicalVisitContext,
                                   snapshot As MedicalEncounterSnapshot,
                                   values As Dictionary(Of String, String),
                                   userId As Long,
                                   intent As MedicalSaveIntent,
                                   actingDocNo As Long) As Long
    If intent <> MedicalSaveIntent.SaveDraft AndAlso
       intent <> MedicalSaveIntent.SaveAndComplete Then
        Throw New ArgumentOutOfRangeException(NameOf(intent))
    End If
    ValidateSaveContext(context, snapshot)
    If userId < 0 Then Throw New UnauthorizedAccessException("سجّل الدخول أولًا.")
    ' A zero or negative actingDocNo means "not chosen", so the doctor number is resolved from
    ' userId before verification.
    If actingDocNo <= 0 Then actingDocNo = ClinicalRecordRevisionService.ResolveDoctorNo(connectionString, userId)
    ' Verification is keyed by the context's EiadaNo, so a doctor who is valid in another clinic
    ' is still refused here.
    If Not MedicalActor.VerifyActingDoctor(connectionString, userId, actingDocNo, context.EiadaNo) Then
        Throw New UnauthorizedAccessException("الطبيب المختار غير مطابق لحسابك أو لا يعمل في هذا القسم.")
    End If
    Return SaveCore(connectionString, snapshot, values, userId, context, intent, actingDocNo)
End Function

''' <summary>
''' Shared precondition for every context save: the snapshot must describe the same patient,
''' invoice, doctor, clinic, clinic type and encounter as the context. Any difference throws before
''' the database is opened.
''' </summary>
Private Shared Sub ValidateSaveContext(context As MedicalVisitContext, snapshot As MedicalEncounterSnapshot)
    ValidateContext(context)
    If snapshot Is Nothing Then Throw New ArgumentNullException(NameOf(snapshot))
    If snapshot.SickNo <> context.SickNo OrElse
       snapshot.FatoraID <> context.FatoraID OrElse
       snapshot.DocNo <> context.DocNo OrElse
       snapshot.EiadaNo <> context.EiadaNo OrElse
       snapshot.EiadaTypeNo <> context.EiadaTypeNo OrElse
       snapshot.EncounterID <> context.EncounterID Then
        Throw New ArgumentException("The snapshot and visit context identities must match.")
    End If
    ' For an existing encounter the 8-byte RowVersion read at load time is required, because
    ' SaveCore compares it with the locked row and uses it in the UPDATE filter.
    If context.EncounterID > 0 AndAlso (context.RowVersion Is Nothing OrElse context.RowVersion.Length <> 8) Then
        Throw New InvalidOperationException("Reload the encounter before saving: its original rowversion is required.")
    End If
End Sub

''' <summary>
''' Central save path. context Nothing means the by-FatoraID path, and intent Nothing means the
''' completion columns are not touched. It returns the encounter IDNumber, which is new or
''' unchanged. Every statement runs in one serializable transaction, so any exception rolls back all
''' header, field and TblKhedma changes together.
''' </summary>
Private Shared Function SaveCore(connectionString As String,
                                 snapshot As MedicalEncounterSnapshot,
                                 values As Dictionary(Of String, String),
                                 userId As Long,
                                 context As MedicalVisitContext,
                                 intent As MedicalSaveIntent?,
                                 Optional actingDocNo As Long = 0) As Long
    If snapshot Is Nothing Then Throw New ArgumentNullException(NameOf(snapshot))
    If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))
    ' A FatoraID is required only without a context. With a context, FatoraID 0 means the
    ' admission path, and ValidateContext has already required EnterNo > 0 in that case.
    If (context Is Nothing AndAlso snapshot.FatoraID <= 0) OrElse snapshot.SickNo <= 0 Then
        Throw New ArgumentException("A valid invoice or admission and patient are required.")
    End If
    If snapshot.EncounterID < 0 OrElse userId < 0 Then
        Throw New ArgumentException("Encounter and user identifiers cannot be negative.")
    End If

    ' Validation happens before any connection is opened, so bad input never causes schema checks
    ' or locks. Only the normalized text, such as "12.5" for an input of "12.50", is kept for
    ' later lookups.
    Dim fields = NormalizeFields(values)
    Dim selectedValues As New Dictionary(Of String, String)(StringComparer.Ordinal)
    For Each field In fields
        selectedValues.Add(field.Key, field.Text)
    Next
    ' FollowUpDate must be blank, which stores NULL, or exact yyyy-MM-dd; anything else throws
    ' here before any database work.
    Dim followUpDate = ParseDate(If(snapshot.FollowUpDateText, ""), "FollowUpDate")
    ' A submitted HpVisitType wins even when it is blank; the snapshot's EncounterType is used
    ' only when the key was not submitted at all. A blank result becomes "Doctor Visit".
    Dim visitType = If(Not selectedValues.ContainsKey("HpVisitType"),
                       If(snapshot.EncounterType, ""),
                       GetValue(selectedValues, "HpVisitType")).Trim()
    If visitType = "" Then visitType = "Doctor Visit"
    If visitType.Length > 50 Then Throw New ArgumentException("EncounterType exceeds 50 characters.")

    Using connection As New SqlConnection(connectionString)
        connection.Open()
        ' Serializable isolation plus the UPDLOCK/HOLDLOCK reads below keep two concurrent saves
        ' for the same scope from both seeing "no encounter" and inserting duplicates.
        Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
            RequireColumns(connection, transaction, "TblDoctorEncounter",
                EncounterColumns & ",ParentEncounterID,ChiefComplaint,SubjectiveSummary,ObjectiveSummary,AssessmentSummary," &
                "PlanSummary,PatientInstructions,FollowUpDate,SignedUser,SignedDate,SignedTime," & AuditColumns)
            RequireColumns(connection, transaction, "TblDoctorEncounterFieldValue", FieldColumns & "," & AuditColumns)
            RequireColumns(connection, transaction, "TblSick", "SickNo,Del")
            ' Completion columns are checked for type and nullability only when an intent is
            ' given, so callers that do not use completion work on databases without those
            ' columns.
            If intent.HasValue Then RequireCompletionSchema(connection, transaction)
            Dim invoice As DataRow = Nothing
            Dim admission As DataRow = Nothing
            Dim invoiceHeaderMatchesContext = False
            If context IsNot Nothing Then RequireContextSchema(connection, transaction)
            ' Outpatient path: the invoice row is read under update locks. Compatibility text is
            ' written back only when the invoice header itself names the context's doctor and
            ' clinic. Access granted through an invoice line alone leaves TblKhedma untouched.
            If snapshot.FatoraID > 0 Then
                RequireColumns(connection, transaction, "TblKhedma",
                    "IDNumber,FatoraID,SickNo,SaveDate,SaveTime,Del,VisitDon," & CompatibilityColumns)
                invoice = ReadInvoice(connection, transaction, snapshot.FatoraID, snapshot.SickNo, True)
                If context Is Nothing Then
                    invoiceHeaderMatchesContext = True
                Else
                    ValidateOutpatientScope(connection, transaction, context, invoice, True)
                    invoiceHeaderMatchesContext = InvoiceHeaderMatches(invoice, context.DocNo, context.EiadaNo)
                End If
            Else
                ' Admission path: the context is never Nothing here because of the check at the
                ' top of the method.
                admission = ReadAdmission(connection, transaction, context, True)
            End If

            ' Locks the patient row for the rest of the transaction so that it cannot be deleted
            ' while the encounter is being written.
            If Query(connection, transaction, "SELECT SickNo FROM dbo.TblSick WITH (UPDLOCK,HOLDLOCK) WHERE SickNo=@sick AND ISNULL(Del,0)<>1",
                     P("@sick", SqlDbType.BigInt, snapshot.SickNo)).Rows.Count <> 1 Then
                Throw New InvalidOperationException("The invoice patient does not exist or is deleted.")
            End If

            Dim encounters As DataTable
            If context Is Nothing Then
                encounters = Query(connection, transaction,
                    "SELECT * FROM dbo.TblDoctorEncounter WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND ISNULL(Del,0)<>1 ORDER BY VersionNo DESC,IDNumber DESC",
                    P("@invoice", SqlDbType.BigInt, snapshot.FatoraID))
            Else
                ' Rows come newest first by VersionNo then IDNumber, so Rows(0) below is treated
                ' as the current encounter for the scope.
                encounters = ReadContextEncounters(connection, transaction, context, True)
            End If
            ' Every matching encounter, not only the current one, must belong to the snapshot's
            ' patient; otherwise the whole save aborts.
            For Each row As DataRow In encounters.Rows
                If Id(row, "SickNo") <> snapshot.SickNo Then
                    Throw New InvalidOperationException("The encounter belongs to a different patient.")
                End If
            Next

            Dim encounterId As Long
            ' One clock reading is used for every audit, edit, delete and completion timestamp in
            ' this save, so all rows written together carry the same date and time.
            Dim encounterDate = Date.Now
            Dim doCompleted = False
            ' stampCompletion is true only when completion changes to true in this save; the
            ' UPDATE then overwrites CompletedUser, CompletedDate and CompletedTime and otherwise
            ' keeps them.
            Dim stampCompletion = False
            ' updated means the current row carries a signature. The UPDATE then sets Status to
            ' Amended and clears the signature columns.
            Dim updated = False
            If encounters.Rows.Count > 0 Then
                Dim row = encounters.Rows(0)
                encounterId = Id(row, "IDNumber")
                If context IsNot Nothing Then
                    ' The caller loaded the scope when no encounter existed, but another save has
                    ' since created one; continuing would bypass the concurrency check, so a
                    ' reload is required.
                    If context.EncounterID = 0 Then
                        Throw New InvalidOperationException("An encounter now exists for this scope. Reload it before saving this draft.")
                    End If
                    If context.EiadaTypeNo <> Id(row, "EiadaTypeNo") Then
                        Throw New InvalidOperationException("The encounter clinic type does not match the visit context.")
                    End If
                    ' Optimistic concurrency: both the VersionNo and the 8-byte RowVersion
                    ' captured at load must still match the locked row. The Arabic message is
                    ' shown to the user.
                    If context.VersionNo <> Id(row, "VersionNo") OrElse
                       Not CType(row("RowVersion"), Byte()).SequenceEqual(context.RowVersion) Then
                        Throw New InvalidOperationException("تم تعديل هذا السجل بواسطة مستخدم آخر. أعد تحميل الزيارة ثم أعد إدخال تعديلاتك.")
                    End If
                End If
                If snapshot.EncounterID <> 0 AndAlso snapshot.EncounterID <> encounterId Then
                    Throw New InvalidOperationException("The selected encounter is not the current invoice encounter. Reload the visit.")
                End If
                Dim existingStatus = Text(row, "Status").Trim()
                updated = Not IsDBNull(row("SignedDate")) OrElse Not IsDBNull(row("SignedTime")) OrElse Id(row, "SignedUser") > 0
                ' Only these statuses are editable, compared without regard to case. "Signed" is
                ' accepted because the UPDATE turns it into "Amended". Any other status, such as a
                ' finalized one, is refused here.
                If Not {"Draft", "Amended", "InProgress", "In Progress", "Signed"}.Contains(existingStatus, StringComparer.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException("This encounter is finalized, cancelled, entered in error, or has a non-editable status. Use the established amendment workflow.")
                End If
                If snapshot.VersionNo > 0 AndAlso snapshot.VersionNo <> Id(row, "VersionNo") Then
                    Throw New InvalidOperationException("The encounter version changed. Reload the visit.")
                End If
                ' Called with the row's current DocNo, before the revision snapshot and before any
                ' write, so a refusal that throws leaves nothing changed.
                ClinicalRecordRevisionService.DemandCrossDoctorEdit(userId, actingDocNo, Id(row, "DocNo"))
                Dim oldFields = ReadFields(connection, transaction, encounterId)
                ' The revision is taken from the row and the field values as they were before this
                ' save, together with the new normalized values, inside the same transaction.
                ClinicalRecordRevisionService.CaptureEncounterRevision(connection, transaction, row, oldFields, selectedValues, userId, actingDocNo, "EDIT")
                If intent.HasValue Then
                    ' A legacy row whose IsCompleted is NULL counts as completed if it already has
                    ' any live field value; otherwise the stored flag is kept. SaveDraft therefore
                    ' never clears an existing completion.
                    doCompleted = If(IsDBNull(row("IsCompleted")),
                        Query(connection, transaction, "SELECT TOP(1) EncounterID FROM dbo.TblDoctorEncounterFieldValue WHERE EncounterID=@id AND ISNULL(Del,0)<>1",
                            P("@id", SqlDbType.BigInt, encounterId)).Rows.Count > 0,
                        Convert.ToBoolean(row("IsCompleted"), Invariant))
                    If intent.Value = MedicalSaveIntent.SaveAndComplete Then
                        ' Stamping happens only on the transition: an encounter that is already
                        ' completed keeps its original CompletedUser, CompletedDate and
                        ' CompletedTime when it is completed again.
                        stampCompletion = IsDBNull(row("IsCompleted")) OrElse Not Convert.ToBoolean(row("IsCompleted"), Invariant)
                        doCompleted = True
                    End If
                End If
            Else
                ' No current encounter exists, so a snapshot that still names one points to a
                ' deleted encounter or one from another scope.
                If snapshot.EncounterID <> 0 Then
                    Throw New InvalidOperationException("The selected encounter does not belong to this invoice or was deleted.")
                End If
                If snapshot.ParentEncounterID <> 0 Then
                    Throw New InvalidOperationException("Create amendments through the established amendment workflow.")
                End If
                ' New encounters cannot be opened on a closed admission, but an existing encounter
                ' on it can still be edited through the branch above.
                If admission IsNot Nothing AndAlso AdmissionClosed(admission) Then
                    Throw New InvalidOperationException("A new encounter cannot be created for a closed admission.")
                End If
                If intent.HasValue Then
                    doCompleted = intent.Value = MedicalSaveIntent.SaveAndComplete
                    stampCompletion = doCompleted
                End If
                ' Outside an invoice the clinical date and time are the save time; on an invoice
                ' they come from the invoice's SaveDate and SaveTime, falling back to the
                ' snapshot's EncounterDate for each part that is NULL.
                Dim encounterDay = encounterDate.Date
                Dim encounterClock = encounterDate.TimeOfDay
                If invoice IsNot Nothing Then
                    encounterDay = If(Not IsDBNull(invoice("SaveDate")),
                        Convert.ToDateTime(invoice("SaveDate"), Invariant).Date,
                        snapshot.EncounterDate.Date)
                    encounterClock = If(Not IsDBNull(invoice("SaveTime")),
                        CType(invoice("SaveTime"), TimeSpan),
                        snapshot.EncounterDate.TimeOfDay)
                End If
                ' Nothing for a Date is its default value, so this catches an invoice without
                ' SaveDate combined with a snapshot whose EncounterDate was never set.
                If encounterDay = Nothing Then Throw New ArgumentException("EncounterDate is required for a new visit.")
                ' The insert creates only the identity row as Draft with VersionNo 1; clinical
                ' text is filled by the shared UPDATE below. EnterNo is written only on the
                ' context path, so the by-FatoraID path works without that column.
                Using command = CreateCommand(connection, transaction,
                    "INSERT dbo.TblDoctorEncounter(FatoraID,SickNo,DocNo,EiadaNo,EiadaTypeNo,EncounterDate,EncounterTime,EncounterType,Status,VersionNo," &
                    "SaveUser,SaveDate,SaveTime,Del" & If(context Is Nothing, "", ",EnterNo") & ") " &
                    "OUTPUT INSERTED.IDNumber VALUES(@invoice,@sick,@doc,@clinic,@clinicType,@date,@time,@type,N'Draft',1,@user,@auditDate,@auditTime,0" &
                    If(context Is Nothing, "", ",@enter") & ")",
                    P("@invoice", SqlDbType.BigInt, snapshot.FatoraID),
                    P("@sick", SqlDbType.BigInt, snapshot.SickNo),
                    P("@doc", SqlDbType.BigInt, snapshot.DocNo),
                    P("@clinic", SqlDbType.BigInt, snapshot.EiadaNo),
                    P("@clinicType", SqlDbType.BigInt, snapshot.EiadaTypeNo),
                    P("@date", SqlDbType.Date, encounterDay),
                    P("@time", SqlDbType.Time, encounterClock),
                    P("@type", SqlDbType.NVarChar, visitType),
                    P("@user", SqlDbType.BigInt, userId),
                    P("@auditDate", SqlDbType.Date, encounterDate.Date),
                    P("@auditTime", SqlDbType.Time, encounterDate.TimeOfDay),
                    P("@enter", SqlDbType.BigInt, If(context Is Nothing, 0L, context.EnterNo)))
                    encounterId = Convert.ToInt64(command.ExecuteScalar(), Invariant)
                End Using
                ' The ADD audit names the acting doctor when one was given and falls back to the
                ' snapshot's DocNo otherwise.
                ClinicalRecordRevisionService.WriteClinicalAudit(connection, transaction, encounterId, snapshot.SickNo, "VisitRecord", "ADD", "ADD", ClinicalRecordRevisionService.BuildAuditEventText("ADD", snapshot.DocNo, If(actingDocNo > 0, actingDocNo, snapshot.DocNo)), "", userId, If(actingDocNo > 0, actingDocNo, snapshot.DocNo))
            End If

            ' Shared header update for new and existing rows. The version increments only for an
            ' existing row, so a new encounter stays at VersionNo 1. With a context, the WHERE
            ' clause also requires the scope and, for an existing encounter, the original
            ' RowVersion. Anything other than exactly one affected row aborts the transaction.
            Using command = CreateCommand(connection, transaction,
                "UPDATE dbo.TblDoctorEncounter SET VersionNo=VersionNo+@versionIncrement,DocNo=@doc,EiadaNo=@clinic,EiadaTypeNo=@clinicType,EncounterType=@type," &
                "ChiefComplaint=@chief,SubjectiveSummary=@subjective,ObjectiveSummary=@objective,AssessmentSummary=@assessment,PlanSummary=@plan," &
                "PatientInstructions=@instructions,FollowUpDate=@followUp," &
                If(updated, "Status=N'Amended',SignedUser=NULL,SignedDate=NULL,SignedTime=NULL,", "") &
                If(intent.HasValue, "IsCompleted=@completed,CompletedUser=CASE WHEN @stampCompletion=1 THEN @user ELSE CompletedUser END," &
                "CompletedDate=CASE WHEN @stampCompletion=1 THEN @date ELSE CompletedDate END," &
                "CompletedTime=CASE WHEN @stampCompletion=1 THEN @time ELSE CompletedTime END,", "") &
                "EditUser=@user,EditDate=@date,EditTime=@time WHERE IDNumber=@id AND ISNULL(FatoraID,0)=@invoice AND SickNo=@sick AND ISNULL(Del,0)<>1" &
                If(context Is Nothing, "", " AND ISNULL(EnterNo,0)=@enter AND DocNo=@doc AND EiadaNo=@clinic AND (@new=1 OR RowVersion=@rowVersion)"),
                P("@doc", SqlDbType.BigInt, snapshot.DocNo),
                P("@clinic", SqlDbType.BigInt, snapshot.EiadaNo),
                P("@clinicType", SqlDbType.BigInt, snapshot.EiadaTypeNo),
                P("@type", SqlDbType.NVarChar, visitType),
                P("@chief", SqlDbType.NVarChar, ValueOr(selectedValues, "ChiefComplaint", snapshot.ChiefComplaint)),
                P("@subjective", SqlDbType.NVarChar, ValueOr(selectedValues, "HistoryOfPresentIllness", snapshot.SubjectiveSummary)),
                P("@objective", SqlDbType.NVarChar, ValueOr(selectedValues, "FocusedExamination", snapshot.ObjectiveSummary)),
                P("@assessment", SqlDbType.NVarChar, ValueOr(selectedValues, "Assessment", snapshot.AssessmentSummary)),
                P("@plan", SqlDbType.NVarChar, MergeLines(ValueOr(selectedValues, "SoapPlan", snapshot.PlanSummary), GetValue(selectedValues, "FollowUpPlan"))),
                P("@instructions", SqlDbType.NVarChar, ValueOr(selectedValues, "PatientAdvice", snapshot.PatientInstructions)),
                P("@followUp", SqlDbType.Date, followUpDate),
                P("@user", SqlDbType.BigInt, userId),
                P("@date", SqlDbType.Date, encounterDate.Date),
                P("@time", SqlDbType.Time, encounterDate.TimeOfDay),
                P("@id", SqlDbType.BigInt, encounterId),
                P("@invoice", SqlDbType.BigInt, snapshot.FatoraID),
                P("@sick", SqlDbType.BigInt, snapshot.SickNo),
                P("@enter", SqlDbType.BigInt, If(context Is Nothing, 0L, context.EnterNo)),
                P("@new", SqlDbType.Bit, context Is Nothing OrElse context.EncounterID = 0),
                P("@versionIncrement", SqlDbType.BigInt, If(encounters.Rows.Count > 0, 1L, 0L)),
                P("@completed", SqlDbType.Bit, doCompleted),
                P("@stampCompletion", SqlDbType.Bit, stampCompletion),
                P("@rowVersion", SqlDbType.Binary, If(context Is Nothing, Nothing, context.RowVersion)))
                If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("The encounter could not be updated.")
            End Using

            ' Only submitted keys are rewritten: each one soft-deletes its live top-level row and
            ' inserts a new row, even when the new text is blank. Keys that were not submitted
            ' keep their current values.
            For Each field In fields
                Using command = CreateCommand(connection, transaction,
                    "UPDATE dbo.TblDoctorEncounterFieldValue SET Del=1,DeleteUser=@user,DeleteDate=@date,DeleteTime=@time WHERE EncounterID=@id AND FieldKey=@key AND ISNULL(Del,0)<>1 AND ISNULL(FormID,0)=0 AND ISNULL(RepeatIndex,0)=0; " &
                    "INSERT dbo.TblDoctorEncounterFieldValue(EncounterID,FormID,FormVersionNo,FieldKey,RepeatIndex,ValueType,ValueText,ValueNumber,ValueDate,SaveUser,SaveDate,SaveTime,Del) " &
                    "VALUES(@id,0,1,@key,0,@kind,@text,@number,@valueDate,@user,@date,@time,0)",
                    P("@id", SqlDbType.BigInt, encounterId),
                    P("@key", SqlDbType.NVarChar, field.Key),
                    P("@kind", SqlDbType.NVarChar, field.Kind),
                    P("@text", SqlDbType.NVarChar, field.Text),
                    P("@number", SqlDbType.Decimal, field.Number),
                    P("@valueDate", SqlDbType.Date, field.ValueDate),
                    P("@user", SqlDbType.BigInt, userId),
                    P("@date", SqlDbType.Date, encounterDate.Date),
                    P("@time", SqlDbType.Time, encounterDate.TimeOfDay))
                    command.ExecuteNonQuery()
                End Using
            Next

            ' The compatibility text is built from all live fields after the writes, not just the
            ' submitted ones, so TblKhedma reflects the full record. VisitDon follows the
            ' completion state when an intent is given and is otherwise set to 1.
            If invoiceHeaderMatchesContext Then
                Dim compatibility = BuildCompatibility(ReadFields(connection, transaction, encounterId))
                Using command = CreateCommand(connection, transaction,
                    "UPDATE dbo.TblKhedma SET PatientHistory=@history,MainComplain=@chief,Examination=@exam,UltraSound=@assessment,Advice=@advice,Prescription=@prescription," &
                    If(intent.HasValue, "VisitDon=@visitDone ", "VisitDon=1 ") &
                    "WHERE IDNumber=@id AND FatoraID=@invoice AND SickNo=@sick AND ISNULL(Del,0)<>1" & If(context Is Nothing, "", " AND DocNo=@doc AND EiadaNo=@clinic"),
                    P("@history", SqlDbType.NVarChar, compatibility("PatientHistory")),
                    P("@chief", SqlDbType.NVarChar, compatibility("MainComplain")),
                    P("@exam", SqlDbType.NVarChar, compatibility("Examination")),
                    P("@assessment", SqlDbType.NVarChar, compatibility("UltraSound")),
                    P("@advice", SqlDbType.NVarChar, compatibility("Advice")),
                    P("@prescription", SqlDbType.NVarChar, compatibility("Prescription")),
                    P("@id", SqlDbType.BigInt, Id(invoice, "IDNumber")),
                    P("@invoice", SqlDbType.BigInt, snapshot.FatoraID),
                    P("@sick", SqlDbType.BigInt, snapshot.SickNo),
                    P("@doc", SqlDbType.BigInt, snapshot.DocNo),
                    P("@clinic", SqlDbType.BigInt, snapshot.EiadaNo),
                    P("@visitDone", SqlDbType.Int, If(doCompleted, 1, 0)))
                    If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("The invoice compatibility fields could not be updated.")
                End Using
            End If

            Dim persistedContext As MedicalVisitContext = Nothing
            ' The row is read again inside the transaction to pick up the new RowVersion and
            ' VersionNo that the database assigned.
            If context IsNot Nothing Then
                persistedContext = ContextFromRow(Query(connection, transaction,
                    "SELECT * FROM dbo.TblDoctorEncounter WHERE IDNumber=@id",
                    P("@id", SqlDbType.BigInt, encounterId)).Rows(0))
            End If
            transaction.Commit()
            ' The caller's context is changed only after a successful commit, so a failed save
            ' leaves it as it was and a later retry sends the original RowVersion.
            If persistedContext IsNot Nothing Then CopyContext(persistedContext, context)
            Return encounterId
        End Using
    End Using
End Function

''' <summary>
''' Loads a context for a known live encounter without taking locks; the patient number must match
''' as well as the id.
''' </summary>
Public Shared Function LoadContext(connectionString As String, encounterId As Long, sickNo As Long) As MedicalVisitContext
    If encounterId <= 0 OrElse sickNo <= 0 Then Throw New ArgumentException("A persisted encounter and patient are required.")
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        RequireContextSchema(connection, Nothing)
        Dim rows = Query(connection, Nothing,
            "SELECT * FROM dbo.TblDoctorEncounter WHERE IDNumber=@id AND SickNo=@sick AND ISNULL(Del,0)<>1",
            P("@id", SqlDbType.BigInt, encounterId),
            P("@sick", SqlDbType.BigInt, sickNo))
        If rows.Rows.Count <> 1 Then Throw New InvalidOperationException("The encounter was not found for this patient.")
        Return ContextFromRow(rows.Rows(0))
    End Using
End Function

''' <summary>
''' Checks the scope (invoice and doctor or clinic, or the admission) and returns the current
''' encounter's context, or Nothing when none exists. Repeatable read keeps the scope rows stable
''' until the encounter query finishes.
''' </summary>
Public Shared Function FindContext(connectionString As String, context As MedicalVisitContext) As MedicalVisitContext
    ValidateContext(context)
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        Using transaction = connection.BeginTransaction(IsolationLevel.RepeatableRead)
            RequireContextSchema(connection, transaction)
            If context.FatoraID > 0 Then
                RequireColumns(connection, transaction, "TblKhedma", "IDNumber,FatoraID,SickNo,DocNo,EiadaNo,Del")
                Dim invoice = ReadInvoice(connection, transaction, context.FatoraID, context.SickNo, False)
                ValidateOutpatientScope(connection, transaction, context, invoice, False)
            Else
                ReadAdmission(connection, transaction, context, False)
            End If
            Dim encounters = ReadContextEncounters(connection, transaction, context, False)
            Dim result As MedicalVisitContext = Nothing
            If encounters.Rows.Count > 0 Then result = ContextFromRow(encounters.Rows(0))
            transaction.Commit()
            Return result
        End Using
    End Using
End Function

''' <summary>
''' Identity numbers must be positive and the rest non-negative, and exactly one of FatoraID and
''' EnterNo must be positive. For example, FatoraID 5 with EnterNo 0 is outpatient, while both zero
''' or both set throws.
''' </summary>
Private Shared Sub ValidateContext(context As MedicalVisitContext)
    If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
    If context.SickNo <= 0 OrElse context.DocNo <= 0 OrElse context.EiadaNo <= 0 OrElse
       context.EiadaTypeNo < 0 OrElse context.FatoraID < 0 OrElse context.EnterNo < 0 OrElse
       context.EncounterID < 0 OrElse context.VersionNo < 0 Then
        Throw New ArgumentException("A valid patient, doctor, clinic and visit context are required.")
    End If
    If (context.FatoraID > 0) = (context.EnterNo > 0) Then
        Throw New ArgumentException("Select exactly one outpatient invoice or inpatient admission.")
    End If
End Sub

''' <summary>
''' Beyond the columns existing, EnterNo and RowVersion must have the specific system_type_id values
''' expected by the code, so that RowVersion can be read as an 8-byte array and EnterNo as a 64-bit
''' number.
''' </summary>
Private Shared Sub RequireContextSchema(connection As SqlConnection, transaction As SqlTransaction)
    RequireColumns(connection, transaction, "TblDoctorEncounter", EncounterColumns & ",EnterNo,RowVersion,SignedUser,SignedDate,SignedTime")
    Dim binding = Query(connection, transaction,
        "SELECT name,system_type_id FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblDoctorEncounter') AND name IN (N'EnterNo',N'RowVersion')")
    For Each row As DataRow In binding.Rows
        Dim expected = If(Text(row, "name").Equals("EnterNo", StringComparison.OrdinalIgnoreCase), 127, 189)
        If Convert.ToInt32(row("system_type_id"), Invariant) <> expected Then
            Throw New InvalidOperationException("H&P database is not ready. TblDoctorEncounter requires EnterNo bigint and RowVersion rowversion. Apply the approved schema upgrade separately.")
        End If
    Next
End Sub

''' <summary>
''' Each completion column must have its expected system_type_id and must allow NULL, since NULL
''' IsCompleted is read as "unknown" and the stamp columns stay NULL until a completion.
''' </summary>
Private Shared Sub RequireCompletionSchema(connection As SqlConnection, transaction As SqlTransaction)
    RequireColumns(connection, transaction, "TblDoctorEncounter", CompletionColumns)
    Dim expectedTypes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From
    {
        {"IsCompleted", 104}, {"CompletedUser", 127}, {"CompletedDate", 40}, {"CompletedTime", 41}
    }
    Dim binding = Query(connection, transaction,
        "SELECT name,system_type_id,is_nullable FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblDoctorEncounter') AND name IN (N'IsCompleted',N'CompletedUser',N'CompletedDate',N'CompletedTime')")
    For Each row As DataRow In binding.Rows
        If Convert.ToInt32(row("system_type_id"), Invariant) <> expectedTypes(Text(row, "name")) OrElse
           Not Convert.ToBoolean(row("is_nullable"), Invariant) Then
            Throw New InvalidOperationException("H&P completion schema is not ready. Apply the approved nullable completion-column upgrade separately.")
        End If
    Next
End Sub

''' <summary>
''' For an admission with no chosen encounter, an empty table is returned, so the admission path
''' always creates a new encounter rather than reusing one. For an invoice scope the newest live
''' encounter for the same patient, doctor and clinic is found. An admission scope is limited to the
''' given IDNumber.
''' </summary>
Private Shared Function ReadContextEncounters(connection As SqlConnection, transaction As SqlTransaction, context As MedicalVisitContext, forUpdate As Boolean) As DataTable
    If context.EnterNo > 0 AndAlso context.EncounterID = 0 Then Return New DataTable()
    Return Query(connection, transaction,
        "SELECT * FROM dbo.TblDoctorEncounter" & If(forUpdate, " WITH (UPDLOCK,HOLDLOCK)", "") &
        " WHERE ISNULL(FatoraID,0)=@invoice AND ISNULL(EnterNo,0)=@enter AND SickNo=@sick AND DocNo=@doc AND EiadaNo=@clinic AND ISNULL(Del,0)<>1" &
        If(context.EnterNo > 0, " AND IDNumber=@encounter", "") &
        " ORDER BY VersionNo DESC,IDNumber DESC",
        P("@invoice", SqlDbType.BigInt, context.FatoraID),
        P("@enter", SqlDbType.BigInt, context.EnterNo),
        P("@sick", SqlDbType.BigInt, context.SickNo),
        P("@doc", SqlDbType.BigInt, context.DocNo),
        P("@clinic", SqlDbType.BigInt, context.EiadaNo),
        P("@encounter", SqlDbType.BigInt, context.EncounterID))
End Function

''' <summary>
''' Passes when the invoice header names this doctor and clinic; otherwise a visible TblFatoraHaraka
''' line with HospitalInfo 'fat_khedma' for the same doctor and clinic is required. That line is
''' locked too when saving.
''' </summary>
Private Shared Sub ValidateOutpatientScope(connection As SqlConnection, transaction As SqlTransaction,
                                           context As MedicalVisitContext, invoice As DataRow,
                                           forUpdate As Boolean)
    RequireColumns(connection, transaction, "TblKhedma", "DocNo,EiadaNo")
    If InvoiceHeaderMatches(invoice, context.DocNo, context.EiadaNo) Then Return

    RequireColumns(connection, transaction, "TblFatoraHaraka",
        "FatoraID,DocNo,EiadaNo,HospitalInfo,HideRow")
    Dim lineRows = Query(connection, transaction,
        "SELECT TOP(1) FatoraID FROM dbo.TblFatoraHaraka" &
        If(forUpdate, " WITH (UPDLOCK,HOLDLOCK)", "") &
        " WHERE FatoraID=@invoice AND DocNo=@doc AND EiadaNo=@clinic AND HospitalInfo=N'fat_khedma' AND ISNULL(HideRow,0)=0",
        P("@invoice", SqlDbType.BigInt, context.FatoraID),
        P("@doc", SqlDbType.BigInt, context.DocNo),
        P("@clinic", SqlDbType.BigInt, context.EiadaNo))
    If lineRows.Rows.Count = 0 Then
        Throw New InvalidOperationException("The doctor and clinic do not belong to this outpatient invoice.")
    End If
End Sub

Private Shared Function InvoiceHeaderMatches(invoice As DataRow, docNo As Long, eiadaNo As Long) As Boolean
    Return Id(invoice, "DocNo") = docNo AndAlso Id(invoice, "EiadaNo") = eiadaNo
End Function

''' <summary>
''' Exactly one live TblEwa row must exist for EnterNo, and it must match the context's patient and
''' clinic.
''' </summary>
Private Shared Function ReadAdmission(connection As SqlConnection, transaction As SqlTransaction, context As MedicalVisitContext, forUpdate As Boolean) As DataRow
    RequireColumns(connection, transaction, "TblEwa", "EnterNo,SickNo,EiadaNo,FileExit,ExitDate,Del")
    Dim rows = Query(connection, transaction,
        "SELECT * FROM dbo.TblEwa" & If(forUpdate, " WITH (UPDLOCK,HOLDLOCK)", "") &
        " WHERE EnterNo=@enter AND ISNULL(Del,0)<>1",
        P("@enter", SqlDbType.BigInt, context.EnterNo))
    If rows.Rows.Count <> 1 Then Throw New InvalidOperationException("The admission was not found or is deleted.")
    Dim admission = rows.Rows(0)
    If Id(admission, "SickNo") <> context.SickNo OrElse Id(admission, "EiadaNo") <> context.EiadaNo Then
        Throw New InvalidOperationException("The admission belongs to another patient or clinic.")
    End If
    Return admission
End Function

''' <summary>
''' An admission counts as closed when FileExit is 1 or any ExitDate is recorded.
''' </summary>
Private Shared Function AdmissionClosed(admission As DataRow) As Boolean
    Return Id(admission, "FileExit") = 1 OrElse Not IsDBNull(admission("ExitDate"))
End Function

''' <summary>
''' The RowVersion bytes are cloned so that the returned context does not share an array with the
''' DataRow. The completion properties are set only when the columns exist in the SELECT * result
''' and hold values; otherwise they keep their defaults.
''' </summary>
Private Shared Function ContextFromRow(row As DataRow) As MedicalVisitContext
    Dim result As New MedicalVisitContext With {
        .SickNo = Id(row, "SickNo"),
        .DocNo = Id(row, "DocNo"),
        .EiadaNo = Id(row, "EiadaNo"),
        .EiadaTypeNo = Id(row, "EiadaTypeNo"),
        .FatoraID = Id(row, "FatoraID"),
        .EnterNo = Id(row, "EnterNo"),
        .EncounterID = Id(row, "IDNumber"),
        .VersionNo = Id(row, "VersionNo"),
        .RowVersion = CType(CType(row("RowVersion"), Byte()).Clone(), Byte()),
        .Status = Text(row, "Status")
    }
    ' Any signature column being present marks the context as signed; this is the same test
    ' SaveCore uses to decide on "Amended".
    result.SetSigned(Id(row, "SignedUser") > 0 OrElse Not IsDBNull(row("SignedDate")) OrElse Not IsDBNull(row("SignedTime")))
    If row.Table.Columns.Contains("IsCompleted") AndAlso Not row.IsNull("IsCompleted") Then
        result.IsCompleted = Convert.ToBoolean(row("IsCompleted"), Invariant)
    End If
    If row.Table.Columns.Contains("CompletedUser") AndAlso Not row.IsNull("CompletedUser") Then
        result.CompletedUser = Id(row, "CompletedUser")
    End If
    If row.Table.Columns.Contains("CompletedDate") AndAlso Not row.IsNull("CompletedDate") Then
        result.CompletedDate = Convert.ToDateTime(row("CompletedDate"), Invariant)
    End If
    If row.Table.Columns.Contains("CompletedTime") AndAlso Not row.IsNull("CompletedTime") Then
        result.CompletedTime = CType(row("CompletedTime"), TimeSpan)
    End If
    Return result
End Function

''' <summary>
''' Overwrites the caller's object field by field so that references the caller already holds see
''' the committed state; RowVersion is cloned again so the two contexts never share bytes.
''' </summary>
Private Shared Sub CopyContext(source As MedicalVisitContext, target As MedicalVisitContext)
    target.SickNo = source.SickNo
    target.DocNo = source.DocNo
    target.EiadaNo = source.EiadaNo
    target.EiadaTypeNo = source.EiadaTypeNo
    target.FatoraID = source.FatoraID
    target.EnterNo = source.EnterNo
    target.EncounterID = source.EncounterID
    target.VersionNo = source.VersionNo
    target.RowVersion = CType(source.RowVersion.Clone(), Byte())
    target.Status = source.Status
    target.IsCompleted = source.IsCompleted
    target.CompletedUser = source.CompletedUser
    target.CompletedDate = source.CompletedDate
    target.CompletedTime = source.CompletedTime
    target.SetSigned(source.IsReadOnly)
End Sub

''' <summary>
''' Returns the newest live encounter IDNumber for an invoice, or 0 when the invoice or patient
''' number is not positive or no encounter exists. ReadInvoice throws if the invoice is missing or
''' belongs to another patient.
''' </summary>
Public Shared Function FindEncounter(connectionString As String, fatoraId As Long, sickNo As Long) As Long
    If fatoraId <= 0 OrElse sickNo <= 0 Then Return 0L
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        RequireColumns(connection, Nothing, "TblKhedma", "IDNumber,FatoraID,SickNo,Del")
        RequireColumns(connection, Nothing, "TblDoctorEncounter", EncounterColumns)
        ReadInvoice(connection, Nothing, fatoraId, sickNo, False)
        Dim rows = Query(connection, Nothing,
            "SELECT IDNumber,SickNo FROM dbo.TblDoctorEncounter WHERE FatoraID=@invoice AND ISNULL(Del,0)<>1 ORDER BY VersionNo DESC,IDNumber DESC",
            P("@invoice", SqlDbType.BigInt, fatoraId))
        For Each row As DataRow In rows.Rows
            If Id(row, "SickNo") <> sickNo Then Throw New InvalidOperationException("The encounter belongs to a different patient.")
        Next
        Return If(rows.Rows.Count = 0, 0L, Id(rows.Rows(0), "IDNumber"))
    End Using
End Function

''' <summary>
''' Returns the live top-level field values of one encounter, keyed by FieldKey; a deleted encounter
''' yields an empty dictionary because of the join in ReadFields.
''' </summary>
Public Shared Function LoadFields(connectionString As String, encounterId As Long) As Dictionary(Of String, String)
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        RequireColumns(connection, Nothing, "TblDoctorEncounter", "IDNumber,Del")
        RequireColumns(connection, Nothing, "TblDoctorEncounterFieldValue", FieldColumns)
        Return ReadFields(connection, Nothing, encounterId)
    End Using
End Function

''' <summary>
''' Gathers the most recent value of each requested key across all of a patient's encounters,
''' skipping Cancelled and EnteredInError ones. Rows are ordered newest first, so the first row seen
''' for a key wins, and a blank newer value hides an older non-blank one.
''' </summary>
Public Shared Function LoadProfile(connectionString As String, sickNo As Long, profileKeys As IEnumerable(Of String)) As Dictionary(Of String, String)
    If profileKeys Is Nothing Then Throw New ArgumentNullException(NameOf(profileKeys))
    Dim keys As New HashSet(Of String)(profileKeys, StringComparer.Ordinal)
    Dim result As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ' Nothing is queried when the patient number is not positive or no keys are requested; an
    ' empty dictionary is returned instead.
    If sickNo <= 0 OrElse keys.Count = 0 Then Return result
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        RequireColumns(connection, Nothing, "TblDoctorEncounter", EncounterColumns)
        RequireColumns(connection, Nothing, "TblDoctorEncounterFieldValue", FieldColumns)
        Dim rows = Query(connection, Nothing,
            "SELECT v.FieldKey,v.ValueText FROM dbo.TblDoctorEncounterFieldValue v " &
            "JOIN dbo.TblDoctorEncounter e ON e.IDNumber=v.EncounterID " &
            "WHERE ISNULL(v.Del,0)<>1 AND ISNULL(v.FormID,0)=0 AND ISNULL(v.RepeatIndex,0)=0 " &
            "AND ISNULL(e.Del,0)<>1 AND e.SickNo=@sick AND ISNULL(e.Status,N'') NOT IN (N'Cancelled',N'EnteredInError') " &
            "ORDER BY e.EncounterDate DESC,e.EncounterTime DESC,e.VersionNo DESC,e.IDNumber DESC,v.IDNumber DESC",
            P("@sick", SqlDbType.BigInt, sickNo))
        For Each row As DataRow In rows.Rows
            Dim key = Text(row, "FieldKey")
            If keys.Contains(key) AndAlso Not result.ContainsKey(key) Then result.Add(key, Text(row, "ValueText"))
        Next
    End Using
    Return result
End Function

''' <summary>
''' Builds the six TblKhedma text columns from field values. Each column merges its free-text fields
''' with the summary for a range of sections: 4–8 for PatientHistory, 2–3 for MainComplain, 9–12 for
''' Examination, 13 for UltraSound and 14 for Advice. MergeLines removes repeated lines, ignoring
''' case and spacing. Prescription is copied as it is.
''' </summary>
Public Shared Function BuildCompatibility(values As Dictionary(Of String, String)) As Dictionary(Of String, String)
    If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))
    Dim result As New Dictionary(Of String, String)(StringComparer.Ordinal)
    result.Add("PatientHistory", MergeLines(
        GetValue(values, "PatientHistory"),
        SectionSummary(values, 4, 8, True)))
    result.Add("MainComplain", MergeLines(
        GetValue(values, "ChiefComplaint"),
        GetValue(values, "HistoryOfPresentIllness"),
        SectionSummary(values, 2, 3, False)))
    result.Add("Examination", MergeLines(
        GetValue(values, "FocusedExamination"),
        SectionSummary(values, 9, 12, False)))
    result.Add("UltraSound", MergeLines(
        GetValue(values, "Assessment"),
        SectionSummary(values, 13, 13, False)))
    result.Add("Advice", MergeLines(
        GetValue(values, "PatientAdvice"),
        GetValue(values, "SoapPlan"),
        GetValue(values, "FollowUpPlan"),
        SectionSummary(values, 14, 14, False)))
    result.Add("Prescription", GetValue(values, "Prescription"))
    Return result
End Function
''' <summary>
''' Renders sections first..last as "Title:" followed by "Caption: value" lines. Normally only
''' Hp-prefixed definitions are included. With includeOldProfile, profile definitions and undefined
''' keys placed by LegacySection are added too. Their lines are skipped when they repeat a line of
''' PatientHistory or an earlier line, for example a HistoryOfPresentIllness line that also appears
''' in PatientHistory.
''' </summary>
Private Shared Function SectionSummary(values As Dictionary(Of String, String),
                                       first As Integer,
                                       last As Integer,
                                       includeOldProfile As Boolean) As String
    Dim sections As New List(Of String)
    Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ' The free-text PatientHistory lines are recorded first, with spaces collapsed, so that
    ' profile lines repeating them are dropped by UniqueProfileLines.
    For Each line In Regex.Split(GetValue(values, "PatientHistory"), "\r\n|\n|\r")
        seen.Add(Regex.Replace(line.Trim(), "\s+", " "))
    Next
    For section = first To last
        Dim lines As New List(Of String)
        For Each field In GeneralHistoryPhysicalFields.All
            If field.SectionNo = section AndAlso field.Key <> "PatientHistory" AndAlso
               (field.Key.StartsWith("Hp", StringComparison.Ordinal) OrElse (includeOldProfile AndAlso field.IsProfile)) Then
                Dim value = DisplayValue(field.Key, GetValue(values, field.Key))
                ' Hp fields are never deduplicated; only the older profile fields go through the
                ' shared seen set.
                If includeOldProfile AndAlso Not field.Key.StartsWith("Hp", StringComparison.Ordinal) Then
                    value = UniqueProfileLines(value, seen)
                End If
                If value <> "" Then lines.Add(field.Caption & ": " & value)
            End If
        Next
        If includeOldProfile Then
            For Each key In values.Keys.OrderBy(Function(k) k, StringComparer.Ordinal)
                If key <> "PatientHistory" AndAlso
                   GeneralHistoryPhysicalFields.Find(key) Is Nothing AndAlso
                   LegacySection(key) = section Then
                    Dim value = UniqueProfileLines(GetValue(values, key), seen)
                    ' The key itself becomes the caption by inserting a space at each
                    ' lower-to-upper case change, so "ChronicDiseases" becomes "Chronic Diseases".
                    If value <> "" Then lines.Add(Regex.Replace(key, "(?<=[a-z])(?=[A-Z])", " ") & ": " & value)
                End If
            Next
        End If
        If lines.Count > 0 Then
            sections.Add(GeneralHistoryPhysicalFields.SectionTitle(section) & ":" & Environment.NewLine &
                         String.Join(Environment.NewLine, lines))
        End If
    Next
    Return String.Join(Environment.NewLine, sections)
End Function

''' <summary>
''' Keeps the trimmed lines whose whitespace-collapsed form has not been seen, ignoring case, and
''' adds them to seen, so the set accumulates across every call made by one SectionSummary.
''' </summary>
Private Shared Function UniqueProfileLines(value As String, seen As HashSet(Of String)) As String
    Dim unique As New List(Of String)
    For Each line In Regex.Split(value, "\r\n|\n|\r")
        Dim normalized = Regex.Replace(line.Trim(), "\s+", " ")
        If normalized <> "" AndAlso seen.Add(normalized) Then unique.Add(line.Trim())
    Next
    Return String.Join(Environment.NewLine, unique)
End Function

''' <summary>
''' Builds a report for one live encounter from its stored field values. When the invoice header
''' matches the encounter's doctor and clinic and no Hp field was saved, the TblKhedma text columns
''' are used instead. Everything is read in one repeatable-read transaction so that the header and
''' the sections agree.
''' </summary>
Public Shared Function LoadReport(connectionString As String, encounterId As Long) As GeneralHistoryPhysicalReportData
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        Using transaction = connection.BeginTransaction(IsolationLevel.RepeatableRead)
            RequireReportColumns(connection, transaction)
            RequireColumns(connection, transaction, "TblDoctorEncounter", EncounterColumns)
            RequireColumns(connection, transaction, "TblDoctorEncounterFieldValue", FieldColumns)
            Dim encounterRows = Query(connection, transaction,
                "SELECT * FROM dbo.TblDoctorEncounter WHERE IDNumber=@id AND ISNULL(Del,0)<>1",
                P("@id", SqlDbType.BigInt, encounterId))
            If encounterRows.Rows.Count <> 1 Then Throw New InvalidOperationException("The persisted encounter was not found.")
            Dim encounter = encounterRows.Rows(0)
            Dim values = ReadFields(connection, transaction, encounterId)

            If Id(encounter, "FatoraID") > 0 Then
                RequireColumns(connection, transaction, "TblKhedma", "IDNumber,FatoraID,SickNo,DocNo,EiadaNo,Del," & CompatibilityColumns)
                Dim invoice = ReadInvoice(connection, transaction, Id(encounter, "FatoraID"), Id(encounter, "SickNo"), False)
                If InvoiceHeaderMatches(invoice, Id(encounter, "DocNo"), Id(encounter, "EiadaNo")) AndAlso
                   Not HasStructuredFields(values) Then AddLegacyFallback(values, invoice)
            End If

            Dim report = ReportSections(values)
            FillHeaders(connection, transaction, report, Id(encounter, "SickNo"), Id(encounter, "DocNo"),
                Id(encounter, "EiadaNo"), encounter("EncounterDate"), encounter("EncounterTime"))
            ' An encounter with FatoraID 0 is labelled by its EnterNo, or "Not documented" if that
            ' column is not present in the table.
            Dim source = "Invoice: " & Id(encounter, "FatoraID").ToString(Invariant)
            If Id(encounter, "FatoraID") = 0 Then
                source = "Admission: " & If(encounter.Table.Columns.Contains("EnterNo"), Id(encounter, "EnterNo").ToString(Invariant), "Not documented")
            End If
            report.EncounterHeader = MergeLines(
                "Encounter: " & encounterId.ToString(Invariant) & " | " & source,
                report.EncounterHeader,
                "Visit type: " & Documented(Text(encounter, "EncounterType")) &
                " | Status: " & Documented(Text(encounter, "Status")))
            transaction.Commit()
            Return report
        End Using
    End Using
End Function

''' <summary>
''' Report for an invoice that has no structured encounter. All section text comes from the six
''' TblKhedma columns, and the visit date and time come from the invoice's SaveDate and SaveTime.
''' </summary>
Public Shared Function LoadLegacyReport(connectionString As String, fatoraId As Long, sickNo As Long) As GeneralHistoryPhysicalReportData
    Using connection As New SqlConnection(connectionString)
        connection.Open()
        Using transaction = connection.BeginTransaction(IsolationLevel.RepeatableRead)
            RequireReportColumns(connection, transaction)
            RequireColumns(connection, transaction, "TblKhedma",
                "IDNumber,FatoraID,SickNo,DocNo,EiadaNo,SaveDate,SaveTime,Del," & CompatibilityColumns)
            Dim invoice = ReadInvoice(connection, transaction, fatoraId, sickNo, False)
            Dim values As New Dictionary(Of String, String)(StringComparer.Ordinal)
            AddLegacyFallback(values, invoice)
            Dim report = ReportSections(values)
            FillHeaders(connection, transaction, report, sickNo, Id(invoice, "DocNo"), Id(invoice, "EiadaNo"),
                invoice("SaveDate"), invoice("SaveTime"))
            report.EncounterHeader = MergeLines(
                "Legacy invoice: " & fatoraId.ToString(Invariant) & " (date/time from invoice record)",
                report.EncounterHeader)
            transaction.Commit()
            Return report
        End Using
    End Using
End Function

''' <summary>
''' Fills only the keys that are still missing, so any stored value of the same key is kept; each
''' TblKhedma column feeds one field key.
''' </summary>
Private Shared Sub AddLegacyFallback(values As Dictionary(Of String, String), invoice As DataRow)
    Dim mapped As New Dictionary(Of String, String) From {
        {"PatientHistory", "PatientHistory"},
        {"ChiefComplaint", "MainComplain"},
        {"FocusedExamination", "Examination"},
        {"Assessment", "UltraSound"},
        {"PatientAdvice", "Advice"},
        {"Prescription", "Prescription"}
    }
    For Each item In mapped
        If Not values.ContainsKey(item.Key) Then values.Add(item.Key, Text(invoice, item.Value))
    Next
End Sub

''' <summary>
''' True when any defined Hp-prefixed key is present, even with a blank value; that alone stops the
''' legacy fallback.
''' </summary>
Private Shared Function HasStructuredFields(values As Dictionary(Of String, String)) As Boolean
    For Each field In GeneralHistoryPhysicalFields.All
        If field.Key.StartsWith("Hp", StringComparison.Ordinal) AndAlso values.ContainsKey(field.Key) Then
            Return True
        End If
    Next
    Return False
End Function

''' <summary>
''' Always returns 14 rows, one per section, with empty bodies shown as "Not documented". Defined
''' fields go to their SectionNo, and those outside 1–14 are dropped. Keys that have no definition
''' in either field set and are not blank are placed by LegacySection. Specialty keys are left out.
''' </summary>
Private Shared Function ReportSections(values As Dictionary(Of String, String)) As GeneralHistoryPhysicalReportData
    Dim sections As New DataTable("GeneralHistoryPhysicalSections")
    sections.Columns.Add("SectionTitle", GetType(String))
    sections.Columns.Add("SectionBody", GetType(String))
    Dim covered As New HashSet(Of String)(StringComparer.Ordinal)
    ' Index 0 is allocated but never used, so sections 1 to 14 index the array directly.
    Dim bodies(14) As List(Of String)
    For index = 1 To 14
        bodies(index) = New List(Of String)
    Next

    For Each field In GeneralHistoryPhysicalFields.All
        covered.Add(field.Key)
        Dim value = DisplayValue(field.Key, GetValue(values, field.Key))
        If value <> "" AndAlso field.SectionNo >= 1 AndAlso field.SectionNo <= 14 Then
            bodies(field.SectionNo).Add(field.Caption & ": " & value)
        End If
    Next

    ' Extra keys are added in ordinal order, so the report is stable for the same input.
    For Each key In values.Keys.OrderBy(Function(k) k, StringComparer.Ordinal)
        If Not covered.Contains(key) AndAlso ClinicalSpecialtyFields.Find(key) Is Nothing AndAlso Not String.IsNullOrWhiteSpace(values(key)) Then
            bodies(LegacySection(key)).Add(Regex.Replace(key, "(?<=[a-z])(?=[A-Z])", " ") & ": " & values(key))
        End If
    Next

    For index = 1 To 14
        sections.Rows.Add(GeneralHistoryPhysicalFields.SectionTitle(index),
            Documented(String.Join(Environment.NewLine, bodies(index))))
    Next
    Return New GeneralHistoryPhysicalReportData With {.Sections = sections}
End Function

''' <summary>
''' Maps keys without a definition to a section number from 1 to 14. Known names are matched
''' exactly; for other keys, "Diagnosis" or "Assessment" anywhere in the name gives 13, otherwise
''' "Plan", "Treatment" or "Prescription" gives 14, and everything else 11. The case-insensitive
''' checks run in that order, so "DiagnosisPlan" gives 13 and "LabPlanNotes" gives 14.
''' </summary>
Private Shared Function LegacySection(key As String) As Integer
    Select Case key
        Case "ChiefComplaint" : Return 2
        Case "HistoryOfPresentIllness", "SoapSubjective" : Return 3
        Case "PatientHistory", "ClinicalAlerts", "ChronicConditionsSummary", "ChronicDiseases",
            "PastMedicalHistory", "LastVerifiedDate", "PregnancyStatusSummary", "MenstrualHistorySummary",
            "LMP", "CyclePattern", "ObstetricHistoryGTPAL", "PreviousPregnancyComplications",
            "MenopauseStatus", "BirthHistory", "NeonatalHistory", "FeedingHistory", "ImmunizationStatus",
            "ImmunizationRecord", "DevelopmentalHistory", "PreviousVisitsSummary" : Return 4
        Case "PastSurgicalHistory", "SurgicalHistory", "SurgicalHistorySummary", "HospitalizationHistory" : Return 5
        Case "CurrentMedications", "CurrentMedicationsSummary", "DrugHistory", "DrugAllergies",
            "OtherAllergies", "AllergyHistory", "MajorAllergies" : Return 6
        Case "FamilyHistory", "FamilyHistoryMedical", "ImportantFamilyHistory" : Return 7
        Case "SocialHistory", "Occupation", "SmokingStatus", "SmokingHistory", "AlcoholHistory",
            "SubstanceUseHistory", "ContraceptionHistory", "SexualHistoryRelevant", "SchoolHistory",
            "BehavioralHistory" : Return 8
        Case "RelevantReviewOfSystems" : Return 9
        Case "VitalSignsSummary" : Return 10
        Case "FocusedExamination", "SoapObjective" : Return 11
        Case "InvestigationsReviewed" : Return 13
        Case "Assessment", "DifferentialDiagnosis", "SoapAssessment" : Return 13
        Case "PatientAdvice", "PatientInstructions", "SoapPlan", "FollowUpPlan", "Prescription",
            "TreatmentPlan", "Plan" : Return 14
        Case Else
            If key.IndexOf("Diagnosis", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               key.IndexOf("Assessment", StringComparison.OrdinalIgnoreCase) >= 0 Then Return 13
            If key.IndexOf("Plan", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               key.IndexOf("Treatment", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               key.IndexOf("Prescription", StringComparison.OrdinalIgnoreCase) >= 0 Then Return 14
            Return 11
    End Select
End Function

''' <summary>
''' The lookup tables used by FillHeaders must have these columns before any report query runs.
''' </summary>
Private Shared Sub RequireReportColumns(connection As SqlConnection, transaction As SqlTransaction)
    RequireColumns(connection, transaction, "TblSick", "SickNo,SickName,BirthDate,Sex,Del")
    RequireColumns(connection, transaction, "TblDoctor", "DocNo,DocName,Del")
    RequireColumns(connection, transaction, "TblEiada", "EiadaNo,EiadaName,Del")
    RequireColumns(connection, transaction, "TblInfo", "Titel")
End Sub

Private Shared Sub FillHeaders(connection As SqlConnection, transaction As SqlTransaction,
                               result As GeneralHistoryPhysicalReportData, sickNo As Long,
                               docNo As Long, eiadaNo As Long, visitDate As Object, visitTime As Object)
    ' The first TblInfo row when ordered by its text is used as the facility name, so the result
    ' is the same across runs even with several rows.
    Dim info = Query(connection, transaction, "SELECT TOP(1) Titel FROM dbo.TblInfo ORDER BY CONVERT(nvarchar(4000),Titel)")
    result.Facility = If(info.Rows.Count = 0, "Not documented", Documented(Text(info.Rows(0), "Titel")))

    Dim patients = Query(connection, transaction,
        "SELECT SickName,BirthDate,Sex FROM dbo.TblSick WHERE SickNo=@sick AND ISNULL(Del,0)<>1",
        P("@sick", SqlDbType.BigInt, sickNo))
    ' The patient must exist and be live; missing doctor or clinic rows only produce "Not
    ' documented".
    If patients.Rows.Count <> 1 Then Throw New InvalidOperationException("The persisted patient was not found.")
    Dim patient = patients.Rows(0)
    Dim ageText = "Not documented"
    Dim dobText = "Not documented"
    If Not IsDBNull(patient("BirthDate")) Then
        Dim birthDate = Convert.ToDateTime(patient("BirthDate"), Invariant).Date
        dobText = birthDate.ToString("yyyy-MM-dd", Invariant)
        If visitDate IsNot Nothing AndAlso Not IsDBNull(visitDate) Then
            Dim visit = Convert.ToDateTime(visitDate, Invariant).Date
            ' Age in whole years at the visit date, lowered by one when the birthday has not yet
            ' come that year. For someone born on the 15th of a month and seen on the 14th of that
            ' month 14 years later, age starts at 14 and drops to 13. A birth date after the visit
            ' leaves the age as "Not documented".
            If birthDate <= visit Then
                Dim age = visit.Year - birthDate.Year
                If birthDate.AddYears(age) > visit Then age -= 1
                ageText = age.ToString(Invariant) & " years"
            End If
        End If
    End If
    result.PatientHeader = "Patient: " & Documented(Text(patient, "SickName")) &
        " | File: " & sickNo.ToString(Invariant) & Environment.NewLine &
        "DOB: " & dobText & " | Age at visit: " & ageText &
        " | Sex: " & Documented(Text(patient, "Sex"))

    Dim doctor = Query(connection, transaction,
        "SELECT DocName FROM dbo.TblDoctor WHERE DocNo=@id AND ISNULL(Del,0)<>1",
        P("@id", SqlDbType.BigInt, docNo))
    Dim clinic = Query(connection, transaction,
        "SELECT EiadaName FROM dbo.TblEiada WHERE EiadaNo=@id AND ISNULL(Del,0)<>1",
        P("@id", SqlDbType.BigInt, eiadaNo))
    Dim dateText = If(visitDate Is Nothing OrElse IsDBNull(visitDate),
        "Not documented",
        Convert.ToDateTime(visitDate, Invariant).ToString("yyyy-MM-dd", Invariant))
    Dim timeText As String
    If visitTime IsNot Nothing AndAlso Not IsDBNull(visitTime) Then
        ' visitTime must hold a TimeSpan, as SQL time columns do; it is printed as hours, minutes
        ' and seconds.
        timeText = DirectCast(visitTime, TimeSpan).ToString("hh\:mm\:ss", Invariant)
    Else
        timeText = "Not documented"
    End If
    Dim encounterTimeText = timeText
    result.EncounterHeader = "Date: " & dateText & " | Time: " & encounterTimeText &
        Environment.NewLine & "Doctor: " & If(doctor.Rows.Count = 0, "Not documented", Documented(Text(doctor.Rows(0), "DocName"))) &
        " | Clinic: " & If(clinic.Rows.Count = 0, "Not documented", Documented(Text(clinic.Rows(0), "EiadaName")))
End Sub

''' <summary>
''' Validates and converts every input pair; the first problem throws ArgumentException. A key must
''' start with a letter, use only letters, digits and underscores, be at most 100 characters, and be
''' unique ignoring case. An unknown key starting with Hp or Sp is refused, and any other unknown
''' key is accepted as "Text". Blank or whitespace-only values become "".
''' </summary>
Private Shared Function NormalizeFields(values As Dictionary(Of String, String)) As List(Of FieldValue)
    Dim result As New List(Of FieldValue)
    Dim keys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    For Each item In values
        If String.IsNullOrWhiteSpace(item.Key) OrElse item.Key.Length > 100 OrElse
           Not Regex.IsMatch(item.Key, "^[A-Za-z][A-Za-z0-9_]*$") OrElse Not keys.Add(item.Key) Then
            Throw New ArgumentException("Invalid or duplicate clinical field key: " & item.Key)
        End If
        ' GeneralHistoryPhysicalFields is tried first, so a key defined in both sets uses the
        ' general definition.
        Dim definition = If(GeneralHistoryPhysicalFields.Find(item.Key), ClinicalSpecialtyFields.Find(item.Key))
        If definition Is Nothing AndAlso (item.Key.StartsWith("Hp", StringComparison.Ordinal) OrElse item.Key.StartsWith("Sp", StringComparison.Ordinal)) Then
            Throw New ArgumentException("Unknown structured clinical field: " & item.Key)
        End If
        Dim value As New FieldValue With {
            .Key = item.Key,
            .Kind = If(definition Is Nothing, "Text", definition.Kind),
            .Text = If(item.Value, "")
        }
        If String.IsNullOrWhiteSpace(value.Text) Then value.Text = ""
        Select Case value.Kind
            Case "Text"
            Case "Number"
                If value.Text <> "" Then
                    Dim number As Decimal
                    ' Only an optional sign and a decimal point are allowed, with no grouping or
                    ' exponent. The absolute value must be below 10^12 with at most six decimals,
                    ' matching decimal(18,6). For example, "12.50" becomes 12.5 and is stored as
                    ' text "12.5", while "1,000" and "0.1234567" throw.
                    If Not Decimal.TryParse(value.Text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint,
                                             Invariant, number) OrElse Math.Abs(number) >= 1000000000000D OrElse
                       Decimal.Round(number, 6) <> number Then
                        Throw New ArgumentException(item.Key & " must be an invariant decimal(18,6) value without grouping.")
                    End If
                    value.Number = number
                    value.Text = number.ToString("0.######", Invariant)
                    If item.Key = "HpPainScore" OrElse item.Key = "HpHpiSeverity" Then
                        If number < 0 OrElse number > 10 Then
                            Throw New ArgumentException(item.Key & " must be between 0 and 10.")
                        End If
                    End If
                    If item.Key = "HpSpo2" Then
                        If number < 0 OrElse number > 100 Then
                            Throw New ArgumentException(item.Key & " must be between 0 and 100.")
                        End If
                    End If
                    If (item.Key = "HpWeightKg" OrElse item.Key = "HpHeightCm") AndAlso number <= 0 Then
                        Throw New ArgumentException(item.Key & " must be positive when documented.")
                    End If
                End If
            Case "Date"
                value.ValueDate = ParseDate(value.Text, item.Key)
                If Not IsDBNull(value.ValueDate) Then
                    value.Text = CDate(value.ValueDate).ToString("yyyy-MM-dd", Invariant)
                End If
            Case "Choice"
                ' Choice and Multi are reached only with a definition, since unknown keys are
                ' always "Text", so definition.Options is available here.
                If value.Text <> "" Then ValidateOption(value.Text, definition.Options, item.Key)
            Case "Multi"
                If value.Text <> "" Then
                    Dim items = ParseMulti(value.Text, item.Key)
                    For Each optionValue In items
                        ValidateOption(optionValue, definition.Options, item.Key)
                    Next
                    ' The general rule is that the exclusive option cannot appear with any other
                    ' distinct option. For HpAllergyTypes with NKDA that rule is replaced: only
                    ' NKDA together with Drug conflicts.
                    Dim exclusiveConflict = Not String.IsNullOrEmpty(definition.ExclusiveOption) AndAlso
                                            items.Contains(definition.ExclusiveOption) AndAlso
                                            items.Distinct(StringComparer.Ordinal).Count() > 1
                    If item.Key = "HpAllergyTypes" AndAlso definition.ExclusiveOption = "NKDA" Then
                        exclusiveConflict = items.Contains("NKDA") AndAlso items.Contains("Drug")
                    End If
                    If exclusiveConflict Then
                        Throw New ArgumentException(item.Key & " contains an exclusive option together with another selection.")
                    End If
                    ' Stored as a compact JSON array, without duplicates and in ordinal order, so
                    ' ["b","a","b"] is saved as ["a","b"] and equal selections always compare
                    ' equal.
                    value.Text = JsonConvert.SerializeObject(items.Distinct(StringComparer.Ordinal).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray(), Formatting.None)
                End If
            Case Else
                Throw New ArgumentException("Unsupported clinical field kind: " & value.Kind)
        End Select
        result.Add(value)
    Next
    Return result
End Function

''' <summary>
''' An option must be listed in the definition, with exact case, and consist only of printable ASCII
''' from space to tilde; a definition without options refuses every value.
''' </summary>
Private Shared Sub ValidateOption(value As String, options As String(), key As String)
    If options Is Nothing OrElse Not options.Contains(value, StringComparer.Ordinal) OrElse
       Not Regex.IsMatch(value, "^[\x20-\x7E]+$") Then
        Throw New ArgumentException("Unknown option for " & key & ": " & value)
    End If
End Sub

''' <summary>
''' Accepts only a JSON array of strings. Malformed JSON, or JSON that is not an array, comes back
''' as ArgumentException naming the key; a non-string item throws its own ArgumentException.
''' </summary>
Private Shared Function ParseMulti(value As String, key As String) As List(Of String)
    Try
        Dim parsed = JArray.Parse(value)
        Dim items As New List(Of String)
        For Each item In parsed
            If item.Type <> JTokenType.String Then Throw New ArgumentException("Multi selections must be strings.")
            items.Add(item.Value(Of String)())
        Next
        Return items
    Catch ex As JsonException
        Throw New ArgumentException(key & " must be a JSON string array.", ex)
    End Try
End Function

''' <summary>
''' Multi values of general definitions are shown as a comma list with underscores turned into
''' spaces, so ["Drug","Food_Other"] becomes "Drug, Food Other"; all other values are returned as
''' they are.
''' </summary>
Private Shared Function DisplayValue(key As String, value As String) As String
    If String.IsNullOrWhiteSpace(value) Then Return ""
    Dim definition = GeneralHistoryPhysicalFields.Find(key)
    If definition IsNot Nothing AndAlso definition.Kind = "Multi" Then
        Dim items = ParseMulti(value, key)
        Return String.Join(", ", items.Select(Function(s) s.Replace("_", " ")))
    End If
    Return value
End Function

''' <summary>
''' Returns DBNull for blank input and a time-free Date for an exact yyyy-MM-dd string; any other
''' format throws with the key in the message.
''' </summary>
Private Shared Function ParseDate(value As String, key As String) As Object
    If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
    Dim result As Date
    If Not Date.TryParseExact(value, "yyyy-MM-dd", Invariant, DateTimeStyles.None, result) Then
        Throw New ArgumentException(key & " must be a valid date in yyyy-MM-dd format.")
    End If
    Return result.Date
End Function

''' <summary>
''' Exactly one live row must exist for the id, and it must belong to sickNo. forUpdate takes update
''' and range locks that last until the transaction ends.
''' </summary>
Private Shared Function ReadInvoice(connection As SqlConnection, transaction As SqlTransaction,
                                    invoiceId As Long, sickNo As Long, forUpdate As Boolean) As DataRow
    Dim rows = Query(connection, transaction,
        "SELECT * FROM dbo.TblKhedma" & If(forUpdate, " WITH (UPDLOCK,HOLDLOCK)", "") &
        " WHERE FatoraID=@invoice AND ISNULL(Del,0)<>1",
        P("@invoice", SqlDbType.BigInt, invoiceId))
    If rows.Rows.Count <> 1 Then Throw New InvalidOperationException("The selected invoice is missing, deleted, or ambiguous.")
    If Id(rows.Rows(0), "SickNo") <> sickNo Then Throw New InvalidOperationException("The selected invoice belongs to a different patient.")
    Return rows.Rows(0)
End Function

Private Shared Function ReadFields(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   encounterId As Long) As Dictionary(Of String, String)
    Dim result As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ' Rows are ordered newest first and the first row per key is kept, so if several live rows
    ' share a key the latest insert wins.
    Dim rows = Query(connection, transaction,
        "SELECT v.FieldKey,v.ValueText FROM dbo.TblDoctorEncounterFieldValue v " &
        "JOIN dbo.TblDoctorEncounter e ON e.IDNumber=v.EncounterID " &
        "WHERE v.EncounterID=@id AND ISNULL(v.Del,0)<>1 AND ISNULL(v.FormID,0)=0 " &
        "AND ISNULL(v.RepeatIndex,0)=0 AND ISNULL(e.Del,0)<>1 ORDER BY v.IDNumber DESC",
        P("@id", SqlDbType.BigInt, encounterId))
    For Each row As DataRow In rows.Rows
        Dim key = Text(row, "FieldKey")
        If Not result.ContainsKey(key) Then result.Add(key, Text(row, "ValueText"))
    Next
    Return result
End Function

''' <summary>
''' Checks only that the columns exist in dbo, ignoring case; the column list is split on commas
''' without trimming. A missing table shows up as every column missing.
''' </summary>
Private Shared Sub RequireColumns(connection As SqlConnection,
                                  transaction As SqlTransaction,
                                  tableName As String,
                                  columns As String)
    Dim existing As HashSet(Of String)
    Dim rows = Query(connection, transaction,
        "SELECT c.name FROM sys.columns c JOIN sys.tables t ON t.object_id=c.object_id " &
        "JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE s.name=N'dbo' AND t.name=@table",
        P("@table", SqlDbType.NVarChar, tableName))
    existing = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    For Each row As DataRow In rows.Rows
        existing.Add(Text(row, "name"))
    Next
    Dim missing = columns.Split(","c).Where(Function(c) Not existing.Contains(c)).ToArray()
    If missing.Length > 0 Then
        Throw New InvalidOperationException("H&P database is not ready. Missing dbo." & tableName & " columns: " & String.Join(", ", missing) & ". Apply the approved schema upgrade separately.")
    End If
End Sub

Private Shared Function P(name As String, type As SqlDbType, value As Object) As SqlParameter
    ' Nothing becomes DBNull. NVarChar uses size -1 for unbounded text, Binary is fixed at 8 bytes
    ' for RowVersion, and Decimal uses precision 18 and scale 6 as NormalizeFields requires.
    Dim result As New SqlParameter(name, type) With {.Value = If(value, DBNull.Value)}
    If type = SqlDbType.NVarChar Then result.Size = -1
    If type = SqlDbType.Binary Then result.Size = 8
    If type = SqlDbType.Decimal Then result.Precision = 18 : result.Scale = 6
    Return result
End Function

Private Shared Function CreateCommand(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      sql As String,
                                      ParamArray parameters As SqlParameter()) As SqlCommand
    Dim result As New SqlCommand(sql, connection, transaction)
    result.Parameters.AddRange(parameters)
    Return result
End Function

''' <summary>
''' Runs a SELECT on the given connection and transaction and returns the filled table; the
''' transaction may be Nothing for read-only callers.
''' </summary>
Private Shared Function Query(connection As SqlConnection,
                              transaction As SqlTransaction,
                              sql As String,
                              ParamArray parameters As SqlParameter()) As DataTable
    Using command = CreateCommand(connection, transaction, sql, parameters)
        Using adapter As New SqlDataAdapter(command)
            Dim result As New DataTable()
            adapter.Fill(result)
            Return result
        End Using
    End Using
End Function

Private Shared Function Text(row As DataRow, column As String) As String
    Return Convert.ToString(row(column), Invariant)
End Function

Private Shared Function Id(row As DataRow, column As String) As Long
    ' NULL reads as 0, which the callers rely on for optional ids such as FatoraID, EnterNo and
    ' SignedUser.
    Return If(IsDBNull(row(column)), 0L, Convert.ToInt64(row(column), Invariant))
End Function

Private Shared Function GetValue(values As Dictionary(Of String, String), key As String) As String
    Dim result As String = Nothing
    ' Missing keys and Nothing values both yield "".
    Return If(values.TryGetValue(key, result), If(result, ""), "")
End Function

''' <summary>
''' A present key wins even when its value is blank; the fallback is used only when the key is
''' absent, with Nothing turned into "".
''' </summary>
Private Shared Function ValueOr(values As Dictionary(Of String, String),
                                key As String,
                                fallback As String) As String
    If Not values.ContainsKey(key) Then Return If(fallback, "")
    Return GetValue(values, key)
End Function

Private Shared Function Documented(value As String) As String
    Return If(String.IsNullOrWhiteSpace(value), "Not documented", value)
End Function

''' <summary>
''' Splits every argument on any newline style and keeps the trimmed lines, first occurrence wins,
''' comparing without regard to case and runs of spaces. For example, ("A\nb", "a ", "c") gives "A",
''' "b", "c" joined with Environment.NewLine.
''' </summary>
Private Shared Function MergeLines(ParamArray values As String()) As String
    Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim lines As New List(Of String)
    For Each value In values
        For Each line In Regex.Split(If(value, ""), "\r\n|\n|\r")
            Dim normalized = Regex.Replace(line.Trim(), "\s+", " ")
            If normalized <> "" AndAlso seen.Add(normalized) Then lines.Add(line.Trim())
        Next
    Next
    Return String.Join(Environment.NewLine, lines)
End Function
End Class
