' Event handlers for administering the WhatsApp session: rotating the protected session key,
' settling a pending rotation either with a new key or by deleting the session, reading the
' session account, applying advanced settings, and reloading a log page. Most handlers follow the
' same path: an admin check, a Yes/No confirmation, the BeginOperation guard, an awaited _runtime
' call using _uiCancellation.Token, and an EndOperation in Finally. After each await, _closing is
' checked before any control is touched. Failures go through ShowOperationFailure with an error
' code, and cancellation is swallowed.
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmWhatsAppCenter
    Inherits XtraForm

    Private Async Sub BtnRegenerateSessionKey_Click(sender As Object, e As EventArgs) _
        Handles BtnRegenerateSessionKey.Click
        ' The admin check runs before the confirmation dialog, so a caller who fails it returns
        ' without seeing the prompt.
        If Not VerifySessionAdmin(True) Then Return
        If XtraMessageBox.Show(
            "سيتم تدوير مفتاح الجلسة المحمي. هل تريد المتابعة؟",
            "تأكيد تدوير المفتاح",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        ' BeginOperation is called outside the Try, so when it refuses, EndOperation in Finally is
        ' never reached and the two calls stay paired.
        If Not BeginOperation() Then Return

        Try
            Await _runtime.RegenerateSessionKeyAsync(_uiCancellation.Token)
            ' The form may have started closing during the await, so labels are only written when
            ' it has not.
            If _closing Then Return
            LblRecoveryState.Text = "تم تدوير مفتاح الجلسة وحفظه محميًا."
            SetStatus("تم تدوير مفتاح الجلسة وحفظه محميًا.")
        Catch ex As OperationCanceledException
            ' Returning from the Catch still runs Finally, so EndOperation happens even on
            ' cancellation.
            Return
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر تدوير مفتاح الجلسة.", "WA_SESSION_KEY_ROTATION_FAILED")
        Finally
            ' The recovery state is refreshed after success and after failure alike.
            If Not _closing Then RefreshRecoveryState()
            EndOperation()
        End Try
    End Sub

    Private Async Sub BtnResolveRecoveryByRegenerate_Click(sender As Object, e As EventArgs) _
        Handles BtnResolveRecoveryByRegenerate.Click
        If Not VerifySessionAdmin(True) Then Return
        If XtraMessageBox.Show(
            "هل تريد استكمال التدوير المعلق بمفتاح جديد؟",
            "تأكيد الاسترداد",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        If Not BeginOperation() Then Return

        Try
            ' No success message is set here; the visible outcome comes from RefreshRecoveryState
            ' in Finally.
            Await _runtime.ResolvePreparedSessionKeyByRegenerateAsync(_uiCancellation.Token)
        Catch ex As OperationCanceledException
            Return
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر استكمال التدوير المعلق.", "WA_SESSION_KEY_RECOVERY_FAILED")
        Finally
            If Not _closing Then RefreshRecoveryState()
            EndOperation()
        End Try
    End Sub

    Private Async Sub BtnResolveRecoveryByDelete_Click(sender As Object, e As EventArgs) _
        Handles BtnResolveRecoveryByDelete.Click
        If Not VerifySessionAdmin(True) Then Return
        If XtraMessageBox.Show(
            "سيتم حذف الجلسة لتسوية الاسترداد المعلق. هل تريد المتابعة؟",
            "تأكيد حذف الجلسة",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        If Not BeginOperation() Then Return

        Try
            Await _runtime.ResolvePreparedSessionKeyByDeleteAsync(_uiCancellation.Token)
            ' The session id is cleared before the _closing check, so the field reflects the
            ' deletion even when the form is closing.
            _currentSessionId = Nothing
            If _closing Then Return
            ShowQrPayload(Nothing)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر حذف الجلسة أثناء الاسترداد.", "WA_SESSION_KEY_RECOVERY_FAILED")
        Finally
            If Not _closing Then RefreshRecoveryState()
            EndOperation()
        End Try
        ' This code runs after Finally on success, failure and cancellation, because the
        ' cancellation Catch is empty. Only a closing form skips the connection refresh.
        If _closing Then Return
        RefreshConnectionStatus()
    End Sub

    Private Async Sub BtnRefreshSessionUser_Click(sender As Object, e As EventArgs) Handles BtnRefreshSessionUser.Click
        ' Unlike the key handlers, this read has no confirmation and no BeginOperation guard.
        If Not VerifySessionAdmin(True) Then Return
        Try
            Dim user = Await _runtime.ReadSessionUserAsync(_uiCancellation.Token)
            If _closing Then Return
            ' A Nothing user blanks all three fields rather than leaving stale values.
            TxtSessionUserName.Text = If(user Is Nothing, String.Empty, user.Name)
            TxtSessionUserPhone.Text = If(user Is Nothing, String.Empty, user.Id)
            TxtSessionUserStatus.Text = If(user Is Nothing, String.Empty, user.Lid)
            ' The time is the local clock, formatted with the invariant culture so the pattern
            ' does not vary by locale.
            TxtSessionUserLastRefresh.Text = Date.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر قراءة معلومات حساب الجلسة.", "WA_SESSION_USER_FAILED")
        End Try
    End Sub

    Private Async Sub BtnApplySessionSettings_Click(sender As Object, e As EventArgs) Handles BtnApplySessionSettings.Click
        If Not VerifySessionAdmin(True) Then Return
        ' Settings apply only to an existing session, so a blank id stops here with guidance.
        If String.IsNullOrWhiteSpace(_currentSessionId) Then
            SetStatus("لا توجد جلسة واتساب بعد. أنشئ الجلسة أولًا بزر «إنشاء جلسة» ثم امسح رمز QR.")
            Return
        End If

        Dim request As SilaWhatsAppSessionUpdateRequest = Nothing
        Try
            ' The proxy text is captured before ClearSensitiveInput runs and is passed to the
            ' request builder explicitly.
            Dim proxyAddress As String = OptionalText(TxtProxyAddress.Text)
            ClearSensitiveInput()
            request = BuildSessionUpdateRequest(proxyAddress)
            If IsEmptyUpdate(request) Then
                SetStatus("اختر إعدادًا واحدًا على الأقل لتحديثه.")
                Return
            End If
            ' The extra confirmation is asked only when read-incoming is being turned on and has
            ' not been confirmed yet. This code sets the flag and never clears it.
            If request.ReadIncomingMessages.HasValue AndAlso
               request.ReadIncomingMessages.Value AndAlso
               Not _readIncomingConfirmed Then
                If Not ConfirmReadIncomingMessages() Then
                    request.ProxyUrl = Nothing
                    Return
                End If
                _readIncomingConfirmed = True
            End If

            ' Admin rights are checked again just before sending. A failure becomes an exception
            ' that is reported with its own code.
            If Not VerifySessionAdmin(False) Then
                Throw New UnauthorizedAccessException("WA_ADMIN_REQUIRED")
            End If
            Await _runtime.UpdateAdvancedSessionAsync(request, _uiCancellation.Token)
            If _closing Then Return
            SetStatus("تم تحديث إعدادات الجلسة.")
            ResetSessionSettingsInputs()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر اعتماد إعدادات الجلسة. أعد المحاولة.", "WA_SESSION_SETTINGS_FAILED")
        Finally
            ' ProxyUrl is cleared on every exit path, including the early Returns inside the Try.
            If request IsNot Nothing Then request.ProxyUrl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This is an Async Sub wrapper, so callers fire the reload without awaiting it, and nothing
    ''' here catches its exceptions.
    ''' </summary>
    Private Async Sub ReloadLogsPage(pageNumber As Integer)
        Await ReloadLogPageAsync(pageNumber)
    End Sub

End Class
