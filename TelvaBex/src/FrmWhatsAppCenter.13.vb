' Verifies WhatsApp numbers for a single recipient and for the selected bulk rows, polls the
' linked session's QR status on a timer, and reconnects the session on request. Shared flags and
' counters carry state across awaits. In-flight flags block overlapping runs. Generation numbers
' and a cancellation source let late results be dropped. Failure counters decide when to renew the
' QR or report an error.
Imports ZaldaTor.Core

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnIndividualVerify_Click(sender As Object, e As EventArgs) Handles BtnIndividualVerify.Click
        ' The click is ignored while an individual verification or command is running, when there
        ' is no runtime, or when RecheckDailyAccess(True) fails.
        If _individualVerificationInFlight OrElse _individualCommandInFlight OrElse _runtime Is Nothing OrElse Not RecheckDailyAccess(True) Then Return
        Dim verificationGeneration As Long
        Dim verificationNumber As String = String.Empty
        Try
            NormalizeIndividualPhone()
            If Not EnsureIndividualRecipient() Then Return
            ' Normalization runs again after EnsureIndividualRecipient, so the number read below
            ' matches whatever recipient state that call leaves.
            NormalizeIndividualPhone()
            If String.IsNullOrWhiteSpace(TxtNormalizedMobile.Text) Then Throw New InvalidOperationException("WA_RECIPIENT_REQUIRED")
            InvalidateIndividualPreview(False)
            verificationNumber = TxtNormalizedMobile.Text
            ' The generation and number are captured before the await. IsVerificationResultCurrent
            ' then compares them with the live values, so a result for an edited number, or one
            ' arriving while the form closes, is discarded.
            verificationGeneration = _individualVerificationGeneration
            _individualVerificationInFlight = True
            BtnIndividualVerify.Enabled = False
            Dim result = Await SilaWhatsAppCenterPresenter.VerifyPhoneAsync(verificationNumber, AddressOf VerifyCurrentPhoneAsync)
            If Not SilaWhatsAppCenterPresenter.IsVerificationResultCurrent(
                verificationGeneration,
                _individualVerificationGeneration,
                verificationNumber,
                TxtNormalizedMobile.Text,
                _closing OrElse IsDisposed OrElse Disposing) Then Return
            _individualVerificationState = result
            LblIndividualVerificationState.Text = SilaWhatsAppCenterPresenter.PhoneVerificationStateText(_individualVerificationState)
            InvalidateIndividualPreview(False)
        Catch ex As Exception
            ' A zero generation skips the staleness check. This covers exceptions thrown before
            ' the snapshot was taken, so those errors are always shown.
            If verificationGeneration > 0 AndAlso Not SilaWhatsAppCenterPresenter.IsVerificationResultCurrent(
                verificationGeneration,
                _individualVerificationGeneration,
                verificationNumber,
                TxtNormalizedMobile.Text,
                _closing OrElse IsDisposed OrElse Disposing) Then Return
            _individualVerificationState = SilaWhatsAppPhoneVerificationState.Unverified
            LblIndividualVerificationState.Text = SilaWhatsAppCenterPresenter.PhoneVerificationStateText(_individualVerificationState)
            ShowSafeError("تعذر التحقق من الرقم الآن.", SafeOperationCode(ex, "WA_PHONE_VERIFICATION_FAILED"))
        Finally
            ' The flag is cleared on every path, but the button is re-enabled only while the form
            ' is still alive.
            _individualVerificationInFlight = False
            If Not IsDisposed AndAlso Not Disposing Then BtnIndividualVerify.Enabled = True
        End Try
    End Sub

    Private Async Sub BtnVerifyRecipients_Click(sender As Object, e As EventArgs) Handles BtnVerifyRecipients.Click
        If _runtime Is Nothing OrElse Not RecheckDailyAccess(True) Then Return
        ' Any earlier bulk run is cancelled first. The new source is kept in the shared field so
        ' that other code can cancel this run.
        CancelBulkVerificationForMutation()
        Dim cancellation As New Threading.CancellationTokenSource()
        _bulkVerificationCancellation = cancellation
        ' TryApplyBulkVerificationResult receives this generation so it can reject results when
        ' the rows are rebuilt mid-run.
        Dim rowGeneration = _bulkRowsGeneration
        SetBulkEditingEnabled(False)
        Try
            ' The snapshots are built with ToList before the first await, so edits to _bulkRows
            ' during verification do not change what is iterated.
            Dim rows = _bulkRows.
                Where(Function(item) item.Selected AndAlso item.IsEligible).
                Select(Function(item) CreateBulkVerificationSnapshot(item)).
                ToList()
            For Each row In rows
                ' Numbers are checked one at a time, and cancellation or closing is tested before
                ' each one.
                If cancellation.IsCancellationRequested OrElse _closing OrElse IsDisposed OrElse Disposing Then Exit For
                Dim number = row.RecipientE164
                Dim result = Await SilaWhatsAppCenterPresenter.VerifyPhoneAsync(number, Function(item) _runtime.CheckWhatsAppPhoneAsync(item, cancellation.Token))
                ' The grid is rebound only when a result was actually applied.
                If Not cancellation.IsCancellationRequested AndAlso TryApplyBulkVerificationResult(row, result, rowGeneration) Then
                    BindBulkRowsWithoutInvalidation()
                End If
            Next
        Catch _e As OperationCanceledException
        Catch ex As Exception
            ShowSafeError("تعذر إكمال التحقق من قائمة الأرقام.", SafeOperationCode(ex, "WA_PHONE_VERIFICATION_FAILED"))
        Finally
            ' Only the run that still owns the field clears it and re-enables editing. A newer run
            ' that replaced it keeps editing disabled, yet this run's source is still disposed.
            If ReferenceEquals(_bulkVerificationCancellation, cancellation) Then
                _bulkVerificationCancellation = Nothing
                If Not IsDisposed AndAlso Not Disposing Then SetBulkEditingEnabled(True)
            End If
            cancellation.Dispose()
        End Try
    End Sub

    Private Async Sub QrStatusTimer_Tick(sender As Object, e As EventArgs) Handles QrStatusTimer.Tick
        ' For a non-administrator, polling stops for good and the QR is cleared.
        If Not SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber) Then
            QrStatusTimer.Enabled = False
            ShowQrPayload(Nothing)
            Return
        End If
        ' A tick is skipped while the previous refresh is still awaiting.
        If _qrRefreshInFlight OrElse _runtime Is Nothing OrElse String.IsNullOrWhiteSpace(_currentSessionId) OrElse _closing Then Return
        _qrRefreshInFlight = True
        Try
            Dim status = Await _runtime.RefreshSessionStatusAsync(_currentSessionId, _uiCancellation.Token)
            ApplyQrUiState(QrStateCode(status.Status))
            _qrStatusFailureTicks = 0
            If status.Status = SilaWhatsAppSessionStatus.NeedScan Then
                ' Consecutive NeedScan ticks are counted. On reaching QrRenewTicks the counter
                ' resets and a reconnect fetches a fresh QR payload. Any other status resets the
                ' counter.
                _qrStaleTicks += 1
                If _qrStaleTicks >= QrRenewTicks Then
                    _qrStaleTicks = 0
                    Dim connection = Await _runtime.ConnectSessionAsync(_currentSessionId, _uiCancellation.Token)
                    If connection IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(connection.QrPayload) AndAlso Not _closing Then ShowQrPayload(connection.QrPayload)
                End If
            Else
                _qrStaleTicks = 0
            End If
            If status.Status = SilaWhatsAppSessionStatus.Connected Then
                RefreshConnectionStatus()
                ' A connected session also makes sure the application worker host is running and
                ' shows its message if it is not.
                Dim workerStart = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
                If Not workerStart.IsRunning Then SetStatus(workerStart.UserMessageArabic)
            End If
        Catch _e As OperationCanceledException
            ' Cancelling the UI token ends polling.
            QrStatusTimer.Enabled = False
        Catch refused As VelratoWhatsAppSeatRefusedException
            ' A refused seat stops polling, clears the QR and shows the refusal text in both the
            ' QR label and the status bar.
            RecordCenterFailure(refused, "WA_RESOURCE_SEAT_REQUIRED")
            QrStatusTimer.Enabled = False
            ShowQrPayload(Nothing)
            RefreshConnectionStatus()
            LblQrState.Text = VelratoWhatsAppFailureDiagnostics.SeatRefusalUserMessage(refused.DenialCode)
            SetStatus(LblQrState.Text)
        Catch ex As Exception
            RecordCenterFailure(ex, "WA_QR_STATUS_REFRESH_FAILED")
            ' Failures 1 to 7 are only recorded, and the 8th shows the Failed state. The counter
            ' then restarts while the timer keeps running, so the message repeats every 8 further
            ' failures.
            _qrStatusFailureTicks += 1
            If _qrStatusFailureTicks >= 8 Then
                _qrStatusFailureTicks = 0
                ApplyQrUiState("Failed")
                SetStatus("تعذر تحديث حالة رمز الربط. اضغط «عرض QR» للمحاولة مرة أخرى.")
            End If
        Finally
            _qrRefreshInFlight = False
        End Try
    End Sub

    Private Async Sub BtnRetryQr_Click(sender As Object, e As EventArgs) Handles BtnRetryQr.Click
        If Not VerifyAdministrator() Then Return
        ' Only administrators can trigger a reconnect of the current session.
        Await ConnectCurrentSessionAsync()
    End Sub

End Class
