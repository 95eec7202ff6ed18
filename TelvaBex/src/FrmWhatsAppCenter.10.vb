' Drives the queue tab, batch controls, QR link status and bulk import helpers of the WhatsApp
' center form, all through the shared _runtime object, which every entry point checks for Nothing
' first. A queue refresh reads rows from _runtime, filters them by batch reference and binds the
' grid, then reloads the focused row's detail. That detail sets _selectedQueueBatchId, which the
' pause, resume and cancel buttons act on. Administrator-only views re-verify access on each use
' through VerifyAdministrator. Generation counters and invalidation helpers stop stale preview or
' verification results from being applied after the inputs have changed.
Imports ZaldaTor
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports MessagingToolkit.QRCode.Codec
Partial Public Class FrmWhatsAppCenter
    Inherits XtraForm

    ''' <summary>
    ''' Technical details are reset before reading, so admin-only data never stays next to a newly
    ''' bound grid. The same method serves the refresh button and both filter change handlers.
    ''' </summary>
    Private Sub RefreshQueue() Handles BtnQueueRefresh.Click
        If _runtime Is Nothing Then
            Return
        End If

        ResetQueueTechnicalDetails()
        Try
            ' The combo index is shifted down by one before it reaches ReadQueue: the first entry
            ' passes -1, and the fourth entry passes 2.
            Dim status As Integer = CmbQueueStatus.SelectedIndex - 1
            Dim queueTable As DataTable = _runtime.ReadQueue(status)
            If Not String.IsNullOrWhiteSpace(TxtQueueBatchFilter.Text) Then
                ' Clone copies only the schema, so the filtered table keeps the same columns that
                ' ConfigureQueueColumns expects, and ImportRow copies in only the matching rows.
                Dim filtered = queueTable.Clone()
                For Each row As DataRow In queueTable.Rows
                    If BatchReferenceMatches(row("BatchId"), TxtQueueBatchFilter.Text) Then
                        filtered.ImportRow(row)
                    End If
                Next
                queueTable = filtered
            End If
            QueueGrid.DataSource = queueTable
            ConfigureQueueColumns()
            ' Binding a new source can move the focused row, so the detail panel is reloaded
            ' explicitly after the grid changes.
            LoadFocusedQueueDetail()
        Catch ex As Exception
            ShowSafeError("تعذر تحديث الطابور.", SafeOperationCode(ex, "WA_QUEUE_REFRESH_FAILED"))
        End Try
    End Sub

    ''' <summary>
    ''' Each edit of the filter text re-reads the whole queue from _runtime instead of re-filtering
    ''' the rows already bound.
    ''' </summary>
    Private Sub TxtQueueBatchFilter_EditValueChanged(sender As Object, e As EventArgs) Handles TxtQueueBatchFilter.EditValueChanged
        RefreshQueue()
    End Sub
    Private Sub CmbQueueStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbQueueStatus.SelectedIndexChanged
        RefreshQueue()
    End Sub

    Private Sub QueueView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles QueueView.FocusedRowChanged
        LoadFocusedQueueDetail()
    End Sub

    ''' <summary>
    ''' The panel is cleared first, so every early return below leaves it empty and hides the batch
    ''' buttons. OutboxId must parse as a positive invariant integer: "42" proceeds, while "0",
    ''' DBNull or text stops.
    ''' </summary>
    Private Sub LoadFocusedQueueDetail()
        ClearQueueDetail()
        If _runtime Is Nothing Then
            Return
        End If

        Dim outboxValue = QueueView.GetFocusedRowCellValue("OutboxId")
        Dim outboxId As Long
        If outboxValue Is Nothing OrElse IsDBNull(outboxValue) OrElse Not Long.TryParse(Convert.ToString(outboxValue, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, outboxId) OrElse outboxId <= 0 Then
            Return
        End If

        Try
            Dim detail = _runtime.ReadQueueDetail(outboxId)
            If detail Is Nothing Then
                Return
            End If

            ' QueueBatchAction works on this field, so it is set only from a detail that was read
            ' successfully.
            _selectedQueueBatchId = detail.BatchId
            TxtDetailBatchId.Text = ShortBatchReference(detail.BatchId)
            TxtDetailRecipient.Text = detail.RecipientE164
            TxtDetailSource.Text = $"{DisplayOrDash(detail.SourceKind)} / {DisplayOrDash(detail.SourceId)}"
            TxtDetailStatus.Text = SilaWhatsAppCenterPresenter.JobStatusText(detail.Status)
            TxtDetailAttempts.Text = detail.AttemptCount.ToString(CultureInfo.InvariantCulture)
            TxtDetailCreatedUtc.Text = FormatUtc(detail.CreatedUtc)
            MemoQueueUserMessage.Text = If(String.IsNullOrWhiteSpace(detail.UserMessage), "لا توجد رسالة إضافية لهذا الطلب.", detail.UserMessage)
            ApplyQueueBatchCommandVisibility(detail.BatchId)
        Catch ex As Exception
            ' Unlike RefreshQueue, a failure here only writes a note in the label and shows no
            ' error dialog.
            LblQueueNote.Text = "تعذر تحميل تفاصيل الرسالة. حدّث الطابور وحاول مرة أخرى."
        End Try
    End Sub

    ''' <summary>
    ''' Panel1 shows the queue grid and Panel2 shows the detail area. Returning to the grid also
    ''' clears the technical details, so they must be requested again.
    ''' </summary>
    Private Sub BtnToggleQueueDetails_Click(sender As Object, e As EventArgs) Handles BtnToggleQueueDetails.Click
        If QueueContentSplit.PanelVisibility = SplitPanelVisibility.Panel1 Then
            QueueContentSplit.PanelVisibility = SplitPanelVisibility.Panel2
            ApplyQueueWorkspaceCommandState(True)
        Else
            QueueContentSplit.PanelVisibility = SplitPanelVisibility.Panel1
            ResetQueueTechnicalDetails()
            ApplyQueueWorkspaceCommandState(False)
        End If
    End Sub

    Private Sub ApplyQueueWorkspaceCommandState(detailsVisible As Boolean)
        BtnToggleQueueDetails.Text = If(detailsVisible, "عودة للطابور", "التفاصيل")
        BtnToggleQueueDetails.ToolTip = If(detailsVisible,
                                           "العودة إلى قائمة رسائل الطابور",
                                           "إظهار تفاصيل الرسالة المحددة")
    End Sub

    ''' <summary>
    ''' Access is re-verified on every click, and the detail is read again from _runtime rather than
    ''' taken from the loaded panel. _queueTechnicalOutboxId records which row the technical view
    ''' belongs to.
    ''' </summary>
    Private Sub BtnShowQueueTechnicalDetails_Click(sender As Object, e As EventArgs) Handles BtnShowQueueTechnicalDetails.Click
        If _runtime Is Nothing OrElse Not VerifyAdministrator() Then
            Return
        End If

        Dim outboxValue = QueueView.GetFocusedRowCellValue("OutboxId")
        Dim outboxId As Long
        If outboxValue Is Nothing OrElse IsDBNull(outboxValue) OrElse Not Long.TryParse(Convert.ToString(outboxValue, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, outboxId) OrElse outboxId <= 0 Then
            Return
        End If

        Try
            Dim detail = _runtime.ReadQueueDetail(outboxId)
            If detail Is Nothing Then
                Return
            End If

            _queueTechnicalOutboxId = outboxId
            PopulateQueueTechnicalDetails(detail)
            OutboxEventsGrid.DataSource = _runtime.ReadOutboxEvents(outboxId)
            ConfigureOutboxEventColumns()
            ' Switching to Panel2 and swapping the two groups puts the technical view in front of
            ' the ordinary detail view.
            QueueContentSplit.PanelVisibility = SplitPanelVisibility.Panel2
            ApplyQueueWorkspaceCommandState(True)
            QueueDetailGroup.Visible = False
            QueueTechnicalGroup.Visible = True
            QueueTechnicalGroup.BringToFront()
        Catch ex As Exception
            ShowSafeError("تعذر تحميل التفاصيل التقنية. أعد المحاولة من حساب المدير.", SafeOperationCode(ex, "WA_QUEUE_EVENTS_READ_FAILED"))
        End Try
    End Sub

    ''' <summary>
    ''' Fills only the administrator fields. RequestId uses the hyphenated "D" form, and the
    ''' completion time stays blank while CompletedUtc has no value.
    ''' </summary>
    Private Sub PopulateQueueTechnicalDetails(detail As VelratoWhatsAppQueueDetailSummary)
        If detail Is Nothing Then
            Return
        End If

        TxtDetailOutboxId.Text = detail.OutboxId.ToString(CultureInfo.InvariantCulture)
        TxtDetailRequestId.Text = detail.RequestId.ToString("D")
        TxtDetailMessageKind.Text = detail.MessageKind
        TxtDetailAssignedDevice.Text = detail.AssignedDispatcherFingerprint
        TxtDetailProviderMessageId.Text = detail.ProviderMessageId
        TxtDetailProviderStatus.Text = detail.ProviderStatus
        TxtDetailDiagnostic.Text = detail.DiagnosticCode
        TxtDetailCompletedUtc.Text = If(detail.CompletedUtc.HasValue, FormatUtc(detail.CompletedUtc.Value), String.Empty)
    End Sub

    ''' <summary>
    ''' Reverses the technical view: the id goes back to zero, the fields are emptied, the events
    ''' grid is unbound and the ordinary detail group returns to the front.
    ''' </summary>
    Private Sub ResetQueueTechnicalDetails()
        _queueTechnicalOutboxId = 0
        For Each input As TextEdit In New TextEdit() {TxtDetailOutboxId, TxtDetailRequestId, TxtDetailMessageKind, TxtDetailAssignedDevice, TxtDetailProviderMessageId, TxtDetailProviderStatus, TxtDetailDiagnostic, TxtDetailCompletedUtc}
            input.Text = String.Empty
        Next
        OutboxEventsGrid.DataSource = Nothing
        QueueTechnicalGroup.Visible = False
        QueueDetailGroup.Visible = True
        QueueDetailGroup.BringToFront()
    End Sub

    ''' <summary>
    ''' All three buttons are hidden first, so a missing runtime, an empty id, an unknown batch or a
    ''' failed lookup leaves none of them visible.
    ''' </summary>
    Private Sub ApplyQueueBatchCommandVisibility(batchId As Guid?)
        SetRail(BtnQueuePause, False)
        SetRail(BtnQueueResume, False)
        SetRail(BtnQueueCancel, False)
        If _runtime Is Nothing OrElse Not batchId.HasValue OrElse batchId.Value = Guid.Empty Then
            Return
        End If

        Try
            Dim batch = _runtime.GetBatch(batchId.Value)
            If batch Is Nothing Then
                Return
            End If

            ' Active and Pending allow pause and cancel, Paused allows resume and cancel, and
            ' every other status allows none.
            Select Case batch.Status
                Case VelratoWhatsAppBatchStatus.Active, VelratoWhatsAppBatchStatus.Pending
                    SetRail(BtnQueuePause, True)
                    SetRail(BtnQueueCancel, True)
                Case VelratoWhatsAppBatchStatus.Paused
                    SetRail(BtnQueueResume, True)
                    SetRail(BtnQueueCancel, True)
            End Select
        Catch
            ' A lookup exception is swallowed here, and the buttons stay hidden from the lines
            ' above.
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the batch of the last loaded detail. An unrecognised action string calls nothing but
    ''' still reaches the refresh below. Declining the cancel confirmation returns before any state
    ''' changes.
    ''' </summary>
    Private Sub QueueBatchAction(action As String)
        If _runtime Is Nothing Then
            Return
        End If
        Try
            If Not _selectedQueueBatchId.HasValue OrElse _selectedQueueBatchId.Value = Guid.Empty Then
                Return
            End If
            Dim batchId = _selectedQueueBatchId.Value
            Select Case action
                Case "Pause"
                    _runtime.PauseBatch(batchId)
                Case "Resume"
                    _runtime.ResumeBatch(batchId)
                Case "Cancel"
                    If XtraMessageBox.Show("هل تريد إلغاء الدفعة المحددة؟", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                        Return
                    End If
                    _runtime.CancelBatch(batchId)
            End Select
            ' After the action, the batch becomes the active one and its stored state is re-read.
            ' RefreshQueue then reloads the focused detail, which recomputes which buttons are
            ' shown.
            _activeBatchId = batchId
            ApplyDurableBatchUiState(_runtime.GetBatch(batchId))
            RefreshQueue()
        Catch ex As Exception
            ShowSafeError("تعذر تنفيذ إجراء الدفعة.", SafeOperationCode(ex, "WA_BATCH_ACTION_FAILED"))
        End Try
    End Sub

    Private Sub BtnQueuePause_Click(sender As Object, e As EventArgs) Handles BtnQueuePause.Click
        QueueBatchAction("Pause")
    End Sub
    Private Sub BtnQueueResume_Click(sender As Object, e As EventArgs) Handles BtnQueueResume.Click
        QueueBatchAction("Resume")
    End Sub
    Private Sub BtnQueueCancel_Click(sender As Object, e As EventArgs) Handles BtnQueueCancel.Click
        QueueBatchAction("Cancel")
    End Sub

    ''' <summary>
    ''' For non-administrators, everything is hidden and the polling timer stops, whatever the state
    ''' code is. The code is trimmed, a null code is treated as empty, and the comparison ignores
    ''' case.
    ''' </summary>
    Friend Sub ApplyQrUiState(stateCode As String)
        If Not SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber) Then
            ShowQrPayload(Nothing)
            QrGroup.Visible = False
            BtnRetryQr.Visible = False
            QrStatusTimer.Enabled = False
            Return
        End If

        Dim normalized = If(stateCode, String.Empty).Trim()
        Dim waiting = String.Equals(normalized, "Waiting", StringComparison.OrdinalIgnoreCase)
        Dim connected = String.Equals(normalized, "Connected", StringComparison.OrdinalIgnoreCase)
        Dim expired = String.Equals(normalized, "Expired", StringComparison.OrdinalIgnoreCase)
        Dim failed = String.Equals(normalized, "Failed", StringComparison.OrdinalIgnoreCase)
        Dim actionable = expired OrElse failed
        ' The payload is cleared for every state except Waiting. For example, "Idle" clears it,
        ' hides the group and retry button, stops the timer and leaves the label text unchanged.
        If expired OrElse failed OrElse connected OrElse (Not waiting AndAlso Not actionable) Then
            ShowQrPayload(Nothing)
        End If
        ' This is equivalent to waiting OrElse actionable. The group stays visible for Expired and
        ' Failed, so the retry button can be shown.
        QrGroup.Visible = If(waiting, True, actionable)
        QrPicture.Visible = waiting
        QrProgress.Visible = waiting
        BtnRetryQr.Visible = actionable
        QrStatusTimer.Enabled = waiting
        If connected Then
            LblQrState.Text = "حالة الربط: متصلة."
        ElseIf expired Then
            LblQrState.Text = "انتهت صلاحية رمز الربط. اطلب رمزًا جديدًا."
        ElseIf failed Then
            LblQrState.Text = "تعذر إكمال الربط. حاول مرة أخرى."
        ElseIf waiting Then
            LblQrState.Text = "امسح رمز QR من واتساب لإكمال الربط."
        End If
    End Sub

    ''' <summary>
    ''' The user number is read fresh. The daily recheck runs silently and compares it with the user
    ''' number stored before this method overwrites it, so the first call after a user switch fails
    ''' and shows the admin error. The stored number and command visibility are then updated either
    ''' way.
    ''' </summary>
    Private Function VerifyAdministrator() As Boolean
        Dim currentUser = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim allowed = SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(currentUser) AndAlso RecheckDailyAccess(False)
        _authenticatedUserNumber = currentUser
        ApplyAdministratorCommandVisibility()
        If Not allowed Then
            ShowSafeError("إدارة الجلسة والتفاصيل التقنية متاحة لمدير النظام فقط.", "WA_ADMIN_REQUIRED")
        End If
        Return allowed
    End Function

    ''' <summary>
    ''' Combines screen-level form access with the current bar permission through EvaluateAccess. It
    ''' passes only when access is allowed and the user is still the one recorded in
    ''' _authenticatedUserNumber. The presenter's diagnostic code is used when present, otherwise a
    ''' fallback code.
    ''' </summary>
    Private Function RecheckDailyAccess(Optional showMessage As Boolean = True) As Boolean
        Dim currentUser = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim access = SilaWhatsAppCenterPresenter.EvaluateAccess(
            currentUser,
            GlobalVariables.FormAccess("الواتساب", False),
            VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(currentUser))
        If access.Allowed AndAlso currentUser = _authenticatedUserNumber Then
            Return True
        End If
        If showMessage Then
            ShowSafeError("تغيرت صلاحية واتساب أو جلسة المستخدم. أعد فتح الشاشة.", If(access.DiagnosticCode, "WA_ACCESS_CHANGED"))
        End If
        Return False
    End Function

    ''' <summary>
    ''' An empty path reuses the prepared individual attachment, which may be Nothing. Otherwise the
    ''' whole file is read into memory, only its file name is passed on, and read errors propagate
    ''' to the caller.
    ''' </summary>
    Private Function CaptureAttachmentSnapshot(pathValue As String, selectedKind As String) As SilaWhatsAppOutboxAttachment
        If String.IsNullOrWhiteSpace(pathValue) Then
            Return CloneAttachment(_individualPreparedAttachment)
        End If
        Dim bytes = File.ReadAllBytes(pathValue)
        Return SilaWhatsAppCenterPresenter.BuildAttachment(Path.GetFileName(pathValue), bytes, selectedKind)
    End Function

    ''' <summary>
    ''' The byte array is cloned, so a snapshot and the prepared attachment never share one buffer.
    ''' The other members are copied by assignment.
    ''' </summary>
    Private Shared Function CloneAttachment(source As SilaWhatsAppOutboxAttachment) As SilaWhatsAppOutboxAttachment
        If source Is Nothing Then
            Return Nothing
        End If
        Dim bytes As Byte() = Nothing
        If source.TemporaryBytes IsNot Nothing Then
            bytes = DirectCast(source.TemporaryBytes.Clone(), Byte())
        End If
        Return New SilaWhatsAppOutboxAttachment() With {
            .AttachmentId = source.AttachmentId,
            .MediaBlobId = source.MediaBlobId,
            .AttachmentKind = source.AttachmentKind,
            .SafeFileName = source.SafeFileName,
            .MimeType = source.MimeType,
            .SizeBytes = source.SizeBytes,
            .Sha256 = source.Sha256,
            .TemporaryBytes = bytes,
            .ActualSizeBytes = source.ActualSizeBytes,
            .ValidationDiagnosticCode = source.ValidationDiagnosticCode
        }
    End Function

    Private Sub ClearIndividualPreparedAttachment()
        _individualPreparedAttachment = Nothing
        _individualPreparedSourceKind = Nothing
        _individualPreparedSourceId = Nothing
    End Sub

    ''' <summary>
    ''' Drops the cached preview and its attachment snapshot, and advances the verification
    ''' generation alongside invalidating the preview cycle. Passing True also returns phone
    ''' verification to NotRequested and updates its label before the live preview is redrawn.
    ''' </summary>
    Private Sub InvalidateIndividualPreview(Optional resetVerification As Boolean = False)
        _individualPreviewCycle.Invalidate()
        _individualVerificationGeneration += 1
        _individualPreview = Nothing
        _individualAttachmentSnapshot = Nothing
        If resetVerification Then
            _individualVerificationState = SilaWhatsAppPhoneVerificationState.NotRequested
            LblIndividualVerificationState.Text = SilaWhatsAppCenterPresenter.PhoneVerificationStateText(_individualVerificationState)
        End If
        UpdateIndividualLivePreview()
    End Sub

    ''' <summary>
    ''' This is a single-flight guard: it refuses while a command or a phone verification is
    ''' running. A caller that gets True must call EndIndividualCommand, which clears only the
    ''' command flag.
    ''' </summary>
    Private Function TryBeginIndividualCommand() As Boolean
        If _individualCommandInFlight OrElse _individualVerificationInFlight Then
            Return False
        End If

        _individualCommandInFlight = True
        Return True
    End Function

    Private Sub EndIndividualCommand()
        _individualCommandInFlight = False
    End Sub

    ''' <summary>
    ''' Clears the preview together with its fingerprint and attachment snapshot, so a later batch
    ''' command cannot reuse a preview built from older rows or options.
    ''' </summary>
    Private Sub InvalidateBulkPreview()
        _batchCommandCycle.Invalidate()
        _bulkPreview = Nothing
        _bulkPreviewFingerprint = Nothing
        _bulkAttachmentSnapshot = Nothing
    End Sub

    ''' <summary>
    ''' Returns a new list each call, with accepted rows first and rejected rows after them, so the
    ''' grid never holds the field lists themselves.
    ''' </summary>
    Private Function AllBulkRows() As List(Of VelratoWhatsAppImportRow)
        Dim rows As New List(Of VelratoWhatsAppImportRow)(_bulkRows)
        rows.AddRange(_bulkRejectedRows)
        Return rows
    End Function

    ''' <summary>
    ''' A null result throws. Running verification is cancelled and the generation advanced before
    ''' the lists are replaced, and null row lists become empty lists.
    ''' </summary>
    Private Sub AssignBulkImportResult(result As VelratoWhatsAppImportResult)
        If result Is Nothing Then
            Throw New ArgumentNullException(NameOf(result))
        End If

        CancelBulkVerificationForMutation()
        _bulkRows = If(result.Rows, New List(Of VelratoWhatsAppImportRow)())
        _bulkRejectedRows = If(result.RejectedRows, New List(Of VelratoWhatsAppImportRow)())
        InvalidateBulkPreview()
    End Sub

    ' Presentation refreshes are not domain import-plan revisions.
    Private Sub BindBulkRowsWithoutInvalidation()
        ' Clearing the data source first drops the old binding before the new combined list is
        ' attached. The review label counts eligible selected rows across both lists, but counts
        ' rejected rows from the rejected list alone.
        BulkGrid.DataSource = Nothing
        BulkGrid.DataSource = AllBulkRows()
        ConfigureBulkColumns()
        Dim summary = SilaWhatsAppCenterPresenter.BuildReviewSummary(AllBulkRows())
        LblBulkReview.Text = "جاهز للإضافة: " & summary.EligibleSelectedCount.ToString(CultureInfo.InvariantCulture) & " — مرفوض ظاهر: " & _bulkRejectedRows.Count.ToString(CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' The cancellation source may be Nothing, hence the null-conditional call. The incremented
    ''' counter is what CanApplyBulkVerificationResult receives as the current generation.
    ''' </summary>
    Private Sub CancelBulkVerificationForMutation()
        _bulkVerificationCancellation?.Cancel()
        _bulkRowsGeneration += 1
        InvalidateBulkPreview()
    End Sub

    ''' <summary>
    ''' Copies only the identifying and eligibility fields, giving a verification run a fixed row to
    ''' compare against later.
    ''' </summary>
    Private Shared Function CreateBulkVerificationSnapshot(row As VelratoWhatsAppImportRow) As VelratoWhatsAppImportRow
        If row Is Nothing Then
            Return Nothing
        End If

        Return New VelratoWhatsAppImportRow() With {
            .ImportRowId = row.ImportRowId,
            .AccountId = row.AccountId,
            .RecipientE164 = row.RecipientE164,
            .Selected = row.Selected,
            .IsEligible = row.IsEligible
        }
    End Function

    ''' <summary>
    ''' The row is found by snapshot match, and the presenter then decides whether the result still
    ''' applies, given the generations and whether the form is closing or disposed. An eligible row
    ''' stays in place. An ineligible row moves to the rejected list at the same index, clamped to
    ''' that list's length, so index 5 with two rejected rows inserts at 2.
    ''' </summary>
    Private Function TryApplyBulkVerificationResult(expected As VelratoWhatsAppImportRow, state As SilaWhatsAppPhoneVerificationState, verificationGeneration As Long) As Boolean
        Dim index = _bulkRows.FindIndex(Function(candidate) SilaWhatsAppCenterPresenter.IsSameBulkVerificationSnapshot(expected, candidate))
        If index < 0 Then
            Return False
        End If

        Dim current = _bulkRows(index)
        If Not SilaWhatsAppCenterPresenter.CanApplyBulkVerificationResult(
            expected,
            current,
            verificationGeneration,
            _bulkRowsGeneration,
            _closing OrElse IsDisposed OrElse Disposing) Then
            Return False
        End If

        Dim updated = SilaWhatsAppCenterPresenter.ApplyPhoneVerificationState(current, state)
        If updated.IsEligible Then
            _bulkRows(index) = updated
        Else
            _bulkRows.RemoveAt(index)
            _bulkRejectedRows.Insert(Math.Min(index, _bulkRejectedRows.Count), updated)
        End If

        Return True
    End Function
    ''' <summary>
    ''' BatchId is left empty here. Pause settings are filled only when periodic pause is checked,
    ''' so PauseEveryCount stays without a value otherwise.
    ''' </summary>
    Private Function BuildBatchOptions() As VelratoWhatsAppBatchOptions
        Dim options As New VelratoWhatsAppBatchOptions() With {
            .BatchId = Guid.Empty,
            .ValidateNumbers = ChkBulkValidateNumbers.Checked,
            .RetryDefiniteFailures = ChkBulkRetryDefiniteFailures.Checked,
            .DelayMinSeconds = CInt(SpinDelayMinSeconds.Value),
            .DelayMaxSeconds = CInt(SpinDelayMaxSeconds.Value)
        }
        If ChkBulkPeriodicPause.Checked Then
            options.PauseEveryCount = CInt(SpinPauseEveryCount.Value)
            options.PauseMinSeconds = CInt(SpinPauseMinSeconds.Value)
            options.PauseMaxSeconds = CInt(SpinPauseMaxSeconds.Value)
        End If

        ' Delays must satisfy 0 <= min <= max, so min 5 and max 3 throws, while min 4 and max 4
        ' gives a fixed delay.
        If options.DelayMinSeconds < 0 OrElse options.DelayMaxSeconds < options.DelayMinSeconds Then
            Throw New InvalidOperationException("WA_BATCH_DELAY_INVALID")
        End If
        ' A periodic pause needs a count above zero and a valid minimum and maximum range. A count
        ' of 0 throws WA_BATCH_PAUSE_INVALID.
        If options.PauseEveryCount.HasValue AndAlso
           (options.PauseEveryCount.Value <= 0 OrElse options.PauseMinSeconds.Value < 0 OrElse options.PauseMaxSeconds.Value < options.PauseMinSeconds.Value) Then
            Throw New InvalidOperationException("WA_BATCH_PAUSE_INVALID")
        End If

        Return options
    End Function

    ''' <summary>
    ''' Builds a display line from kind, file name and declared size, for example "Image — a.jpg —
    ''' 2048 bytes", and returns an empty string for Nothing.
    ''' </summary>
    Private Shared Function SafeAttachmentIdentity(attachment As SilaWhatsAppOutboxAttachment) As String
        If attachment Is Nothing Then
            Return String.Empty
        End If

        Return attachment.AttachmentKind & " — " & attachment.SafeFileName & " — " &
               attachment.SizeBytes.ToString(CultureInfo.InvariantCulture) & " bytes"
    End Function
    ''' <summary>
    ''' Clears the selected batch id and all fourteen fields, including the technical ones. Passing
    ''' Nothing hides the batch buttons, and the technical group is reset.
    ''' </summary>
    Private Sub ClearQueueDetail()
        _selectedQueueBatchId = Nothing
        For Each input As TextEdit In New TextEdit() {TxtDetailOutboxId, TxtDetailRequestId, TxtDetailBatchId, TxtDetailRecipient, TxtDetailMessageKind, TxtDetailSource, TxtDetailAssignedDevice, TxtDetailStatus, TxtDetailAttempts, TxtDetailProviderMessageId, TxtDetailProviderStatus, TxtDetailDiagnostic, TxtDetailCreatedUtc, TxtDetailCompletedUtc}
            input.Text = String.Empty
        Next
        MemoQueueUserMessage.Text = "اختر رسالة من الطابور."
        ApplyQueueBatchCommandVisibility(Nothing)
        ResetQueueTechnicalDetails()
    End Sub
    ''' <summary>
    ''' The value is treated as UTC whatever its Kind is, then shown in the machine's local time
    ''' with an invariant format.
    ''' </summary>
    Private Shared Function FormatUtc(value As Date) As String
        Dim utc = DateTime.SpecifyKind(value, DateTimeKind.Utc)
        Return utc.ToLocalTime().ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ShortBatchReference(batchId As Guid?) As String
        If Not batchId.HasValue OrElse batchId.Value = Guid.Empty Then
            Return String.Empty
        End If
        ' The first eight hex digits of the "N" form, which BatchReferenceMatches accepts as a
        ' prefix filter.
        Return batchId.Value.ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' A blank filter matches every row. A null, unparseable or empty batch id never matches. A
    ''' full GUID in any parseable form must match exactly.
    ''' </summary>
    Friend Shared Function BatchReferenceMatches(value As Object, filterText As String) As Boolean
        If String.IsNullOrWhiteSpace(filterText) Then
            Return True
        End If
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return False
        End If

        Dim batchId As Guid
        If TypeOf value Is Guid Then
            batchId = DirectCast(value, Guid)
        ElseIf Not Guid.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), batchId) Then
            Return False
        End If
        If batchId = Guid.Empty Then
            Return False
        End If

        Dim query = filterText.Trim()
        Dim exact As Guid
        If Guid.TryParse(query, exact) Then
            Return exact = batchId
        End If

        ' Hyphens are removed, then 1 to 32 hex digits are compared as a case-insensitive prefix
        ' of the "N" form. For "a1b2-C3" against an id starting "a1b2c3d4", the text becomes
        ' "a1b2C3" and matches. A filter of only "-" becomes empty and matches nothing.
        Dim hexOnly = query.Replace("-", String.Empty)
        If hexOnly.Length = 0 OrElse hexOnly.Length > 32 Then
            Return False
        End If
        For Each c In hexOnly
            If Not Uri.IsHexDigit(c) Then
                Return False
            End If
        Next

        Return batchId.ToString("N").StartsWith(hexOnly, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Maps session status onto the codes ApplyQrUiState understands. Unknown becomes "Failed" so a
    ''' retry is offered, and any unlisted status becomes "Idle", which hides the QR group.
    ''' </summary>
    Private Shared Function QrStateCode(status As SilaWhatsAppSessionStatus) As String
        Select Case status
            Case SilaWhatsAppSessionStatus.Connecting,
                 SilaWhatsAppSessionStatus.NeedScan,
                 SilaWhatsAppSessionStatus.NeedPasskey
                Return "Waiting"
            Case SilaWhatsAppSessionStatus.Connected
                Return "Connected"
            Case SilaWhatsAppSessionStatus.LoggedOut,
                 SilaWhatsAppSessionStatus.Expired
                Return "Expired"
            Case SilaWhatsAppSessionStatus.Unknown
                Return "Failed"
            Case Else
                Return "Idle"
        End Select
    End Function

    ''' <summary>
    ''' Reads UTF-8 text and skips the first line as a header, so a header-only file returns an
    ''' empty list. Lines with fewer than three values are skipped and extra values are ignored. An
    ''' account id that fails to parse stays 0, and every row starts selected.
    ''' </summary>
    Private Shared Function ReadCsv(pathValue As String) As List(Of VelratoWhatsAppImportInput)
        Dim result As New List(Of VelratoWhatsAppImportInput)
        Dim lines = File.ReadAllLines(pathValue, System.Text.Encoding.UTF8)
        For index = 1 To lines.Length - 1
            Dim values = SilaWhatsAppCenterPresenter.ParseCsvLine(lines(index))
            If values.Count >= 3 Then
                Dim accountId As Long
                Long.TryParse(values(0).Trim(), accountId)
                result.Add(New VelratoWhatsAppImportInput() With {
                    .AccountId = accountId,
                    .Name = values(1).Trim(),
                    .Phone = values(2).Trim(),
                    .Selected = True
                })
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' FileShare.ReadWrite lets the workbook be read while another program holds it open. Only the
    ''' first three columns of each row after the header are used. Null cells become empty strings,
    ''' and unlike ReadCsv the name and phone are not trimmed.
    ''' </summary>
    Private Shared Function ReadExcel(pathValue As String) As List(Of VelratoWhatsAppImportInput)
        Dim result As New List(Of VelratoWhatsAppImportInput)
        Using stream = File.Open(pathValue, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
                Dim first = True
                Do While reader.Read()
                    If first Then
                        first = False
                        Continue Do
                    End If
                    Dim accountId As Long
                    Long.TryParse(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture), accountId)
                    result.Add(New VelratoWhatsAppImportInput() With {
                        .AccountId = accountId,
                        .Name = Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture),
                        .Phone = Convert.ToString(reader.GetValue(2), CultureInfo.InvariantCulture),
                        .Selected = True
                    })
                Loop
            End Using
        End Using
        Return result
    End Function
End Class
