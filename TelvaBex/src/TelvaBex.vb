' Suggests, saves and counts the use of reusable clinical text for encounter fields, logs
' encounter events, and decides whether a document's financial entry blocks editing.
' LoadTextSuggestions merges stored templates with earlier encounter values in one UNION ALL
' query. It ranks them by how closely they match the doctor number, EiadaNo and EiadaTypeNo, and
' falls back to built-in phrases when nothing comes back. SaveTemplate updates or inserts a
' template, and IncreaseTemplateUse bumps its counters when one is picked. Template queries and
' the audit insert first check that their tables and optional columns exist, so they adapt to
' schemas without them. The lock check goes from a document's id to its entry in TblQaidNo and
' reads its review flag; BlocksEditingForUser turns that result into a yes or no.
Imports System.Globalization
Imports System.Data.SqlClient
Imports ZaldaTor

Public Class MedicalTemplateService
    ''' <summary>
    ''' Returns False for Nothing, for text under three characters after trimming, and for text that
    ''' contains sickName (ignoring case) or the digits of a nonzero sickNo or fatoraId as a plain
    ''' substring; for example sickNo 123 rejects "bed 1234". Zero numbers and a blank name skip
    ''' their checks, which is how SaveTemplate uses it as a length check only.
    ''' </summary>
    Public Shared Function IsTemplateTextSafe(templateText As String, sickNo As Long, sickName As String, fatoraId As Long) As Boolean
        If templateText Is Nothing Then Return False

        Dim txt = templateText.Trim()
        If txt.Length < 3 Then Return False

        If sickName.Trim() <> "" Then
            If txt.IndexOf(sickName.Trim(), StringComparison.OrdinalIgnoreCase) >= 0 Then Return False
        End If

        If sickNo <> 0 AndAlso txt.Contains(sickNo.ToString()) Then Return False
        If fatoraId <> 0 AndAlso txt.Contains(fatoraId.ToString()) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Column set shared by every path of LoadTextSuggestions: SQL rows are copied into it by
    ''' column name and the built-in phrases are added to it, so all rows bind the same way.
    ''' </summary>
    Public Shared Function CreateSuggestionTable() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("SuggestionID", GetType(Long))
        dt.Columns.Add("SourceType", GetType(String))
        dt.Columns.Add("TemplateText", GetType(String))
        dt.Columns.Add("DocName", GetType(String))
        dt.Columns.Add("UseCount", GetType(Long))
        dt.Columns.Add("LastUseDate", GetType(String))
        dt.Columns.Add("SourceRank", GetType(Integer))
        dt.Columns.Add("IsFavorite", GetType(Integer))
        Return dt
    End Function

    ''' <summary>
    ''' Returns at most 50 suggestions for fieldKey with the closest matches first, or the built-in
    ''' phrases when the query yields none; a blank fieldKey gives an empty table.
    ''' </summary>
    Public Shared Function LoadTextSuggestions(fieldKey As String, eiadaTypeNo As Long, eiadaNo As Long, docNo As Long, sickNo As Long, fatoraId As Long, Optional searchText As String = "") As DataTable
        Dim dt As DataTable = CreateSuggestionTable()

        If fieldKey Is Nothing OrElse fieldKey.Trim() = "" Then Return dt

        Dim safeKey As String = MedicalClinicalSql.SafeSql(fieldKey.Trim())

        Dim safeSearch As String =
                MedicalClinicalSql.SafeSql(If(searchText, "").Trim())

        Dim searchCondTemplate As String = ""
        Dim searchCondValue As String = ""

        ' safeSearch only decides whether a filter is added; the LIKE pattern itself comes from
        ' VelratoSqlText.LikeContains on the trimmed search text, and the same filter applies to
        ' templates and to earlier encounter values.
        If safeSearch <> "" Then
            searchCondTemplate =
                    " AND TemplateText LIKE " &
                    VelratoSqlText.LikeContains(If(searchText, "").Trim())

            searchCondValue =
                    " AND v.ValueText LIKE " &
                    VelratoSqlText.LikeContains(If(searchText, "").Trim())
        End If

        Dim parts As New List(Of String)

        ' Templates are offered when they belong to this doctor, EiadaNo and EiadaTypeNo, or leave
        ' that field 0 or NULL as shared; the EiadaNo parts are left out when that column is
        ' missing.
        If MedicalClinicalSql.TableExists("TblMedicalTextTemplate") Then
            Dim hasEiadaNo As Boolean =
                    MedicalClinicalSql.ColumnExists("TblMedicalTextTemplate", "EiadaNo")

            Dim eiadaSql As String = If(hasEiadaNo,
                    " AND (EiadaNo=" & eiadaNo & " OR ISNULL(EiadaNo,0)=0)",
                    "")

            Dim caseEiada As String = If(hasEiadaNo,
                    "WHEN EiadaNo=" & eiadaNo & " AND " & eiadaNo & "<>0 THEN 1 ",
                    "")

            ' SourceRank orders by closeness: 0 this doctor, 1 this EiadaNo, 2 this EiadaTypeNo, 3
            ' favourite, 4 other template, 5 system template. Each "<>0" guard keeps a shared row
            ' from ranking as a match when the caller passes 0; with docNo 0, a template stored
            ' with DocNo 0 would otherwise get rank 0.
            Dim sqlTemplate As String =
                    "SELECT " &
                    "IDNumber AS SuggestionID, " &
                    "CASE WHEN ISNULL(IsFavorite,0)=1 THEN N'Favorite' " &
                    "WHEN ISNULL(IsSystemTemplate,0)=1 THEN N'System' ELSE N'Template' END AS SourceType, " &
                    "CONVERT(nvarchar(4000),TemplateText) AS TemplateText, " &
                    "N'' AS DocName, " &
                    "ISNULL(UseCount,0) AS UseCount, " &
                    "CONVERT(nvarchar(10),LastUseDate,120) AS LastUseDate, " &
                    "CASE " &
                        "WHEN DocNo=" & docNo & " AND " & docNo & "<>0 THEN 0 " &
                        caseEiada &
                        "WHEN EiadaTypeNo=" & eiadaTypeNo & " AND " & eiadaTypeNo & "<>0 THEN 2 " &
                        "WHEN ISNULL(IsFavorite,0)=1 THEN 3 " &
                        "WHEN ISNULL(IsSystemTemplate,0)=1 THEN 5 " &
                        "ELSE 4 " &
                    "END AS SourceRank, " &
                    "ISNULL(IsFavorite,0) AS IsFavorite " &
                    "FROM TblMedicalTextTemplate " &
                    "WHERE ISNULL(Del,0)<>1 " &
                    "AND FieldKey=N'" & safeKey & "'" & searchCondTemplate & " " &
                    "AND (DocNo=" & docNo & " OR ISNULL(DocNo,0)=0)" & eiadaSql & " " &
                    "AND (EiadaTypeNo=" & eiadaTypeNo & " OR ISNULL(EiadaTypeNo,0)=0)"

            parts.Add(sqlTemplate)
        End If

        ' Earlier encounter values need both tables; field values and encounters marked Del=1 are
        ' left out.
        If MedicalClinicalSql.TableExists("TblDoctorEncounterFieldValue") AndAlso
           MedicalClinicalSql.TableExists("TblDoctorEncounter") Then

            Dim hasEiadaNoEnc As Boolean =
                    MedicalClinicalSql.ColumnExists("TblDoctorEncounter", "EiadaNo")

            Dim cEiadaNoEnc As String =
                    If(hasEiadaNoEnc,
                       " OR e.EiadaNo=" & eiadaNo,
                       "")

            Dim caseEiadaEnc As String =
                    If(hasEiadaNoEnc,
                       "WHEN e.EiadaNo=" & eiadaNo & " AND " & eiadaNo & "<>0 THEN 1 ",
                       "")

            ' Identical values are grouped per DocNo and EiadaTypeNo (and EiadaNo when present),
            ' so UseCount is how often that text was entered and LastUseDate is its latest edit or
            ' save date. An encounter counts when it shares the doctor, EiadaTypeNo, EiadaNo or
            ' sickNo. SuggestionID is 0 because these rows are not templates, so
            ' IncreaseTemplateUse ignores them.
            Dim sqlEncounter As String =
                    "SELECT " &
                    "CAST(0 AS bigint) AS SuggestionID, " &
                    "N'Previous' AS SourceType, " &
                    "CONVERT(nvarchar(4000),v.ValueText) AS TemplateText, " &
                    "ISNULL(MAX(d.DocName),N'') AS DocName, " &
                    "COUNT(1) AS UseCount, " &
                    "CONVERT(nvarchar(10),MAX(ISNULL(v.EditDate,v.SaveDate)),120) AS LastUseDate, " &
                    "CASE " &
                        "WHEN e.DocNo=" & docNo & " AND " & docNo & "<>0 THEN 0 " &
                        caseEiadaEnc &
                        "WHEN e.EiadaTypeNo=" & eiadaTypeNo & " AND " & eiadaTypeNo & "<>0 THEN 2 " &
                        "ELSE 5 " &
                    "END AS SourceRank, " &
                    "CAST(0 AS int) AS IsFavorite " &
                    "FROM TblDoctorEncounterFieldValue v " &
                    "JOIN TblDoctorEncounter e ON v.EncounterID=e.IDNumber AND ISNULL(e.Del,0)<>1 " &
                    "LEFT JOIN TblDoctor d ON e.DocNo=d.DocNo AND ISNULL(d.Del,0)<>1 " &
                    "WHERE ISNULL(v.Del,0)<>1 " &
                    "AND v.FieldKey=N'" & safeKey & "' " &
                    "AND ISNULL(v.ValueText,N'')<>N''" & searchCondValue & " " &
                    "AND (e.DocNo=" & docNo & " OR e.EiadaTypeNo=" & eiadaTypeNo &
                    cEiadaNoEnc &
                    " OR e.SickNo=" & sickNo & ") " &
                    "GROUP BY CONVERT(nvarchar(4000),v.ValueText), e.DocNo, e.EiadaTypeNo" & If(hasEiadaNoEnc, ", e.EiadaNo", "")

            parts.Add(sqlEncounter)
        End If

        ' With neither table present, the empty table is returned here, before the built-in
        ' phrases are considered.
        If parts.Count = 0 Then Return dt

        ' Ranking runs across both parts together, then TOP(50) keeps the first 50. Within a rank,
        ' favourites come first, then higher use, then later dates; the yyyy-mm-dd text sorts in
        ' date order.
        Dim finalSql As String =
        "SELECT TOP(50) SuggestionID, SourceType, TemplateText, DocName, UseCount, LastUseDate, SourceRank, IsFavorite " &
        "FROM (" & String.Join(" UNION ALL ", parts) & ") x " &
        "ORDER BY SourceRank, IsFavorite DESC, UseCount DESC, LastUseDate DESC"

        Dim loaded As DataTable = MedicalClinicalSql.GetDataTable(finalSql)

        If loaded IsNot Nothing Then
            For Each r As DataRow In loaded.Rows
                ' Rows whose text is blank after trimming are dropped. The rest are copied column
                ' by column, with NULL becoming "" in text columns and 0 in number columns, so
                ' bound grids never meet DBNull.
                If r("TemplateText").ToString().Trim() = "" Then Continue For

                Dim nr As DataRow = dt.NewRow()

                For Each c As DataColumn In dt.Columns
                    If loaded.Columns.Contains(c.ColumnName) Then
                        nr(c.ColumnName) =
                    If(IsDBNull(r(c.ColumnName)),
                       If(c.DataType Is GetType(String), "", 0),
                       r(c.ColumnName))
                    End If
                Next

                dt.Rows.Add(nr)
            Next
        End If

        ' Built-in phrases are used only when nothing usable came back, so they never mix with
        ' stored suggestions.
        If dt.Rows.Count = 0 Then
            AddSystemTextSuggestions(dt, fieldKey, searchText)
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Adds the built-in phrases for fieldKey, or three general phrases for any key not listed,
    ''' keeping those that contain the search text, ignoring case. Each row gets SuggestionID 0 and
    ''' SourceRank 9, above any rank the query produces. The key lookup is case-sensitive, so
    ''' "assessment" gets the general phrases.
    ''' </summary>
    Private Shared Sub AddSystemTextSuggestions(dt As DataTable, fieldKey As String, searchText As String)
        Dim sugg As New Dictionary(Of String, String())

        sugg.Add("ChiefComplaint", New String() {"Routine follow-up visit.", "Patient reports no acute distress.", "Progressive symptoms over the last few days."})
        sugg.Add("HistoryOfPresentIllness", New String() {"Symptoms started gradually and progressed without red flag signs.", "No fever, no weight loss, no night sweats reported.", "No chest pain, no dyspnea, no syncope."})
        sugg.Add("FocusedExamination", New String() {"Patient is alert, oriented, and clinically stable.", "No focal neurological deficit detected.", "Examination is within normal limits for the presented complaint."})
        sugg.Add("Assessment", New String() {"Clinically stable, no acute distress.", "Findings are consistent with a mild uncomplicated condition.", "Differential diagnosis discussed and warning signs explained."})
        sugg.Add("PatientAdvice", New String() {"Return immediately if symptoms worsen or new warning signs appear.", "Medication use and follow-up instructions were explained clearly.", "Follow up as scheduled or earlier if symptoms progress."})
        sugg.Add("Prescription", New String() {"Continue current medications as prescribed.", "Avoid self-medication and report any adverse drug reaction.", "Review medication response at next follow-up."})
        sugg.Add("AllergyHistory", New String() {"No known drug allergy.", "No food or environmental allergies reported."})
        sugg.Add("DrugHistory", New String() {"No regular medications reported.", "Medication list reviewed with the patient."})
        sugg.Add("EyeFundus", New String() {"Normal fundus examination, no retinal hemorrhage or exudates.", "Optic disc margins are clear bilaterally."})
        sugg.Add("EyeIop", New String() {"IOP within normal limits bilaterally.", "No clinical evidence of acute ocular hypertension."})
        sugg.Add("EyeSlitLamp", New String() {"Clear cornea, quiet anterior chamber, normal lens appearance.", "No conjunctival injection or corneal staining seen."})
        sugg.Add("OrthoRom", New String() {"Full range of motion without instability.", "Range of motion is limited by pain."})
        sugg.Add("OrthoNeurovascular", New String() {"Distal neurovascular status intact.", "No sensory or motor deficit distally."})
        sugg.Add("OrthoXrayFindings", New String() {"No acute fracture or dislocation seen on X-Ray.", "X-Ray findings reviewed and discussed with patient."})
        sugg.Add("PediatricsNote", New String() {"Active child, well hydrated, no respiratory distress.", "Growth and development are appropriate for age."})

        Dim items As String() = Nothing
        If sugg.ContainsKey(fieldKey) Then
            items = sugg(fieldKey)
        Else
            items = New String() {"No significant abnormality detected.", "Clinical findings reviewed and discussed with the patient.", "Follow-up recommended according to clinical response."}
        End If

        ' For example, a search for "fever" on HistoryOfPresentIllness keeps only "No fever, no
        ' weight loss, no night sweats reported."
        Dim q As String = If(searchText, "").Trim().ToLower()

        For Each txt In items
            If q = "" OrElse txt.ToLower().Contains(q) Then
                Dim r As DataRow = dt.NewRow()
                r("SuggestionID") = 0
                r("SourceType") = "System"
                r("TemplateText") = txt
                r("DocName") = ""
                r("UseCount") = 0
                r("LastUseDate") = ""
                r("SourceRank") = 9
                r("IsFavorite") = 0
                dt.Rows.Add(r)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Called when a suggestion is picked; ID 0, which encounter and built-in rows carry, changes
    ''' nothing. Otherwise it adds one to UseCount and stamps LastUseDate and the edit fields with
    ''' the current user, date and time.
    ''' </summary>
    Public Shared Sub IncreaseTemplateUse(templateId As Long)
        If templateId = 0 OrElse Not MedicalClinicalSql.TableExists("TblMedicalTextTemplate") Then Return

        MedicalClinicalSql.Exec(
        "UPDATE TblMedicalTextTemplate SET " &
        "UseCount=ISNULL(UseCount,0)+1, " &
        "LastUseDate='" & MedicalClinicalSql.NowDateSql() & "', " &
        "EditUser=" & MedicalClinicalSql.UserNo() & ", " &
        "EditDate='" & MedicalClinicalSql.NowDateSql() & "', " &
        "EditTime='" & MedicalClinicalSql.NowTimeSql() & "' " &
        "WHERE IDNumber=" & templateId)
    End Sub

    ''' <summary>
    ''' Saves text as a doctor template and returns the row's ID or a failure message; any exception
    ''' in the body becomes a failed result rather than escaping.
    ''' </summary>
    Public Shared Function SaveTemplate(fieldKey As String, fieldCaption As String, templateText As String, eiadaTypeNo As Long, eiadaNo As Long, docNo As Long, Optional isFavorite As Boolean = False) As MedicalTemplateSaveResult
        Try
            If Not MedicalClinicalSql.TableExists("TblMedicalTextTemplate") Then
                Return MedicalTemplateSaveResult.Fail("جدول اقتراحات الطبيب غير موجود، شغّل تحديث قاعدة البيانات.")
            End If

            ' With zero numbers and an empty name, only the Nothing and length checks apply here.
            If Not MedicalTemplateService.IsTemplateTextSafe(templateText, 0, "", 0) Then
                Return MedicalTemplateSaveResult.Fail("النص قصير جداً أو غير صالح للحفظ كاقتراح.")
            End If

            Dim hasCaption As Boolean = MedicalClinicalSql.ColumnExists("TblMedicalTextTemplate", "FieldCaption")
            Dim hasEiadaNo As Boolean = MedicalClinicalSql.ColumnExists("TblMedicalTextTemplate", "EiadaNo")

            Dim safeKey As String = MedicalClinicalSql.SafeSql(fieldKey.Trim())
            Dim safeCaption As String = MedicalClinicalSql.SafeSql(fieldCaption.Trim())
            Dim safeText As String = MedicalClinicalSql.SafeSql(templateText.Trim())

            ' An existing template matches on the same FieldKey, exact trimmed text, EiadaTypeNo
            ' and DocNo, and also EiadaNo when that column exists. Saving the same text again
            ' updates that row instead of adding a duplicate.
            Dim cond As String =
        "ISNULL(Del,0)<>1 AND FieldKey=N'" & safeKey & "' AND TemplateText=N'" & safeText & "' AND EiadaTypeNo=" & eiadaTypeNo & " AND DocNo=" & docNo

            If hasEiadaNo Then
                cond &= " AND EiadaNo=" & eiadaNo
            End If

            Dim id As Long = MedicalClinicalSql.GetLong(
        "SELECT TOP(1) IDNumber FROM TblMedicalTextTemplate WHERE " & cond, "IDNumber")

            Dim dateSql As String = MedicalClinicalSql.NowDateSql()
            Dim timeSql As String = MedicalClinicalSql.NowTimeSql()

            ' Re-saving sets IsFavorite from this call, so saving without isFavorite clears an
            ' earlier favourite mark; it also marks the row as a doctor template and refreshes the
            ' caption and edit stamps.
            If id <> 0 Then
                Dim updSql As String =
            "UPDATE TblMedicalTextTemplate SET IsFavorite=" & If(isFavorite, 1, 0) &
            ", IsDoctorTemplate=1, EditUser=" & MedicalClinicalSql.UserNo() &
            ", EditDate='" & dateSql & "', EditTime='" & timeSql & "'"

                If hasCaption Then
                    updSql &= ", FieldCaption=N'" & safeCaption & "'"
                End If

                updSql &= " WHERE IDNumber=" & id

                MedicalClinicalSql.Exec(updSql)

                Return MedicalTemplateSaveResult.Ok(id, "")
            End If

            ' cols and vals must stay in step, position by position. A new template starts with
            ' UseCount 0, language "en", not a system template, a doctor template, Del 0, and
            ' today as LastUseDate.
            Dim cols As New List(Of String) From {
        "EiadaTypeNo", "DocNo", "FieldKey", "TemplateText", "TemplateLanguage",
        "UseCount", "LastUseDate", "IsSystemTemplate", "IsDoctorTemplate", "IsFavorite",
        "SaveUser", "SaveDate", "SaveTime", "Del"
    }

            Dim vals As New List(Of String) From {
        eiadaTypeNo.ToString(), docNo.ToString(), "N'" & safeKey & "'", "N'" & safeText & "'", "N'en'",
        "0", "'" & dateSql & "'", "0", "1", If(isFavorite, "1", "0"),
        MedicalClinicalSql.UserNo().ToString(), "'" & dateSql & "'", "'" & timeSql & "'", "0"
    }

            ' Optional columns go in at matching positions in both lists. EiadaNo at index 2 lands
            ' after DocNo, and FieldCaption at index 5 with EiadaNo (4 without) lands right after
            ' TemplateText either way.
            If hasEiadaNo Then
                cols.Insert(2, "EiadaNo")
                vals.Insert(2, eiadaNo.ToString())
            End If

            If hasCaption Then
                cols.Insert(If(hasEiadaNo, 5, 4), "FieldCaption")
                vals.Insert(If(hasEiadaNo, 5, 4), "N'" & safeCaption & "'")
            End If

            ' OUTPUT INSERTED.IDNumber returns the new row's ID from the same statement; 0 means
            ' no ID came back.
            Dim newId As Long = MedicalClinicalSql.ExecScalarLong(
        "INSERT INTO TblMedicalTextTemplate (" & String.Join(",", cols) & ") OUTPUT INSERTED.IDNumber VALUES (" & String.Join(",", vals) & ")")

            If newId = 0 Then
                Return MedicalTemplateSaveResult.Fail("تم تنفيذ أمر الحفظ لكن لم يرجع رقم الاقتراح.")
            End If

            Return MedicalTemplateSaveResult.Ok(newId, "")
        Catch ex As Exception
            Return MedicalTemplateSaveResult.Fail(ex.Message)
        End Try
    End Function

End Class

Public Class MedicalAuditService
    ''' <summary>
    ''' Always records the event in the user history with the current time appended. The encounter
    ''' audit row is written only for a nonzero encounterId, and only when TblDoctorEncounterAudit
    ''' exists.
    ''' </summary>
    Public Shared Sub LogEncounterEvent(encounterId As Long, fatoraId As Long, eventType As String, description As String)
        SetUserHistory(0, fatoraId, eventType, description & " عند الساعة: " & Now)

        If encounterId = 0 Then Return
        If Not OBJ.CheckRecordExsist("SELECT 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME='TblDoctorEncounterAudit'") Then Return

        Dim dateSql As String = MedicalClinicalSql.NowDateSql()
        Dim timeSql As String = MedicalClinicalSql.NowTimeSql()

        ' The same user number fills UserNo and SaveUser, and the same date and time fill both the
        ' event and save stamps.
        MedicalClinicalSql.Exec(
        "INSERT INTO TblDoctorEncounterAudit (EncounterID,EventType,EventText,EventDate,EventTime,UserNo,ComputerName,SaveUser,SaveDate,SaveTime,Del) " &
        "VALUES (" & encounterId & ",N'" & MedicalClinicalSql.SafeSql(eventType) & "',N'" & MedicalClinicalSql.SafeSql(description) & "','" & dateSql & "','" & timeSql & "'," & MedicalClinicalSql.UserNo() & ",N'" & MedicalClinicalSql.SafeSql(Environment.MachineName) & "'," & MedicalClinicalSql.UserNo() & ",'" & dateSql & "','" & timeSql & "',0)")
    End Sub
