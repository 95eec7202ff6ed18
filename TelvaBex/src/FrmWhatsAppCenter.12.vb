' Maps WhatsApp log event and status codes to Arabic display text and drives the log paging
' buttons. It also cancels a running log load, runs actions on the UI thread, and adds outgoing
' messages to the queue. Log codes go through SafeLogText and then NormalizePresentationCode
' before matching, so an unknown code is shown as its trimmed, length-capped source. The enqueue
' button sends the single prepared preview, or hands off to EnqueueArchiveAsync when archive files
' exist. On its first confirmed run, EnqueueArchiveAsync locks the recipient and message, then
' queues each pending file on a worker thread, one file at a time.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraEditors

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Matching ignores case, underscores, hyphens and spaces, so "Session_Connected" normalizes to
    ''' "sessionconnected" and becomes "اتصال الجلسة". An unmatched value returns the trimmed text
    ''' capped at 160 characters.
    ''' </summary>
    Private Shared Function LogEventText(value As String) As String
        Dim sourceText = SafeLogText(value)
        Select Case NormalizePresentationCode(sourceText)
            Case "sessioncreated", "created" : Return "إنشاء الجلسة"
            Case "sessionupdated", "updated" : Return "تحديث الجلسة"
            Case "sessionconnected", "connected" : Return "اتصال الجلسة"
            Case "sessiondisconnected", "disconnected", "logout", "loggedout" : Return "فصل الجلسة"
            Case "qrgenerated", "qr" : Return "إنشاء رمز الربط"
            Case "messagesent" : Return "إرسال رسالة"
            Case "messagereceived" : Return "استلام رسالة"
            Case "messagefailed" : Return "فشل إرسال رسالة"
            Case Else : Return sourceText
        End Select
    End Function

    ''' <summary>
    ''' Status codes are matched the same way as events. For example, "ERROR" normalizes to "error"
    ''' and is shown as "فشلت".
    ''' </summary>
    Private Shared Function LogStatusText(value As String) As String
        Dim sourceText = SafeLogText(value)
        Select Case NormalizePresentationCode(sourceText)
            Case "success", "succeeded", "ok" : Return "نجحت"
            Case "failed", "failure", "error", "rejected" : Return "فشلت"
            Case "pending", "processing", "connecting" : Return "قيد التنفيذ"
            Case "connected" : Return "متصلة"
            Case "disconnected", "loggedout" : Return "غير متصلة"
            Case Else : Return sourceText
        End Select
    End Function

    ''' <summary>
    ''' SafeLogText runs first, so the 160-character cap applies before separators are removed.
    ''' "Message-Sent" and "message_sent" therefore both yield "messagesent".
    ''' </summary>
    Private Shared Function NormalizePresentationCode(value As String) As String
        Return SafeLogText(value).Replace("_", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).ToLowerInvariant()
    End Function

    Private Sub ClearSelectedLogDetails()
        ' Each detail box is reset to a dash placeholder rather than left empty.
        For Each control In {TxtSelectedLogId, TxtSelectedLogSessionId, TxtSelectedLogEventType, TxtSelectedLogStatus, TxtSelectedLogOccurredAt}
            control.Text = "—"
        Next
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string. Trimming happens before the cap, so leading spaces do not
    ''' use up any of the 160 characters.
    ''' </summary>
    Private Shared Function SafeLogText(value As String) As String
        Dim text = If(value, String.Empty).Trim()
        If text.Length > 160 Then text = text.Substring(0, 160)
        Return text
    End Function

    ''' <summary>
    ''' A missing or non-numeric selection gives 50. Parsed values are clamped to 1..100, so "500"
    ''' gives 100 and "0" gives 1.
    ''' </summary>
    Private Function ReadLogPageSize() As Integer
        Dim requestedPageSize As Integer
        Return If(Integer.TryParse(Convert.ToString(CmbPageSize.SelectedItem),
                                   requestedPageSize),
                  Math.Max(1, Math.Min(100, requestedPageSize)),
                  50)
    End Function


    ''' <summary>
    ''' When the action is Nothing or the form is disposed or disposing, the task completes without
    ''' running the action. On the UI thread the action runs synchronously, so its exception reaches
    ''' the caller directly instead of through the task.
    ''' </summary>
    Private Function ApplyOnUiAsync(action As Action) As Task
        If action Is Nothing OrElse IsDisposed OrElse Disposing Then Return Task.FromResult(0)
        If Not InvokeRequired Then
            action()
            Return Task.FromResult(0)
        End If
        Dim completion = New TaskCompletionSource(Of Integer)()
        Try
            ' The TaskCompletionSource carries the action's outcome back to the awaiting caller,
            ' including any exception it throws on the UI thread.
            BeginInvoke(New Action(Sub()
                                       Try
                                           action()
                                           completion.TrySetResult(0)
                                       Catch ex As Exception
                                           completion.TrySetException(ex)
                                       End Try
                                   End Sub))
        Catch ex As InvalidOperationException
            ' If BeginInvoke throws InvalidOperationException, the task is treated as complete and
            ' the action does not run.
            completion.TrySetResult(0)
        End Try
        Return completion.Task
    End Function

    Private Sub SetLogLoading(value As Boolean)
        ' While a load runs, every paging command is disabled. Otherwise Previous needs page > 1
        ' and Next needs the current page to be below the last page.
        BtnPreviousPage.Enabled = Not value AndAlso _logCurrentPage > 1
        BtnNextPage.Enabled = Not value AndAlso _logCurrentPage < _logLastPage
        BtnRefreshLogs.Enabled = Not value
        CmbPageSize.Enabled = Not value
    End Sub

    Private Sub UpdateLogPageCommands()
        BtnPreviousPage.Enabled = _logCurrentPage > 1
        BtnNextPage.Enabled = _logCurrentPage < _logLastPage
    End Sub

    Friend Sub CancelActiveLogLoad()
        ' The version counter is bumped atomically before cancelling, so the value any running
        ' load captured earlier no longer matches.
        Interlocked.Increment(_logLoadVersion)
        ' Swapping in Nothing means only one concurrent caller gets the source to cancel and
        ' dispose. A second caller sees Nothing and returns.
        Dim activeCancellation = Interlocked.Exchange(_logLoadCancellation, Nothing)
        If activeCancellation Is Nothing Then Return
        activeCancellation.Cancel()
        activeCancellation.Dispose()
    End Sub

    Private Async Function EnqueueArchiveAsync() As Task
        Dim preview = GetOrCreateIndividualPreview()
        If preview Is Nothing Then Return
        Dim accountIdValue As Long
        ' The account id must parse as a positive integer using invariant culture; otherwise the
        ' command fails with a code.
        If Not Long.TryParse(AccountId.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, accountIdValue) OrElse accountIdValue <= 0L Then
            Throw New InvalidOperationException("WA_ACCOUNT_REQUIRED")
        End If
        ' Files that already have an OutboxId are skipped, so a repeated run does not enqueue them
        ' again.
        Dim pendingFiles = _archiveFiles.Where(Function(f) f.Diagnostic.Length = 0 AndAlso f.OutboxId = 0L).ToList()
        If pendingFiles.Count = 0 Then
            XtraMessageBox.Show("لا توجد ملفات جديدة صالحة للإرسال. راجع نتائج الملفات والطابور.", "إرسال الأرشيف")
            Return
        End If
        ' On the first run the user confirms, and then the recipient and message are locked and
        ' the individual fields become read-only.
        If _archiveRecipient Is Nothing Then
            Dim invalidCount = _archiveFiles.Where(Function(f) f.Diagnostic.Length > 0).Count()
            If XtraMessageBox.Show("المستلم: " & preview.RecipientE164 & Environment.NewLine &
                                   "إضافة " & pendingFiles.Count.ToString() & " ملف إلى طابور واتساب؟" &
                                   If(invalidCount > 0, Environment.NewLine & "سيتم استبعاد " & invalidCount.ToString() & " ملف غير صالح؛ راجع الأسباب في المعاينة.", ""),
                                   "مراجعة إرسال الأرشيف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return
            End If
            _archiveRecipient = preview.RecipientE164
            _archiveMessage = preview.MessageText
            IndividualFields.Enabled = False
            IndividualMessage.Properties.ReadOnly = True
        ElseIf _archiveRecipient <> preview.RecipientE164 OrElse _archiveMessage <> preview.MessageText Then
            Throw New InvalidOperationException("أعد المحاولة بنفس المستلم والرسالة لتجنب تكرار الإرسال.")
        End If

        For Each archiveFile In pendingFiles
            archiveFile.ResultText = "جارٍ الإدراج في الطابور…"
            RefreshArchiveSendPreview()
            Try
                ' Each file is enqueued on the thread pool, and the await resumes on the form's
                ' context before the file's result is updated.
                Dim job As SilaWhatsAppOutboxJob = Await Task.Run(Function() EnqueueArchiveFile(archiveFile, accountIdValue))
                archiveFile.OutboxId = job.OutboxId
                archiveFile.ResultText = "في الطابور — " & archiveFile.OutboxId.ToString() & job.AccountPhoneSaveNote
            Catch ex As Exception
                ' A failure is recorded on that file only, and the loop moves on to the remaining
                ' files.
                archiveFile.FailureDiagnostic = SafeOperationCode(ex, "WA_ENQUEUE_FAILED")
                archiveFile.ResultText = "تعذر تأكيد الإضافة؛ أعد المحاولة بنفس المستلم، أو راجع سجل واتساب."
            End Try
            RefreshArchiveSendPreview()
        Next
        RefreshQueue()
    End Function

    Private Async Sub BtnIndividualEnqueue_Click(sender As Object, e As EventArgs) Handles BtnIndividualEnqueue.Click
        ' The Finally block always calls EndIndividualCommand, including after each early Return
        ' inside the Try.
        If Not TryBeginIndividualCommand() Then Return
        Try
            Try
                If _runtime Is Nothing OrElse Not RecheckDailyAccess(True) Then Return
                If _archiveFiles IsNot Nothing Then
                    ' When archive files are present, the individual single-message path below is
                    ' never used.
                    Await EnqueueArchiveAsync()
                    Return
                End If
                Dim preview = If(_individualPreview, GetOrCreateIndividualPreview())
                If preview Is Nothing Then Return
                Dim accountIdValue As Long
                If Not Long.TryParse(AccountId.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, accountIdValue) OrElse accountIdValue <= 0L Then
                    Throw New InvalidOperationException("WA_ACCOUNT_REQUIRED")
                End If
                ' The request id comes from the preview cycle, and Complete is called only after
                ' Enqueue returns without throwing.
                Dim requestId = _individualPreviewCycle.ResolveRequestId(preview)
                Dim source = SilaWhatsAppCenterPresenter.ResolveIndividualSource(_individualPreparedSourceKind, _individualPreparedSourceId, accountIdValue)
                Dim job = _runtime.Enqueue(requestId, preview.RecipientE164, preview.MessageText, source.SourceKind, source.SourceId, Nothing, Nothing, _individualAttachmentSnapshot, accountIdValue)
                _individualPreviewCycle.Complete(preview)
                ' The cached preview and attachment snapshot are cleared, so the next click builds
                ' a fresh preview.
                _individualPreview = Nothing
                _individualAttachmentSnapshot = Nothing
                SetStatus("تمت إضافة الرسالة إلى الطابور الدائم." & job.AccountPhoneSaveNote)
                IndividualMessage.Text = String.Empty
                IndividualAttachment.Text = String.Empty
                _individualAttachmentPath = Nothing
                ClearIndividualPreparedAttachment()
                InvalidateIndividualPreview(True)
                RefreshQueue()
            Catch ex As Exception
                ' The exception is reduced to a code that chooses the message shown and the field
                ' that gets focus.
                Dim code = SafeOperationCode(ex, "WA_ENQUEUE_FAILED")
                ShowSafeError(IndividualCommandErrorMessage(code, "تعذر إضافة الرسالة إلى الطابور."), code)
                FocusIndividualValidation(code)
            End Try
        Finally
            EndIndividualCommand()
        End Try
    End Sub

End Class
