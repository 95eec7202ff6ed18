' Handles the lab request form's right-click test menu, per-test and whole-request approval,
' template snapshot refresh, hosting of the single-test result editor, and saving of the request.
' A right-click in either grid resolves a ServiceChoice through MenuTestAt, and ShowTestMenu
' stores its ids and name in fields that the Opening and Click handlers read later. Approval,
' refresh and save paths first pull typed values into pending with CaptureGroupedRows or
' CaptureActive, depending on groupedMode, and refuse to go on while a saved test still has a
' pending draft. They then call LabResultService, refresh approval state and, after an approval,
' try to archive. Reloads dispose the embedded editor, reload RequestContext and rebuild the lists
' through LoadServices, restoring the focused test by id.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmLabRequestEditor
    Inherits XtraForm

    ''' <summary>
    ''' A hit on a row or one of its cells uses that row's handle; a click on empty space falls back
    ''' to the focused row, so the menu still targets the current test.
    ''' </summary>
    Private Function MenuTestAt(view As GridView, location As Point) As ServiceChoice
        Dim hit = view.CalcHitInfo(location)
        Dim handle = If(hit.InRow OrElse hit.InRowCell, hit.RowHandle, view.FocusedRowHandle)
        ' Only data rows (non-negative handles) of the grouped view go through the grouped name
        ' lookup. Every other case casts the grid row itself, and the cast yields Nothing when the
        ' row is not a ServiceChoice.
        If view Is GroupedView AndAlso handle >= 0 Then
            Dim name = GroupedTestOf(handle)
            ' The grouped row carries only a test name, so the choice is matched by DisplayName.
            ' If two choices share a name, the first one in Choices() wins.
            Return If(name Is Nothing, Nothing, Choices().FirstOrDefault(Function(item) item.DisplayName = name.TestName))
        End If
        Return TryCast(view.GetRow(handle), ServiceChoice)
    End Function

    ''' <summary>
    ''' Runs each time the menu opens and reads the ids that ShowTestMenu stored. Opening a template
    ''' depends only on the laboratory settings permission. Refreshing a reference needs a known
    ''' choice and either an editable entry or one that already has a saved report. Copying previous
    ''' values needs an editable entry.
    ''' </summary>
    Private Sub TestMenuOpening(sender As Object, e As EventArgs) Handles TestMenu.Opening
        Dim choice = Choices().FirstOrDefault(Function(item) item.Context.MedicalServiceID = menuServiceId)
        Dim entry = If(entrySet Is Nothing, Nothing,
            entrySet.Tests.FirstOrDefault(Function(item) item.Context.MedicalServiceID = menuServiceId))
        Dim editable = entry IsNot Nothing AndAlso entry.Editable
        MenuOpenTemplate.Enabled = MedicalSpecialtySettingsService.CanConfigureLaboratory()
        ' Example: an approved saved result with Editable False and ReportId 42 still enables
        ' refresh; RefreshReferenceClicked then takes its snapshot branch.
        MenuRefreshReference.Enabled = choice IsNot Nothing AndAlso (editable OrElse (entry IsNot Nothing AndAlso entry.ReportId > 0))
        MenuCopyPrevious.Enabled = editable
    End Sub

    ''' <summary>
    ''' A Nothing choice means the click missed every test: the menu stays closed and the fields
    ''' keep their last values. The fields exist because the Click handlers run later and have no
    ''' access to the choice.
    ''' </summary>
    Private Sub ShowTestMenu(choice As ServiceChoice)
        If choice Is Nothing Then Return
        menuServiceId = choice.Context.MedicalServiceID
        menuItemId = choice.Context.ItemID
        menuName = TestDisplayNameOf(menuServiceId)
        ' Cursor.Position is in screen coordinates, whereas e.Location is relative to the grid
        ' view, so the menu opens at the pointer.
        TestMenu.Show(Cursor.Position)
    End Sub

    Private Sub TestViewMouseUp(sender As Object, e As MouseEventArgs) Handles TestView.MouseUp
        If e.Button <> MouseButtons.Right Then Return
        ShowTestMenu(MenuTestAt(TestView, e.Location))
    End Sub

    Private Sub GroupedViewMouseUp(sender As Object, e As MouseEventArgs) Handles GroupedView.MouseUp
        ' The grouped view answers only while grouped mode is on, so a right-click on the hidden
        ' layout does nothing.
        If e.Button <> MouseButtons.Right OrElse Not groupedMode Then Return
        ShowTestMenu(MenuTestAt(GroupedView, e.Location))
    End Sub

    Private Sub OpenTemplateClicked(sender As Object, e As EventArgs) Handles MenuOpenTemplate.Click
        ' The item id seeds the template dialog, so a zero or negative id means there is nothing
        ' to open.
        If menuServiceId = Guid.Empty OrElse menuItemId <= 0 Then Return
        Try
            Using dialog As New FrmLabTemplateMap()
                dialog.ConnectionString = RequestContext.ConnectionString
                dialog.InitialItemID = menuItemId
                dialog.ShowDialog(Me)
            End Using
            ' Typed values are captured before the sync and the reload, so the rebuilt rows still
            ' carry them through pending.
            If groupedMode Then CaptureGroupedRows() Else CaptureActive()
            Dim synced = SyncSnapshotsQuietly()
            ReloadKeepingDrafts()
            ' The synced note is appended only when at least one saved snapshot changed.
            SetStatus("فُتح قالب «" & menuName & "» وأُعيد تحميل الطلب؛ ما تغيّر في القالب يظهر الآن." &
                If(synced > 0, " " & SyncedNote(synced), ""), False)
        Catch ex As Exception
            SetStatus("تعذر فتح قالب التحليل: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Takes one of two paths. A saved, locked result gets a stored snapshot refresh for this one
    ''' service, followed by a reload; its approval is left as it is. An editable result gets new
    ''' expected ranges on its in-memory rows only, and nothing is written until the request is
    ''' saved. An entry with neither state is left alone.
    ''' </summary>
    Private Sub RefreshReferenceClicked(sender As Object, e As EventArgs) Handles MenuRefreshReference.Click
        If menuServiceId = Guid.Empty Then Return
        Try
            Dim entry = If(entrySet Is Nothing, Nothing,
                entrySet.Tests.FirstOrDefault(Function(item) item.Context.MedicalServiceID = menuServiceId))
            If entry Is Nothing Then Return
            ' The status reports whether the refresh changed anything: a synced count of zero
            ' means the template and reference already matched.
            If entry.ReportId > 0 AndAlso Not entry.Editable Then
                Dim synced = LabResultService.RefreshSnapshots(RequestContext,
                    New Guid() {menuServiceId}, CurrentUser)
                ReloadKeepingDrafts()
                SetStatus(If(synced > 0,
                    "حُدّث المعدل الطبيعي لـ «" & menuName & "» من القالب؛ المصادقة كما هي.",
                    "قالب «" & menuName & "» ومرجعه كما هما؛ لا تحتاج النتيجة تحديثًا."), False)
            ElseIf entry.Editable Then
                For Each row In LabRequestEntryLoader.TestRows(entrySet.Rows, menuServiceId)
                    ' The override flag is cleared on every row of this test before ApplyExpected
                    ' runs on those rows.
                    row("ReferenceIsOverride") = False
                Next
                LabRequestEntryLoader.ApplyExpected(entrySet.Rows, entry, CurrentUser)
                ' groupedDirty marks the grid as changed so the new ranges are kept until the next
                ' save.
                groupedDirty = True
                SetStatus("حُدّث المدى المرجعي لـ «" & menuName & "» من القالب.", False)
            End If
        Catch ex As Exception
            SetStatus("تعذر تحديث المدى المرجعي: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Works only on editable entries. Previous values come back keyed by field key and fill blank
    ''' ValueText cells only; typed values are never overwritten. Example: previous values HB=13.5
    ''' and WBC blank, with rows HB blank, WBC blank and PLT 250, copy HB only, so copied is 1.
    ''' </summary>
    Private Sub CopyPreviousClicked(sender As Object, e As EventArgs) Handles MenuCopyPrevious.Click
        If menuServiceId = Guid.Empty Then Return
        Try
            Dim entry = If(entrySet Is Nothing, Nothing,
                entrySet.Tests.FirstOrDefault(Function(item) item.Context.MedicalServiceID = menuServiceId))
            If entry Is Nothing OrElse Not entry.Editable Then Return
            Dim previous = LabResultService.ReadPreviousValues(entry.Context, CurrentUser)
            If previous.Count = 0 Then
                SetStatus("لا نتيجة سابقة محفوظة لـ «" & menuName & "» لهذا المريض.", False)
                Return
            End If
            ' Commits any value still in the grouped grid's cell editor to its row, so a
            ' half-typed value counts as filled and the blank check cannot overwrite it.
            GroupedView.CloseEditor()
            GroupedView.UpdateCurrentRow()
            Dim copied = 0
            For Each row In LabRequestEntryLoader.TestRows(entrySet.Rows, menuServiceId)
                ' Convert.ToString turns DBNull into an empty string, so a null cell counts as
                ' blank. The field key is read with the invariant culture so it matches the
                ' dictionary keys as stored.
                If String.IsNullOrWhiteSpace(Convert.ToString(row("ValueText"), System.Globalization.CultureInfo.CurrentCulture)) Then
                    Dim value As String = Nothing
                    If previous.TryGetValue(Convert.ToString(row("FieldKey"), System.Globalization.CultureInfo.InvariantCulture), value) Then
                        If Not String.IsNullOrWhiteSpace(value) Then
                            row("ValueText") = value
                            copied += 1
                        End If
                    End If
                End If
            Next
            ' The grid is marked dirty only when a value was actually copied.
            If copied > 0 Then groupedDirty = True
            SetStatus(If(copied > 0,
                "نُسخت " & copied.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                 " قيمة من النتيجة السابقة إلى خانات «" & menuName & "» الفارغة؛ راجعها واحفظ الطلب.",
                "النتيجة السابقة لـ «" & menuName & "» لا تحمل قيمًا لخانات فارغة هنا."), False)
        Catch ex As Exception
            SetStatus("تعذر نسخ القيمة السابقة: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Approving passes askRefresh True so that saved results are synced to the template first.
    ''' Revoking passes an empty reason. Errors thrown by SetApproval, such as the unsaved-values
    ''' check, end up in the status line.
    ''' </summary>
    Private Sub ToggleApprovalClicked(choice As ServiceChoice)
        Try
            If choice.Approved Then
                SetApproval(choice.Context.MedicalServiceID, False, "")
            Else
                SetApproval(choice.Context.MedicalServiceID, True, "", True)
            End If
        Catch ex As Exception
            SetStatus("تعذرت المصادقة: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Done right before approving: brings the saved results up to the current
    ''' template and refreshes the approval state when anything changed.
    ''' Returns the number synced.
    ''' </summary>
    Private Function RefreshBeforeApproval() As Integer
        Dim synced = SyncSnapshotsQuietly()
        If synced > 0 Then RefreshApproval()
        Return synced
    End Function

    ''' <summary>
    ''' Throws InvalidOperationException for an unknown service or for unsaved values; callers catch
    ''' it and show the message. Revocation loads a fresh context for the one service. After either
    ''' path, the approval state is refreshed, and only an approval tries to archive.
    ''' </summary>
    Friend Sub SetApproval(serviceId As Guid, approve As Boolean,
                           reason As String, Optional askRefresh As Boolean = False)
        Dim choice = Choices().FirstOrDefault(Function(item) item.Context.MedicalServiceID = serviceId)
        If choice Is Nothing Then Throw New InvalidOperationException("اختر التحليل أولًا.")
        Dim name = choice.DisplayName
        Dim synced = 0
        If approve Then
            If groupedMode Then CaptureGroupedRows() Else CaptureActive()
            ' Capturing first makes pending reflect the latest typing. A pending draft means the
            ' saved result is stale, so approving it would approve values other than those on
            ' screen.
            If pending.ContainsKey(serviceId) Then
                Throw New InvalidOperationException("«" & name & "» فيه قيم لم تُحفظ؛ احفظ الطلب ثم صادق.")
            End If
            If askRefresh AndAlso choice.HasReport Then synced = RefreshBeforeApproval()
            ' When an approval record carries a saved report id, that exact report is approved
            ' through a service-to-report map; otherwise approval goes by service id alone.
            If choice.Approval IsNot Nothing AndAlso choice.Approval.ReportID > 0 Then
                LabResultService.ApproveReviewed(RequestContext,
                    New Dictionary(Of Guid, Long) From {{serviceId, choice.Approval.ReportID}}, CurrentUser)
            Else
                LabResultService.ApproveServices(RequestContext, New Guid() {serviceId}, CurrentUser)
            End If
        Else
            LabResultService.RevokeApproval(
                MedicalServiceExecutionService.LoadContext(RequestContext.ConnectionString, serviceId, CurrentUser),
                reason, CurrentUser)
        End If
        RefreshApproval()
        Dim archiveNote = If(approve, ArchiveIfComplete(), "")
        ' The status is flagged as an error only when approving and the archive step failed; a
        ' revocation status is never an error.
        SetStatus(If(approve,
            If(synced > 0, SyncedNote(synced) & " ", "") &
                "صودق على «" & name & "» باسمك؛ يُطبع الآن مع نتائج الطلب المصادق عليها.",
            "أُلغيت مصادقة «" & name & "»؛ لن يُطبع حتى يُصادق من جديد.") &
            If(archiveNote.Length > 0, " " & archiveNote, ""), approve AndAlso archiveFailed)
    End Sub

    ''' <summary>
    ''' The button doubles as revoke-all while revokeAllMode is set. That path asks a Yes/No
    ''' question, and anything other than Yes cancels. The approve path reports an error style only
    ''' when archiving failed.
    ''' </summary>
    Private Sub ApproveAllClicked(sender As Object, e As EventArgs) Handles BtnApproveAll.Click
        Try
            If revokeAllMode Then
                If XtraMessageBox.Show(Me, "إلغاء مصادقة كل تحاليل الطلب؟ لن تُطبع حتى تُصادق من جديد.",
                        "إلغاء مصادقة الكل", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return
                End If
                SetStatus(RevokeAll(""), False)
                Return
            End If
            Dim message = ApproveAll(True)
            SetStatus(message, archiveFailed)
        Catch ex As Exception
            SetStatus("تعذرت المصادقة: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike approval, revocation does not refuse pending drafts. It captures typed values so they
    ''' survive, revokes the whole request with the given reason, and reports the count the service
    ''' returns.
    ''' </summary>
    Friend Function RevokeAll(reason As String) As String
        If groupedMode Then CaptureGroupedRows() Else CaptureActive()
        Dim revoked = LabResultService.RevokeRequest(RequestContext, reason, CurrentUser)
        RefreshApproval()
        Return "أُلغيت مصادقة " & revoked.ToString(System.Globalization.CultureInfo.CurrentCulture) & " تحليل؛ لن تُطبع حتى تُصادق من جديد."
    End Function

    Private Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        Try
            ' With no request loaded there is nothing to refresh, so the click is ignored without
            ' a message.
            If RequestContext Is Nothing Then Return
            SetStatus(RefreshSnapshots(False), False)
        Catch ex As Exception
            SetStatus("تعذر التحديث: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Brings the saved results of this request up to the current template, for only
    ''' the analyses whose template or reference changed.
    ''' </summary>
    Friend Function RefreshSnapshots(ask As Boolean) As String
        If groupedMode Then CaptureGroupedRows() Else CaptureActive()
        ' Only tests with a saved result block the refresh. Pending drafts of unsaved tests have
        ' no snapshot to overwrite.
        Dim unsaved = Choices().FirstOrDefault(Function(choice) choice.HasReport AndAlso pending.ContainsKey(choice.Context.MedicalServiceID))
        If unsaved IsNot Nothing Then
            Throw New InvalidOperationException("«" & unsaved.DisplayName & "» فيه تعديل لم يُحفظ؛ احفظ الطلب ثم حدّث.")
        End If
        Dim changed = LabResultService.ReadSnapshotChanges(RequestContext, CurrentUser)
        ' An empty change set means nothing is written and no reload happens.
        If changed.Count = 0 Then
            Return "القالب والمرجع كما هما؛ لا تحتاج النتائج المحفوظة تحديثًا."
        End If
        Dim synced = LabResultService.RefreshSnapshots(RequestContext, changed, CurrentUser)
        ReloadKeepingDrafts()
        Return SyncedNote(synced) & " المصادقة كما هي."
    End Function

    ''' <summary>
    ''' Approves every unapproved analysis that already carries a saved result; analyses
    ''' without a saved result are left untouched. Returns the final status message.
    ''' </summary>
    Friend Function ApproveAll(Optional askRefresh As Boolean = False) As String
        If groupedMode Then CaptureGroupedRows() Else CaptureActive()
        ' The same unsaved-draft rule as the refresh applies: a saved test with pending edits
        ' stops the whole approval before anything is written.
        Dim unsaved = Choices().FirstOrDefault(Function(choice) choice.HasReport AndAlso pending.ContainsKey(choice.Context.MedicalServiceID))
        If unsaved IsNot Nothing Then
            Throw New InvalidOperationException("«" & unsaved.DisplayName & "» فيه تعديل لم يُحفظ؛ احفظ الطلب ثم صادق.")
        End If
        ' Bring the saved results to the current template before approving them.
        Dim synced = If(askRefresh, RefreshBeforeApproval(), 0)

        ' Maps service id to report id for each saved, unapproved test whose approval record has a
        ' positive report id. Saved tests without such a record are not approved here.
        Dim toPublish As New Dictionary(Of Guid, Long)
        For Each choice In Choices().Where(Function(item) item.HasReport AndAlso Not item.Approved AndAlso
                                            item.Approval IsNot Nothing AndAlso item.Approval.ReportID > 0)
            toPublish(choice.Context.MedicalServiceID) = choice.Approval.ReportID
        Next

        ' Counts tests with no saved result at all, only to report them. Example: 5 tests, of
        ' which 3 are saved and unapproved, 1 is approved and 1 has no result, give 3 map entries
        ' and a count of 1.
        Dim unapproved = Choices().Where(Function(item) Not item.HasReport).Count()
        Dim approved = LabResultService.ApproveReviewed(RequestContext, toPublish, CurrentUser)
        RefreshApproval()
        Dim archiveNote = ArchiveIfComplete()

        Dim message = If(approved > 0, "صودق على " & approved.ToString(System.Globalization.CultureInfo.CurrentCulture) & " تحليل باسمك.",
            "لا توجد نتائج محفوظة جديدة للمصادقة.")
        If unapproved > 0 Then message &= " " & unapproved.ToString(System.Globalization.CultureInfo.CurrentCulture) & " تحليل بلا نتيجة محفوظة بعد."
        ' The sync note goes first and the archive note last, around the approval message.
        If synced > 0 Then message = SyncedNote(synced) & " " & message
        Return message & If(archiveNote.Length > 0, " " & archiveNote, "")
    End Function

    ''' <summary>
    ''' Saves the report archive copy when the request just completed, then reloads the
    ''' request so the screen reflects it. A failure sets archiveFailed and returns the
    ''' error detail.
    ''' </summary>
    Private Function ArchiveIfComplete() As String
        ' Reset on every call so that an earlier failure does not colour this status. An empty
        ' archive message means nothing was archived and no reload is needed.
        archiveFailed = False
        Dim message As String
        Try
            message = LabResultPrinting.ArchiveApprovedRequest(RequestContext, CurrentUser)
        Catch ex As Exception
            archiveFailed = True
            Return "لم تُحفظ نسخة التقرير في الأرشيف: " & ex.Message
        End Try
        If message.Length = 0 Then Return message
        Try
            ' The reload shows the archived state. A failure here keeps the archive message,
            ' appends the error and sets archiveFailed.
            ReloadKeepingDrafts()
        Catch ex As Exception
            archiveFailed = True
            Return message & " تعذر تحديث الشاشة؛ أغلق الطلب وافتحه: " & ex.Message
        End Try
        Return message
    End Function

    ''' <summary>
    ''' Reloads the request from the database while keeping the values typed so far in
    ''' hand. The currently focused test survives the rebuild.
    ''' </summary>
    Private Sub ReloadKeepingDrafts()
        ' Capturing puts every typed value into pending before the editor and rows are torn down,
        ' and LoadServices later rebuilds from pending. Focus is read from TestView even in
        ' grouped mode.
        If groupedMode Then CaptureGroupedRows() Else CaptureActive()
        Dim focusedId = Guid.Empty
        Dim focusedChoice = TryCast(TestView.GetFocusedRow(), ServiceChoice)
        If focusedChoice IsNot Nothing Then focusedId = focusedChoice.Context.MedicalServiceID
        If activeEditor IsNot Nothing Then
            EditorHost.Controls.Remove(activeEditor)
            activeEditor.Dispose()
            activeEditor = Nothing
        End If
        ' Clearing activeContext stops OpenSelected's same-test shortcut from skipping the reopen
        ' of the focused test after the rebuild.
        activeContext = Nothing
        RequestContext = MedicalServiceExecutionService.LoadContext(
            RequestContext.ConnectionString, RequestContext.MedicalServiceID, CurrentUser)
        ' Guid.Empty is passed when no test was focused.
        LoadServices(focusedId)
    End Sub

    Private Sub OpenSelected()
        Dim selected = TryCast(TestView.GetFocusedRow(), ServiceChoice)
        If selected Is Nothing Then Return
        ' Selecting the test that is already open keeps its editor and its unsaved in-editor
        ' state.
        If activeContext IsNot Nothing AndAlso activeContext.MedicalServiceID = selected.Context.MedicalServiceID Then Return

        If activeEditor IsNot Nothing Then
            EditorHost.Controls.Remove(activeEditor)
            activeEditor.Dispose()
            activeEditor = Nothing
        End If

        activeContext = MedicalServiceExecutionService.LoadContext(selected.Context.ConnectionString, selected.Context.MedicalServiceID, CurrentUser)
        ' A Form can be added to another control's Controls collection only when TopLevel is
        ' False; WinForms throws otherwise.
        activeEditor = New FrmLabResultEditor() With {
            .Context = activeContext,
            .RequestMode = True,
            .TopLevel = False,
            .FormBorderStyle = FormBorderStyle.None,
            .Dock = DockStyle.Fill
        }
        AddHandler activeEditor.GuidanceChanged, AddressOf EditorGuidanceChanged
        AddHandler activeEditor.ApprovalChanged, AddressOf RefreshApproval
        AddHandler activeEditor.CorrectionStarted, AddressOf EditorCorrectionStarted
        EditorHost.Controls.Add(activeEditor)
        activeEditor.Show()
        ' The order matters: the editor is shown and loaded before the request presentation and
        ' the label are applied, and before any draft is imported below.
        activeEditor.EnsureEditorLoaded()
        activeEditor.ApplyRequestPresentation()
        activeEditor.TemplateLabel.Text = selected.DisplayName

        Dim stagedDraft As LabResultDraft = Nothing
        Dim statusOverride = String.Empty
        Dim statusWarning = False
        ' Draft sources in order of precedence: a staged pending draft first, then device values
        ' for a locked saved result, then device values for a new blank result. This way device
        ' data never replaces values already staged.
        If pending.TryGetValue(activeContext.MedicalServiceID, stagedDraft) Then
            activeEditor.ImportRequestDraft(stagedDraft)
        ElseIf Not activeEditor.RequestEditable AndAlso activeEditor.RequestReportId > 0 AndAlso
               SavedChoiceTakesDeviceValues(selected) Then
            ' A new device value for a result that is already saved: show it and stage
            ' it so the next save records it.
            Try
                Dim deviceDraft = LabDeviceIngestService.ReadPendingDraft(activeContext, CurrentUser)
                If deviceDraft IsNot Nothing AndAlso deviceDraft.Draft IsNot Nothing AndAlso
                   deviceDraft.ForSavedResult Then
                    activeEditor.ImportRequestDraft(deviceDraft.Draft)
                    ' The device draft is staged into pending and recorded in deviceDraftIds only
                    ' when importing it made the editor editable; the status is then shown as a
                    ' warning.
                    If activeEditor.RequestEditable Then
                        pending(activeContext.MedicalServiceID) = deviceDraft.Draft
                        deviceDraftIds.Add(activeContext.MedicalServiceID)
                        statusOverride = SavedDeviceValueNote & FrmLabResultEditor.DeviceNotesText(deviceDraft)
                        statusWarning = True
                    End If
                End If
            Catch ex As Exception
                ' A failed device read is not reported; the editor keeps its loaded state and the
                ' default status is shown.
                statusOverride = String.Empty
            End Try
        ElseIf activeEditor.RequestEditable AndAlso activeEditor.RequestReportId = 0 AndAlso
               Not activeEditor.RequestHasValues Then
            Try
                Dim deviceDraft = LabDeviceIngestService.ReadPendingDraft(activeContext, CurrentUser)
                If deviceDraft IsNot Nothing AndAlso Not deviceDraft.ForSavedResult Then
                    activeEditor.ImportRequestDraft(deviceDraft.Draft)
                    statusOverride = "حُمّلت " & deviceDraft.ValueCount.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                        " قيمة من جهاز " & deviceDraft.InstrumentName &
                        If(deviceDraft.DeviceSampleId.Length > 0, " لرقم العينة " & deviceDraft.DeviceSampleId, "") &
                        If(deviceDraft.ReceivedAt.HasValue,
                           " (" & deviceDraft.ReceivedAt.Value.ToString("yyyy-MM-dd HH:mm", System.Globalization.CultureInfo.CurrentCulture) & ")",
                           "") &
                        "؛ راجع القيم ثم احفظ الطلب." & If(deviceDraft.NeedsLink,
                        " وصلت قيم " & selected.DisplayName & " على الأنبوب " & deviceDraft.SpecimenCode &
                        "؛ ستُربط به عند الحفظ.", "") & FrmLabResultEditor.DeviceNotesText(deviceDraft)
                    ' The warning style is used only when the device draft carries notes.
                    statusWarning = FrmLabResultEditor.DeviceNotesText(deviceDraft).Length > 0
                End If
            Catch ex As Exception
                statusOverride = String.Empty
            End Try
        End If

        ' Correct applies only to a saved, locked result. Save stays enabled whenever any test in
        ' the request has a staged draft, even if this editor is locked.
        BtnCorrect.Enabled = activeEditor.RequestReportId > 0 AndAlso Not activeEditor.RequestEditable
        UpdateApprovalButtons()
        BtnSave.Enabled = activeEditor.RequestEditable OrElse pending.Count > 0
        BtnSavePrint.Enabled = BtnSave.Enabled
        ' An editor that failed to load, or a locked result with no report, disables saving and
        ' shows the editor's own status text as an error.
        If Not activeEditor.RequestLoaded OrElse (Not activeEditor.RequestEditable AndAlso activeEditor.RequestReportId = 0) Then
            BtnSave.Enabled = False
            BtnSavePrint.Enabled = False
            SetStatus(activeEditor.StatusLabel.Text, True)
        Else
            ' Status precedence: device override, then saved-and-editable, approved,
            ' saved-but-unapproved, and finally new entry.
            SetStatus(If(statusOverride.Length > 0, statusOverride,
                If(activeEditor.RequestReportId > 0,
                    If(activeEditor.RequestEditable, "تعديل نتيجة محفوظة؛ احفظ لتثبيتها.",
                        If(selected.Approved, "النتيجة مصادق عليها. للتعديل اكتب فوق النتيجة ثم «حفظ وطباعة».",
                            "النتيجة محفوظة؛ علّم «مصادقة» لطباعتها، وللتعديل اكتب فوق النتيجة ثم احفظ.")),
                    "أدخل النتيجة؛ التحاليل الأخرى تبقى في القائمة حتى تحفظ الطلب.")), False)
            ' SetStatus always applies the success or error style, so a warning has to be
            ' re-applied afterwards to keep it.
            If statusOverride.Length > 0 AndAlso statusWarning Then SilaLabChrome.SetGuidance(StatusLabel, StatusLabel.Text, LabGuidanceKind.Warning)
        End If
    End Sub

    ' Guidance from the open editor is shown in the request's status line.
    Private Sub EditorGuidanceChanged(message As String, isError As Boolean)
        SetStatus(message, isError)
    End Sub

    ''' <summary>
    ''' A started correction turns the locked saved result editable, so Correct turns off and both
    ''' save buttons turn on.
    ''' </summary>
    Private Sub EditorCorrectionStarted()
        BtnCorrect.Enabled = False
        BtnSave.Enabled = True
        BtnSavePrint.Enabled = True
    End Sub

    Private Function TestDisplayName(context As MedicalServiceContext) As String
        Dim displayName As String = Nothing
        ' A blank or missing custom name falls back to the context's ItemName.
        If displayNames.TryGetValue(context.MedicalServiceID, displayName) AndAlso
           Not String.IsNullOrWhiteSpace(displayName) Then Return displayName
        Return context.ItemName
    End Function

    Private Sub SetStatus(message As String, isError As Boolean)
        ' Only the error and success styles come from here; warnings are set by calling
        ' SetGuidance directly.
        SilaLabChrome.SetGuidance(StatusLabel, message, If(isError, LabGuidanceKind.Error, LabGuidanceKind.Success))
    End Sub

    ''' <summary>
    ''' Returns 0 when the user declines the out-of-range confirmation; nothing is written and
    ''' pending is kept. Otherwise it returns the first report id in the dictionary that
    ''' PublishRequest returns. First() throws if that dictionary is empty.
    ''' </summary>
    Private Function SaveRequest() As Long
        If groupedMode Then CaptureGroupedRows() Else CaptureActive()
        If pending.Count = 0 Then Throw New InvalidOperationException("أدخل نتيجة تحليل واحد على الأقل قبل الحفظ.")

        ' Collect only the services that hold a result, keeping the request order.
        Dim entries As New List(Of LabResultRequestEntry)
        ' Walking contexts instead of pending keeps entries in the request's order and skips tests
        ' with no draft.
        For Each item In contexts
            Dim draft As LabResultDraft = Nothing
            If pending.TryGetValue(item.MedicalServiceID, draft) Then
                entries.Add(New LabResultRequestEntry() With {.Context = item, .Draft = draft})
            End If
        Next
        ' Confirm values outside the reference range before anything is written; the
        ' request is not saved unless confirmed.
        If Not ConfirmOutOfRange(entries) Then Return 0
        ' Stage the request; the saved results await approval.
        Dim staged = LabResultService.PublishRequest(entries, CurrentUser)
        Dim savedReportId = staged.Values.First()
        Dim focusedId = If(activeContext Is Nothing, Guid.Empty, activeContext.MedicalServiceID)
        ' Pending is cleared only after PublishRequest succeeds, so a throw leaves every draft in
        ' place for another attempt.
        pending.Clear()
        If activeEditor IsNot Nothing Then
            EditorHost.Controls.Remove(activeEditor)
            activeEditor.Dispose()
            activeEditor = Nothing
        End If
        activeContext = Nothing
        ' Reloading the request context and rebuilding the services shows the new saved state, and
        ' the previously open test is focused again by id.
        RequestContext = MedicalServiceExecutionService.LoadContext(RequestContext.ConnectionString, RequestContext.MedicalServiceID, CurrentUser)
        LoadServices(focusedId)
        SetStatus("حُفظت نتائج " & staged.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) & " تحليل في الطلب؛ صادق عليها للطباعة.", False)
        Return savedReportId
    End Function

End Class
