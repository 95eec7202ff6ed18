' Records revisions of clinical records and audit lines in SQL Server inside the caller's save
' transaction, and blocks edits to another doctor's record. A save path first calls
' DemandCrossDoctorEdit, which asks the settable ClinicalEditPermissionCheck delegate through
' CanEditClinicalRecords. It then calls CaptureEncounterRevision or CaptureClinicalFormRevision on
' the same connection and transaction. Each capture checks the revision table's columns with
' RequireRevisionSchema, serialises a JSON snapshot of the header row and prior field values plus
' a JSON list of field changes, and inserts one row whose new IDNumber it returns; the encounter
' path also writes an audit line through WriteClinicalAudit. ReadRevisions, RevisionSchemaReady
' and the connection-string overload of ResolveDoctorNo open their own connections with a connect
' timeout of at most 15 seconds, and the only shared state is the static delegate.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' خدمة إصدارات السجلات الطبية — مصدر وحيد لقراءة/كتابة <c>TblClinicalRecordRevision</c>،
''' جسر التحقق من صلاحية تعديل السجلات الطبية، ومساعدات المراجعة المشتركة.
''' يعمل على اتصالات/معاملات مُمررة.
''' </summary>
Public NotInheritable Class ClinicalRecordRevisionService

    ''' <summary>
    ''' The revision INSERT and SELECT statements spell this table name out in full, so this
    ''' constant only feeds the column probes in RequireRevisionSchema and RevisionSchemaReady.
    ''' </summary>
    Private Const RevisionTable As String = "TblClinicalRecordRevision"
    ''' <summary>
    ''' Used both in the column probes and in the INSERT text built in WriteClinicalAudit, so it
    ''' must be a bare table name: HasColumn adds the "dbo." prefix itself.
    ''' </summary>
    Private Const AuditTable As String = "TblDoctorEncounterAudit"

    ''' <summary>
    ''' جسر التحقق من صلاحيات الطبيب: يستقبل رقم المستخدم ورقم الطبيب الفاعل.
    ''' </summary>
    Public Shared Property ClinicalEditPermissionCheck As Func(Of Long, Long, Boolean)

    ''' <summary>
    ''' Every Convert call passes this culture, so number and date conversions give the same result
    ''' whatever the thread culture is.
    ''' </summary>
    Private Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' All members are Shared, and this private constructor means the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>مفتاح RecordKind ثابت في قاعدة البيانات لنوع السجل.</summary>
    Public Shared Function RecordKindKey(ByVal kind As ClinicalRecordKind) As String
        ' ReadRevisions filters on the text returned here, so changing a returned string would
        ' hide rows already stored under the old text. Any other enum value throws, including an
        ' undefined integer cast to the enum.
        Select Case kind
            Case ClinicalRecordKind.DoctorEncounter
                Return "DOCTOR_ENCOUNTER"
            Case ClinicalRecordKind.PatientClinicalForm
                Return "PATIENT_CLINICAL_FORM"
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(kind))
        End Select
    End Function

    ''' <summary>
    ''' هل يملك المستخدم صلاحية تعديل السجلات الطبية نيابة عن طبيب؟
    ''' يُسأل جسر التحقق المضبوط؛ وإن لم يُضبط أو فشل يُرفض.
    ''' </summary>
    Public Shared Function CanEditClinicalRecords(ByVal userNo As Long,
                                                  ByVal actingDocNo As Long) As Boolean
        ' A negative user number or a non-positive doctor number is denied before the delegate is
        ' reached; user number 0 is still passed through to the delegate.
        If userNo < 0 OrElse actingDocNo <= 0 Then Return False
        ' The property is read into a local once, so a reassignment on another thread between the
        ' Nothing check and the call cannot leave the call with Nothing.
        Dim bridge = ClinicalEditPermissionCheck
        If bridge Is Nothing Then Return False
        ' Any exception thrown by the delegate is swallowed and counts as a denial, so a failing
        ' permission source refuses the edit rather than raising an error.
        Try
            Return bridge(userNo, actingDocNo)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' فرض حماية «تعديل سجل طبيب آخر» على مستوى الطبقة الخدمية (لا فقط الواجهة):
    ''' إن اختلف الطبيب الفاعل عن صاحب السجل يجب منح صلاحية التعديل، وإلا يُرفض فعلاً.
    ''' يعامل طبيب السجل 0 على أنه غير معلوم ولا يُرفض به.
    ''' </summary>
    Public Shared Sub DemandCrossDoctorEdit(ByVal userId As Long, ByVal actingDocNo As Long, ByVal recordAuthorDocNo As Long)
        ' A non-positive number on either side skips the check entirely. For example, acting
        ' doctor 7 and author 0 returns at once, with no permission lookup.
        If actingDocNo <= 0 OrElse recordAuthorDocNo <= 0 Then Exit Sub
        ' The delegate is asked only when the two doctors differ, and it receives the acting
        ' doctor's number. For example, acting 7 and author 9 calls CanEditClinicalRecords(userId,
        ' 7), and a False result throws UnauthorizedAccessException.
        If actingDocNo <> recordAuthorDocNo AndAlso
           Not CanEditClinicalRecords(userId, actingDocNo) Then
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية تعديل سجل طبيب آخر.")
        End If
    End Sub

    ''' <summary>يحل رقم الطبيب لحساب مستخدم عبر اتصال جديد.</summary>
    Public Shared Function ResolveDoctorNo(ByVal connectionString As String, ByVal userNo As Long) As Long
        ' A non-positive user or an empty connection string returns 0 without opening a
        ' connection; 0 means "no doctor" throughout this class.
        If userNo <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return 0
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' A connect timeout of 0 (wait forever) or anything above 15 seconds becomes 15, and
        ' values from 1 to 15 are kept. For example, 30 becomes 15 and 5 stays 5.
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            ' Runs with no transaction on the new connection, which the Using block disposes after
            ' the value is returned. Errors from Open are not caught here.
            Return ResolveDoctorNo(connection, Nothing, userNo)
        End Using
    End Function

    ''' <summary>يحل رقم الطبيب لحساب مستخدم ضمن اتصال/معاملة قائمة.</summary>
    Public Shared Function ResolveDoctorNo(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal userNo As Long) As Long
        If userNo <= 0 Then Return 0
        ' With no ORDER BY, TOP(1) returns whichever matching row the server reads first when
        ' several rows share a UserNo.
        Using command As New SqlCommand("SELECT TOP(1) DocNo FROM dbo.TblUser WHERE UserNo=@user", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Dim value = command.ExecuteScalar()
            ' A missing user and a NULL DocNo both give 0, the same value returned for invalid
            ' input.
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
            Return Convert.ToInt64(value, Invariant)
        End Using
    End Function

    ''' <summary>
    ''' يتحقق أن حساب المستخدم يعود فعلاً لطبيب الجلسة.
    ''' </summary>
    Public Shared Function VerifyActingDoctor(ByVal connectionString As String,
                                              ByVal userNo As Long,
                                              ByVal actingDocNo As Long) As Boolean
        ' Because ResolveDoctorNo returns 0 for an unknown user and actingDocNo must be positive
        ' here, the result is True only when the stored DocNo equals the claimed doctor.
        If userNo <= 0 OrElse actingDocNo <= 0 Then Return False
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        ' Opens a fresh connection outside any save transaction, and connection errors propagate
        ' to the caller.
        Return ResolveDoctorNo(connectionString, userNo) = actingDocNo
    End Function

    ''' <summary>
    ''' يلتقط صورة لقطة (قبل الكتابة) + فروق مفهومة + سجل مراجعة داخل معاملة الحفظ:
    ''' يُدرج إصداراً جديداً للزيارة ويضيف سطر «سجل الزيارة» إلى سجل التدقيق.
    ''' يعيد رقم الإصدار المُدرج.
    ''' </summary>
    Public Shared Function CaptureEncounterRevision(ByVal connection As SqlConnection,
                                                    ByVal transaction As SqlTransaction,
                                                    ByVal headerRow As DataRow,
                                                    ByVal previousFields As Dictionary(Of String, String),
                                                    ByVal incomingValues As Dictionary(Of String, String),
                                                    ByVal actingUserNo As Long,
                                                    ByVal actingDocNo As Long,
                                                    ByVal actionKind As String) As Long
        ' A null header is rejected before any database round trip.
        If headerRow Is Nothing Then
            Throw New ArgumentNullException(NameOf(headerRow))
        End If
        ' The schema probe runs inside the caller's transaction, so a missing or incomplete table
        ' throws before anything is written and the caller can roll back the whole save.
        RequireRevisionSchema(connection, transaction)

        ' ColumnLong turns missing or NULL columns into 0. Only IDNumber and SickNo must be
        ' positive; a header without VersionNo stores revision 0, and a header without SaveUser or
        ' DocNo stores author 0.
        Dim encounterId As Long = ColumnLong(headerRow, "IDNumber")
        Dim sickNo As Long = ColumnLong(headerRow, "SickNo")
        Dim authorUserNo As Long = ColumnLong(headerRow, "SaveUser")
        Dim authorDocNo As Long = ColumnLong(headerRow, "DocNo")
        Dim revisionNo As Long = ColumnLong(headerRow, "VersionNo")
        If encounterId <= 0 OrElse sickNo <= 0 Then
            Throw New ArgumentException("A persisted encounter header with patient identity is required.")
        End If
        ' When the caller passes no acting doctor, the record's author is recorded as the actor.
        ' For example, actingDocNo 0 with DocNo 12 gives 12, and BuildAuditEventText then sees
        ' equal doctors and uses the plain edit text.
        Dim effectiveActingDocNo As Long = If(actingDocNo > 0, actingDocNo, authorDocNo)

        ' The header row is serialised with the values it holds when this runs, so a caller that
        ' wants the image from before the save must call this before changing the row.
        Dim snapshotJson As String = BuildEncounterSnapshot(headerRow, previousFields)
        Dim changes As List(Of ClinicalRecordFieldChange) =
            BuildFieldChanges(headerRow, previousFields, incomingValues)
        ' An empty change list serialises as "[]", so a revision row is still inserted when
        ' nothing differs.
        Dim changesJson As String = JsonConvert.SerializeObject(changes)
        Dim signedAtCapture As Boolean = IsSigned(headerRow)
        ' The signer is stored only when IsSigned found a signature; otherwise it is 0.
        Dim signedByUser As Long = If(signedAtCapture, ColumnLong(headerRow, "SignedUser"), 0L)

        ' EncounterID and RecordID both receive the encounter id, and ClinicalFormID is fixed at
        ' 0. OUTPUT INSERTED.IDNumber returns the generated key in the same round trip that
        ' ExecuteScalar reads.
        Using command As New SqlCommand(
            "INSERT dbo.TblClinicalRecordRevision(" &
            "RecordKind,EncounterID,ClinicalFormID,SickNo,RecordID,RevisionNo,SnapshotJson,FieldChangesJson," &
            "OriginalAuthorUserNo,OriginalAuthorDocNo,ActingUserNo,ActingDocNo,ActionKind," &
            "CapturedSignedUser,CapturedSignedDate,CapturedSignedTime,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.IDNumber " &
            "VALUES(@kind,@encounter,0,@sick,@record,@revision,@snapshot,@changes," &
            "@authorUser,@authorDoc,@actingUser,@actingDoc,@action," &
            "@signedUser,@signedDate,@signedTime,@user,@date,@time,0)",
            connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@kind", SqlDbType.NVarChar, 50).Value = RecordKindKey(ClinicalRecordKind.DoctorEncounter)
            command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = encounterId
            command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
            command.Parameters.Add("@record", SqlDbType.BigInt).Value = encounterId
            command.Parameters.Add("@revision", SqlDbType.BigInt).Value = revisionNo
            ' A size of -1 maps to nvarchar(max), so snapshots and change lists of any length are
            ' sent whole.
            command.Parameters.Add("@snapshot", SqlDbType.NVarChar, -1).Value = snapshotJson
            command.Parameters.Add("@changes", SqlDbType.NVarChar, -1).Value = changesJson
            command.Parameters.Add("@authorUser", SqlDbType.BigInt).Value = authorUserNo
            command.Parameters.Add("@authorDoc", SqlDbType.BigInt).Value = authorDocNo
            command.Parameters.Add("@actingUser", SqlDbType.BigInt).Value = actingUserNo
            command.Parameters.Add("@actingDoc", SqlDbType.BigInt).Value = effectiveActingDocNo
            command.Parameters.Add("@action", SqlDbType.NVarChar, 50).Value = actionKind
            command.Parameters.Add("@signedUser", SqlDbType.BigInt).Value = signedByUser
            ' Unlike the form path, there is no Columns.Contains guard here. A header counted as
            ' signed must therefore carry SignedDate and SignedTime columns, because
            ' DataRow.IsNull on an absent column throws.
            command.Parameters.Add("@signedDate", SqlDbType.Date).Value =
                If(signedAtCapture AndAlso Not headerRow.IsNull("SignedDate"),
                   CType(Convert.ToDateTime(headerRow("SignedDate"), Invariant), Object),
                   DBNull.Value)
            ' The stored value is cast directly to TimeSpan, which is how SQL time columns load
            ' into a DataTable; any other stored type throws.
            command.Parameters.Add("@signedTime", SqlDbType.Time).Value =
                If(signedAtCapture AndAlso Not headerRow.IsNull("SignedTime"),
                   CType(CType(headerRow("SignedTime"), TimeSpan), Object),
                   DBNull.Value)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
            ' SaveDate and SaveTime come from the client machine's local clock, not the server's.
            command.Parameters.Add("@date", SqlDbType.Date).Value = Date.Now.Date
            command.Parameters.Add("@time", SqlDbType.Time).Value = Date.Now.TimeOfDay
            Dim result As Object = command.ExecuteScalar()
            ' A missing key is treated as a failed insert and throws, leaving the caller's
            ' transaction to be rolled back.
            If result Is Nothing OrElse Convert.IsDBNull(result) Then
                Throw New InvalidOperationException("The clinical revision could not be stored.")
            End If
            Dim newRevisionId As Long = Convert.ToInt64(result, Invariant)

            ' سطر «سجل الزيارة» في سجل التدقيق
            WriteClinicalAudit(connection, transaction, encounterId, sickNo, "VisitRecord",
                               actionKind, actionKind,
                               BuildAuditEventText(actionKind, authorDocNo, effectiveActingDocNo),
                               BuildAuditDetail(changes), actingUserNo, effectiveActingDocNo)
            ' Returns the database key of the new revision row, not the RevisionNo copied from the
            ' header.
            Return newRevisionId
        End Using
    End Function

    ''' <summary>
    ''' يلتقط صورة لقطة + سجل مراجعة لأي نموذج مريض (PatientClinicalForm) داخل معاملة الحفظ.
    ''' </summary>
    Public Shared Function CaptureClinicalFormRevision(ByVal connection As SqlConnection,
                                                       ByVal transaction As SqlTransaction,
                                                       ByVal headerRow As DataRow,
                                                       ByVal previousFields As Dictionary(Of String, String),
                                                       ByVal changes As IList(Of ClinicalRecordFieldChange),
                                                       ByVal actingUserNo As Long,
                                                       ByVal actingDocNo As Long,
                                                       ByVal actionKind As String,
                                                       ByVal sectionKey As String) As Long
        ' Same order as the encounter path: the null check first, then the schema probe inside the
        ' caller's transaction.
        If headerRow Is Nothing Then
            Throw New ArgumentNullException(NameOf(headerRow))
        End If
        RequireRevisionSchema(connection, transaction)

        ' Form headers are not read for DocNo, and the revision's original author doctor is stored
        ' as NULL below.
        Dim formId As Long = ColumnLong(headerRow, "IDNumber")
        Dim sickNo As Long = ColumnLong(headerRow, "SickNo")
        Dim authorUserNo As Long = ColumnLong(headerRow, "SaveUser")
        Dim revisionNo As Long = ColumnLong(headerRow, "VersionNo")
        If formId <= 0 OrElse sickNo <= 0 Then
            Throw New ArgumentException("A persisted clinical form header with patient identity is required.")
        End If
        ' A non-positive acting doctor is stored as 0; unlike encounters, there is no fallback to
        ' an author doctor.
        Dim effectiveActingDocNo As Long = If(actingDocNo > 0, actingDocNo, 0L)

        ' Builds the same snapshot shape as BuildEncounterSnapshot: byte-array columns are
        ' skipped, and NULL cells become JSON null inside a {"header":…,"fields":…} object.
        Dim snapshotMap As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        For Each column As DataColumn In headerRow.Table.Columns
            If Not GetType(Byte()).IsAssignableFrom(column.DataType) Then
                snapshotMap.Add(column.ColumnName, If(headerRow.IsNull(column), Nothing, headerRow(column)))
            End If
        Next
        ' The prior values are copied into a fresh ordinal map; when previousFields is Nothing,
        ' "fields" serialises as an empty object.
        Dim priorMap As New Dictionary(Of String, String)(StringComparer.Ordinal)
        If previousFields IsNot Nothing Then
            For Each pair As KeyValuePair(Of String, String) In previousFields
                priorMap.Add(pair.Key, pair.Value)
            Next
        End If
        Dim snapshotJson As String = JsonConvert.SerializeObject(
            New With {.header = snapshotMap, .fields = priorMap})
        ' The caller supplies the change list, computed elsewhere; a Nothing list serialises as
        ' the JSON text "null".
        Dim changesJson As String = JsonConvert.SerializeObject(changes)
        Dim signedAtCapture As Boolean = IsSigned(headerRow)
        Dim signedByUser As Long = If(signedAtCapture, ColumnLong(headerRow, "SignedUser"), 0L)

        ' EncounterID is NULL for forms, while ClinicalFormID and RecordID both hold the form id.
        Using command As New SqlCommand(
            "INSERT dbo.TblClinicalRecordRevision(" &
            "RecordKind,EncounterID,ClinicalFormID,SickNo,RecordID,RevisionNo,SnapshotJson,FieldChangesJson," &
            "OriginalAuthorUserNo,OriginalAuthorDocNo,ActingUserNo,ActingDocNo,ActionKind," &
            "CapturedSignedUser,CapturedSignedDate,CapturedSignedTime,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.IDNumber " &
            "VALUES(@kind,NULL,@form,@sick,@record,@revision,@snapshot,@changes," &
            "@authorUser,@authorDoc,@actingUser,@actingDoc,@action," &
            "@signedUser,@signedDate,@signedTime,@user,@date,@time,0)",
            connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@kind", SqlDbType.NVarChar, 50).Value = RecordKindKey(ClinicalRecordKind.PatientClinicalForm)
            command.Parameters.Add("@form", SqlDbType.BigInt).Value = formId
            command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
            command.Parameters.Add("@record", SqlDbType.BigInt).Value = formId
            command.Parameters.Add("@revision", SqlDbType.BigInt).Value = revisionNo
            command.Parameters.Add("@snapshot", SqlDbType.NVarChar, -1).Value = snapshotJson
            command.Parameters.Add("@changes", SqlDbType.NVarChar, -1).Value = changesJson
            command.Parameters.Add("@authorUser", SqlDbType.BigInt).Value = authorUserNo
            command.Parameters.Add("@authorDoc", SqlDbType.BigInt).Value = DBNull.Value
            command.Parameters.Add("@actingUser", SqlDbType.BigInt).Value = actingUserNo
            command.Parameters.Add("@actingDoc", SqlDbType.BigInt).Value = effectiveActingDocNo
            command.Parameters.Add("@action", SqlDbType.NVarChar, 50).Value = actionKind
            command.Parameters.Add("@signedUser", SqlDbType.BigInt).Value = signedByUser
            command.Parameters.Add("@signedDate", SqlDbType.Date).Value =
                If(signedAtCapture AndAlso headerRow.Table.Columns.Contains("SignedDate") AndAlso
                   Not headerRow.IsNull("SignedDate"),
                   CType(Convert.ToDateTime(headerRow("SignedDate"), Invariant), Object),
                   DBNull.Value)
            command.Parameters.Add("@signedTime", SqlDbType.Time).Value =
                If(signedAtCapture AndAlso headerRow.Table.Columns.Contains("SignedTime") AndAlso
                   Not headerRow.IsNull("SignedTime"),
                   CType(CType(headerRow("SignedTime"), TimeSpan), Object),
                   DBNull.Value)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
            command.Parameters.Add("@date", SqlDbType.Date).Value = Date.Now.Date
            command.Parameters.Add("@time", SqlDbType.Time).Value = Date.Now.TimeOfDay
            Dim result As Object = command.ExecuteScalar()
            ' A missing key throws, so the caller's transaction can be rolled back.
            If result Is Nothing OrElse Convert.IsDBNull(result) Then
                Throw New InvalidOperationException("The clinical form revision could not be stored.")
            End If
            Return Convert.ToInt64(result, Invariant)
        End Using
    End Function

    ''' <summary>نص حدثي لسطر سجل التدقيق لسجل النماذج.</summary>
    Private Shared Function BuildClinicalFormAuditEventText(ByVal actionKind As String,
                                                            ByVal sectionKey As String) As String
        Dim sectionCaption As String
        ' The section key is trimmed and matched case-sensitively against three keys. Any other
        ' key, Nothing included, gets the generic form caption.
        Select Case (If(sectionKey, "")).Trim()
            Case "DischargeSheet" : sectionCaption = "ورقة الخروج"
            Case "MdtTumorBoard" : sectionCaption = "لجنة الأورام MDT"
            Case "CancerRegistry" : sectionCaption = "سجل الأورام"
            Case Else : sectionCaption = "نموذج طبي"
        End Select
        ' The action is trimmed and upper-cased first, so " edit " matches EDIT; unknown actions
        ' get a generic wording.
        Select Case (If(actionKind, "")).Trim().ToUpperInvariant()
            Case "ADD" : Return "إضافة نموذج " & sectionCaption
            Case "EDIT" : Return "تعديل نموذج " & sectionCaption
            Case "SIGN" : Return "توقيع نموذج " & sectionCaption
            Case Else : Return "إجراء على نموذج " & sectionCaption
        End Select
    End Function

    ''' <summary>يقرأ آخر الإصدارات المسجلة لسجل طبي (الأحدث أولاً).</summary>
    Public Shared Function ReadRevisions(ByVal connectionString As String,
                                         ByVal kind As ClinicalRecordKind,
                                         ByVal recordId As Long,
                                         Optional ByVal top As Integer = 50) As DataTable
        ' The record id is validated before the connection string, so a bad id throws
        ' ArgumentOutOfRangeException even when the string is also empty.
        If recordId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(recordId))
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New InvalidOperationException("Database connection is unavailable.")
        End If
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            ' Throws NotSupportedException here, before the query runs, if any expected column is
            ' missing.
            RequireRevisionSchema(connection, Nothing)
            ' top is clamped to 1..500 and formatted with the invariant culture, so only an
            ' integer ever enters the SQL text. For example, 0 becomes 1, 1000 becomes 500, and
            ' the default is 50. Rows whose Del is NULL or anything other than 1 are kept, and
            ' IDNumber DESC puts the latest insert first whatever its RevisionNo.
            Using command As New SqlCommand(
                "SELECT TOP (" & Math.Max(1, Math.Min(500, top)).ToString(Invariant) & ") " &
                "IDNumber,RecordKind,EncounterID,ClinicalFormID,SickNo,RecordID,RevisionNo,SnapshotJson,FieldChangesJson," &
                "OriginalAuthorUserNo,OriginalAuthorDocNo,ActingUserNo,ActingDocNo,ActionKind," &
                "CapturedSignedUser,CapturedSignedDate,CapturedSignedTime,SaveUser,SaveDate,SaveTime " &
                "FROM dbo.TblClinicalRecordRevision " &
                "WHERE RecordKind=@kind AND RecordID=@record AND ISNULL(Del,0)<>1 " &
                "ORDER BY IDNumber DESC", connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@kind", SqlDbType.NVarChar, 50).Value = RecordKindKey(kind)
                command.Parameters.Add("@record", SqlDbType.BigInt).Value = recordId
                ' The DataTable's columns follow the SELECT list. Fill uses the connection that is
                ' already open and leaves it open for the outer Using to dispose.
                Dim table As New DataTable("ClinicalRecordRevisions")
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
                Return table
            End Using
        End Using
    End Function

    ''' <summary>يكتب سطر تدقيق في TblDoctorEncounterAudit مع الأعمدة الاختيارية المتوفرة.</summary>
    Public Shared Sub WriteClinicalAudit(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal encounterId As Long,
                                         ByVal sickNo As Long,
                                         ByVal sectionKey As String,
                                         ByVal actionKind As String,
                                         ByVal eventType As String,
                                         ByVal eventText As String,
                                         ByVal detailText As String,
                                         ByVal actingUserNo As Long,
                                         ByVal actingDocNo As Long)
        ' A blank event type is rejected before any schema probing or writing.
        If String.IsNullOrWhiteSpace(eventType) Then
            Throw New ArgumentException("An audit event type is required.")
        End If
        ' All eleven base columns must exist, or nothing is written. Each column costs one query
        ' to sys.columns.
        If Not HasColumns(connection, transaction, AuditTable,
                          "EncounterID,EventType,EventText,EventDate,EventTime,UserNo,ComputerName,SaveUser,SaveDate,SaveTime,Del") Then
            Throw New NotSupportedException("Clinical audit is unavailable: dbo.TblDoctorEncounterAudit is missing or inaccessible.")
        End If

        Dim columns As New List(Of String) From {
            "EncounterID", "EventType", "EventText", "EventDate", "EventTime",
            "UserNo", "ComputerName", "SaveUser", "SaveDate", "SaveTime", "Del"
        }
        ' Optional columns are appended only when the table has them, so one INSERT fits every
        ' schema variant; this costs up to five more probe queries.
        If HasColumn(connection, transaction, AuditTable, "SickNo") Then columns.Add("SickNo")
        If HasColumn(connection, transaction, AuditTable, "ActingDocNo") Then columns.Add("ActingDocNo")
        If HasColumn(connection, transaction, AuditTable, "Section") Then columns.Add("Section")
        If HasColumn(connection, transaction, AuditTable, "ActionKind") Then columns.Add("ActionKind")
        If HasColumn(connection, transaction, AuditTable, "DetailText") Then columns.Add("DetailText")

        ' Columns are comma-joined in list order, and BuildParameterList emits "@"+name in the
        ' same order, so each column lines up with the parameter of the same name.
        Dim columnList As New System.Text.StringBuilder()
        For Each columnName As String In columns
            If columnList.Length > 0 Then columnList.Append(",")
            columnList.Append(columnName)
        Next

        Using command As New SqlCommand(
            "INSERT dbo." & AuditTable & "(" & columnList.ToString() & ") VALUES(" & BuildParameterList(columns) & ")",
            connection, transaction)
            command.CommandTimeout = 15
            ' The eleven base parameters are always added and must keep names identical to the
            ' column names in the list above.
            command.Parameters.Add("@EncounterID", SqlDbType.BigInt).Value = encounterId
            command.Parameters.Add("@EventType", SqlDbType.NVarChar, 100).Value = eventType
            command.Parameters.Add("@EventText", SqlDbType.NVarChar, -1).Value = If(eventText, "")
            command.Parameters.Add("@EventDate", SqlDbType.Date).Value = Date.Now.Date
            command.Parameters.Add("@EventTime", SqlDbType.Time).Value = Date.Now.TimeOfDay
            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = actingUserNo
            ' Records the name of the client machine running this code.
            command.Parameters.Add("@ComputerName", SqlDbType.NVarChar, 200).Value = Environment.MachineName
            command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = actingUserNo
            command.Parameters.Add("@SaveDate", SqlDbType.Date).Value = Date.Now.Date
            command.Parameters.Add("@SaveTime", SqlDbType.Time).Value = Date.Now.TimeOfDay
            command.Parameters.Add("@Del", SqlDbType.Int).Value = 0
            ' These conditions must mirror the optional-column checks above, because a column
            ' listed in the INSERT without its parameter makes the command fail.
            If columns.Contains("SickNo") Then command.Parameters.Add("@SickNo", SqlDbType.BigInt).Value = sickNo
            If columns.Contains("ActingDocNo") Then command.Parameters.Add("@ActingDocNo", SqlDbType.BigInt).Value = actingDocNo
            If columns.Contains("Section") Then command.Parameters.Add("@Section", SqlDbType.NVarChar, 200).Value = If(sectionKey, "")
            If columns.Contains("ActionKind") Then command.Parameters.Add("@ActionKind", SqlDbType.NVarChar, 50).Value = If(actionKind, "")
            If columns.Contains("DetailText") Then command.Parameters.Add("@DetailText", SqlDbType.NVarChar, -1).Value = If(detailText, "")
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>يبني لقطة كاملة قابلة للاسترجاع لترويسة الزيارة (كل الأعمدة + الحقول السابقة).</summary>
    Public Shared Function BuildEncounterSnapshot(ByVal headerRow As DataRow,
                                                  ByVal previousFields As Dictionary(Of String, String)) As String
        ' The ordinal comparer cannot meet duplicates here, because DataTable column names are
        ' unique even under case-insensitive comparison.
        Dim headerMap As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        For Each column As DataColumn In headerRow.Table.Columns
            ' لا نغرق الإصدار بحقول ثنائية ثقيلة
            If Not GetType(Byte()).IsAssignableFrom(column.DataType) Then
                ' DBNull is turned into Nothing so the JSON shows null instead of a serialised
                ' DBNull object.
                Dim cellValue As Object = If(headerRow.IsNull(column), Nothing, headerRow(column))
                headerMap.Add(column.ColumnName, cellValue)
            End If
        Next
        Dim priorMap As New Dictionary(Of String, String)(StringComparer.Ordinal)
        If previousFields IsNot Nothing Then
            For Each pair As KeyValuePair(Of String, String) In previousFields
                priorMap.Add(pair.Key, pair.Value)
            Next
        End If
        ' Produces {"header":{column:value,…},"fields":{key:value,…}}, and headerRow must not be
        ' Nothing, because Table is read directly.
        Return JsonConvert.SerializeObject(New With {.header = headerMap, .fields = priorMap})
    End Function

    ''' <summary>يحسب الفروق المفهومة بين الحالة السابقة والقادمة (القيم تبقى بالشكل الرسمي الكامل).</summary>
    Public Shared Function BuildFieldChanges(ByVal headerRow As DataRow,
                                             ByVal previousFields As Dictionary(Of String, String),
                                             ByVal incomingValues As Dictionary(Of String, String)) As List(Of ClinicalRecordFieldChange)
        Dim changes As New List(Of ClinicalRecordFieldChange)()
        ' With no incoming values the result is empty, and even the header columns below are not
        ' compared.
        If incomingValues Is Nothing Then Return changes

        ' Copying into an ordinal map makes key lookups case-sensitive whatever comparer the
        ' caller's dictionary uses.
        Dim prior As New Dictionary(Of String, String)(StringComparer.Ordinal)
        If previousFields IsNot Nothing Then
            For Each pair As KeyValuePair(Of String, String) In previousFields
                prior.Add(pair.Key, pair.Value)
            Next
        End If

        ' حقول الحزمة (يُحسب فرقها من القيم القادمة الفعلية للمعاملة)
        For Each pair As KeyValuePair(Of String, String) In incomingValues
            Dim oldValue As String = Nothing
            ' A key missing from the prior values and a Nothing value both count as "", so a new
            ' key with an empty value reports no change. For example, prior {Pulse:80} and
            ' incoming {Pulse:80, Temp:37} give one change, Temp "" → "37", and keys found only in
            ' the prior map are never reported.
            prior.TryGetValue(pair.Key, oldValue)
            Dim newValue As String = If(pair.Value, "")
            If Not String.Equals(If(oldValue, ""), newValue, StringComparison.Ordinal) Then
                changes.Add(New ClinicalRecordFieldChange() With {
                    .FieldKey = pair.Key,
                    .Caption = FieldCaption(pair.Key),
                    .OldValue = If(oldValue, ""),
                    .NewValue = newValue})
            End If
        Next

        ' أعمدة رأس الزيارة النصية المجاورة (لا تمر عبر حزمة الحقول)
        For Each column As String In {"EncounterType", "ChiefComplaint", "SubjectiveSummary",
                                      "ObjectiveSummary", "AssessmentSummary", "PlanSummary", "PatientInstructions"}
            ' Header columns absent from the row's table are skipped rather than compared.
            If headerRow.Table.Columns.Contains(column) Then
                Dim oldValue As String = ColumnText(headerRow, column)
                ' If the mapped incoming key is absent, HeaderOverride returns the row's current
                ' text, so the column compares equal and no change is recorded.
                Dim newValue As String = HeaderOverride(incomingValues, column, headerRow)
                If Not String.Equals(oldValue, newValue, StringComparison.Ordinal) Then
                    changes.Add(New ClinicalRecordFieldChange() With {
                        .FieldKey = column,
                        .Caption = FieldCaption(column),
                        .OldValue = oldValue,
                        .NewValue = newValue})
                End If
            End If
        Next

        ' An ordinal sort by FieldKey makes the order independent of dictionary enumeration, and
        ' upper-case letters sort before lower-case ones.
        changes.Sort(Function(x, y) String.Compare(x.FieldKey, y.FieldKey, StringComparison.Ordinal))
        Return changes
    End Function

    ''' <summary>يبني تفصيل سجل التدقيق المفهوم من الفروق.</summary>
    Public Shared Function BuildAuditDetail(ByVal changes As IList(Of ClinicalRecordFieldChange)) As String
        ' Nothing or an empty list gives an empty string, which WriteClinicalAudit stores as-is.
        If changes Is Nothing OrElse changes.Count = 0 Then Return ""
        Dim lines As New List(Of String)()
        For Each change As ClinicalRecordFieldChange In changes
            ' At most 40 change lines are kept, followed by a single ellipsis line. For example,
            ' 50 changes give 40 lines plus "…".
            If lines.Count >= 40 Then
                lines.Add("…")
                Exit For
            End If
            ' Each old and new value is cut to 200 characters by Clip, with the arrow between
            ' them.
            lines.Add(change.Caption & ": " & Clip(change.OldValue) & " ← " & Clip(change.NewValue))
        Next
        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>نص حدثي لسطر سجل التدقيق بحسب الفعل.</summary>
    Public Shared Function BuildAuditEventText(ByVal actionKind As String,
                                               ByVal originalAuthorDocNo As Long,
                                               ByVal actingDocNo As Long) As String
        Select Case (If(actionKind, "")).Trim().ToUpperInvariant()
            Case "ADD" : Return "إضافة سجل زيارة طبية"
            ' The other-doctor wording appears only when both numbers are positive and differ. For
            ' example, acting 7 with author 9 gets it, while acting 7 with author 0 gets the plain
            ' edit text.
            Case "EDIT" : Return If(actingDocNo > 0 AndAlso originalAuthorDocNo > 0 AndAlso actingDocNo <> originalAuthorDocNo,
                                   "تعديل سجل زيارة طبية (طبيب آخر منفذ للتعديل)",
                                   "تعديل سجل زيارة طبية")
            Case "SIGN" : Return "توقيع سجل زيارة طبية"
            Case Else : Return "إجراء على سجل زيارة طبية"
        End Select
    End Function

    ''' <summary>يحدد ما إذا كانت الترويسة مُوقعة.</summary>
    Public Shared Function IsSigned(ByVal headerRow As DataRow) As Boolean
        ' Any one sign is enough: a positive SignedUser, or a non-NULL SignedDate or SignedTime.
        ' Missing columns count as unsigned.
        Return ColumnLong(headerRow, "SignedUser") > 0 OrElse
               (headerRow.Table.Columns.Contains("SignedDate") AndAlso Not headerRow.IsNull("SignedDate")) OrElse
               (headerRow.Table.Columns.Contains("SignedTime") AndAlso Not headerRow.IsNull("SignedTime"))
    End Function

    ''' <summary>
    ''' يرفض الحفظ إن لم يكن جدول الإصدارات مُثبتاً: يمنع أي كتابة صامتة لحقول مُعدَّلة
    ''' دون سجل فروق موثق.
    ''' </summary>
    Public Shared Sub RequireRevisionSchema(ByVal connection As SqlConnection,
                                            ByVal transaction As SqlTransaction)
        ' This list must cover every column that both capture INSERTs and ReadRevisions name, so a
        ' partial upgrade throws here before any write or read.
        If Not HasColumns(connection, transaction, RevisionTable,
                          "IDNumber,RecordKind,EncounterID,ClinicalFormID,SickNo,RecordID,RevisionNo,SnapshotJson,FieldChangesJson," &
                          "OriginalAuthorUserNo,OriginalAuthorDocNo,ActingUserNo,ActingDocNo,ActionKind," &
                          "CapturedSignedUser,CapturedSignedDate,CapturedSignedTime,SaveUser,SaveDate,SaveTime,Del") Then
            Throw New NotSupportedException(
                "Clinical revisions are unavailable: dbo.TblClinicalRecordRevision is missing or inaccessible. " &
                "Apply the approved schema upgrade; clinical edits are refused until then.")
        End If
    End Sub

    ''' <summary>يخبر الواجهة بجاهزية مخطط الإصدارات دون رمي استثناء.</summary>
    Public Shared Function RevisionSchemaReady(ByVal connectionString As String) As Boolean
        ' An empty string returns False without trying to connect.
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Try
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
            Using connection As New SqlConnection(builder.ConnectionString)
                connection.Open()
                ' Probes only six columns, fewer than RequireRevisionSchema checks, so True here
                ' does not guarantee that a capture passes its own check.
                Return HasColumns(connection, Nothing, RevisionTable,
                                  "IDNumber,RecordKind,SickNo,RecordID,RevisionNo,SnapshotJson")
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Function HeaderOverride(ByVal values As Dictionary(Of String, String),
                                           ByVal column As String, ByVal headerRow As DataRow) As String
        ' With no incoming values, the current row text is returned, so no header change is
        ' detected.
        If values Is Nothing Then Return ColumnText(headerRow, column)
        Select Case column
            ' EncounterType is overridden only by a non-empty HpVisitType, and in VB a Nothing
            ' value also compares equal to "". The other columns take the incoming value even when
            ' it is empty, so an empty ChiefComplaint clears the field and is recorded as a
            ' change.
            Case "EncounterType" : If values.ContainsKey("HpVisitType") AndAlso values("HpVisitType") <> "" Then Return values("HpVisitType")
            Case "ChiefComplaint" : If values.ContainsKey("ChiefComplaint") Then Return values("ChiefComplaint")
            Case "SubjectiveSummary" : If values.ContainsKey("HistoryOfPresentIllness") Then Return values("HistoryOfPresentIllness")
            Case "ObjectiveSummary" : If values.ContainsKey("FocusedExamination") Then Return values("FocusedExamination")
            Case "AssessmentSummary" : If values.ContainsKey("Assessment") Then Return values("Assessment")
            Case "PlanSummary" : If values.ContainsKey("SoapPlan") Then Return values("SoapPlan")
            Case "PatientInstructions" : If values.ContainsKey("PatientAdvice") Then Return values("PatientAdvice")
        End Select
        Return ColumnText(headerRow, column)
    End Function

    Private Shared Function FieldCaption(ByVal key As String) As String
        ' A field definition's caption takes priority. After that come fixed captions for the
        ' seven header columns, and any other key is shown as-is.
        Dim definition As GeneralHistoryPhysicalField = GeneralHistoryPhysicalFields.Find(key)
        If definition IsNot Nothing Then Return definition.Caption
        Select Case key
            Case "EncounterType" : Return "نوع الزيارة"
            Case "ChiefComplaint" : Return "الشكوى الرئيسية"
            Case "SubjectiveSummary" : Return "التاريخ المرضي"
            Case "ObjectiveSummary" : Return "الفحص السريري"
            Case "AssessmentSummary" : Return "التقييم"
            Case "PlanSummary" : Return "الخطة العلاجية"
            Case "PatientInstructions" : Return "تعليمات المريض"
            Case Else : Return key
        End Select
    End Function

    Private Shared Function Clip(ByVal value As String) As String
        ' Nothing becomes "". Text longer than 200 characters keeps its first 200 plus an
        ' ellipsis, so a 250-character value becomes 201 characters.
        Dim text As String = If(value, "")
        Return If(text.Length <= 200, text, text.Substring(0, 200) & "…")
    End Function

    Private Shared Function BuildParameterList(ByVal columns As IList(Of String)) As String
        ' Emits "@"+name for each column in order, matching the comma-joined column list in
        ' WriteClinicalAudit.
        Dim result As New System.Text.StringBuilder()
        For Each columnName As String In columns
            If result.Length > 0 Then result.Append(",")
            result.Append("@").Append(columnName)
        Next
        Return result.ToString()
    End Function

    Private Shared Function ColumnLong(ByVal row As DataRow, ByVal name As String) As Long
        ' A missing or NULL column gives 0, while a non-numeric value throws from Convert.
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return 0L
        Return Convert.ToInt64(row(name), Invariant)
    End Function

    Private Shared Function ColumnText(ByVal row As DataRow, ByVal name As String) As String
        ' A missing or NULL column gives "", so it compares equal to an empty incoming value.
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return ""
        Return Convert.ToString(row(name), Invariant)
    End Function

    Private Shared Function HasColumn(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                      ByVal tableName As String, ByVal columnName As String) As Boolean
        ' OBJECT_ID with N'U' matches only user tables, and an absent table yields NULL and a
        ' count of 0, so a missing table reads as missing columns instead of raising an error. The
        ' name comparison follows the database collation.
        Dim query As String =
            "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@TableName,N'U') AND name=@ColumnName"
        Using command As New SqlCommand(query, connection, transaction)
            command.CommandTimeout = 15
            ' The "dbo." prefix is added here, so callers pass bare table names.
            command.Parameters.Add("@TableName", SqlDbType.NVarChar, 260).Value = "dbo." & tableName
            command.Parameters.Add("@ColumnName", SqlDbType.NVarChar, 128).Value = columnName
            Return Convert.ToInt64(command.ExecuteScalar(), Invariant) > 0
        End Using
    End Function

    Private Shared Function HasColumns(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                       ByVal tableName As String, ByVal columnNames As String) As Boolean
        ' Names are split on commas and trimmed, and the first missing column returns False
        ' without probing the rest.
        For Each columnName As String In columnNames.Split(","c)
            If Not HasColumn(connection, transaction, tableName, columnName.Trim()) Then Return False
        Next
        Return True
    End Function

End Class
