' Manages doctor encounter rows in TblDoctorEncounter. There is one header per FatoraID, created
' on demand and edited while its status is not closed. Signing closes it, and an amendment row
' replaces it by copying the source with a higher VersionNo and a ParentEncounterID pointing back.
' The public methods return 0, "" or nothing when given a zero id or when their table is missing.
' SQL is built by concatenation, with text passed through SafeSql. SyncTblKhedmaCompatibility
' copies the encounter's field values, top diagnosis and patient profile summary into the
' TblKhedma row for the same FatoraID.
Imports System.Data.SqlClient

''' <summary>
''' Enterprise doctor visit: encounter header, versioning, finalize/sign, legacy TblKhedma column sync.
''' </summary>
Public Class MedicalEncounterService

    ''' <summary>
    ''' Returns the newest non-deleted encounter for the FatoraID, highest VersionNo first.
    ''' Amendments keep the source FatoraID, so an amended visit resolves to its latest version.
    ''' Only when no row exists is a Draft row with VersionNo 1 inserted. Its id is then read back
    ''' by a second query taking the highest IDNumber for the FatoraID.
    ''' </summary>
    Public Shared Function EnsureEncounter(fatoraId As Long, sickNo As Long, docNo As Long, eiadaNo As Long, eiadaTypeNo As Long,
                                           Optional encounterType As String = "New Visit") As Long
        If fatoraId = 0 Then Return 0
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounter") Then Return 0
        Dim existing As Long = MedicalClinicalSql.GetLong("SELECT TOP(1) IDNumber FROM TblDoctorEncounter WHERE ISNULL(Del,0)<>1 AND FatoraID=" & fatoraId & " ORDER BY VersionNo DESC, IDNumber DESC", "IDNumber")
        If existing <> 0 Then Return existing
        Dim d As String = MedicalClinicalSql.NowDateSql()
        Dim t As String = MedicalClinicalSql.NowTimeSql()
        MedicalClinicalSql.Exec("INSERT INTO TblDoctorEncounter (FatoraID,SickNo,DocNo,EiadaNo,EiadaTypeNo,EncounterDate,EncounterTime,EncounterType,Status,VersionNo,SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES (" & fatoraId & "," & sickNo & "," & docNo & "," & eiadaNo & "," & eiadaTypeNo & ",'" & d & "','" & t & "',N'" & MedicalClinicalSql.SafeSql(encounterType) & "',N'Draft',1," &
            MedicalClinicalSql.UserNo() & ",'" & d & "','" & t & "',0)")
        Return MedicalClinicalSql.GetLong("SELECT TOP(1) IDNumber FROM TblDoctorEncounter WHERE ISNULL(Del,0)<>1 AND FatoraID=" & fatoraId & " ORDER BY IDNumber DESC", "IDNumber")
    End Function

    ''' <summary>
    ''' Gives the trimmed Status text, or "" when the id is 0 or the table is missing.
    ''' </summary>
    Public Shared Function GetEncounterStatus(encounterId As Long) As String
        If encounterId = 0 Then Return ""
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounter") Then Return ""
        Return OBJ.GetValue("SELECT TOP(1) Status FROM TblDoctorEncounter WHERE ISNULL(Del,0)<>1 AND IDNumber=" & encounterId, "Status").ToString().Trim()
    End Function

    ''' <summary>
    ''' Only Finalized, EnteredInError and Cancelled count as closed. Draft, Amended and "" all
    ''' return False, so an amendment row can still be edited.
    ''' </summary>
    Public Shared Function IsFinalized(encounterId As Long) As Boolean
        Dim st As String = GetEncounterStatus(encounterId)
        Return st = "Finalized" OrElse st = "EnteredInError" OrElse st = "Cancelled"
    End Function

    ''' <summary>
    ''' Overwrites the header columns from the snapshot. It throws when IsFinalized is true, so
    ''' edits after signing must call CreateAmendment and save against the id it returns.
    ''' </summary>
    Public Shared Sub SaveEncounterSummary(encounterId As Long, snapshot As MedicalEncounterSnapshot)
        If encounterId = 0 OrElse snapshot Is Nothing Then Return
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounter") Then Return
        If IsFinalized(encounterId) Then
            Throw New Exception("This encounter is finalized. Use amendment before editing.")
        End If
        Dim d As String = MedicalClinicalSql.NowDateSql()
        Dim t As String = MedicalClinicalSql.NowTimeSql()
        MedicalClinicalSql.Exec("UPDATE TblDoctorEncounter SET SickNo=" & snapshot.SickNo & ", DocNo=" & snapshot.DocNo & ", EiadaNo=" & snapshot.EiadaNo & ", EiadaTypeNo=" & snapshot.EiadaTypeNo &
            ", EncounterType=N'" & MedicalClinicalSql.SafeSql(snapshot.EncounterType) & "', ChiefComplaint=N'" & MedicalClinicalSql.SafeSql(snapshot.ChiefComplaint) &
            "', SubjectiveSummary=N'" & MedicalClinicalSql.SafeSql(snapshot.SubjectiveSummary) & "', ObjectiveSummary=N'" & MedicalClinicalSql.SafeSql(snapshot.ObjectiveSummary) &
            "', AssessmentSummary=N'" & MedicalClinicalSql.SafeSql(snapshot.AssessmentSummary) & "', PlanSummary=N'" & MedicalClinicalSql.SafeSql(snapshot.PlanSummary) &
            "', PatientInstructions=N'" & MedicalClinicalSql.SafeSql(snapshot.PatientInstructions) & "', FollowUpDate=" &
            If(snapshot.FollowUpDateText.Trim() = "", "NULL", "'" & MedicalClinicalSql.SafeSql(snapshot.FollowUpDateText.Trim()) & "'") &
            ", EditUser=" & MedicalClinicalSql.UserNo() & ", EditDate='" & d & "', EditTime='" & t & "' WHERE IDNumber=" & encounterId)
    End Sub

    ''' <summary>
    ''' Inserts a copy of the source row with Status Amended, ParentEncounterID set to the source
    ''' id, FollowUpDate NULL and the reason in AmendmentReason. It returns 0 when the source is
    ''' absent or deleted. The new id is read back as the highest-IDNumber child of the source.
    ''' </summary>
    Public Shared Function CreateAmendment(encounterId As Long, reason As String) As Long
        If encounterId = 0 Then Return 0
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounter") Then Return 0
        Dim dt As DataTable = MedicalClinicalSql.GetDataTable("SELECT TOP(1) * FROM TblDoctorEncounter WHERE ISNULL(Del,0)<>1 AND IDNumber=" & encounterId)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return 0
        Dim r = dt.Rows(0)
        ' Only the source row and its direct children are scanned. For example, a source at
        ' version 1 with one amendment at version 2 gives 3, and a source with no children gives
        ' MAX 1 plus 1, which is 2.
        Dim nextV As Long = MedicalClinicalSql.GetLong("SELECT ISNULL(MAX(VersionNo),0)+1 AS VersionNo FROM TblDoctorEncounter WHERE ISNULL(Del,0)<>1 AND (IDNumber=" & encounterId & " OR ParentEncounterID=" & encounterId & ")", "VersionNo")
        Dim d As String = MedicalClinicalSql.NowDateSql()
        Dim t As String = MedicalClinicalSql.NowTimeSql()
        ' Numeric columns are copied through ToDec and text columns through SafeSql. The encounter
        ' date and time are set to now rather than copied.
        MedicalClinicalSql.Exec("INSERT INTO TblDoctorEncounter (FatoraID,SickNo,DocNo,EiadaNo,EiadaTypeNo,EpisodeID,EncounterDate,EncounterTime,EncounterType,Status,VersionNo,ParentEncounterID,ChiefComplaint,SubjectiveSummary,ObjectiveSummary,AssessmentSummary,PlanSummary,PatientInstructions,FollowUpDate,AmendmentReason,SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES (" & TelvaBexModule.OBJ.ToDec(r("FatoraID"), Nothing) & "," & TelvaBexModule.OBJ.ToDec(r("SickNo"), Nothing) & "," & TelvaBexModule.OBJ.ToDec(r("DocNo"), Nothing) & "," & TelvaBexModule.OBJ.ToDec(r("EiadaNo"), Nothing) & "," & TelvaBexModule.OBJ.ToDec(r("EiadaTypeNo"), Nothing) & "," & TelvaBexModule.OBJ.ToDec(r("EpisodeID"), Nothing) & ",'" & d & "','" & t & "',N'" & MedicalClinicalSql.SafeSql(r("EncounterType").ToString()) & "',N'Amended'," & nextV & "," & encounterId & ",N'" & MedicalClinicalSql.SafeSql(r("ChiefComplaint").ToString()) & "',N'" & MedicalClinicalSql.SafeSql(r("SubjectiveSummary").ToString()) & "',N'" & MedicalClinicalSql.SafeSql(r("ObjectiveSummary").ToString()) & "',N'" & MedicalClinicalSql.SafeSql(r("AssessmentSummary").ToString()) & "',N'" & MedicalClinicalSql.SafeSql(r("PlanSummary").ToString()) & "',N'" & MedicalClinicalSql.SafeSql(r("PatientInstructions").ToString()) & "',NULL,N'" & MedicalClinicalSql.SafeSql(reason) & "'," & MedicalClinicalSql.UserNo() & ",'" & d & "','" & t & "',0)")
        Return MedicalClinicalSql.GetLong("SELECT TOP(1) IDNumber FROM TblDoctorEncounter WHERE ISNULL(Del,0)<>1 AND ParentEncounterID=" & encounterId & " ORDER BY IDNumber DESC", "IDNumber")
    End Function

    ''' <summary>
    ''' Marks the encounter Finalized and stamps both the signer and the edit fields with the
    ''' current user and time. The current status is not checked, so a repeat call overwrites the
    ''' earlier signing stamp.
    ''' </summary>
    Public Shared Sub FinalizeAndSign(encounterId As Long)
        If encounterId = 0 Then Return
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounter") Then Return
        Dim d As String = MedicalClinicalSql.NowDateSql()
        Dim t As String = MedicalClinicalSql.NowTimeSql()
        MedicalClinicalSql.Exec("UPDATE TblDoctorEncounter SET Status=N'Finalized', SignedUser=" & MedicalClinicalSql.UserNo() & ", SignedDate='" & d & "', SignedTime='" & t & "', EditUser=" & MedicalClinicalSql.UserNo() & ", EditDate='" & d & "', EditTime='" & t & "' WHERE ISNULL(Del,0)<>1 AND IDNumber=" & encounterId)
    End Sub

    ''' <summary>
    ''' Overwrites six legacy TblKhedma columns for the FatoraID from the encounter's data. A column
    ''' with no source value becomes an empty string. The method runs only when
    ''' TblDoctorEncounterFieldValue exists.
    ''' </summary>
    Public Shared Sub SyncTblKhedmaCompatibility(encounterId As Long, fatoraId As Long)
        If encounterId = 0 OrElse fatoraId = 0 Then Return
        If Not MedicalClinicalSql.TableExists("TblDoctorEncounterFieldValue") Then Return
        ' Takes primary diagnoses first, then the lowest SequenceNo, then the lowest IDNumber. The
        ' chosen text is written to the UltraSound column.
        Dim dSql As String = "SELECT TOP(1) DiagnosisText FROM TblDoctorEncounterDiagnosis WHERE ISNULL(Del,0)<>1 AND EncounterID=" & encounterId & " ORDER BY IsPrimary DESC, SequenceNo, IDNumber"
        Dim diag As String = OBJ.GetValue(dSql, "DiagnosisText").ToString()
        Dim fv = MedicalObservationService.LoadEncounterFields(encounterId)
        Dim compSql As String = "SELECT ChiefComplaint FROM TblDoctorEncounter WHERE IDNumber=" & encounterId
        ' A ChiefComplaint field value takes precedence over the header column saved by
        ' SaveEncounterSummary.
        Dim comp As String = If(fv.ContainsKey("ChiefComplaint"), fv("ChiefComplaint"), OBJ.GetValue(compSql, "ChiefComplaint").ToString())
        Dim hx As String = If(fv.ContainsKey("HistoryOfPresentIllness"), fv("HistoryOfPresentIllness"), "")
        ' FocusedExamination wins over GeneralExamination, and below, TreatmentPlan wins over
        ' PatientInstructions.
        Dim exam As String = If(fv.ContainsKey("FocusedExamination"), fv("FocusedExamination"), If(fv.ContainsKey("GeneralExamination"), fv("GeneralExamination"), ""))
        Dim planText As String = If(fv.ContainsKey("TreatmentPlan"), fv("TreatmentPlan"), If(fv.ContainsKey("PatientInstructions"), fv("PatientInstructions"), ""))
        Dim rxText As String = If(fv.ContainsKey("Prescription"), fv("Prescription"), "")
        Dim skSql As String = "SELECT SickNo FROM TblKhedma WHERE FatoraID=" & fatoraId
        ' SickNo comes from the TblKhedma row itself, not from the encounter, before the profile
        ' summary is built.
        Dim ph As String = MedicalHistoryService.BuildProfileSummary(CLng(TelvaBexModule.OBJ.ToDec(OBJ.GetValue(skSql, "SickNo"), Nothing)))
        ' MainComplain joins the complaint and the history with CRLF and trims the result. An
        ' empty history therefore leaves just the complaint, with no trailing line break.
        MedicalClinicalSql.Exec("UPDATE TblKhedma SET PatientHistory=N'" & MedicalClinicalSql.SafeSql(ph) &
            "', MainComplain=N'" & MedicalClinicalSql.SafeSql((comp & ControlChars.CrLf & hx).Trim()) &
            "', Examination=N'" & MedicalClinicalSql.SafeSql(exam) &
            "', UltraSound=N'" & MedicalClinicalSql.SafeSql(diag) &
            "', Advice=N'" & MedicalClinicalSql.SafeSql(planText) &
            "', Prescription=N'" & MedicalClinicalSql.SafeSql(rxText) & "' WHERE FatoraID=" & fatoraId)
    End Sub

End Class
