' Lets the doctor move between a patient's medical records: admissions, saved encounters,
' invoices, lab results and scanned documents picked from the patient file. Before each move,
' ConfirmMedicalNavigation compares a fingerprint of the entered values with
' HistoryPhysicalBaseline and offers to save, discard or cancel. CurrentVisit holds the active
' context. The scope and worklist-key fields cache worklist state and are cleared whenever the
' patient, doctor or department identity changes. MedicalWorkspaceShown must set
' MedicalWorkspaceReady before calling RefreshMedicalWorklists, which otherwise returns without
' loading anything.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports DevExpress.Xpo.DB.Helpers
Imports System.Runtime.InteropServices
Imports TwainDotNet
Imports TwainDotNet.Win32
Imports TwainDotNet.WinFroms
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraBars.Docking.Helpers
Imports DevExpress.XtraPrinting.Native.BarCode
Imports DevExpress.Spreadsheet
Imports System.Web
Imports DevExpress.XtraGrid.Columns
Imports ExcelDataReader
Imports DevExpress.XtraReports.Templates
Imports DevExpress.PivotGrid.OLAP.Mdx
Imports DevExpress.DataAccess
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.XtraLayout
Imports DevExpress.Internal
Imports System.ComponentModel
Imports DevExpress.XtraExport
Imports System.Management
Imports System.Text.RegularExpressions
Imports DevExpress.CodeParser
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports System.Data.SqlTypes
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.Data.Filtering.Helpers
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography.X509Certificates
Imports DevExpress.XtraPrinting.Native
Imports Telegram.Bot.Types
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Utils
Imports DevExpress.XtraScheduler
Imports DevExpress.Drawing.Internal
Imports DevExpress.XtraReports.Serialization.Json
Imports DevExpress.PivotGrid
Imports DevExpress.Office.History
Imports System.Data.SqlClient.SqlException
Imports DevExpress.XtraBars
Imports Tesseract
Imports System.Windows.Input
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Web.UI
Imports DevExpress.XtraTreeList.Data
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Security.AccessControl
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Export.Doc
Imports DevExpress.XtraSpreadsheet.Import.Doc
Imports DevExpress.CodeParser.CSharp
Imports System.Web.ApplicationServices
Imports System.Runtime.CompilerServices

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Active visit context. ResetMedicalEncounterSelection and OpenAdmission replace it with a new
    ''' instance, and RestoreContextIdentity copies its numbers back into the text boxes.
    ''' </summary>
    Private CurrentVisit As New MedicalVisitContext
    ''' <summary>
    ''' Cleared to empty by RefreshMedicalWorklists and by identity changes, so the next department
    ''' inbox load is not limited to an old scope.
    ''' </summary>
    Private DepartmentInboxScope As String = ""
    ''' <summary>
    ''' Cleared to empty by refreshes, identity changes and UpdateClinicalContextDisplay, so patient
    ''' orders are reloaded for the new context.
    ''' </summary>
    Private PatientOrdersScope As String = ""
    ''' <summary>
    ''' Cleared together with LastWorklistLoad when identity fields change, so a worklist cached
    ''' under the old key is never reused.
    ''' </summary>
    Private LastWorklistKey As String = ""
    Private EncounterDisplayDate As Date = Date.Today
    Private ProfileSourceCaption As String = ""
    Private ActiveSpecialtyModules As New List(Of String)
    Private AdmissionGuidance As String = ""
    ''' <summary>
    ''' Snapshot of the editor values taken by RememberMedicalValues. While it is empty,
    ''' ConfirmMedicalNavigation lets every move through without asking.
    ''' </summary>
    Private HistoryPhysicalBaseline As String = ""
    ''' <summary>
    ''' Uses ordinal comparison, so editor keys must match exactly, including letter case.
    ''' </summary>
    Private ReadOnly MedicalEditorCache As New Dictionary(Of String, System.Windows.Forms.Control)(StringComparer.Ordinal)
    ''' <summary>
    ''' While True, MedicalWorkspaceIdentityChanged ignores text changes in SickNo, DocNo and
    ''' EiadaNo.
    ''' </summary>
    Private Skip_Event As Boolean = False
    Private WaitdDt As New DataTable
    Private MedicalSuggestionEventsHooked As Boolean = False
    Private CurrentMedicalSuggestionFieldKey As String = ""
    ''' <summary>
    ''' Set back to 0 whenever the encounter selection is reset.
    ''' </summary>
    Private CurrentEncounterID As Long = 0

    ''' <summary>
    ''' Returns True when the caller may leave the current record. There is no prompt during
    ''' internal navigation, when no baseline exists, or when the current fingerprint still equals
    ''' the baseline.
    ''' </summary>
    Private Function ConfirmMedicalNavigation() As Boolean
        If InternalMedicalNavigation OrElse HistoryPhysicalBaseline = "" OrElse HistoryPhysicalBaseline = MedicalValuesFingerprint() Then Return True

        ' Default button index 2 is Cancel, so pressing Enter by accident keeps the user on the
        ' form.
        Dim args As New XtraMessageBoxArgs() With {.Owner = Me, .Caption = "تعديلات غير محفوظة", .Text = "هل تريد حفظ ما كتبته قبل الانتقال؟",
            .Buttons = New DialogResult() {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}, .DefaultButtonIndex = 2}
        ' Relabels the three standard buttons as save, discard and cancel while the box is being
        ' shown.
        AddHandler args.Showing, Sub(sender As Object, e As XtraMessageShowingArgs)
                                     e.Buttons(DialogResult.Yes).Text = "حفظ"
                                     e.Buttons(DialogResult.No).Text = "تجاهل"
                                     e.Buttons(DialogResult.Cancel).Text = "إلغاء"
                                 End Sub
        Dim result = XtraMessageBox.Show(args)
        If result = DialogResult.Cancel Then Return False
        ' No (discard) returns True. Yes returns whatever TrySaveDoctorCard returns, so a failed
        ' save also blocks navigation.
        Return result <> DialogResult.Yes OrElse TrySaveDoctorCard(False)
    End Function

    ''' <summary>
    ''' Does nothing when there is no context or no patient number, so empty text boxes are left
    ''' alone.
    ''' </summary>
    Private Sub RestoreContextIdentity()
        If CurrentVisit Is Nothing OrElse CurrentVisit.SickNo = 0 Then Return
        EiadaNo.Text = CurrentVisit.EiadaNo.ToString
        DocNo.Text = CurrentVisit.DocNo.ToString
        SickNo.Text = CurrentVisit.SickNo.ToString
        FatoraID.Text = CurrentVisit.FatoraID.ToString
    End Sub

    ''' <summary>
    ''' Keeps the patient and doctor read from the text boxes but drops the encounter and invoice.
    ''' RememberMedicalValues runs last, so the cleared editors become the new baseline and do not
    ''' trigger the unsaved-changes prompt.
    ''' </summary>
    Private Sub ResetMedicalEncounterSelection()
        CurrentEncounterID = 0
        FatoraID.Text = ""
        ClearDoctorVisitMedicalDataControls()
        Prescription.Text = ""
        CurrentVisit = New MedicalVisitContext With {.SickNo = OBJ.ToDec(SickNo.Text, Nothing), .DocNo = OBJ.ToDec(DocNo.Text, Nothing), .EiadaNo = GetCurrentEiadaNo(), .EiadaTypeNo = GetCurrentEiadaTypeNo()}
        SetClinicalButtonsState()
        UpdateClinicalContextDisplay()
        RememberMedicalValues()
    End Sub

    Private Sub UpdateClinicalContextDisplay()
        If CurrentVisit Is Nothing Then Return
        ' Resets the patient file's invoice document type to 0, so a type left over from an
        ' earlier invoice is not reused.
        PatientFile.ServiceInvoiceDocumentType = 0
        UpdatePatientIdentity()
        SetClinicalButtonsState()
        PatientOrdersScope = ""

    End Sub

    ''' <summary>
    ''' Cancels closing when the user chooses Cancel or when the save they chose fails.
    ''' </summary>
    Private Sub DoctorWorkspace_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not ConfirmMedicalNavigation() Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Needs a saved invoice. The archive document type is resolved from the invoice's stored link,
    ''' and the scanner is refused when that type is not positive rather than opening an archive by
    ''' document number alone. The patient file is refreshed after the dialog closes so new
    ''' attachments appear.
    ''' </summary>
    Private Sub OpenVerifiedInvoiceScanner()
        Try
            If CurrentVisit.FatoraID <= 0 Then Throw New InvalidOperationException("اختر فاتورة محفوظة لإرفاق مستند.")
            Dim DocumentType = MedicalPatientFileService.ResolveInvoiceDocumentType(MedicalClinicalSql.ConnectionString(), CurrentVisit.SickNo, CurrentVisit.FatoraID)
            If DocumentType <= 0 Then Throw New InvalidOperationException("لا يمكن تحديد دفتر الفاتورة من ارتباطها المحفوظ بالقيد. لن يتم فتح أرشيف برقم مستند فقط.")
            Using scanner As New FrmScanner
                scanner.TempDocumentID = CurrentVisit.FatoraID
                scanner.TempDocumentType = DocumentType
                scanner.TempLblTitel = Text
                scanner.CheckQRCode = False
                scanner.ShowDialog(Me)
            End Using
            PatientFile.RefreshFile()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.OpenVerifiedInvoiceScanner", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnAdmissions_Click(sender As Object, e As EventArgs) Handles BtnAdmissions.Click
        Try
            ' The department check runs before the save prompt, so the user is not asked to save
            ' for a move that cannot happen.
            If GetCurrentEiadaNo() = 0 Then Throw New InvalidOperationException("اختر القسم أولاً.")
            If Not ConfirmMedicalNavigation() Then Return
            Using admission As New FrmMedicalAdmissions
                admission.SelectedEiadaNo = GetCurrentEiadaNo()
                ' Only an OK result opens the chosen admission, and it opens in view mode
                ' (newProgress False).
                If admission.ShowDialog(Me) = DialogResult.OK Then OpenAdmission(admission.ReturnedSickNo, admission.ReturnedEnterNo, False)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.BtnAdmissions_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens an inpatient admission for viewing, or with newProgress True to start a new progress
    ''' note. A department is always required. A new note also needs the doctor chosen and encounter
    ''' readiness, which is refreshed here first.
    ''' </summary>
    Private Sub OpenAdmission(patientNo As Long, admissionNo As Long, newProgress As Boolean)
        If WorkspaceSession Is Nothing OrElse WorkspaceSession.ClinicNo <= 0 Then Throw New InvalidOperationException("حدد القسم أولاً.")
        If newProgress AndAlso Not WorkspaceSession.IsReady Then Throw New InvalidOperationException("اختر الطبيب من قائمة المرضى قبل إنشاء متابعة طبية؛ عرض حالات الدخول لا يحتاج اختيار طبيب.")
        RefreshEncounterReadiness()
        If newProgress AndAlso Not EncounterReadiness.IsReady Then Throw New InvalidOperationException(EncounterReadiness.UserMessage)

        ' Rows marked Del=1 are excluded, and exactly one row must remain, otherwise the admission
        ' counts as missing.
        Dim Table = WorkspaceQuery("SELECT EiadaNo,FileExit,ExitDate FROM dbo.TblEwa WHERE EnterNo=@enter AND SickNo=@sick AND ISNULL(Del,0)<>1", WorkspaceId("@enter", admissionNo), WorkspaceId("@sick", patientNo))
        If Table.Rows.Count <> 1 Then Throw New InvalidOperationException("ملف الدخول غير موجود لهذه الحالة.")
        Dim Admission = Table.Rows(0)
        ' The admission must belong to the workspace's current department, otherwise the user must
        ' switch department first.
        If CLng(OBJ.ToDec(Admission("EiadaNo"), Nothing)) <> WorkspaceSession.ClinicNo Then Throw New InvalidOperationException("هذا الدخول لقسم آخر؛ غيّر مكان العمل من قائمة المرضى أولاً.")
        ' An admission counts as closed when FileExit is 1 or ExitDate has any value. Either one
        ' alone is enough.
        Dim Closed As Boolean = OBJ.ToDec(Admission("FileExit"), Nothing) = 1 OrElse Not Admission.IsNull("ExitDate")
        If newProgress AndAlso Closed Then Throw New InvalidOperationException("ملف الدخول مغلق؛ لا يمكن إنشاء متابعة جديدة.")

        Dim ContextValue As New MedicalVisitContext With {.SickNo = patientNo, .EnterNo = admissionNo, .DocNo = WorkspaceSession.DoctorNo, .EiadaNo = WorkspaceSession.ClinicNo, .EiadaTypeNo = WorkspaceSession.ClinicTypeNo}
        ' Only when viewing an open admission with both readiness checks passed does it look for
        ' an existing note to reopen: the most recent unsigned, unbilled, not deleted, uncompleted
        ' draft of this doctor in this department. If none is found, EncounterID stays 0.
        If Not newProgress AndAlso Not Closed AndAlso EncounterReadiness.IsReady AndAlso WorkspaceSession.IsReady Then
            Dim result = WorkspaceQuery("SELECT TOP(1) IDNumber FROM dbo.TblDoctorEncounter WHERE EnterNo=@enter AND SickNo=@sick AND DocNo=@doc AND EiadaNo=@clinic AND ISNULL(FatoraID,0)=0 AND ISNULL(Del,0)<>1 AND IsCompleted=0 AND Status IN (N'Draft',N'Amended',N'InProgress',N'In Progress') AND SignedDate IS NULL AND SignedTime IS NULL AND ISNULL(SignedUser,0)=0 ORDER BY EncounterDate DESC,EncounterTime DESC,IDNumber DESC", WorkspaceId("@enter", admissionNo), WorkspaceId("@sick", patientNo), WorkspaceId("@doc", ContextValue.DocNo), WorkspaceId("@clinic", ContextValue.EiadaNo))
            If result.Rows.Count = 1 Then ContextValue.EncounterID = CLng(result.Rows(0)("IDNumber"))
        End If

        Dim Prepared = PrepareMedicalView(ContextValue, False)
        ' The inpatient module is always added for admissions, whatever the specialty setup
        ' returned.
        If Not Prepared.Modules.Contains("Inpatient") Then Prepared.Modules.Add("Inpatient")
        ApplyPreparedMedicalView(Prepared, False)
        ' A view with no open note becomes read-only: save and complete are disabled and the
        ' editors are locked. The guidance is chosen in priority order: readiness failure, then
        ' closed admission, then no doctor chosen, then no open note. Example: a closed admission
        ' with readiness met shows the closed-admission text, and BtnNewProgress stays disabled.
        If Not newProgress AndAlso ContextValue.EncounterID = 0 Then
            PatientOverviewOnly = True
            BtnSave.Enabled = False
            BtnCompleteEncounter.Enabled = False
            For Each Editor In GetMedicalSuggestionControls().Values
                Editor.ReadOnly = True
            Next
            SetHistoryPhysicalReadOnly(True)
            AdmissionGuidance = If(Not EncounterReadiness.IsReady, EncounterReadiness.UserMessage & "؛ ملف الدخول للعرض فقط",
            If(Closed, "دخول مغلق؛ السجلات السابقة متاحة للقراءة",
                If(Not WorkspaceSession.IsReady, "ملف الدخول للعرض؛ ارجع لقائمة المرضى وحدد الطبيب لإنشاء متابعة", "لا توجد متابعة مفتوحة لهذا الطبيب؛ اختر متابعة جديدة أو اقرأ السجل السابق")))
            BtnNewProgress.Enabled = Not Closed AndAlso EncounterReadiness.IsReady
            ShowPatientView(PatientView.History)
            UpdateWorkflowGuidance()
        End If
    End Sub

    ''' <summary>
    ''' Starts a new note for the admission already open. OpenAdmission with newProgress True
    ''' enforces the readiness and open-admission rules.
    ''' </summary>
    Private Sub BtnNewProgress_Click(sender As Object, e As EventArgs) Handles BtnNewProgress.Click
        Try
            If CurrentVisit.EnterNo = 0 Then Throw New InvalidOperationException("اختر ملف دخول أولاً.")
            If Not ConfirmMedicalNavigation() Then Return
            OpenAdmission(CurrentVisit.SickNo, CurrentVisit.EnterNo, True)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.BtnNewProgress_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Passing confirmChange False skips the prompt for callers that already asked.
    ''' PrepareMedicalView fills in the rest of the context from the patient and encounter only, and
    ''' the inpatient module is added only when that context resolves to an admission number.
    ''' </summary>
    Private Sub OpenSavedMedicalContext(encounterId As Long, patientNo As Long, Optional confirmChange As Boolean = True)
        If confirmChange AndAlso Not ConfirmMedicalNavigation() Then Return

        Dim Prepared = PrepareMedicalView(New MedicalVisitContext With {.SickNo = patientNo, .EncounterID = encounterId}, False)
        If Prepared.Context.EnterNo > 0 AndAlso Not Prepared.Modules.Contains("Inpatient") Then
            Prepared.Modules.Add("Inpatient")
        End If
        ApplyPreparedMedicalView(Prepared, False)
    End Sub

    Private Sub PatientFile_OpenRecord(row As DataRow) Handles PatientFile.OpenRecord
        Try
            ' Rows of a patient other than the one shown are ignored silently.
            If row Is Nothing OrElse CLng(OBJ.ToDec(row("SickNo"), Nothing)) <> CLng(OBJ.ToDec(SickNo.Text, Nothing)) Then Return
            If Not ConfirmMedicalNavigation() Then Return
            Dim MedicalServiceID As Guid
            ' A valid, non-empty MedicalServiceID takes precedence over SourceType, and the row is
            ' opened as a medical service instead.
            If row.Table.Columns.Contains("MedicalServiceID") AndAlso Not row.IsNull("MedicalServiceID") AndAlso Guid.TryParse(Convert.ToString(row("MedicalServiceID")), MedicalServiceID) AndAlso MedicalServiceID <> Guid.Empty Then
                OpenMedicalService(MedicalServiceID, False, OBJ.ToDec(row("SickNo"), Nothing), 0, True)
                Return
            End If
            ' Dispatches on the row's source table. Any other SourceType value does nothing.
            Select Case row("SourceType").ToString
                Case "TblDoctorEncounter"
                    OpenSavedMedicalContext(OBJ.ToDec(row("EncounterID"), Nothing), OBJ.ToDec(row("SickNo"), Nothing), False)
                Case "TblEwa"
                    OpenAdmission(OBJ.ToDec(row("SickNo"), Nothing), OBJ.ToDec(row("EnterNo"), Nothing), False)
                Case "TblKhedma"
                    Using Invoice As New FrmSickFatora
                        Invoice.FatNo = OBJ.ToDec(row("FatoraID"), Nothing)
                        Invoice.ShowDialog(Me)
                    End Using
                    PatientFile.RefreshFile()
                Case "TblFatoraHaraka"
                    Using Sample As New FrmLabResult
                        ' Older lab results are opened read-only.
                        Sample.LegacyArchiveReadOnly = True
                        Sample.SelectedSickNo = OBJ.ToDec(row("SickNo"), Nothing)
                        Sample.SelectedFatoraID = OBJ.ToDec(row("FatoraID"), Nothing)
                        Sample.ShowDialog(Me)
                    End Using
                Case "TblScanner"
                    ' Scanned documents need a positive document type, so an archive is never
                    ' opened by document ID alone.
                    Dim DocumentType As Long = OBJ.ToDec(row("DocumentType"), Nothing)
                    If DocumentType <= 0 Then Throw New InvalidOperationException("نوع المستند غير محدد؛ لا يمكن فتح أرشيف برقم فقط.")
                    Using Scanner As New FrmScanner
                        Scanner.TempDocumentID = OBJ.ToDec(row("DocumentID"), Nothing)
                        Scanner.TempDocumentType = DocumentType
                        Scanner.ShowDialog(Me)
                    End Using
            End Select
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.PatientFile_OpenRecord", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnMedicalModules_Click(sender As Object, e As EventArgs) Handles BtnMedicalModules.Click
        Try
            If GetCurrentEiadaNo() = 0 Then Throw New InvalidOperationException("اختر القسم أولاً.")
            If Not ConfirmMedicalNavigation() Then Return
            Using setup As New FrmMedicalSpecialtySettings
                setup.SelectedEiadaNo = GetCurrentEiadaNo()
                setup.ConnectionString = MedicalClinicalSql.ConnectionString()
                ' Mappings are editable when User is 0, or when the user row has a
                ' BarHospitalEiada column with a nonzero value. A missing column means not
                ' editable.
                setup.CanEditMappings = (TelvaBexModule.User = 0R OrElse (TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table.Columns.Contains("BarHospitalEiada") AndAlso OBJ.ToDec(TelvaBexModule.UserDr("BarHospitalEiada"), Nothing) <> 0))
                setup.ShowDialog(Me)
            End Using
            ' Reapplies the specialty tabs after the settings dialog, since the mappings may have
            ' changed.
            SetMedicalTabsBySpecialty(0, 0, "")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.BtnMedicalModules_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnClinicalReport_Click(sender As Object, e As EventArgs) Handles BtnClinicalReport.Click
        Try
            ' PrepareSavedMedicalReport may stop the report. After it, the encounter must already
            ' be saved (nonzero ID).
            If Not PrepareSavedMedicalReport() Then Return
            If CurrentVisit.EncounterID = 0 Then Throw New InvalidOperationException("احفظ السجل أولاً.")
            Dim generalReport = GeneralHistoryPhysicalService.LoadReport(MedicalClinicalSql.ConnectionString(), CurrentVisit.EncounterID)
            Dim generalFields = GeneralHistoryPhysicalService.LoadFields(MedicalClinicalSql.ConnectionString(), CurrentVisit.EncounterID)
            ' Works on a copy of the sections table, so adding specialty rows does not change the
            ' loaded report.
            Dim reportSections = generalReport.Sections.Copy()
            ' Specialty fields are grouped by module key. Each non-empty value becomes a "Caption:
            ' value" line, and a group with no values adds no row. Example: a module with two
            ' filled fields and one empty field adds one row with two lines joined by CRLF.
            For Each group In ClinicalSpecialtyFields.All.GroupBy(Function(field) ClinicalSpecialtyFields.ModuleKeyForField(field.Key))
                Dim lines As New List(Of String)
                For Each field In group
                    If generalFields.ContainsKey(field.Key) AndAlso generalFields(field.Key) <> "" Then lines.Add(field.Caption & ": " & generalFields(field.Key))
                Next
                If lines.Count > 0 Then reportSections.Rows.Add(New Object() {ClinicalSpecialtyFields.ModuleCaption(group.Key), String.Join(vbCrLf, lines)})
            Next

            Using report As New RptMedicalClinicalRecord
                VelratoReportBranding.ApplyFooter(report)

                report.ConfigureReport(
                    reportSections,
                    generalReport.Facility,
                    generalReport.PatientHeader,
                    generalReport.EncounterHeader,
                    If(CurrentVisit.EnterNo > 0 AndAlso CurrentVisit.FatoraID = 0, "Inpatient Progress Record", "Specialty Clinical Record"))
                report.CreateDocument()
                Using printTool As New ReportPrintTool(report, False)
                    printTool.ShowPreviewDialog()
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.BtnClinicalReport_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: permissions are configured and the ready flag is set before the worklist
    ''' refresh, which returns early otherwise. A preselected patient is then loaded by calling the
    ''' key-down handler with Nothing arguments.
    ''' </summary>
    Private Sub MedicalWorkspaceShown(sender As Object, e As EventArgs) Handles Me.Shown
        MedicalServicePermissions.Configure()
        MedicalWorkspaceReady = True
        WorklistDate.EditValue = Date.Today
        WorkStatusFilter.SelectedIndex = 0
        RefreshMedicalWorklists()
        If SelectedSickNo > 0 Then
            SickNo.Text = SelectedSickNo.ToString
            SickNo_KeyDown(Nothing, Nothing)
        End If
        If PendingFollowUpEnterNo > 0 Then
            Dim enterNo = PendingFollowUpEnterNo
            ' The pending admission number is cleared before the follow-up opens, so it runs only
            ' once even if opening fails.
            PendingFollowUpEnterNo = 0
            OpenAdmissionFollowUp(enterNo)
        End If
    End Sub

    Public Sub RefreshMedicalWorklists()
        ' Skipped before the form is shown, while a load is already running, in the designer, or
        ' after an earlier data load failed.
        If Not MedicalWorkspaceReady OrElse MedicalWorklistsLoading OrElse Me.DesignMode OrElse MedicalDataLoadFailed Then Return
        DepartmentInboxScope = ""
        PatientOrdersScope = ""
        LoadMedicalWorklist(0)
        LoadPatientOrders()
    End Sub

    ''' <summary>
    ''' Any change to the patient, doctor or department text drops cached worklist scopes and the
    ''' last load. Changes made while Skip_Event or internal navigation is active are ignored.
    ''' </summary>
    Private Sub MedicalWorkspaceIdentityChanged(sender As Object, e As EventArgs) Handles SickNo.TextChanged, DocNo.TextChanged, EiadaNo.TextChanged
        If Skip_Event OrElse InternalMedicalNavigation Then Return
        DepartmentInboxScope = ""
        PatientOrdersScope = ""
        If LastWorklistLoad IsNot Nothing Then LastWorklistLoad.Dispose()
        LastWorklistLoad = Nothing
        LastWorklistKey = ""
        ' The grids are cleared only when the worklist view is showing, not while a patient's
        ' record is open.
        If DailyGrid Is Nothing OrElse ShowingPatient Then Return
        ReplaceWorklistData(DailyGrid, Nothing)
        ReplaceWorklistData(AdmissionGrid, Nothing)
        BtnWorklistOpen.Enabled = False
        BtnAdmissionOlder.Enabled = False
        AdmissionBeforeId = 0
    End Sub

    ''' <summary>
    ''' Disposes the table the grid held before, unless the same table is bound again, so replaced
    ''' worklist tables do not build up.
    ''' </summary>
    Private Sub ReplaceWorklistData(grid As DevExpress.XtraGrid.GridControl, data As DataTable)
        Dim old = TryCast(grid.DataSource, DataTable)
        grid.DataSource = data
        If old IsNot Nothing AndAlso old IsNot data Then old.Dispose()
    End Sub

End Class
