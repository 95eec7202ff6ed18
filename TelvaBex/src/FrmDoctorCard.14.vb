' Manages the clinical encounter record behind the doctor card for the current visit. It checks
' that the encounter tables exist and creates the encounter on demand from the FatoraID, SickNo
' and DocNo values. It builds a snapshot of the visit's editor texts, loads saved field values
' back into the profile and visit editors, and decides which editors and buttons may be used.
' Loading resets CurrentEncounterID first and ends by refreshing button state, so the form's state
' stays consistent after each load.
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.Utils.Base
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSpreadsheet

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    Private Enum PatientView
        Sheet
        Orders
        History
    End Enum

    ''' <summary>
    ''' Groups one visit's context, patient row, names, field values and module list so they can be
    ''' passed as a single object.
    ''' </summary>
    Private Class PreparedMedicalView
        Public Context As MedicalVisitContext
        Public Patient As DataRow
        Public DoctorName As String
        Public ClinicName As String
        Public Values As Dictionary(Of String, String)
        Public Modules As List(Of String)
        Public EncounterDate As Date
        Public ProfileSource As String = ""
    End Class

    ''' <summary>
    ''' Pairs a field key with the editor it belongs to.
    ''' </summary>
    Private Class MedicalSuggestionMenuContext
        Public Property FieldKey As String
        Public Property Editor As DevExpress.XtraEditors.BaseEdit
    End Class

    ''' <summary>
    ''' Any exception while checking the tables counts as not ready, so callers return 0 or raise
    ''' their own message instead of failing here.
    ''' </summary>
    Private Function ClinicalSchemaReady() As Boolean
        Try
            Return MedicalClinicalSql.TableExists("TblDoctorEncounter") AndAlso
                   MedicalClinicalSql.TableExists("TblDoctorEncounterFieldValue")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when FatoraID converts to zero or the tables are missing. Otherwise the service is
    ''' called only while CurrentEncounterID is 0, and its ID is cached so later calls reuse it.
    ''' </summary>
    Private Function EnsureCurrentEncounter() As Long
        If OBJ.ToDec(FatoraID.Text, Nothing) = 0 Then
            Return 0
        End If

        If Not ClinicalSchemaReady() Then
            Return 0
        End If

        If CurrentEncounterID = 0 Then
            CurrentEncounterID = MedicalEncounterService.EnsureEncounter(
                OBJ.ToDec(FatoraID.Text, Nothing),
                OBJ.ToDec(SickNo.Text, Nothing),
                OBJ.ToDec(DocNo.Text, Nothing),
                GetCurrentEiadaNo(),
                GetCurrentEiadaTypeNo(),
                "Doctor Visit")
        End If

        Return CurrentEncounterID
    End Function

    ''' <summary>
    ''' EncounterDate is the moment of the call, not a stored date. Advice text fills both
    ''' PlanSummary and PatientInstructions, and UltraSound text becomes the assessment. EncounterID
    ''' is taken as is, so it is 0 unless an encounter was ensured or loaded first.
    ''' </summary>
    Private Function BuildClinicalSnapshot(statusValue As String) As MedicalEncounterSnapshot
        Return New MedicalEncounterSnapshot With {
            .EncounterID = CurrentEncounterID,
            .FatoraID = OBJ.ToDec(FatoraID.Text, Nothing),
            .SickNo = OBJ.ToDec(SickNo.Text, Nothing),
            .DocNo = OBJ.ToDec(DocNo.Text, Nothing),
            .EiadaNo = GetCurrentEiadaNo(),
            .EiadaTypeNo = GetCurrentEiadaTypeNo(),
            .EncounterDate = Now,
            .EncounterType = "Doctor Visit",
            .Status = statusValue,
            .ChiefComplaint = MainComplain.Text.Trim(),
            .SubjectiveSummary = GetMedicalControlText("HistoryOfPresentIllness"),
            .ObjectiveSummary = Examination.Text.Trim(),
            .AssessmentSummary = UltraSound.Text.Trim(),
            .PlanSummary = Advice.Text.Trim(),
            .PatientInstructions = Advice.Text.Trim(),
            .FollowUpDateText = GetMedicalControlText("FollowUpDate")}
    End Function

    ''' <summary>
    ''' Searches nested controls by name and uses the first match. It returns an empty string when
    ''' none exists, so fields absent from the layout read as blank.
    ''' </summary>
    Private Function GetMedicalControlText(controlName As String) As String
        Dim foundControls As Control() = Controls.Find(controlName, True)
        If foundControls Is Nothing OrElse foundControls.Length = 0 Then Return ""

        Dim baseEdit = TryCast(foundControls(0), DevExpress.XtraEditors.BaseEdit)
        If baseEdit IsNot Nothing Then Return baseEdit.Text.Trim()

        Return foundControls(0).Text.Trim()
    End Function

    ''' <summary>
    ''' statusValue is not passed on; saving always goes through TrySaveDoctorCard with False.
    ''' </summary>
    Private Sub SaveClinicalEncounter(Optional statusValue As String = "Draft")
        TrySaveDoctorCard(False)
    End Sub

    Private Sub LoadClinicalEncounter(Optional allowCarriedProfile As Boolean = False, Optional savedPatientHistory As String = "")
        Try
            ' Reset first so a failure leaves no stale encounter ID from a previous visit.
            CurrentEncounterID = 0
            If Not ClinicalSchemaReady() Then
                Throw New InvalidOperationException("تعذر قراءة جداول السجل السريري. تحقق من الاتصال وتحديث قاعدة البيانات.")
            End If

            Dim fatoraNumber = OBJ.ToDec(FatoraID.Text, Nothing)
            Dim sickNumber = OBJ.ToDec(SickNo.Text, Nothing)
            ' FindContext's result replaces CurrentVisit only when it is not Nothing.
            CurrentVisit = If(GeneralHistoryPhysicalService.FindContext(MedicalClinicalSql.ConnectionString(), CurrentVisit), CurrentVisit)
            CurrentEncounterID = CurrentVisit.EncounterID
            If CurrentEncounterID = 0 Then
                SetClinicalButtonsState()
                Exit Sub
            End If

            Dim values = GeneralHistoryPhysicalService.LoadFields(MedicalClinicalSql.ConnectionString(), CurrentEncounterID)
            ' With allowCarriedProfile, an empty encounter that is not finalized keeps whatever is
            ' already in the editors rather than clearing them.
            If allowCarriedProfile AndAlso values.Count = 0 AndAlso Not MedicalEncounterService.IsFinalized(CurrentEncounterID) Then
                SetClinicalButtonsState()
                Exit Sub
            End If

            ' Read before the clear calls below, these texts and the passed history are fallbacks
            ' for records with no key starting with "Hp".
            Dim compatibilityValues = New Dictionary(Of String, String) From {
                {"ChiefComplaint", MainComplain.Text},
                {"FocusedExamination", Examination.Text},
                {"Assessment", UltraSound.Text},
                {"PatientAdvice", Advice.Text},
                {"PatientHistory", savedPatientHistory},
                {"Prescription", Prescription.Text}}

            ' Stored values win, and a fallback fills only a missing key. For example, if a record
            ' holds ChiefComplaint "cough" and no Hp keys, ChiefComplaint stays "cough" and
            ' FocusedExamination takes Examination's text.
            If Not values.Keys.Any(Function(key) key.StartsWith("Hp", StringComparison.Ordinal)) Then
                For Each item As KeyValuePair(Of String, String) In compatibilityValues
                    If Not values.ContainsKey(item.Key) Then values(item.Key) = item.Value
                Next
            End If

            ' Clearing first leaves editors whose keys are absent from values blank instead of
            ' showing earlier text.
            ClearPatientClinicalProfileControls()
            ClearDoctorVisitMedicalDataControls()
            Prescription.Text = ""

            For Each item As KeyValuePair(Of String, BaseEdit) In GetPatientClinicalProfileControls()
                If values.ContainsKey(item.Key) Then item.Value.Text = values(item.Key)
            Next

            For Each item As KeyValuePair(Of String, BaseEdit) In GetDoctorVisitMedicalControls()
                If values.ContainsKey(item.Key) Then item.Value.Text = values(item.Key)
            Next

            ApplyMedicalValues(values, False)
            SetClinicalButtonsState()
        Catch ex As Exception
            ' Any failure, including the schema check, is rethrown with the load message prefixed
            ' and the original as the inner exception.
            Throw New InvalidOperationException("تعذر تحميل نسخة الزيارة المحفوظة." & vbCrLf & ex.Message, ex)
        End Try
    End Sub

    Private Sub SetClinicalButtonsState()
        Dim [readOnly] = EncounterReadiness IsNot Nothing AndAlso Not EncounterReadiness.IsReady
        ' A visit needs a positive SickNo and either FatoraID or EnterNo above zero. The session
        ' must also own the visit unless cross-doctor editing is allowed.
        Dim unavailable = [readOnly] OrElse PatientOverviewOnly OrElse MedicalDataLoadFailed OrElse
                          CurrentVisit Is Nothing OrElse
                          CurrentVisit.SickNo <= 0 OrElse
                          (CurrentVisit.FatoraID <= 0 AndAlso CurrentVisit.EnterNo <= 0) OrElse
                          CurrentVisit.IsReadOnly OrElse
                          WorkspaceSession Is Nothing OrElse
                          (Not WorkspaceSession.Owns(CurrentVisit) AndAlso
                           Not CrossDoctorEditAllowed())
        ' The finalization check runs only when nothing else already blocks editing. If it throws,
        ' medical data is marked failed and editing is locked.
        If Not unavailable AndAlso CurrentEncounterID > 0 Then
            Try
                unavailable = MedicalEncounterService.IsFinalized(CurrentEncounterID)
            Catch
                MedicalDataLoadFailed = True
                unavailable = True
            End Try
        End If

        For Each editor In GetMedicalSuggestionControls().Values
            editor.ReadOnly = unavailable
        Next
        SetHistoryPhysicalReadOnly(unavailable)
        ' Prescription stays read-only in every state.
        Prescription.Properties.ReadOnly = True

        btn_prescription.Enabled = Not unavailable
        BtnSave.Enabled = Not unavailable
        BtnCompleteEncounter.Enabled = Not unavailable
        btn_sick_fatora.Enabled = Not unavailable
        ' Unlike the other buttons, this one ignores unavailable. It can stay enabled for a
        ' finalized encounter or another doctor's visit as long as EnterNo is positive.
        BtnNewProgress.Enabled = ShowingPatient AndAlso CurrentVisit IsNot Nothing AndAlso CurrentVisit.EnterNo > 0 AndAlso
                                 Not MedicalDataLoadFailed AndAlso Not [readOnly]
        BtnNewProgress.Visible = ShowingPatient AndAlso CurrentVisit IsNot Nothing AndAlso CurrentVisit.EnterNo > 0
        If ShowingPatient Then UpdatePatientIdentity()
    End Sub
End Class
