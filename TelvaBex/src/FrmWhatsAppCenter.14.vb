' Lets an administrator create, link, disconnect and restart WhatsApp sessions from the form. Each
' handler follows the same pattern. It checks its guards, then calls BeginOperation and awaits a
' _runtime call with _uiCancellation.Token. When that returns, it stops if _closing is set, and
' otherwise updates the QR display and status text. Cancellation is ignored without a message, any
' other exception goes to ShowOperationFailure, and EndOperation runs in Finally.
' RefreshConnectionStatus runs last unless the form is closing. _currentSessionId is the shared
' state: creating a session sets it, and connecting and disconnecting read it.
Imports DevExpress.XtraEditors

Partial Public Class FrmWhatsAppCenter
    Inherits XtraForm

    Private Async Sub BtnCreateSession_Click(sender As Object, e As EventArgs) Handles BtnCreateSession.Click
        ' A False result exits before any input is checked or any operation is opened.
        If Not VerifySessionAdmin(True) Then
            Return
        End If

        If String.IsNullOrWhiteSpace(TxtSessionName.Text) Then
            SetStatus("أدخل اسم الجلسة أولًا.")
            TxtSessionName.Focus()
            Return
        End If

        Dim normalizedPhone As String
        ' Only ArgumentException from Normalize is treated as a bad number; any other exception
        ' type escapes this Async Sub.
        Try
            normalizedPhone = VelratoWhatsAppE164.Normalize(TxtPhone.Text)
        Catch ex As ArgumentException
            SetStatus("أدخل رقم هاتف واتساب صحيحًا، مثل 0912345678 أو الرقم الدولي.")
            TxtPhone.Focus()
            Return
        End Try

        ' Validation comes first, so rejected input never opens an operation that would later need
        ' EndOperation.
        If Not BeginOperation() Then
            Return
        End If

        ' This stays Nothing until CreateSessionAsync returns. The catch block uses it to tell a
        ' failed create apart from a session that was saved but could not be linked.
        Dim createdSessionId As String = Nothing

        Try
            EnsureIndependentDevice()
            SetStatus("جارٍ إنشاء الجلسة وتجهيز رمز الربط...")
            Dim createdSession = Await _runtime.CreateSessionAsync(New VelratoWhatsAppSessionCreateRequest With {
                .Name = TxtSessionName.Text.Trim(),
                .PhoneNumber = normalizedPhone
            }, _uiCancellation.Token)
            createdSessionId = createdSession.SessionId
            ' It is set before connecting, so a later ConnectCurrentSessionAsync still targets
            ' this session if the connect step below fails.
            _currentSessionId = createdSessionId

            Dim connectionResult = Await _runtime.ConnectSessionAsync(createdSessionId, _uiCancellation.Token)
            If connectionResult Is Nothing Then
                Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
            End If
            ' Returning inside Try still runs EndOperation in Finally, and the _closing check
            ' after End Try then skips the status refresh.
            If _closing Then
                Return
            End If
            ShowQrPayload(connectionResult.QrPayload)
            ' There are three outcomes. Connected starts the worker host and shows its message if
            ' it isn't running. A QR payload without a connection asks the user to scan. Neither
            ' of these throws, and the catch then reports WA_SESSION_CONNECT_FAILED because
            ' createdSessionId is already set.
            If connectionResult.Status = SilaWhatsAppSessionStatus.Connected Then
                SetStatus("الجلسة متصلة وجاهزة للإرسال.")
                Dim serviceStart = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
                If Not serviceStart.IsRunning Then
                    SetStatus(serviceStart.UserMessageArabic)
                End If
            ElseIf Not String.IsNullOrWhiteSpace(connectionResult.QrPayload) Then
                SetStatus("تم إنشاء الجلسة. امسح رمز QR الظاهر في هذه الصفحة.")
            Else
                Throw New InvalidOperationException("WA_QR_PAYLOAD_UNAVAILABLE")
            End If
            ' The inputs are cleared only on success; after a failure they stay so they can be
            ' corrected.
            TxtSessionName.Text = String.Empty
            TxtPhone.Text = String.Empty
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' The empty catch above swallows OperationCanceledException; other failures are shown
            ' only while the form stays open.
            If Not _closing Then
                ShowOperationFailure(ex,
                                     If(createdSessionId Is Nothing,
                                        "تعذر إنشاء جلسة واتساب. راجع البيانات أو تواصل مع الدعم.",
                                        "تم حفظ الجلسة، لكن تعذر تجهيز رمز الربط. اضغط «عرض QR» لإعادة المحاولة."),
                                     If(createdSessionId Is Nothing, "WA_SESSION_CREATE_FAILED", "WA_SESSION_CONNECT_FAILED"))
            End If
        Finally
            EndOperation()
        End Try

        If _closing Then
            Return
        End If
        ' This also runs after a failure, so the displayed connection state is refreshed either
        ' way.
        RefreshConnectionStatus()
    End Sub

    Private Async Sub BtnConnectSession_Click(sender As Object, e As EventArgs) Handles BtnConnectSession.Click
        Await ConnectCurrentSessionAsync()
    End Sub

    Private Async Function ConnectCurrentSessionAsync() As Task
        ' With no current session, or when BeginOperation returns False, the method exits without
        ' any status message.
        If String.IsNullOrWhiteSpace(_currentSessionId) OrElse Not BeginOperation() Then
            Return
        End If

        Try
            Dim result = Await _runtime.ConnectSessionAsync(_currentSessionId, _uiCancellation.Token)
            If _closing Then
                Return
            End If
            ' A Nothing result clears the QR and shows the "QR updated" message; here it is not
            ' treated as an error, unlike in the create path.
            ShowQrPayload(If(result Is Nothing, Nothing, result.QrPayload))
            SetStatus(If(result IsNot Nothing AndAlso result.Status = SilaWhatsAppSessionStatus.Connected,
                         "الجلسة متصلة وجاهزة للإرسال.",
                         "تم تحديث رمز QR؛ أكمل الربط من الهاتف."))
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then
                ShowOperationFailure(ex, "تعذر بدء ربط الجلسة.", "WA_SESSION_CONNECT_FAILED")
            End If
        Finally
            EndOperation()
        End Try
        If Not _closing Then
            RefreshConnectionStatus()
        End If
    End Function

    Private Async Sub BtnDisconnectSession_Click(sender As Object, e As EventArgs) Handles BtnDisconnectSession.Click
        ' The checks short-circuit in order: session, admin rights, confirmation dialog, then
        ' BeginOperation. The dialog therefore appears only when a session is selected and the
        ' admin check passes.
        If String.IsNullOrWhiteSpace(_currentSessionId) OrElse Not VerifySessionAdmin(True) OrElse
           XtraMessageBox.Show("هل تريد فصل الجلسة؟ لن تُحذف من الحساب.", "تأكيد الفصل",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes OrElse
           Not BeginOperation() Then
            Return
        End If

        Try
            Await _runtime.DisconnectSessionAsync(_currentSessionId, _uiCancellation.Token)
            If _closing Then
                Return
            End If
            ' The shown QR is cleared once the disconnect succeeds.
            ShowQrPayload(Nothing)
            SetStatus("تم فصل الجلسة.")
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then
                ShowOperationFailure(ex, "تعذر فصل الجلسة.", "WA_SESSION_DISCONNECT_FAILED")
            End If
        Finally
            EndOperation()
        End Try
        If Not _closing Then
            RefreshConnectionStatus()
        End If
    End Sub

    Private Async Sub BtnRestartSession_Click(sender As Object, e As EventArgs) Handles BtnRestartSession.Click
        If Not VerifySessionAdmin(True) OrElse
           XtraMessageBox.Show("هل تريد إعادة تشغيل جلسة واتساب؟", "تأكيد إعادة التشغيل",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes OrElse
           Not BeginOperation() Then
            Return
        End If
        Try
            ' Unlike connect and disconnect, this handler never reads _currentSessionId; the
            ' restart call takes only the cancellation token.
            Await _runtime.RestartAdvancedSessionAsync(_uiCancellation.Token)
            If _closing Then
                Return
            End If
            SetStatus("تم طلب إعادة تشغيل الجلسة.")
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then
                ShowOperationFailure(ex, "تعذر إعادة تشغيل الجلسة.", "WA_SESSION_RESTART_FAILED")
            End If
        Finally
            EndOperation()
        End Try
        If Not _closing Then
            RefreshConnectionStatus()
        End If
    End Sub

End Class
