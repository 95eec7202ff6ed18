' Runs the doctor card as a two-mode workspace: a worklist mode where the working clinic and
' doctor are chosen, and a patient mode where one encounter sheet is read or edited. A shared
' WorkspaceSession holds the chosen doctor and clinic. InitializeMyClinicSession loads it,
' CommitWorkingSelection changes it from the picker editors, and RestoreWorkingEditors writes it
' back into those editors while Skip_Event is raised, so the write does not trigger a new commit.
' ShowPatientWorkspace switches panels and buttons between the modes. UpdateWorkingIdentity and
' UpdateWorkflowGuidance rebuild the header and guidance line from shared flags such as
' ShowingPatient, MedicalDataLoadFailed and HasUnsavedClinicalInput, which ClinicalInputChanged
' sets when a clinical editor changes.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports ZaldaTor.Core.Clinical
Imports ZaldaTor.Core.Clinical.Ward

Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Picks exactly one guidance message; the first matching branch wins, so the order of the
    ''' checks is the priority. Only three states set the warning colour: a failed load, an unready
    ''' schema and unsaved edits.
    ''' </summary>
    Private Sub UpdateWorkflowGuidance()
        If WorkflowGuidance Is Nothing Then Return
        Dim warning = False
        ' In worklist mode the clinic is asked for first. The admissions tab gets its own hint
        ' even when no doctor is chosen.
        If Not ShowingPatient Then
            If WorkspaceSession Is Nothing OrElse WorkspaceSession.ClinicNo <= 0 Then
                WorkflowGuidance.Text = "اختر العيادة لعرض مرضاها."
            ElseIf ReferenceEquals(WorklistTabs.SelectedTabPage, TabOpenAdmissions) Then
                WorkflowGuidance.Text = "افتح ملف المريض المنوّم لقراءته أو لإضافة متابعة جديدة."
            ElseIf WorkspaceSession.DoctorNo <= 0 Then
                WorkflowGuidance.Text = "اختر الطبيب ثم افتح المريض من القائمة."
            Else
                WorkflowGuidance.Text = "افتح المريض من القائمة لبدء المقابلة."
            End If
        ElseIf MedicalDataLoadFailed Then
            WorkflowGuidance.Text = "تعذر تحميل بيانات المريض كاملة؛ أعد فتحه من القائمة قبل التعديل."
            warning = True
        ElseIf EncounterReadiness IsNot Nothing AndAlso Not EncounterReadiness.IsReady Then
            WorkflowGuidance.Text = EncounterReadiness.UserMessage & "؛ للعرض فقط."
            warning = True
        ElseIf PatientOverviewOnly Then
            WorkflowGuidance.Text = If(AdmissionGuidance = "", "ملف المريض للعرض؛ افتح زيارة سابقة أو ارجع إلى مرضاي.", AdmissionGuidance)
        ElseIf ViewOrdersButton.Checked Then
            WorkflowGuidance.Text = "هنا تظهر طلبات المريض ونتائجها؛ افتح الطلب لقراءة النتيجة. النتيجة الفارغة لم تُدخل بعد."
        ElseIf ViewHistoryButton.Checked Then
            WorkflowGuidance.Text = "اختر نوع السجل ثم افتح السطر المطلوب."
        ElseIf CurrentVisit IsNot Nothing AndAlso (CurrentVisit.IsReadOnly OrElse (WorkspaceSession IsNot Nothing AndAlso
                Not WorkspaceSession.Owns(CurrentVisit) AndAlso Not CrossDoctorEditAllowed())) Then
            WorkflowGuidance.Text = "هذه المقابلة للقراءة فقط."
        ElseIf HasUnsavedClinicalInput Then
            WorkflowGuidance.Text = "توجد تعديلات غير محفوظة — اضغط «حفظ المقابلة»."
            warning = True
        ElseIf LastEncounterSavedAt.HasValue Then
            WorkflowGuidance.Text = "تم حفظ المقابلة الساعة " & LastEncounterSavedAt.Value.ToString("HH:mm") & "."
        Else
            WorkflowGuidance.Text = "اكتب بيانات المقابلة ثم اضغط «حفظ المقابلة»."
        End If

        ' The tooltip repeats the whole message, and the warning colour is applied only for the
        ' flagged states above.
        WorkflowGuidance.Appearance.ForeColor = If(warning, VelratoWorkspaceThemeHelper.WarningColor, VelratoWorkspaceThemeHelper.ControlTextColor)
        WorkflowGuidance.Appearance.Options.UseForeColor = True
        WorkflowGuidance.ToolTip = WorkflowGuidance.Text
    End Sub

    ''' <summary>
    ''' The inspection result comes from a cached call. LastMedicalDiagnostic keeps a result only
    ''' when the schema is not ready, and the details button is shown only in that case.
    ''' </summary>
    Private Sub RefreshEncounterReadiness()
        EncounterReadiness = MedicalSchemaReadinessService.InspectEncountersCached(MedicalClinicalSql.ConnectionString())
        LastMedicalDiagnostic = If(EncounterReadiness.IsReady, Nothing, EncounterReadiness)
        BtnSchemaDetails.Visible = Not EncounterReadiness.IsReady
    End Sub

    Private Sub ShowEncounterSchemaDetails(sender As Object, e As EventArgs) Handles BtnSchemaDetails.Click
        If EncounterReadiness Is Nothing Then RefreshEncounterReadiness()
        ' When the schema is ready, LastMedicalDiagnostic is Nothing, so the dialog falls back to
        ' EncounterReadiness.
        FrmMedicalDiagnostics.ShowDetails(Me, If(LastMedicalDiagnostic, EncounterReadiness))
    End Sub

    ''' <summary>
    ''' The menu item reuses the button handler, so both paths show the same details.
    ''' </summary>
    Private Sub ShowEncounterSchemaMenu(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MenuSchemaDetails.ItemClick
        ShowEncounterSchemaDetails(sender, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Opens a fresh connection for every call, and the adapter opens and closes it while filling.
    ''' The caller owns and must dispose the returned table. An ADO.NET parameter can belong to only
    ''' one command, so each call needs new parameter objects, which WorkspaceId supplies.
    ''' </summary>
    Private Function WorkspaceQuery(sql As String, ParamArray parameters As SqlClient.SqlParameter()) As DataTable
        Using cn As New SqlClient.SqlConnection(MedicalClinicalSql.ConnectionString()),
              cmd As New SqlClient.SqlCommand(sql, cn)
            cmd.Parameters.AddRange(parameters)
            Using adapter As New SqlClient.SqlDataAdapter(cmd)
                Dim table As New DataTable()
                adapter.Fill(table)
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists the visits, as "date / doctor", that supplied the newest value of each profile field.
    ''' Cancelled, error and deleted encounters are excluded, and so are rows with a form or a
    ''' repeat index.
    ''' </summary>
    Private Function ReadProfileSources(patientNo As Long) As String
        Dim table = WorkspaceQuery(
            "SELECT v.FieldKey,e.EncounterDate,e.EncounterTime,e.IDNumber,d.DocName " &
            "FROM dbo.TblDoctorEncounterFieldValue v " &
            "JOIN dbo.TblDoctorEncounter e ON e.IDNumber=v.EncounterID " &
            "LEFT JOIN dbo.TblDoctor d ON d.DocNo=e.DocNo " &
            "WHERE e.SickNo=@sick AND ISNULL(e.Del,0)<>1 AND ISNULL(v.Del,0)<>1 " &
            "AND ISNULL(v.FormID,0)=0 AND ISNULL(v.RepeatIndex,0)=0 " &
            "AND ISNULL(e.Status,N'') NOT IN (N'Cancelled',N'EnteredInError') " &
            "ORDER BY e.EncounterDate DESC,e.EncounterTime DESC,e.VersionNo DESC,e.IDNumber DESC,v.IDNumber DESC",
            WorkspaceId("@sick", patientNo))

        ' Ordinal comparison means a field key must match a profile key exactly, including case.
        Dim profileKeys As New HashSet(Of String)(MedicalProfileKeys(), StringComparer.Ordinal)
        Dim carried As New HashSet(Of String)(StringComparer.Ordinal)
        Dim visits As New List(Of String)()
        For Each row As DataRow In table.Rows
            Dim key = Convert.ToString(row("FieldKey"))
            ' Rows arrive newest first, so carried.Add succeeds only for the first row of each
            ' key. For example, if key A was last filled at visit X and key B at an older visit Y,
            ' the result lists X then Y, and older rows for A are skipped.
            If Not profileKeys.Contains(key) OrElse Not carried.Add(key) Then Continue For
            ' The LEFT JOIN can leave DocName null; Convert.ToString turns that into an empty
            ' name. Two encounters on the same day with the same doctor collapse into one entry.
            Dim visit = Convert.ToDateTime(row("EncounterDate")).ToString("yyyy-MM-dd") & " / " &
                        Convert.ToString(row("DocName"))
            If Not visits.Contains(visit) Then visits.Add(visit)
        Next
        table.Dispose()
        ' When no profile key has any surviving row, a fixed sentence replaces the list.
        Return If(visits.Count = 0, "No previous history on file.",
                  "History carried forward from: " & String.Join("; ", visits))
    End Function


    ''' <summary>
    ''' Builds a new BigInt parameter on every call, so the same name can be used again in later
    ''' queries.
    ''' </summary>
    Private Shared Function WorkspaceId(name As String, value As Long) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(name, SqlDbType.BigInt) With {.Value = value}
    End Function

    ''' <summary>
    ''' The old session's Workplaces are disposed before the session is replaced. The steps then
    ''' load the session, check readiness, attach edit tracking, fill the pickers and switch to
    ''' worklist mode.
    ''' </summary>
    Private Sub InitializeMyClinicSession()
        If WorkspaceSession IsNot Nothing Then WorkspaceSession.Workplaces.Dispose()
        WorkspaceSession = MedicalWorkspaceSession.Load(MedicalClinicalSql.ConnectionString(), CLng(User))
        RefreshEncounterReadiness()
        BindClinicalSaveIndicator()
        RestoreWorkingEditors()
        ShowPatientWorkspace(False)
        UpdateWorkingIdentity()
    End Sub


    ''' <summary>
    ''' Releases the session's Workplaces when the form is disposed.
    ''' </summary>
    Private Sub DisposeMyClinicSession(sender As Object, e As EventArgs) Handles Me.Disposed
        If WorkspaceSession IsNot Nothing Then WorkspaceSession.Workplaces.Dispose()
    End Sub


    ''' <summary>
    ''' Gathers the suggestion controls plus the editors of every general and specialty field. The
    ''' HashSet removes duplicates, and removing each handler before adding it means repeated calls
    ''' leave one subscription per control.
    ''' </summary>
    Private Sub BindClinicalSaveIndicator()
        Dim clinicalControls As New HashSet(Of Control)(GetMedicalSuggestionControls().Values.Cast(Of Control)())
        For Each field In GeneralHistoryPhysicalFields.All.Concat(ClinicalSpecialtyFields.All)
            Dim editor = MedicalEditorByName(field.EditorName)
            If editor IsNot Nothing Then clinicalControls.Add(editor)
        Next
        For Each clinicalControl In clinicalControls
            RemoveHandler clinicalControl.TextChanged, AddressOf ClinicalInputChanged
            AddHandler clinicalControl.TextChanged, AddressOf ClinicalInputChanged
            ' Checked list boxes also report item checks, so ticking an item counts as an edit.
            Dim checkedList = TryCast(clinicalControl, DevExpress.XtraEditors.CheckedListBoxControl)
            If checkedList IsNot Nothing Then
                RemoveHandler checkedList.ItemCheck, AddressOf ClinicalInputChanged
                AddHandler checkedList.ItemCheck, AddressOf ClinicalInputChanged
            End If
        Next
    End Sub

    ''' <summary>
    ''' Edits are ignored in worklist mode, during internal navigation, while loaded values are
    ''' applied and in overview-only mode. This keeps filling the sheet by code from marking it
    ''' unsaved.
    ''' </summary>
    Private Sub ClinicalInputChanged(sender As Object, e As EventArgs)
        If Not ShowingPatient OrElse InternalMedicalNavigation OrElse ApplyingHistoryPhysicalValues OrElse _
            PatientOverviewOnly Then Return
        HasUnsavedClinicalInput = True
        UpdatePatientIdentity()
    End Sub

    ''' <summary>
    ''' Skip_Event is saved and restored rather than reset to False, so a caller that already
    ''' suppresses events keeps that suppression after this call.
    ''' </summary>
    Private Sub RestoreWorkingEditors()
        If WorkspaceSession Is Nothing Then Return
        Dim previous = Skip_Event
        Skip_Event = True
        Try
            EiadaNo.Text = WorkspaceSession.ClinicNo.ToString()
            EiadaName.Text = WorkspaceSession.ClinicName
            DocNo.Text = WorkspaceSession.DoctorNo.ToString()
            DocName.Text = WorkspaceSession.DoctorName
        Finally
            Skip_Event = previous
        End Try
    End Sub

    ''' <summary>
    ''' Reads the picker editors into the session. A linked doctor always replaces the doctor typed
    ''' in. A clinic of zero or less clears the clinic and refreshes. A positive doctor goes through
    ''' Choose. Otherwise the clinic alone is looked up, and the doctor is cleared.
    ''' </summary>
    Private Sub CommitWorkingSelection()
        If WorkspaceSession Is Nothing OrElse ShowingPatient OrElse Skip_Event Then Return
        Dim requestedDoctor As Long = CLng(OBJ.ToDec(DocNo.Text, Nothing))
        Dim requestedClinic As Long = CLng(OBJ.ToDec(EiadaNo.Text, Nothing))
        If WorkspaceSession.LinkedDoctorNo > 0 Then requestedDoctor = WorkspaceSession.LinkedDoctorNo
        ' With no clinic, the doctor fields are left as they were and only the clinic fields are
        ' zeroed.
        If requestedClinic <= 0 Then
            WorkspaceSession.ClinicNo = 0
            WorkspaceSession.ClinicName = ""
            WorkspaceSession.ClinicTypeNo = 0
            UpdateWorkingIdentity()
            RefreshMedicalWorklists()
            Return
        End If
        Try
            If requestedDoctor > 0 Then
                WorkspaceSession.Choose(requestedDoctor, requestedClinic)
            Else
                Using clinic = WorkspaceQuery(
                    "SELECT EiadaName,EiadaTypeNo FROM dbo.TblEiada WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1",
                    WorkspaceId("@clinic", requestedClinic))
                    ' The lookup must return exactly one non-deleted clinic; otherwise the message
                    ' ends up in WorklistStatus through the Catch block.
                    If clinic.Rows.Count <> 1 Then Throw New InvalidOperationException("القسم المحدد غير موجود أو محذوف.")
                    WorkspaceSession.DoctorNo = 0
                    WorkspaceSession.DoctorName = ""
                    WorkspaceSession.ClinicNo = requestedClinic
                    WorkspaceSession.ClinicName = Convert.ToString(clinic.Rows(0)("EiadaName"))
                    WorkspaceSession.ClinicTypeNo = CLng(OBJ.ToDec(clinic.Rows(0)("EiadaTypeNo"), Nothing))
                End Using
            End If
            ' After a successful change, the editors, the load-failure flag, the current visit and
            ' the history baseline are reset before the worklists reload.
            RestoreWorkingEditors()
            MedicalDataLoadFailed = False
            CurrentVisit = New MedicalVisitContext()
            HistoryPhysicalBaseline = ""
            UpdateWorkingIdentity()
            RefreshMedicalWorklists()
        Catch ex As Exception
            WorkspaceSession.ClinicNo = 0
            UpdateWorkingIdentity()
            WorklistStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                "FrmDoctorCard.CommitWorkingSelection", ex.Message)
        End Try
    End Sub

    Public Property PendingFollowUpEnterNo As Long

    ''' <summary>
    ''' Opens an admission's follow-up from outside the form. It leaves patient mode, loads the
    ''' admission row, commits its clinic and doctor into the session and checks that the session
    ''' landed on that clinic and is ready. It then opens the admission.
    ''' </summary>
    Public Sub OpenAdmissionFollowUp(enterNo As Long)
        Try
            If ShowingPatient Then
                ReturnToMyPatients(Nothing, EventArgs.Empty)
                ' ReturnToMyPatients leaves ShowingPatient True when the user refuses to leave,
                ' and this check detects that.
                If ShowingPatient Then Return
            End If
            Dim patientNo As Long
            Dim clinicNo As Long
            Dim doctorNo As Long
            Using admission = WorkspaceQuery(
                "SELECT SickNo,EiadaNo,DocNo FROM dbo.TblEwa WHERE EnterNo=@enter AND ISNULL(Del,0)<>1",
                WorkspaceId("@enter", enterNo))
                If admission.Rows.Count <> 1 Then Throw New InvalidOperationException("ملف الدخول غير موجود.")
                patientNo = CLng(OBJ.ToDec(admission.Rows(0)("SickNo"), Nothing))
                clinicNo = CLng(OBJ.ToDec(admission.Rows(0)("EiadaNo"), Nothing))
                ' A linked doctor takes the place of the admission's doctor, as it does in
                ' CommitWorkingSelection.
                doctorNo = If(WorkspaceSession.LinkedDoctorNo > 0, WorkspaceSession.LinkedDoctorNo,
                              CLng(OBJ.ToDec(admission.Rows(0)("DocNo"), Nothing)))
            End Using
            ' Invariant culture keeps the numbers in plain digits for the parse that follows.
            EiadaNo.Text = clinicNo.ToString(CultureInfo.InvariantCulture)
            DocNo.Text = doctorNo.ToString(CultureInfo.InvariantCulture)
            ' CommitWorkingSelection catches its own errors and zeroes ClinicNo on failure, so the
            ' check below is what detects a failed commit.
            CommitWorkingSelection()
            If WorkspaceSession.ClinicNo <> clinicNo OrElse Not WorkspaceSession.IsReady Then
                Throw New InvalidOperationException("طبيب الدخول غير مرتبط بقسمه؛ اختر الطبيب من «مكان العمل» ثم افتح المريض من «مرضى الإيواء».")
            End If
            OpenAdmission(patientNo, enterNo, False)
            ' If the first open gave only an overview and a new progress note is allowed, the
            ' admission is opened again with True.
            If PatientOverviewOnly AndAlso BtnNewProgress.Enabled Then
                OpenAdmission(patientNo, enterNo, True)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex,
                "FrmDoctorCard.OpenAdmissionFollowUp", Me, ex.Message, MessageBoxIcon.Asterisk, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the header from the session. The doctor picker is locked in patient mode or when the
    ''' session is linked to a doctor, and the clinic picker is locked in patient mode.
    ''' </summary>
    Private Sub UpdateWorkingIdentity()
        If WorkingIdentityLabel Is Nothing OrElse WorkspaceSession Is Nothing Then Return
        WorkingIdentityLabel.Text = If(WorkspaceSession.DoctorName = "", "لم يحدد الطبيب العامل", "الطبيب: " & WorkspaceSession.DoctorName) &
            "   |   " & If(WorkspaceSession.ClinicNo > 0, "مكان العمل: " & WorkspaceSession.ClinicName, "اختر مكان العمل") &
            "   |   " & LtrText(Date.Today.ToString("yyyy-MM-dd"))
        DocName.Enabled = Not ShowingPatient AndAlso WorkspaceSession.LinkedDoctorNo = 0
        EiadaName.Enabled = Not ShowingPatient
        If Not WorkspaceSession.IsReady Then WorklistStatus.Text = "حدد الطبيب والقسم لعرض المرضى"
        UpdateWorkflowGuidance()
    End Sub

    ''' <summary>
    ''' ShowingPatient is set first because UpdateWorkingIdentity and UpdateWorkflowGuidance read
    ''' it. Invoice attachments need an invoice ID above zero, and a new progress note needs an
    ''' admission number above zero.
    ''' </summary>
    Private Sub ShowPatientWorkspace(showPatient As Boolean)
        ShowingPatient = showPatient
        WorklistPanel.Visible = Not showPatient
        PatientPanel.Visible = showPatient
        For Each worklistButton In New SimpleButton() {BtnWorklistOpen, BtnSearchSick, BtnDepartmentWorkspace, BtnChangeWorkplace, BtnSettingsMenu, BtnWorklistRefresh}
            worklistButton.Visible = Not showPatient
        Next
        BtnAdmissionOlder.Visible = Not showPatient AndAlso WorklistTabs.SelectedTabPage Is TabOpenAdmissions
        For Each patientButton In New SimpleButton() {BtnSave, btn_sick_fatora, btn_prescription, BtnCompleteEncounter, BtnPrintMenu, BtnReturnToPatients}
            patientButton.Visible = showPatient
        Next
        MenuInvoiceAttachments.Enabled = showPatient AndAlso CurrentVisit IsNot Nothing AndAlso CurrentVisit.FatoraID > 0
        BtnNewProgress.Visible = showPatient AndAlso CurrentVisit IsNot Nothing AndAlso CurrentVisit.EnterNo > 0
        UpdateWorkingIdentity()
        If showPatient Then UpdatePatientIdentity()
    End Sub

    ''' <summary>
    ''' InternalMedicalNavigation is raised while the fields are cleared, so ClinicalInputChanged
    ''' ignores the text changes. The Finally block lowers it even if the refresh fails.
    ''' </summary>
    Private Sub ReturnToMyPatients(sender As Object, e As EventArgs) Handles BtnReturnToPatients.Click
        If Not ConfirmMedicalNavigation() Then Return
        InternalMedicalNavigation = True
        Try
            CurrentVisit = New MedicalVisitContext()
            CurrentEncounterID = 0
            MedicalDataLoadFailed = False
            SickNo.Text = ""
            SickName.Text = ""
            FatoraID.Text = ""
            HistoryPhysicalBaseline = ""
            RestoreWorkingEditors()
            ShowPatientWorkspace(False)
            RefreshMedicalWorklists()
        Finally
            InternalMedicalNavigation = False
        End Try
    End Sub

    ''' <summary>
    ''' Leaves patient mode first; if the user refuses to leave, the workplace picker is not opened.
    ''' </summary>
    Private Sub ChangeMyWorkplace(sender As Object, e As EventArgs) Handles BtnChangeWorkplace.Click
        If ShowingPatient Then
            ReturnToMyPatients(sender, e)
            If ShowingPatient Then Return
        End If
        EiadaName_ButtonClick(EiadaName, Nothing)
    End Sub

    ''' <summary>
    ''' Asks for confirmation before opening the modal department view, and preselects the session's
    ''' clinic.
    ''' </summary>
    Private Sub OpenDepartmentWorkspace(sender As Object, e As EventArgs) Handles BtnDepartmentWorkspace.Click
        If Not ConfirmMedicalNavigation() Then Return
        Using departmentWorkspace As New FrmMedicalDepartmentWorkspace()
            departmentWorkspace.ConnectionString = MedicalClinicalSql.ConnectionString()
            If WorkspaceSession IsNot Nothing Then departmentWorkspace.SelectedEiadaNo = WorkspaceSession.ClinicNo
            departmentWorkspace.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Returns to the patient list only when the save succeeds.
    ''' </summary>
    Private Sub CompleteMyEncounter(sender As Object, e As EventArgs) Handles BtnCompleteEncounter.Click
        If TrySaveDoctorCard(True) Then ReturnToMyPatients(sender, e)
    End Sub

    Private Sub ClinicalDetailsClick(sender As Object, e As EventArgs) Handles BtnClinicalDetails.Click
        ExpandSheetSection(SectionStructuredHeader, True)
        ScrollSheetTo(SectionStructuredHeader)
    End Sub

    ''' <summary>
    ''' The complaint button uses the default HpOnset. The history button opens the detailed history
    ''' section, and the other buttons open the structured section.
    ''' </summary>
    Private Sub OpenSectionDetails(sender As Object, e As EventArgs) Handles BtnComplaintDetails.Click, BtnHistoryDetails.Click, BtnExaminationDetails.Click, BtnPlanDetails.Click
        Dim editorName = "HpOnset"
        If sender Is BtnHistoryDetails Then
            ExpandSheetSection(SectionDetailedHistoryHeader, True)
            editorName = "HpPastConditions"
        Else
            ExpandSheetSection(SectionStructuredHeader, True)
            If sender Is BtnExaminationDetails Then editorName = "HpWeightKg"
            If sender Is BtnPlanDetails Then editorName = "HpPlanActions"
        End If
        Dim editor = MedicalEditorByName(editorName)
        If editor IsNot Nothing Then
            ScrollSheetTo(editor)
            editor.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Counts the active modules first, because the count decides whether block element 0 is shown.
    ''' With one active module only its element 1 appears; with two or more, both elements of each
    ''' active block appear. Module keys match without regard to case.
    ''' </summary>
    Private Sub ApplyClinicalDetailVisibility()
        Dim captions As New List(Of String)()
        Dim blocks = SpecialtyBlocks()
        Dim activeCount = 0
        For Each moduleKey In blocks.Keys
            If ActiveSpecialtyModules.Contains(moduleKey, StringComparer.OrdinalIgnoreCase) Then activeCount += 1
        Next
        SheetScroll.SuspendLayout()
        For Each block In blocks
            Dim active = ActiveSpecialtyModules.Contains(block.Key, StringComparer.OrdinalIgnoreCase)
            block.Value(0).Visible = active AndAlso activeCount > 1
            block.Value(1).Visible = active
            If active Then captions.Add(ClinicalSpecialtyFields.ModuleCaption(block.Key))
        Next
        ' With no active module the specialty header is hidden, though its text is still set.
        SectionSpecialtyHeader.Visible = captions.Count > 0
        SectionSpecialtyHeader.Text = "4. Specialty: " & String.Join(" · ", captions)
        RestoreSheetOrder()
        SheetScroll.ResumeLayout(True)
        UpdateConsultationSummaries()
    End Sub

    ''' <summary>
    ''' Moves each control in SheetDesignOrder back to its listed child index, and skips controls
    ''' already in place. Nothing happens when no order is stored.
    ''' </summary>
    Private Sub RestoreSheetOrder()
        If SheetDesignOrder Is Nothing Then Return
        For index = 0 To SheetDesignOrder.Length - 1
            If SheetScroll.Controls.GetChildIndex(SheetDesignOrder(index), False) <> index Then
                SheetScroll.Controls.SetChildIndex(SheetDesignOrder(index), index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A Tag of "collapsed" expands the section; any other Tag, including none, collapses it.
    ''' </summary>
    Private Sub ToggleSheetSection(sender As Object, e As EventArgs) Handles SectionStructuredHeader.Click, SectionDetailedHistoryHeader.Click, SectionNotesHeader.Click
        Dim header = DirectCast(sender, LabelControl)
        ExpandSheetSection(header, Convert.ToString(header.Tag) = "collapsed")
    End Sub

    ''' <summary>
    ''' The structured and detailed history headers each map to their own controls, and any other
    ''' header maps to SoapGrid. The icon is read from a resource string and rebuilt on every call.
    ''' </summary>
    Private Sub ExpandSheetSection(header As LabelControl, expanded As Boolean)
        Dim sectionControls As Control()
        If header Is SectionStructuredHeader Then
            sectionControls = New Control() {GeneralPhysicalChecklist}
        ElseIf header Is SectionDetailedHistoryHeader Then
            sectionControls = New Control() {GeneralHistoryChecklist, ClinicalProfileGrid}
        Else
            sectionControls = New Control() {SoapGrid}
        End If
        SheetScroll.SuspendLayout()
        For Each sectionControl In sectionControls
            sectionControl.Visible = expanded
        Next
        RestoreSheetOrder()
        SheetScroll.ResumeLayout(True)
        header.Tag = If(expanded, "expanded", "collapsed")
        header.ImageOptions.SvgImage = SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(
            New ComponentResourceManager(GetType(FrmDoctorCard)).GetString(If(expanded, "MedicalCollapseSvg", "MedicalExpandSvg")))))
    End Sub

    Private Sub ScrollSheetTo(target As Control)
        If target IsNot Nothing Then SheetScroll.ScrollControlIntoView(target)
    End Sub

    ''' <summary>
    ''' Checks exactly one view button. PatientViewChanged then switches the panels.
    ''' </summary>
    Private Sub ShowPatientView(view As PatientView)
        ViewSheetButton.Checked = view = PatientView.Sheet
        ViewOrdersButton.Checked = view = PatientView.Orders
        ViewHistoryButton.Checked = view = PatientView.History
    End Sub

    ''' <summary>
    ''' Unchecking also raises CheckedChanged, so only the newly checked button acts. Data loads
    ''' only when the workspace is ready and the last load did not fail.
    ''' </summary>
    Private Sub PatientViewChanged(sender As Object, e As EventArgs) Handles ViewSheetButton.CheckedChanged, ViewOrdersButton.CheckedChanged, ViewHistoryButton.CheckedChanged
        Dim viewButton = DirectCast(sender, CheckButton)
        If Not viewButton.Checked Then Return
        SheetScroll.Visible = viewButton Is ViewSheetButton
        PatientFile.Visible = viewButton Is ViewHistoryButton
        ' The orders inbox stays hidden when PatientOrdersScope is empty.
        PatientOrdersInbox.Visible = viewButton Is ViewOrdersButton AndAlso PatientOrdersScope <> ""
        UpdateWorkflowGuidance()
        If MedicalWorkspaceReady AndAlso Not MedicalDataLoadFailed Then
            If viewButton Is ViewOrdersButton Then LoadPatientOrders()
            If viewButton Is ViewHistoryButton Then
                Dim patientNo As Long = CLng(OBJ.ToDec(SickNo.Text, Nothing))
                PatientFile.SessionDoctorNo = If(WorkspaceSession Is Nothing, 0, WorkspaceSession.DoctorNo)
                ' History reloads only for a valid patient number that differs from the patient
                ' already loaded.
                If patientNo > 0 AndAlso PatientFile.SickNo <> patientNo Then
                    PatientFile.LoadPatient(MedicalClinicalSql.ConnectionString(), patientNo, 0)
                End If
            End If
        End If
    End Sub

End Class
