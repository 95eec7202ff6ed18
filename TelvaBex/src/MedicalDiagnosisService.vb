' Reads and writes an encounter's diagnoses and a patient's problem list as DataTables whose
' columns are fixed by CreateDiagnosisTable and CreateProblemTable. The load methods copy
' non-deleted database rows into those shapes and replace nulls. The save methods soft-delete
' every current row for the encounter or patient, then insert the table's non-blank rows again,
' all stamped with one save date and time. SaveDiagnoses refuses finalized encounters and passes
' rows flagged AddToProblemList to AddProblemFromDiagnosis, which links the two lists by problem
' name. BuildProfileSummary turns the loaded problem list into text.
Imports System.Text

Public Class MedicalDiagnosisService
    ''' <summary>
    ''' SaveDiagnoses reads every one of these columns by name except SequenceNo, so a table passed
    ''' to it must contain them all or the row lookups throw.
    ''' </summary>
    Public Shared Function CreateDiagnosisTable() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("DiagnosisText", GetType(String))
        t.Columns.Add("DiagnosisType", GetType(String))
        t.Columns.Add("IsPrimary", GetType(Boolean))
        t.Columns.Add("SequenceNo", GetType(Integer))
        t.Columns.Add("ClinicalStatus", GetType(String))
        t.Columns.Add("VerificationStatus", GetType(String))
        t.Columns.Add("Laterality", GetType(String))
        t.Columns.Add("BodySite", GetType(String))
        t.Columns.Add("Severity", GetType(String))
        t.Columns.Add("OnsetDate", GetType(String))
        t.Columns.Add("DiagnosisCode", GetType(String))
        t.Columns.Add("CodeSystem", GetType(String))
        t.Columns.Add("CodeDisplay", GetType(String))
        t.Columns.Add("Notes", GetType(String))
        t.Columns.Add("AddToProblemList", GetType(Boolean))
        Return t
    End Function
    ''' <summary>
    ''' Returns an empty table of the right shape when the id is 0, the table is absent or the query
    ''' yields Nothing, so callers never receive Nothing.
    ''' </summary>
    Public Shared Function LoadDiagnoses(ByVal encounterId As Long) As DataTable
        Dim result As DataTable = CreateDiagnosisTable()
        If encounterId = 0 Then Return result
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounterDiagnosis") Then Return result

        ' Rows soft-deleted by an earlier save (Del = 1) are left out, and ordering by SequenceNo
        ' gives back the order SaveDiagnoses numbered them in, with IDNumber breaking ties.
        Dim dt As DataTable = MedicalClinicalSql.GetDataTable("SELECT * FROM TblDoctorEncounterDiagnosis WHERE ISNULL(Del,0)<>1 AND EncounterID=" & encounterId & " ORDER BY SequenceNo, IDNumber")
        If dt Is Nothing Then Return result
        For Each r As DataRow In dt.Rows
            Dim nr As DataRow = result.NewRow()
            For Each c As DataColumn In result.Columns
                ' Stored columns outside the fixed shape are ignored, and shape columns missing
                ' from the stored table stay DBNull in the new row.
                If dt.Columns.Contains(c.ColumnName) Then
                    ' A null Boolean becomes False and any other null becomes an empty string.
                    nr(c.ColumnName) = If(IsDBNull(r(c.ColumnName)), If(c.DataType Is GetType(Boolean), CObj(False), ""), r(c.ColumnName))
                End If
            Next
            result.Rows.Add(nr)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Replaces the encounter's whole diagnosis set instead of merging it, so the caller must pass
    ''' every diagnosis it wants to keep.
    ''' </summary>
    Public Shared Sub SaveDiagnoses(ByVal encounterId As Long, ByVal sickNo As Long, ByVal diagnoses As DataTable)
        If encounterId = 0 OrElse diagnoses Is Nothing Then Exit Sub
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounterDiagnosis") Then Exit Sub
        ' The check runs before SoftDelete, so a finalized encounter keeps its stored rows
        ' untouched.
        If MedicalEncounterService.IsFinalized(encounterId) Then Throw New Exception("This encounter is finalized. Use amendment before editing.")

        ' Captured once so every row inserted in this call carries the same save stamp.
        Dim dateSql As String = MedicalClinicalSql.NowDateSql()
        Dim timeSql As String = MedicalClinicalSql.NowTimeSql()

        ' Old rows are only marked deleted, and LoadDiagnoses then hides them.
        MedicalClinicalSql.SoftDelete("TblDoctorEncounterDiagnosis", "EncounterID=" & encounterId)
        ' SequenceNo is renumbered from 1 over the kept rows. With texts "Flu", "" and "Cough",
        ' the blank row is skipped and the other two get 1 and 2, whatever SequenceNo the caller
        ' held.
        Dim seq As Integer = 0
        For Each row As DataRow In diagnoses.Rows
            Dim text As String = row("DiagnosisText").ToString().Trim()
            If text = "" Then Continue For
            seq += 1
            Dim addToProblemList As Boolean = False
            ' CBool on DBNull or on a value it cannot convert throws, and the empty Catch turns
            ' that into False.
            Try : addToProblemList = CBool(row("AddToProblemList")) : Catch : End Try
            Dim isPrimary As Boolean = False
            ' DBNull is mapped to False before conversion, and the Try still covers values CBool
            ' cannot convert.
            Try : isPrimary = CBool(If(IsDBNull(row("IsPrimary")), False, row("IsPrimary"))) : Catch : End Try

            ' Text values go through SafeSql inside N'' literals, flags are written as 1 or 0, and
            ' OnsetDate is rendered by DateSqlOrNull instead of being quoted here.
            MedicalClinicalSql.Exec("INSERT INTO TblDoctorEncounterDiagnosis (EncounterID,DiagnosisText,DiagnosisType,IsPrimary,SequenceNo,ClinicalStatus,VerificationStatus,Laterality,BodySite,Severity,OnsetDate,DiagnosisCode,CodeSystem,CodeDisplay,Notes,AddToProblemList,SaveUser,SaveDate,SaveTime,Del) VALUES (" & _
                encounterId & ",N'" & MedicalClinicalSql.SafeSql(text) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("DiagnosisType").ToString()) & "'," & If(isPrimary, 1, 0) & "," & seq & ",N'" & _
                MedicalClinicalSql.SafeSql(row("ClinicalStatus").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("VerificationStatus").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("Laterality").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("BodySite").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("Severity").ToString()) & "'," & MedicalClinicalSql.DateSqlOrNull(row("OnsetDate")) & ",N'" & _
                MedicalClinicalSql.SafeSql(row("DiagnosisCode").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("CodeSystem").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("CodeDisplay").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("Notes").ToString()) & "'," & If(addToProblemList, 1, 0) & "," & MedicalClinicalSql.UserNo() & ",'" & dateSql & "','" & timeSql & "',0)")

            ' The problem list is keyed by sickNo, not by the encounter. AddProblemFromDiagnosis
            ' skips names already present, so saving the same flagged diagnosis again adds no
            ' duplicate.
            If addToProblemList Then
                MedicalHistoryService.AddProblemFromDiagnosis(sickNo, text, row("Severity").ToString(), row("Notes").ToString())
            End If
        Next
    End Sub
