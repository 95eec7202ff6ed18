' Handles session administration for the WhatsApp center form: linking an existing session by key
' or link, deleting the current session, and finishing a deletion left pending on the runtime.
' Each handler first passes VerifySessionAdmin, then brackets its remote work with BeginOperation
' and a Finally that calls EndOperation, so EndOperation runs only after BeginOperation returned
' True. Remote calls go through _runtime with _uiCancellation.Token, and after each await the
' _closing flag is checked so a closing form gets no further status or QR updates.
' _currentSessionId is the shared state: linking sets it, deletion clears it.
Imports DevExpress.XtraEditors

Partial Public Class FrmWhatsAppCenter
    Inherits XtraForm

#Region "Session linking and deletion"
    ''' <summary>
    ''' Links in preview-then-confirm order: the preview call only looks the key up, and
    ''' LinkSessionAsync receives that preview object, so nothing is bound until the user answers
    ''' Yes.
    ''' </summary>
    Private Async Sub BtnLinkExistingSession_Click(sender As Object, e As EventArgs) Handles BtnLinkExistingSession.Click
        If Not VerifySessionAdmin(True) Then Return

        If String.IsNullOrWhiteSpace(TxtExistingSession.Text) Then
            SetStatus("الصق مفتاح الجلسة أو رابطها من موقع واتساب في «جلسة موجودة»، ثم اضغط «ربط جلسة».")
            ' Focus is set only when the session group is shown, since focusing a control inside a
            ' hidden group has no visible effect.
            If SessionGroup.Visible Then TxtExistingSession.Focus()
            Return
        End If
        ' If BeginOperation returns False the click ends before any remote call, and the Finally
        ' with EndOperation is never entered.
        If Not BeginOperation() Then Return

        Try
            Dim link As VelratoWhatsAppSessionLinkPreview

            ' ── Phase 1: Look up the entered session key ───────────────────────────────
            EnsureIndependentDevice()
            SetStatus("جارٍ البحث عن الجلسة في حساب سيلا...")
            ' The text box content is passed as typed; the returned preview describes what linking
            ' would replace.
            link = Await _runtime.PreviewLinkSessionAsync(TxtExistingSession.Text, _uiCancellation.Token)

            ' ── Phase 2: Ask for confirmation ────────────────────────────────────────────
            ' The warning icon is used when linking replaces another session or other
            ' devices are already bound.
            Dim willReplaceExisting = link.ReplacesOtherSession OrElse link.OtherDevicesBound > 0
            Dim confirmation = LinkConfirmationText(link)
            ' Example: ReplacesOtherSession False with OtherDevicesBound 2 still shows the warning
            ' icon; only when both are false (zero devices) is the question icon used. Any answer
            ' other than Yes leaves nothing linked.
            If XtraMessageBox.Show(Me, confirmation, "ربط جلسة موجودة",
                                   MessageBoxButtons.YesNo,
                                   If(willReplaceExisting, MessageBoxIcon.Warning, MessageBoxIcon.Question)) <> DialogResult.Yes Then
                SetStatus("لم يتم الربط.")
                Return
            End If

            ' ── Phase 3: Link the confirmed session ──────────────────────────────────────
            Dim linked As VelratoWhatsAppSessionLinkResult
            SetStatus("جارٍ ربط الجلسة...")
            linked = Await _runtime.LinkSessionAsync(link, _uiCancellation.Token)
            ' If the form began closing during the await, returning here skips all UI updates
            ' while Finally still runs EndOperation.
            If _closing Then Return

            ' ── Phase 4: Make the linked session current and start the worker ──────────
            TxtExistingSession.Text = String.Empty
            ' The delete paths later read this id, so it must point at the newly linked session.
            _currentSessionId = linked.SessionId
            ' The worker is started before choosing the status text; when it is not running, its
            ' own UserMessageArabic replaces the success message.
            Dim worker = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()

            ' ── Phase 5: Connect the session to WhatsApp if not already connected ───────
            If linked.Status = SilaWhatsAppSessionStatus.Connected Then
                ' An already connected session needs no QR code, so any previously shown code is
                ' cleared.
                ShowQrPayload(Nothing)
                SetStatus(If(worker.IsRunning, "تم ربط الجلسة وهي متصلة وجاهزة للإرسال.", worker.UserMessageArabic))
            Else
                ' A null connection or any status other than Connected falls through to the
                ' scan-the-QR message, and ShowQrPayload then receives Nothing for a null result.
                Dim connection = Await _runtime.ConnectSessionAsync(linked.SessionId, _uiCancellation.Token)
                If _closing Then Return

                ShowQrPayload(connection?.QrPayload)
                SetStatus(If(connection IsNot Nothing AndAlso connection.Status = SilaWhatsAppSessionStatus.Connected,
                    "تم ربط الجلسة وهي متصلة وجاهزة للإرسال.",
                    "تم ربط الجلسة. امسح رمز QR الظاهر في هذه الصفحة لإكمال الاتصال."))
            End If
        Catch ex As OperationCanceledException
            ' Closing before the operation completes is expected; do not show an error.
        Catch ex As Exception
            ' The session id is re-read before the error is shown, so _currentSessionId reflects
            ' the runtime whichever step threw, including after it was set above.
            RefreshSessionIdQuietly()
            If Not _closing Then ShowOperationFailure(ex, "تعذر ربط الجلسة الموجودة.", "WA_SESSION_LINK_FAILED")
        Finally
            EndOperation()
        End Try
        If Not _closing Then RefreshConnectionStatus()
    End Sub

    ''' <summary>
    ''' Tells the user that the bound session no longer exists in WhatsApp
    ''' and offers to unlink it from this device.
    ''' </summary>
    Private Async Sub OfferUnlinkMissingSession()
        ' Does nothing on a disposed form or when no session is bound; VerifySessionAdmin is
        ' called with False here, unlike the button handlers.
        If IsDisposed OrElse Disposing OrElse String.IsNullOrWhiteSpace(_currentSessionId) Then Return
        If Not VerifySessionAdmin(False) Then Return
        Dim message =
            "هذه الجلسة لم تعد موجودة في حساب واتساب (ربما حُذفت من الموقع)." & Environment.NewLine &
            "هل تريد إزالة ربطها من هذا الجهاز الآن؟ بعدها اربط جلسة موجودة أو أنشئ جلسة جديدة."
        If XtraMessageBox.Show(Me, message, "الجلسة غير موجودة",
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Return
        ' Yes goes to the same deletion routine the delete button uses, including its
        ' BeginOperation guard.
        Await DeleteCurrentSessionAsync()
    End Sub


    Private Async Sub BtnDeleteSession_Click(sender As Object, e As EventArgs) Handles BtnDeleteSession.Click
        If String.IsNullOrWhiteSpace(_currentSessionId) OrElse Not VerifySessionAdmin(True) Then Return
        ' Deletion also needs a runtime that reports it can administer sessions; otherwise only a
        ' status is shown and no confirmation is asked.
        If _runtime Is Nothing OrElse Not _runtime.CanAdministerSessions Then
            SetStatus("حذف الجلسات غير متاح الآن من هذا الجهاز. أعد المحاولة لاحقًا أو تواصل مع الدعم الفني.")
            Return
        End If
        If XtraMessageBox.Show("حذف الجلسة إجراء نهائي. هل تريد المتابعة؟", "تأكيد الحذف",
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        Await DeleteCurrentSessionAsync()
    End Sub

    Private Async Function DeleteCurrentSessionAsync() As Task
        ' Both callers arrive here after a modal prompt; an empty id or a refused BeginOperation
        ' returns without touching the runtime or refreshing status.
        If String.IsNullOrWhiteSpace(_currentSessionId) OrElse Not BeginOperation() Then Return
        Try
            Await _runtime.DeleteSessionAsync(_currentSessionId, _uiCancellation.Token)
            ' The id is cleared right after the remote delete and before the _closing check, so
            ' even a closing form forgets the deleted session.
            _currentSessionId = Nothing
            If _closing Then Return
            ShowQrPayload(Nothing)
            SetStatus("تم حذف الجلسة. يمكنك إنشاء جلسة جديدة.")
        Catch ex As OperationCanceledException
            ' Closing before the operation completes is expected; do not show an error.
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر حذف الجلسة.", "WA_SESSION_DELETE_FAILED")
        Finally
            EndOperation()
        End Try
        If Not _closing Then RefreshConnectionStatus()
    End Function

#End Region

    ''' <summary>
    ''' Completes the pending deletion of the previous session. If that does not
    ''' succeed and local unlinking is allowed, offers to remove the session from
    ''' this device only.
    ''' </summary>
    Private Async Sub BtnCompleteDeletion_Click(sender As Object, e As EventArgs) Handles BtnCompleteDeletion.Click
        If Not VerifySessionAdmin(True) OrElse Not BeginOperation() Then Return
        Try
            SetStatus("جارٍ إكمال حذف الجلسة السابقة...")
            ' The result carries Completed, an optional user message, and whether unlinking on
            ' this device alone is permitted.
            Dim pending = Await _runtime.CompletePendingDeletionAsync(_uiCancellation.Token)
            If _closing Then Return

            If pending.Completed Then
                ' A blank runtime message falls back to the built-in text for each outcome.
                SetStatus(If(String.IsNullOrWhiteSpace(pending.UserMessageArabic),
                    "تم حذف الجلسة السابقة. يمكنك الآن إنشاء جلسة جديدة.",
                    pending.UserMessageArabic))
            Else
                SetStatus(If(String.IsNullOrWhiteSpace(pending.UserMessageArabic),
                    "تعذر إكمال حذف الجلسة الآن. أعد المحاولة بعد قليل.",
                    pending.UserMessageArabic))

                ' The device-only fallback is offered only when the runtime permits it, and only
                ' OK proceeds.
                If pending.CanUnlinkLocally Then
                    If XtraMessageBox.Show(Me,
                            "تعذر حذف الجلسة من حساب واتساب. أزلها من هذا الجهاز فقط ثم أنشئ جلسة جديدة؟",
                            "إكمال الحذف",
                            MessageBoxButtons.OKCancel,
                            MessageBoxIcon.Warning) = DialogResult.OK Then

                        ' Task.Run keeps the UI thread free while the local unlink runs.
                        Dim runtime = _runtime
                        ' _runtime is copied to a local first so the background lambda uses the
                        ' reference read on the UI thread.
                        Dim succeeded = Await Task.Run(Function() runtime.UnlinkPendingDeletionLocally())
                        ' The form may have started closing while the background unlink ran, so
                        ' status is not written then.
                        If _closing Then Return

                        If succeeded Then
                            SetStatus("تمت إزالة الجلسة السابقة من هذا الجهاز. يمكنك الآن إنشاء جلسة جديدة.")
                        Else
                            SetStatus("تعذرت إزالة الجلسة السابقة من هذا الجهاز. أعد المحاولة أو تواصل مع الدعم الفني.")
                        End If
                    End If
                End If
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not _closing Then ShowOperationFailure(ex, "تعذر إكمال حذف الجلسة السابقة. أعد المحاولة بعد قليل.", "WA_SESSION_PENDING_DELETION_FAILED")
        Finally
            EndOperation()
        End Try
        If Not _closing Then RefreshConnectionStatus()
    End Sub
End Class
