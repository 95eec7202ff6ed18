' Implements the session side of the WhatsApp center form: guarded device and session operations,
' translation of provider failures into Arabic status text, the advanced device-mode settings,
' session-key recovery buttons, and the paged session log grid. Operations are bracketed by
' BeginOperation and EndOperation, which share the _operationInFlight flag and disable every
' session command while work runs. _configurationDirty tracks unsaved device-mode edits. It blocks
' new operations, enables the save button and triggers confirmations on hiding the advanced group
' or closing the form. Failures from any path go through ShowOperationFailure, which walks the
' exception chain for a WA_ diagnostic code and picks message, severity and follow-up from it.
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Gate for every session command: returns False without side effects if another operation is
    ''' running, the caller fails the admin check, or device settings are unsaved; on success it
    ''' marks the operation in flight and disables the commands, so callers must pair it with
    ''' EndOperation in a Finally block.
    ''' </summary>
    Private Function BeginOperation() As Boolean
        If _operationInFlight OrElse Not VerifySessionAdmin(False) Then Return False
        If _configurationDirty Then
            SetStatus("احفظ إعداد الجهاز أولًا ثم أعد المحاولة.")
            Return False
        End If
        _operationInFlight = True
        Call SetSessionBusy(True)
        Return True
    End Function

    Private Sub EndOperation()
        ' The flag is cleared before the disposal check so it is never left set, even when the
        ' form is closing.
        _operationInFlight = False
        If IsDisposed OrElse Disposing Then Return
        Call SetSessionBusy(False)
        ' Re-reading device state only refines which commands are available; if it throws, the
        ' commands stay enabled as SetSessionBusy(False) left them.
        Try
            Call ApplySessionAvailability(_runtime.ReadDeviceState())
        Catch
        End Try
    End Sub

    Private Sub SetSessionBusy(ByVal busy As Boolean)
        Dim commands() As DevExpress.XtraEditors.SimpleButton = {BtnCreateSession, BtnLinkExistingSession, BtnConnectSession, BtnCompleteDeletion, BtnDisconnectSession, BtnRestartSession, BtnTestSession, BtnDeleteSession, BtnRefreshStatus}
        For Each command As DevExpress.XtraEditors.SimpleButton In commands
            command.Enabled = Not busy
        Next
        AdvancedGroup.Enabled = Not busy
        SessionGroup.Enabled = Not busy
        ' Save is re-enabled after an operation only when there are still unsaved device edits.
        BtnSaveDevice.Enabled = Not busy AndAlso _configurationDirty
    End Sub

    Private Sub EnsureIndependentDevice()
        Dim state = _runtime.ReadDeviceState()
        ' Creates an Independent device record only when none exists; an existing configuration is
        ' left untouched.
        If state Is Nothing OrElse Not state.Exists Then Call _runtime.SaveDevice(VelratoWhatsAppDeviceMode.Independent, Nothing)
    End Sub

    Private Shared Function LinkConfirmationText(ByVal preview As VelratoWhatsAppSessionLinkPreview) As String
        Dim lines As New List(Of String)

        Dim name = If(String.IsNullOrWhiteSpace(preview.Name), "بلا اسم", preview.Name.Trim())
        ' The phone number is wrapped in left-to-right marks so its digits keep their order inside
        ' the right-to-left Arabic sentence.
        Dim phone = If(String.IsNullOrWhiteSpace(preview.PhoneNumber), "بلا رقم بعد", ChrW(&H200E) & preview.PhoneNumber.Trim() & ChrW(&H200E))
        lines.Add("وجدنا الجلسة «" & name & "» برقم " & phone & "، وحالتها: " & SilaWhatsAppCenterPresenter.SessionStatusText(preview.Status) & ".")

        ' Ordinal comparison: if the previewed session is already the one bound here, the text
        ' says it will be re-linked, and the replacement warning is not shown.
        If String.Equals(preview.CurrentSessionId, preview.SessionId, StringComparison.Ordinal) Then
            lines.Add("هذه هي الجلسة المربوطة بهذا الجهاز؛ سيُعاد ربطها الآن.")
        ElseIf preview.ReplacesOtherSession Then
            lines.Add("هذا الجهاز مربوط الآن بجلسة أخرى، وستحل هذه محلها. لن تُحذف الجلسة القديمة من حساب واتساب.")
        End If

        If preview.QueuedToMove > 0 Then
            lines.Add(preview.QueuedToMove.ToString(System.Globalization.CultureInfo.InvariantCulture) & " رسالة منتظرة ستُرسل من هذه الجلسة.")
        End If

        If preview.OtherDevicesBound > 0 Then
            lines.Add("تنبيه: هذه الجلسة مربوطة أيضًا بجهاز آخر في هذه الشركة.")
        End If

        ' Any status other than Connected adds a note that a QR code will be shown after linking.
        If preview.Status <> SilaWhatsAppSessionStatus.Connected Then
            lines.Add("بعد الربط يظهر رمز QR لتمسحه من الهاتف.")
        End If

        lines.Add("هل تريد الربط؟")
        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' Any failure is swallowed and _currentSessionId keeps its previous value; it is also
    ''' unchanged when no device record exists.
    ''' </summary>
    Private Sub RefreshSessionIdQuietly()
        Try
            Dim state = _runtime.ReadDeviceState()
            If state IsNot Nothing AndAlso state.Exists Then
                _currentSessionId = state.SessionId
            End If
        Catch
        End Try
    End Sub

    Private Sub BtnTestSession_Click(sender As Object, e As EventArgs) Handles BtnTestSession.Click
        If Not VerifySessionAdmin(True) Then Return
        Call PrepareSessionTest()
    End Sub

    Private Sub ShowOperationFailure(ByVal ex As Exception, ByVal friendlyMessage As String, ByVal fallbackCode As String)
        Dim code = SafeSessionCode(ex, fallbackCode)
        Dim reason = KnownReasonText(code, ex)
        Dim statusMessage As String
        ' A missing account credential always gets a fixed support message, overriding both the
        ' known reason text and the caller's friendly message.
        If String.Equals(code, "WA_ACCOUNT_CREDENTIAL_UNAVAILABLE", StringComparison.Ordinal) Then
            statusMessage = "تعذرت تهيئة اتصال واتساب. تواصل مع الدعم الفني."
        Else
            ' Known codes supply specific guidance; otherwise the caller's generic message is
            ' used.
            statusMessage = If(reason, friendlyMessage)
        End If
        SetStatus(statusMessage)
        MemoTechnicalDetails.Text = String.Empty

        ' A missing session while this device still holds a session id skips the error dialog and
        ' instead offers to unlink. BeginInvoke defers that prompt until the current handler has
        ' returned.
        If String.Equals(code, "WA_SESSION_NOT_FOUND", StringComparison.Ordinal) AndAlso Not String.IsNullOrWhiteSpace(_currentSessionId) Then
            BeginInvoke(New Action(AddressOf OfferUnlinkMissingSession))
            Return
        End If

        ' Severity is Warning when the code maps to a known reason and Error otherwise. The code
        ' is prefixed with "WhatsApp.SessionManager." to form the reported identifier.
        FrmVelratoErrorDetails.ShowFailureWithSeverity(statusMessage, ex, "WhatsApp.SessionManager." & code, Me, String.Empty, If(reason IsNot Nothing, MessageBoxIcon.Warning, MessageBoxIcon.Error), "")

        ' For link-related codes the existing-session textbox gets focus, because the fix is
        ' usually to paste a session key there; it is skipped when that box is hidden or disabled.
        If String.Equals(code, "WA_SESSION_PHONE_ALREADY_LINKED", StringComparison.Ordinal) OrElse _
           String.Equals(code, "WA_SESSION_CREDENTIAL_UNAVAILABLE", StringComparison.Ordinal) OrElse _
           code.StartsWith("WA_SESSION_LINK_", StringComparison.Ordinal) Then
            If TxtExistingSession.Enabled AndAlso TxtExistingSession.Visible Then TxtExistingSession.Focus()
        End If
    End Sub

    Private Shared Function KnownReasonText(ByVal code As String, ByVal ex As Exception) As String
        ' A Nothing code is treated as empty and falls to Case Else, which returns Nothing unless
        ' the code is a known refusal.
        Select Case If(code, String.Empty)
            Case "WA_SESSION_LINK_REFERENCE_INVALID"
                Return "الصق مفتاح الجلسة (API Key) كما يظهر في صفحة الجلسة على موقع واتساب، أو رابط تلك الصفحة."
            Case "WA_SESSION_LINK_NOT_FOUND"
                Return "لم نجد جلسة بهذا المفتاح في حساب سيلا على موقع واتساب. انسخ المفتاح مرة أخرى من صفحة الجلسة."
            Case "WA_SESSION_LINK_KEY_REQUIRED"
                Return "لربط جلسة جديدة الصق مفتاحها (API Key) من موقع واتساب؛ رقم الجلسة وحده يكفي لإعادة ربط الجلسة نفسها فقط."
            Case "WA_SESSION_RESTART_REQUIRES_CONNECTED"
                Return "إعادة التشغيل للجلسة المتصلة فقط. اضغط «عرض QR» لربطها أولًا."
            Case "WA_SESSION_ALREADY_EXISTS"
                Return "لهذا الجهاز جلسة محفوظة. لاستبدالها الصق مفتاح الجلسة الأخرى في «جلسة موجودة» واضغط «ربط جلسة»."
            Case "WA_SESSION_CREDENTIAL_UNAVAILABLE"
                Return "انقطع ربط هذا الجهاز بالجلسة. الصق مفتاح الجلسة أو رابطها في «جلسة موجودة» واضغط «ربط جلسة»."
            Case "WA_PROTECTED_STORAGE_ERROR"
                Return "تعذر فتح ملف مفاتيح واتساب على هذا الجهاز. أغلق سيلا وافتحها من جديد وجرّب مرة أخرى، وإن بقي الأمر فتواصل مع الدعم الفني."
            Case "WA_RESOURCE_SEAT_REQUIRED"
                Return VelratoWhatsAppFailureDiagnostics.SeatRefusalUserMessage(ex)
            Case Else
                ' For recognised refusals the provider's own Arabic message is used; it may still
                ' be Nothing, in which case the caller falls back to its friendly message.
                Return If(VelratoWhatsAppFailureDiagnostics.IsKnownSessionRefusal(code), SafeProviderMessage(ex), Nothing)
        End Select
    End Function

    ''' <summary>
    ''' Walks outward to inward through InnerException. The first provider exception with a
    ''' diagnostic code wins; failing that, any exception whose message starts with "WA_" is taken
    ''' as the code itself. Example: a wrapper whose inner exception carries DiagnosticCode
    ''' "WA_SESSION_LINK_NOT_FOUND" yields that code; a chain with neither yields fallback.
    ''' </summary>
    Private Shared Function SafeSessionCode(ByVal ex As Exception, ByVal fallback As String) As String
        Dim current As Exception = ex
        Do While current IsNot Nothing
            Dim typed = TryCast(current, VelratoWhatsAppProviderException)
            If typed IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(typed.DiagnosticCode) Then Return typed.DiagnosticCode
            If current.Message.StartsWith("WA_", StringComparison.Ordinal) Then Return current.Message
            current = current.InnerException
        Loop
        Return fallback
    End Function

    Private Shared Function SafeHttpStatus(ByVal ex As Exception) As Integer?
        Dim current As Exception = ex
        Do While current IsNot Nothing
            Dim typed = TryCast(current, VelratoWhatsAppProviderException)
            ' Returns the HTTP status of the first provider exception in the chain that has one;
            ' an outer exception without a status does not stop the search.
            If typed IsNot Nothing AndAlso typed.HttpStatusCode.HasValue Then Return typed.HttpStatusCode
            current = current.InnerException
        Loop
        Return Nothing
    End Function

    Private Shared Function SafeProviderMessage(ByVal ex As Exception) As String
        Dim current As Exception = ex
        Do While current IsNot Nothing
            Dim typed = TryCast(current, VelratoWhatsAppProviderException)
            ' Only a non-blank Arabic user message counts; blank ones on outer exceptions are
            ' skipped in favour of inner ones.
            If typed IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(typed.UserMessageArabic) Then Return typed.UserMessageArabic.Trim()
            current = current.InnerException
        Loop
        Return Nothing
    End Function

    Private Sub BtnToggleAdvanced_Click(sender As Object, e As EventArgs) Handles BtnToggleAdvanced.Click
        If Not VerifySessionAdmin(True) Then Return
        If AdvancedGroup.Visible Then
            ' The default button is No, so pressing Enter keeps the advanced group open with the
            ' unsaved edits.
            If _configurationDirty AndAlso XtraMessageBox.Show(Me, "لم تحفظ إعداد الجهاز. هل تريد تجاهل التعديل وإخفاء القسم؟", "إعداد واتساب", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
            ' Hiding the group discards the pending edit, so the dirty flag is cleared and the
            ' main status is refreshed from stored state.
            _configurationDirty = False
            AdvancedGroup.Visible = False
            BtnToggleAdvanced.Text = "متقدم"
            Call RefreshConnectionStatus()
        Else
            AdvancedGroup.Visible = True
            BtnToggleAdvanced.Text = "إخفاء المتقدم"
            Call RefreshAdvancedState()
            ConnectionScroll.ScrollControlIntoView(AdvancedGroup)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the dispatcher list and the mode combos from the stored device state, then resets
    ''' the dirty flag so the freshly loaded values count as saved.
    ''' </summary>
    Private Sub RefreshAdvancedState()
        If Not VerifySessionAdmin(False) Then Return
        Try
            Dim state = _runtime.ReadDeviceState()
            _configurationDirty = False
            BtnSaveDevice.Enabled = False
            ' Suppresses DeviceConfigurationChanged while the combos are filled programmatically;
            ' the Finally guarantees the flag is cleared even if loading throws.
            _sessionLoading = True
            Try
                CmbDispatcherDevice.Properties.Items.Clear()
                For Each fingerprint In _runtime.ReadDispatchers()
                    CmbDispatcherDevice.Properties.Items.Add(fingerprint)
                Next
                If state Is Nothing OrElse Not state.Exists Then
                    ' With no stored device record, the first mode entry is shown and no
                    ' dispatcher is selected.
                    CmbDeviceMode.SelectedIndex = 0
                    CmbDispatcherDevice.EditValue = Nothing
                Else
                    ' Relies on the combo item order matching the `VelratoWhatsAppDeviceMode`
                    ' values; `BtnSaveDevice_Click` casts the index back the same way.
                    CmbDeviceMode.SelectedIndex = CInt(state.Mode)
                    CmbDispatcherDevice.Text = If(state.DispatcherFingerprint, String.Empty)
                End If
            Finally
                _sessionLoading = False
            End Try
            ' Chooses one of four labels from two flags: whether a partner credential is
            ' configured and whether the cloud broker is used.
            LblCredentialState.Text = If(_partnerCredentialConfigured, If(_runtime.UsesSilaCloudBroker, "عبر خدمة سيلا", "مهيأ داخل بناء سيلا"), If(_runtime.UsesSilaCloudBroker, "الإرسال فقط؛ الإدارة تحتاج خدمة سيلا", "غير مهيأ داخل بناء سيلا"))
            _advancedLoaded = True
            Call RefreshRecoveryState()

            MemoTechnicalDetails.Text = String.Empty
            Call ApplySessionAvailability(state)
        Catch ex As Exception
            Call ShowOperationFailure(ex, "تعذر تحديث بيانات الإعدادات المتقدمة.", "WA_SESSION_MANAGER_REFRESH_FAILED")
        End Try
    End Sub

    Private Sub DeviceConfigurationChanged(sender As Object, e As EventArgs) Handles CmbDeviceMode.SelectedIndexChanged, CmbDispatcherDevice.SelectedIndexChanged
        ' Ignores changes made during loading or while an operation runs, so only user edits mark
        ' the configuration dirty.
        If _sessionLoading OrElse _operationInFlight OrElse Not VerifySessionAdmin(False) Then Return
        _configurationDirty = True
        BtnSaveDevice.Enabled = True
        ' The dispatcher picker is editable only for mode index 2; other modes leave it disabled.
        CmbDispatcherDevice.Enabled = CmbDeviceMode.SelectedIndex = 2
        ' Re-evaluates command availability against the last known state, so session commands
        ' reflect the now-dirty configuration.
        Call ApplySessionAvailability(_lastDeviceState)
        SetStatus("لم يحفظ إعداد الجهاز بعد. اضغط «حفظ الإعداد» للمتابعة.")
    End Sub

    Private Sub BtnSaveDevice_Click(sender As Object, e As EventArgs) Handles BtnSaveDevice.Click
        If _operationInFlight OrElse Not VerifySessionAdmin(True) Then Return
        ' Only indexes 0 to 2 map to a device mode; -1 (nothing selected) is rejected here before
        ' the cast below.
        If CmbDeviceMode.SelectedIndex < 0 OrElse CmbDeviceMode.SelectedIndex > 2 Then
            SetStatus("اختر وضع الجهاز قبل الحفظ.")
            CmbDeviceMode.Focus()
            Return
        End If
        Dim mode = CType(CmbDeviceMode.SelectedIndex, VelratoWhatsAppDeviceMode)
        Dim fingerprint As String = Nothing
        ' Shared-queue members must name their dispatcher device; other modes save with a Nothing
        ' fingerprint.
        If mode = VelratoWhatsAppDeviceMode.SharedQueueMember Then
            fingerprint = CmbDispatcherDevice.Text.Trim()
            If fingerprint.Length = 0 Then
                SetStatus("اختر الجهاز الأصلي لوضع عضو الطابور المشترك.")
                CmbDispatcherDevice.Focus()
                Return
            End If
        End If
        Try
            _runtime.SaveDevice(mode, fingerprint)
            _configurationDirty = False
            SetStatus("تم حفظ إعداد الجهاز.")
            ' Reloading resets the combos and dirty state from what was actually stored, then the
            ' main status is refreshed.
            Call RefreshAdvancedState()
            Call RefreshConnectionStatus()
        Catch ex As Exception
            Call ShowOperationFailure(ex, "تعذر حفظ إعداد الجهاز. أعد المحاولة أو تواصل مع الدعم.", "WA_DEVICE_SAVE_FAILED")
        End Try
    End Sub

    Private Sub SessionFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _configurationDirty Then
            ' Closing proceeds only when the user explicitly answers Yes; No (the default) cancels
            ' the close.
            e.Cancel = Not (XtraMessageBox.Show(Me, "لم تحفظ إعداد الجهاز. هل تريد إغلاق النافذة وتجاهل التعديل؟", "إعداد واتساب", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes)
        End If
    End Sub

    Private Sub BtnRecoverSessionKey_Click(sender As Object, e As EventArgs) Handles BtnRecoverSessionKey.Click
        ' Runs under the operation gate; EndOperation in Finally re-enables the commands whether
        ' recovery succeeds or fails.
        If Not BeginOperation() Then Return
        Try
            Call ApplyRecoveryState(_runtime.RecoverSessionKeyLocally())
        Catch ex As Exception
            Call ShowOperationFailure(ex, "تعذر استرداد مفتاح الجلسة محليًا.", "WA_SESSION_KEY_RECOVERY_FAILED")
        Finally
            EndOperation()
        End Try
    End Sub

    Private Sub RefreshRecoveryState()
        If Not VerifySessionAdmin(False) Then Return
        Try
            Call ApplyRecoveryState(_runtime.ReadSessionKeyRecoveryStatus())
        Catch ex As Exception
            Call ShowOperationFailure(ex, "تعذر قراءة حالة استرداد المفتاح.", "WA_SESSION_KEY_RECOVERY_STATUS_FAILED")
        End Try
    End Sub

    Private Sub ApplyRecoveryState(ByVal status As SilaWhatsAppSessionRecoveryStatus)
        ' A Nothing status counts as not pending, which hides all three recovery buttons and shows
        ' the default label.
        Dim pending = status IsNot Nothing AndAlso status.Pending
        LblRecoveryState.Text = If(status Is Nothing OrElse String.IsNullOrWhiteSpace(status.UserMessageArabic), "لا توجد عملية استرداد معلقة.", status.UserMessageArabic)
        BtnRecoverSessionKey.Visible = pending
        ' Regenerate and delete are offered only when recovery is pending and has reached the
        ' Prepared state.
        BtnResolveRecoveryByRegenerate.Visible = pending AndAlso status.State = VelratoWhatsAppSessionRecoveryState.Prepared
        BtnResolveRecoveryByDelete.Visible = pending AndAlso status.State = VelratoWhatsAppSessionRecoveryState.Prepared
    End Sub

    ''' <summary>
    ''' Maps a three-way combo to an optional flag: index 0 means "leave unchanged" (Nothing), 1 is
    ''' True, 2 is False. Any other index, including -1, throws.
    ''' </summary>
    Friend Shared Function TriStateValue(ByVal selectedIndex As Integer) As Boolean?
        Select Case selectedIndex
            Case 0 : Return Nothing
            Case 1 : Return True
            Case 2 : Return False
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(selectedIndex))
        End Select
    End Function

    Private Shared Function OptionalText(ByVal value As String) As String
        ' Blank or whitespace text becomes Nothing so the field is omitted from the update rather
        ' than sent as empty.
        Return If(String.IsNullOrWhiteSpace(value), Nothing, value.Trim())
    End Function

    Private Function BuildSessionUpdateRequest(ByVal proxySnapshot As String) As SilaWhatsAppSessionUpdateRequest
        Return New SilaWhatsAppSessionUpdateRequest With {
            .Name = OptionalText(TxtSettingsSessionName.Text),
            .PhoneNumber = OptionalText(TxtSettingsPhone.Text),
            .AccountProtection = TriStateValue(CmbAccountProtection.SelectedIndex),
            .LogMessages = TriStateValue(CmbLogMessages.SelectedIndex),
            .ReadIncomingMessages = TriStateValue(CmbReadIncomingMessages.SelectedIndex),
            .AutoRejectCalls = TriStateValue(CmbAutoRejectCalls.SelectedIndex),
            .IgnoreGroups = TriStateValue(CmbIgnoreGroups.SelectedIndex),
            .IgnoreChannels = TriStateValue(CmbIgnoreChannels.SelectedIndex),
            .IgnoreBroadcasts = TriStateValue(CmbIgnoreBroadcasts.SelectedIndex),
            .ProxyUrl = proxySnapshot,
            .AlwaysOnline = TriStateValue(CmbAlwaysOnline.SelectedIndex)
        }
    End Function

    ''' <summary>
    ''' True only when every field is unset. A Nothing request returns False, so callers cannot
    ''' treat it as an empty update.
    ''' </summary>
    Private Shared Function IsEmptyUpdate(ByVal request As SilaWhatsAppSessionUpdateRequest) As Boolean
        Return request IsNot Nothing AndAlso request.Name Is Nothing AndAlso request.PhoneNumber Is Nothing AndAlso
            Not request.AccountProtection.HasValue AndAlso Not request.LogMessages.HasValue AndAlso
            Not request.ReadIncomingMessages.HasValue AndAlso Not request.AutoRejectCalls.HasValue AndAlso
            Not request.IgnoreGroups.HasValue AndAlso Not request.IgnoreChannels.HasValue AndAlso
            Not request.IgnoreBroadcasts.HasValue AndAlso request.ProxyUrl Is Nothing AndAlso
            Not request.AlwaysOnline.HasValue
    End Function

    Private Function ConfirmReadIncomingMessages() As Boolean
        Return XtraMessageBox.Show(Me, "تفعيل قراءة الرسائل الواردة قد يغيّر حالة الرسائل على الهاتف. هل تريد المتابعة؟", "تأكيد قراءة الرسائل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes
    End Function

    Friend Sub ClearSensitiveInput()
        If TxtProxyAddress IsNot Nothing Then TxtProxyAddress.Text = String.Empty
    End Sub

    Private Sub ResetSessionSettingsInputs()
        TxtSettingsSessionName.Text = String.Empty
        TxtSettingsPhone.Text = String.Empty
        ' Index 0 maps to Nothing through TriStateValue, so a reset form produces an empty update.
        For Each combo In {CmbAccountProtection, CmbAlwaysOnline, CmbLogMessages, CmbReadIncomingMessages, CmbAutoRejectCalls, CmbIgnoreGroups, CmbIgnoreChannels, CmbIgnoreBroadcasts}
            combo.SelectedIndex = 0
        Next
        ClearSensitiveInput()
        ' Clearing the confirmation means the next update enabling incoming-message reading asks
        ' again.
        _readIncomingConfirmed = False
    End Sub

    Private Sub AdvancedTabs_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles AdvancedTabs.SelectedPageChanged
        ' Logs load lazily on the first visit to the logs tab only; _logsLoaded is set before
        ' loading so later tab switches do not reload page 1.
        If AdvancedTabs.SelectedTabPage IsNot TabAdvLogs OrElse _logsLoaded OrElse Not VerifySessionAdmin(False) Then Return
        _logsLoaded = True
        Call ReloadLogsPage(1)
    End Sub

    Friend Function TryApplyLogPage(ByVal page As SilaWhatsAppSessionLogPage, ByVal requestVersion As Long, ByVal cancellationToken As Threading.CancellationToken) As Boolean
        ' Discards results that are Nothing, cancelled, or stale. A result is stale when
        ' _logLoadVersion has moved on since the request, for example when a newer page request
        ' overtook this one. Interlocked.Read keeps the 64-bit read atomic.
        If page Is Nothing OrElse cancellationToken.IsCancellationRequested OrElse requestVersion <> Threading.Interlocked.Read(_logLoadVersion) Then Return False
        If IsDisposed OrElse Disposing Then Return False
        Call ApplyLogPage(page)
        Return True
    End Function

    Friend Sub ApplyLogPage(ByVal page As SilaWhatsAppSessionLogPage)
        If page Is Nothing Then Return
        ' Server values are clamped so paging stays sane. Example: CurrentPage 0 and LastPage 0
        ' give page 1 of 1. CurrentPage 5 with LastPage 3 gives last page 5. PerPage 250 becomes
        ' 100. PerPage 0 keeps the previous size, still limited to 1..100.
        _logCurrentPage = Math.Max(1, page.CurrentPage)
        _logLastPage = Math.Max(_logCurrentPage, Math.Max(1, page.LastPage))
        _logPageSize = Math.Max(1, Math.Min(100, If(page.PerPage > 0, page.PerPage, _logPageSize)))

        Dim rows As New ComponentModel.BindingList(Of VelratoWhatsAppSessionLogDisplayRow)
        If page.Items IsNot Nothing Then
            For Each entry In page.Items
                ' Nothing entries are skipped, so the grid can hold fewer rows than the page
                ' reported.
                If entry Is Nothing Then Continue For
                rows.Add(New VelratoWhatsAppSessionLogDisplayRow With {
                    .Id = entry.Id,
                    .WhatsAppSessionId = entry.WhatsAppSessionId,
                    .EventType = SafeLogText(entry.EventType),
                    .Status = SafeLogText(entry.Status),
                    .OccurredAt = entry.OccurredAt.ToLocalTime()
                })
            Next
        End If
        LogsGrid.DataSource = rows
        ' The first row is focused and its details loaded directly; an empty page clears the
        ' detail fields instead of leaving the previous page's selection.
        If rows.Count > 0 Then
            LogsView.FocusedRowHandle = 0
            Call LoadSelectedLogDetails()
        Else
            Call ClearSelectedLogDetails()
        End If
        ' A negative total is shown as 0.
        LblPageState.Text = "الصفحة " & _logCurrentPage.ToString() & " من " & _logLastPage.ToString() & " — الإجمالي " & Math.Max(0, page.Total).ToString()
        Call UpdateLogPageCommands()
    End Sub

    Private Sub LogsView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles LogsView.FocusedRowChanged
        Call LoadSelectedLogDetails()
    End Sub

    Private Sub LoadSelectedLogDetails()
        ' No focused row, or a row of another type, clears the detail fields.
        Dim row = TryCast(LogsView.GetFocusedRow(), VelratoWhatsAppSessionLogDisplayRow)
        If row Is Nothing Then
            Call ClearSelectedLogDetails()
            Return
        End If

        TxtSelectedLogId.Text = row.Id.ToString(CultureInfo.InvariantCulture)
        TxtSelectedLogSessionId.Text = row.WhatsAppSessionId.ToString(CultureInfo.InvariantCulture)
        TxtSelectedLogEventType.Text = LogEventText(row.EventType)
        TxtSelectedLogStatus.Text = LogStatusText(row.Status)
        ' A fixed invariant pattern keeps the date free of the current culture's calendar and
        ' digits.
        TxtSelectedLogOccurredAt.Text = row.OccurredAt.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
    End Sub

    Private Sub LogsView_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles LogsView.CustomColumnDisplayText
        If e.Column Is Nothing Then Return
        ' Only the displayed text is translated; the bound rows keep the raw event and status
        ' values.
        If String.Equals(e.Column.FieldName, "EventType", StringComparison.Ordinal) Then
            e.DisplayText = LogEventText(Convert.ToString(e.Value, CultureInfo.InvariantCulture))
        ElseIf String.Equals(e.Column.FieldName, "Status", StringComparison.Ordinal) Then
            e.DisplayText = LogStatusText(Convert.ToString(e.Value, CultureInfo.InvariantCulture))
        ElseIf String.Equals(e.Column.FieldName, "OccurredAt", StringComparison.Ordinal) Then
            ' Left-to-right marks keep the date and time from being reordered in the right-to-left
            ' grid.
            e.DisplayText = ChrW(&H200E) & e.DisplayText & ChrW(&H200E)
        End If
    End Sub

End Class