End Class

Public Class MedicalFormService
End Class

Public Class EyeClinicalService
End Class

Public Class DentalClinicalService
End Class

Public Class ClinicalDocumentService
End Class

Public Class MedicalTemplateFavoriteService
End Class

' ============================================================
' VelratoHospitalFinancialLock
'
' تقييم قفل القيد المالي لأي مستند داخل المستشفى / النظام الطبي.
' ‫إذا كانت حالة القيد الحقيقية غير قابلة للتحقق فإن المستخدم يُمنع
' ‫من التعديل لحماية البيانات المالية.
'
' دالة التقييم لا تفرض تجاوزًا للمالك، وتبقى مستقلة عن UI.
' ============================================================
Public NotInheritable Class VelratoHospitalFinancialLock

    ''' <summary>
    ''' LockedUnknown means the check could not finish, and BlocksEditingForUser treats it as a lock
    ''' for every user.
    ''' </summary>
    Public Enum LockState
        NotLocked = 0
        Locked = 1
        LockedUnknown = 2
    End Enum

    ''' <summary>
    ''' Because LockResult is a Structure, an unset value has State NotLocked and Reason Nothing, so
    ''' it reads as not locked.
    ''' </summary>
    Public Structure LockResult
        Public State As LockState
        Public Reason As String
    End Structure

    Private Sub New()
    End Sub

    ' تقييم قفل القيد اعتمادًا على DocumentType و DocumentID.
    ' التحقق من هوية المستند (FatoraID في TblKhedma).
    Public Shared Function EvaluateForDocument(connection As SqlConnection, transaction As SqlTransaction,
    documentType As Long,
    documentID As Long) As LockResult
        ' Without a connection nothing can be checked, so the result is LockedUnknown. A
        ' documentID of 0 or less has no entry to check and counts as not locked.
        If connection Is Nothing Then Return UnknownResult("لا يمكن التحقق من قفل القيد: لا يوجد اتصال بقاعدة البيانات.")
        If documentID <= 0 Then Return NotLockedResult()

        Dim qaidID As Long = 0
        Try
            ' Only FatoraID identifies the header here; documentType is passed on to Evaluate,
            ' which matches it against TblQaidNo.
            Using cmdGetQaid As New SqlCommand(
                "SELECT QaidID FROM TblKhedma WHERE FatoraID = @doc",
                connection, transaction)

                cmdGetQaid.Parameters.AddWithValue("@doc", documentID)

                Dim qaidVal As Object = cmdGetQaid.ExecuteScalar()
                If qaidVal Is Nothing OrElse IsDBNull(qaidVal) Then
                    ' لا يوجد رأس مستند لتأكيد هويته → لا يمكن السماح بالتعديل
                    Return UnknownResult("رأس المستند غير موجود للتحقق من هويته (FatoraID=" & documentID.ToString(CultureInfo.InvariantCulture) & ") ولا يمكن السماح بالتعديل.")
                End If
                ' A header whose QaidID is 0 goes on to Evaluate, which returns not locked for it.
                qaidID = Convert.ToInt64(qaidVal, CultureInfo.InvariantCulture)
            End Using
        Catch ex As Exception
            ' Any read failure, including a conversion error, gives LockedUnknown, so editing
            ' stays blocked.
            Return UnknownResult("تعذر قراءة رقم القيد المحفوظ للمستند: " & ex.Message)
        End Try

        Return Evaluate(connection, transaction, qaidID, documentType, documentID)
    End Function

    ' التقييم الأساسي اعتمادًا على QaidID.
    Public Shared Function Evaluate(connection As SqlConnection, transaction As SqlTransaction,
    qaidID As Long,
    documentType As Long,
    documentID As Long) As LockResult
        ' This is checked before the connection, so a QaidID of 0 or less is not locked even when
        ' there is no connection.
        If qaidID <= 0 Then Return NotLockedResult()
        If connection Is Nothing Then Return UnknownResult("لا يمكن التحقق من قفل القيد: لا يوجد اتصال بقاعدة البيانات.")

        Try
            ' UPDLOCK with HOLDLOCK keeps the TblQaidNo row locked until the caller's transaction
            ' ends, so the review flag cannot change between this check and an edit made in the
            ' same transaction; with no transaction, the lock ends with the statement. The row
            ' must also match documentType and documentID.
            Using cmd As New SqlCommand(
                "SELECT QaidDon FROM TblQaidNo WITH (UPDLOCK, HOLDLOCK) " &
                "WHERE QaidID = @qaid AND DocumentType = @dtype AND DocumentID = @doc",
                connection, transaction)

                cmd.Parameters.AddWithValue("@qaid", qaidID)
                cmd.Parameters.AddWithValue("@dtype", documentType)
                cmd.Parameters.AddWithValue("@doc", documentID)

                ' ExecuteScalar gives Nothing when no row matches and DBNull when the row's
                ' QaidDon is NULL, which leads to LockedUnknown and NotLocked respectively.
                Dim hasFin As Object = cmd.ExecuteScalar()
                If hasFin Is Nothing Then
                    ' السجل المرتبط غير موجود/مربوط بهوية مختلفة → لا يمكن السماح بالتعديل
                    Return UnknownResult("القيد المرتبط بالمستند غير قابل للتحقق (QaidID=" & qaidID.ToString(CultureInfo.InvariantCulture) &
                                         ") ولا يمكن السماح بالتعديل.")
                ElseIf IsDBNull(hasFin) Then
                    Return NotLockedResult()
                ElseIf Convert.ToInt32(hasFin, CultureInfo.InvariantCulture) = 1 Then
                    ' Only the value 1 locks; any other number, such as 0, falls through to not
                    ' locked.
                    Return New LockResult With {
                        .State = LockState.Locked,
                        .Reason = "القيد المرتبط بهذا المستند تمت مراجعته (QaidDon=1) ولا يمكن تعديله أو حذفه أو ترحيله حتى إلغاء مراجعة القيد."
                    }
                End If
            End Using
        Catch ex As Exception
            ' A failed query, or a QaidDon that cannot convert to an integer, gives LockedUnknown.
            Return UnknownResult("تعذر التحقق من حالة القيد: " & ex.Message)
        End Try

        Return NotLockedResult()
    End Function

    ''' <summary>
    ''' NotLocked never blocks. User 0 may still edit an entry marked as reviewed, but LockedUnknown
    ''' blocks every user, including 0.
    ''' </summary>
    Public Shared Function BlocksEditingForUser(userNo As Long, result As LockResult) As Boolean
        If result.State = LockState.NotLocked Then Return False
        If userNo = 0 AndAlso result.State = LockState.Locked Then Return False
        Return True
    End Function

    Private Shared Function NotLockedResult() As LockResult
        Return New LockResult With {.State = LockState.NotLocked, .Reason = ""}
    End Function

    Private Shared Function UnknownResult(reason As String) As LockResult
        Return New LockResult With {.State = LockState.LockedUnknown, .Reason = reason}
    End Function
End Class
