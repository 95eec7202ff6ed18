' Sends a recorded voice message and file attachments for the selected support ticket, and starts
' attachment downloads from the attachment grid. A pending voice upload is held in
' _pendingVoiceUpload and sent through UploadPendingVoiceOnceAsync. That method brackets the work
' with BeginOperationAsync and EndOperation, runs the transport call off the UI thread and then
' refreshes the tickets. When a concurrency conflict occurs and the refresh brings a newer row
' version, UploadPendingVoiceAsync retries once with that version. Both voice and attachment
' uploads complete their _uploadLedger scope only after success.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports ZaldaTor.Core

Partial Public Class FrmZaldaTorClient
    Inherits XtraForm

    Private Async Function UploadPendingVoiceAsync() As Task
        ' Captured into a local so the whole sequence works on one pending record, even if the
        ' field changes during the awaits.
        Dim pending = _pendingVoiceUpload
        If pending Is Nothing Then
            Return
        End If

        Dim outcome = Await UploadPendingVoiceOnceAsync(pending)

        ' At most two attempts are made. The second runs only when the first returns
        ' RetryWithFreshVersion, the same ticket is still selected and a current row version is
        ' known.
        If outcome = VoiceUploadAttemptOutcome.RetryWithFreshVersion AndAlso
           pending.TicketId = _selectedTicketId AndAlso
           _selectedRowVersion IsNot Nothing Then
            ' The refreshed version is copied onto the pending record itself, so a later manual
            ' retry also starts from it.
            pending.RowVersion = CloneRowVersion(_selectedRowVersion)
            outcome = Await UploadPendingVoiceOnceAsync(pending)
        End If

        ' Success clears the ledger scope, deletes the recorded file and drops the pending record.
        ' Failure keeps the record and file so btnRetryVoice_Click can send them again.
        If outcome = VoiceUploadAttemptOutcome.Succeeded Then
            _uploadLedger.Complete(pending.Scope)
            _voiceCoordinator.Complete()
            DeleteVoiceFile(pending.FilePath)
            _pendingVoiceUpload = Nothing
            _voicePath = String.Empty
            _voiceCoordinator.Reset()
        Else
            _voiceCoordinator.MarkRetryableFailure("تعذر إرسال الرسالة الصوتية. التسجيل محفوظ ويمكن إعادة المحاولة.")
        End If

        ' Runs on both paths so the voice controls show either the reset state or the
        ' retryable-failure state.
        UpdateVoicePresentation()
    End Function

    Private Async Function UploadPendingVoiceOnceAsync(pending As PendingVoiceUpload) As Task(Of VoiceUploadAttemptOutcome)
        ' Returns Failed without starting anything when there is nothing to send or
        ' BeginOperationAsync declines. Past this point, the Finally block always balances the
        ' started operation with EndOperation.
        If pending Is Nothing OrElse Not Await BeginOperationAsync() Then
            Return VoiceUploadAttemptOutcome.Failed
        End If

        Dim uploadCommitted = False
        Dim concurrencyConflict = False
        Dim uploadError As Exception = Nothing
        Try
            Try
                ' The upload runs on a thread-pool task under the form's lifetime token. Its
                ' result is only recorded in flags inside the Catch blocks, so the awaits below
                ' run outside them.
                Await Task.Run(Sub()
                                   UploadSupportVoiceCore(pending.TicketId,
                                                          pending.RowVersion,
                                                          pending.FilePath,
                                                          pending.ContentType,
                                                          _lifetimeCancellation.Token)
                               End Sub, _lifetimeCancellation.Token)
                uploadCommitted = True
            Catch ex As OperationCanceledException
                uploadError = ex
            Catch ex As ZaldaTorConcurrencyException
                ' A concurrency conflict is not reported to the user here. It may instead lead to
                ' RetryWithFreshVersion.
                concurrencyConflict = True
            Catch ex As Exception
                uploadError = ex
            End Try

            If uploadCommitted Then
                ' The refresh is skipped when CanContinue is false, but the outcome is still
                ' Succeeded because the upload call itself finished.
                If CanContinue() Then
                    Await RefreshTicketsCoreAsync(True, False)
                End If
                Return VoiceUploadAttemptOutcome.Succeeded
            ElseIf concurrencyConflict Then
                If CanContinue() Then
                    Await RefreshTicketsCoreAsync(False, False)
                End If
                ' A retry is worthwhile only when the refresh produced a different row version for
                ' the same ticket. An unchanged version falls through to Failed.
                If pending.TicketId = _selectedTicketId AndAlso
                   _selectedRowVersion IsNot Nothing AndAlso
                   Not RowVersionsEqual(pending.RowVersion, _selectedRowVersion) Then
                    Return VoiceUploadAttemptOutcome.RetryWithFreshVersion
                End If
            ElseIf uploadError IsNot Nothing AndAlso
                   Not TypeOf uploadError Is OperationCanceledException AndAlso
                   CanContinue() Then
                ' Cancellation stays silent, and other errors are shown only while the form can
                ' still continue.
                XtraMessageBox.Show(ZaldaTorFailurePresenter.FromException(uploadError, "إرسال الرسالة الصوتية"),
                                    "الرسالة الصوتية",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation)
            End If

            Return VoiceUploadAttemptOutcome.Failed
        Finally
            EndOperation(ZaldaTorOperationKind.UserAction)
        End Try
    End Function

    Private Async Sub btnRetryVoice_Click(sender As Object, e As EventArgs) _
        Handles btnRetryNewRequestVoice.Click, btnRetryVoice.Click

        Dim message As String = Nothing
        ' Both retry buttons share this handler. TryRetry decides whether a retry may start, and
        ' the message it returns is not used here.
        If _pendingVoiceUpload IsNot Nothing AndAlso _voiceCoordinator.TryRetry(message) Then
            UpdateVoicePresentation()
            Await UploadPendingVoiceAsync()
        End If
    End Sub

    Private Async Sub btnAttachmentAdd_Click(sender As Object, e As EventArgs) _
        Handles btnAttachmentAdd.Click

        If Not CanSelectedTicketAcceptConversation() Then
            Return
        End If

        Using fileDialog As New OpenFileDialog()
            fileDialog.Title = "اختيار مرفق الدعم الفني"
            fileDialog.Filter = "الملفات المسموحة|*.jpg;*.jpeg;*.png;*.pdf;*.docx;*.xlsx;*.txt"
            fileDialog.Multiselect = False
            fileDialog.CheckFileExists = True

            If fileDialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            ' Files larger than 10485760 bytes are refused before ReadAllBytes loads them into
            ' memory.
            If New IO.FileInfo(fileDialog.FileName).Length > 10485760L Then
                XtraMessageBox.Show("حجم المرفق يتجاوز 10 ميجابايت.",
                                    "مرفقات الدعم الفني",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation)
                Return
            End If

            Dim content = IO.File.ReadAllBytes(fileDialog.FileName)
            Dim attachmentTable = TryCast(gridAttachments.DataSource, DataTable)
            ' The count and total size of attachments already in the grid feed the policy limits.
            ' A missing table or a missing FileSizeBytes column counts as zero, and null sizes add
            ' 0. For example, rows with sizes 2000 and null give a count of 2 and a total of 2000.
            Dim existingAttachmentCount = If(attachmentTable Is Nothing, 0, attachmentTable.Rows.Count)
            Dim existingTotalBytes As Long = If(
                attachmentTable IsNot Nothing AndAlso attachmentTable.Columns.Contains("FileSizeBytes"),
                attachmentTable.AsEnumerable().
                Sum(Function(row) If(row.IsNull("FileSizeBytes"), 0L, Convert.ToInt64(row("FileSizeBytes")))),
                0L
            )

            Dim fileName = IO.Path.GetFileName(fileDialog.FileName)
            Dim validation = SupportAttachmentPolicy.Validate(
                New SupportAttachmentInput With {.FileName = fileName, .Content = content},
                existingAttachmentCount,
                existingTotalBytes)
            If Not validation.IsValid Then
                FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                                                      validation.ErrorMessage,
                                                      "FrmZaldaTorClient.btnAttachmentAdd_Click",
                                                      Me,
                                                      MessageBoxIcon.Exclamation)
                Return
            End If

            ' Index 0 maps to IssueEvidence. Any other index, including -1 when nothing is
            ' selected, maps to Other.
            Dim attachmentKind = If(cmbAttachmentKind.SelectedIndex = 0,
                                   SupportAttachmentKind.IssueEvidence,
                                   SupportAttachmentKind.Other)
            ' The ticket id and a cloned row version are captured at click time, so the transport
            ' call uses that state even if the selection changes while it runs.
            Dim ticketId = _selectedTicketId
            Dim rowVersion = CloneRowVersion(_selectedRowVersion)
            ' The scope is built from the ticket, file name, content and kind, and the reservation
            ' looked up for it is passed to the transport call.
            Dim uploadScope = BuildUploadScope(ticketId, fileName, content, attachmentKind)
            Dim reservation = _uploadLedger.GetOrCreate(uploadScope)

            Dim attached = Await ExecuteDetailActionAsync(
                Sub()
                    _transport.AddAttachment(ticketId, reservation, fileName, content, attachmentKind, rowVersion)
                End Sub,
                ticketId)
            ' Only a successful detail action completes the ledger scope. A failure leaves the
            ' reservation in the ledger.
            If attached Then
                _uploadLedger.Complete(uploadScope)
            End If
        End Using
    End Sub

    Private Async Sub btnAttachmentOpen_Click(sender As Object, e As EventArgs) _
        Handles btnAttachmentOpen.Click

        ' Open and save differ only in the Boolean passed to DownloadAttachmentAsync. Each does
        ' nothing when no row is focused.
        Dim row = viewAttachments.GetFocusedDataRow()
        If row Is Nothing Then
            Return
        End If

        Await DownloadAttachmentAsync(Convert.ToInt64(row("AttachmentId")), True)
    End Sub

    Private Async Sub btnAttachmentSave_Click(sender As Object, e As EventArgs) _
        Handles btnAttachmentSave.Click

        Dim row = viewAttachments.GetFocusedDataRow()
        If row Is Nothing Then
            Return
        End If

        Await DownloadAttachmentAsync(Convert.ToInt64(row("AttachmentId")), False)
    End Sub

End Class
