' Administrative configuration of laboratory result templates. It covers reading templates,
' fields, reference ranges and services; creating or revising templates; appending fields; mapping
' each service to a template; and applying catalogue reference suggestions. Every Public method
' first runs DemandAdmin and then gets a connection from OpenReady, which checks schema readiness;
' the Friend Core and InTransaction variants skip the admin check. Suggestion and PackageSourceKey
' feed both the suggestion preview (ReadReferenceSuggestions) and the writer
' ApproveReferenceSuggestionsInTransaction, which manual approval and SeedPackagedReferences
' share. A revision is written as a new template inside one transaction, copies compatible
' reference ranges and device-code mappings from the source, then remaps the service, with soft
' deletes (Del=1) keeping history.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Laboratory template/default-reference customization is owner-admin-only.
''' In automatic mode only unedited fields whose unit is empty or matches the
''' suggestion are backfilled. Reference parsing reuses the service-level lower
''' and upper-bound semantics so configuration cannot drift from result validation.
''' </summary>
Public NotInheritable Class LabTemplateSettingsService
    Public Const SuggestionPackage As String = "LabReferenceSuggestions2026-09"

    ''' <summary>
    ''' Every member is Shared, so the private constructor stops instances from being created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One catalogue answer for a field. Unit and Expected may each be empty; an empty Expected
    ''' means a unit-only suggestion. A non-Nothing Reviewed means the rows are written by
    ''' LabReviewedReferenceCatalog.InsertReferences instead of as a single adult text row.
    ''' </summary>
    Private NotInheritable Class ReferenceSuggestion
        Public ReadOnly Unit As String
        Public ReadOnly Expected As String
        Public ReadOnly Source As String
        Public ReadOnly Reviewed As LabReviewedReferenceCatalog.Definition

        ''' <summary>
        ''' Stores the values as given, with no trimming or validation; Reviewed stays Nothing
        ''' unless a reviewed definition is passed.
        ''' </summary>
        Public Sub New(unitText As String, expectedText As String, sourceUrl As String, Optional reviewedDefinition As LabReviewedReferenceCatalog.Definition = Nothing)
            Unit = unitText
            Expected = expectedText
            Source = sourceUrl
            Reviewed = reviewedDefinition
        End Sub
    End Class

    ' Source-provenanced default references, keyed by the packaged template
    ' source key and the field key.
    Private Shared Function Suggestion(sourceKey As String, fieldKey As String) As ReferenceSuggestion
        ' The reviewed catalogue is consulted before the hard-coded cases, so a reviewed entry for
        ' the same source and field key wins. Its expected text is the definition's Describe
        ' output for its own default unit.
        Dim reviewed = LabReviewedReferenceCatalog.Find(sourceKey, fieldKey)
        If reviewed IsNot Nothing Then Return New ReferenceSuggestion(reviewed.DefaultUnit, reviewed.Describe(reviewed.DefaultUnit), reviewed.SourceUrl, reviewed)
        ' Hard-coded fallback, picked first by the packaged template's source key and then by the
        ' field key; a pair with no case falls through to the final Return Nothing.
        Select Case sourceKey
            Case "lab-r0009-v0-lab", "lab-r0317-v0-lab"
                Select Case fieldKey
                    Case "WBC" : Return New ReferenceSuggestion("10^3/uL", "4.5-11.0", "https://medlineplus.gov/ency/article/003642.htm")
                    Case "RBC" : Return New ReferenceSuggestion("10^6/uL", "4.0-5.5 female; 4.5-6.3 male", "https://loinc.org/58410-2")
                    Case "HGB" : Return New ReferenceSuggestion("g/dL", "12-15.5 female; 13.5-17.5 male", "https://loinc.org/58410-2")
                    ' An empty expected text makes this a unit-only proposal: the preview labels
                    ' it as unit-only, and approval at most fills an empty field unit without
                    ' inserting a range.
                    Case "HCT" : Return New ReferenceSuggestion("%", "", "https://loinc.org/58410-2")
                    Case "MCV" : Return New ReferenceSuggestion("fL", "80-100", "https://medlineplus.gov/ency/article/003642.htm")
                    Case "MCH" : Return New ReferenceSuggestion("pg", "27-32", "https://medlineplus.gov/ency/article/003642.htm")
                    Case "MCHC" : Return New ReferenceSuggestion("g/dL", "32-36", "https://medlineplus.gov/ency/article/003642.htm")
                    Case "RDW" : Return New ReferenceSuggestion("%", "", "https://loinc.org/58410-2")
                    Case "PLT" : Return New ReferenceSuggestion("10^3/uL", "", "https://loinc.org/58410-2")
                End Select
            Case "lab-r0010-v0-lab"
                Select Case fieldKey
                    Case "PT" : Return New ReferenceSuggestion("s", "9.4-12.5", "https://www.mayocliniclabs.com/test-catalog/Overview/40934")
                    Case "INR" : Return New ReferenceSuggestion("1", "0.9-1.1", "https://www.mayocliniclabs.com/test-catalog/Overview/40934")
                End Select
            Case "lab-r0330-v0-lab"
                Select Case fieldKey
                    Case "CREAT" : Return New ReferenceSuggestion("mg/dL", "0.8-1.2", "https://medlineplus.gov/ency/article/003462.htm")
                    Case "SODIUM" : Return New ReferenceSuggestion("mEq/L", "136-144", "https://medlineplus.gov/ency/article/003462.htm")
                    Case "POTASSIUM" : Return New ReferenceSuggestion("mEq/L", "3.7-5.2", "https://medlineplus.gov/ency/article/003462.htm")
                    Case "CHLORIDE" : Return New ReferenceSuggestion("mmol/L", "96-106", "https://medlineplus.gov/ency/article/003462.htm")
                End Select
            Case "lab-r0075-v0-lab"
                Select Case fieldKey
                    ' The sex-specific split exists only inside the text; approval stores it as
                    ' one row with AgeFrom 18 and no Sex value.
                    Case "ALT", "AST" : Return New ReferenceSuggestion("U/L", "30-65 female; 40-65 male", "https://medlineplus.gov/lab-tests/liver-function-tests/")
                    Case "ALP", "GGT" : Return New ReferenceSuggestion("U/L", "", "https://medlineplus.gov/lab-tests/liver-function-tests/")
                    Case "BILIT", "BILID" : Return New ReferenceSuggestion("mg/dL", "0.1-1.2", "https://medlineplus.gov/lab-tests/liver-function-tests/")
                    Case "ALBUMIN" : Return New ReferenceSuggestion("g/dL", "3.5-5.0", "https://medlineplus.gov/lab-tests/liver-function-tests/")
                    Case "PROTEIN" : Return New ReferenceSuggestion("g/dL", "", "https://medlineplus.gov/lab-tests/liver-function-tests/")
                End Select
            Case "lab-r0264-v0-lab", "lab-r0325-v0-lab"
                ' For these urine templates only SG has a proposal; every other field key leaves
                ' the Select and yields Nothing, so it stays manual.
                If fieldKey = "SG" Then Return New ReferenceSuggestion("1", "1.005-1.030", "https://medlineplus.gov/ency/article/003587.htm")
            ' Numeric-only local urine templates are audited for the single
            ' numeric Value field. Qualitative routine/microscopic fields remain
            ' manual and no unit is inferred for them.
            Case "lab-urine-urea-24h"
                If fieldKey = "VALUE" Then Return New ReferenceSuggestion("g/24h", "7-42", "https://www.mayocliniclabs.com/test-catalog/overview/607234")
            Case "lab-r0004-v0-lab", "lab-r0005-v0-lab"
                If fieldKey = "VALUE" Then Return New ReferenceSuggestion("mg/dL", "70-105", "https://loinc.org/2345-7")
            Case "lab-ogtt"
                If fieldKey = "FASTING" OrElse fieldKey = "POST1H" OrElse fieldKey = "POST2H" Then Return New ReferenceSuggestion("mg/dL", "70-105", "https://loinc.org/2345-7")
            Case "lab-r0008-v0-lab", "lab-r0313-v0-lab"
                If fieldKey = "VALUE" Then Return New ReferenceSuggestion("%", "3.4-5.4", "https://loinc.org/4548-4")
            Case "lab-r0038-v0-lab", "lab-r0039-v0-lab", "lab-r0040-v0-lab", "lab-r0094-v0-lab"
                ' The expected text here is a sentence rather than a numeric range, yet approval
                ' still stores it verbatim as ExpectedText.
                If fieldKey = "VALUE" Then Return New ReferenceSuggestion("mg/dL", "Biomarker-specific; see laboratory report", "https://loinc.org/24331-1/")
        End Select
        ' Nothing tells callers there is no catalogue answer: the preview shows manual setup,
        ' seeding skips the field, and explicit approval throws.
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the packaged source key for a template through its default-package mapping row.
    ''' ExecuteScalar yields Nothing when no row matches, and Convert.ToString turns that into an
    ''' empty string, so non-package templates come back as "" rather than Nothing. The optional
    ''' transaction lets the lookup join a caller's open transaction.
    ''' </summary>
    Private Shared Function PackageSourceKey(connection As SqlConnection, tx As SqlTransaction, templateId As Long) As String
        Using c As New SqlCommand("SELECT TOP(1) SourceKey FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabTemplate' AND TargetID=@template AND ISNULL(Del,0)=0", connection, tx)
            c.Parameters.Add("@package", SqlDbType.NVarChar, 80).Value = "LabDefaults2026-09"
            c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
            Return Convert.ToString(c.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function
    ''' <summary>
    ''' Builds the preview grid: one row per non-deleted field in display order, with the field's
    ''' current unit and count of live ranges next to the proposal. Selected starts False so the
    ''' administrator has to tick the rows to approve.
    ''' </summary>
    Public Shared Function ReadReferenceSuggestions(cs As String, templateId As Long, user As Long) As DataTable
        DemandAdmin(user)
        Dim t As New DataTable("LabReferenceSuggestions")
        t.Columns.Add("Selected", GetType(Boolean)) : t.Columns.Add("FieldKey", GetType(String)) : t.Columns.Add("FieldLabel", GetType(String)) : t.Columns.Add("CurrentUnit", GetType(String)) : t.Columns.Add("ProposedUnit", GetType(String)) : t.Columns.Add("ReferenceCount", GetType(Integer)) : t.Columns.Add("ProposedReference", GetType(String)) : t.Columns.Add("Applicability", GetType(String)) : t.Columns.Add("SourceUrl", GetType(String)) : t.Columns.Add("Status", GetType(String))
        Using connection = OpenReady(cs)
            Dim sourceKey = PackageSourceKey(connection, Nothing, templateId)
            Dim fields = Table(connection, "SELECT FieldKey,FieldLabel,ISNULL(UnitLabel,N'') UnitLabel,(SELECT COUNT(*) FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0) ReferenceCount FROM dbo.TblLabResultTemplateField f WHERE TemplateID=@id AND ISNULL(Del,0)=0 ORDER BY DisplayOrder,IDNumber", templateId)
            For Each row As DataRow In fields.Rows
                Dim fieldKey = Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture), currentUnit = Convert.ToString(row("UnitLabel"), CultureInfo.InvariantCulture), existingCount = Convert.ToInt32(row("ReferenceCount"), CultureInfo.InvariantCulture)
                Dim proposal = Suggestion(sourceKey, fieldKey), proposedUnit = If(proposal Is Nothing, "", proposal.Unit), expected = If(proposal Is Nothing, "", proposal.Expected)
                Dim status As String
                ' The status checks run in order and the first match wins. They mirror the
                ' refusals in ApproveReferenceSuggestionsInTransaction. For example, a field
                ' holding "mg/dL" against a proposed "mEq/L" gets the unit-mismatch status even if
                ' it also has ranges, and approving it would throw.
                If sourceKey.Length = 0 Then
                    status = "قالب خاص بالعميل"
                ElseIf proposal Is Nothing Then
                    status = "إعداد يدوي"
                ElseIf currentUnit.Length > 0 AndAlso Not String.Equals(currentUnit, proposedUnit, StringComparison.Ordinal) Then
                    status = "وحدة مختلفة؛ راجع يدوياً"
                ElseIf existingCount > 0 Then
                    status = "مجال موجود؛ لا يُستبدل"
                ElseIf proposedUnit.Length = 0 AndAlso expected.Length = 0 Then
                    status = "لا اقتراح"
                ElseIf currentUnit = proposedUnit AndAlso expected.Length = 0 Then
                    status = "الوحدة معتمدة"
                Else
                    status = "جاهز للمراجعة"
                End If
                ' The applicability text follows what would be written: an adult row when there is
                ' expected text, a unit only when there is just a unit, otherwise local setup. A
                ' reviewed definition replaces this with its own applicability text.
                Dim applicability = If(expected.Length > 0, "بالغون 18+؛ الجنس: الكل؛ الطريقة: مراجعة محلية", If(proposedUnit.Length > 0, "وحدة فقط؛ راجع الطريقة محلياً", "إعداد محلي"))
                If proposal IsNot Nothing AndAlso proposal.Reviewed IsNot Nothing Then applicability = proposal.Reviewed.Applicability
                t.Rows.Add(False, fieldKey, row("FieldLabel"), currentUnit, proposedUnit, existingCount, expected, applicability, If(proposal Is Nothing, "", proposal.Source), status)
            Next
        End Using
        Return t
    End Function
    ' Quality report for administrators. It distinguishes ready clinical
    ' analytes from rows that still use the generic UI key RESULT.
    Public Shared Function ReadReferenceCoverage(cs As String, user As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            ' One aggregate over non-deleted service mappings, their templates and fields. The
            ' LEFT JOIN to distinct referenced field ids keeps fields that have no range. The
            ' DISTINCT counts stop a field or service from being counted twice when templates are
            ' shared. GenericServiceCount counts services whose template has a narrative RESULT
            ' field.
            Return Table(connection, "SELECT COUNT(DISTINCT f.IDNumber) FieldCount,COUNT(DISTINCT r.TemplateFieldID) ReferencedFieldCount,COUNT(DISTINCT CASE WHEN f.FieldKind=N'Numeric' AND ISNULL(f.UnitLabel,N'')=N'' THEN f.IDNumber END) MissingNumericUnitCount,COUNT(DISTINCT CASE WHEN f.FieldKey=N'RESULT' AND f.FieldKind=N'Narrative' THEN m.ItemID END) GenericServiceCount,COUNT(DISTINCT m.ItemID) ServiceCount,COUNT(DISTINCT CASE WHEN r.TemplateFieldID IS NOT NULL THEN m.ItemID END) ReferencedServiceCount FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID AND ISNULL(t.Del,0)=0 JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=t.IDNumber AND ISNULL(f.Del,0)=0 LEFT JOIN (SELECT DISTINCT TemplateFieldID FROM dbo.TblLabReferenceRange WHERE ISNULL(Del,0)=0) r ON r.TemplateFieldID=f.IDNumber WHERE ISNULL(m.Del,0)=0")
        End Using
    End Function
    ''' <summary>
    ''' Duplicate keys are removed with an ordinal comparison, and an empty selection returns 0
    ''' before any connection is opened. Any refusal from one field rolls back the whole batch, so
    ''' approval is all-or-nothing. The result is the number of fields that actually had something
    ''' written.
    ''' </summary>
    Public Shared Function ApproveReferenceSuggestions(cs As String, templateId As Long, fieldKeys As IEnumerable(Of String), user As Long) As Integer
        DemandAdmin(user) : If fieldKeys Is Nothing Then Throw New ArgumentNullException(NameOf(fieldKeys))
        Dim selected = fieldKeys.Distinct(StringComparer.Ordinal).ToArray() : If selected.Length = 0 Then Return 0
        Using connection = OpenReady(cs)
            ' Serializable isolation, together with the UPDLOCK,HOLDLOCK hints in the writer,
            ' keeps the checked unit and range count stable until the insert commits.
            Using tx = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                Try
                    Dim count = ApproveReferenceSuggestionsInTransaction(connection, tx, templateId, selected, user)
                    tx.Commit() : Return count
                Catch
                    tx.Rollback() : Throw
                End Try
            End Using
        End Using
    End Function
    ' Seed the same audited unit/reference suggestions used by the manual
    ' Settings flow. Only fields that were never edited and hold no reference
    ' row are considered, so a manually referenced field is never overwritten.
    ' Rows the audited catalogue has no answer for are excluded and stay
    ' available for manual reference entry.
    Friend Shared Sub SeedPackagedReferences(connection As SqlConnection, tx As SqlTransaction, user As Long)
        ' Runs inside the caller's transaction and lists every template id that has a live
        ' default-package mapping.
        Using c As New SqlCommand("SELECT DISTINCT TargetID FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabTemplate' AND ISNULL(Del,0)=0", connection, tx)
            c.Parameters.Add("@package", SqlDbType.NVarChar, 80).Value = "LabDefaults2026-09"
            Dim templateIds As New List(Of Long)
            ' The ids are drained into a list first, so no reader is left open on this connection
            ' while the per-template commands run.
            Using reader = c.ExecuteReader()
                While reader.Read() : templateIds.Add(reader.GetInt64(0)) : End While
            End Using
            For Each templateId In templateIds
                Dim sourceKey = PackageSourceKey(connection, tx, templateId)
                Dim selected As New List(Of String)
                ' The database prefilter keeps only fields never edited (EditUser IS NULL) that
                ' have no reference row at all. This NOT EXISTS has no Del filter, so even a
                ' soft-deleted range excludes the field.
                Using fieldCommand As New SqlCommand("SELECT f.FieldKey,ISNULL(f.UnitLabel,N'') UnitLabel FROM dbo.TblLabResultTemplateField f WHERE f.TemplateID=@template AND ISNULL(f.Del,0)=0 AND f.EditUser IS NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber)", connection, tx)
                    fieldCommand.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
                    Using r = fieldCommand.ExecuteReader()
                        While r.Read()
                            Dim fieldKey = r.GetString(0)
                            Dim proposal = Suggestion(sourceKey, fieldKey)
                            ' Automatic seeding takes only unreviewed catalogue entries that have
                            ' expected text and whose unit is empty or matches exactly. Example: a
                            ' field with unit "" against a proposal of "g/dL" and "3.5-5.0" is
                            ' selected; the same field holding "g/L" is skipped silently instead
                            ' of raising the approval error.
                            If proposal IsNot Nothing AndAlso proposal.Reviewed Is Nothing AndAlso proposal.Expected.Length > 0 AndAlso (r.GetString(1).Length = 0 OrElse String.Equals(r.GetString(1), proposal.Unit, StringComparison.Ordinal)) Then selected.Add(fieldKey)
                        End While
                    End Using
                End Using
                ' The in-transaction writer repeats the unit and range checks under locks and
                ' throws on any conflict, so this prefilter is what keeps seeding from aborting
                ' the caller's transaction.
                If selected.Count > 0 Then ApproveReferenceSuggestionsInTransaction(connection, tx, templateId, selected, user)
            Next
        End Using
    End Sub
    ' Writes accepted catalogue suggestions: the unit fills an empty field unit
    ' and the expected text becomes one adult reference row. Fields that
    ' already hold a reference or carry a different unit are refused.
    Friend Shared Function ApproveReferenceSuggestionsInTransaction(connection As SqlConnection, tx As SqlTransaction, templateId As Long, selected As IEnumerable(Of String), user As Long) As Integer
        ' Needs the caller's open connection and transaction; this method neither commits nor
        ' rolls back.
        If connection Is Nothing OrElse tx Is Nothing OrElse selected Is Nothing Then Throw New ArgumentNullException("transaction")
        Dim sourceKey = PackageSourceKey(connection, tx, templateId)
        ' Templates outside the default package are refused as a whole, because PackageSourceKey
        ' returns an empty key for them.
        If String.IsNullOrWhiteSpace(sourceKey) Then Throw New InvalidOperationException("القالب ليس من الحزمة الافتراضية.")
        Dim approved = 0
        ' Duplicates are removed again because Friend callers pass their own sequences.
        For Each fieldKey In selected.Distinct(StringComparer.Ordinal)
            Dim proposal = Suggestion(sourceKey, fieldKey)
            ' A field with no catalogue answer aborts the whole batch instead of being skipped.
            If proposal Is Nothing Then Throw New InvalidOperationException("لا يوجد اقتراح موثق للحقل: " & fieldKey)
            ' UPDLOCK,HOLDLOCK on the field row and on the range count make concurrent approvals
            ' for the same field wait for each other. The template must still be active and not
            ' deleted, and a deleted field is treated as unavailable.
            Using c As New SqlCommand("SELECT f.IDNumber,ISNULL(f.UnitLabel,N'') UnitLabel,(SELECT COUNT(*) FROM dbo.TblLabReferenceRange r WITH(UPDLOCK,HOLDLOCK) WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0) ReferenceCount FROM dbo.TblLabResultTemplateField f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblLabResultTemplate t ON t.IDNumber=f.TemplateID WHERE f.TemplateID=@template AND f.FieldKey=@key AND ISNULL(f.Del,0)=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1", connection, tx)
                c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = fieldKey
                Using r = c.ExecuteReader()
                    If Not r.Read() Then Throw New InvalidOperationException("الحقل غير متاح: " & fieldKey)
                    ' The reader is closed explicitly because the commands that follow reuse the
                    ' same connection inside this Using block.
                    Dim fieldId = r.GetInt64(0), currentUnit = r.GetString(1), existingCount = r.GetInt32(2) : r.Close()
                    If currentUnit.Length > 0 AndAlso Not String.Equals(currentUnit, proposal.Unit, StringComparison.Ordinal) Then Throw New InvalidOperationException("الوحدة الحالية مختلفة للحقل " & fieldKey & "; راجعها يدوياً.")
                    If existingCount > 0 Then Throw New InvalidOperationException("يوجد مجال معتمد للحقل " & fieldKey & "; لن يُستبدل.")
                    ' Skipping here also skips approved += 1, so unit-already-matching fields
                    ' without text are not counted.
                    If currentUnit = proposal.Unit AndAlso proposal.Expected.Length = 0 Then Continue For
                    ' The unit is written only into an empty field unit. The WHERE clause repeats
                    ' the emptiness test, and anything other than one affected row means the unit
                    ' changed since it was read.
                    If currentUnit.Length = 0 AndAlso proposal.Unit.Length > 0 Then
                        Using u As New SqlCommand("UPDATE dbo.TblLabResultTemplateField SET UnitLabel=@unit WHERE IDNumber=@field AND (UnitLabel IS NULL OR UnitLabel=N'')", connection, tx)
                            u.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = proposal.Unit : u.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId
                            If u.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تغيرت وحدة الحقل أثناء المراجعة.")
                        End Using
                    End If
                    If proposal.Expected.Length > 0 Then
                        ' A reviewed definition writes its own rows through the catalogue; it is
                        ' counted and the generic single-row insert is bypassed.
                        If proposal.Reviewed IsNot Nothing Then LabReviewedReferenceCatalog.InsertReferences(connection, tx, fieldId, proposal.Reviewed, user) : approved += 1 : Continue For
                        ' The generic row has AgeFrom 18 and no AgeTo, Sex or Method; the
                        ' proposal's unit goes on the row, or NULL when that unit is empty.
                        ' Because AgeFrom is set, ReadFields' ExpectedText column does not show
                        ' this row, but ReferenceCount does count it.
                        Using ins As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,AgeFrom,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) VALUES(@field,18,@unit,@expected,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                            ins.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId : ins.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = If(proposal.Unit.Length = 0, CType(DBNull.Value, Object), CType(proposal.Unit, Object)) : ins.Parameters.Add("@expected", SqlDbType.NVarChar, 500).Value = proposal.Expected : ins.Parameters.Add("@user", SqlDbType.BigInt).Value = user : ins.ExecuteNonQuery()
                        End Using
                    End If
                    ' Unit-only fills land here too. For example, an empty field unit with
                    ' proposal "%" and no text updates the unit and counts one.
                    approved += 1
                End Using
            End Using
        Next
        Return approved
    End Function
    ''' <summary>
    ''' Returns an opened connection only if the cached laboratory schema inspection reports ready;
    ''' otherwise it disposes the connection and rethrows, so the caller owns disposal only on
    ''' success.
    ''' </summary>
    Private Shared Function OpenReady(cs As String) As SqlConnection
        Dim c As New SqlConnection(cs)
        Try
            c.Open()
            Dim status = MedicalSchemaReadinessService.InspectLaboratoryCached(c)
            If Not status.IsReady Then Throw New MedicalSchemaNotReadyException(status)
            Return c
        Catch
            c.Dispose() : Throw
        End Try
    End Function
    Private Shared Function Table(connection As SqlConnection, sql As String, Optional id As Long = 0) As DataTable
        Using c As New SqlCommand(sql, connection)
            c.CommandTimeout = 30
            If id > 0 Then c.Parameters.Add("@id", SqlDbType.BigInt).Value = id
            Return MedicalServiceExecutionService.Table(c)
        End Using
    End Function
    Private Shared Sub DemandAdmin(user As Long)
        ' The user id passed in must equal the current session user from
        ' MedicalClinicalSql.UserNo, and laboratory configuration must be permitted. A call naming
        ' another user id is refused even when the caller holds the permission.
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Throw New UnauthorizedAccessException("إعداد قوالب المختبر يتطلب صلاحية «إعداد المختبر» أو «الأقسام والعيادات».")
    End Sub

    Public Shared Function ReadTemplates(cs As String, user As Long) As DataTable
        DemandAdmin(user)
        Return ReadTemplatesCore(cs)
    End Function
    ''' <summary>
    ''' Same query as ReadTemplates without the admin check.
    ''' </summary>
    Friend Shared Function ReadTemplatesCore(cs As String) As DataTable
        Using connection = OpenReady(cs)
            ' Probes for the PrintNote column so the listing still works on schemas that lack it,
            ' substituting an empty string there.
            Dim hasPrintNote = Convert.ToInt32(Table(connection, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblLabResultTemplate',N'PrintNote') IS NULL THEN 0 ELSE 1 END C").Rows(0)("C"), CultureInfo.InvariantCulture) = 1
            Dim printNoteSql = If(hasPrintNote, "ISNULL(t.PrintNote,N'')", "N''")
            ' Items joins service names with FOR XML PATH, and STUFF strips the leading
            ' two-character separator. The usage text is "mapped" when a live mapping exists,
            ' "previous version" when only deleted mappings exist, and "unmapped" otherwise.
            ' Ordering puts mapped first (0), unmapped next (1) and previous versions last (2),
            ' newest id first within each group.
            Return Table(connection, "SELECT t.IDNumber,t.TemplateName,t.TemplateTitle,t.TemplateKind,t.IsActive,ISNULL(t.TubeTypeID,0) TubeTypeID," & printNoteSql & " PrintNote,ISNULL((SELECT tt.TubeName FROM dbo.TblLabTubeType tt WHERE tt.IDNumber=t.TubeTypeID AND tt.Del=0),N'') TubeName,ISNULL(STUFF((SELECT N'، '+i.ItemName FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem i ON i.ItemID=m.ItemID WHERE m.TemplateID=t.IDNumber AND m.Del=0 AND ISNULL(i.Del,0)=0 ORDER BY i.ItemName FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') Items,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=t.IDNumber AND m.Del=0) THEN N'مستعمل' WHEN EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=t.IDNumber) THEN N'نسخة سابقة' ELSE N'غير مربوط' END UsageText FROM dbo.TblLabResultTemplate t WHERE ISNULL(t.Del,0)=0 ORDER BY CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=t.IDNumber AND m.Del=0) THEN 0 WHEN EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=t.IDNumber) THEN 2 ELSE 1 END,t.IDNumber DESC")
        End Using
    End Function

    Public Shared Sub SetTemplateTubeType(cs As String, templateId As Long, tubeTypeId As Long, user As Long)
        ' A tube type id of zero or less clears the template's tube by storing NULL.
        DemandAdmin(user) : If templateId <= 0 Then Throw New ArgumentException("اختر القالب أولًا.")
        Using connection = OpenReady(cs)
            ' The batch raises an error if the requested tube is missing or deleted. The UPDATE
            ' runs only when the stored tube differs, comparing with NULL as 0, so a no-op call
            ' leaves the Edit stamps untouched.
            Using c As New SqlCommand("IF @tube IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblLabTubeType WHERE IDNumber=@tube AND Del=0) THROW 51000,'Tube type is unavailable.',1; UPDATE dbo.TblLabResultTemplate SET TubeTypeID=@tube,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@template AND ISNULL(Del,0)=0 AND ISNULL(TubeTypeID,0)<>ISNULL(@tube,0)", connection)
                c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@tube", SqlDbType.BigInt).Value = If(tubeTypeId > 0, CType(tubeTypeId, Object), CType(DBNull.Value, Object)) : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Global template footer note printed on every Lab report that uses this
    ' template. Optional short text printed beneath reports of this template.
    Public Shared Sub SetTemplatePrintNote(cs As String, templateId As Long, note As String, user As Long)
        DemandAdmin(user)
        SetTemplatePrintNoteCore(cs, templateId, note, user)
    End Sub
    ''' <summary>
    ''' Same as SetTemplatePrintNote without the admin check. The note is trimmed, Nothing becomes
    ''' empty, and anything over 300 characters is rejected before connecting.
    ''' </summary>
    Friend Shared Sub SetTemplatePrintNoteCore(cs As String, templateId As Long, note As String, user As Long)
        If templateId <= 0 Then Throw New ArgumentException("اختر القالب أولًا.")
        Dim text = If(note, "").Trim() : If text.Length > 300 Then Throw New ArgumentException("سطر الطباعة بحد أقصى 300 حرف.")
        Using connection = OpenReady(cs)
            ' The UPDATE goes through sp_executesql so it is compiled only after the column check;
            ' a direct statement naming PrintNote would fail compilation where the column is
            ' missing. NULLIF stores an empty note as NULL, and the final predicate skips
            ' unchanged notes, so the Edit stamps move only on a real change.
            Using c As New SqlCommand("IF COL_LENGTH(N'dbo.TblLabResultTemplate',N'PrintNote') IS NULL THROW 51000,'Template print note column is unavailable.',1; EXEC sys.sp_executesql N'UPDATE dbo.TblLabResultTemplate SET PrintNote=NULLIF(@note,N''''),EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@template AND ISNULL(Del,0)=0 AND ISNULL(PrintNote,N'''')<>ISNULL(@note,N'''')',N'@template bigint,@note nvarchar(300),@user bigint',@template=@template,@note=@note,@user=@user", connection)
                c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
                c.Parameters.Add("@note", SqlDbType.NVarChar, 300).Value = text
                c.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                c.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' ExpectedText shows the first general row, one with every qualifier NULL. ReferenceCount
    ''' counts all live rows, including adult or sex-specific ones that the ExpectedText column
    ''' leaves out.
    ''' </summary>
    Public Shared Function ReadFields(cs As String, templateId As Long, user As Long) As DataTable
        DemandAdmin(user) : Using connection = OpenReady(cs)
        Return Table(connection, "SELECT f.IDNumber TemplateFieldID,f.FieldKey,f.FieldLabel,f.FieldKind,ISNULL(f.UnitLabel,N'') UnitLabel,ISNULL(f.GroupName,N'') GroupName,f.DisplayOrder,f.IsRequired,ISNULL(f.ConfigOptions,N'') ConfigOptions,ISNULL((SELECT TOP(1) r.ExpectedText FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0 AND r.Sex IS NULL AND r.AgeFrom IS NULL AND r.AgeTo IS NULL AND r.Method IS NULL AND r.UnitLabel IS NULL ORDER BY r.IDNumber),N'') ExpectedText , (SELECT COUNT(*) FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0) ReferenceCount FROM dbo.TblLabResultTemplateField f WHERE f.TemplateID=@id AND ISNULL(f.Del,0)=0 ORDER BY f.DisplayOrder,f.IDNumber", templateId)
        End Using
    End Function
    ' Active device codes that report into the given template field; used to
    ' warn before retyping the field in a revision.
    Public Shared Function CountFieldDeviceCodes(cs As String, fieldId As Long, user As Long) As Integer
        DemandAdmin(user)
        If fieldId <= 0 Then Return 0
        Using connection = OpenReady(cs)
            Using c As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabDeviceCodeMap',N'U') IS NULL THEN 0 ELSE 1 END", connection)
                If Convert.ToInt32(c.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return 0
            End Using
            Using c As New SqlCommand("SELECT COUNT(DISTINCT c.DeviceCode) FROM dbo.TblLabDeviceCodeMap c WHERE c.TemplateFieldID=@id AND c.Del=0", connection)
                c.Parameters.Add("@id", SqlDbType.BigInt).Value = fieldId
                Return Convert.ToInt32(c.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function
    ' Read-only reference-range listing for one field of a template.
    Public Shared Function ReadReferenceRanges(cs As String, templateId As Long, fieldKey As String, user As Long) As DataTable
        DemandAdmin(user)
        ' Needs a template and a non-blank field key; the key is trimmed before binding.
        If templateId <= 0 OrElse String.IsNullOrWhiteSpace(fieldKey) Then Throw New ArgumentException("حدد قالباً وحقل نتيجة لعرض مجالاته المرجعية.")
        Using connection = OpenReady(cs)
            ' Rows come back in insertion order (IDNumber) with their qualifiers, including adult
            ' rows that ReadFields hides.
            Using c As New SqlCommand("SELECT r.Sex,r.AgeFrom,r.AgeTo,r.Method,r.UnitLabel,r.ExpectedText FROM dbo.TblLabReferenceRange r JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=r.TemplateFieldID WHERE f.TemplateID=@id AND f.FieldKey=@key AND ISNULL(f.Del,0)=0 AND ISNULL(r.Del,0)=0 ORDER BY r.IDNumber", connection)
                c.Parameters.Add("@id", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = fieldKey.Trim()
                Return MedicalServiceExecutionService.Table(c)
            End Using
        End Using
    End Function
    Public Shared Function ReadServices(cs As String, user As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            ' Lists every non-deleted lab-type item (ItemType=1) with its live template mapping,
            ' report group and tube. Ordering and group expressions come from
            ' LabServiceOrderService.
            Dim services = Table(connection, "SELECT i.ItemID,i.ItemName,CONCAT(ISNULL(i.ItemSecondName,N''),N' ',ISNULL(i.ItemNote,N'')) OldName,ISNULL(i.ItemCode,N'') ItemCode,ISNULL(i.ExamNo,0) ExamNo,i.EiadaNo,ISNULL(c.EiadaName,N'') EiadaName,ISNULL(m.TemplateID,0) TemplateID,ISNULL(t.TemplateTitle,N'') TemplateTitle,ISNULL(STUFF((SELECT N' '+f.FieldLabel FROM dbo.TblLabResultTemplateField f WHERE f.TemplateID=m.TemplateID AND ISNULL(f.Del,0)=0 ORDER BY f.DisplayOrder FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,1,N''),N'') FieldNames," & LabServiceOrderService.OrderExpression("i.ItemID") & " DisplayOrder,ISNULL(g.GroupName,N'') ReportGroupName," & LabServiceOrderService.GroupOrderExpression("i.ItemID") & " ReportGroupOrder,ISNULL(tt.TubeName,N'') TubeName FROM dbo.TblItem i JOIN dbo.TblEiada c ON c.EiadaNo=i.EiadaNo LEFT JOIN dbo.TblLabServiceTemplateMap m ON m.ItemID=i.ItemID AND m.Del=0 LEFT JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID LEFT JOIN dbo.TblLabServiceReportGroup rg ON rg.ItemID=i.ItemID LEFT JOIN dbo.TblLabReportGroup g ON g.IDNumber=rg.GroupID AND g.Del=0 LEFT JOIN dbo.TblLabTubeType tt ON tt.IDNumber=t.TubeTypeID AND tt.Del=0 WHERE i.ItemType=1 AND ISNULL(i.Del,0)=0 AND ISNULL(c.Del,0)=0 ORDER BY c.EiadaName," & LabServiceOrderService.SortExpression("i.ItemID") & ",i.ItemName,i.ItemID")
            ' Clone copies only the schema; rows are added back after the department check. A
            ' missing LabClinicCheck delegate fails the call instead of returning an unfiltered
            ' list.
            Dim result = services.Clone(), labClinicCheck = MedicalServiceExecutionService.LabClinicCheck : If labClinicCheck Is Nothing Then Throw New InvalidOperationException("تعذر تحديد أقسام المختبر المعتمدة.")
            Dim departmentAccess As New Dictionary(Of Long, Boolean)
            For Each row As DataRow In services.Rows
                Dim departmentId = Convert.ToInt64(row("EiadaNo"), CultureInfo.InvariantCulture), allowed As Boolean
                ' Each department id is checked through the delegate once and the answer is
                ' cached, so many services in one department cost one check.
                If Not departmentAccess.TryGetValue(departmentId, allowed) Then allowed = labClinicCheck(departmentId) : departmentAccess.Add(departmentId, allowed)
                If allowed Then result.ImportRow(row)
            Next
            Return result
        End Using
    End Function
    ''' <summary>
    ''' Only the two blood-count source keys get text here. TryCast yields Nothing for no row or
    ''' DBNull, and Nothing compared with a string acts as empty, so unmapped templates return an
    ''' empty string.
    ''' </summary>
    Public Shared Function SuggestedAdultReference(cs As String, templateId As Long, fieldKey As String, user As Long) As String
        DemandAdmin(user)
        Using connection = OpenReady(cs), c As New SqlCommand("SELECT SourceKey FROM dbo.TblHospitalTemplateMap WHERE TemplateKey=@package AND EntityType=N'LabTemplate' AND TargetID=@template AND ISNULL(Del,0)=0", connection)
            c.Parameters.Add("@package", SqlDbType.NVarChar, 80).Value = "LabDefaults2026-09" : c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
            Dim sourceKey = TryCast(c.ExecuteScalar(), String)
            If sourceKey <> "lab-r0009-v0-lab" AndAlso sourceKey <> "lab-r0317-v0-lab" Then Return String.Empty
        End Using
        ' This text is written differently from Suggestion's entries for the same keys (cell units
        ' inside the text), and other field keys return an empty string.
        Select Case fieldKey
            Case "WBC" : Return "4,500-11,000 cells/mcL"
            Case "MCV" : Return "80-100 fL"
            Case "MCH" : Return "27-32 pg/cell"
            Case "MCHC" : Return "32-36 g/dL"
            Case Else : Return String.Empty
        End Select
    End Function
    ' Approve one audited adult default for an otherwise unreferenced field.
    ' The method is intentionally omitted so approved defaults remain adult and
    ' method neutral; the field's own unit is stored with the reference.
    Public Shared Sub ApproveAdultReference(cs As String, templateId As Long, fieldKey As String, expectedText As String, user As Long)
        ' Field key and expected text must be non-blank, and the trimmed text is limited to 500
        ' characters to match the parameter size.
        DemandAdmin(user) : If templateId <= 0 OrElse String.IsNullOrWhiteSpace(fieldKey) OrElse String.IsNullOrWhiteSpace(expectedText) OrElse expectedText.Trim().Length > 500 Then Throw New ArgumentException("حدد الحقل والمجال المرجعي المعتمد، بحد أقصى 500 حرف.")
        Using connection = OpenReady(cs), tx = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
            Try
                Dim fieldId As Long, unitText = ""
                ' The field row is locked and must belong to an active, non-deleted template; its
                ' own unit, or "" when NULL, is carried to the inserted row.
                Using c As New SqlCommand("SELECT f.IDNumber,ISNULL(f.UnitLabel,N'') FROM dbo.TblLabResultTemplateField f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblLabResultTemplate t ON t.IDNumber=f.TemplateID WHERE f.TemplateID=@template AND f.FieldKey=@key AND ISNULL(f.Del,0)=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1", connection, tx)
                    c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = fieldKey
                    Using r = c.ExecuteReader()
                        If Not r.Read() Then Throw New InvalidOperationException("الحقل غير موجود في القالب النشط.")
                        fieldId = r.GetInt64(0) : unitText = r.GetString(1)
                    End Using
                End Using
                ' A field that already carries a reference range is changed
                ' through a new template revision, never edited in place from
                ' this screen.
                Using c As New SqlCommand("SELECT COUNT(*) FROM dbo.TblLabReferenceRange WITH(UPDLOCK,HOLDLOCK) WHERE TemplateFieldID=@field AND ISNULL(Del,0)=0", connection, tx)
                    c.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId
                    If Convert.ToInt32(c.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("هذا الحقل له مجال مرجعي منشور؛ لا يُستبدل من هذه الشاشة. أنشئ قالباً جديداً عند تغيير الطريقة أو الجهاز.")
                End Using
                ' Same row shape as the generic insert in
                ' ApproveReferenceSuggestionsInTransaction: AgeFrom 18, the field's own unit or
                ' NULL, and the trimmed text.
                Using c As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,AgeFrom,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) VALUES(@field,18,@unit,@expected,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                    c.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId : c.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = If(unitText.Length = 0, CType(DBNull.Value, Object), CType(unitText, Object)) : c.Parameters.Add("@expected", SqlDbType.NVarChar, 500).Value = expectedText.Trim() : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.ExecuteNonQuery()
                End Using : tx.Commit()
            Catch : tx.Rollback() : Throw : End Try
        End Using
    End Sub

    ' Owner-admin template editor. Creating a template inserts the template
    ' header plus its fields/reference ranges; any revision is a new template
    ' that replaces the service's current mapping.
    Public Shared Function CreateTemplate(cs As String, name As String, title As String, kind As String, fields As DataTable, user As Long) As Long
        DemandAdmin(user)
        Return CreateTemplateCore(cs, name, title, kind, fields, user)
    End Function
    Public Shared Function CreateAndMapTemplate(cs As String, itemId As Long, name As String, title As String, kind As String, fields As DataTable, user As Long) As Long
        DemandAdmin(user) : If itemId <= 0 Then Throw New ArgumentException("اختر خدمة المختبر قبل الحفظ.")
        ' The device note is discarded because a new template without a source migrates no device
        ' codes.
        Dim notice As String = Nothing : Return CreateAndMapCore(cs, name, title, kind, fields, user, itemId, 0, notice)
    End Function
    Public Shared Function ReviseAndMapTemplate(cs As String, itemId As Long, sourceTemplateId As Long, name As String, title As String, kind As String, fields As DataTable, user As Long) As Long
        ' Convenience overload that drops the device note.
        Dim notice As String = Nothing : Return ReviseAndMapTemplate(cs, itemId, sourceTemplateId, name, title, kind, fields, user, notice)
    End Function
    ''' <summary>
    ''' deviceNote receives the message about migrated and retired device codes, or an empty string
    ''' when none moved.
    ''' </summary>
    Public Shared Function ReviseAndMapTemplate(cs As String, itemId As Long, sourceTemplateId As Long, name As String, title As String, kind As String, fields As DataTable, user As Long, ByRef deviceNote As String) As Long
        DemandAdmin(user) : If itemId <= 0 OrElse sourceTemplateId <= 0 Then Throw New ArgumentException("اختر خدمة وقالبها الحاليين.")
        Return CreateAndMapCore(cs, name, title, kind, fields, user, itemId, sourceTemplateId, deviceNote)
    End Function
    Private Shared Function CreateTemplateCore(cs As String, name As String, title As String, kind As String, fields As DataTable, user As Long) As Long
        Dim notice As String = Nothing : Return CreateAndMapCore(cs, name, title, kind, fields, user, 0, 0, notice)
    End Function
    ''' <summary>
    ''' All input validation happens before a connection is opened. Inside one transaction the order
    ''' is: check the source mapping, insert the header, copy the print note, insert fields with
    ''' their ranges and device codes, remap the service, then retire source device codes.
    ''' Retirement has to run after the remap, because it depends on the source template no longer
    ''' being mapped.
    ''' </summary>
    Private Shared Function CreateAndMapCore(cs As String, name As String, title As String, kind As String, fields As DataTable, user As Long, itemId As Long, sourceTemplateId As Long, ByRef deviceNote As String) As Long
        deviceNote = String.Empty
        If String.IsNullOrWhiteSpace(name) OrElse name.Trim().Length > 200 OrElse String.IsNullOrWhiteSpace(title) OrElse title.Trim().Length > 200 Then Throw New ArgumentException("أدخل اسم القالب وعنوان التقرير بحد أقصى 200 حرف.")
        Dim allowedKinds = New String() {"SingleField", "Panel", "UrineStool", "ChemistrySerology", "Narrative", "HealthCertificate", "BloodTransfusion"}
        If Not allowedKinds.Contains(kind) Then Throw New ArgumentException("نوع قالب المختبر غير معروف.")
        ' DataRows marked Deleted are skipped here and in the loops below, because reading their
        ' values would throw.
        Dim fieldCount = If(fields Is Nothing, 0, fields.Rows.Cast(Of DataRow)().Count(Function(row) row.RowState <> DataRowState.Deleted))
        If fieldCount = 0 OrElse fieldCount > 200 Then Throw New ArgumentException("أضف حقلاً واحداً على الأقل إلى القالب، وبحد أقصى 200 حقل.")
        Dim keys As New HashSet(Of String)(StringComparer.Ordinal)
        For Each row As DataRow In fields.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim key = Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture).Trim(), label = Convert.ToString(row("FieldLabel"), CultureInfo.CurrentCulture).Trim(), fieldKind = Convert.ToString(row("FieldKind"), CultureInfo.InvariantCulture).Trim()
            Dim fieldKinds = New String() {"Numeric", "Qualitative", "Narrative", "DateText", "LabelText"}
            ' A key must start with a letter and have at most 50 characters, which matches the
            ' NVarChar(50) column. Duplicates are detected case-sensitively here, so "wbc" and
            ' "WBC" may coexist, unlike in AppendFieldInTransaction.
            If Not Regex.IsMatch(key, "^[A-Za-z][A-Za-z0-9_]{0,49}$") OrElse Not keys.Add(key) OrElse label.Length = 0 OrElse label.Length > 200 OrElse Not fieldKinds.Contains(fieldKind) Then Throw New ArgumentException("أدخل اسم الحقل ونوعه بشكل صحيح: " & If(label.Length = 0, key, label))
            ' The limits match the parameter sizes used for the inserts (50, 200 and 500).
            If Convert.ToString(row("UnitLabel"), CultureInfo.CurrentCulture).Length > 50 OrElse Convert.ToString(row("GroupName"), CultureInfo.CurrentCulture).Length > 200 OrElse Convert.ToString(row("ExpectedText"), CultureInfo.CurrentCulture).Length > 500 Then Throw New ArgumentException("وحدة القياس أو المجموعة أو النص المرجعي أطول من المسموح.")
        Next
        If keys.Count = 0 Then Throw New ArgumentException("لا توجد حقول صالحة للقالب.")
        Using connection = OpenReady(cs), tx = connection.BeginTransaction()
            If sourceTemplateId > 0 Then
                ' For a revision, the source template must still be the item's live mapping, with
                ' exactly one row under lock. Otherwise another session changed it, and the caller
                ' is told to reload.
                Using exists As New SqlCommand("SELECT COUNT(*) FROM dbo.TblLabServiceTemplateMap WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND TemplateID=@template AND Del=0", connection, tx)
                    exists.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId : exists.Parameters.Add("@template", SqlDbType.BigInt).Value = sourceTemplateId
                    If Convert.ToInt32(exists.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New System.Data.DBConcurrencyException("تغير قالب الخدمة أثناء التعديل؛ أعد تحميلها.")
                End Using
            End If
            Dim templateId As Long
            ' The tube type is inherited from the source template through the subquery. With
            ' source id 0 no row matches, so the tube stays NULL. The new template starts active.
            Using c As New SqlCommand("INSERT dbo.TblLabResultTemplate(TemplateName,TemplateKind,TemplateTitle,IsActive,TubeTypeID,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@name,@kind,@title,1,(SELECT TOP(1) TubeTypeID FROM dbo.TblLabResultTemplate WHERE IDNumber=@source),@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                c.Parameters.Add("@name", SqlDbType.NVarChar, 200).Value = name.Trim() : c.Parameters.Add("@kind", SqlDbType.NVarChar, 30).Value = kind : c.Parameters.Add("@title", SqlDbType.NVarChar, 200).Value = title.Trim() : c.Parameters.Add("@source", SqlDbType.BigInt).Value = sourceTemplateId : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : templateId = Convert.ToInt64(c.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
            ' Report footer note is template-level and inherited by every service
            ' revision that reuses this template.
            If sourceTemplateId > 0 Then
                ' The print note is copied through sp_executesql only when the column exists, for
                ' the same compile-time reason as in SetTemplatePrintNoteCore.
                Using c As New SqlCommand("IF COL_LENGTH(N'dbo.TblLabResultTemplate',N'PrintNote') IS NOT NULL EXEC sys.sp_executesql N'UPDATE n SET PrintNote=o.PrintNote FROM dbo.TblLabResultTemplate n JOIN dbo.TblLabResultTemplate o ON o.IDNumber=@source WHERE n.IDNumber=@new',N'@source bigint,@new bigint',@source=@source,@new=@new", connection, tx)
                    c.Parameters.Add("@source", SqlDbType.BigInt).Value = sourceTemplateId : c.Parameters.Add("@new", SqlDbType.BigInt).Value = templateId : c.ExecuteNonQuery()
                End Using
            End If
            Dim hasDeviceCodes As Boolean
            Using c As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabDeviceCodeMap',N'U') IS NULL THEN 0 ELSE 1 END", connection, tx)
                ' Device codes are handled only for revisions, and only when the mapping table
                ' exists.
                hasDeviceCodes = sourceTemplateId > 0 AndAlso Convert.ToInt32(c.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
            Dim migratedDeviceCodes = 0
            For Each row As DataRow In fields.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim newFieldId As Long
                ' FieldUnitValue supplies "1" for a numeric field with a blank unit, so the stored
                ' unit can differ from the row's raw UnitLabel.
                Using c As New SqlCommand("INSERT dbo.TblLabResultTemplateField(TemplateID,FieldKey,FieldLabel,FieldKind,UnitLabel,GroupName,DisplayOrder,IsRequired,ConfigOptions,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@template,@key,@label,@kind,@unit,@group,@order,@required,@options,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                    c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture).Trim() : c.Parameters.Add("@label", SqlDbType.NVarChar, 200).Value = Convert.ToString(row("FieldLabel"), CultureInfo.CurrentCulture).Trim() : c.Parameters.Add("@kind", SqlDbType.NVarChar, 20).Value = Convert.ToString(row("FieldKind"), CultureInfo.InvariantCulture).Trim() : c.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = FieldUnitValue(row) : c.Parameters.Add("@group", SqlDbType.NVarChar, 200).Value = NullIfBlank(row("GroupName")) : c.Parameters.Add("@order", SqlDbType.Int).Value = Convert.ToInt32(row("DisplayOrder"), CultureInfo.InvariantCulture) : c.Parameters.Add("@required", SqlDbType.Bit).Value = Convert.ToBoolean(row("IsRequired"), CultureInfo.InvariantCulture) : c.Parameters.Add("@options", SqlDbType.NVarChar, -1).Value = NullIfBlank(row("ConfigOptions")) : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : newFieldId = Convert.ToInt64(c.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
                Dim expectedValue As Object = NullIfBlank(row("ExpectedText"))
                ' A positive TemplateFieldID marks a field carried over from the source template.
                ' Tables without that column, or rows where it is NULL or 0, are treated as new
                ' fields.
                If sourceTemplateId > 0 AndAlso fields.Columns.Contains("TemplateFieldID") AndAlso Not row.IsNull("TemplateFieldID") AndAlso Convert.ToInt64(row("TemplateFieldID"), CultureInfo.InvariantCulture) > 0 Then
                    Dim oldFieldId = Convert.ToInt64(row("TemplateFieldID"), CultureInfo.InvariantCulture)
                    ' The old field must still belong to the source template and be undeleted. Its
                    ' general expected text is read the same way ReadFields shows it.
                    Using source As New SqlCommand("SELECT FieldKey,FieldKind,ISNULL(UnitLabel,N'') UnitLabel,ISNULL((SELECT TOP(1) r.ExpectedText FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0 AND r.Sex IS NULL AND r.AgeFrom IS NULL AND r.AgeTo IS NULL AND r.Method IS NULL AND r.UnitLabel IS NULL ORDER BY r.IDNumber),N'') ExpectedText FROM dbo.TblLabResultTemplateField f WHERE f.IDNumber=@field AND f.TemplateID=@template AND ISNULL(f.Del,0)=0", connection, tx)
                        source.Parameters.Add("@field", SqlDbType.BigInt).Value = oldFieldId : source.Parameters.Add("@template", SqlDbType.BigInt).Value = sourceTemplateId
                        Dim sourceField = MedicalServiceExecutionService.Table(source)
                        If sourceField.Rows.Count <> 1 Then Throw New System.Data.DBConcurrencyException("تغير حقل القالب أثناء التعديل.")
                        Dim previous = sourceField.Rows(0)
                        ' Device codes move when the kind is unchanged, the units are equivalent
                        ' per SameFieldUnit, and a unitless field's scale did not flip per
                        ' UnitlessScaleChanged. The NOT EXISTS stops the same instrument and code
                        ' from being mapped twice to the new field.
                        If hasDeviceCodes AndAlso String.Equals(Convert.ToString(previous("FieldKind"), CultureInfo.InvariantCulture), Convert.ToString(row("FieldKind"), CultureInfo.InvariantCulture).Trim(), StringComparison.Ordinal) AndAlso SameFieldUnit(Convert.ToString(previous("UnitLabel"), CultureInfo.InvariantCulture), Convert.ToString(FieldUnitValue(row), CultureInfo.InvariantCulture)) AndAlso Not UnitlessScaleChanged(Convert.ToString(previous("UnitLabel"), CultureInfo.InvariantCulture), Convert.ToString(previous("ExpectedText"), CultureInfo.CurrentCulture), Convert.ToString(row("ExpectedText"), CultureInfo.CurrentCulture)) Then
                            Using map As New SqlCommand("INSERT dbo.TblLabDeviceCodeMap(InstrumentID,DeviceCode,DeviceName,TemplateFieldID,DeviceUnit,UnitFactor,DecimalPlaces,IsActive,LastSeenAt,SaveUser,SaveDate,SaveTime,Del) SELECT c.InstrumentID,c.DeviceCode,c.DeviceName,@new,c.DeviceUnit,c.UnitFactor,c.DecimalPlaces,c.IsActive,c.LastSeenAt,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblLabDeviceCodeMap c WHERE c.TemplateFieldID=@old AND c.Del=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceCodeMap x WHERE x.InstrumentID=c.InstrumentID AND x.DeviceCode=c.DeviceCode AND x.TemplateFieldID=@new AND x.Del=0)", connection, tx)
                                map.Parameters.Add("@new", SqlDbType.BigInt).Value = newFieldId : map.Parameters.Add("@old", SqlDbType.BigInt).Value = oldFieldId : map.Parameters.Add("@user", SqlDbType.BigInt).Value = user : migratedDeviceCodes += map.ExecuteNonQuery()
                            End Using
                        End If
                        ' Ranges are copied only when key, kind and the raw UnitLabel text all
                        ' match exactly. Unlike the device-code check, this does not treat blank
                        ' and "1" as the same unit.
                        If String.Equals(Convert.ToString(previous("FieldKey"), CultureInfo.InvariantCulture), Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture), StringComparison.Ordinal) AndAlso String.Equals(Convert.ToString(previous("FieldKind"), CultureInfo.InvariantCulture), Convert.ToString(row("FieldKind"), CultureInfo.InvariantCulture), StringComparison.Ordinal) AndAlso String.Equals(Convert.ToString(previous("UnitLabel"), CultureInfo.InvariantCulture), Convert.ToString(row("UnitLabel"), CultureInfo.InvariantCulture), StringComparison.Ordinal) Then
                            ' Unchanged general text copies every range and skips the insert
                            ' below. Changed text copies only qualified rows and falls through.
                            ' Example: old general "70-105" plus a male row, edited to "70-110":
                            ' the male row is copied and a new general "70-110" row is inserted.
                            Dim copyAll = String.Equals(Convert.ToString(previous("ExpectedText"), CultureInfo.InvariantCulture), Convert.ToString(row("ExpectedText"), CultureInfo.InvariantCulture), StringComparison.Ordinal)
                            Using copy As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,Sex,AgeFrom,AgeTo,Method,UnitLabel,ExpectedText,SaveUser,SaveDate,SaveTime,Del) SELECT @new,Sex,AgeFrom,AgeTo,Method,UnitLabel,ExpectedText,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblLabReferenceRange WHERE TemplateFieldID=@old AND ISNULL(Del,0)=0 AND (@all=1 OR NOT (Sex IS NULL AND AgeFrom IS NULL AND AgeTo IS NULL AND Method IS NULL AND UnitLabel IS NULL))", connection, tx)
                                copy.Parameters.Add("@new", SqlDbType.BigInt).Value = newFieldId : copy.Parameters.Add("@old", SqlDbType.BigInt).Value = oldFieldId : copy.Parameters.Add("@user", SqlDbType.BigInt).Value = user : copy.Parameters.Add("@all", SqlDbType.Bit).Value = copyAll : copy.ExecuteNonQuery()
                            End Using
                            If copyAll Then Continue For
                        End If
                    End Using
                End If
                ' The new general row carries only ExpectedText with every qualifier NULL, which
                ' is the row ReadFields shows.
                If expectedValue IsNot DBNull.Value Then
                    Using c As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,ExpectedText,SaveUser,SaveDate,SaveTime,Del) VALUES(@field,@expected,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                        c.Parameters.Add("@field", SqlDbType.BigInt).Value = newFieldId : c.Parameters.Add("@expected", SqlDbType.NVarChar, 500).Value = expectedValue : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.ExecuteNonQuery()
                    End Using
                End If
            Next
            If itemId > 0 Then
                ' The item row is locked and must be a live lab-type item in a department accepted
                ' by LabClinicCheck, the same checks SetMappingCore makes.
                Using c As New SqlCommand("SELECT EiadaNo,ItemType,ISNULL(Del,0) Del FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item", connection, tx)
                    c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                    Dim item = MedicalServiceExecutionService.Table(c)
                    If item.Rows.Count <> 1 OrElse Convert.ToInt32(item.Rows(0)("ItemType"), CultureInfo.InvariantCulture) <> 1 OrElse Convert.ToInt32(item.Rows(0)("Del"), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("خدمة المختبر غير متاحة.")
                    Dim labClinicCheck = MedicalServiceExecutionService.LabClinicCheck : If labClinicCheck Is Nothing OrElse Not labClinicCheck(Convert.ToInt64(item.Rows(0)("EiadaNo"), CultureInfo.InvariantCulture)) Then Throw New InvalidOperationException("الخدمة ليست ضمن قسم مختبر.")
                End Using
                ' Earlier mappings are soft-deleted and stay as history, so ReadTemplatesCore then
                ' reports the source template as a previous version.
                Using c As New SqlCommand("UPDATE dbo.TblLabServiceTemplateMap SET Del=1,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item AND Del=0", connection, tx)
                    c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId : c.ExecuteNonQuery()
                End Using
                Using c As New SqlCommand("INSERT dbo.TblLabServiceTemplateMap(ItemID,TemplateID,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@template,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                    c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId : c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.ExecuteNonQuery()
                End Using
            End If
            If hasDeviceCodes Then
                Dim retiredDeviceCodes = 0
                ' Counts the source template's live codes that have no twin on the new template,
                ' meaning their field was dropped or changed kind, unit or scale and must be
                ' relinked by hand.
                Using c As New SqlCommand("SELECT COUNT(*) FROM dbo.TblLabDeviceCodeMap c JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=c.TemplateFieldID WHERE f.TemplateID=@source AND c.Del=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceCodeMap n JOIN dbo.TblLabResultTemplateField nf ON nf.IDNumber=n.TemplateFieldID WHERE nf.TemplateID=@new AND n.InstrumentID=c.InstrumentID AND n.DeviceCode=c.DeviceCode AND n.Del=0)", connection, tx)
                    c.Parameters.Add("@source", SqlDbType.BigInt).Value = sourceTemplateId : c.Parameters.Add("@new", SqlDbType.BigInt).Value = templateId : retiredDeviceCodes = Convert.ToInt32(c.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
                ' Source codes are retired only when the source template has no live mapping left
                ' and a twin already exists on the new template. The rows are soft-deleted with
                ' Delete stamps.
                Using c As New SqlCommand("UPDATE c SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) FROM dbo.TblLabDeviceCodeMap c JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=c.TemplateFieldID WHERE f.TemplateID=@source AND c.Del=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=@source AND m.Del=0) AND EXISTS(SELECT 1 FROM dbo.TblLabDeviceCodeMap n JOIN dbo.TblLabResultTemplateField nf ON nf.IDNumber=n.TemplateFieldID WHERE nf.TemplateID=@new AND n.InstrumentID=c.InstrumentID AND n.DeviceCode=c.DeviceCode AND n.Del=0)", connection, tx)
                    c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.Parameters.Add("@source", SqlDbType.BigInt).Value = sourceTemplateId : c.Parameters.Add("@new", SqlDbType.BigInt).Value = templateId : c.ExecuteNonQuery()
                End Using
                ' The message is built only when codes moved or still need relinking; otherwise
                ' deviceNote stays empty.
                If migratedDeviceCodes > 0 OrElse retiredDeviceCodes > 0 Then deviceNote = "انتقل ربط " & migratedDeviceCodes.ToString(CultureInfo.CurrentCulture) & " كود جهاز إلى النسخة الجديدة" & If(retiredDeviceCodes > 0, "؛ " & retiredDeviceCodes.ToString(CultureInfo.CurrentCulture) & " كود يحتاج إعادة ربط (حقله حُذف أو تغيّر نوعه أو وحدته) من «أكواد الجهاز» أو «ربط تلقائي».", ".")
            End If
            ' Any exception before this point leaves the transaction uncommitted, and disposing it
            ' rolls back every insert above.
            tx.Commit() : Return templateId
        End Using
    End Function
    ''' <summary>
    ''' A blank numeric unit becomes "1"; blank units of other kinds become DBNull. Example: Numeric
    ''' with "" gives "1", Qualitative with "" gives DBNull.
    ''' </summary>
    Private Shared Function FieldUnitValue(row As DataRow) As Object
        Dim unit = NullIfBlank(row("UnitLabel"))
        If unit Is DBNull.Value AndAlso String.Equals(Convert.ToString(row("FieldKind"), CultureInfo.InvariantCulture).Trim(), "Numeric", StringComparison.Ordinal) Then Return "1"
        Return unit
    End Function
    ''' <summary>
    ''' Trimmed ordinal comparison in which blank and "1" count as the same unit. Example: ("", "1")
    ''' is True, while ("mg/dL", "mg/dl") is False.
    ''' </summary>
    Private Shared Function SameFieldUnit(first As String, second As String) As Boolean
        Dim left = If(first, "").Trim(), right = If(second, "").Trim()
        If String.Equals(left, right, StringComparison.Ordinal) Then Return True
        Return (left.Length = 0 OrElse left = "1") AndAlso (right.Length = 0 OrElse right = "1")
    End Function
    ''' <summary>
    ''' Only unitless fields (blank or "1") whose text changed are examined; AndAlso binds before
    ''' OrElse on the first line. Unparsable text or a missing upper bound counts as changed.
    ''' Otherwise the scale changed when exactly one upper bound exceeds 1: "0.9-1.1" to "90-110"
    ''' gives False (both above 1), while "0.2-0.8" to "20-80" gives True.
    ''' </summary>
    Private Shared Function UnitlessScaleChanged(unit As String, oldExpected As String, newExpected As String) As Boolean
        Dim fieldUnit = If(unit, "").Trim()
        If fieldUnit.Length > 0 AndAlso fieldUnit <> "1" OrElse String.Equals(If(oldExpected, "").Trim(), If(newExpected, "").Trim(), StringComparison.Ordinal) Then Return False
        Dim oldLower As Decimal?, oldUpper As Decimal?, newLower As Decimal?, newUpper As Decimal?
        If Not LabResultService.ParseReferenceBounds(oldExpected, oldLower, oldUpper) OrElse Not oldUpper.HasValue Then Return True
        If Not LabResultService.ParseReferenceBounds(newExpected, newLower, newUpper) OrElse Not newUpper.HasValue Then Return True
        Return (oldUpper.Value > 1D) <> (newUpper.Value > 1D)
    End Function
    ''' <summary>
    ''' Nothing, DBNull and whitespace-only values become DBNull; any other value is converted with
    ''' the current culture and trimmed.
    ''' </summary>
    Private Shared Function NullIfBlank(value As Object) As Object
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return DBNull.Value
        Dim text = Convert.ToString(value, CultureInfo.CurrentCulture).Trim() : Return If(text.Length = 0, CType(DBNull.Value, Object), CType(text, Object))
    End Function
    ' Append (or single-add) a field to an existing template. A template is an
    ' append-only history: no field is ever updated or deleted here.
    Public Shared Function AppendField(cs As String, templateId As Long, fieldKey As String, label As String, kind As String, unit As String, options As String, group As String, expected As String, user As Long) As Long
        DemandAdmin(user)
        Return AppendFieldCore(cs, templateId, fieldKey, label, kind, unit, options, group, expected, user)
    End Function
    ''' <summary>
    ''' Wraps AppendFieldInTransaction in its own default-isolation transaction. An exception skips
    ''' Commit, and disposal rolls the transaction back.
    ''' </summary>
    Friend Shared Function AppendFieldCore(cs As String, templateId As Long, fieldKey As String, label As String, kind As String, unit As String, options As String, group As String, expected As String, user As Long) As Long
        Using connection = OpenReady(cs)
            Using tx = connection.BeginTransaction()
                Dim id = AppendFieldInTransaction(connection, tx, templateId, fieldKey, label, kind, unit, options, group, expected, user)
                tx.Commit() : Return id
            End Using
        End Using
    End Function
    Friend Shared Function AppendFieldInTransaction(connection As SqlConnection, tx As SqlTransaction, templateId As Long, fieldKey As String, label As String, kind As String, unit As String, options As String, group As String, expected As String, user As Long) As Long
        If templateId <= 0 Then Throw New ArgumentException("اختر القالب الذي يُضاف إليه الحقل.")
        Dim name = (If(label, "")).Trim()
        If name.Length = 0 OrElse name.Length > 200 Then Throw New ArgumentException("اكتب اسم الحقل (حتى 200 حرف).")
        ' A blank kind defaults to Numeric. LabelText, accepted by CreateAndMapCore, is not
        ' accepted here.
        Dim fieldKind = If(String.IsNullOrWhiteSpace(kind), "Numeric", kind.Trim())
        If Not (New String() {"Numeric", "Qualitative", "Narrative", "DateText"}).Contains(fieldKind) Then Throw New ArgumentException("نوع الحقل غير معروف.")
        ' A blank numeric unit becomes "1" before the length check, matching FieldUnitValue.
        If fieldKind = "Numeric" AndAlso String.IsNullOrWhiteSpace(unit) Then unit = "1"
        If (If(unit, "")).Trim().Length > 50 OrElse (If(group, "")).Trim().Length > 200 OrElse (If(expected, "")).Trim().Length > 500 Then Throw New ArgumentException("وحدة القياس أو المجموعة أو النص المرجعي أطول من المسموح.")
        Dim key = (If(fieldKey, "")).Trim()
        ' Without a key, one is derived from the label: runs of non-ASCII-alphanumerics become
        ' "_", which is then trimmed and the result uppercased. Example: "Free T4 (ng/dL)" becomes
        ' "FREE_T4_NG_DL". A label with no ASCII letters or digits gives "", which the next line
        ' turns into "F_".
        If key.Length = 0 Then key = Regex.Replace(name, "[^A-Za-z0-9]+", "_").Trim("_"c).ToUpperInvariant()
        ' A key that is empty or starts with a non-letter gets an "F_" prefix, so "25OH" becomes
        ' "F_25OH".
        If key.Length = 0 OrElse Not Char.IsLetter(key(0)) Then key = "F_" & key
        ' Cutting to 46 characters leaves room for a suffix from "_2" to "_999" within the
        ' 50-character key limit.
        If key.Length > 46 Then key = key.Substring(0, 46)
        If Not Regex.IsMatch(key, "^[A-Za-z][A-Za-z0-9_]{0,49}$") Then Throw New ArgumentException("مفتاح الحقل غير صالح: " & key)
        ' Existing keys are compared case-insensitively here. nextOrder becomes the highest
        ' DisplayOrder plus one, or 1 for a template with no fields.
        Dim existingKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase), nextOrder = 1
        ' The update and range locks on the template's field rows make concurrent appends wait, so
        ' they cannot pick the same key or order.
        Using frc As New SqlCommand("SELECT FieldKey,DisplayOrder FROM dbo.TblLabResultTemplateField WITH(UPDLOCK,HOLDLOCK) WHERE TemplateID=@template AND ISNULL(Del,0)=0", connection, tx)
            frc.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
            For Each row As DataRow In MedicalServiceExecutionService.Table(frc).Rows
                existingKeys.Add(Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture)) : nextOrder = Math.Max(nextOrder, Convert.ToInt32(row("DisplayOrder"), CultureInfo.InvariantCulture) + 1)
            Next
        End Using
        Dim unique = key, suffix = 2
        ' Example: if "WBC" and "WBC_2" exist, the new field becomes "WBC_3".
        While existingKeys.Contains(unique)
            unique = key & "_" & suffix.ToString(CultureInfo.InvariantCulture) : suffix += 1
        End While
        ' Touches the template's Edit stamps and confirms it exists and is live before the field
        ' is inserted; zero affected rows aborts.
        Using c As New SqlCommand("UPDATE dbo.TblLabResultTemplate SET EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@template AND ISNULL(Del,0)=0", connection, tx)
            c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId
            If c.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("قالب المختبر غير موجود.")
        End Using
        Dim fieldId As Long
        ' The field is stored with EditUser set and IsRequired 0. Because of the EditUser stamp,
        ' SeedPackagedReferences' EditUser IS NULL filter excludes appended fields.
        Using c As New SqlCommand("INSERT dbo.TblLabResultTemplateField(TemplateID,FieldKey,FieldLabel,FieldKind,UnitLabel,GroupName,DisplayOrder,IsRequired,ConfigOptions,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,Del) OUTPUT INSERTED.IDNumber VALUES(@template,@key,@label,@kind,@unit,@group,@order,0,@options,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
            c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = unique : c.Parameters.Add("@label", SqlDbType.NVarChar, 200).Value = name : c.Parameters.Add("@kind", SqlDbType.NVarChar, 20).Value = fieldKind : c.Parameters.Add("@unit", SqlDbType.NVarChar, 50).Value = NullIfBlank(unit) : c.Parameters.Add("@group", SqlDbType.NVarChar, 200).Value = NullIfBlank(group) : c.Parameters.Add("@order", SqlDbType.Int).Value = nextOrder : c.Parameters.Add("@options", SqlDbType.NVarChar, -1).Value = NullIfBlank(options) : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            fieldId = Convert.ToInt64(c.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
        Dim expectedValue As Object = NullIfBlank(expected)
        ' Non-blank expected text becomes one general row with every qualifier NULL.
        If expectedValue IsNot DBNull.Value Then
            Using c As New SqlCommand("INSERT dbo.TblLabReferenceRange(TemplateFieldID,ExpectedText,SaveUser,SaveDate,SaveTime,Del) VALUES(@field,@expected,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                c.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId : c.Parameters.Add("@expected", SqlDbType.NVarChar, 500).Value = expectedValue : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.ExecuteNonQuery()
            End Using
        End If
        Return fieldId
    End Function
    ' Correct a linked chemistry-device unit by storing it as an additional
    ' named unit choice. The active analyzer unit remains the default unless
    ' an administrator explicitly edits the default unit in the template.
    Friend Shared Function AddUnitOptionInTransaction(connection As SqlConnection, tx As SqlTransaction, fieldId As Long, unitText As String, user As Long) As Boolean
        ' The unit is trimmed and must be 1 to 50 characters; only a live Numeric field accepts
        ' it, read under lock.
        Dim trimmedUnit = (If(unitText, "")).Trim()
        If fieldId <= 0 OrElse trimmedUnit.Length = 0 OrElse trimmedUnit.Length > 50 Then Throw New ArgumentException("وحدة الجهاز غير صالحة لإضافتها إلى الحقل.")
        Dim fieldUnit As String, configured As String, fieldKind As String
        Using c As New SqlCommand("SELECT ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ConfigOptions,N'') ConfigOptions,FieldKind FROM dbo.TblLabResultTemplateField WITH(UPDLOCK,HOLDLOCK) WHERE IDNumber=@field AND ISNULL(Del,0)=0", connection, tx)
            c.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId
            Dim field = MedicalServiceExecutionService.Table(c)
            If field.Rows.Count <> 1 Then Throw New InvalidOperationException("حقل القالب غير موجود.")
            fieldKind = Convert.ToString(field.Rows(0)("FieldKind"), CultureInfo.InvariantCulture)
            If Not String.Equals(fieldKind, "Numeric", StringComparison.Ordinal) Then Throw New InvalidOperationException("وحدة الجهاز تُضاف للحقول الرقمية فقط.")
            fieldUnit = Convert.ToString(field.Rows(0)("UnitLabel"), CultureInfo.InvariantCulture) : configured = Convert.ToString(field.Rows(0)("ConfigOptions"), CultureInfo.InvariantCulture)
        End Using
        ' False means LabChemistryCatalog.MatchFieldUnit already matches the unit against the
        ' field unit or options, so nothing is written.
        If LabChemistryCatalog.MatchFieldUnit(fieldUnit, configured, trimmedUnit) IsNot Nothing Then Return False
        ' New options are joined with "|". With no options the list is seeded with the field unit
        ' first: unit "mg/dL" plus "mmol/L" gives "mg/dL|mmol/L". Existing "mg/dL|mmol/L" plus
        ' "umol/L" gives "mg/dL|mmol/L|umol/L". UnitLabel itself is left unchanged.
        Dim trimmedConfigured = configured.Trim(), updatedOptions = If(trimmedConfigured.Length = 0, If(fieldUnit.Trim().Length = 0, trimmedUnit, fieldUnit.Trim() & "|" & trimmedUnit), trimmedConfigured & "|" & trimmedUnit)
        Using u As New SqlCommand("UPDATE dbo.TblLabResultTemplateField SET ConfigOptions=@options,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@field AND ISNULL(Del,0)=0", connection, tx)
            u.Parameters.Add("@options", SqlDbType.NVarChar, -1).Value = updatedOptions : u.Parameters.Add("@user", SqlDbType.BigInt).Value = user : u.Parameters.Add("@field", SqlDbType.BigInt).Value = fieldId
            If u.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تعذر إضافة وحدة الجهاز إلى الحقل.")
        End Using
        Return True
    End Function

    ' Per service; one service maps to one result template. Historical data stays attached to its template
    ' revision, while future Lab sessions always copy the service's current mapping.
    Public Shared Sub SetMapping(cs As String, itemId As Long, templateId As Long, user As Long)
        DemandAdmin(user)
        SetMappingCore(cs, itemId, templateId, user)
    End Sub
    ''' <summary>
    ''' Finds the item's packaged template: the item's hospital mapping row under either key shares
    ''' a SourceKey with an active, live default-package template, and the lowest TargetID wins. The
    ''' lookup connection is closed before SetMappingCore opens its own transaction and repeats the
    ''' item and template checks.
    ''' </summary>
    Public Shared Function RestorePackageTemplate(cs As String, itemId As Long, user As Long) As Long
        DemandAdmin(user) : If itemId <= 0 Then Throw New ArgumentException("اختر خدمة المختبر أولاً.")
        Dim defaultTemplateId As Long
        Using connection = OpenReady(cs)
            Using c As New Data.SqlClient.SqlCommand("SELECT TOP(1) t.TargetID FROM dbo.TblHospitalTemplateMap i JOIN dbo.TblHospitalTemplateMap t ON t.SourceKey=i.SourceKey AND t.TemplateKey=@package AND t.EntityType=N'LabTemplate' AND ISNULL(t.Del,0)=0 JOIN dbo.TblLabResultTemplate r ON r.IDNumber=t.TargetID AND r.IsActive=1 AND ISNULL(r.Del,0)=0 WHERE i.EntityType=N'Item' AND i.TargetID=@item AND i.TemplateKey IN (@primary,@supplement) AND ISNULL(i.Del,0)=0 ORDER BY t.TargetID", connection)
                c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                c.Parameters.Add("@package", SqlDbType.NVarChar, 80).Value = "LabDefaults2026-09"
                c.Parameters.Add("@primary", SqlDbType.NVarChar, 80).Value = "Hospital2026"
                c.Parameters.Add("@supplement", SqlDbType.NVarChar, 80).Value = "HospitalClinicalSupplement2026-09"
                Dim value = c.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then Throw New InvalidOperationException("لا يوجد قالب افتراضي لهذه الخدمة.")
                defaultTemplateId = Convert.ToInt64(value, CultureInfo.InvariantCulture)
            End Using
        End Using
        SetMappingCore(cs, itemId, defaultTemplateId, user) : Return defaultTemplateId
    End Function
    Private Shared Sub SetMappingCore(cs As String, itemId As Long, templateId As Long, user As Long)
        ' Template id 0 is allowed and means unmap: existing mappings are soft-deleted and nothing
        ' is inserted. Negative ids are rejected.
        If itemId <= 0 OrElse templateId < 0 Then Throw New ArgumentException("حدد الخدمة والقالب.")
        Using connection = OpenReady(cs)
            Using tx = connection.BeginTransaction()
                ' The item row is locked for the transaction and must be a live lab-type item in a
                ' department that LabClinicCheck accepts.
                Using c As New Data.SqlClient.SqlCommand("SELECT i.EiadaNo,i.ItemType,ISNULL(i.Del,0) Del FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE i.ItemID=@item", connection, tx)
                    c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                    Dim item = MedicalServiceExecutionService.Table(c)
                    If item.Rows.Count <> 1 OrElse Convert.ToInt64(item.Rows(0)("ItemType"), CultureInfo.InvariantCulture) <> 1L OrElse Convert.ToInt32(item.Rows(0)("Del"), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("الخدمة الطبية غير متاحة.")
                    Dim departmentId = Convert.ToInt64(item.Rows(0)("EiadaNo"), CultureInfo.InvariantCulture), labClinicCheck = MedicalServiceExecutionService.LabClinicCheck
                    If labClinicCheck Is Nothing OrElse Not labClinicCheck(departmentId) Then Throw New InvalidOperationException("الخدمة لا تتبع قسماً معرفاً كمختبر.")
                End Using
                If templateId > 0 Then
                    ' A template can be mapped only while it is active, not deleted, and holds at
                    ' least one live field.
                    Using c As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblLabResultTemplate WHERE IDNumber=@template AND IsActive=1 AND ISNULL(Del,0)=0 AND EXISTS(SELECT 1 FROM dbo.TblLabResultTemplateField WHERE TemplateID=@template AND ISNULL(Del,0)=0)", connection, tx)
                        c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : If Convert.ToInt32(c.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("القالب غير نشط أو بلا حقول.")
                    End Using
                End If
                ' All live mappings for the item are soft-deleted before the single insert, so
                ' within this transaction the item ends with at most one live mapping while the
                ' old rows stay as history.
                Using c As New SqlClient.SqlCommand("UPDATE dbo.TblLabServiceTemplateMap SET Del=1,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ItemID=@item AND Del=0", connection, tx)
                    c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId : c.ExecuteNonQuery()
                End Using
                If templateId > 0 Then
                    Using c As New SqlClient.SqlCommand("INSERT dbo.TblLabServiceTemplateMap(ItemID,TemplateID,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@template,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
                        c.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId : c.Parameters.Add("@template", SqlDbType.BigInt).Value = templateId : c.Parameters.Add("@user", SqlDbType.BigInt).Value = user : c.ExecuteNonQuery()
                    End Using
                End If : tx.Commit()
            End Using
        End Using
    End Sub
End Class
