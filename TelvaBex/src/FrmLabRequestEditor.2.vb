' Drives a grouped result-entry grid for one lab request: it loads test entries and their field
' rows, merges drafts read from the lab device service, binds the grid and steers keyboard entry
' through the editable result cells. The `pending` dictionary, keyed by medical service id, is the
' shared state. LoadGroupedRows turns it into rows, CaptureGroupedRows writes grid edits back into
' it, and BeginDirectCorrection seeds it with a correction draft and then reloads. The
' groupedBinding flag stays set while rows are rebound so that handlers reacting to focus or cell
' changes ignore the rebind. The grid event handlers pick an editor for each field kind, block
' edits on locked rows, fill combo lists and tint flagged results.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor
Partial Public Class FrmLabRequestEditor
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds rows from contexts plus pending drafts, then looks for device drafts for two kinds of
    ''' test: unsaved editable tests with no typed values, and saved, locked tests whose approval
    ''' state still accepts device values. A device draft is stored in `pending`, so the entry set
    ''' is loaded a second time to show it. The status text and its guidance colour are then derived
    ''' from what was found.
    ''' </summary>
    Private Sub LoadGroupedRows()
        Dim hasDeviceDraft As Boolean = False
        Dim deviceBarcodes As New List(Of String)
        Dim unlinkedCodes As New List(Of String)
        Dim deviceNotes As New List(Of String)
        Dim deviceSamples As Boolean = False
        Dim savedRowDevice As Boolean = False
        ' The previous flag value is restored in Finally rather than reset to False, because
        ' BeginDirectCorrection calls this method and may already be inside a bind.
        Dim prevBinding As Boolean = groupedBinding
        groupedBinding = True
        Try
            entrySet = LabRequestEntryLoader.Load(contexts, pending, CurrentUser, displayNames)
            For Each test As LabRequestTestEntry In entrySet.Tests
                Dim serviceId As Guid = test.Context.MedicalServiceID
                ' A test that already has a pending draft keeps it, and a device draft never
                ' replaces it.
                If pending.ContainsKey(serviceId) Then Continue For
                ' This is the setup case: the test is editable, has no saved report and has no
                ' value typed in any of its rows.
                Dim canTakeSetupDeviceRow As Boolean =
                    test.Editable AndAlso test.ReportId = 0 _
                    AndAlso Not LabRequestEntryLoader.HasValues(entrySet.Rows, serviceId)
                ' This is the saved case, and it only applies when the setup case does not. The
                ' choice lookup may return Nothing, and SavedChoiceTakesDeviceValues then returns
                ' False.
                Dim canTakeSavedDeviceRow As Boolean =
                    Not canTakeSetupDeviceRow AndAlso test.ReportId > 0 AndAlso Not test.Editable _
                    AndAlso SavedChoiceTakesDeviceValues(
                        Choices.FirstOrDefault(Function(x) x.Context.MedicalServiceID = serviceId))
                If canTakeSetupDeviceRow OrElse canTakeSavedDeviceRow Then
                    ' A failure while reading or applying one test's device draft is swallowed, so
                    ' the remaining tests still load.
                    Try
                        Dim devicePending As LabDevicePendingDraft =
                            LabDeviceIngestService.ReadPendingDraft(test.Context, CurrentUser)
                        ' The draft's ForSavedResult flag must match the case that applied. A
                        ' draft prepared for a saved result is therefore never put onto a new
                        ' entry, and the reverse holds too.
                        If devicePending IsNot Nothing AndAlso devicePending.Draft IsNot Nothing _
                                AndAlso devicePending.ForSavedResult = canTakeSavedDeviceRow Then
                            pending(serviceId) = devicePending.Draft
                            ' deviceDraftIds marks drafts that came from the device.
                            ' BeginDirectCorrection removes the mark when it replaces such a draft
                            ' with a correction draft.
                            deviceDraftIds.Add(serviceId)
                            hasDeviceDraft = True
                            If canTakeSavedDeviceRow Then
                                savedRowDevice = True
                            Else
                                deviceSamples = True
                            End If
                            ' Sample ids are kept only when non-empty and are listed once. For
                            ' example, three tests read from the same sample add its id a single
                            ' time.
                            If devicePending.DeviceSampleId.Length > 0 _
                                    AndAlso Not deviceBarcodes.Contains(devicePending.DeviceSampleId) Then
                                deviceBarcodes.Add(devicePending.DeviceSampleId)
                            End If
                            If devicePending.NeedsLink Then
                                unlinkedCodes.Add($"{TestDisplayName(test.Context)} على الأنبوب {devicePending.SpecimenCode}")
                            End If
                            ' Notes are trimmed before the duplicate check, so two notes that
                            ' differ only in surrounding spaces count as one.
                            Dim deviceNote As String = FrmLabResultEditor.DeviceNotesText(devicePending).Trim()
                            If deviceNote.Length > 0 AndAlso Not deviceNotes.Contains(deviceNote) Then
                                deviceNotes.Add(deviceNote)
                            End If
                        End If
                    Catch
                    End Try
                End If
            Next
            ' The second load runs only when a device draft was added to `pending`. Otherwise the
            ' first result is already current.
            If hasDeviceDraft Then entrySet = LabRequestEntryLoader.Load(contexts, pending, CurrentUser, displayNames)
            ' contexts is replaced by the loaded tests' contexts in their loaded order, so later
            ' reloads start from this list.
            contexts = entrySet.Tests.Select(Function(test) test.Context).ToList()
            GroupedGrid.DataSource = entrySet.Rows
            GroupedView.ExpandAllGroups()
            groupedDirty = False
            ' The cache and the remembered service id are reset after every rebind, so nothing
            ' from the previous row set is reused.
            previousCache.Clear()
            previousServiceId = Guid.Empty
        Finally
            groupedBinding = prevBinding
        End Try
        ' canSave depends only on editable tests. The save buttons are also enabled whenever
        ' drafts are pending, even if no test is currently editable.
        Dim canSave As Boolean = entrySet.Tests.Any(Function(test) test.Editable)
        BtnSave.Enabled = canSave OrElse pending.Count > 0
        BtnSavePrint.Enabled = BtnSave.Enabled
        UpdateApprovalButtons()
        UpdateGroupedCorrectButton()
        Dim loadMessage As String = String.Empty
        ' The message is assembled in parts. The device part appears only for setup-case drafts,
        ' and it adds the sample list and the tubes still to be linked when those lists are
        ' non-empty. The saved-row note follows, preceded by a space only if text already exists.
        If deviceSamples Then
            loadMessage = "حُمّلت قيم من جهاز التحاليل كمسودة" &
                (If(deviceBarcodes.Count > 0, " لرقم العينة " & String.Join("، ", deviceBarcodes), "")) &
                "؛ راجعها في الجدول ثم احفظ الطلب." &
                (If(unlinkedCodes.Count > 0, " وصلت قيم " & String.Join("، ", unlinkedCodes) & "؛ ستُربط به عند الحفظ.", ""))
        End If
        If savedRowDevice Then
            loadMessage &= (If(loadMessage.Length > 0, " ", "")) & SavedDeviceValueNote
        End If
        ' Device notes are appended only when some device message already exists, so notes alone
        ' never replace the default instructions.
        If loadMessage.Length > 0 AndAlso deviceNotes.Count > 0 Then
            loadMessage &= " " & String.Join(" ", deviceNotes)
        End If
        ' When nothing can be saved, the saved-request hint is shown and any device message is
        ' dropped. Otherwise the device message is shown, or the default entry instructions if it
        ' is empty.
        SetStatus(If(canSave, If(loadMessage.Length > 0, loadMessage, "أدخل النتائج في الجدول؛ Enter أو ↓ ينتقل إلى الحقل التالي ثم إلى التحليل الذي بعده (و↓ في خانة الاختيار يفتح قائمتها)، واحفظ الطلب في النهاية."), SavedRequestHint()), False)
        ' Drafts on saved results and drafts that carry device notes get warning guidance. Drafts
        ' without either get success guidance.
        If canSave AndAlso hasDeviceDraft Then
            If savedRowDevice OrElse deviceNotes.Count > 0 Then
                SilaLabChrome.SetGuidance(StatusLabel, StatusLabel.Text, LabGuidanceKind.Warning)
            Else
                SilaLabChrome.SetGuidance(StatusLabel, StatusLabel.Text, LabGuidanceKind.Success)
            End If
        End If
        ' After loading, focus jumps to the first editable result cell, but only when the grouped
        ' host is visible.
        If GroupedHost.Visible Then MoveToNextResultCell(forward:=True, fromStart:=True)
    End Sub
    ''' <summary>
    ''' Allows device values onto a saved report only if all of these hold: it has pending lines, it
    ''' is not approved, none of its lines are approved, its status is "Completed", and the user
    ''' holds both the "Document" and the "Complete" permission for the context's EiadaNo. A Nothing
    ''' choice or approval yields False.
    ''' </summary>
    Private Function SavedChoiceTakesDeviceValues(choice As ServiceChoice) As Boolean
        Return choice IsNot Nothing AndAlso choice.Approval IsNot Nothing _
            AndAlso choice.Approval.ReportID > 0 AndAlso choice.Approval.HasPending _
            AndAlso Not choice.Approval.Approved AndAlso choice.Approval.ApprovedLineCount = 0 _
            AndAlso choice.Context.Status = "Completed" _
            AndAlso MedicalServicePermissions.IsAllowed("Document", CurrentUser, choice.Context.EiadaNo) _
            AndAlso MedicalServicePermissions.IsAllowed("Complete", CurrentUser, choice.Context.EiadaNo)
    End Function
    ''' <summary>
    ''' Commits the open editor and the current row first, so the last keystroke reaches the
    ''' DataTable. For each editable test, the draft is rebuilt from its rows, or removed when every
    ''' field is empty, so clearing a test discards its draft. Drafts of locked tests are left
    ''' untouched.
    ''' </summary>
    Friend Sub CaptureGroupedRows()
        If entrySet Is Nothing OrElse entrySet.Rows Is Nothing Then Return
        GroupedView.CloseEditor()
        CType(GroupedView, ColumnView).UpdateCurrentRow()
        For Each test As LabRequestTestEntry In entrySet.Tests
            If Not test.Editable Then Continue For
            If LabRequestEntryLoader.HasValues(entrySet.Rows, test.Context.MedicalServiceID) Then
                pending(test.Context.MedicalServiceID) = LabRequestEntryLoader.BuildDraft(entrySet.Rows, test)
            Else
                pending.Remove(test.Context.MedicalServiceID)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps a grid row handle to its test through the row's MedicalServiceID. Negative handles,
    ''' such as group rows, return Nothing.
    ''' </summary>
    Private Function GroupedTestOf(handle As Integer) As LabRequestTestEntry
        If entrySet Is Nothing OrElse handle < 0 Then Return Nothing
        Dim row As DataRow = CType(GroupedView, ColumnView).GetDataRow(handle)
        If row Is Nothing Then Return Nothing
        Dim serviceId As Guid = CType(row("MedicalServiceID"), Guid)
        Return entrySet.Tests.FirstOrDefault(Function(test) test.Context.MedicalServiceID = serviceId)
    End Function
    Private Function FocusedGroupedTest() As LabRequestTestEntry
        Dim handle As Integer = CType(GroupedView, ColumnView).FocusedRowHandle
        ' A focused group row resolves to its first child row, so focus on a group header still
        ' finds that group's test.
        If GroupedView.IsGroupRow(handle) Then handle = GroupedView.GetChildRowHandle(handle, 0)
        Return GroupedTestOf(handle)
    End Function
    ''' <summary>
    ''' Walks visible rows forward or backward from the focused row, skipping group rows and rows
    ''' whose RowEditable is False, then focuses the result column and opens its editor. It returns
    ''' False and leaves focus as it was when no editable row is found or after 10000 steps. For
    ''' example, visible rows [group, locked, editable] with fromStart set take three passes and
    ''' land on the third row.
    ''' </summary>
    Friend Function MoveToNextResultCell(forward As Boolean, Optional fromStart As Boolean = False) As Boolean
        If entrySet Is Nothing Then Return False
        GroupedView.CloseEditor()
        CType(GroupedView, ColumnView).UpdateCurrentRow()
        Dim handle As Integer = If(fromStart, Integer.MinValue, CType(GroupedView, ColumnView).FocusedRowHandle)
        Dim safety As Integer = 0
        Do
            ' On the first pass with fromStart, the first visible row itself is the candidate, not
            ' the row after it.
            If fromStart AndAlso safety = 0 Then
                handle = If(GroupedView.RowCount > 0, GroupedView.GetVisibleRowHandle(0), Integer.MinValue)
            Else
                handle = If(forward, GroupedView.GetNextVisibleRow(handle), CType(GroupedView, ColumnView).GetPrevVisibleRow(handle))
            End If
            safety += 1
            ' Integer.MinValue is the grid's invalid row handle, returned when stepping runs past
            ' either end of the rows.
            If handle = Integer.MinValue OrElse safety > 10000 Then Return False
            If GroupedView.IsGroupRow(handle) Then Continue Do
            Dim candidate As DataRow = CType(GroupedView, ColumnView).GetDataRow(handle)
            If candidate IsNot Nothing AndAlso CBool(candidate("RowEditable")) Then Exit Do
        Loop
        CType(GroupedView, ColumnView).FocusedRowHandle = handle
        CType(GroupedView, ColumnView).FocusedColumn = GColResult
        GroupedView.ShowEditor()
        Return True
    End Function
    ''' <summary>
    ''' Only in grouped mode: F2 with no open editor starts a direct correction and opens the editor
    ''' only if focus landed back on the same cell. Enter, Down and Up follow ChoiceKeyAction.
    ''' </summary>
    Private Sub GroupedKey(sender As Object, e As KeyEventArgs) Handles GroupedGrid.ProcessGridKey
        If Not groupedMode Then Return
        Dim direct As Boolean
        If e.KeyCode = Keys.F2 AndAlso e.Modifiers = Keys.None AndAlso GroupedView.ActiveEditor Is Nothing Then
            If BeginDirectCorrectionAtFocus(direct) Then
                If direct Then GroupedView.ShowEditor()
                e.Handled = True
                Return
            End If
        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
            Dim combo As ComboBoxEdit = TryCast(GroupedView.ActiveEditor, ComboBoxEdit)
            Select Case ChoiceKeyAction(e.KeyCode, e.Alt, combo IsNot Nothing, combo IsNot Nothing AndAlso combo.IsPopupOpen)
                Case "list"
                    Return
                Case "open"
                    combo.ShowPopup()
                    e.Handled = True
                    Return
                Case Else
                    ' Up moves backward, while Enter and Down move forward. When no further
                    ' editable row exists, the key stays unhandled and the grid's own handling
                    ' applies.
                    If MoveToNextResultCell(forward:=(e.KeyCode <> Keys.Up)) Then e.Handled = True
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The order of the checks sets priority. An open combo popup, or Alt, leaves the key to the
    ''' list. Down on a closed choice combo opens it. Anything else moves. For example, Down on a
    ''' closed combo gives "open", and Enter on the same combo gives "move".
    ''' </summary>
    Friend Shared Function ChoiceKeyAction(key As Keys, alt As Boolean, isChoice As Boolean, popupOpen As Boolean) As String
        If isChoice AndAlso popupOpen Then Return "list"
        If alt Then Return "list"
        If isChoice AndAlso key = Keys.Down Then Return "open"
        Return "move"
    End Function
    ''' <summary>
    ''' In the approval column, a line whose LineApproved is null gets the plain text editor. Result
    ''' cells get an editor by FieldKind, and any kind not listed, including "Numeric", uses the
    ''' text editor.
    ''' </summary>
    Private Sub GroupedCellEdit(sender As Object, e As CustomRowCellEditEventArgs) Handles GroupedView.CustomRowCellEdit
        If e.RowHandle < 0 Then Return
        If e.Column Is GColApprove Then
            Dim lineRow As DataRow = CType(GroupedView, ColumnView).GetDataRow(e.RowHandle)
            If lineRow IsNot Nothing AndAlso lineRow.IsNull("LineApproved") Then e.RepositoryItem = GRepoText
        ElseIf e.Column Is GColResult Then
            Dim row As DataRow = CType(GroupedView, ColumnView).GetDataRow(e.RowHandle)
            If row Is Nothing Then Return
            Select Case Convert.ToString(row("FieldKind"), System.Globalization.CultureInfo.InvariantCulture)
                Case "Qualitative" : e.RepositoryItem = GRepoQualitative
                Case "Narrative" : e.RepositoryItem = GRepoMemo
                Case "DateText" : e.RepositoryItem = GRepoDate
                Case Else : e.RepositoryItem = GRepoText
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Locked rows refuse every editor. The unit cell opens only for "Numeric" fields, and every
    ''' column other than result and unit stays read-only.
    ''' </summary>
    Private Sub GroupedShowingEditor(sender As Object, e As ComponentModel.CancelEventArgs) Handles GroupedView.ShowingEditor
        Dim row As DataRow = CType(GroupedView, ColumnView).GetFocusedDataRow()
        If row Is Nothing OrElse Not CBool(row("RowEditable")) Then
            e.Cancel = True
        ElseIf CType(GroupedView, ColumnView).FocusedColumn Is GColUnit Then
            e.Cancel = Convert.ToString(row("FieldKind"), System.Globalization.CultureInfo.InvariantCulture) <> "Numeric"
        ElseIf CType(GroupedView, ColumnView).FocusedColumn IsNot GColResult Then
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Applies the same permission and status rules as SavedChoiceTakesDeviceValues to a loaded
    ''' entry: it needs a saved report, a locked entry, a template and a context.
    ''' </summary>
    Private Function CanCorrectDirectly(test As LabRequestTestEntry) As Boolean
        Return test IsNot Nothing AndAlso test.ReportId > 0 AndAlso Not test.Editable _
            AndAlso test.Template IsNot Nothing AndAlso test.Context IsNot Nothing _
            AndAlso test.Context.Status = "Completed" _
            AndAlso MedicalServicePermissions.IsAllowed("Document", CurrentUser, test.Context.EiadaNo) _
            AndAlso MedicalServicePermissions.IsAllowed("Complete", CurrentUser, test.Context.EiadaNo)
    End Function
    ''' <summary>
    ''' Captures current grid edits first so they survive the reload. It then replaces the test's
    ''' draft with a correction draft built from the saved report and the template read for editing,
    ''' and reloads. If the test is still not editable afterwards, the draft is removed, the grid is
    ''' reloaded again and False is returned.
    ''' </summary>
    Friend Function BeginDirectCorrection(serviceId As Guid, fieldKey As String, column As GridColumn) As Boolean
        If Not groupedMode OrElse entrySet Is Nothing Then Return False
        Dim test As LabRequestTestEntry = entrySet.Tests.FirstOrDefault(Function(item) item.Context.MedicalServiceID = serviceId)
        If Not CanCorrectDirectly(test) Then Return False
        CaptureGroupedRows()
        pending(serviceId) = FrmLabResultEditor.CorrectionDraft(test.Context, test.ReportId, LabResultService.ReadTemplateForEdit(test.Context, CurrentUser), CurrentUser)
        ' Replacing the draft means it no longer came from the device, so the device mark is
        ' dropped.
        deviceDraftIds.Remove(serviceId)
        LoadGroupedRows()
        Dim source As LabRequestTestEntry = entrySet.Tests.FirstOrDefault(Function(item) item.Context.MedicalServiceID = serviceId)
        If source Is Nothing OrElse Not source.Editable Then
            pending.Remove(serviceId)
            LoadGroupedRows()
            Return False
        End If
        ' The reload may already have opened an editor on the first editable cell. Closing it
        ' before refocusing keeps that editor off the wrong row.
        GroupedView.CloseEditor()
        FocusGroupedLine(serviceId, fieldKey, column)
        BtnSave.Enabled = True
        BtnSavePrint.Enabled = True
        SetStatus("تعديل نتيجة محفوظة؛ احفظ لتثبيتها.", False)
        Return True
    End Function
    ''' <summary>
    ''' Starts a correction only from the result or unit column of a locked row whose LineReportID
    ''' is positive, and never during a bind. Exceptions are reported in the status bar as False.
    ''' lineFocused tells the caller whether focus, after the reload, sits on the same service,
    ''' field key and column, so an editor opened there edits the intended cell.
    ''' </summary>
    Private Function BeginDirectCorrectionAtFocus(ByRef lineFocused As Boolean) As Boolean
        lineFocused = False
        If groupedBinding OrElse entrySet Is Nothing Then Return False
        Dim column As GridColumn = GroupedView.FocusedColumn
        If column IsNot GColResult AndAlso column IsNot GColUnit Then Return False
        Dim row As DataRow = GroupedView.GetFocusedDataRow()
        If row Is Nothing OrElse CBool(row("RowEditable")) _
                OrElse Convert.ToInt64(row("LineReportID"), System.Globalization.CultureInfo.InvariantCulture) <= 0 Then Return False
        Dim serviceId As Guid = CType(row("MedicalServiceID"), Guid)
        Dim fieldKey As String = Convert.ToString(row("FieldKey"), System.Globalization.CultureInfo.InvariantCulture)
        Try
            If Not BeginDirectCorrection(serviceId, fieldKey, column) Then Return False
        Catch ex As Exception
            SetStatus("تعذر بدء تعديل النتيجة: " & ex.Message, True)
            Return False
        End Try
        Dim focusedDirect As DataRow = GroupedView.GetFocusedDataRow()
        lineFocused = focusedDirect IsNot Nothing AndAlso CType(focusedDirect("MedicalServiceID"), Guid) = serviceId _
            AndAlso String.Equals(Convert.ToString(focusedDirect("FieldKey"), System.Globalization.CultureInfo.InvariantCulture), fieldKey, StringComparison.Ordinal) _
            AndAlso GroupedView.FocusedColumn Is column
        Return True
    End Function
    ''' <summary>
    ''' Typing a direct-edit character on a locked saved line starts a correction. The key press is
    ''' passed into the new editor only when the same cell was refocused, with ShowEditor as a
    ''' fallback if that throws. The key counts as handled whenever a correction started.
    ''' </summary>
    Private Sub GroupedDirectKeyPress(sender As Object, e As KeyPressEventArgs) Handles GroupedView.KeyPress
        Dim writable As Boolean
        If Not groupedMode OrElse GroupedView.ActiveEditor IsNot Nothing _
                OrElse Not FrmLabResultEditor.IsDirectEditKey(e.KeyChar) _
                OrElse Not BeginDirectCorrectionAtFocus(writable) Then Return
        If writable Then
            Try
                GroupedView.ShowEditorByKeyPress(e)
            Catch ex As Exception
                Trace.TraceWarning("Lab direct edit key: " & ex.GetType().Name)
                GroupedView.ShowEditor()
            End Try
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Scans visible data rows of the service. An ordinal FieldKey match focuses the given column
    ''' and returns True. Otherwise the service's first row is focused in the result column and
    ''' False is returned, and focus stays unchanged when the service has no rows.
    ''' </summary>
    Private Function FocusGroupedLine(serviceId As Guid, fieldKey As String, column As GridColumn) As Boolean
        Dim first As Integer = Integer.MinValue
        For i As Integer = 0 To GroupedView.RowCount - 1
            Dim handle As Integer = GroupedView.GetVisibleRowHandle(i)
            If GroupedView.IsGroupRow(handle) Then Continue For
            Dim row As DataRow = CType(GroupedView, ColumnView).GetDataRow(handle)
            If row Is Nothing OrElse CType(row("MedicalServiceID"), Guid) <> serviceId Then Continue For
            If first = Integer.MinValue Then first = handle
            If String.Equals(Convert.ToString(row("FieldKey"), System.Globalization.CultureInfo.InvariantCulture), fieldKey, StringComparison.Ordinal) Then
                CType(GroupedView, ColumnView).FocusedRowHandle = handle
                CType(GroupedView, ColumnView).FocusedColumn = column
                Return True
            End If
        Next
        If first <> Integer.MinValue Then
            CType(GroupedView, ColumnView).FocusedRowHandle = first
            CType(GroupedView, ColumnView).FocusedColumn = GColResult
        End If
        Return False
    End Function
    ''' <summary>
    ''' The unit list is rebuilt from the focused row each time it opens, and stays empty when no
    ''' row is focused.
    ''' </summary>
    Private Sub GroupedUnitPopup(sender As Object, e As ComponentModel.CancelEventArgs) Handles GRepoUnit.QueryPopUp
        Dim row As DataRow = CType(GroupedView, ColumnView).GetFocusedDataRow()
        Dim unitChoices As List(Of String) = If(row Is Nothing, New List(Of String)(), FrmLabResultEditor.UnitChoices(row))
        Dim combo As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If combo IsNot Nothing Then FrmLabResultEditor.FillChoices(combo.Properties.Items, unitChoices)
    End Sub
    ''' <summary>
    ''' Applies mixed-text layout to result, unit and expected editors using the cell's current
    ''' text. A combo editor is then refilled: unit choices for the unit column, or ConfigOptions
    ''' choices for a qualitative result.
    ''' </summary>
    Private Sub GroupedShownEditor(sender As Object, e As EventArgs) Handles GroupedView.ShownEditor
        Dim combo As ComboBoxEdit = TryCast(CType(GroupedView, ColumnView).ActiveEditor, ComboBoxEdit)
        Dim row As DataRow = CType(GroupedView, ColumnView).GetFocusedDataRow()
        If row IsNot Nothing Then
            If CType(GroupedView, ColumnView).FocusedColumn Is GColResult _
                    OrElse CType(GroupedView, ColumnView).FocusedColumn Is GColUnit _
                    OrElse CType(GroupedView, ColumnView).FocusedColumn Is GColExpected Then
                Dim activeEditor As BaseEdit = CType(GroupedView, ColumnView).ActiveEditor
                If activeEditor IsNot Nothing Then
                    SilaLabChrome.ApplyMixedTextEditor(activeEditor, GroupedCellText(row, CType(GroupedView, ColumnView).FocusedColumn))
                End If
            End If
            If combo Is Nothing Then Return
            If CType(GroupedView, ColumnView).FocusedColumn Is GColUnit Then
                FrmLabResultEditor.FillChoices(combo.Properties.Items, FrmLabResultEditor.UnitChoices(row))
            ElseIf CType(GroupedView, ColumnView).FocusedColumn Is GColResult AndAlso Convert.ToString(row("FieldKind"), System.Globalization.CultureInfo.InvariantCulture) = "Qualitative" Then
                FrmLabResultEditor.FillChoices(combo.Properties.Items, LabResultTemplates.ChoiceOptions(Convert.ToString(row("ConfigOptions"), System.Globalization.CultureInfo.CurrentCulture), False))
            End If
        End If
    End Sub
    ''' <summary>
    ''' A user change of unit clears the reference override and recomputes the expected text for the
    ''' test's rows. An empty range afterwards means no high or low flag, and a status message says
    ''' so.
    ''' </summary>
    Private Sub GroupedUnitChanged(sender As Object, e As CellValueChangedEventArgs) Handles GroupedView.CellValueChanged
        If groupedBinding OrElse e.Column IsNot GColUnit OrElse entrySet Is Nothing Then Return
        Dim row As DataRow = CType(GroupedView, ColumnView).GetDataRow(e.RowHandle)
        Dim test As LabRequestTestEntry = GroupedTestOf(e.RowHandle)
        If row Is Nothing OrElse test Is Nothing Then Return
        row("ReferenceIsOverride") = False
        LabRequestEntryLoader.ApplyExpected(entrySet.Rows, test, CurrentUser)
        If Convert.ToString(row("ExpectedText"), System.Globalization.CultureInfo.CurrentCulture).Length = 0 Then
            SetStatus("الوحدة المعدّلة بلا مجال مرجعي مطابق؛ لن تظهر علامة مرتفع/منخفض لهذا الحقل.", False)
        End If
    End Sub
    ''' <summary>
    ''' Result, unit and expected cells get mixed-text layout. A result cell is tinted with the
    ''' warning colour and drawn bold when FlagFromExpected returns any non-empty flag for its value
    ''' and expected text.
    ''' </summary>
    Private Sub GroupedCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GroupedView.RowCellStyle
        If e.RowHandle < 0 Then Return
        Dim row As DataRow = CType(GroupedView, ColumnView).GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        If e.Column Is GColResult OrElse e.Column Is GColUnit OrElse e.Column Is GColExpected Then
            SilaLabChrome.ApplyMixedTextCell(e.Appearance, GroupedCellText(row, e.Column))
        End If
        If e.Column Is GColResult _
                AndAlso LabResultService.FlagFromExpected(Convert.ToString(row("ValueText"), System.Globalization.CultureInfo.CurrentCulture), Convert.ToString(row("ExpectedText"), System.Globalization.CultureInfo.CurrentCulture)).Length <> 0 Then
            e.Appearance.BackColor = FrmLabWorklist.RowTint(VelratoWorkspaceThemeHelper.WarningColor)
            e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
            e.Appearance.Options.UseBackColor = True
            e.Appearance.Options.UseForeColor = True
            e.Appearance.FontStyleDelta = System.Drawing.FontStyle.Bold
            e.Appearance.Options.UseFont = True
        End If
    End Sub
    ''' <summary>
    ''' Maps the column to a row field: ValueText and UnitLabel map to themselves, and every other
    ''' column reads ExpectedText. A null value gives an empty string.
    ''' </summary>
    Private Shared Function GroupedCellText(row As DataRow, column As GridColumn) As String
        Dim key As String = If(column.FieldName = "ValueText", "ValueText", If(column.FieldName = "UnitLabel", "UnitLabel", "ExpectedText"))
        If Not row.IsNull(key) Then Return Convert.ToString(row(key), System.Globalization.CultureInfo.CurrentCulture)
        Return ""
    End Function
    ''' <summary>
    ''' Qualitative options are parsed from the focused row's ConfigOptions each time the list
    ''' opens, and stay empty when no row is focused.
    ''' </summary>
    Private Sub GroupedQualitativePopup(sender As Object, e As ComponentModel.CancelEventArgs) Handles GRepoQualitative.QueryPopUp
        Dim row As DataRow = CType(GroupedView, ColumnView).GetFocusedDataRow()
        Dim options As List(Of String) = If(row Is Nothing, New List(Of String)(), LabResultTemplates.ChoiceOptions(Convert.ToString(row("ConfigOptions"), System.Globalization.CultureInfo.CurrentCulture), False))
        Dim combo As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If combo IsNot Nothing Then FrmLabResultEditor.FillChoices(combo.Properties.Items, options)
    End Sub
End Class
