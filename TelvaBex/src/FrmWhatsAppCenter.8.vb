' Runs the WhatsApp center form's startup, access gating, single-recipient send tab and bulk
' recipient list. Load and Shown read the signed-in user, hide administrator-only commands and
' check access, closing the form on denial. Shown then builds the runtime, wires the device-state
' reader, primes the combos and refreshes the views, and only then starts the background worker.
' On the individual tab, account and phone edits feed normalization and invalidate a cached
' preview, which GetOrCreateIndividualPreview rebuilds after validating. Bulk rows change through
' presenter import or manual-add calls, and each change is followed by BindBulkRows; selection
' changes first cancel any running verification.
Imports System.Globalization
Imports System.IO

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Puts the individual tab into archive mode. It keeps the caller's list in _archiveFiles,
    ''' clears any chosen account, and locks the attachment editor and kind combo, because the
    ''' archive files take the place of a single attachment. GetOrCreateIndividualPreview skips the
    ''' attachment snapshot while _archiveFiles is set.
    ''' </summary>
    Friend Sub ApplyArchiveDraft(files As List(Of SilaWhatsAppArchiveFile), message As String)
        ' A null or empty list is rejected before any field changes, so a failed call leaves the
        ' form as it was.
        If files Is Nothing OrElse files.Count = 0 Then Throw New ArgumentException("حدد ملفات للإرسال.")

        _archiveFiles = files
        ClearAccount()
        IndividualMessage.Text = message
        ' The editor shows a count instead of a path. For example, three files show "3" followed
        ' by the archive label.
        IndividualAttachment.Text = files.Count.ToString() & " ملف من الأرشيف"
        IndividualAttachment.Enabled = False
        CmbIndividualAttachmentKind.Enabled = False

        MainTabs.SelectedTabPage = TabIndividualSend
        ' Switching tabs alone does not list the files, so the archive preview is rebuilt
        ' explicitly here.
        RefreshArchiveSendPreview()
    End Sub

    ''' <summary>
    ''' Does nothing outside archive mode. Otherwise the memo shows the message, a blank line, then
    ''' one "file name — result text" line per file. UpdateIndividualLivePreview calls this last, so
    ''' in archive mode it overwrites the plain message that method has just written.
    ''' </summary>
    Private Sub RefreshArchiveSendPreview()
        If _archiveFiles Is Nothing Then Return
        MemoIndividualPreview.Text = IndividualMessage.Text &
            Environment.NewLine & Environment.NewLine &
            String.Join(Environment.NewLine, _archiveFiles.Select(Function(f) Path.GetFileName(f.LocalPath) & " — " & f.ResultText))

        LblIndividualPreviewAttachment.Text = "ملفات الأرشيف: " & _archiveFiles.Count.ToString()
    End Sub

    ''' <summary>
    ''' Reads the user number early so administrator-only commands are already hidden when the form
    ''' first appears. CheckOpeningAccess reads it again on Shown.
    ''' </summary>
    Private Sub FrmWhatsAppCenter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _authenticatedUserNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ApplyAdministratorCommandVisibility()
    End Sub

    ''' <summary>
    ''' The order matters. Access is checked first, and a failed runtime creation closes the form.
    ''' _deviceStateReader must be set before RefreshAllViews, because RefreshConnectionStatus
    ''' returns early while it is Nothing.
    ''' </summary>
    Private Sub FrmWhatsAppCenter_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Not CheckOpeningAccess() Then Return

        Dim runtimeResult As SilaWhatsAppRuntimeCreateResult = VelratoWhatsAppRuntimeComposition.TryCreate(Nothing, Nothing)
        If Not runtimeResult.Succeeded Then
            ShowSafeError(runtimeResult.UserMessageArabic, runtimeResult.DiagnosticCode)
            Close()
            Return
        End If

        _runtime = runtimeResult.Runtime
        ' The lambda reads _runtime each time it is invoked. Tests can replace it through
        ' SetDeviceStateReaderForTests.
        _deviceStateReader = Function() _runtime.ReadDeviceState()
        _runtime.RequestStatusSync()
        _partnerCredentialConfigured = runtimeResult.PartnerCredentialConfigured
        ApplyAdministratorCommandVisibility()
        CmbQueueStatus.SelectedIndex = 0
        ' Index 2 is chosen when ApplyIndividualDraft ran before the form was shown, which matches
        ' the index that method sets itself. Otherwise the default kind at index 0 is used.
        CmbIndividualAttachmentKind.SelectedIndex = If(_individualPreparedAttachment Is Nothing, 0, 2)
        CmbBulkAttachmentKind.SelectedIndex = 0
        ApplyBulkOptionState()
        ApplyQrUiState("Idle")
        UpdateIndividualLivePreview()
        RefreshAllViews()

        ' A worker that fails to start does not close the form; the only effect is a status
        ' message.
        Dim workerStartResult As SilaWhatsAppApplicationWorkerStartResult = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
        If Not workerStartResult.IsRunning Then
            SetStatus(workerStartResult.UserMessageArabic)
        End If
    End Sub

    ''' <summary>
    ''' Escape with no modifier keys first closes an open template editor, then an open rule editor.
    ''' Only when neither is open does it ask VelratoEscClose whether the whole form may close.
    ''' e.Handled marks each path that acts, so only one of them runs per key press.
    ''' </summary>
    Private Sub FrmWhatsAppCenter_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode <> Keys.Escape OrElse e.Modifiers <> Keys.None Then Return

        If TemplateEditGroup.Visible Then
            e.Handled = True
            CloseTemplateEditor()
            Return
        End If

        If RuleEditGroup.Visible Then
            e.Handled = True
            CloseRuleEditor()
            Return
        End If

        If VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Combines the legacy form-access flag and the current bar permission for the refreshed user
    ''' number, and lets the presenter decide. On denial it shows the error, closes the form and
    ''' returns False so Shown stops before building the runtime.
    ''' </summary>
    Private Function CheckOpeningAccess() As Boolean
        _authenticatedUserNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ApplyAdministratorCommandVisibility()
        Dim hasLegacyBarAccess As Boolean = GlobalVariables.FormAccess("الواتساب", False)
        Dim hasCurrentBarPermission As Boolean = VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(_authenticatedUserNumber)
        Dim accessResult As VelratoWhatsAppCenterAccessResult =
            SilaWhatsAppCenterPresenter.EvaluateAccess(_authenticatedUserNumber, hasLegacyBarAccess, hasCurrentBarPermission)
        If accessResult.Allowed Then Return True

        ShowSafeError(accessResult.UserMessageArabic, accessResult.DiagnosticCode)
        Close()
        Return False
    End Function

    ''' <summary>
    ''' For non-administrators, admin commands are hidden and their data is also dropped. The QR
    ''' timer stops, the QR payload and queue technical details are reset, the template and rule
    ''' grids are unbound and sensitive input is cleared. Every call ends by re-applying session
    ''' availability from the last known device state.
    ''' </summary>
    Friend Sub ApplyAdministratorCommandVisibility()
        Dim canAdministerWhatsApp As Boolean = SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber)
        BtnShowQueueTechnicalDetails.Visible = canAdministerWhatsApp
        TabTemplatesRules.PageVisible = canAdministerWhatsApp
        BtnToggleAdvanced.Visible = canAdministerWhatsApp

        If Not canAdministerWhatsApp Then
            QrGroup.Visible = False
            BtnRetryQr.Visible = False
            QrStatusTimer.Enabled = False
            AdvancedGroup.Visible = False
            ShowQrPayload(Nothing)
            ResetQueueTechnicalDetails()
            TemplatesGrid.DataSource = Nothing
            RulesGrid.DataSource = Nothing
            ClearSensitiveInput()
        End If

        ApplySessionAvailability(_lastDeviceState)
    End Sub

    ''' <summary>
    ''' Replaces any browsed file with the draft's prepared attachment and records the draft's
    ''' source kind and id. Verification goes back to NotRequested because the recipient is cleared,
    ''' so a checked verify box blocks sending until the new number is verified.
    ''' </summary>
    Friend Sub ApplyIndividualDraft(draft As SilaWhatsAppCenterDocumentDraft)
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))

        _individualAttachmentPath = Nothing
        _individualPreparedAttachment = draft.CreateAttachment()
        _individualPreparedSourceKind = draft.SourceKind
        _individualPreparedSourceId = draft.SourceId
        _individualVerificationState = SilaWhatsAppPhoneVerificationState.NotRequested

        ClearAccount()
        IndividualMessage.Text = draft.MessageText
        IndividualAttachment.Text = draft.DisplayFileName
        CmbIndividualAttachmentKind.SelectedIndex = 2
        MainTabs.SelectedTabPage = TabIndividualSend
        InvalidateIndividualPreview(True)

        ' Focus is only moved when the form is visible, because a draft can be applied before the
        ' form is shown.
        If Visible Then AccountName.Focus()
    End Sub

    ''' <summary>
    ''' Templates and rules load only for administrators, matching the tab that
    ''' ApplyAdministratorCommandVisibility hides from everyone else.
    ''' </summary>
    Private Sub RefreshAllViews()
        RefreshConnectionStatus()
        If SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber) Then
            RefreshTemplatesAndRules()
        End If
        RefreshQueue()
    End Sub

    ''' <summary>
    ''' Also handles the refresh button. A missing state, a state that does not exist or a blank
    ''' session id all count as "no session". Any exception is recorded with a fixed code and sets
    ''' the QR UI to Failed. In that case ApplySessionAvailability is skipped, so the previous
    ''' availability stays in force.
    ''' </summary>
    Private Sub RefreshConnectionStatus() Handles BtnRefreshStatus.Click
        If _deviceStateReader Is Nothing Then Return
        Try
            Dim state As SilaWhatsAppCenterDeviceState = _deviceStateReader.Invoke()
            Dim canViewDeletionRecovery As Boolean =
                SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber)
            ' AndAlso short-circuits, so the pending-deletion record is read only for
            ' administrators, the only users who see the incomplete-deletion label.
            Dim needsRecovery As Boolean = canViewDeletionRecovery AndAlso ReadPendingDeletionSafe() IsNot Nothing
            If state Is Nothing OrElse Not state.Exists OrElse String.IsNullOrWhiteSpace(state.SessionId) Then
                _currentSessionId = Nothing
                LblConnectedNumber.Text = "—"
                LblSessionState.Text = If(needsRecovery, "حذف غير مكتمل", "لا توجد جلسة")
                ApplyQrUiState("Idle")
            Else
                _currentSessionId = state.SessionId
                Dim connectedNumber As String = DisplayOrDash(state.ConnectedNumber)
                ' U+200E left-to-right marks around the number keep its digits and sign in order
                ' inside the right-to-left Arabic layout. The placeholder dash is left unwrapped.
                LblConnectedNumber.Text = If(String.Equals(connectedNumber, "—", StringComparison.Ordinal), connectedNumber, ChrW(&H200E) & connectedNumber & ChrW(&H200E))
                LblSessionState.Text = SilaWhatsAppCenterPresenter.SessionStatusText(state.SessionStatus)
                ApplyQrUiState(QrStateCode(state.SessionStatus))
            End If
            LblConnectionGuidance.Text = ConnectionSentence(state, needsRecovery, canViewDeletionRecovery)

            ' The invariant culture keeps the timestamp in Gregorian form with Latin digits,
            ' whatever the UI culture is.
            LblLastRefresh.Text = DateTime.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
            ApplySessionAvailability(state)
        Catch ex As Exception
            RecordCenterFailure(ex, "WA_CONNECTION_STATUS_REFRESH_FAILED")
            LblConnectionGuidance.Text = "تعذر تحديث حالة الاتصال"
            SetStatus("تحقق من الاتصال ثم أعد المحاولة.")
            ApplyQrUiState("Failed")
        End Try
    End Sub

    ''' <summary>
    ''' Test hook that replaces the runtime-backed reader. Null is rejected so a test cannot turn
    ''' the refresh into a silent no-op.
    ''' </summary>
    Friend Sub SetDeviceStateReaderForTests(reader As Func(Of SilaWhatsAppCenterDeviceState))
        If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))
        _deviceStateReader = reader
    End Sub

    ''' <summary>
    ''' Fills in a test message and switches to the individual tab. The user must still pick an
    ''' account and recipient and enqueue the message.
    ''' </summary>
    Private Sub PrepareSessionTest()
        MainTabs.SelectedTabPage = TabIndividualSend
        IndividualMessage.Text = "رسالة اختبار من مركز واتساب"
        LblIndividualPreviewStatus.Text = "اختر الحساب والمستلم ثم أضف الرسالة للطابور."
        SetStatus("اختر الحساب والمستلم ثم أضف رسالة الاختبار للطابور.")
        UpdateIndividualLivePreview()
    End Sub

    ''' <summary>
    ''' Returns early while the preview labels do not exist yet. An invalid phone shows a warning in
    ''' place of the number. A valid number gets the same left-to-right marks as the connection
    ''' label, and an empty one shows the dash.
    ''' </summary>
    Private Sub UpdateIndividualLivePreview()
        If LblIndividualPreviewRecipient Is Nothing Then Return
        Dim recipientText As String = If(_individualPhoneNormalizationInvalid, "رقم غير صالح", DisplayOrDash(TxtNormalizedMobile.Text))
        Dim safeRecipientText As String = recipientText
        If Not _individualPhoneNormalizationInvalid AndAlso Not String.Equals(recipientText, "—", StringComparison.Ordinal) Then
            safeRecipientText = ChrW(&H200E) & recipientText & ChrW(&H200E)
        End If
        LblIndividualPreviewRecipient.Text = "المستلم: " & safeRecipientText
        LblIndividualPreviewAttachment.Text = "المرفق: " & If(String.IsNullOrWhiteSpace(IndividualAttachment.Text), "بدون مرفق", Path.GetFileName(IndividualAttachment.Text))
        MemoIndividualPreview.Text = If(IndividualMessage.Text, String.Empty)
        RefreshArchiveSendPreview()
        LblIndividualPreviewStatus.Text = If(_individualPhoneNormalizationInvalid, "راجع رقم الهاتف قبل الإرسال.", "معاينة حية فقط؛ الإضافة للطابور تتم من زر الإرسال.")
    End Sub

    ''' <summary>
    ''' The Delete button clears the account; any other editor button opens the account picker.
    ''' </summary>
    Private Sub AccountName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles AccountName.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            ClearAccount()
            Return
        End If
        SelectAccount()
    End Sub

    ''' <summary>
    ''' Backspace and Delete clear the whole account rather than editing its text, since the name is
    ''' only ever set by the picker. Up, Down, or Enter on an empty box open the picker.
    ''' </summary>
    Private Sub AccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles AccountName.KeyDown
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ClearAccount()
            Return
        End If
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse
           (e.KeyCode = Keys.Enter AndAlso String.IsNullOrWhiteSpace(AccountName.Text)) Then
            SelectAccount()
        End If
    End Sub

    ''' <summary>
    ''' A TreeID of zero or less means the dialog closed without a choice, and the current account
    ''' stays. If reading the account's phone fails, the account is still kept but all three phone
    ''' fields are blanked and the error is shown.
    ''' </summary>
    Private Sub SelectAccount()
        Using dialog As New FrmSearchTree()
            dialog.PrepareForDialog(Nothing)
            dialog.ChildOnly = False
            dialog.ShowDialog(Me)
            If dialog.TreeID <= 0 Then Return
            AccountId.Text = dialog.TreeID.ToString(CultureInfo.InvariantCulture)
            AccountName.Text = dialog.TreeName
            TxtAccountNumber.Text = dialog.TreeNumDoted
            Try
                Dim phone As SilaWhatsAppAccountPhone = _runtime.ReadAccountPhone(dialog.TreeID)
                TxtCountryCode.Text = phone.CountryCode
                TxtMobile.Text = phone.MobileNo
                NormalizeIndividualPhone()
            Catch ex As Exception
                TxtCountryCode.Text = String.Empty
                TxtMobile.Text = String.Empty
                TxtNormalizedMobile.Text = String.Empty
                ShowSafeError("تعذر قراءة هاتف الحساب المحدد.", SafeOperationCode(ex, "WA_ACCOUNT_PHONE_READ_FAILED"))
            End Try
            InvalidateIndividualPreview(False)
        End Using
    End Sub

    Private Sub ClearAccount()
        AccountId.Text = String.Empty
        AccountName.Text = String.Empty
        TxtAccountNumber.Text = String.Empty
        TxtCountryCode.Text = String.Empty
        TxtMobile.Text = String.Empty
        TxtNormalizedMobile.Text = String.Empty
        InvalidateIndividualPreview(False)
    End Sub

    ''' <summary>
    ''' Phone edits re-normalize on every change, so TxtNormalizedMobile always follows the raw
    ''' country code and mobile. They pass True to the invalidation, while message, kind and verify
    ''' edits pass False.
    ''' </summary>
    Private Sub IndividualPhoneChanged(sender As Object, e As EventArgs) Handles TxtCountryCode.EditValueChanged, TxtMobile.EditValueChanged
        NormalizeIndividualPhone()
        InvalidateIndividualPreview(True)
    End Sub

    Private Sub IndividualDraftChanged(sender As Object, e As EventArgs) Handles IndividualMessage.EditValueChanged,
                                                                                 CmbIndividualAttachmentKind.SelectedIndexChanged,
                                                                                 ChkIndividualVerify.CheckedChanged
        InvalidateIndividualPreview(False)
    End Sub

    ''' <summary>
    ''' Any change to the bulk message, attachment kind, validation or retry options, or delay and
    ''' pause settings drops the bulk preview so it is rebuilt from current values.
    ''' </summary>
    Private Sub BulkDraftChanged(sender As Object, e As EventArgs) Handles BulkMessage.EditValueChanged,
                                                                             CmbBulkAttachmentKind.SelectedIndexChanged,
                                                                             ChkBulkValidateNumbers.CheckedChanged,
                                                                             ChkBulkRetryDefiniteFailures.CheckedChanged,
                                                                             SpinDelayMinSeconds.EditValueChanged,
                                                                             SpinDelayMaxSeconds.EditValueChanged,
                                                                             SpinPauseEveryCount.EditValueChanged,
                                                                             SpinPauseMinSeconds.EditValueChanged,
                                                                             SpinPauseMaxSeconds.EditValueChanged
        InvalidateBulkPreview()
    End Sub

    Private Sub BtnToggleBulkAdvanced_Click(sender As Object, e As EventArgs) Handles BtnToggleBulkAdvanced.Click
        Dim showAdvanced As Boolean = Not BulkAdvancedOptionsGroup.Visible
        BulkAdvancedOptionsGroup.Visible = showAdvanced
        ' Row 1 is sized to 82 or 0 so the collapsed options take no space. The count guard skips
        ' resizing if the layout has fewer than two rows.
        If BulkLayout.RowStyles.Count > 1 Then BulkLayout.RowStyles(1).Height = If(showAdvanced, 82.0F, 0.0F)
    End Sub

    Private Sub ChkBulkPeriodicPause_CheckedChanged(sender As Object, e As EventArgs) Handles ChkBulkPeriodicPause.CheckedChanged
        ApplyBulkOptionState()
        InvalidateBulkPreview()
    End Sub

    ''' <summary>
    ''' The three pause spinners are editable only while periodic pause is checked. Shown calls this
    ''' once so the initial state matches the checkbox.
    ''' </summary>
    Friend Sub ApplyBulkOptionState()
        Dim pauseEnabled As Boolean = ChkBulkPeriodicPause.Checked
        SpinPauseEveryCount.Enabled = pauseEnabled
        SpinPauseMinSeconds.Enabled = pauseEnabled
        SpinPauseMaxSeconds.Enabled = pauseEnabled
    End Sub

    ''' <summary>
    ''' The flag is reset first so a successful normalization clears an earlier invalid result. Only
    ''' ArgumentException marks the number invalid; other exceptions propagate to the caller.
    ''' </summary>
    Private Sub NormalizeIndividualPhone()
        Try
            _individualPhoneNormalizationInvalid = False
            TxtNormalizedMobile.Text = SilaWhatsAppCenterPresenter.NormalizePhone(TxtCountryCode.Text, TxtMobile.Text)
        Catch ex As ArgumentException
            _individualPhoneNormalizationInvalid = True
            TxtNormalizedMobile.Text = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both attachment editors, and the sender tells which one. Delete clears
    ''' the stored path, and on the individual editor it also drops any prepared draft attachment.
    ''' After browsing, the presenter validates the file against its size and the currently selected
    ''' kind; an empty result means valid. On rejection the editor keeps its previous file.
    ''' </summary>
    Private Sub Attachment_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles IndividualAttachment.ButtonClick, BulkAttachment.ButtonClick
        Dim editor As DevExpress.XtraEditors.ButtonEdit = DirectCast(sender, DevExpress.XtraEditors.ButtonEdit)
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            editor.Text = String.Empty
            If ReferenceEquals(editor, IndividualAttachment) Then
                _individualAttachmentPath = Nothing
                ClearIndividualPreparedAttachment()
                InvalidateIndividualPreview(False)
            Else
                _bulkAttachmentPath = Nothing
                InvalidateBulkPreview()
            End If
            Return
        End If
        Using dialog As New OpenFileDialog()
            dialog.Filter = "وسائط ومستندات واتساب|*.jpg;*.jpeg;*.png;*.gif;*.webp;*.pdf;*.doc;*.docx;*.xls;*.xlsx;*.txt;*.csv;*.mp4;*.mp3"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim kind As String = If(ReferenceEquals(editor, IndividualAttachment), CmbIndividualAttachmentKind.Text, CmbBulkAttachmentKind.Text)
            Dim validationError As String = SilaWhatsAppCenterPresenter.ValidateAttachment(dialog.FileName, New FileInfo(dialog.FileName).Length, kind)
            If validationError.Length > 0 Then
                ShowSafeError("المرفق غير صالح أو يتجاوز الحجم المسموح.", validationError)
                Return
            End If
            ' The editor shows only the file name; the full path is kept in the matching field for
            ' later use.
            editor.Text = Path.GetFileName(dialog.FileName)
            If ReferenceEquals(editor, IndividualAttachment) Then
                _individualAttachmentPath = dialog.FileName
                ClearIndividualPreparedAttachment()
                InvalidateIndividualPreview(False)
            Else
                _bulkAttachmentPath = dialog.FileName
                InvalidateBulkPreview()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The account id must parse as a positive invariant-culture integer, or the code
    ''' WA_ACCOUNT_REQUIRED is thrown for FocusIndividualValidation. When a phone is already entered
    ''' it returns True at once. Otherwise TryResolve asks for a number through the recipient editor
    ''' dialog and returns False if none is obtained.
    ''' </summary>
    Private Function EnsureIndividualRecipient() As Boolean
        Dim requestedSessionId As Long
        If Not Long.TryParse(AccountId.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, requestedSessionId) OrElse
           requestedSessionId <= 0 Then
            Throw New InvalidOperationException("WA_ACCOUNT_REQUIRED")
        End If

        If Not SilaWhatsAppRecipientPhoneWorkflow.NeedsPhone(TxtCountryCode.Text, TxtMobile.Text) Then Return True

        Dim normalized As String = String.Empty
        If Not SilaWhatsAppRecipientPhoneWorkflow.TryResolve(
                TxtCountryCode.Text,
                TxtMobile.Text,
                AccountName.Text,
                Function(name) FrmWhatsAppRecipientEditor.RequestAccountPhone(Me, name),
                normalized) Then
            Return False
        End If

        ' The resolved number goes into the mobile box with an empty country code, which is the
        ' form NormalizeIndividualPhone then reads back.
        TxtCountryCode.Text = String.Empty
        TxtMobile.Text = normalized
        Return True
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: account, recipient resolution (Nothing if the user backs out),
    ''' normalization, required fields, then verification. Each failure throws
    ''' InvalidOperationException whose message is a code handled by FocusIndividualValidation. A
    ''' cached preview is returned only after every check has passed.
    ''' </summary>
    Private Function GetOrCreateIndividualPreview() As VelratoWhatsAppCommandPreview
        Dim requestedSessionId As Long
        If Not Long.TryParse(AccountId.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, requestedSessionId) OrElse
           requestedSessionId <= 0 Then
            Throw New InvalidOperationException("WA_ACCOUNT_REQUIRED")
        End If

        If Not EnsureIndividualRecipient() Then Return Nothing

        NormalizeIndividualPhone()
        If _individualPhoneNormalizationInvalid Then Throw New InvalidOperationException("WA_RECIPIENT_INVALID")

        If String.IsNullOrWhiteSpace(TxtNormalizedMobile.Text) OrElse
           String.IsNullOrWhiteSpace(IndividualMessage.Text) Then
            Throw New InvalidOperationException("WA_RECIPIENT_OR_MESSAGE_REQUIRED")
        End If
        ' Verification is enforced only when the box is checked, and only the OnWhatsApp state
        ' passes.
        If ChkIndividualVerify.Checked AndAlso _individualVerificationState <> SilaWhatsAppPhoneVerificationState.OnWhatsApp Then
            Throw New InvalidOperationException("WA_PHONE_VERIFICATION_REQUIRED")
        End If
        If _individualPreview IsNot Nothing Then Return _individualPreview

        Dim attachmentKind As String = SilaWhatsAppCenterPresenter.NormalizeAttachmentKindSelection(CmbIndividualAttachmentKind.Text)
        ' In archive mode the files travel separately, so no single-attachment snapshot is taken.
        Dim attachmentSnapshot As SilaWhatsAppOutboxAttachment = If(
            _archiveFiles Is Nothing,
            CaptureAttachmentSnapshot(_individualAttachmentPath, attachmentKind),
            Nothing
        )
        ' The fingerprint covers the account, number, message, attachment snapshot, kind and
        ' verification settings, so changing any of them yields a different draft for the preview
        ' cycle.
        Dim fingerprint As String = SilaWhatsAppCenterPresenter.BuildIndividualDraftFingerprint(
            requestedSessionId,
            TxtNormalizedMobile.Text,
            IndividualMessage.Text,
            attachmentSnapshot,
            attachmentKind,
            ChkIndividualVerify.Checked,
            _individualVerificationState
        )
        _individualPreviewCycle.UpdateDraft(TxtNormalizedMobile.Text, IndividualMessage.Text, fingerprint)
        _individualPreview = _individualPreviewCycle.CreatePreview()
        ' The snapshot is stored with the preview so later steps use the attachment captured when
        ' the preview was built.
        _individualAttachmentSnapshot = attachmentSnapshot
        Return _individualPreview
    End Function

    ''' <summary>
    ''' Only the invalid-recipient code gets a specific message; every other code falls back to the
    ''' caller's text.
    ''' </summary>
    Private Shared Function IndividualCommandErrorMessage(code As String, fallback As String) As String
        If String.Equals(code, "WA_RECIPIENT_INVALID", StringComparison.Ordinal) Then
            Return "رقم هاتف واتساب غير صالح. أدخل رقمًا محليًا أو دوليًا صحيحًا."
        End If
        Return fallback
    End Function

    ''' <summary>
    ''' Moves focus to the control behind each validation code; null or unknown codes move nothing.
    ''' For the combined code, the mobile box wins when no normalized number exists, otherwise the
    ''' message box.
    ''' </summary>
    Private Sub FocusIndividualValidation(code As String)
        Select Case If(code, String.Empty)
            Case "WA_ACCOUNT_REQUIRED"
                AccountName.Focus()
            Case "WA_RECIPIENT_INVALID", "WA_RECIPIENT_REQUIRED"
                TxtMobile.Focus()
            Case "WA_PHONE_VERIFICATION_REQUIRED"
                BtnIndividualVerify.Focus()
            Case "WA_RECIPIENT_OR_MESSAGE_REQUIRED"
                If String.IsNullOrWhiteSpace(TxtNormalizedMobile.Text) Then
                    TxtMobile.Focus()
                Else
                    IndividualMessage.Focus()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Files ending in ".csv" (case-insensitive) are read as CSV and any other choice as Excel. Yes
    ''' merges with the current rows, No replaces them by starting from an empty list, and Cancel
    ''' leaves the rows unchanged even though the file was already read. Any failure shows one
    ''' message naming the expected columns.
    ''' </summary>
    Private Sub BtnImportRecipients_Click(sender As Object, e As EventArgs) Handles BtnImportRecipients.Click
        Using dialog As New OpenFileDialog()
            dialog.Filter = "CSV أو Excel|*.csv;*.xlsx;*.xls"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Dim inputs As List(Of VelratoWhatsAppImportInput) =
                    If(String.Equals(Path.GetExtension(dialog.FileName), ".csv", StringComparison.OrdinalIgnoreCase), ReadCsv(dialog.FileName), ReadExcel(dialog.FileName))
                Dim decision As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show(
                    "اختر نعم لدمج الملف مع القائمة الحالية، أو لا لاستبدالها، أو إلغاء لتركها دون تغيير.",
                    "طريقة الاستيراد",
                    MessageBoxButtons.YesNoCancel,
                    MessageBoxIcon.Question)
                If decision = DialogResult.Cancel Then Return
                Dim mode As SilaWhatsAppImportMode = If(decision = DialogResult.Yes, SilaWhatsAppImportMode.Merge, SilaWhatsAppImportMode.Replace)
                Dim result As VelratoWhatsAppImportResult = SilaWhatsAppCenterPresenter.ApplyImport(If(mode = SilaWhatsAppImportMode.Merge, AllBulkRows(), New List(Of VelratoWhatsAppImportRow)()), inputs, mode)
                AssignBulkImportResult(result)
                BindBulkRows()
            Catch ex As Exception
                ShowSafeError("تعذر قراءة ملف المستلمين. تحقق من الأعمدة: رقم الحساب، الاسم، الهاتف.", "WA_IMPORT_FAILED")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Clearing DataSource first makes the grid rebind to the fresh list. The label shows eligible
    ''' selected rows, the rejected rows kept in _bulkRejectedRows, and excluded or unselected rows.
    ''' </summary>
    Private Sub BindBulkRows()
        BulkGrid.DataSource = Nothing
        BulkGrid.DataSource = AllBulkRows()
        ConfigureBulkColumns()
        Dim summary As VelratoWhatsAppBulkReviewSummary = SilaWhatsAppCenterPresenter.BuildReviewSummary(AllBulkRows())
        LblBulkReview.Text = "جاهز للإضافة: " & summary.EligibleSelectedCount.ToString(CultureInfo.InvariantCulture) &
            " — مرفوض ظاهر: " & _bulkRejectedRows.Count.ToString(CultureInfo.InvariantCulture) &
            " — مستبعد أو غير محدد: " & summary.ExcludedOrUnselectedCount.ToString(CultureInfo.InvariantCulture)
        InvalidateBulkPreview()
    End Sub

    ''' <summary>
    ''' Only eligible rows in _bulkRows are selected, while Deselect All clears every row from
    ''' AllBulkRows. Both cancel verification first because they change the selection.
    ''' </summary>
    Private Sub BtnSelectAll_Click(sender As Object, e As EventArgs) Handles BtnSelectAll.Click
        CancelBulkVerificationForMutation()
        For Each row As VelratoWhatsAppImportRow In _bulkRows.Where(Function(item) item.IsEligible)
            row.Selected = True
        Next
        BindBulkRows()
    End Sub

    Private Sub BtnDeselectAll_Click(sender As Object, e As EventArgs) Handles BtnDeselectAll.Click
        CancelBulkVerificationForMutation()
        For Each row As VelratoWhatsAppImportRow In AllBulkRows()
            row.Selected = False
        Next
        BindBulkRows()
    End Sub

    ''' <summary>
    ''' Only edits to the Selected column cancel verification; edits to other cells leave it
    ''' running.
    ''' </summary>
    Private Sub BulkView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles BulkView.CellValueChanged
        If e.Column IsNot Nothing AndAlso String.Equals(e.Column.FieldName, "Selected", StringComparison.Ordinal) Then
            CancelBulkVerificationForMutation()
        End If
    End Sub

    ''' <summary>
    ''' Rows are removed by reference from both lists, so another row with equal values stays.
    ''' </summary>
    Private Sub BtnRemoveRows_Click(sender As Object, e As EventArgs) Handles BtnRemoveRows.Click
        Dim row As VelratoWhatsAppImportRow = TryCast(BulkView.GetFocusedRow(), VelratoWhatsAppImportRow)
        If row Is Nothing Then Return
        CancelBulkVerificationForMutation()
        _bulkRows.RemoveAll(Function(item) item Is row)
        _bulkRejectedRows.RemoveAll(Function(item) item Is row)
        BindBulkRows()
    End Sub

    ''' <summary>
    ''' The chosen account becomes the preferred account for manually added recipients. Cancelling
    ''' the picker keeps the previous choice.
    ''' </summary>
    Private Sub BtnBulkAccountLookup_Click(sender As Object, e As EventArgs) Handles BtnBulkAccountLookup.Click
        Using dialog As New FrmSearchTree()
            dialog.PrepareForDialog(Nothing)
            dialog.ChildOnly = False
            dialog.ShowDialog(Me)
            If dialog.TreeID <= 0 Then Return
            _bulkSelectedAccountId = dialog.TreeID
            TxtBulkAccountName.Text = dialog.TreeName
        End Using
    End Sub

    ''' <summary>
    ''' Needs the runtime and a passed daily-access recheck. Each loop pass opens the editor. A
    ''' non-OK dialog or a Cancel commit ends the loop, SaveAndAddAnother repeats it, and any other
    ''' commit stops after one add. Math.Max maps a missing preferred account such as -1 to 0. A
    ''' failure shows an error and stops, but recipients added on earlier passes remain.
    ''' </summary>
    Private Sub BtnAddRecipient_Click(sender As Object, e As EventArgs) Handles BtnAddRecipient.Click
        If _runtime Is Nothing OrElse Not RecheckDailyAccess(True) Then Return

        Dim preferredAccountId As Long = _bulkSelectedAccountId
        Dim hasMoreRecipients As Boolean = True
        While hasMoreRecipients
            Dim recipientResult As VelratoWhatsAppRecipientEditResult
            Using dialog As New FrmWhatsAppRecipientEditor(New VelratoWhatsAppRecipientEditModel())
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                recipientResult = dialog.CommitResult
            End Using
            If recipientResult.Action = VelratoWhatsAppDialogCommitAction.Cancel Then Exit While

            Try
                Dim recipient As VelratoWhatsAppRecipientEditModel = recipientResult.Model
                Dim result As VelratoWhatsAppImportResult =
                    SilaWhatsAppCenterPresenter.AddManualRecipient(AllBulkRows(), recipient.Name, recipient.Phone, Math.Max(0L, preferredAccountId))
                AssignBulkImportResult(result)
                BindBulkRows()
                hasMoreRecipients = (recipientResult.Action = VelratoWhatsAppDialogCommitAction.SaveAndAddAnother)
            Catch ex As Exception
                ShowSafeError("تعذر إضافة المستلم اليدوي.", SafeOperationCode(ex, "WA_MANUAL_RECIPIENT_FAILED"))
                Return
            End Try
        End While
    End Sub

End Class
