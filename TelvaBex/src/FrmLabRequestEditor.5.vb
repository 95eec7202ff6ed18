' Handles the save, approve, print, attachment and close paths of the lab request editor, in both
' the grouped grid mode and the per-test list mode. Before a save, ConfirmOutOfRange previews
' out-of-range values, builds the prompt with OutOfRangeMessage and, if the user declines, moves
' focus to the first flagged field through FocusFlag. Printing first finds or produces a report
' id, then ReloadIfReportsChanged compares stored approvals with the shown ones and reloads if
' newer reports exist. These paths share groupedMode, activeEditor, activeContext, contexts,
' pending and RequestContext.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Globalization
Imports System.Runtime.InteropServices

Partial Public Class FrmLabRequestEditor
    Inherits XtraForm

    ' أوضاع العرض:
    '  - new-style (groupedMode=False): قائمة تحاليل يسار + لوحة نتيجة يمين (FrmLabResultEditor).
    '  - grouped-style (groupedMode=True): جدول واحد بصفوف مجمّعة لكل تحليل.

    Friend Function ConfirmOutOfRange(entries As IList(Of LabResultRequestEntry)) As Boolean
        Dim flags As List(Of LabFlagPreview)
        ' If the preview itself fails, only the exception type name is traced and True is
        ' returned, so the save is not blocked.
        Try
            flags = LabResultService.PreviewFlags(entries, CurrentUser)
        Catch ex As Exception
            Trace.TraceWarning("Lab out-of-range preview: " & ex.GetType().Name)
            Return True
        End Try
        If flags.Count = 0 Then Return True
        ' Button2 (No) is the default, so pressing Enter does not save. The icon becomes Warning
        ' when any flag is critical; otherwise it is Question.
        If XtraMessageBox.Show(Me,
                               OutOfRangeMessage(flags, Function(id) TestDisplayNameOf(id), "هل تريد حفظ الطلب؟"),
                               "قيم خارج المدى المرجعي",
                               MessageBoxButtons.YesNo,
                               If(flags.Any(Function(item) item.IsCritical), MessageBoxIcon.Warning, MessageBoxIcon.Question),
                               MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Return True
        End If
        ' On refusal, the first flag in preview order gets focus, and False reports that the save
        ' should not go ahead.
        FocusFlag(flags(0))
        SetStatus("لم يُحفظ الطلب؛ راجع القيم الخارجة عن المدى ثم احفظ.", True)
        Return False
    End Function

    ''' <summary>
    ''' Shared and driven by a name lookup delegate, so the form instance is not needed. Each bullet
    ''' reads "name — label: value unit (range) flag", and the name, unit and range parts are
    ''' dropped when blank.
    ''' </summary>
    Friend Shared Function OutOfRangeMessage(flags As IList(Of LabFlagPreview), testName As Func(Of Guid, String), question As String) As String
        Dim lines As New List(Of String)
        For Each flag As LabFlagPreview In flags.Take(15)
            Dim name As String = testName(flag.MedicalServiceID)
            lines.Add("• " & If(String.IsNullOrWhiteSpace(name), "", name & " — ") &
                      flag.FieldLabel & ": " & flag.ValueText &
                      If(String.IsNullOrWhiteSpace(flag.UnitLabel), "", " " & flag.UnitLabel) &
                      If(String.IsNullOrWhiteSpace(flag.ExpectedText), "", "   (المدى: " & flag.ExpectedText.Trim() & ")") &
                      "   " & flag.FlagText)
        Next
        ' Only 15 bullets are listed. For example, 18 flags give 15 bullets plus one line counting
        ' the remaining 3.
        If flags.Count > 15 Then
            lines.Add("… و" & (flags.Count - 15).ToString(CultureInfo.CurrentCulture) & " قيمة أخرى.")
        End If
        ' The result is a header, the bullets, a blank line, and then the caller's question.
        Return "القيم التالية خارج المدى المرجعي:" & Environment.NewLine & String.Join(Environment.NewLine, lines) & Environment.NewLine & Environment.NewLine & question
    End Function

    ''' <summary>
    ''' A non-blank cached display name wins. Otherwise the ItemName of the first matching context
    ''' is used, and an empty string is returned when none matches. A Nothing contexts list is
    ''' treated as empty.
    ''' </summary>
    Private Function TestDisplayNameOf(serviceId As Guid) As String
        Dim name As String = Nothing
        If displayNames.TryGetValue(serviceId, name) AndAlso Not String.IsNullOrWhiteSpace(name) Then
            Return name
        End If
        Dim context As MedicalServiceContext = If(contexts, New List(Of MedicalServiceContext)).FirstOrDefault(Function(c) c.MedicalServiceID = serviceId)
        Return If(context Is Nothing, "", context.ItemName)
    End Function

    Private Sub FocusFlag(item As LabFlagPreview)
        Try
            If groupedMode Then
                ' Walks the visible rows, skipping group rows, and picks the first data row whose
                ' MedicalServiceID and ordinal FieldKey match. When no row matches, the focus is
                ' left unchanged.
                For i As Integer = 0 To GroupedView.RowCount - 1
                    Dim handle As Integer = GroupedView.GetVisibleRowHandle(i)
                    If Not GroupedView.IsGroupRow(handle) Then
                        Dim row As DataRow = GroupedView.GetDataRow(handle)
                        If row IsNot Nothing AndAlso DirectCast(row("MedicalServiceID"), Guid) = item.MedicalServiceID AndAlso
                           String.Equals(Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture), item.FieldKey, StringComparison.Ordinal) Then
                            GroupedView.FocusedRowHandle = handle
                            GroupedView.FocusedColumn = GColResult
                            GroupedGrid.Focus()
                            ' Opens the in-place editor on the result cell so the value can be
                            ' corrected immediately.
                            GroupedView.ShowEditor()
                            Exit For
                        End If
                    End If
                Next
            Else
                ' Per-test mode switches tests only when the open editor belongs to a different
                ' test than the flagged one.
                If activeContext Is Nothing OrElse activeContext.MedicalServiceID <> item.MedicalServiceID Then
                    SyncTestListSelection(item.MedicalServiceID)
                    Dim choice As ServiceChoice = TryCast(TestView.GetFocusedRow(), ServiceChoice)
                    ' If the flagged test still is not focused, the find filter is probably hiding
                    ' it. The filter is then cleared and the selection tried again.
                    If choice Is Nothing OrElse choice.Context.MedicalServiceID <> item.MedicalServiceID Then
                        ' changing is set around the filter change and reset in Finally, so it
                        ' cannot stay True if ApplyFindFilter throws.
                        changing = True
                        Try
                            TestView.ApplyFindFilter(String.Empty)
                        Finally
                            changing = False
                        End Try
                        SyncTestListSelection(item.MedicalServiceID)
                    End If
                    OpenSelected()
                End If
                ' The field is focused only if the open editor now belongs to the flagged test,
                ' which guards against a failed switch.
                If activeEditor IsNot Nothing AndAlso activeContext IsNot Nothing AndAlso activeContext.MedicalServiceID = item.MedicalServiceID Then
                    activeEditor.FocusField(item.FieldKey)
                End If
            End If
        Catch ex As Exception
            ' Focus failures are only traced, so a failure here never masks the refusal result.
            Trace.TraceWarning("Lab focus out-of-range value: " & ex.GetType().Name)
        End Try
    End Sub

    Private Sub SaveClicked(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            ' The returned report id is not needed here; failures are shown both in the status bar
            ' and in the error details dialog.
            SaveRequest()
        Catch ex As Exception
            SetStatus("تعذر حفظ الطلب: " & ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabRequestEditor.SaveClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub SavePrintClicked(sender As Object, e As EventArgs) Handles BtnSavePrint.Click
        Try
            Dim reportId As Long = SaveAndApprove()
            ' A non-positive id means nothing was saved or approved, so nothing is previewed.
            If reportId <= 0 Then Return
            LabResultPrinting.PreviewGrouped(RequestContext.ConnectionString, reportId, CurrentUser, Me)
            ' Printing can produce newer reports, so the screen is reloaded if any approval now
            ' points elsewhere.
            ReloadIfReportsChanged()
        Catch ex As Exception
            SetStatus("تعذر حفظ الطلب أو طباعته: " & ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabRequestEditor.SavePrintClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Saves first and approves only when the save returned a positive report id; a non-positive id
    ''' is returned unchanged. The status uses Item1 of the approval result as the count of approved
    ''' tests and is marked as an error when archiveFailed is set.
    ''' </summary>
    Friend Function SaveAndApprove() As Long
        Dim reportId As Long = SaveRequest()
        If reportId <= 0 Then Return reportId
        Dim approved As Tuple(Of Integer, Integer) = LabResultService.ApproveRequest(RequestContext, CurrentUser)
        ' Approval state is refreshed before archiving so that ArchiveIfComplete works on the
        ' updated state.
        RefreshApproval()
        Dim archiveNote As String = ArchiveIfComplete()
        SetStatus("حُفظ الطلب وصودق على " & approved.Item1.ToString(CultureInfo.CurrentCulture) & " تحليل باسمك." & If(archiveNote.Length > 0, " " & archiveNote, ""), archiveFailed)
        Return reportId
    End Function

    Private Sub PrintClicked(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            Dim reportId As Long = 0
            ' The first context in list order with a positive current report id supplies the
            ' report to print.
            For Each context As MedicalServiceContext In contexts
                reportId = LabResultService.ReadCurrentReportId(context, CurrentUser)
                If reportId > 0 Then Exit For
            Next
            If reportId <= 0 Then
                ' Throwing sends the "nothing saved" case through the same status message as any
                ' other print failure.
                Throw New InvalidOperationException("لا توجد نتيجة محفوظة للطباعة.")
            End If
            LabResultPrinting.PreviewGrouped(RequestContext.ConnectionString, reportId, CurrentUser, Me)
            ReloadIfReportsChanged()
        Catch ex As Exception
            SetStatus("تعذرت الطباعة: " & ex.Message, True)
        End Try
    End Sub

    Friend Sub ReloadIfReportsChanged()
        Try
            If RequestContext Is Nothing Then Return
            Dim approvals As Dictionary(Of Guid, LabApprovalInfo) = LabResultService.ReadApprovalStates(RequestContext, CurrentUser)
            Dim changed As Integer = 0
            ' A test counts as changed only when both the shown and the stored report ids are
            ' positive and differ. For example, shown 10 and stored 12 counts, while shown 0 (no
            ' approval) never counts.
            For Each choice As ServiceChoice In Choices()
                Dim info As LabApprovalInfo = Nothing
                If approvals.TryGetValue(choice.Context.MedicalServiceID, info) AndAlso info IsNot Nothing Then
                    Dim shownReportId As Long = If(choice.Approval Is Nothing, 0L, choice.Approval.ReportID)
                    If shownReportId > 0 AndAlso info.ReportID > 0 AndAlso info.ReportID <> shownReportId Then
                        changed += 1
                    End If
                End If
            Next
            If changed = 0 Then Return
            ' Reloads only when something changed, and keeps unsaved drafts. Errors in this path
            ' are traced, not shown.
            ReloadKeepingDrafts()
            SetStatus("حُدّثت الشاشة: " & changed.ToString(CultureInfo.CurrentCulture) & " من التحاليل لها نسخة أحدث.", False)
        Catch ex As Exception
            Trace.TraceWarning("Lab reload after print: " & ex.GetType().Name)
        End Try
    End Sub

    Private Sub CorrectClicked(sender As Object, e As EventArgs) Handles BtnCorrect.Click
        Try
            If groupedMode Then
                Dim test As LabRequestTestEntry = FocusedGroupedTest()
                If test Is Nothing Then Return
                Dim row As DataRow = GroupedView.GetFocusedDataRow()
                ' With no focused data row, an empty field key is passed.
                Dim fieldKey As String = If(row Is Nothing, String.Empty, Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture))
                ' The editor is shown only when BeginDirectCorrection returns True.
                If BeginDirectCorrection(test.Context.MedicalServiceID, fieldKey, GColResult) Then
                    GroupedView.ShowEditor()
                End If
                Return
            End If
            If activeEditor IsNot Nothing Then
                ' In per-test mode the correction is delegated to the open result editor; if no
                ' editor is open, nothing happens.
                activeEditor.BeginRequestCorrection()
            End If
        Catch ex As Exception
            SetStatus("تعذر بدء التعديل: " & ex.Message, True)
        End Try
    End Sub

    Private Sub FilesClicked(sender As Object, e As EventArgs) Handles BtnFiles.Click
        Try
            Dim selected As MedicalServiceContext = Nothing
            If groupedMode Then
                Dim test As LabRequestTestEntry = FocusedGroupedTest()
                If test IsNot Nothing Then selected = test.Context
            Else
                Dim choice As ServiceChoice = TryCast(TestView.GetFocusedRow(), ServiceChoice)
                If choice IsNot Nothing Then selected = choice.Context
            End If
            If selected Is Nothing Then
                Throw New InvalidOperationException("اختر التحليل أولًا.")
            End If
            ' Unsaved edits are captured before the dialog because the active editor is disposed
            ' and the services are reloaded afterwards.
            If groupedMode Then
                CaptureGroupedRows()
            Else
                CaptureActive()
            End If
            Dim loaded As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(selected.ConnectionString, selected.MedicalServiceID, CurrentUser)
            Using scanner As New FrmScanner()
                ' The scanner opens read-only when the freshly loaded context is archive
                ' read-only.
                scanner.ConfigureService(loaded, loaded.IsArchiveReadOnly)
                scanner.ShowDialog(Me)
            End Using
            ' The editor is removed from its host before Dispose, and activeContext is cleared so
            ' that the reload does not reuse a stale editor.
            If activeEditor IsNot Nothing Then
                EditorHost.Controls.Remove(activeEditor)
                activeEditor.Dispose()
                activeEditor = Nothing
            End If
            activeContext = Nothing
            RequestContext = MedicalServiceExecutionService.LoadContext(RequestContext.ConnectionString, RequestContext.MedicalServiceID, CurrentUser)
            LoadServices(loaded.MedicalServiceID)
            ' The context is loaded again after LoadServices so that the attachment count reflects
            ' the files changed in the dialog.
            Dim reloaded As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(loaded.ConnectionString, loaded.MedicalServiceID, CurrentUser)
            Dim fileCount As Integer = MedicalServiceExecutionService.ReadAttachmentCount(reloaded, CurrentUser)
            SetStatus("ملفات «" & TestDisplayName(reloaded) & "»: " & fileCount.ToString(CultureInfo.CurrentCulture) & ". النتيجة المحفوظة لم تتغير.", False)
        Catch ex As Exception
            SetStatus("تعذر فتح ملفات التحليل: " & ex.Message, True)
        End Try
    End Sub

    Private Sub RequestClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Dirty grouped rows are captured first so that pending includes them in the check below.
        If groupedMode AndAlso groupedDirty Then
            CaptureGroupedRows()
        End If
        ' AndAlso binds tighter than OrElse, so this prompts when pending is non-empty or when an
        ' open editor is dirty. Any answer other than Yes cancels the close.
        If pending.Count <> 0 OrElse activeEditor IsNot Nothing AndAlso activeEditor.RequestDirty Then
            If XtraMessageBox.Show(Me, "توجد نتائج لم تُحفظ. هل تريد إغلاق الطلب؟", "المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
