' Runs the doctor card's worklist panel, its service-order inboxes and its print and settings
' menus. LoadMedicalWorklist is the central loader. Tab changes, Enter keys, the refresh button
' and the older-admissions button all lead into it, and it fills the daily grid, the
' open-admissions grid or the department inbox, depending on the selected tab. The raw daily queue
' is cached in LastWorklistLoad together with LastWorklistKey, so ApplyWorklistSearchFilter can
' re-filter it in memory and reloads only when the doctor, clinic, date or period changed.
' MedicalWorklistsLoading blocks re-entry during a load, and OpenMedicalService refreshes the
' worklists and the patient file after its dialog closes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraReports.UI

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' beforeId is the admission cursor and is used only on the open-admissions tab, where 0 means
    ''' the first page. The guard returns quietly while another load runs, before the workspace is
    ''' ready, in the designer, or when the panel is hidden.
    ''' </summary>
    Private Sub LoadMedicalWorklist(beforeId As Long)
        If (Not MedicalWorkspaceReady OrElse MedicalWorklistsLoading OrElse DesignMode OrElse Not WorklistPanel.Visible) Then Return
        Dim clinicNo As Long = If(WorkspaceSession Is Nothing, 0, WorkspaceSession.ClinicNo)
        Dim doctorNo As Long = If(WorkspaceSession Is Nothing, 0, WorkspaceSession.DoctorNo)
        ' Both buttons start disabled and are re-enabled only after a load succeeds. A failed or
        ' context-less load therefore leaves nothing to open or page through.
        BtnWorklistOpen.Enabled = False
        BtnAdmissionOlder.Enabled = False
        ' The daily tab needs a doctor as well as a clinic, while the admissions tab needs only
        ' the clinic. Missing context clears both grids and drops the cached daily table and its
        ' key, so a later search filter cannot reuse stale rows.
        If clinicNo <= 0 OrElse (WorklistTabs.SelectedTabPage Is TabDailyWorklist AndAlso doctorNo <= 0) Then
            ReplaceWorklistData(DailyGrid, Nothing)
            ReplaceWorklistData(AdmissionGrid, Nothing)
            If LastWorklistLoad IsNot Nothing Then LastWorklistLoad.Dispose()
            LastWorklistLoad = Nothing
            LastWorklistKey = ""
            WorklistStatus.Text = If(clinicNo <= 0, "اختر القسم", "اختر الطبيب لعرض حالات العيادة")
            Return
        End If
        ' Set before the Try so the Finally always clears it. While it is true, handlers that call
        ' back in here return immediately.
        MedicalWorklistsLoading = True
        Try
            RefreshEncounterReadiness()
            ' Date and period only affect the daily queue query, and the search box has no effect
            ' on the department inbox.
            WorklistDate.Enabled = WorklistTabs.SelectedTabPage Is TabDailyWorklist
            WorklistPeriod.Enabled = WorklistDate.Enabled
            WorklistSearch.Enabled = Not WorklistTabs.SelectedTabPage Is TabDepartmentInbox
            If WorklistTabs.SelectedTabPage Is TabDepartmentInbox Then
                Dim inboxScope As String = clinicNo.ToString
                ' The inbox reloads only when the clinic differs from the last loaded one. The
                ' scope is recorded after LoadInbox returns, so a failed load is retried on the
                ' next visit to the tab.
                If DepartmentInboxScope <> inboxScope Then
                    DepartmentInbox.Visible = False
                    DepartmentInbox.LoadInbox(MedicalClinicalSql.ConnectionString, clinicNo, 0)
                    DepartmentInboxScope = inboxScope
                End If
                DepartmentInbox.Visible = True
                WorklistStatus.Text = "طلبات القسم"
                Return
            End If

            Dim table As DataTable
            If WorklistTabs.SelectedTabPage Is TabDailyWorklist Then
                Dim visitDate As Date? = Nothing
                If WorklistDate.EditValue IsNot Nothing AndAlso Not IsDBNull(WorklistDate.EditValue) Then
                    visitDate = Convert.ToDateTime(WorklistDate.EditValue).Date
                End If
                table = MedicalDoctorQueueService.Load(MedicalClinicalSql.ConnectionString, doctorNo, clinicNo, visitDate, WorklistPeriod.Text)
                ' The previous raw table is disposed and replaced by the new unfiltered result.
                ' The key records doctor, clinic, date and period, so status and search filtering
                ' can later run on a copy without another query.
                If LastWorklistLoad IsNot Nothing Then LastWorklistLoad.Dispose()
                LastWorklistLoad = table
                LastWorklistKey = WorklistKey(doctorNo, clinicNo, visitDate, WorklistPeriod.Text)
                table = FilterWorklistData(LastWorklistLoad)
                ReplaceWorklistData(DailyGrid, table)
            Else
                ' Search text and cursor go to the server for admissions. The grouped query then
                ' finds each admission's latest encounter date plus time, skipping deleted,
                ' cancelled and entered-in-error encounters, and matches it by EnterNo.
                table = MedicalPatientFileService.ReadOpenAdmissions(MedicalClinicalSql.ConnectionString, clinicNo, WorklistSearch.Text, beforeId)
                table.Columns.Add("LastFollowUp", GetType(Date))
                Using follow As DataTable = WorkspaceQuery("SELECT EnterNo,MAX(CAST(EncounterDate AS datetime)+CAST(EncounterTime AS datetime)) AS LastFollowUp FROM dbo.TblDoctorEncounter WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1 AND ISNULL(EnterNo,0)>0 AND ISNULL(Status,N'') NOT IN (N'Cancelled',N'EnteredInError') GROUP BY EnterNo", WorkspaceId("@clinic", clinicNo))
                    ' An admission with no matching encounter keeps DBNull in the newly added
                    ' LastFollowUp column.
                    Dim lastFollowUps As New Dictionary(Of Long, Object)
                    For Each r As DataRow In follow.Rows
                        lastFollowUps(CLng(r("EnterNo"))) = r("LastFollowUp")
                    Next
                    For Each row As DataRow In table.Rows
                        Dim value As Object = Nothing
                        If lastFollowUps.TryGetValue(CLng(row("EnterNo")), value) Then row("LastFollowUp") = value
                    Next
                End Using
                ReplaceWorklistData(AdmissionGrid, table)
                ' Only a full page of 200 rows implies older admissions may exist, so the last
                ' row's IDNumber becomes the next cursor. For example, 200 rows ending at IDNumber
                ' 5120 set AdmissionBeforeId to 5120 and enable the older button, while 137 rows
                ' set it to 0.
                AdmissionBeforeId = If(table.Rows.Count = 200, Convert.ToInt64(table.Rows(table.Rows.Count - 1)("IDNumber")), 0)
                BtnAdmissionOlder.Enabled = AdmissionBeforeId > 0
            End If
            WorklistStatus.Text = If(table.Rows.Count = 0, "لا توجد سجلات ضمن التصفية", table.Rows.Count.ToString & " سجل")
            ' A not-ready encounter schema replaces the count message with its own view-only
            ' notice. The row count still decides whether Open is enabled.
            If Not EncounterReadiness.IsReady Then WorklistStatus.Text = EncounterReadiness.UserMessage & "؛ العرض فقط"
            BtnWorklistOpen.Enabled = table.Rows.Count > 0
        Catch ex As Exception
            ' Only the current tab's grid is cleared. The exception becomes a diagnostic whose
            ' message is shown, and the details button is revealed.
            If WorklistTabs.SelectedTabPage Is TabDailyWorklist Then ReplaceWorklistData(DailyGrid, Nothing)
            If WorklistTabs.SelectedTabPage Is TabOpenAdmissions Then ReplaceWorklistData(AdmissionGrid, Nothing)
            LastMedicalDiagnostic = MedicalSchemaReadinessService.FromException(ex)
            WorklistStatus.Text = LastMedicalDiagnostic.UserMessage
            WorklistStatus.ToolTip = ""
            BtnSchemaDetails.Visible = True
        Finally
            MedicalWorklistsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Loads the orders inbox for the patient number in SickNo, and only while the orders view is
    ''' toggled on. The clinic:patient scope skips repeat loads; for example, clinic 4 and patient
    ''' 1187 give "4:1187".
    ''' </summary>
    Private Sub LoadPatientOrders()
        If (Not MedicalWorkspaceReady OrElse MedicalDataLoadFailed OrElse DesignMode OrElse Not ViewOrdersButton.Checked) Then Return
        Dim patientId As Long = OBJ.ToDec(SickNo.Text, Nothing)
        Dim clinicId As Long = If(WorkspaceSession Is Nothing, 0, WorkspaceSession.ClinicNo)
        Dim currentScope As String = clinicId.ToString & ":" & patientId.ToString
        If PatientOrdersScope = currentScope Then Return
        ' The inbox is hidden first and shown only after a successful load. A missing patient or
        ' clinic, or a failure, leaves it hidden with the scope unrecorded, so the next call tries
        ' again.
        PatientOrdersInbox.Visible = False
        If patientId > 0 AndAlso clinicId > 0 Then
            Try
                PatientOrdersInbox.LoadPatientOrders(MedicalClinicalSql.ConnectionString, clinicId, patientId)
                PatientOrdersScope = currentScope
                PatientOrdersInbox.Visible = True
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.LoadPatientOrders", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub

    Private Sub WorklistTabChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles WorklistTabs.SelectedPageChanged
        ' The older button applies only to the admissions tab when no patient is shown. Every tab
        ' change reloads starting from cursor 0.
        BtnAdmissionOlder.Visible = Not ShowingPatient AndAlso WorklistTabs.SelectedTabPage Is TabOpenAdmissions
        LoadMedicalWorklist(0)
        UpdateWorkflowGuidance()
    End Sub

    ''' <summary>
    ''' Identity of one daily-queue query. For example, doctor 12, clinic 3, no date and an empty
    ''' period give "12|3||".
    ''' </summary>
    Private Shared Function WorklistKey(doctor As Long, clinic As Long, visitDate As Date?, period As String) As String
        Return doctor.ToString & "|" & clinic.ToString & "|" & If(visitDate.HasValue, visitDate.Value.ToString("yyyy-MM-dd"), "") & "|" & period
    End Function

    ''' <summary>
    ''' Works on a copy and disposes each intermediate table it replaces, so the cached source is
    ''' never altered and the caller owns the returned table. Filter index 0 means every status, and
    ''' an index past the array also applies no status filter.
    ''' </summary>
    Private Function FilterWorklistData(source As DataTable) As DataTable
        Dim table As DataTable = source.Copy
        Dim statusValues() As String = {"", "Waiting", "InProgress", "Completed"}
        If WorkStatusFilter.SelectedIndex > 0 AndAlso WorkStatusFilter.SelectedIndex < statusValues.Length Then
            Dim statusFiltered As DataTable = table.Clone
            ' The Select expression holds only literals from statusValues. Matching rows are
            ' imported into a clone so the schema is kept.
            For Each row As DataRow In table.Select("WorkStatus='" & statusValues(WorkStatusFilter.SelectedIndex) & "'")
                statusFiltered.ImportRow(row)
            Next
            table.Dispose()
            table = statusFiltered
        End If
        ' The search is a case-insensitive substring match on patient name, patient number or
        ' visit type, using the trimmed search text.
        If Not String.IsNullOrWhiteSpace(WorklistSearch.Text) Then
            Dim filtered As DataTable = table.Clone
            For Each row As DataRow In table.Rows
                Dim filter As String = WorklistSearch.Text.Trim
                If Convert.ToString(row("SickName")).IndexOf(filter, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse Convert.ToString(row("SickNo")).IndexOf(filter, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse Convert.ToString(row("VisitType")).IndexOf(filter, StringComparison.CurrentCultureIgnoreCase) >= 0 Then filtered.ImportRow(row)
            Next
            table.Dispose() : table = filtered
        End If
        Return table
    End Function

    ''' <summary>
    ''' Filters the cached daily queue in memory when it can. Any other tab, missing context, no
    ''' cache, or a changed doctor, clinic, date or period falls back to a full reload.
    ''' </summary>
    Private Sub ApplyWorklistSearchFilter()
        If (Not MedicalWorkspaceReady OrElse MedicalWorklistsLoading OrElse DesignMode OrElse Not WorklistPanel.Visible) Then Return
        If WorklistTabs.SelectedTabPage IsNot TabDailyWorklist Then
            LoadMedicalWorklist(0)
            Return
        End If
        Dim clinicId As Long = If(WorkspaceSession Is Nothing, 0, WorkspaceSession.ClinicNo)
        Dim doctorId As Long = If(WorkspaceSession Is Nothing, 0, WorkspaceSession.DoctorNo)
        If clinicId <= 0 OrElse doctorId <= 0 OrElse LastWorklistLoad Is Nothing Then
            LoadMedicalWorklist(0)
            Return
        End If
        Dim visitDate As Date? = Nothing
        If WorklistDate.EditValue IsNot Nothing AndAlso Not IsDBNull(WorklistDate.EditValue) Then visitDate = Convert.ToDateTime(WorklistDate.EditValue).Date
        ' Comparing keys detects date or period edits that have not been loaded yet.
        If WorklistKey(doctorId, clinicId, visitDate, WorklistPeriod.Text) <> LastWorklistKey Then
            LoadMedicalWorklist(0)
            Return
        End If
        ' Repeats the status-text and Open-button logic from the end of LoadMedicalWorklist.
        Dim filteredTable As DataTable = FilterWorklistData(LastWorklistLoad)
        ReplaceWorklistData(DailyGrid, filteredTable)
        WorklistStatus.Text = If(filteredTable.Rows.Count = 0, "لا توجد سجلات ضمن التصفية", filteredTable.Rows.Count.ToString & " سجل")
        If Not EncounterReadiness.IsReady Then WorklistStatus.Text = EncounterReadiness.UserMessage & "؛ العرض فقط"
        BtnWorklistOpen.Enabled = filteredTable.Rows.Count > 0
    End Sub

    Private Sub WorklistFilterKey(sender As Object, e As KeyEventArgs) Handles WorklistPeriod.KeyDown, WorklistSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the search box only re-filters the cache. Enter in the period box reloads,
            ' because the period is part of the query key.
            If sender Is WorklistSearch Then ApplyWorklistSearchFilter() Else LoadMedicalWorklist(0)
            e.Handled = True
            ' Suppressing the key stops the editor from also handling Enter.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub WorklistRefreshClick(sender As Object, e As EventArgs) Handles BtnWorklistRefresh.Click
        RefreshMedicalWorklists()
    End Sub

    Private Sub WorklistOlderClick(sender As Object, e As EventArgs) Handles BtnAdmissionOlder.Click
        ' Fetches the next older admissions page using the cursor saved by the last full page.
        If AdmissionBeforeId > 0 Then LoadMedicalWorklist(AdmissionBeforeId)
    End Sub

    Private Sub WorklistToggleClick(sender As Object, e As EventArgs) Handles BtnToggleWorklist.Click
        ReturnToMyPatients(sender, e)
    End Sub

    Private Sub WorklistOpenClick(sender As Object, e As EventArgs) Handles BtnWorklistOpen.Click
        ' Ignored while a load is running.
        If MedicalWorklistsLoading Then Return
        Try
            If WorklistTabs.SelectedTabPage Is TabDailyWorklist Then
                Dim row As DataRow = DailyView.GetFocusedDataRow()
                ' Daily rows open by SickNo and FatoraID without confirmation. Admission rows must
                ' pass ConfirmMedicalNavigation first and open by SickNo and EnterNo.
                If row IsNot Nothing Then OpenMyOutpatient(CLng(row("SickNo")), CLng(row("FatoraID")))
            ElseIf WorklistTabs.SelectedTabPage Is TabOpenAdmissions Then
                Dim row As DataRow = AdmissionView.GetFocusedDataRow()
                If row IsNot Nothing AndAlso ConfirmMedicalNavigation() Then OpenAdmission(CLng(row("SickNo")), CLng(row("EnterNo")), False)
            End If
        Catch ex As Exception
            ' Failures become a schema diagnostic shown in a warning box, and the details button
            ' is revealed.
            LastMedicalDiagnostic = MedicalSchemaReadinessService.FromException(ex)
            BtnSchemaDetails.Visible = True
            XtraMessageBox.Show(Me, LastMedicalDiagnostic.UserMessage, "فتح السجل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub WorklistDoubleClick(sender As Object, e As EventArgs) Handles DailyView.DoubleClick, AdmissionView.DoubleClick
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(view.GridControl.PointToClient(Control.MousePosition))
        ' Only double-clicks on a row or cell open the record, so clicks on headers or empty grid
        ' space do nothing.
        If hit.InRow OrElse hit.InRowCell Then WorklistOpenClick(sender, e)
    End Sub

    Private Sub WorklistRowKey(sender As Object, e As KeyEventArgs) Handles DailyView.KeyDown, AdmissionView.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter on a grid row acts like the Open button.
            WorklistOpenClick(sender, EventArgs.Empty)
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub WorklistDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles DailyView.CustomColumnDisplayText, AdmissionView.CustomColumnDisplayText
        If e.Column.FieldName = "SaveTime" OrElse e.Column.FieldName = "Time" Then
            ' TimeSpan values in time columns display as hours and minutes; values of other types
            ' keep the default text.
            If TypeOf e.Value Is TimeSpan Then e.DisplayText = CType(e.Value, TimeSpan).ToString("hh\:mm")
        End If
        If e.Column.FieldName = "WorkStatus" Then
            ' Any WorkStatus other than Completed or InProgress, including empty or null, gets the
            ' waiting label.
            Select Case Convert.ToString(e.Value)
                Case "Completed" : e.DisplayText = "المنجزة"
                Case "InProgress" : e.DisplayText = "قيد العمل"
                Case Else : e.DisplayText = "بانتظار الكشف"
            End Select
        End If
    End Sub

    Private Sub DepartmentInboxOpen(serviceOrderId As Guid) Handles DepartmentInbox.OpenService
        ' The selected inbox item's patient number and the current clinic become the expected
        ' values that OpenMedicalService checks against the loaded order.
        OpenMedicalService(serviceOrderId, True, DepartmentInbox.SelectedServiceSickNo, GetCurrentEiadaNo)
    End Sub

    Private Sub PatientOrdersInboxOpen(serviceOrderId As Guid) Handles PatientOrdersInbox.OpenService
        Dim expectedSickNo As Long = OBJ.ToDec(SickNo.Text, Nothing)
        ' Does nothing unless the selected order belongs to the patient on the card. The order's
        ' own clinic is passed, and the dialog is forced read-only.
        If expectedSickNo <= 0 OrElse PatientOrdersInbox.SelectedServiceSickNo <> expectedSickNo Then Return
        OpenMedicalService(serviceOrderId, True, expectedSickNo, PatientOrdersInbox.SelectedServiceEiadaNo, True)
    End Sub

    Private Sub OpenMedicalService(serviceOrderId As Guid, Optional confirmChange As Boolean = True, Optional expectedPatientNo As Long = 0, Optional expectedClinicNo As Long = 0, Optional forceReadOnly As Boolean = False)
        ' An empty id or a failed data load does nothing. Expected patient or clinic values of 0
        ' skip their checks, and any mismatch throws into the shared error display.
        If serviceOrderId = Guid.Empty OrElse MedicalDataLoadFailed Then Return
        If confirmChange AndAlso Not ConfirmMedicalNavigation() Then Return
        Try
            Dim connectionText As String = MedicalClinicalSql.ConnectionString
            Dim context As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(connectionText, serviceOrderId, MedicalClinicalSql.UserNo)
            If expectedPatientNo > 0 AndAlso context.SickNo <> expectedPatientNo Then Throw New UnauthorizedAccessException("الخدمة لا تخص الحالة المحددة.")
            If expectedClinicNo > 0 AndAlso context.EiadaNo <> expectedClinicNo Then Throw New UnauthorizedAccessException("تغير قسم الخدمة؛ حدث القائمة أولاً.")
            Using execution As New FrmMedicalServiceExecution
                execution.ConnectionString = connectionText
                execution.ServiceOrderId = serviceOrderId
                execution.SelectedEiadaNo = context.EiadaNo
                execution.SelectedSickNo = context.SickNo
                ' Read-only when the caller forces it or when the service's clinic differs from
                ' the current one.
                execution.ReadOnlyMode = forceReadOnly OrElse context.EiadaNo <> GetCurrentEiadaNo()
                execution.ShowDialog(Me)
            End Using
            ' Runs only after the dialog closes without an exception, so both the worklists and
            ' the patient file reflect what was done there.
            RefreshMedicalWorklists()
            PatientFile.RefreshFile()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.OpenMedicalService", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub MedicalPrintMenuClick(sender As Object, e As EventArgs) Handles BtnPrintMenu.Click
        If MedicalDataLoadFailed Then Return
        ' The print popup opens at the button's top-left corner, while the settings popup opens
        ' just below its button.
        MedicalPrintPopup.ShowPopup(BtnPrintMenu.PointToScreen(New Point(0, 0)))
    End Sub

    Private Sub MedicalSettingsMenuClick(sender As Object, e As EventArgs) Handles BtnSettingsMenu.Click
        MedicalSettingsPopup.ShowPopup(BtnSettingsMenu.PointToScreen(New Point(0, BtnSettingsMenu.Height)))
    End Sub

    Private Sub MedicalMenuItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MenuClinicalReport.ItemClick, MenuHistoryPhysical.ItemClick, MenuLegacyReport.ItemClick, MenuPatientFileReport.ItemClick, MenuMedicalModules.ItemClick, MenuInvoiceAttachments.ItemClick
        If MedicalDataLoadFailed Then Return
        Try
            If e.Item Is MenuInvoiceAttachments Then
                OpenVerifiedInvoiceScanner()
            ElseIf e.Item Is MenuMedicalModules Then
                BtnMedicalModules_Click(sender, EventArgs.Empty)
            ElseIf e.Item Is MenuHistoryPhysical Then
                BtnPrintHistoryPhysical_Click(sender, EventArgs.Empty)
            ElseIf e.Item Is MenuClinicalReport Then
                BtnClinicalReport_Click(sender, EventArgs.Empty)
            ElseIf e.Item Is MenuLegacyReport Then
                ' The legacy report is reached by calling the print button's mouse-down handler
                ' with a simulated right-button press.
                BtnPrint_MouseDown(sender, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            ElseIf e.Item Is MenuPatientFileReport AndAlso ConfirmMedicalNavigation() Then
                PrintPatientFileSummary()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.MedicalMenuItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one summary row per MedicalPatientFileKind by paging each kind 200 rows at a time,
    ''' then shows it in a report preview. Throws when no patient is selected; the menu handler
    ''' catches this.
    ''' </summary>
    Private Sub PrintPatientFileSummary()
        Dim patientNo As Long = OBJ.ToDec(SickNo.Text, Nothing)
        If patientNo <= 0 Then Throw New InvalidOperationException("اختر الحالة أولاً.")
        Dim summary As New DataTable()
        summary.Columns.Add("SectionTitle", GetType(String))
        summary.Columns.Add("SectionBody", GetType(String))
        For Each kind As MedicalPatientFileKind In [Enum].GetValues(GetType(MedicalPatientFileKind))
            Dim lines As New List(Of String)
            Dim cursor As Long = 0
            Dim unmapped As Boolean = False
            ' Cursor 0 fetches the first page, and each full page moves the cursor to its last
            ' IDNumber. After the first page, the cursor must strictly decrease: a cursor of 900
            ' followed by a next cursor of 900 or more throws instead of looping forever.
            Do
                Try
                    Using page As DataTable = MedicalPatientFileService.ReadPage(MedicalClinicalSql.ConnectionString, patientNo, kind, New MedicalPatientFileFilter, cursor, PatientFile.ServiceInvoiceDocumentType)
                        For Each r As DataRow In page.Rows
                            lines.Add(String.Join(" | ", r("Date").ToString, r("IDNumber").ToString, r("Title").ToString, r("Clinic").ToString, r("Doctor").ToString, r("Status").ToString))
                        Next
                        If page.Rows.Count < 200 Then Exit Do
                        Dim nextCursor As Long = CType(page.Rows(page.Rows.Count - 1)("IDNumber"), Long)
                        If cursor > 0 AndAlso nextCursor >= cursor Then Throw New InvalidOperationException("Patient file paging did not advance.")
                        cursor = nextCursor
                    End Using
                Catch ex As NotSupportedException
                    ' A kind that ReadPage rejects with NotSupportedException is left out
                    ' entirely, even if earlier pages were already read.
                    unmapped = True : Exit Do
                End Try
            Loop
            If Not unmapped Then
                ' Kinds with no rows still get a section with a placeholder body.
                summary.Rows.Add(kind.ToString, If(lines.Count = 0, "No recorded entries", String.Join(vbCrLf, lines)))
            End If
        Next
        Using report As New RptMedicalClinicalRecord
            VelratoReportBranding.ApplyFooter(report)
            report.ConfigureReport(summary, "", "Patient: " & SickName.Text & " | MRN: " & patientNo, "Patient file index generated " & Date.Now.ToString("yyyy-MM-dd HH:mm"), "Patient File Summary")
            report.CreateDocument()
            Using printTool As New ReportPrintTool(report, False)
                printTool.ShowPreviewDialog()
            End Using
        End Using
    End Sub

End Class
