' Loads a patient, and optionally an encounter, an invoice and a clinic, into a prepared view,
' then pushes that view into the doctor card's editors and header labels. PrepareMedicalView does
' all the database reads and checks without touching any control. ApplyPreparedMedicalView then
' clears and refills the form while the Skip_Event and InternalMedicalNavigation flags are set,
' and remembers the values last. OpenMyOutpatient checks that an invoice is in the working
' doctor's queue before running both steps. The summary and header routines read current editor
' values back through ReadHistoryPhysicalValue, which finds editors by name through a cache.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Management
Imports System.Windows
Imports DevExpress.LookAndFeel
Imports DevExpress.Printing.Preview
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler
Imports EloamCaptureLib
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports TelvaBex.SilaFx

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Rebuilds the four summary labels from live editor values, so unsaved edits show as well as
    ''' loaded data. Vitals are the numeric fields of section 10. History takes profile fields and
    ''' plan takes section 14, and both skip free-text fields. The method exits early when the
    ''' vitals label does not exist, and ReadHistoryPhysicalValue throws if any listed field has no
    ''' editor.
    ''' </summary>
    Private Sub UpdateConsultationSummaries()
        If ConsultationVitalsSummary Is Nothing Then Exit Sub
        Dim vitals = GeneralHistoryPhysicalFields.All.Where(Function(f) f.SectionNo = 10 AndAlso f.Kind = "Number")
        Dim vitalParts As New List(Of String)
        For Each field In vitals
            ' Numbers come back in invariant form, so a vital appears as "Caption: 37.5" even
            ' under a comma-decimal culture.
            Dim actual = ReadHistoryPhysicalValue(field)
            If actual <> "" Then vitalParts.Add(field.Caption & ": " & actual)
        Next
        ConsultationVitalsSummary.Text = If(vitalParts.Count = 0, "Not recorded yet (see Structured history and physical examination).", String.Join("   |   ", vitalParts))
        HistorySummaryLabel.Text = MedicalBriefSummary(GeneralHistoryPhysicalFields.All.Where(Function(f) f.IsProfile AndAlso f.Kind <> "Text"))
        ExaminationSummaryLabel.Text = If(ActiveSpecialtyModules.Count = 0, "General form", "Specialty form: " & String.Join(" / ", ActiveSpecialtyModules.Select(AddressOf SpecialtyCaption)))
        PlanSummaryLabel.Text = MedicalBriefSummary(GeneralHistoryPhysicalFields.All.Where(Function(f) f.SectionNo = 14 AndAlso f.Kind <> "Text"))
        ProfileSourceLabel.Text = ProfileSourceCaption
    End Sub
    ''' <summary>
    ''' Builds "Caption: value" pairs and skips empty values. Multi fields are stored as JSON arrays
    ''' by ReadHistoryPhysicalValue, so they are expanded here, e.g. ["a","b"] becomes "a, b". When
    ''' nothing is recorded, the fixed "not recorded yet" text is returned instead of an empty
    ''' string.
    ''' </summary>
    Private Function MedicalBriefSummary(fields As IEnumerable(Of GeneralHistoryPhysicalField)) As String
        Dim parts As New List(Of String)
        For Each fld In fields
            Dim value = ReadHistoryPhysicalValue(fld)
            If value = "" Then Continue For
            If fld.Kind = "Multi" Then value = String.Join(", ", JsonConvert.DeserializeObject(Of List(Of String))(value))
            parts.Add(fld.Caption & ": " & value)
        Next
        Return If(parts.Count = 0, "Structured details: not recorded yet.", String.Join(" | ", parts))
    End Function

    ''' <summary>
    ''' Any change of the status filter reloads the worklist straight away, with no debounce.
    ''' </summary>
    Private Sub WorkStatusChanged(sender As Object, e As EventArgs) Handles WorkStatusFilter.SelectedIndexChanged
        LoadMedicalWorklist(0)
    End Sub
    ''' <summary>
    ''' Builds the header line and the context line. It does nothing when there is no visit or the
    ''' patient number is not positive, so the previous labels stay in place.
    ''' </summary>
    Private Sub UpdatePatientIdentity()
        If CurrentVisit Is Nothing OrElse CurrentVisit.SickNo <= 0 Then Exit Sub
        ' The F9 tooltip follows the visit type: an invoice means a clinic prescription, and no
        ' invoice means admission follow-up medication.
        btn_prescription.ToolTip = If(
            CurrentVisit.FatoraID > 0,
            "أدوية وصفة الزيارة (F9)",
            "أدوية متابعة الإيواء وجدول العلاج للتمريض (F9)")
        Dim ageText = ""
        ' Age is shown only when the birth date is not after the encounter date. It is counted in
        ' whole years as of the encounter. Example: born in June of year Y, encounter in March of
        ' Y+24; the difference is 24, the birthday has not come yet, so the age is 23.
        If PatientBirthDate.HasValue AndAlso PatientBirthDate.Value.Date <= EncounterDisplayDate.Date Then
            Dim birthYears = EncounterDisplayDate.Year - PatientBirthDate.Value.Year
            If PatientBirthDate.Value.Date > EncounterDisplayDate.Date.AddYears(-birthYears) Then birthYears -= 1
            ageText = "   |   العمر: " & birthYears.ToString() & " سنة"
        End If
        PatientIdentityLabel.Text = SickName.Text & "   |   رقم الملف: " & CurrentVisit.SickNo.ToString() & ageText
        ' A visit is an admission follow-up only when it has an admission number and no invoice.
        ' Otherwise it is a clinic encounter.
        Dim sourceText = If(
            CurrentVisit.EnterNo > 0 AndAlso CurrentVisit.FatoraID = 0,
            "متابعة إيواء " & CurrentVisit.EnterNo.ToString(),
            "مقابلة عيادة")
        ' The base state is unsaved, finished or saved. Each later check overwrites it in order,
        ' so the last condition that holds wins: read-only, another doctor's encounter, patient
        ' file, admission file, load failure, then any readiness message.
        Dim stateText = If(
            CurrentVisit.EncounterID = 0,
            "غير محفوظة",
            If(CurrentVisit.IsCompleted.GetValueOrDefault(), "منتهية", "محفوظة"))
        If CurrentVisit.IsReadOnly Then stateText = "للقراءة فقط"
        If WorkspaceSession IsNot Nothing AndAlso Not WorkspaceSession.Owns(CurrentVisit) AndAlso Not CrossDoctorEditAllowed() Then stateText = "للقراءة فقط (مقابلة طبيب آخر)"
        If CurrentVisit.FatoraID = 0 AndAlso CurrentVisit.EncounterID = 0 AndAlso CurrentVisit.EnterNo = 0 Then stateText = "ملف المريض"
        If PatientOverviewOnly AndAlso CurrentVisit.EnterNo > 0 Then stateText = "ملف الإيواء"
        If MedicalDataLoadFailed Then stateText = "تعذر التحميل"
        If EncounterReadiness IsNot Nothing AndAlso Not EncounterReadiness.IsReady Then stateText = EncounterReadiness.UserMessage
        ' The unsaved-changes marker is appended to whatever state won, but not after a failed
        ' load.
        If HasUnsavedClinicalInput AndAlso Not MedicalDataLoadFailed Then stateText &= "   |   تعديلات غير محفوظة"
        ' The date is wrapped in left-to-right marks so it keeps its digit order inside the
        ' right-to-left header.
        ClinicalContextLabel.Text = sourceText & "   |   " &
            LtrText(EncounterDisplayDate.ToString("yyyy-MM-dd HH:mm")) & "   |   " & DocName.Text & " / " & EiadaName.Text & "   |   " & stateText
        ClinicalContextLabel.ToolTip = ProfileSourceCaption
        UpdateWorkflowGuidance()
    End Sub

    ''' <summary>
    ''' Resolves a visit request into everything the form needs, without touching any control. It
    ''' throws InvalidOperationException with a user-facing message on any mismatch. The request may
    ''' be replaced by the stored context, so later steps use the resolved numbers.
    ''' </summary>
    Private Function PrepareMedicalView(request As MedicalVisitContext, Optional patientOnly As Boolean = False) As PreparedMedicalView
        Dim cs = MedicalClinicalSql.ConnectionString()
        ' These two flags exclude each other, one needing patientOnly False and the other True. So
        ' the batch returns at most two tables, and table index 1 always belongs to whichever
        ' extra query was added.
        Dim loadEncounter = Not patientOnly AndAlso request.EncounterID > 0
        Dim loadClinic = patientOnly AndAlso request.EiadaNo > 0
        Dim parts As New List(Of String)
        ' Numbers are formatted with the invariant culture so the batched SQL text always holds
        ' plain digits.
        parts.Add("SELECT s.SickNo,s.SickName,s.ComNo,c.ComName,s.BirthDate,s.SickBarcode " &
            "FROM dbo.TblSick s LEFT JOIN dbo.TblCompany c ON c.ComNo=s.ComNo " &
            "WHERE s.SickNo=" & request.SickNo.ToString(CultureInfo.InvariantCulture) & " AND ISNULL(s.Del,0)<>1")
        If loadEncounter Then
            parts.Add("SELECT EncounterDate,EncounterTime FROM dbo.TblDoctorEncounter " &
                "WHERE IDNumber=" & request.EncounterID.ToString(CultureInfo.InvariantCulture) &
                    " AND SickNo=" & request.SickNo.ToString(CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)<>1")
        End If
        If loadClinic Then
            parts.Add("SELECT d.DocName,e.EiadaName,e.EiadaTypeNo FROM dbo.TblEiada e " &
                "LEFT JOIN dbo.TblDoctor d ON d.DocNo=" & request.DocNo.ToString(CultureInfo.InvariantCulture) &
                " WHERE e.EiadaNo=" & request.EiadaNo.ToString(CultureInfo.InvariantCulture))
        End If
        Dim patientTable As DataTable
        Dim encounterTable As DataTable = Nothing
        Dim clinicTable As DataTable = Nothing
        Using ds = VelratoReadOnlyDataLoader.ExecuteDataSet(parts.ToArray(), 30)
            patientTable = ds.Tables(0)
            If loadEncounter Then encounterTable = ds.Tables(1)
            If loadClinic Then clinicTable = ds.Tables(1)
        End Using
        ' Exactly one live patient row is required; rows flagged Del=1 are filtered out above.
        If patientTable.Rows.Count <> 1 Then Throw New InvalidOperationException("ملف المريض غير موجود أو محذوف.")
        ' EncounterDate starts as now. The invoice save date and time replace it, and a saved
        ' encounter's own date replaces that in turn.
        Dim prepared As New PreparedMedicalView() With {
            .Patient = patientTable.Rows(0),
            .Context = request,
            .EncounterDate = Date.Now,
            .Values = New Dictionary(Of String, String)(StringComparer.Ordinal),
            .Modules = New List(Of String)()
        }
        Dim invoice As DataRow = Nothing
        If Not patientOnly Then
            ' A saved encounter reloads its stored context. An invoice-only visit looks for an
            ' existing context and keeps the request when none is found. Rebinding request
            ' afterwards means the checks below use the resolved numbers.
            If request.EncounterID > 0 Then
                prepared.Context = GeneralHistoryPhysicalService.LoadContext(cs, request.EncounterID, request.SickNo)
            ElseIf request.FatoraID > 0 Then
                prepared.Context = If(GeneralHistoryPhysicalService.FindContext(cs, request), request)
            End If
            request = prepared.Context
            If request.FatoraID > 0 Then
                Dim invoiceTable = WorkspaceQuery(
                    "SELECT SaveDate,SaveTime,DocNo,EiadaNo,VisitDon,PatientHistory,MainComplain,Examination,UltraSound,Advice,Prescription " &
                    "FROM dbo.TblKhedma WHERE FatoraID=@bill AND SickNo=@sick AND ISNULL(Del,0)<>1",
                    WorkspaceId("@bill", request.FatoraID), WorkspaceId("@sick", request.SickNo))
                If invoiceTable.Rows.Count <> 1 Then Throw New InvalidOperationException("المقابلة لا تخص هذا المريض أو أن الفاتورة غير متاحة.")
                invoice = invoiceTable.Rows(0)
                If Not IsDBNull(invoice("SaveDate")) Then prepared.EncounterDate = Convert.ToDateTime(invoice("SaveDate")).Date
                ' SaveTime is added to the SaveDate day, e.g. a day at midnight plus a 10:30 time
                ' gives 10:30 on that day.
                If Not IsDBNull(invoice("SaveTime")) Then prepared.EncounterDate = prepared.EncounterDate.Date.Add(CType(invoice("SaveTime"), TimeSpan))
            End If
            ' Value priority is: fields saved with the encounter; otherwise the patient profile,
            ' when there is no invoice or the invoice holds no notes; otherwise an empty
            ' dictionary, which the invoice columns fill below.
            If request.EncounterID > 0 Then
                prepared.Values = GeneralHistoryPhysicalService.LoadFields(cs, request.EncounterID)
                ' The batched encounter table is reused when one was loaded. It is queried here
                ' when the original request had no encounter but the resolved context has one.
                If encounterTable Is Nothing Then
                    encounterTable = WorkspaceQuery(
                        "SELECT EncounterDate,EncounterTime FROM dbo.TblDoctorEncounter " &
                        "WHERE IDNumber=@id AND SickNo=@sick AND ISNULL(Del,0)<>1",
                        WorkspaceId("@id", request.EncounterID), WorkspaceId("@sick", request.SickNo))
                End If
                If encounterTable.Rows.Count <> 1 Then Throw New InvalidOperationException("السجل تغير؛ أعد فتح المقابلة.")
                prepared.EncounterDate = Convert.ToDateTime(encounterTable.Rows(0)("EncounterDate"))
                If Not IsDBNull(encounterTable.Rows(0)("EncounterTime")) Then prepared.EncounterDate = prepared.EncounterDate.Date.Add(CType(encounterTable.Rows(0)("EncounterTime"), TimeSpan))
                prepared.ProfileSource = "History saved with this encounter: " & prepared.EncounterDate.ToString("yyyy-MM-dd")
            ElseIf invoice Is Nothing OrElse Not HasRecordedInvoiceNotes(invoice) Then
                prepared.Values = GeneralHistoryPhysicalService.LoadProfile(cs, request.SickNo, MedicalProfileKeys())
                prepared.ProfileSource = If(prepared.Values.Count = 0, "No previous history on file.", ReadProfileSources(request.SickNo))
            End If
            ' Invoice note columns fill only keys that are still absent, and only when the
            ' invoice's doctor and clinic match the context. For example, MainComplain fills
            ' ChiefComplaint. DBNull columns become "" through Convert.ToString.
            If invoice IsNot Nothing AndAlso CLng(OBJ.ToDec(invoice("DocNo"), Nothing)) = request.DocNo AndAlso CLng(OBJ.ToDec(invoice("EiadaNo"), Nothing)) = request.EiadaNo Then
                Dim oldMapping = New Dictionary(Of String, String) From {
                    {"ChiefComplaint", "MainComplain"},
                    {"FocusedExamination", "Examination"},
                    {"Assessment", "UltraSound"},
                    {"PatientAdvice", "Advice"},
                    {"Prescription", "Prescription"},
                    {"PatientHistory", "PatientHistory"}
                }
                For Each mapping In oldMapping
                    If Not prepared.Values.ContainsKey(mapping.Key) Then prepared.Values(mapping.Key) = Convert.ToString(invoice(mapping.Value))
                Next
            End If
        Else
            prepared.Values = GeneralHistoryPhysicalService.LoadProfile(cs, request.SickNo, MedicalProfileKeys())
            prepared.ProfileSource = If(prepared.Values.Count = 0, "No previous history on file.", ReadProfileSources(request.SickNo))
        End If
        ' Clinic details load whenever a clinic number is present; in patient-only mode the
        ' batched table is reused. It is an error if the clinic row is missing, or if a doctor
        ' number is set but the left join found no doctor name.
        If request.EiadaNo > 0 Then
            If clinicTable Is Nothing Then
                clinicTable = WorkspaceQuery(
                    "SELECT d.DocName,e.EiadaName,e.EiadaTypeNo FROM dbo.TblEiada e " &
                    "LEFT JOIN dbo.TblDoctor d ON d.DocNo=@doc WHERE e.EiadaNo=@clinic",
                    WorkspaceId("@doc", request.DocNo), WorkspaceId("@clinic", request.EiadaNo))
            End If
            If clinicTable.Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر تحديد طبيب وقسم السجل.")
            If request.DocNo > 0 AndAlso clinicTable.Rows(0).IsNull("DocName") Then Throw New InvalidOperationException("تعذر تحديد طبيب السجل.")
            prepared.DoctorName = Convert.ToString(clinicTable.Rows(0)("DocName"))
            prepared.ClinicName = Convert.ToString(clinicTable.Rows(0)("EiadaName"))
            ' The specialty type is taken from the clinic only for new encounters; saved
            ' encounters keep the type from their stored context.
            If request.EncounterID = 0 Then request.EiadaTypeNo = CLng(OBJ.ToDec(clinicTable.Rows(0)("EiadaTypeNo"), Nothing))
            prepared.Modules = MedicalSpecialtySettingsService.LoadModules(cs, request.EiadaNo, request.EiadaTypeNo, prepared.ClinicName).ToList()
        End If
        ' ValidateValues runs on the merged values from every source just before returning.
        GeneralHistoryPhysicalService.ValidateValues(prepared.Values)
        Return prepared
    End Function

    ''' <summary>
    ''' Clears the form and then fills it from a prepared view. Skip_Event and
    ''' InternalMedicalNavigation stay set for the whole load. In Finally, InternalMedicalNavigation
    ''' goes back to its previous value, not to False, so a nested call keeps the caller's setting.
    ''' On failure the form is marked as failed, the buttons and header are refreshed, and the
    ''' exception is rethrown.
    ''' </summary>
    Private Sub ApplyPreparedMedicalView(prepared As PreparedMedicalView, Optional patientOnly As Boolean = False)
        Dim previousNavigation = InternalMedicalNavigation
        InternalMedicalNavigation = True
        Skip_Event = True
        Try
            MedicalDataLoadFailed = False
            LastEncounterSavedAt = Nothing
            ClearPatientClinicalProfileControls()
            AdmissionGuidance = ""
            ClearDoctorVisitMedicalDataControls()
            ClearHistoryPhysical(Nothing)
            Prescription.Text = ""
            ' CurrentVisit is assigned before the fields are filled, so every later step reads the
            ' resolved context.
            CurrentVisit = prepared.Context
            CurrentEncounterID = CurrentVisit.EncounterID
            SickNo.Text = CurrentVisit.SickNo.ToString()
            SickName.Text = Convert.ToString(prepared.Patient("SickName"))
            ComNo.Text = Convert.ToString(prepared.Patient("ComNo"))
            ComName.Text = Convert.ToString(prepared.Patient("ComName"))
            ' BirthDate may be missing or null. It then becomes Nothing, and the header shows no
            ' age.
            PatientBirthDate = If(prepared.Patient.Table.Columns.Contains("BirthDate") AndAlso Not IsDBNull(prepared.Patient("BirthDate")), Convert.ToDateTime(prepared.Patient("BirthDate")), CType(Nothing, Date?))
            sick_barcode.Text = Convert.ToString(prepared.Patient("SickBarcode"))
            EiadaNo.Text = CurrentVisit.EiadaNo.ToString()
            DocNo.Text = CurrentVisit.DocNo.ToString()
            FatoraID.Text = CurrentVisit.FatoraID.ToString()
            ori_doc.Text = DocNo.Text
            DocName.Text = prepared.DoctorName
            EiadaName.Text = prepared.ClinicName
            ApplyMedicalValues(prepared.Values, False)
            EncounterDisplayDate = prepared.EncounterDate
            PatientOverviewOnly = patientOnly
            ProfileSourceCaption = prepared.ProfileSource
            ActiveSpecialtyModules = prepared.Modules
            ShowingClinicalDetails = False
            ApplyClinicalDetailVisibility()
            ShowPatientView(If(patientOnly, PatientView.History, PatientView.Sheet))
            If Not patientOnly Then SheetScroll.AutoScrollPosition = New System.Drawing.Point(0, 0)
            SetClinicalButtonsState()
            ShowPatientWorkspace(True)
            ' RememberMedicalValues runs last, after every editor and flag has been set.
            RememberMedicalValues()
        Catch ex As Exception
            MedicalDataLoadFailed = True
            SetClinicalButtonsState()
            UpdatePatientIdentity()
            Throw
        Finally
            Skip_Event = False
            InternalMedicalNavigation = previousNavigation
        End Try
    End Sub

    ''' <summary>
    ''' Opens an invoice for the session's doctor and clinic. It needs a ready workspace, and it
    ''' returns quietly if the user declines to leave the current patient. An invoice that is not in
    ''' the displayed queue must appear in the doctor's queue for its own save date, or the call
    ''' throws.
    ''' </summary>
    Private Sub OpenMyOutpatient(patientNo As Long, invoiceNo As Long)
        If WorkspaceSession Is Nothing OrElse Not WorkspaceSession.IsReady Then Throw New InvalidOperationException("حدد مكان العمل أولاً.")
        If Not ConfirmMedicalNavigation() Then Exit Sub
        Dim source = TryCast(DailyGrid.DataSource, DataTable)
        ' Field(Of Long) needs the FatoraID column typed as Long. A null grid source counts as
        ' "not in queue".
        Dim queueHasInvoice = source IsNot Nothing AndAlso source.AsEnumerable().Any(Function(row) row.Field(Of Long)("FatoraID") = invoiceNo)
        If Not queueHasInvoice Then
            ' saveDate stays Nothing when no single live invoice row matches or its date is null,
            ' and the queue is then loaded with Nothing.
            Dim saveDate As Date? = Nothing
            Dim saveDateTable = WorkspaceQuery(
                "SELECT SaveDate FROM dbo.TblKhedma WHERE FatoraID=@bill AND SickNo=@sick AND ISNULL(Del,0)<>1",
                WorkspaceId("@bill", invoiceNo), WorkspaceId("@sick", patientNo))
            If saveDateTable.Rows.Count = 1 AndAlso Not saveDateTable.Rows(0).IsNull("SaveDate") Then saveDate = Convert.ToDateTime(saveDateTable.Rows(0)("SaveDate")).Date
            Using queue = MedicalDoctorQueueService.Load(MedicalClinicalSql.ConnectionString(), WorkspaceSession.DoctorNo, WorkspaceSession.ClinicNo, saveDate, "")
                If Not queue.AsEnumerable().Any(Function(row) row.Field(Of Long)("FatoraID") = invoiceNo) Then
                    Throw New InvalidOperationException("هذه المقابلة ليست ضمن مرضى الطبيب والقسم العاملين. يمكن قراءة السجل السابق من ملف المريض.")
                End If
            End Using
        End If
        ' The request takes its doctor and clinic from the session, not from the invoice. So
        ' invoice notes are copied only when the invoice belongs to the same doctor and clinic.
        Dim request As New MedicalVisitContext() With {
            .SickNo = patientNo, .FatoraID = invoiceNo,
            .DocNo = WorkspaceSession.DoctorNo, .EiadaNo = WorkspaceSession.ClinicNo, .EiadaTypeNo = WorkspaceSession.ClinicTypeNo
        }
        ApplyPreparedMedicalView(PrepareMedicalView(request, False), False)
    End Sub

    ''' <summary>
    ''' ChrW(8206) is the Unicode left-to-right mark, placed on both sides of the value.
    ''' </summary>
    Private Shared Function LtrText(value As String) As String
        Return ChrW(8206) & value & ChrW(8206)
    End Function

    Private Function SpecialtyCaption(key As String) As String
        Return ClinicalSpecialtyFields.ModuleCaption(key)
    End Function

    ''' <summary>
    ''' Debounces search. Each edit stops the timer, and it restarts only while the worklist is
    ''' showing, so typing while a patient is open leaves no filter pending.
    ''' </summary>
    Private Sub WorklistSearchChanged(sender As Object, e As EventArgs) Handles WorklistSearch.EditValueChanged
        WorklistSearchTimer.Stop()
        If Not MedicalWorkspaceReady OrElse ShowingPatient Then Exit Sub
        WorklistSearchTimer.Start()
    End Sub

    Private Sub WorklistSearchElapsed(sender As Object, e As EventArgs) Handles WorklistSearchTimer.Tick
        WorklistSearchTimer.Stop()
        ApplyWorklistSearchFilter()
    End Sub

    ''' <summary>
    ''' With a patient open: F10 saves, F9 opens the prescription and Escape returns to the list.
    ''' With the list showing: F5 refreshes and F3 searches.
    ''' </summary>
    Private Sub MyClinicKeys(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim shortcutButton As SimpleButton = Nothing
        Select Case e.KeyCode
            Case Keys.F10 : If ShowingPatient Then shortcutButton = BtnSave
            Case Keys.F9 : If ShowingPatient Then shortcutButton = btn_prescription
            Case Keys.F5 : If Not ShowingPatient Then shortcutButton = BtnWorklistRefresh
            Case Keys.F3 : If Not ShowingPatient Then shortcutButton = BtnSearchSick
            Case Keys.Escape : If ShowingPatient Then shortcutButton = BtnReturnToPatients
        End Select
        If e.KeyCode = Keys.Escape AndAlso Not ShowingPatient Then
            ' إغلاق النافذة مماثل لضغطة زر الإغلاق؛ الخروج من المريض ما يزال للزر الصريح.
            e.Handled = True
            e.SuppressKeyPress = True
            Close()
            Exit Sub
        End If
        ' Hidden or disabled buttons leave the key unhandled, so it passes on as normal.
        If shortcutButton Is Nothing OrElse Not shortcutButton.Visible OrElse Not shortcutButton.Enabled Then Exit Sub
        e.Handled = True
        e.SuppressKeyPress = True
        shortcutButton.PerformClick()
    End Sub

    ''' <summary>
    ''' Cached controls are reused until disposed; disposed ones trigger a new recursive search.
    ''' Names that are not found are not cached, so they are searched again on every call.
    ''' </summary>
    Private Function MedicalEditorByName(name As String) As Control
        Dim found As Control = Nothing
        If MedicalEditorCache.TryGetValue(name, found) AndAlso Not found.IsDisposed Then Return found
        found = Controls.Find(name, True).FirstOrDefault()
        If found IsNot Nothing Then MedicalEditorCache(name) = found
        Return found
    End Function

    ''' <summary>
    ''' An invoice counts as recorded when VisitDon is 1 or any note column is non-empty. DBNull
    ''' note columns read as "".
    ''' </summary>
    Private Shared Function HasRecordedInvoiceNotes(invoice As DataRow) As Boolean
        Return ((Not IsDBNull(invoice("VisitDon")) AndAlso Convert.ToInt32(invoice("VisitDon")) = 1) _
            OrElse {"PatientHistory", "MainComplain", "Examination", "UltraSound", "Advice", "Prescription"}.Any(Function(key) Convert.ToString(invoice(key)) <> ""))
    End Function

    ''' <summary>
    ''' Returns one canonical string per field. A checked list gives a JSON array of checked item
    ''' values, or "" when none are checked. A non-BaseEdit control gives its trimmed text, and an
    ''' empty BaseEdit gives "".
    ''' </summary>
    Private Function ReadHistoryPhysicalValue(field As GeneralHistoryPhysicalField) As String
        Dim editor = MedicalEditorByName(field.EditorName)
        If editor Is Nothing Then Throw New InvalidOperationException("Missing medical editor: " & field.EditorName)
        Dim checkedList = TryCast(editor, CheckedListBoxControl)
        If checkedList IsNot Nothing Then
            Dim selected As New List(Of String)
            For i = 0 To checkedList.Items.Count - 1
                If checkedList.GetItemChecked(i) Then selected.Add(Convert.ToString(checkedList.Items(i).Value, CultureInfo.InvariantCulture))
            Next
            Return If(selected.Count = 0, "", JsonConvert.SerializeObject(selected))
        End If
        Dim edit = TryCast(editor, BaseEdit)
        If edit Is Nothing Then Return editor.Text.Trim()
        If edit.EditValue Is Nothing OrElse IsDBNull(edit.EditValue) OrElse edit.Text.Trim() = "" Then Return ""
        ' Numbers are parsed in the current culture and written invariant, e.g. "37,5" under a
        ' comma culture becomes "37.5". Dates become yyyy-MM-dd.
        If field.Kind = "Number" Then Return Convert.ToDecimal(edit.EditValue, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
        If field.Kind = "Date" Then Return Convert.ToDateTime(edit.EditValue, CultureInfo.CurrentCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return edit.Text.Trim()
    End Function
End Class
