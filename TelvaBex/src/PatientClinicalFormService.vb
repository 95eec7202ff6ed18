' Defines three fixed clinical forms (discharge sheet, MDT tumor board, cancer registry) as
' ordered field lists, and stores each saved form in SQL Server as a header row plus active value
' rows keyed by field, soft-deleting replaced rows to keep history. Create, SaveValues, Sign and
' ApproveMdt each check the acting doctor, open a serializable transaction and compare the
' caller's expected version with the header's VersionNo; each of them that changes data writes an
' audit entry before commit. A content-changing save raises VersionNo, returns a signed form to
' draft and invalidates active MDT approvals. Reads validate the schema first, and BuildReportData
' merges stored values with patient-register identity into printable sections.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq

''' <summary>
''' Shared engine for patient clinical forms (discharge sheet, MDT tumor board, cancer
''' registry). Definitions drive the form UI, the saved metadata tables drive storage,
''' revisions drive the audit trail, and the report data builder feeds the printed form.
''' </summary>
Public NotInheritable Class PatientClinicalFormService

    ''' <summary>
    ''' FormTable and ValueTable feed only the column check in RequireSchema; the SQL strings
    ''' elsewhere spell the table names out literally, so renaming a table means changing both the
    ''' constant and every query text that names it.
    ''' </summary>
    Private Const FormTable As String = "TblPatientClinicalForm"
    Private Const ValueTable As String = "TblPatientClinicalFormValue"
    Private Const ApprovalTable As String = "TblPatientClinicalFormApproval"
    ''' <summary>
    ''' Invariant culture is passed to conversions and formats throughout, so stored text such as
    ''' yyyy-MM-dd dates and numeric ids reads and writes the same way on machines with different
    ''' regional settings.
    ''' </summary>
    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>Fixed multidisciplinary roles (per the MDT form's Sign / Name column).</summary>
    Public Shared ReadOnly MdtApprovalRoles As String() = {
        "Surgical Oncology", "Medical Oncology", "Radio-Therapy", "Histopathology",
        "Radiology", "Intensive Care Team", "Psychosocial Team", "Nursing Staff"}

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Stable database key stored in TblPatientClinicalForm.FormKey.</summary>
    Public Shared Function FormKeyValue(ByVal kind As PatientClinicalFormKind) As String
        ' These strings are what TblPatientClinicalForm.FormKey holds; ParseFormKey matches them
        ' back, and SaveValues hard-codes N'MDT_TUMOR_BOARD' in its link check, so once rows exist
        ' the values must stay as they are. An enum value outside the three throws
        ' ArgumentOutOfRangeException.
        Select Case kind
            Case PatientClinicalFormKind.DischargeSheet : Return "DISCHARGE_SHEET"
            Case PatientClinicalFormKind.MdtTumorBoard : Return "MDT_TUMOR_BOARD"
            Case PatientClinicalFormKind.CancerRegistry : Return "CANCER_REGISTRY"
            Case Else : Throw New ArgumentOutOfRangeException("kind")
        End Select
    End Function

    ''' <summary>Resolves a stored FormKey back to its kind.</summary>
    Public Shared Function ParseFormKey(ByVal formKey As String) As PatientClinicalFormKind
        ' Nothing becomes an empty string and the key is trimmed and upper-cased before matching,
        ' so a stored " mdt_tumor_board" still resolves; an empty or unrecognised key throws
        ' ArgumentException, which aborts any load or write that reads that header row.
        Select Case (If(formKey, "")).Trim().ToUpperInvariant()
            Case "DISCHARGE_SHEET" : Return PatientClinicalFormKind.DischargeSheet
            Case "MDT_TUMOR_BOARD" : Return PatientClinicalFormKind.MdtTumorBoard
            Case "CANCER_REGISTRY" : Return PatientClinicalFormKind.CancerRegistry
            Case Else
                Throw New ArgumentException("Unknown clinical form key.")
        End Select
    End Function

    ''' <summary>Display caption for a form.</summary>
    Public Shared Function Caption(ByVal kind As PatientClinicalFormKind) As String
        ' The caption is copied into each definition and appended to the audit descriptions
        ' written by Create, SaveValues and Sign, so changing it changes future audit text but not
        ' stored keys.
        Select Case kind
            Case PatientClinicalFormKind.DischargeSheet : Return "ورقة خروج المريض | Discharge Sheet"
            Case PatientClinicalFormKind.MdtTumorBoard : Return "MDT Tumor Board"
            Case PatientClinicalFormKind.CancerRegistry : Return "Cancer Registry"
            Case Else : Throw New ArgumentOutOfRangeException("kind")
        End Select
    End Function

    ''' <summary>All static form definitions, ordered discharge → MDT → registry.</summary>
    Public Shared Function Definitions() As List(Of PatientClinicalFormDefinition)
        ' Each call builds new definition objects, so a caller that adds to or edits a returned
        ' Fields list does not affect what the next call returns.
        Return New List(Of PatientClinicalFormDefinition) From {
            BuildDischargeDefinition(),
            BuildMdtDefinition(),
            BuildRegistryDefinition()}
    End Function

    ''' <summary>Definition for a specific form kind.</summary>
    Public Shared Function Definition(ByVal kind As PatientClinicalFormKind) As PatientClinicalFormDefinition
        ' Linear search over a freshly built list; every call to Definition rebuilds all three
        ' definitions before picking one, and a kind with no matching definition reaches the throw
        ' below.
        For Each item In Definitions()
            If item.FormKind = kind Then Return item
        Next
        Throw New ArgumentOutOfRangeException("kind")
    End Function

    ''' <summary>
    ''' Key is the value stored in FieldKey and the name SaveValues uses to accept or reject
    ''' submitted entries; SortOrder orders fields inside a section and, through each section's
    ''' smallest value, the sections themselves in the report; prefill marks a field whose value is
    ''' taken from the patient register when it holds one.
    ''' </summary>
    Private Shared Function Field(ByVal key As String, ByVal fieldCaption As String,
                                  ByVal section As String, ByVal kind As PatientClinicalFormFieldKind,
                                  ByVal sortOrder As Integer,
                                  Optional ByVal prefill As Boolean = False) As PatientClinicalFormField
        Return New PatientClinicalFormField With {
            .Key = key,
            .Caption = fieldCaption,
            .SectionCaption = section,
            .Kind = kind,
            .SortOrder = sortOrder,
            .PrefillFromPatient = prefill}
    End Function

    ''' <summary>
    ''' Sections come from grouping on the caption, so the two dates share the admission section
    ''' while each memo field forms its own section; sort orders 1, 2, then 10 to 16 and finally 20
    ''' fix the printed order.
    ''' </summary>
    Private Shared Function BuildDischargeDefinition() As PatientClinicalFormDefinition
        Dim formDefinition As New PatientClinicalFormDefinition With {
            .FormKind = PatientClinicalFormKind.DischargeSheet,
            .FormKey = FormKeyValue(PatientClinicalFormKind.DischargeSheet),
            .Caption = Caption(PatientClinicalFormKind.DischargeSheet),
            .SectionKey = "DischargeSheet"}
        Const admission As String = "Admission and discharge"
        formDefinition.Fields.Add(Field("AdmissionDate", "Date of admission", admission, PatientClinicalFormFieldKind.Date, 1))
        formDefinition.Fields.Add(Field("DischargeDate", "Date of discharge", admission, PatientClinicalFormFieldKind.Date, 2))
        formDefinition.Fields.Add(Field("HistoryAndExamination", "History and clinical examination", "History and clinical examination", PatientClinicalFormFieldKind.Memo, 10))
        formDefinition.Fields.Add(Field("Diagnosis", "Diagnosis", "Diagnosis", PatientClinicalFormFieldKind.Memo, 11))
        formDefinition.Fields.Add(Field("Treatment", "Treatment", "Treatment", PatientClinicalFormFieldKind.Memo, 12))
        formDefinition.Fields.Add(Field("InvestigationResults", "Investigation results", "Investigation results", PatientClinicalFormFieldKind.Memo, 13))
        formDefinition.Fields.Add(Field("Imaging", "Imaging", "Imaging", PatientClinicalFormFieldKind.Memo, 14))
        formDefinition.Fields.Add(Field("Histopathology", "Histopathology", "Histopathology", PatientClinicalFormFieldKind.Memo, 15))
        formDefinition.Fields.Add(Field("TreatmentOnDischarge", "Treatment on discharge", "Treatment on discharge", PatientClinicalFormFieldKind.Memo, 16))
        ' Doctor kind stores a doctor number as text; NormalizeValue requires a positive integer
        ' and BuildReportData prints the doctor's name in its place, falling back to the number
        ' when no name is found.
        formDefinition.Fields.Add(Field("TreatingDoctorDocNo", "Treating doctor", "Treating doctor", PatientClinicalFormFieldKind.Doctor, 20))
        Return formDefinition
    End Function

    ''' <summary>
    ''' MDT layout: meeting information first (sort 0 to 4), then thirteen numbered memo sections.
    ''' Two fields share the caption Histopathology but have different keys and section captions, so
    ''' they are stored and printed separately.
    ''' </summary>
    Private Shared Function BuildMdtDefinition() As PatientClinicalFormDefinition
        Dim formDefinition As New PatientClinicalFormDefinition With {
            .FormKind = PatientClinicalFormKind.MdtTumorBoard,
            .FormKey = FormKeyValue(PatientClinicalFormKind.MdtTumorBoard),
            .Caption = Caption(PatientClinicalFormKind.MdtTumorBoard),
            .SectionKey = "MdtTumorBoard"}
        Const information As String = "Meeting Information"
        ' The key MeetingDate is matched by literal name in SaveValues and LoadRecord, which
        ' mirror it into the header's MeetingDate column; renaming this key would silently stop
        ' that mirroring.
        formDefinition.Fields.Add(Field("MeetingDate", "Tumor Board Date", information, PatientClinicalFormFieldKind.Date, 0))
        ' Flag fields accept only an empty string, "0" or "1" after normalisation; the report
        ' prints YES or NO and leaves an empty flag out.
        formDefinition.Fields.Add(Field("PreviouslyPresentedInMdt", "Has patient been presented in MDT", information, PatientClinicalFormFieldKind.Flag, 1))
        formDefinition.Fields.Add(Field("DateOfAdmission", "Date of Admission", information, PatientClinicalFormFieldKind.Date, 2))
        formDefinition.Fields.Add(Field("DateOfDiagnosis", "Date of Diagnosis", information, PatientClinicalFormFieldKind.Date, 3))
        formDefinition.Fields.Add(Field("Hospital", "Hospital", information, PatientClinicalFormFieldKind.Text, 4))
        formDefinition.Fields.Add(Field("PrimaryTumorSite", "Site of primary Tumor", "1. Site of primary Tumor", PatientClinicalFormFieldKind.Memo, 10))
        formDefinition.Fields.Add(Field("ClinicalInformation", "Clinical information", "2. Clinical information", PatientClinicalFormFieldKind.Memo, 11))
        formDefinition.Fields.Add(Field("RadiologyFinding", "Radiology Finding", "3. Radiology Finding", PatientClinicalFormFieldKind.Memo, 12))
        formDefinition.Fields.Add(Field("Histopathology", "Histopathology", "4. Histopathology", PatientClinicalFormFieldKind.Memo, 13))
        formDefinition.Fields.Add(Field("TumorAndBiologyMarker", "Tumor and Biology Marker", "5. Tumor and Biology Marker", PatientClinicalFormFieldKind.Memo, 14))
        formDefinition.Fields.Add(Field("Staging", "Staging", "6. Staging", PatientClinicalFormFieldKind.Memo, 15))
        formDefinition.Fields.Add(Field("Surgery", "Surgery", "7. Surgery", PatientClinicalFormFieldKind.Memo, 16))
        formDefinition.Fields.Add(Field("Radiotherapy", "Radiotherapy", "8. Radiotherapy", PatientClinicalFormFieldKind.Memo, 17))
        formDefinition.Fields.Add(Field("HistopathologyReview", "Histopathology", "9. Histopathology (review)", PatientClinicalFormFieldKind.Memo, 18))
        formDefinition.Fields.Add(Field("HormonalTherapy", "Hormonal Therapy", "10. Hormonal Therapy", PatientClinicalFormFieldKind.Memo, 19))
        formDefinition.Fields.Add(Field("OtherTreatment", "Other Treatment", "11. Other Treatment", PatientClinicalFormFieldKind.Memo, 20))
        formDefinition.Fields.Add(Field("TumorBoardDecision", "Tumor Board Decision", "12. Tumor Board Decision", PatientClinicalFormFieldKind.Memo, 21))
        formDefinition.Fields.Add(Field("TumorBoardRecommendation", "Tumor Board Recommendation", "13. Tumor Board Recommendation", PatientClinicalFormFieldKind.Memo, 22))
        Return formDefinition
    End Function

    ''' <summary>
    ''' Registry layout: nine numbered sections whose captions carry their printed number;
    ''' DateOfBirth and SourceFileNo are the only fields here with the patient-register prefill set.
    ''' </summary>
    Private Shared Function BuildRegistryDefinition() As PatientClinicalFormDefinition
        Dim formDefinition As New PatientClinicalFormDefinition With {
            .FormKind = PatientClinicalFormKind.CancerRegistry,
            .FormKey = FormKeyValue(PatientClinicalFormKind.CancerRegistry),
            .Caption = Caption(PatientClinicalFormKind.CancerRegistry),
            .SectionKey = "CancerRegistry"}
        Const patientInformation As String = "1. Patient Information"
        ' Values are stored per FormID, so keys such as DateOfDiagnosis may repeat across form
        ' kinds without colliding.
        formDefinition.Fields.Add(Field("CancerFamilyHistory", "Cancer Family History", patientInformation, PatientClinicalFormFieldKind.Memo, 10))
        formDefinition.Fields.Add(Field("Nationality", "Nationality", patientInformation, PatientClinicalFormFieldKind.Text, 11))
        formDefinition.Fields.Add(Field("City", "City", patientInformation, PatientClinicalFormFieldKind.Text, 12))
        formDefinition.Fields.Add(Field("PlaceOfBirth", "Place of Birth", patientInformation, PatientClinicalFormFieldKind.Text, 13))
        ' With the register holding a birth date, SaveValues ignores a submitted DateOfBirth and
        ' BuildReportData prints the register's value; without one, the submitted date is
        ' normalised and saved like any other field.
        formDefinition.Fields.Add(Field("DateOfBirth", "Date of Birth", patientInformation, PatientClinicalFormFieldKind.Date, 14, True))
        formDefinition.Fields.Add(Field("MaritalStatus", "Marital Status", patientInformation, PatientClinicalFormFieldKind.Text, 15))

        Const riskFactor As String = "2. Risk Factor"
        ' Each risk factor is a separate flag, so several can be set at once; RiskOthers below is
        ' free text rather than a flag.
        formDefinition.Fields.Add(Field("RiskAge", "Age", riskFactor, PatientClinicalFormFieldKind.Flag, 20))
        formDefinition.Fields.Add(Field("RiskObesity", "Obesity", riskFactor, PatientClinicalFormFieldKind.Flag, 21))
        formDefinition.Fields.Add(Field("RiskSmoking", "Smoking", riskFactor, PatientClinicalFormFieldKind.Flag, 22))
        formDefinition.Fields.Add(Field("RiskAlcohol", "Alcohol", riskFactor, PatientClinicalFormFieldKind.Flag, 23))
        formDefinition.Fields.Add(Field("RiskInfection", "Infection", riskFactor, PatientClinicalFormFieldKind.Flag, 24))
        formDefinition.Fields.Add(Field("RiskHormonal", "Hormonal", riskFactor, PatientClinicalFormFieldKind.Flag, 25))
        formDefinition.Fields.Add(Field("RiskRadiation", "Radiation", riskFactor, PatientClinicalFormFieldKind.Flag, 26))
        formDefinition.Fields.Add(Field("RiskHereditary", "Hereditary", riskFactor, PatientClinicalFormFieldKind.Flag, 27))
        formDefinition.Fields.Add(Field("RiskPreCancerLesion", "Pre-Cancer lesion", riskFactor, PatientClinicalFormFieldKind.Flag, 28))
        formDefinition.Fields.Add(Field("RiskOthers", "Others", riskFactor, PatientClinicalFormFieldKind.Text, 29))

        Const tumorInformation As String = "3. Tumor Information"
        formDefinition.Fields.Add(Field("DateOfDiagnosis", "Date of Diagnosis", tumorInformation, PatientClinicalFormFieldKind.Date, 30))
        formDefinition.Fields.Add(Field("TumorType", "Tumor type", tumorInformation, PatientClinicalFormFieldKind.Text, 31))
        formDefinition.Fields.Add(Field("TumorLocation", "Tumor Location", tumorInformation, PatientClinicalFormFieldKind.Text, 32))
        formDefinition.Fields.Add(Field("TumorHistology", "Tumor Histology", tumorInformation, PatientClinicalFormFieldKind.Text, 33))
        formDefinition.Fields.Add(Field("DiagnosisConfirmationBy", "Diagnosis Confirmation by", tumorInformation, PatientClinicalFormFieldKind.Text, 34))
        formDefinition.Fields.Add(Field("TumorMarker", "Tumor Marker", tumorInformation, PatientClinicalFormFieldKind.Text, 35))
        formDefinition.Fields.Add(Field("Grading", "Grading", tumorInformation, PatientClinicalFormFieldKind.Text, 36))
        formDefinition.Fields.Add(Field("StagingTnm", "Staging according to TNM", tumorInformation, PatientClinicalFormFieldKind.Text, 37))
        formDefinition.Fields.Add(Field("SentinelLymphNodeExam", "Sentinel Lymph Node Examination", tumorInformation, PatientClinicalFormFieldKind.Memo, 38))
        formDefinition.Fields.Add(Field("MetastasesLocation", "Location of Metastases", tumorInformation, PatientClinicalFormFieldKind.Memo, 39))

        Const information As String = "4. Information of Therapy"
        formDefinition.Fields.Add(Field("TherapySurgery", "Surgery", information, PatientClinicalFormFieldKind.Memo, 40))
        formDefinition.Fields.Add(Field("TherapyChemotherapy", "Chemotherapy", information, PatientClinicalFormFieldKind.Memo, 41))
        formDefinition.Fields.Add(Field("TherapyRadiotherapy", "Radiotherapy", information, PatientClinicalFormFieldKind.Memo, 42))
        formDefinition.Fields.Add(Field("TherapyHormone", "Hormone Therapy", information, PatientClinicalFormFieldKind.Memo, 43))
        formDefinition.Fields.Add(Field("TherapyImmune", "Immune Therapy", information, PatientClinicalFormFieldKind.Memo, 44))
        formDefinition.Fields.Add(Field("TherapyTarget", "Target Therapy", information, PatientClinicalFormFieldKind.Memo, 45))
        formDefinition.Fields.Add(Field("TherapyOther", "Other Therapy", information, PatientClinicalFormFieldKind.Memo, 46))
        ' A section of its own with sort 50, which places it after the therapy section (40 to 46)
        ' and before the tumor conference section (51).
        formDefinition.Fields.Add(Field("ResponseToTherapy", "Response to Therapy", "5. Response to Therapy", PatientClinicalFormFieldKind.Memo, 50))

        Const tumorConference As String = "6. Tumor Conference (MDT)"
        ' Holds another form's IDNumber; SaveValues accepts a non-empty value only when it names a
        ' non-deleted MDT form belonging to the same patient file.
        formDefinition.Fields.Add(Field("MdtFormId", "Linked MDT form", tumorConference, PatientClinicalFormFieldKind.MdtForm, 51))
        formDefinition.Fields.Add(Field("MdtNotes", "MDT notes", tumorConference, PatientClinicalFormFieldKind.Text, 52))

        Const followUp As String = "7. Follow up"
        formDefinition.Fields.Add(Field("LastFollowUpDate", "Date of Last Follow up", followUp, PatientClinicalFormFieldKind.Date, 53))
        formDefinition.Fields.Add(Field("FollowUpNotes", "Follow up notes", followUp, PatientClinicalFormFieldKind.Memo, 54))

        Const sourceOfInformation As String = "8. Source of Information"
        formDefinition.Fields.Add(Field("SourceHospitalName", "Hospital Name", sourceOfInformation, PatientClinicalFormFieldKind.Text, 55))
        ' Prefilled from the identity key FileNo rather than a key of its own name; SaveValues and
        ' BuildReportData both map SourceFileNo to FileNo for that lookup.
        formDefinition.Fields.Add(Field("SourceFileNo", "File No", sourceOfInformation, PatientClinicalFormFieldKind.Text, 56, True))

        Const formFilledBy As String = "9. Form Filled by"
        formDefinition.Fields.Add(Field("FilledByDoctor", "Dr. Name", formFilledBy, PatientClinicalFormFieldKind.Text, 57))
        formDefinition.Fields.Add(Field("FilledByDate", "Date", formFilledBy, PatientClinicalFormFieldKind.Date, 58))
        formDefinition.Fields.Add(Field("FilledBySignature", "Signature", formFilledBy, PatientClinicalFormFieldKind.Text, 59))
        Return formDefinition
    End Function

    ''' <summary>Verifies the clinical form tables accept this code.</summary>
    Public Shared Sub RequireSchema(ByVal connection As SqlClient.SqlConnection,
                                    ByVal transaction As SqlClient.SqlTransaction)
        ' The revision tables are checked first through the revision service, then each required
        ' header column by name; a missing table or column throws NotSupportedException, so every
        ' public operation that calls this refuses to run rather than failing partway through a
        ' write.
        ClinicalRecordRevisionService.RequireRevisionSchema(connection, transaction)
        ' The header list covers the columns read by the list and load queries and written by
        ' Create and Sign; adding a column to those statements means adding it here if the check
        ' should cover it.
        If Not ClinicalRecordRevisionServiceHasColumns(connection, transaction, FormTable,
               "IDNumber,FormKey,SickNo,EnterNo,EncounterID,MeetingDate,VersionNo,FormStatus,SignedUser,SignedDate,SignedTime,Del,SaveUser,SaveDate,SaveTime") Then
            Throw New NotSupportedException(
                "Clinical forms are unavailable: dbo.TblPatientClinicalForm is missing or inaccessible. Apply the approved schema upgrade; clinical forms are refused until then.")
        End If
        If Not ClinicalRecordRevisionServiceHasColumns(connection, transaction, ValueTable,
               "IDNumber,FormID,FieldKey,ValueType,ValueText,Del") Then
            Throw New NotSupportedException(
                "Clinical forms are unavailable: dbo.TblPatientClinicalFormValue is missing or inaccessible. Apply the approved schema upgrade; clinical forms are refused until then.")
        End If
    End Sub

    ''' <summary>
    ''' Issues one query per column and returns False at the first one not found; column names are
    ''' trimmed, so spaces after the commas in the list do not matter.
    ''' </summary>
    Private Shared Function ClinicalRecordRevisionServiceHasColumns(
            ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction,
            ByVal tableName As String, ByVal columnNames As String) As Boolean
        For Each column In columnNames.Split(","c)
            ' OBJECT_ID with type N'U' yields NULL for a missing table or a non-table object, so
            ' the count is zero and the table is reported as unavailable.
            Using command As New SqlCommand(
                "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@TableName,N'U') AND name=@ColumnName",
                connection, transaction)
                command.CommandTimeout = 15
                ' The schema is fixed to dbo; the parameter sizes allow a schema-qualified name
                ' and a full sysname column name.
                command.Parameters.Add("@TableName", SqlDbType.NVarChar, 260).Value = "dbo." & tableName
                command.Parameters.Add("@ColumnName", SqlDbType.NVarChar, 128).Value = column.Trim()
                If Convert.ToInt64(command.ExecuteScalar(), Invariant) <= 0 Then Return False
            End Using
        Next
        Return True
    End Function

    ''' <summary>Lists saved forms of one kind for a patient's file, newest first.</summary>
    Public Shared Function ListForms(ByVal cs As String, ByVal sickNo As Long,
                                     ByVal formKind As PatientClinicalFormKind) As DataTable
        ' The patient number is validated before the connection string, so a bad number reports
        ' ArgumentOutOfRangeException even when the connection string is also empty.
        If sickNo <= 0 Then Throw New ArgumentOutOfRangeException("sickNo")
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' The schema check runs on every call, including read-only ones, and throws before any
            ' query touches the form tables.
            RequireSchema(connection, Nothing)
            Using command As New SqlCommand(
                "SELECT IDNumber,FormKey,SickNo,EnterNo,EncounterID,MeetingDate," &
                "VersionNo,FormStatus,SignedUser,SignedDate,SaveDate,SaveTime FROM dbo.TblPatientClinicalForm " &
                "WHERE SickNo=@sick AND FormKey=@key AND ISNULL(Del,0)<>1 " &
                "ORDER BY IDNumber DESC", connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                command.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = FormKeyValue(formKind)
                Dim result As New DataTable("PatientClinicalForms")
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
                Return result
            End Using
        End Using
    End Function

    ''' <summary>Loads a saved form with its current key→value pairs and approvals grid.</summary>
    Public Shared Function Load(ByVal cs As String, ByVal formId As Long,
                                ByVal sickNo As Long) As PatientClinicalFormRecord
        ' Both ids must be positive; the patient number is also used to confirm the form belongs
        ' to that file.
        If formId <= 0 OrElse sickNo <= 0 Then Throw New ArgumentException("A saved form and patient are required.")
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            RequireSchema(connection, Nothing)
            ' LoadRecord runs here without a transaction; the write methods read the header
            ' through LoadHeaderRow inside their own serializable transactions instead.
            Return LoadRecord(connection, Nothing, formId, sickNo)
        End Using
    End Function

    Private Shared Function LoadRecord(ByVal connection As SqlClient.SqlConnection,
                                       ByVal transaction As SqlClient.SqlTransaction,
                                       ByVal formId As Long, ByVal sickNo As Long) As PatientClinicalFormRecord
        ' Filtering on SickNo as well as IDNumber makes an id from another patient's file look the
        ' same as a missing or deleted form; anything other than exactly one row throws.
        Using command As New SqlCommand(
            "SELECT * FROM dbo.TblPatientClinicalForm " &
            "WHERE IDNumber=@id AND SickNo=@sick AND ISNULL(Del,0)<>1", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
            command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
            Using adapter As New SqlDataAdapter(command)
                Dim table As New DataTable()
                adapter.Fill(table)
                If table.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("النموذج غير موجود أو لا ينتمي لهذه الحالة؛ أعد الفتح من ملف الحالة.")
                End If
                Dim row As DataRow = table.Rows(0)
                Dim record As New PatientClinicalFormRecord With {
                    .FormID = formId,
                    .FormKind = ParseFormKey(Convert.ToString(row("FormKey"), Invariant)),
                    .SickNo = Convert.ToInt64(row("SickNo"), Invariant)}
                ' NULL EnterNo and EncounterID map to 0, the same value Create stores when the
                ' caller passes none.
                record.EnterNo = If(row.IsNull("EnterNo"), 0, Convert.ToInt64(row("EnterNo"), Invariant))
                record.EncounterID = If(row.IsNull("EncounterID"), 0, Convert.ToInt64(row("EncounterID"), Invariant))
                ' A NULL MeetingDate stays Nothing; a stored value keeps only its date part.
                record.MeetingDate = If(row.IsNull("MeetingDate"), CType(Nothing, Date?), CType(Convert.ToDateTime(row("MeetingDate"), Invariant).Date, Date?))
                ' VersionNo is the token a caller must pass back as expectedVersionNo to
                ' SaveValues, Sign and ApproveMdt.
                record.VersionNo = Convert.ToInt64(row("VersionNo"), Invariant)
                record.FormStatus = Convert.ToString(row("FormStatus"), Invariant)
                record.SignedUser = If(row.IsNull("SignedUser"), 0, Convert.ToInt64(row("SignedUser"), Invariant))
                ' Either a positive SignedUser or any SignedDate marks the form as signed, so a
                ' row with a date but no user still reports IsSigned.
                record.IsSigned = record.SignedUser > 0 OrElse Not row.IsNull("SignedDate")
                record.CreatedUser = If(row.IsNull("SaveUser"), 0, Convert.ToInt64(row("SaveUser"), Invariant))
                If Not row.IsNull("SignedDate") Then
                    ' SignedAt combines the stored date with the stored time, using midnight when
                    ' SignedTime is NULL; it stays unset when there is no SignedDate.
                    record.SignedAt = Convert.ToDateTime(row("SignedDate"), Invariant).Date.Add(
                        If(Not row.IsNull("SignedTime"), CType(row("SignedTime"), TimeSpan), TimeSpan.Zero))
                End If
                record.FieldValues = ReadValues(connection, transaction, formId)
                ' For MDT forms the header column overrides any MeetingDate value row, formatted
                ' as yyyy-MM-dd so it matches NormalizeValue's output and the baseline SaveValues
                ' compares against.
                If record.FormKind = PatientClinicalFormKind.MdtTumorBoard AndAlso record.MeetingDate.HasValue Then
                    record.FieldValues("MeetingDate") = record.MeetingDate.Value.ToString("yyyy-MM-dd", Invariant)
                End If
                ' Non-MDT forms get an empty table instead of Nothing, so BuildReportData and
                ' other readers can loop over Approvals without a null check.
                record.Approvals = If(record.FormKind = PatientClinicalFormKind.MdtTumorBoard,
                                      ReadApprovals(connection, transaction, formId),
                                      New DataTable("Approvals"))
                Return record
            End Using
        End Using
    End Function

    ' Current saved value per field key (soft-deleted replacements keep history rows).
    Private Shared Function ReadValues(ByVal connection As SqlClient.SqlConnection,
                                       ByVal transaction As SqlClient.SqlTransaction,
                                       ByVal formId As Long) As Dictionary(Of String, String)
        ' Ordinal comparer: field keys are case-sensitive, matching the exact keys in the
        ' definitions.
        Dim result As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Using command As New SqlCommand(
            "SELECT FieldKey,ValueText FROM dbo.TblPatientClinicalFormValue " &
            "WHERE FormID=@id AND ISNULL(Del,0)<>1 ORDER BY IDNumber", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    Dim key As String = Convert.ToString(reader("FieldKey"), Invariant)
                    If Not result.ContainsKey(key) Then
                        ' A NULL ValueText becomes an empty string, so callers cannot tell an
                        ' empty value from a NULL one.
                        result.Add(key, If(reader.IsDBNull(reader.GetOrdinal("ValueText")), "", Convert.ToString(reader("ValueText"), Invariant)))
                    End If
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Reads the current member approvals (MDT form) as a grid.</summary>
    Public Shared Function ReadApprovals(ByVal cs As String, ByVal formId As Long,
                                         ByVal sickNo As Long) As DataTable
        ' The public overload opens its own connection and confirms the form belongs to the
        ' patient and is an MDT form before reading; LoadHeaderRow throws when the form is
        ' missing, deleted or under another file.
        If formId <= 0 OrElse sickNo <= 0 Then Throw New ArgumentException("A saved MDT form and patient are required.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            RequireSchema(connection, Nothing)
            If ParseFormKey(Convert.ToString(LoadHeaderRow(connection, Nothing, formId, sickNo)("FormKey"), Invariant)) _
                    <> PatientClinicalFormKind.MdtTumorBoard Then
                Throw New InvalidOperationException("اعتمادات الأعضاء خاصة بنموذج لجنة الأورام MDT.")
            End If
            ' Delegates to the private overload with no transaction.
            Return ReadApprovals(connection, Nothing, formId)
        End Using
    End Function

    Private Shared Function ReadApprovals(ByVal connection As SqlClient.SqlConnection,
                                          ByVal transaction As SqlClient.SqlTransaction,
                                          ByVal formId As Long) As DataTable
        ' Columns are declared before Fill so their types are fixed as Long, Date and TimeSpan;
        ' MemberName is not declared and Fill adds it from the result set under the adapter's
        ' default missing-schema handling.
        Dim result As New DataTable("MdtApprovals")
        result.Columns.Add("IDNumber", GetType(Long))
        result.Columns.Add("MemberUserNo", GetType(Long))
        result.Columns.Add("MemberDocNo", GetType(Long))
        result.Columns.Add("MemberRole", GetType(String))
        result.Columns.Add("ApprovedDate", GetType(Date))
        result.Columns.Add("ApprovedTime", GetType(TimeSpan))
        result.Columns.Add("ValidRevisionNo", GetType(Long))
        result.Columns.Add("InvalidatedByRevision", GetType(Object))
        ' Null InvalidatedByRevision = still the member's active approval.
        Using command As New SqlCommand(
            "SELECT a.IDNumber,a.MemberUserNo,a.MemberDocNo,a.MemberRole,a.ApprovedDate,a.ApprovedTime," &
            "a.ValidRevisionNo,a.InvalidatedByRevision," &
            "COALESCE(u.UserName,CONVERT(nvarchar(30),a.MemberUserNo)) AS MemberName " &
            "FROM dbo.TblPatientClinicalFormApproval a " &
            "LEFT JOIN dbo.TblUser u ON u.UserNo=a.MemberUserNo " &
            "WHERE a.FormID=@id AND ISNULL(a.Del,0)<>1 ORDER BY a.IDNumber DESC", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
        End Using
        ' IsActive is derived after Fill: true exactly when InvalidatedByRevision is NULL, which
        ' is also the condition ApproveMdt and InvalidateActiveApprovals use for an active
        ' approval.
        result.Columns.Add("IsActive", GetType(Boolean))
        For Each row As DataRow In result.Rows
            row("IsActive") = row.IsNull("InvalidatedByRevision")
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same query as LoadRecord but returns the raw row, which the write methods use for FormKey,
    ''' VersionNo and signature checks; inside a serializable transaction the locks taken by this
    ''' read are held until commit or rollback.
    ''' </summary>
    Private Shared Function LoadHeaderRow(ByVal connection As SqlClient.SqlConnection,
                                          ByVal transaction As SqlClient.SqlTransaction,
                                          ByVal formId As Long, ByVal sickNo As Long) As DataRow
        Using command As New SqlCommand(
            "SELECT * FROM dbo.TblPatientClinicalForm " &
            "WHERE IDNumber=@id AND SickNo=@sick AND ISNULL(Del,0)<>1", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
            command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
            Using adapter As New SqlDataAdapter(command)
                Dim table As New DataTable()
                adapter.Fill(table)
                If table.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("النموذج غير موجود أو لا ينتمي لهذه الحالة؛ أعد الفتح من ملف الحالة.")
                End If
                Return table.Rows(0)
            End Using
        End Using
    End Function

    ''' <summary>Creates a new empty form for a patient's file and returns its id.</summary>
    Public Shared Function Create(ByVal cs As String, ByVal formKind As PatientClinicalFormKind,
                                  ByVal sickNo As Long, ByVal actingUserNo As Long,
                                  ByVal actingDocNo As Long, Optional ByVal enterNo As Long = 0,
                                  Optional ByVal encounterId As Long = 0,
                                  Optional ByVal identityPrefills As Dictionary(Of String, String) = Nothing) As Long
        ' Arguments and permissions are checked before any connection is opened; permission and
        ' identity failures throw UnauthorizedAccessException.
        If sickNo <= 0 Then Throw New ArgumentOutOfRangeException("sickNo")
        If actingUserNo < 0 Then Throw New UnauthorizedAccessException("سجّل الدخول أولًا.")
        ' The caller must pass both the revision service's edit permission and the acting-doctor
        ' check; failing either stops the create.
        If Not ClinicalRecordRevisionService.CanEditClinicalRecords(actingUserNo, actingDocNo) Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية النماذج الطبية.")
        End If
        If Not MedicalActor.VerifyActingDoctor(cs, actingUserNo, actingDocNo, 0) Then
            Throw New UnauthorizedAccessException("الطبيب المختار غير مطابق لحسابك أو لا يعمل في هذا القسم.")
        End If
        ' Resolving the definition before connecting makes an unknown form kind fail without
        ' touching the database.
        Dim formDefinition As PatientClinicalFormDefinition = Definition(formKind)
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        ' One timestamp is taken so the save date and save time written below describe the same
        ' moment.
        Dim now As Date = Date.Now
        Using connection As New SqlConnection(cs)
            connection.Open()
            RequireSchema(connection, Nothing)
            ' Serializable isolation plus UPDLOCK and HOLDLOCK on the patient's TblSick row makes
            ' concurrent creates for the same file run one after another until commit, and the
            ' read doubles as the existence check.
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Serialize concurrent editors on the patient's file row.
                Using sickLock As New SqlCommand(
                    "SELECT SickNo FROM dbo.TblSick WITH (UPDLOCK,HOLDLOCK) WHERE SickNo=@sick AND ISNULL(Del,0)<>1",
                    connection, transaction)
                    sickLock.CommandTimeout = 15
                    sickLock.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                    ' ExecuteScalar returns Nothing when no row matches, meaning the patient is
                    ' missing or soft-deleted.
                    If sickLock.ExecuteScalar() Is Nothing Then
                        Throw New InvalidOperationException("الحالة غير موجودة أو محذوفة.")
                    End If
                End Using
                Dim formId As Long
                ' A new form starts at VersionNo 1 with status DRAFT, no MeetingDate and Del 0; no
                ' value rows are written, so every field reads as empty until the first save.
                ' OUTPUT INSERTED.IDNumber lets ExecuteScalar return the new identity.
                Using command As New SqlCommand(
                    "INSERT dbo.TblPatientClinicalForm(FormKey,SickNo,EnterNo,EncounterID,MeetingDate,VersionNo,FormStatus," &
                    "SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@key,@sick,@enter,@encounter,@meeting,1,N'DRAFT',@user,@date,@time,0)",
                    connection, transaction)
                    command.CommandTimeout = 15
                    command.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = formDefinition.FormKey
                    command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                    command.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                    command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = encounterId
                    command.Parameters.Add("@meeting", SqlDbType.Date).Value = DBNull.Value
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
                    command.Parameters.Add("@date", SqlDbType.Date).Value = now.Date
                    command.Parameters.Add("@time", SqlDbType.Time).Value = now.TimeOfDay
                    formId = Convert.ToInt64(command.ExecuteScalar(), Invariant)
                End Using
                ' The audit entry is written in the same transaction, so if it throws the Using
                ' block disposes the uncommitted transaction and the inserted form is rolled back
                ' with it.
                ClinicalRecordRevisionService.WriteClinicalAudit(connection, transaction, 0, sickNo,
                    formDefinition.SectionKey, "ADD", "ADD", "إضافة نموذج " & formDefinition.Caption, "",
                    actingUserNo, actingDocNo)
                transaction.Commit()
                Return formId
            End Using
        End Using
    End Function

    ''' <summary>Saves field values with an optimistic version check. Changes clear an
    ''' existing signature and invalidate the active approvals by revision.</summary>
    Public Shared Function SaveValues(ByVal cs As String, ByVal formId As Long, ByVal sickNo As Long,
                                      ByVal expectedVersionNo As Long,
                                      ByVal values As Dictionary(Of String, String),
                                      ByVal actingUserNo As Long,
                                      ByVal actingDocNo As Long) As PatientClinicalFormSaveResult
        ' Same argument and permission checks as Create; values may be empty, but not Nothing.
        If formId <= 0 OrElse sickNo <= 0 Then Throw New ArgumentException("A saved form and patient are required.")
        If values Is Nothing Then Throw New ArgumentNullException("values")
        If actingUserNo < 0 Then Throw New UnauthorizedAccessException("سجّل الدخول أولًا.")
        If Not ClinicalRecordRevisionService.CanEditClinicalRecords(actingUserNo, actingDocNo) Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية النماذج الطبية.")
        End If
        If Not MedicalActor.VerifyActingDoctor(cs, actingUserNo, actingDocNo, 0) Then
            Throw New UnauthorizedAccessException("الطبيب المختار غير مطابق لحسابك أو لا يعمل في هذا القسم.")
        End If

        ' Patient-identity prefills are binding: DoB/File No come from the patient
        ' register, not the submitted payload, whenever the register holds them.
        Dim identity As Dictionary(Of String, String) = ReadPatientIdentity(cs, sickNo)
        ' The patient identity above is read on its own connection before this transaction starts;
        ' the single timestamp here is shared by the header update, the new value rows and the
        ' approval invalidation.
        Dim now As Date = Date.Now
        Using connection As New SqlConnection(cs)
            connection.Open()
            RequireSchema(connection, Nothing)
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' The form kind comes from the stored FormKey, not from the caller, so the payload
                ' is validated against the form's own definition.
                Dim header As DataRow = LoadHeaderRow(connection, transaction, formId, sickNo)
                Dim formDefinition As PatientClinicalFormDefinition =
                    Definition(ParseFormKey(Convert.ToString(header("FormKey"), Invariant)))
                Dim previousVersionNo As Long = Convert.ToInt64(header("VersionNo"), Invariant)
                ' Optimistic concurrency: a caller who loaded version 3 after someone else saved
                ' version 4 is rejected here and must reload; the UPDATE below repeats the check
                ' in its WHERE clause.
                If previousVersionNo <> expectedVersionNo Then
                    Throw New InvalidOperationException("تم تعديل النموذج بواسطة مستخدم آخر. أعد فتح النموذج ثم أعد إدخال تعديلاتك.")
                End If
                ' Signature state is captured before any change; a non-NULL SignedUser or
                ' SignedDate counts as signed.
                Dim hadSignature As Boolean = Not header.IsNull("SignedUser") OrElse Not header.IsNull("SignedDate")
                Dim previousValues As Dictionary(Of String, String) = ReadValues(connection, transaction, formId)
                ' For MDT forms the change baseline for MeetingDate is the header column, the same
                ' value LoadRecord showed the caller, so echoing back an unchanged meeting date is
                ' not a change.
                If formDefinition.FormKind = PatientClinicalFormKind.MdtTumorBoard _
                        AndAlso Not header.IsNull("MeetingDate") Then
                    previousValues("MeetingDate") = Convert.ToDateTime(header("MeetingDate"), Invariant).ToString("yyyy-MM-dd", Invariant)
                End If
                ' Build the candidate value map. Submitted DoB and File No are skipped when
                ' the patient register holds them.
                Dim normalized As New Dictionary(Of String, String)(StringComparer.Ordinal)
                ' Every submitted key must exist in the definition; an unknown key throws before
                ' anything is written, and the transaction rolls back.
                For Each item In values
                    Dim fieldDefinition As PatientClinicalFormField =
                        formDefinition.Fields.FirstOrDefault(Function(f) f.Key = item.Key)
                    If fieldDefinition Is Nothing Then
                        Throw New ArgumentException("حقل غير معروف في هذا النموذج: " & item.Key)
                    End If
                    ' When the register holds the value, the submitted entry is skipped entirely,
                    ' so it never reaches normalized and the field keeps its previous stored
                    ' value; FileNo is always present when the patient row exists, so a submitted
                    ' SourceFileNo is skipped for any existing patient.
                    If fieldDefinition.PrefillFromPatient _
                            AndAlso ((item.Key = "DateOfBirth" AndAlso identity.ContainsKey("DateOfBirth")) _
                                OrElse (item.Key = "SourceFileNo" AndAlso identity.ContainsKey("FileNo"))) Then
                        Continue For
                    End If
                    ' A Nothing value becomes an empty string before normalisation; a later
                    ' duplicate of the same key, if the dictionary's comparer allowed one, would
                    ' overwrite the earlier.
                    normalized(item.Key) = NormalizeValue(fieldDefinition, If(item.Value, ""))
                    ' Long.Parse cannot fail here because NormalizeValue has already reduced
                    ' MdtFormId to a positive decimal integer; the count must be exactly 1, so the
                    ' id must be a non-deleted MDT form of this same patient file.
                    If item.Key = "MdtFormId" AndAlso normalized(item.Key) <> "" Then
                        ' Link a real MDT form; reject ids that are not MDT forms of this file.
                        Using linked As New SqlCommand(
                            "SELECT COUNT(*) FROM dbo.TblPatientClinicalForm " &
                            "WHERE IDNumber=@id AND SickNo=@sick AND FormKey=N'MDT_TUMOR_BOARD' AND ISNULL(Del,0)<>1",
                            connection, transaction)
                            linked.Parameters.Add("@id", SqlDbType.BigInt).Value = Long.Parse(normalized(item.Key), Invariant)
                            linked.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                            If Convert.ToInt32(linked.ExecuteScalar(), Invariant) <> 1 Then
                                Throw New InvalidOperationException("نموذج MDT المرتبط لا ينتمي لهذه الحالة.")
                            End If
                        End Using
                    End If
                Next
                ' A save that changes nothing writes nothing: no revision, no signature loss.
                Dim changedKeys As New List(Of String)()
                ' The loop runs over the definition, not the payload: a field left out of the
                ' payload keeps its previous value. For example, previous Diagnosis "A" with
                ' Diagnosis omitted stays "A" and is unchanged, while Diagnosis submitted as ""
                ' counts as a change to empty.
                For Each fieldDefinition In formDefinition.Fields
                    Dim newValue As String = Nothing
                    If Not normalized.TryGetValue(fieldDefinition.Key, newValue) Then
                        newValue = If(previousValues.ContainsKey(fieldDefinition.Key), previousValues(fieldDefinition.Key), "")
                    End If
                    Dim oldValue As String = Nothing
                    previousValues.TryGetValue(fieldDefinition.Key, oldValue)
                    ' Values are compared ordinally after normalisation, which trims them, so
                    ' resubmitting "x " over a stored "x" is not a change.
                    If Not String.Equals(If(oldValue, ""), newValue, StringComparison.Ordinal) Then
                        changedKeys.Add(fieldDefinition.Key)
                    End If
                Next
                ' Nothing changed: the read-only transaction is committed, the same version is
                ' returned, and the signature, approvals and audit trail are left untouched.
                If changedKeys.Count = 0 Then
                    transaction.Commit()
                    Return New PatientClinicalFormSaveResult With {
                        .FormID = formId, .NewVersionNo = previousVersionNo, .ChangedKeys = changedKeys}
                End If

                ' BuildChanges repeats the same comparison, so its entries line up one-to-one with
                ' changedKeys; they feed the revision snapshot and the audit detail.
                Dim changes As List(Of ClinicalRecordFieldChange) = BuildChanges(formDefinition, previousValues, normalized)
                ' The revision snapshot is taken before the header and value rows change, using
                ' the values as they stood before this save.
                ClinicalRecordRevisionService.CaptureClinicalFormRevision(connection, transaction, header,
                    previousValues, changes, actingUserNo, actingDocNo, "EDIT", formDefinition.SectionKey)

                ' The version rises by exactly one per content-changing save, for example 3 to 4;
                ' that new number is also written onto the invalidated approvals.
                Dim newVersionNo As Long = previousVersionNo + 1
                ' Editing a signed form returns it to draft and clears its signature.
                Dim invalidation As String = If(hadSignature, ",FormStatus=N'DRAFT',SignedUser=NULL,SignedDate=NULL,SignedTime=NULL", "")
                Using command As New SqlCommand(
                    "UPDATE dbo.TblPatientClinicalForm SET VersionNo=@version" & invalidation &
                    ",MeetingDate=CASE WHEN @meetingPresent=1 THEN @meeting ELSE MeetingDate END" &
                    ",EditUser=@user,EditDate=@date,EditTime=@time " &
                    "WHERE IDNumber=@id AND SickNo=@sick AND VersionNo=@expected AND ISNULL(Del,0)<>1",
                    connection, transaction)
                    command.CommandTimeout = 15
                    command.Parameters.Add("@version", SqlDbType.BigInt).Value = newVersionNo
                    ' ParseExact cannot fail here because NormalizeValue has already rewritten a
                    ' non-empty MeetingDate to yyyy-MM-dd.
                    command.Parameters.Add("@meeting", SqlDbType.Date).Value =
                        If(normalized.ContainsKey("MeetingDate") AndAlso normalized("MeetingDate") <> "",
                            CType(Date.ParseExact(normalized("MeetingDate"), "yyyy-MM-dd", Invariant), Object), CType(DBNull.Value, Object))
                    command.Parameters.Add("@meetingPresent", SqlDbType.Bit).Value = If(normalized.ContainsKey("MeetingDate"), 1, 0)
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
                    command.Parameters.Add("@date", SqlDbType.Date).Value = now.Date
                    command.Parameters.Add("@time", SqlDbType.Time).Value = now.TimeOfDay
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
                    command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                    command.Parameters.Add("@expected", SqlDbType.BigInt).Value = expectedVersionNo
                    If command.ExecuteNonQuery() <> 1 Then
                        Throw New InvalidOperationException("تم تعديل النموذج بواسطة مستخدم آخر. أعد فتح النموذج ثم أعد إدخال تعديلاتك.")
                    End If
                End Using
                ' Only changed fields get new rows. A changed key is always in normalized, because
                ' an omitted key always equals its previous value, so the lookup below cannot
                ' miss.
                For Each changedKey In changedKeys
                    Dim changedDefinition As PatientClinicalFormField =
                        formDefinition.Fields.First(Function(f) f.Key = changedKey)
                    InsertValue(connection, transaction, formId, changedDefinition, normalized(changedKey), actingUserNo, now)
                Next
                ' Runs for every content-changing save whatever the form kind; non-MDT forms have
                ' no approvals, so the count is zero and the audit note is left out.
                Dim invalidatedApprovals As Integer = InvalidateActiveApprovals(connection, transaction, formId, newVersionNo, actingUserNo, now)
                ' The audit detail is the change list, plus a note with the number of invalidated
                ' approvals when there were any.
                ClinicalRecordRevisionService.WriteClinicalAudit(connection, transaction, 0, sickNo,
                    formDefinition.SectionKey, "EDIT", "EDIT", "تعديل نموذج " & formDefinition.Caption,
                    ClinicalRecordRevisionService.BuildAuditDetail(changes) &
                    If(invalidatedApprovals > 0, Environment.NewLine & "أُبطلت " & invalidatedApprovals.ToString(Invariant) &
                       " اعتمادًا نشطًا؛ يلزم جولة اعتماد جديدة.", ""),
                    actingUserNo, actingDocNo)
                ' Committing makes the revision snapshot, header update, value rows, approval
                ' invalidation and audit entry take effect together.
                transaction.Commit()
                Return New PatientClinicalFormSaveResult With {
                    .FormID = formId, .NewVersionNo = newVersionNo, .ChangedKeys = changedKeys}
            End Using
        End Using
    End Function

    ''' <summary>Signs the discharge sheet (one-time, version checked).</summary>
    Public Shared Function Sign(ByVal cs As String, ByVal formId As Long, ByVal sickNo As Long,
                                ByVal expectedVersionNo As Long, ByVal actingUserNo As Long,
                                ByVal actingDocNo As Long) As Long
        ' Same argument and permission checks as SaveValues, applied to the signer.
        If formId <= 0 OrElse sickNo <= 0 Then Throw New ArgumentException("A saved form and patient are required.")
        If actingUserNo < 0 Then Throw New UnauthorizedAccessException("سجّل الدخول أولًا.")
        If Not ClinicalRecordRevisionService.CanEditClinicalRecords(actingUserNo, actingDocNo) Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية النماذج الطبية.")
        End If
        If Not MedicalActor.VerifyActingDoctor(cs, actingUserNo, actingDocNo, 0) Then
            Throw New UnauthorizedAccessException("الطبيب المختار غير مطابق لحسابك أو لا يعمل في هذا القسم.")
        End If
        Dim now As Date = Date.Now
        Using connection As New SqlConnection(cs)
            connection.Open()
            RequireSchema(connection, Nothing)
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim header As DataRow = LoadHeaderRow(connection, transaction, formId, sickNo)
                Dim formDefinition As PatientClinicalFormDefinition =
                    Definition(ParseFormKey(Convert.ToString(header("FormKey"), Invariant)))
                ' Only discharge sheets can be signed; MDT forms use member approvals instead.
                If formDefinition.FormKind <> PatientClinicalFormKind.DischargeSheet Then
                    Throw New InvalidOperationException("التوقيع الإلكتروني متاح لورقة الخروج فقط.")
                End If
                Dim versionNo As Long = Convert.ToInt64(header("VersionNo"), Invariant)
                ' The signer must have the current version, so they sign exactly the content they
                ' last loaded.
                If versionNo <> expectedVersionNo Then
                    Throw New InvalidOperationException("تم تعديل النموذج بواسطة مستخدم آخر. أعد فتح النموذج ثم وقّع.")
                End If
                ' Signing happens once; after a content-changing save clears the signature, the
                ' form can be signed again at its new version.
                If Not header.IsNull("SignedUser") OrElse Not header.IsNull("SignedDate") Then
                    Throw New InvalidOperationException("النموذج موقع بالفعل.")
                End If
                ' Capture the pre-sign snapshot so signing itself is part of the case trail.
                Dim values As Dictionary(Of String, String) = ReadValues(connection, transaction, formId)
                ClinicalRecordRevisionService.CaptureClinicalFormRevision(connection, transaction, header,
                    values, New List(Of ClinicalRecordFieldChange)(), actingUserNo, actingDocNo,
                    "SIGN", formDefinition.SectionKey)
                ' Signing also raises VersionNo, so any client still holding the old version must
                ' reload before it can save; the SignedUser IS NULL guard rejects a concurrent
                ' signature that slipped in after the header read, and the edit columns record the
                ' signer.
                Using command As New SqlCommand(
                    "UPDATE dbo.TblPatientClinicalForm SET VersionNo=@newVersion,FormStatus=N'SIGNED'," &
                    "SignedUser=@user,SignedDate=@date,SignedTime=@time,EditUser=@user,EditDate=@date,EditTime=@time " &
                    "WHERE IDNumber=@id AND SickNo=@sick AND VersionNo=@expected AND SignedUser IS NULL AND ISNULL(Del,0)<>1",
                    connection, transaction)
                    command.CommandTimeout = 15
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
                    command.Parameters.Add("@date", SqlDbType.Date).Value = now.Date
                    command.Parameters.Add("@time", SqlDbType.Time).Value = now.TimeOfDay
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
                    command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                    command.Parameters.Add("@expected", SqlDbType.BigInt).Value = expectedVersionNo
                    command.Parameters.Add("@newVersion", SqlDbType.BigInt).Value = versionNo + 1
                    If command.ExecuteNonQuery() <> 1 Then
                        Throw New InvalidOperationException("تم تعديل النموذج أو توقيعه بواسطة مستخدم آخر. أعد فتح النموذج.")
                    End If
                End Using
                ClinicalRecordRevisionService.WriteClinicalAudit(connection, transaction, 0, sickNo,
                    formDefinition.SectionKey, "SIGN", "SIGN", "توقيع نموذج " & formDefinition.Caption, "",
                    actingUserNo, actingDocNo)
                transaction.Commit()
                ' The new version is returned so the caller can keep saving or printing without
                ' reloading.
                Return versionNo + 1
            End Using
        End Using
    End Function

    ''' <summary>Records a multidisciplinary member approval (MDT form) by revision.</summary>
    Public Shared Function ApproveMdt(ByVal cs As String, ByVal formId As Long, ByVal sickNo As Long,
                                      ByVal expectedVersionNo As Long, ByVal memberUserNo As Long,
                                      ByVal memberDocNo As Long, ByVal role As String) As Long
        ' The role is validated before any permission check or connection.
        If formId <= 0 OrElse sickNo <= 0 Then Throw New ArgumentException("A saved MDT form and patient are required.")
        ' Matching is ordinal after trimming: " Radiology " is accepted and stored trimmed, while
        ' "radiology" is rejected.
        If Not MdtApprovalRoles.Contains((If(role, "")).Trim(), StringComparer.Ordinal) Then
            Throw New ArgumentException("الدور المحدد ليس من أدوار الاعتماد المعتمدة في نموذج اللجنة.")
        End If
        ' The member being recorded is also the acting user, so the permission and acting-doctor
        ' checks apply to memberUserNo and memberDocNo.
        If Not ClinicalRecordRevisionService.CanEditClinicalRecords(memberUserNo, memberDocNo) Then
            Throw New UnauthorizedAccessException("اعتماد نموذج اللجنة مقصور على الأطباء المفعّل لديهم النموذج الطبي.")
        End If
        If Not MedicalActor.VerifyActingDoctor(cs, memberUserNo, memberDocNo, 0) Then
            Throw New UnauthorizedAccessException("الطبيب المختار غير مطابق لحسابك أو لا يعمل في هذا القسم.")
        End If
        Dim now As Date = Date.Now
        Using connection As New SqlConnection(cs)
            connection.Open()
            RequireSchema(connection, Nothing)
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim header As DataRow = LoadHeaderRow(connection, transaction, formId, sickNo)
                ' Approvals only attach to MDT forms; the kind is read from the stored header, not
                ' from the caller.
                If ParseFormKey(Convert.ToString(header("FormKey"), Invariant)) <> PatientClinicalFormKind.MdtTumorBoard Then
                    Throw New InvalidOperationException("اعتمادات الأعضاء خاصة بنموذج لجنة الأورام MDT.")
                End If
                Dim versionNo As Long = Convert.ToInt64(header("VersionNo"), Invariant)
                ' The member must have approved the version they loaded; recording an approval
                ' does not change VersionNo, so several members can approve the same version one
                ' after another.
                If versionNo <> expectedVersionNo Then
                    Throw New InvalidOperationException("تم تعديل النموذج بواسطة مستخدم آخر. أعد فتح النموذج ثم اعتمد.")
                End If
                ' One active approval per member at a time.
                Using active As New SqlCommand(
                    "SELECT COUNT(*) FROM dbo.TblPatientClinicalFormApproval WITH (UPDLOCK,HOLDLOCK) " &
                    "WHERE FormID=@id AND MemberUserNo=@member AND InvalidatedByRevision IS NULL AND ISNULL(Del,0)<>1",
                    connection, transaction)
                    active.CommandTimeout = 15
                    active.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
                    active.Parameters.Add("@member", SqlDbType.BigInt).Value = memberUserNo
                    If Convert.ToInt64(active.ExecuteScalar(), Invariant) > 0 Then
                        Throw New InvalidOperationException("يوجد اعتماد نشط لهذا العضو؛ لا يتكرر الاعتماد قبل تعديل يُبطله.")
                    End If
                End Using
                Dim approvalId As Long
                ' ValidRevisionNo records the version that was approved; the same date and time
                ' parameters fill both the approval and save columns, and SaveUser is the member.
                Using command As New SqlCommand(
                    "INSERT dbo.TblPatientClinicalFormApproval(FormID,MemberUserNo,MemberDocNo,MemberRole," &
                    "ApprovedDate,ApprovedTime,ValidRevisionNo,SaveUser,SaveDate,SaveTime,Del) " &
                    "OUTPUT INSERTED.IDNumber VALUES(@id,@member,@doc,@role,@date,@time,@revision,@user,@date,@time,0)",
                    connection, transaction)
                    command.CommandTimeout = 15
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
                    command.Parameters.Add("@member", SqlDbType.BigInt).Value = memberUserNo
                    command.Parameters.Add("@doc", SqlDbType.BigInt).Value = memberDocNo
                    command.Parameters.Add("@role", SqlDbType.NVarChar, 100).Value = role.Trim()
                    command.Parameters.Add("@date", SqlDbType.Date).Value = now.Date
                    command.Parameters.Add("@time", SqlDbType.Time).Value = now.TimeOfDay
                    command.Parameters.Add("@revision", SqlDbType.BigInt).Value = versionNo
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = memberUserNo
                    approvalId = Convert.ToInt64(command.ExecuteScalar(), Invariant)
                End Using
                ' The section key is written literally and matches the MDT definition's
                ' SectionKey.
                ClinicalRecordRevisionService.WriteClinicalAudit(connection, transaction, 0, sickNo,
                    "MdtTumorBoard", "ACTION", "APPROVE", "اعتماد عضو اللجنة (" & role.Trim() & ")", "",
                    memberUserNo, memberDocNo)
                transaction.Commit()
                Return approvalId
            End Using
        End Using
    End Function

    ''' <summary>Builds the patient-identity values used for one-time and auto prefills.</summary>
    Public Shared Function ReadPatientIdentity(ByVal cs As String, ByVal sickNo As Long) As Dictionary(Of String, String)
        ' Returns an empty dictionary instead of throwing when the patient number is not positive,
        ' the connection string is blank or the patient is missing or deleted, so callers must
        ' test keys with ContainsKey.
        Dim values As New Dictionary(Of String, String)(StringComparer.Ordinal)
        If sickNo <= 0 OrElse String.IsNullOrWhiteSpace(cs) Then Return values
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT SickNo,SickName,BirthDate,Sex,SickPlace FROM dbo.TblSick " &
                "WHERE SickNo=@sick AND ISNULL(Del,0)<>1", connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                Using reader As SqlDataReader = command.ExecuteReader()
                    If Not reader.Read() Then Return values
                    ' FileNo is the patient's SickNo as text and is present whenever the patient
                    ' row exists.
                    values("FileNo") = Convert.ToInt64(reader("SickNo"), Invariant).ToString(Invariant)
                    If Not reader.IsDBNull(reader.GetOrdinal("SickName")) Then
                        values("Name") = Convert.ToString(reader("SickName"), Invariant)
                    End If
                    If Not reader.IsDBNull(reader.GetOrdinal("BirthDate")) Then
                        ' Age is years between birth and today, less one if this year's birthday
                        ' has not come yet: if the year difference is 24 but the birthday falls
                        ' after today, AddYears(24) lands after today and the age becomes 23.
                        Dim birthDate As Date = Convert.ToDateTime(reader("BirthDate"), Invariant).Date
                        values("DateOfBirth") = birthDate.ToString("yyyy-MM-dd", Invariant)
                        Dim today As Date = Now.Date
                        Dim age As Integer = today.Year - birthDate.Year
                        If Now.Date < birthDate.AddYears(age) Then age -= 1
                        ' A birth date in the future gives a negative age, which is left out
                        ' rather than stored.
                        If age >= 0 Then values("Age") = age.ToString(Invariant)
                    End If
                    If Not reader.IsDBNull(reader.GetOrdinal("Sex")) Then
                        values("Sex") = Convert.ToString(reader("Sex"), Invariant)
                    End If
                    If Not reader.IsDBNull(reader.GetOrdinal("SickPlace")) Then
                        ' The patient's SickPlace column is exposed under the key Address, which
                        ' is the key the report header looks for.
                        values("Address") = Convert.ToString(reader("SickPlace"), Invariant)
                    End If
                    Return values
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Loads the form through Load, which checks the patient and schema, and reads identity
    ''' separately; doctor and user name lookups each open another connection. Output is a patient
    ''' header line, a form status line and one section row per caption group plus form-specific
    ''' rows.
    ''' </summary>
    Public Shared Function BuildReportData(ByVal cs As String, ByVal formId As Long,
                                           ByVal sickNo As Long) As PatientClinicalFormReportData
        Dim record As PatientClinicalFormRecord = Load(cs, formId, sickNo)
        Dim formDefinition As PatientClinicalFormDefinition = Definition(record.FormKind)
        Dim identity As Dictionary(Of String, String) = ReadPatientIdentity(cs, sickNo)
        ' Patient header block: root fields, never inside repeating rows.
        Dim patientHeader As New List(Of String)()
        ' Identity entries are printed in this fixed order and missing ones are skipped, giving
        ' for example "Name: ... | FileNo: ... | Age: ...".
        For Each identityKey In New String() {"Name", "FileNo", "Age", "Sex", "Address", "DateOfBirth"}
            If identity.ContainsKey(identityKey) Then
                patientHeader.Add(identityKey & ": " & identity(identityKey))
            End If
        Next
        ' A blank status prints as DRAFT and any other status is upper-cased; only discharge
        ' sheets add Signed or Pending signature, so a signed discharge at version 4 reads
        ' "Status: SIGNED | Version: 4 | Signed | File No: ...".
        Dim formHeader As String = "Status: " & If(String.IsNullOrWhiteSpace(record.FormStatus), "DRAFT", record.FormStatus.ToUpperInvariant()) &
                    " | Version: " & record.VersionNo.ToString(Invariant) &
                    If(record.FormKind = PatientClinicalFormKind.DischargeSheet AndAlso record.IsSigned, " | Signed", "") &
                    If(record.FormKind = PatientClinicalFormKind.DischargeSheet AndAlso Not record.IsSigned, " | Pending signature", "") &
                    " | File No: " & sickNo.ToString(Invariant)

        Dim sections As New DataTable("Sections")
        sections.Columns.Add("SectionTitle", GetType(String))
        sections.Columns.Add("SectionBody", GetType(String))
        ' Fields are grouped by section caption and groups are ordered by their smallest
        ' SortOrder; for the registry, "5. Response to Therapy" (50) therefore prints between the
        ' therapy section (40 to 46) and the tumor conference section (51).
        For Each groupInfo In formDefinition.Fields _
                .GroupBy(Function(f) f.SectionCaption) _
                .OrderBy(Function(g) g.Min(Function(f) f.SortOrder))
            Dim lines As New List(Of String)()
            For Each fieldDefinition In groupInfo.OrderBy(Function(f) f.SortOrder)
                Dim value As String = Nothing
                ' A field with no stored value is treated as empty and printed only if a prefill
                ' supplies a value.
                If Not record.FieldValues.TryGetValue(fieldDefinition.Key, value) Then
                    value = ""
                End If
                ' Prefilled fields always print the register value when it exists, overriding any
                ' stored value; SourceFileNo looks up the identity key FileNo, and DateOfBirth
                ' uses its own key.
                If fieldDefinition.PrefillFromPatient Then
                    Dim identityKey As String = If(fieldDefinition.Key = "SourceFileNo", "FileNo", fieldDefinition.Key)
                    If identity.ContainsKey(identityKey) Then value = identity(identityKey)
                End If
                ' Flags print YES for "1" and NO for "0"; an empty flag prints nothing.
                If fieldDefinition.Kind = PatientClinicalFormFieldKind.Flag Then
                    If value = "1" Then lines.Add(fieldDefinition.Caption & ": YES")
                    If value = "0" Then lines.Add(fieldDefinition.Caption & ": NO")
                ElseIf fieldDefinition.Kind = PatientClinicalFormFieldKind.Doctor AndAlso value.Length > 0 Then
                    Dim name As String = ResolveDoctorName(cs, value)
                    lines.Add(fieldDefinition.Caption & ": " & If(name = "", value, name))
                Else
                    If value.Length > 0 Then lines.Add(fieldDefinition.Caption & ": " & value)
                End If
            Next
            ' A section where no field produced a line still appears, with the body "Not
            ' documented".
            sections.Rows.Add(groupInfo.Key,
                              If(lines.Count = 0, "Not documented", String.Join(Environment.NewLine, lines)))
        Next

        ' Discharge sheets get a closing section naming the author from the header's SaveUser,
        ' falling back to "User #" and the number when no name resolves, followed by the signer
        ' and time or "Awaiting signature".
        If record.FormKind = PatientClinicalFormKind.DischargeSheet Then
            Dim authorName As String = ResolveUserName(cs, record.CreatedUser)
            Dim writtenBy As String = "Written by: " & If(authorName <> "", authorName, "User #" & record.CreatedUser.ToString(Invariant)) &
                    Environment.NewLine &
                    If(record.IsSigned,
                       "Signed by: " & ResolveUserName(cs, record.SignedUser) &
                       If(record.SignedAt.HasValue, " at " & record.SignedAt.Value.ToString("yyyy-MM-dd HH:mm", Invariant), ""),
                       "Awaiting signature")
            sections.Rows.Add("Written By / Signature", writtenBy)
        End If

        ' MDT forms list every approval, newest first, each marked active or invalidated, or a
        ' single placeholder line when none exist.
        If record.FormKind = PatientClinicalFormKind.MdtTumorBoard Then
            Dim approvals As New List(Of String)()
            For Each row As DataRow In record.Approvals.Rows
                Dim active As Boolean = Convert.ToBoolean(row("IsActive"), Invariant)
                approvals.Add(Convert.ToString(row("MemberRole"), Invariant) & " - " &
                              Convert.ToString(row("MemberName"), Invariant) & " - " &
                              Convert.ToDateTime(row("ApprovedDate"), Invariant).ToString("yyyy-MM-dd", Invariant) & " " &
                              CType(row("ApprovedTime"), TimeSpan).ToString("hh\:mm", Invariant) &
                              If(active, " [ACTIVE]", " [INVALIDATED]"))
            Next
            sections.Rows.Add("Sign / Name (approvals)",
                              If(approvals.Count = 0, "No member approvals recorded", String.Join(Environment.NewLine, approvals)))
        End If
        Return New PatientClinicalFormReportData With {
            .Sections = sections,
            .PatientHeader = String.Join(" | ", patientHeader),
            .FormHeader = formHeader}
    End Function

    ''' <summary>
    ''' NumberStyles.None accepts digits only, so a value that is not a plain positive integer
    ''' string returns an empty string without querying; no matching doctor also yields an empty
    ''' string.
    ''' </summary>
    Private Shared Function ResolveDoctorName(ByVal cs As String, ByVal value As String) As String
        Dim docNo As Long
        If Not Long.TryParse(value, NumberStyles.None, Invariant, docNo) Then Return ""
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT TOP(1) DocName FROM dbo.TblDoctor WHERE DocNo=@doc AND ISNULL(Del,0)<>1", connection)
                command.Parameters.Add("@doc", SqlDbType.BigInt).Value = docNo
                Return If(Convert.ToString(command.ExecuteScalar(), Invariant), "")
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Non-positive user numbers return an empty string without a query; the lookup has no Del
    ''' filter, so deleted users still resolve to their names.
    ''' </summary>
    Private Shared Function ResolveUserName(ByVal cs As String, ByVal userNo As Long) As String
        If userNo <= 0 Then Return ""
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using command As New SqlCommand(
                "SELECT TOP(1) UserName FROM dbo.TblUser WHERE UserNo=@user", connection)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                Return If(Convert.ToString(command.ExecuteScalar(), Invariant), "")
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction: the old active row for the field is soft-deleted and
    ''' the new one inserted in one batch, so history rows remain and ReadValues sees only the new
    ''' row.
    ''' </summary>
    Private Shared Sub InsertValue(ByVal connection As SqlClient.SqlConnection,
                                   ByVal transaction As SqlClient.SqlTransaction,
                                   ByVal formId As Long,
                                   ByVal fieldDefinition As PatientClinicalFormField,
                                   ByVal value As String, ByVal actingUserNo As Long,
                                   ByVal nowValue As Date)
        ' Soft-delete the previous active value for the field, then insert a new row.
        Using command As New SqlCommand(
            "UPDATE dbo.TblPatientClinicalFormValue SET Del=1,DeleteUser=@user,DeleteDate=@date,DeleteTime=@time " &
            "WHERE FormID=@id AND FieldKey=@key AND ISNULL(Del,0)<>1; " &
            "INSERT dbo.TblPatientClinicalFormValue(FormID,FieldKey,ValueType,ValueText,SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES(@id,@key,@kind,@text,@user,@date,@time,0)", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
            command.Parameters.Add("@key", SqlDbType.NVarChar, 100).Value = fieldDefinition.Key
            ' ValueType is a tag derived from the field kind; readers here take only ValueText.
            command.Parameters.Add("@kind", SqlDbType.NVarChar, 50).Value = KindValue(fieldDefinition.Kind)
            ' A size of -1 maps to nvarchar(max), so memo text is not truncated.
            command.Parameters.Add("@text", SqlDbType.NVarChar, -1).Value = value
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
            command.Parameters.Add("@date", SqlDbType.Date).Value = nowValue.Date
            command.Parameters.Add("@time", SqlDbType.Time).Value = nowValue.TimeOfDay
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Text fields fall through to TEXT like Memo; Doctor and MdtForm both store NUMBER because
    ''' both hold integer ids.
    ''' </summary>
    Private Shared Function KindValue(ByVal kind As PatientClinicalFormFieldKind) As String
        Select Case kind
            Case PatientClinicalFormFieldKind.Memo : Return "TEXT"
            Case PatientClinicalFormFieldKind.Date : Return "DATE"
            Case PatientClinicalFormFieldKind.Flag : Return "FLAG"
            Case PatientClinicalFormFieldKind.Doctor : Return "NUMBER"
            Case PatientClinicalFormFieldKind.MdtForm : Return "NUMBER"
            Case Else : Return "TEXT"
        End Select
    End Function

    ' Canonicalises a submitted value for its declared kind.
    Private Shared Function NormalizeValue(ByVal fieldDefinition As PatientClinicalFormField,
                                           ByVal value As String) As String
        ' Every kind is trimmed first, so leading and trailing spaces never reach storage or
        ' change detection.
        Dim text As String = (If(value, "")).Trim()
        Select Case fieldDefinition.Kind
            Case PatientClinicalFormFieldKind.Flag
                ' Flags accept only empty, "0" or "1"; anything else throws ArgumentException and
                ' aborts the whole save.
                If text <> "" AndAlso text <> "0" AndAlso text <> "1" Then
                    Throw New ArgumentException("قيمة غير صالحة لحقل الاختيار " & fieldDefinition.Caption & ".")
                End If
                Return text
            Case PatientClinicalFormFieldKind.Date
                If text = "" Then Return ""
                Dim dateValue As Date
                ' Year-first and day-first inputs with or without zero padding are accepted, and
                ' the result is always rewritten as zero-padded yyyy-MM-dd so equal dates compare
                ' equal as strings.
                If Not Date.TryParseExact(text, New String() {"yyyy-MM-dd", "yyyy/M/d", "d/M/yyyy", "d-M-yyyy"},
                                          Invariant, DateTimeStyles.None, dateValue) Then
                    Throw New ArgumentException("تاريخ غير صالح للحقل " & fieldDefinition.Caption & "؛ الصيغة المطلوبة yyyy-MM-dd.")
                End If
                Return dateValue.ToString("yyyy-MM-dd", Invariant)
            Case PatientClinicalFormFieldKind.Doctor, PatientClinicalFormFieldKind.MdtForm
                If text = "" Then Return ""
                Dim numberValue As Long
                ' Digits only with no sign, spaces or separators, and zero is rejected; leading
                ' zeros are dropped, so "007" is stored as "7".
                If Not Long.TryParse(text, NumberStyles.None, Invariant, numberValue) OrElse numberValue <= 0 Then
                    Throw New ArgumentException("رقم غير صالح للحقل " & fieldDefinition.Caption & ".")
                End If
                Return numberValue.ToString(Invariant)
            Case Else
                Return text
        End Select
    End Function

    ''' <summary>
    ''' Uses the same rule as the changedKeys loop in SaveValues: fields missing from normalized
    ''' keep their previous value, and only ordinal differences produce an entry with its caption
    ''' and old and new values.
    ''' </summary>
    Private Shared Function BuildChanges(ByVal formDefinition As PatientClinicalFormDefinition,
                                         ByVal previousValues As Dictionary(Of String, String),
                                         ByVal normalized As Dictionary(Of String, String)) As List(Of ClinicalRecordFieldChange)
        Dim result As New List(Of ClinicalRecordFieldChange)()
        For Each fieldDefinition In formDefinition.Fields
            Dim newValue As String = Nothing
            If Not normalized.TryGetValue(fieldDefinition.Key, newValue) Then
                newValue = If(previousValues.ContainsKey(fieldDefinition.Key), previousValues(fieldDefinition.Key), "")
            End If
            Dim oldValue As String = Nothing
            previousValues.TryGetValue(fieldDefinition.Key, oldValue)
            If Not String.Equals(If(oldValue, ""), newValue, StringComparison.Ordinal) Then
                result.Add(New ClinicalRecordFieldChange With {
                    .FieldKey = fieldDefinition.Key,
                    .Caption = fieldDefinition.Caption,
                    .OldValue = If(oldValue, ""),
                    .NewValue = newValue})
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Marks every active, non-deleted approval of the form with the new version number and the
    ''' edit time; already invalidated rows keep their original revision, and the affected row count
    ''' is returned for the audit note.
    ''' </summary>
    Private Shared Function InvalidateActiveApprovals(ByVal connection As SqlClient.SqlConnection,
                                                      ByVal transaction As SqlClient.SqlTransaction,
                                                      ByVal formId As Long, ByVal newVersion As Long,
                                                      ByVal actingUserNo As Long,
                                                      ByVal nowValue As Date) As Integer
        Using command As New SqlCommand(
            "UPDATE dbo.TblPatientClinicalFormApproval SET InvalidatedByRevision=@revision," &
            "InvalidateDate=@date,InvalidateTime=@time,EditUser=@user,EditDate=@date,EditTime=@time " &
            "WHERE FormID=@id AND InvalidatedByRevision IS NULL AND ISNULL(Del,0)<>1", connection, transaction)
            command.CommandTimeout = 15
            command.Parameters.Add("@revision", SqlDbType.BigInt).Value = newVersion
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = formId
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = actingUserNo
            command.Parameters.Add("@date", SqlDbType.Date).Value = nowValue.Date
            command.Parameters.Add("@time", SqlDbType.Time).Value = nowValue.TimeOfDay
            Return command.ExecuteNonQuery()
        End Using
    End Function

End Class