End Class

Public Class MedicalHistoryService
    ''' <summary>
    ''' Holds the column set shared by LoadProblems, SaveProblems and BuildProfileSummary, with
    ''' dates kept as strings.
    ''' </summary>
    Public Shared Function CreateProblemTable() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("ProblemName", GetType(String))
        t.Columns.Add("OnsetDate", GetType(String))
        t.Columns.Add("Status", GetType(String))
        t.Columns.Add("Severity", GetType(String))
        t.Columns.Add("CurrentTreatment", GetType(String))
        t.Columns.Add("LastReviewDate", GetType(String))
        t.Columns.Add("Notes", GetType(String))
        Return t
    End Function

    Public Shared Function LoadProblems(ByVal sickNo As Long) As DataTable
        Dim result As DataTable = CreateProblemTable()
        If sickNo = 0 Then Return result
        If Not MedicalClinicalSql.TableExists("TblPatientProblemList") Then Return result
        ' Style 120 formats a date as yyyy-mm-dd followed by the time, and nvarchar(10) keeps only
        ' the date part. Rows are grouped by Status, then sorted by name.
        Dim dt As DataTable = MedicalClinicalSql.GetDataTable("SELECT ProblemName, CONVERT(nvarchar(10), OnsetDate, 120) AS OnsetDate, Status, Severity, CurrentTreatment, CONVERT(nvarchar(10), LastReviewDate, 120) AS LastReviewDate, Notes FROM TblPatientProblemList WHERE ISNULL(Del,0)<>1 AND SickNo=" & sickNo & " ORDER BY Status, ProblemName")
        If dt Is Nothing Then Return result
        For Each r As DataRow In dt.Rows
            Dim nr As DataRow = result.NewRow()
            For Each c As DataColumn In result.Columns
                ' The query selects every shape column, so no existence check is needed, and every
                ' null becomes an empty string.
                nr(c.ColumnName) = If(IsDBNull(r(c.ColumnName)), "", r(c.ColumnName))
            Next
            result.Rows.Add(nr)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Like SaveDiagnoses, it soft-deletes all of the patient's current problems and inserts the
    ''' non-blank rows again, but it makes no finalized check.
    ''' </summary>
    Public Shared Sub SaveProblems(ByVal sickNo As Long, ByVal problems As DataTable)
        If sickNo = 0 OrElse problems Is Nothing Then Exit Sub
        If Not MedicalClinicalSql.TableExists("TblPatientProblemList") Then Exit Sub

        Dim dateSql As String = MedicalClinicalSql.NowDateSql()
        Dim timeSql As String = MedicalClinicalSql.NowTimeSql()
        MedicalClinicalSql.SoftDelete("TblPatientProblemList", "SickNo=" & sickNo)
        For Each row As DataRow In problems.Rows
            Dim name As String = row("ProblemName").ToString().Trim()
            If name = "" Then Continue For
            ' Both date columns pass through DateSqlOrNull. No sequence number is stored, so the
            ' order in LoadProblems comes from Status and ProblemName alone.
            MedicalClinicalSql.Exec("INSERT INTO TblPatientProblemList (SickNo,ProblemName,OnsetDate,Status,Severity,CurrentTreatment,LastReviewDate,Notes,SaveUser,SaveDate,SaveTime,Del) VALUES (" & _
                sickNo & ",N'" & MedicalClinicalSql.SafeSql(name) & "'," & MedicalClinicalSql.DateSqlOrNull(row("OnsetDate")) & ",N'" & _
                MedicalClinicalSql.SafeSql(row("Status").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("Severity").ToString()) & "',N'" & _
                MedicalClinicalSql.SafeSql(row("CurrentTreatment").ToString()) & "'," & MedicalClinicalSql.DateSqlOrNull(row("LastReviewDate")) & ",N'" & _
                MedicalClinicalSql.SafeSql(row("Notes").ToString()) & "'," & MedicalClinicalSql.UserNo() & ",'" & dateSql & "','" & timeSql & "',0)")
        Next
    End Sub

    ''' <summary>
    ''' Adds a problem only when no non-deleted row for the patient has exactly this name. A blank
    ''' name or a sickNo of 0 is ignored.
    ''' </summary>
    Public Shared Sub AddProblemFromDiagnosis(ByVal sickNo As Long, ByVal problemName As String, ByVal severity As String, ByVal notes As String)
        If sickNo = 0 OrElse problemName.Trim() = "" Then Exit Sub
        If Not MedicalClinicalSql.TableExists("TblPatientProblemList") Then Exit Sub
        ' A GetLong result of 0 is treated as no existing match.
        Dim existing As Long = MedicalClinicalSql.GetLong("SELECT TOP(1) IDNumber FROM TblPatientProblemList WHERE ISNULL(Del,0)<>1 AND SickNo=" & sickNo & " AND ProblemName=N'" & MedicalClinicalSql.SafeSql(problemName) & "'", "IDNumber")
        If existing <> 0 Then Exit Sub
        Dim dateSql As String = MedicalClinicalSql.NowDateSql()
        Dim timeSql As String = MedicalClinicalSql.NowTimeSql()
        ' New entries start with Status Active and leave the onset date, treatment and review date
        ' unset.
        MedicalClinicalSql.Exec("INSERT INTO TblPatientProblemList (SickNo,ProblemName,Status,Severity,Notes,SaveUser,SaveDate,SaveTime,Del) VALUES (" & _
            sickNo & ",N'" & MedicalClinicalSql.SafeSql(problemName) & "',N'Active',N'" & MedicalClinicalSql.SafeSql(severity) & "',N'" & MedicalClinicalSql.SafeSql(notes) & "'," & MedicalClinicalSql.UserNo() & ",'" & dateSql & "','" & timeSql & "',0)")
    End Sub

    ''' <summary>
    ''' Writes one line per problem in LoadProblems order, as "Name - Status", or just "Name" when
    ''' the status is blank. The final Trim drops the trailing newline, and an empty list yields an
    ''' empty string.
    ''' </summary>
    Public Shared Function BuildProfileSummary(ByVal sickNo As Long) As String
        Dim dt As DataTable = LoadProblems(sickNo)
        Dim sb As New StringBuilder()
        For Each r As DataRow In dt.Rows
            sb.AppendLine(r("ProblemName").ToString() & If(r("Status").ToString() <> "", " - " & r("Status").ToString(), ""))
        Next
        Return sb.ToString().Trim()
    End Function
End Class
