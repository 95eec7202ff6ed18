' Loads, saves and prints a doctor's history-and-physical record through the form's editors.
' Values move as a flat map of string keys to strings. CaptureMedicalValues reads it from the
' profile, visit and field editors, and ApplyMedicalValues and WriteHistoryPhysicalValue write it
' back into them. A JSON fingerprint of that map, stored in HistoryPhysicalBaseline by
' RememberMedicalValues, is how unsaved edits are detected before printing. TrySaveDoctorCard runs
' its guards in order, saves, and then resets the baseline; printing calls
' PrepareSavedMedicalReport first so a report only comes from a saved copy.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository
Imports System.Globalization
Imports Newtonsoft.Json

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

#Region "Medical encounter service compatibility"

    ''' <summary>
    ''' Maps one stored string onto its editor. For a checked list the string is a JSON array of
    ''' item values, and only matching items are checked. Numbers use invariant decimal text and
    ''' dates must be "yyyy-MM-dd", so "12.5" and "2024-03-01" parse, while "12,5" or another date
    ''' layout makes Parse throw. An empty or null value clears the editor to Nothing, or unchecks
    ''' every item.
    ''' </summary>
    Private Sub WriteHistoryPhysicalValue(ByVal field As GeneralHistoryPhysicalField, ByVal value As String)

        Dim editor = MedicalEditorByName(field.EditorName)
        ' A field whose editor cannot be found is an error here, whereas
        ' SetHistoryPhysicalReadOnly just skips it.
        If editor Is Nothing Then Throw New InvalidOperationException("Missing medical editor: " & field.EditorName)
        value = If(value, "")
        If TypeOf editor Is CheckedListBoxControl Then
            Dim list = DirectCast(editor, CheckedListBoxControl)
            ' An empty string is handled apart from JSON, so clearing a list never reaches
            ' DeserializeObject.
            Dim selected = If(value = "", New List(Of String)(), JsonConvert.DeserializeObject(Of List(Of String))(value))
            For index As Integer = 0 To list.Items.Count - 1
                ' Item values are compared as invariant strings, so a numeric item value 3 matches
                ' the stored text "3".
                list.SetItemChecked(index, selected.Contains(Convert.ToString(list.Items(index).Value, CultureInfo.InvariantCulture)))
            Next
            Return
        End If
        Dim edit = TryCast(editor, BaseEdit)
        If edit Is Nothing Then
            ' Editors that are not BaseEdit controls only take plain text, whatever the field's
            ' Kind.
            editor.Text = value : Return
        End If
        If field.Kind = "Number" Then
            edit.EditValue = If(value = "", Nothing, CObj(Decimal.Parse(value, CultureInfo.InvariantCulture)))
        ElseIf field.Kind = "Date" Then
            edit.EditValue = If(value = "", Nothing, CObj(Date.ParseExact(value, "yyyy-MM-dd", CultureInfo.InvariantCulture)))
        Else
            edit.EditValue = If(value = "", Nothing, value)
        End If
    End Sub

    ''' <summary>
    ''' With no argument, profileOnly has no value and every "Hp" or "Sp" field is cleared. True
    ''' clears only profile fields, and False only non-profile ones.
    ''' </summary>
    Private Sub ClearHistoryPhysical(Optional ByVal profileOnly? As Boolean = Nothing)
        ' The flag stays set for the whole batch, and the Finally resets it even if a write throws
        ' partway.
        ApplyingHistoryPhysicalValues = True
        Try
            For Each field In GeneralHistoryPhysicalFields.All.Concat(ClinicalSpecialtyFields.All).Where(Function(f) f.Key.StartsWith("Hp", StringComparison.Ordinal) OrElse f.Key.StartsWith("Sp", StringComparison.Ordinal))
                If Not profileOnly.HasValue OrElse field.IsProfile = profileOnly.Value Then WriteHistoryPhysicalValue(field, "")
            Next
        Finally
            ApplyingHistoryPhysicalValues = False
        End Try
    End Sub

    ''' <summary>
    ''' Later loops overwrite earlier ones, so a key present in both the control maps and the field
    ''' lists ends up with the field's value. Control text is trimmed, so surrounding spaces alone
    ''' never count as an edit.
    ''' </summary>
    Private Function CaptureMedicalValues() As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each entry In GetPatientClinicalProfileControls()
            values(entry.Key) = entry.Value.Text.Trim()
        Next
        For Each entry In GetDoctorVisitMedicalControls()
            values(entry.Key) = entry.Value.Text.Trim()
        Next
        For Each field In GeneralHistoryPhysicalFields.All.Concat(ClinicalSpecialtyFields.All)
            values(field.Key) = ReadHistoryPhysicalValue(field)
        Next
        Return values
    End Function

    ''' <summary>
    ''' Profile keys are the profile control keys plus every history-physical field flagged
    ''' IsProfile, with duplicates removed.
    ''' </summary>
    Private Function MedicalProfileKeys() As IEnumerable(Of String)
        Return GetPatientClinicalProfileControls().Keys.Concat(GeneralHistoryPhysicalFields.All.Where(Function(f) f.IsProfile).Select(Function(f) f.Key)).Distinct()
    End Function

    ''' <summary>
    ''' Only keys present in values are written; editors whose key is absent keep what they show.
    ''' With profileOnly True, non-profile controls and fields are left untouched.
    ''' </summary>
    Private Sub ApplyMedicalValues(ByVal values As Dictionary(Of String, String), Optional ByVal profileOnly As Boolean = False)

        ApplyingHistoryPhysicalValues = True
        Try
            For Each entry In GetMedicalSuggestionControls()
                If profileOnly AndAlso Not MedicalProfileKeys().Contains(entry.Key) Then Continue For
                If values.ContainsKey(entry.Key) Then entry.Value.Text = values(entry.Key)
            Next
            For Each field In GeneralHistoryPhysicalFields.All.Concat(ClinicalSpecialtyFields.All)
                ' HpBmi is never written from stored values, and SetHistoryPhysicalReadOnly keeps
                ' it read-only too.
                If field.Key = "HpBmi" Then Continue For
                If profileOnly AndAlso Not field.IsProfile Then Continue For
                If values.ContainsKey(field.Key) Then WriteHistoryPhysicalValue(field, values(field.Key))
            Next
        Finally
            ApplyingHistoryPhysicalValues = False
        End Try
    End Sub

    ''' <summary>
    ''' Pairs are sorted by key before serializing, so two captures of the same content give the
    ''' same string whatever order the dictionary was filled in.
    ''' </summary>
    Private Function MedicalValuesFingerprint() As String
        Dim values = CaptureMedicalValues()
        Return JsonConvert.SerializeObject(values.OrderBy(Function(pair) pair.Key).ToArray())
    End Function

    ''' <summary>
    ''' Called after a save; it makes the current screen content the new baseline, so
    ''' PrepareSavedMedicalReport sees no unsaved changes until the next edit.
    ''' </summary>
    Private Sub RememberMedicalValues()

        HistoryPhysicalBaseline = MedicalValuesFingerprint()
        HasUnsavedClinicalInput = False
        If ShowingPatient Then UpdatePatientIdentity()
    End Sub

    ''' <summary>
    ''' Decides whether a user may save a visit owned by another doctor. Overview-only mode or a
    ''' negative user number always refuses. Otherwise the acting doctor is resolved (doctor 0 when
    ''' there is no workspace session) and ClinicalRecordRevisionService decides.
    ''' </summary>
    Private Function CrossDoctorEditAllowed() As Boolean

        If PatientOverviewOnly Then Return False
        Dim userId = MedicalActor.CurrentUserNo()
        If userId < 0 Then Return False
        Dim connection = MedicalClinicalSql.ConnectionString()
        Dim userDoctor = MedicalActor.TryResolveActingDoctor(connection, userId, If(WorkspaceSession Is Nothing, 0L, WorkspaceSession.DoctorNo))
        Return ClinicalRecordRevisionService.CanEditClinicalRecords(userId, userDoctor)
    End Function

    ''' <summary>
    ''' Returns True only when the record reached the database. Every Throw inside the outer Try
    ''' lands in the final Catch, which shows an error dialog and returns False, so callers never
    ''' see an exception. The entered data stays on screen either way.
    ''' </summary>
    Private Function TrySaveDoctorCard(Optional ByVal completeEncounter As Boolean = False) As Boolean

        Try
            ' Readiness is checked first, so the buttons are refreshed even when the save is
            ' refused.
            RefreshEncounterReadiness()
            If Not EncounterReadiness.IsReady Then
                SetClinicalButtonsState()
                XtraMessageBox.Show(Me, EncounterReadiness.UserMessage, "حفظ المقابلة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            If PatientOverviewOnly OrElse WorkspaceSession Is Nothing OrElse
               (Not WorkspaceSession.Owns(CurrentVisit) AndAlso Not CrossDoctorEditAllowed()) Then
                Throw New InvalidOperationException("هذا عرض للسجل فقط؛ افتح مقابلة الطبيب العامل أو ابدأ متابعة جديدة.")
            End If
            If MedicalDataLoadFailed Then
                XtraMessageBox.Show("تعذر تحميل بيانات الزيارة كاملة. أعد اختيار الزيارة قبل الحفظ.", "حفظ الزيارة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' A visit needs either an invoice (FatoraID) or an entry (EnterNo), plus a patient
            ' (SickNo). For example, FatoraID 0, EnterNo 7 and SickNo 12 passes this check.
            If (CurrentVisit.FatoraID = 0 AndAlso CurrentVisit.EnterNo = 0) OrElse CurrentVisit.SickNo = 0 Then
                XtraMessageBox.Show("الرجاء اختيار حالة وزيارة أولاً.", "حفظ الزيارة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' If the doctor or clinic shown in the form's boxes no longer matches the loaded
            ' visit, nothing is saved.
            If CLng(OBJ.ToDec(DocNo.Text, Nothing)) <> CurrentVisit.DocNo OrElse CLng(OBJ.ToDec(EiadaNo.Text, Nothing)) <> CurrentVisit.EiadaNo Then
                Throw New InvalidOperationException("تغير الطبيب أو القسم. أعد اختيار الزيارة قبل الحفظ.")
            End If
            ' The user's workspace is reloaded and the same doctor and clinic are chosen again
            ' before writing. If that fails, the Catch reports it and no save happens. Workplaces
            ' are disposed whether or not Choose succeeds.
            Dim freshSession = MedicalWorkspaceSession.Load(MedicalClinicalSql.ConnectionString(), CLng(User))
            Try
                freshSession.Choose(WorkspaceSession.DoctorNo, WorkspaceSession.ClinicNo)
            Finally
                freshSession.Workplaces.Dispose()
            End Try
            Dim fields = CaptureMedicalValues()
            Dim snapshot = BuildClinicalSnapshot("Draft")
            snapshot.SickNo = CurrentVisit.SickNo : snapshot.FatoraID = CurrentVisit.FatoraID
            snapshot.DocNo = CurrentVisit.DocNo : snapshot.EiadaNo = CurrentVisit.EiadaNo
            snapshot.EiadaTypeNo = CurrentVisit.EiadaTypeNo
            ' The encounter type comes from the HpVisitType field, and falls back to "Doctor
            ' Visit" when that field is missing or empty.
            snapshot.EncounterType = If(fields.ContainsKey("HpVisitType") AndAlso fields("HpVisitType") <> "", fields("HpVisitType"), "Doctor Visit")
            Dim userNo = MedicalActor.CurrentUserNo()
            CurrentEncounterID = GeneralHistoryPhysicalService.SaveContext(MedicalClinicalSql.ConnectionString(), CurrentVisit, snapshot, fields, userNo, If(completeEncounter, MedicalSaveIntent.SaveAndComplete, MedicalSaveIntent.SaveDraft), MedicalActor.ResolveActingDoctor(MedicalClinicalSql.ConnectionString(), userNo, WorkspaceSession.DoctorNo))
            ' The hidden completion box mirrors the visit's IsCompleted flag after the save, and a
            ' null flag counts as not completed.
            visit_don.Text = If(CurrentVisit.IsCompleted.GetValueOrDefault(), "1", "0")
            LastEncounterSavedAt = DateTime.Now
            RememberMedicalValues()
            SetClinicalButtonsState()
            UpdateClinicalContextDisplay()
            ' By this point the encounter is already saved, so a failure to log user history is
            ' only a warning and the method still returns True.
            Try
                SetUserHistory(0, CurrentVisit.FatoraID, If(completeEncounter, "إنهاء مقابلة", "حفظ مقابلة"), "المريض " & CurrentVisit.SickNo.ToString() & "، الطبيب " & WorkspaceSession.DoctorName & "، السجل " & CurrentEncounterID.ToString())
            Catch historyEx As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "حُفظت المقابلة. أعد فتحها للتحقق.",
                    historyEx,
                    "FrmDoctorCard.TrySaveDoctorCard",
                    Me,
                    "حُفظت المقابلة وبيانات تدقيقها، لكن تعذر تسجيل نشاط المستخدم: " & historyEx.Message,
                    MessageBoxIcon.Warning,
                    "")
            End Try
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "لم يتم حفظ الزيارة. البيانات المدخلة ما زالت على الشاشة.",
                ex,
                "FrmDoctorCard.TrySaveDoctorCard",
                Me,
                "لم يتم حفظ الزيارة. البيانات المدخلة ما زالت على الشاشة." & vbCrLf & ex.Message,
                MessageBoxIcon.Error,
                "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Besides the requested state, HpBmi and Prescription always stay read-only. Editors that are
    ''' not BaseEdit controls cannot be made read-only, so they are disabled instead.
    ''' </summary>
    Private Sub SetHistoryPhysicalReadOnly(ByVal readOnlyValue As Boolean)
        For Each field In GeneralHistoryPhysicalFields.All.Concat(ClinicalSpecialtyFields.All)
            Dim editor = MedicalEditorByName(field.EditorName)
            Dim edit = TryCast(editor, BaseEdit)
            If edit IsNot Nothing Then
                edit.Properties.ReadOnly = readOnlyValue OrElse field.Key = "HpBmi" OrElse
                    field.Key = "Prescription"
            ElseIf editor IsNot Nothing Then
                editor.Enabled = Not readOnlyValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False when printing should stop. When the screen differs from the saved baseline,
    ''' Yes saves first, No prints the stored copy and leaves the edits unsaved, and Cancel aborts.
    ''' A failed save also aborts.
    ''' </summary>
    Private Function PrepareSavedMedicalReport() As Boolean
        If MedicalDataLoadFailed Then
            XtraMessageBox.Show(
                "تعذر تحميل بيانات الزيارة كاملة. أعد اختيار الزيارة قبل الطباعة.",
                "طباعة",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return False
        End If
        If CurrentVisit.FatoraID = 0 AndAlso CurrentVisit.EnterNo = 0 Then
            XtraMessageBox.Show(
                "الرجاء اختيار زيارة أولاً.",
                "طباعة",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            Return False
        End If
        If HistoryPhysicalBaseline <> MedicalValuesFingerprint() Then
            Dim result = XtraMessageBox.Show(
                "توجد تعديلات غير محفوظة." & vbCrLf &
                "نعم: حفظ وطباعة. لا: طباعة النسخة المحفوظة. إلغاء: الرجوع.",
                "طباعة الزيارة",
                MessageBoxButtons.YesNoCancel,
                MessageBoxIcon.Question)
            If result = DialogResult.Cancel Then Return False
            If result = DialogResult.Yes AndAlso Not TrySaveDoctorCard() Then Return False
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Prints a saved encounter by its EncounterID. Without one, it prints the legacy service-row
    ''' report found by FatoraID and SickNo, but only after confirming that an undeleted TblKhedma
    ''' row exists for this patient, doctor and clinic.
    ''' </summary>
    Private Sub BtnPrintHistoryPhysical_Click(sender As Object, e As EventArgs) Handles BtnPrintHistoryPhysical.Click
        Try
            If Not PrepareSavedMedicalReport() Then
                Return
            End If
            Dim savedEncounterId = CurrentVisit.EncounterID
            ' Without an encounter id, the legacy path needs an invoice number to look up.
            If savedEncounterId = 0 AndAlso CurrentVisit.FatoraID = 0 Then
                Throw New InvalidOperationException("احفظ المتابعة أولاً.")
            End If
            If savedEncounterId = 0 AndAlso Not OBJ.CheckRecordExsist(
                "SELECT IDNumber FROM TblKhedma WHERE FatoraID=" & CurrentVisit.FatoraID &
                " AND SickNo=" & CurrentVisit.SickNo &
                " AND DocNo=" & CurrentVisit.DocNo &
                " AND EiadaNo=" & CurrentVisit.EiadaNo &
                " AND ISNULL(Del,0)<>1") Then
                Throw New InvalidOperationException("لا توجد نسخة محفوظة لهذا الطبيب والقسم. احفظ السجل قبل الطباعة.")
            End If
            ' The legacy report reads FatoraID and SickNo from the form's text boxes, not from
            ' CurrentVisit.
            Dim report = If(savedEncounterId > 0, GeneralHistoryPhysicalService.LoadReport(MedicalClinicalSql.ConnectionString(), savedEncounterId), GeneralHistoryPhysicalService.LoadLegacyReport(MedicalClinicalSql.ConnectionString(), CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(OBJ.ToDec(SickNo.Text, Nothing))))
            Using form As New RptGeneralHistoryPhysicalExamination
                VelratoReportBranding.ApplyFooter(form)
                form.ConfigureReport(report.Sections, report.Facility, report.PatientHeader, report.EncounterHeader)
                ' The document is built before the preview opens; both the form and the print tool
                ' are disposed when the preview closes.
                form.CreateDocument()
                Using printTool As New DevExpress.XtraReports.UI.ReportPrintTool(form, False)
                    printTool.ShowPreviewDialog()
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex,
                "FrmDoctorCard.BtnPrintHistoryPhysical_Click",
                Me,
                ex.Message,
                MessageBoxIcon.Error,
                "")
        End Try
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose runs even if disposing the component container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDoctorCard))
        Me.SuspendLayout()
        Me.InitializeFrame(resources)
        Me.InitializeWorklist(resources)
        Me.InitializePatientArea(resources)
        Me.InitializeConsultationSheet()
        Me.InitializeClinicalPages(resources)
        Me.InitializeSheetLayout(resources)
        Me.InitializeHiddenFields(resources)
        Me.InitializeMenus(resources)
        '
        'FrmDoctorCard
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1300, 720)
        Me.MinimumSize = New System.Drawing.Size(900, 500)
        Me.KeyPreview = True
        Me.Controls.Add(Me.PatientPanel)
        Me.Controls.Add(Me.WorklistPanel)
        Me.Controls.Add(Me.HiddenFields)
        Me.Controls.Add(Me.WorkflowGuidance)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.WorkingIdentityLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmDoctorCard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "المستشفى | عيادتي"
        Me.ResumeLayout(False)

    End Sub

End Class
