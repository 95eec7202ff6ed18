' Configures the form's grids, error reporting, QR display, closing behaviour and the session
' toolbar ("rail") from the current device state. The three grid setup routines share one pattern:
' hide every column, show a fixed ordered list, then apply captions, read-only settings and
' left-to-right formatting. One display-text handler shared by all three views adds direction
' marks, status text and short batch ids. Failures are reduced to a diagnostic code and throttled
' per code before capture. Rail buttons are shown only when both wanted and on the selected tab,
' and ApplySessionAvailability decides which session actions are wanted.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports MessagingToolkit.QRCode.Codec
Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Hides every column and removes it from the customization form, so only the six named fields
    ''' can ever appear and in the order of expectedOrder.
    ''' </summary>
    Private Sub ConfigureBulkColumns()
        For Each column As GridColumn In BulkView.Columns
            column.Visible = False
            column.OptionsColumn.ShowInCustomizationForm = False
        Next
        SetCaption(BulkView, "Name", "الاسم")
        SetCaption(BulkView, "RecipientE164", "الرقم")
        SetCaption(BulkView, "Selected", "تحديد")
        SetCaption(BulkView, "IsEligible", "جاهز")
        SetCaption(BulkView, "ExclusionReason", "سبب الاستبعاد")
        SetCaption(BulkView, "PhoneVerificationState", "التحقق")

        ' Each field's array index becomes its VisibleIndex, so Selected is the first column; a
        ' field missing from the data source is skipped without shifting the others.
        Dim expectedOrder As String() = {"Selected", "Name", "RecipientE164", "PhoneVerificationState", "IsEligible", "ExclusionReason"}
        For i As Integer = 0 To expectedOrder.Length - 1
            Dim column = BulkView.Columns.ColumnByFieldName(expectedOrder(i))
            If column IsNot Nothing Then
                column.Visible = True
                column.VisibleIndex = i
            End If
        Next

        ' Auto width is on, so the widths below act as relative sizes within the view.
        BulkView.OptionsView.ColumnAutoWidth = True
        SetBulkColumnWidth("Name", 180)
        SetBulkColumnWidth("RecipientE164", 140)
        SetBulkColumnWidth("Selected", 70)
        SetBulkColumnWidth("IsEligible", 75)
        SetBulkColumnWidth("ExclusionReason", 180)
        SetBulkColumnWidth("PhoneVerificationState", 130)
        ' ConfigureReadOnlyGrid locks every column, including Selected, so the checkbox column
        ' must be unlocked after it; reversing these steps would leave rows unselectable.
        ConfigureReadOnlyGrid(BulkView)
        Dim selectedColumn As GridColumn = BulkView.Columns.ColumnByFieldName("Selected")
        If selectedColumn IsNot Nothing Then
            selectedColumn.OptionsColumn.AllowEdit = True
            selectedColumn.OptionsColumn.ReadOnly = False
        End If
    End Sub

    ''' <summary>
    ''' Returns quietly for an unknown field; otherwise applies a floor of 60. A request of 180
    ''' gives 180, and a request of 40 would give 60.
    ''' </summary>
    Private Sub SetBulkColumnWidth(field As String, width As Integer)
        Dim column = BulkView.Columns.ColumnByFieldName(field)
        If column Is Nothing Then
            Return
        End If

        column.MinWidth = 60
        column.Width = Math.Max(column.MinWidth, width)
    End Sub

    ''' <summary>
    ''' Turns every bulk-send input, and grid editing, on or off together.
    ''' </summary>
    Private Sub SetBulkEditingEnabled(enabled As Boolean)
        BtnBulkEnqueue.Enabled = enabled
        BtnImportRecipients.Enabled = enabled
        BtnAddRecipient.Enabled = enabled
        BtnBulkPreview.Enabled = enabled
        BtnVerifyRecipients.Enabled = enabled
        BtnBulkAccountLookup.Enabled = enabled
        BtnSelectAll.Enabled = enabled
        BtnDeselectAll.Enabled = enabled
        BtnRemoveRows.Enabled = enabled
        BulkMessage.Enabled = enabled
        BulkAttachment.Enabled = enabled
        CmbBulkAttachmentKind.Enabled = enabled
        ChkBulkValidateNumbers.Enabled = enabled
        ChkBulkRetryDefiniteFailures.Enabled = enabled
        ChkBulkPeriodicPause.Enabled = enabled
        SpinDelayMinSeconds.Enabled = enabled
        SpinDelayMaxSeconds.Enabled = enabled
        SpinPauseEveryCount.Enabled = enabled
        SpinPauseMinSeconds.Enabled = enabled
        SpinPauseMaxSeconds.Enabled = enabled
        BulkView.OptionsBehavior.Editable = enabled
        ' ApplyBulkOptionState runs only when enabling; disabling leaves every listed control off.
        If enabled Then
            ApplyBulkOptionState()
        End If
    End Sub

    ''' <summary>
    ''' The queue source uses Arabic field names, so these strings are field names, not captions;
    ''' only BatchId needs a caption.
    ''' </summary>
    Private Sub ConfigureQueueColumns()
        For Each column As GridColumn In QueueView.Columns
            column.Visible = False
            column.OptionsColumn.ShowInCustomizationForm = False
        Next
        Dim visibleColumns As String() = {"الحالة", "الرقم", "المصدر", "BatchId", "المحاولات", "وقت الإضافة", "رسالة المستخدم"}
        For i As Integer = 0 To visibleColumns.Length - 1
            Dim column = QueueView.Columns.ColumnByFieldName(visibleColumns(i))
            If column IsNot Nothing Then
                column.Visible = True
                column.VisibleIndex = i
            End If
        Next
        SetCaption(QueueView, "BatchId", "الدفعة")
        ConfigureReadOnlyGrid(QueueView)
        ' The number and date columns are forced left-to-right, and the date gets a fixed
        ' yyyy-MM-dd HH:mm format.
        ConfigureCanonicalLtrColumn(QueueView, "الرقم")
        ConfigureCanonicalLtrColumn(QueueView, "وقت الإضافة", "yyyy-MM-dd HH:mm")
    End Sub

    Private Sub ConfigureOutboxEventColumns()
        For Each column As GridColumn In OutboxEventsView.Columns
            column.Visible = False
            column.OptionsColumn.ShowInCustomizationForm = False
        Next
        Dim visibleColumns As String() = {"CreatedUtc", "NextStatus", "AttemptNo", "DiagnosticCode", "ProviderMessageId", "DeviceFingerprint"}
        For i As Integer = 0 To visibleColumns.Length - 1
            Dim column = OutboxEventsView.Columns.ColumnByFieldName(visibleColumns(i))
            If column IsNot Nothing Then
                column.Visible = True
                column.VisibleIndex = i
                ' Unlike the other grids, the displayed event columns stay available in the
                ' customization form, while the hidden ones do not.
                column.OptionsColumn.ShowInCustomizationForm = True
            End If
        Next
        SetCaption(OutboxEventsView, "CreatedUtc", "التاريخ والوقت")
        SetCaption(OutboxEventsView, "NextStatus", "الحالة")
        SetCaption(OutboxEventsView, "AttemptNo", "المحاولة")
        SetCaption(OutboxEventsView, "DiagnosticCode", "رمز التشخيص")
        SetCaption(OutboxEventsView, "ProviderMessageId", "رسالة المزود")
        SetCaption(OutboxEventsView, "DeviceFingerprint", "الجهاز")
        ConfigureReadOnlyGrid(OutboxEventsView)
        ConfigureCanonicalLtrColumn(OutboxEventsView, "CreatedUtc", "yyyy-MM-dd HH:mm")
        ConfigureCanonicalLtrColumn(OutboxEventsView, "DiagnosticCode")
        ConfigureCanonicalLtrColumn(OutboxEventsView, "ProviderMessageId")
        ConfigureCanonicalLtrColumn(OutboxEventsView, "DeviceFingerprint")
    End Sub

    ''' <summary>
    ''' Shared by all three grids, so each branch checks the field name, and where needed the
    ''' sender, before changing the text; the first matching branch returns.
    ''' </summary>
    Private Sub RecipientE164_CustomColumnDisplayText(sender As Object,
                                                      e As CustomColumnDisplayTextEventArgs) _
            Handles BulkView.CustomColumnDisplayText,
                    QueueView.CustomColumnDisplayText,
                    OutboxEventsView.CustomColumnDisplayText
        If e.Column Is Nothing Then
            Return
        End If

        Dim fieldName As String = e.Column.FieldName
        ' Date columns are wrapped on both sides with U+200E (left-to-right mark) so the formatted
        ' time keeps its digit order inside right-to-left text.
        If String.Equals(fieldName, "وقت الإضافة", StringComparison.Ordinal) OrElse
           String.Equals(fieldName, "CreatedUtc", StringComparison.Ordinal) Then
            e.DisplayText = ChrW(&H200E) & e.DisplayText & ChrW(&H200E)
            Return
        End If

        ' Status text is translated only for the events grid and only when the cell holds the enum
        ' itself; other value types keep their default text.
        If ReferenceEquals(sender, OutboxEventsView) AndAlso
           String.Equals(fieldName, "NextStatus", StringComparison.Ordinal) AndAlso
           TypeOf e.Value Is VelratoWhatsAppJobStatus Then
            e.DisplayText = SilaWhatsAppCenterPresenter.JobStatusText(CType(e.Value, VelratoWhatsAppJobStatus))
            Return
        End If

        If String.Equals(fieldName, "BatchId", StringComparison.Ordinal) Then
            Dim batchId As Guid
            ' The "N" format is 32 hex digits with no hyphens, so
            ' 3f2504e0-4f89-11d3-9a0c-0305e82c3301 shows as 3f2504e0; a value that does not parse
            ' keeps its default text.
            If Guid.TryParse(Convert.ToString(e.Value, CultureInfo.InvariantCulture), batchId) Then
                e.DisplayText = batchId.ToString("N").Substring(0, 8)
            End If
            Return
        End If

        If String.Equals(fieldName, "RecipientE164", StringComparison.Ordinal) OrElse
           String.Equals(fieldName, "الرقم", StringComparison.Ordinal) Then
            ' Phone numbers get a leading left-to-right mark so a leading plus sign stays in front
            ' of the digits; empty values are left as they are.
            Dim value = Convert.ToString(e.Value, CultureInfo.InvariantCulture)
            If Not String.IsNullOrEmpty(value) Then
                e.DisplayText = ChrW(&H200E) & value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Locks and centres every column of the view, header and cell alike; callers re-enable any
    ''' editable column afterwards.
    ''' </summary>
    Private Shared Sub ConfigureReadOnlyGrid(view As GridView)
        For Each column As GridColumn In view.Columns
            column.OptionsColumn.AllowEdit = False
            column.OptionsColumn.ReadOnly = True
            column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' Silently does nothing for a null view, a blank field name or a missing column. Without a
    ''' format string only the text direction and alignment change.
    ''' </summary>
    Private Shared Sub ConfigureCanonicalLtrColumn(view As GridView,
                                                   fieldName As String,
                                                   Optional formatString As String = Nothing)
        If view Is Nothing OrElse String.IsNullOrWhiteSpace(fieldName) Then
            Return
        End If

        Dim column = view.Columns.ColumnByFieldName(fieldName)
        If column Is Nothing Then
            Return
        End If

        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.RightToLeft = False
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ' Any format string passed here is treated as a date/time format.
        If Not String.IsNullOrWhiteSpace(formatString) Then
            column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            column.DisplayFormat.FormatString = formatString
        End If
    End Sub

    Private Shared Sub SetCaption(view As GridView, field As String, caption As String)
        Dim column = view.Columns.ColumnByFieldName(field)
        If column IsNot Nothing Then
            column.Caption = caption
        End If
    End Sub

    ''' <summary>
    ''' Reads the focused row's cell through SafeText, so a missing value or DBNull becomes an empty
    ''' string and other values are trimmed invariant-culture text.
    ''' </summary>
    Private Shared Function FocusedText(view As GridView, field As String) As String
        Return SafeText(view.GetFocusedRowCellValue(field))
    End Function

    Private Shared Function SafeText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return String.Empty
        End If
        Return Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Blank or whitespace-only input shows a dash; any other input is trimmed.
    ''' </summary>
    Private Shared Function DisplayOrDash(value As String) As String
        Return If(String.IsNullOrWhiteSpace(value), "—", value.Trim())
    End Function

    ''' <summary>
    ''' Any mode not listed, including future enum values, maps to the "unknown" text.
    ''' </summary>
    Private Shared Function DeviceModeText(mode As VelratoWhatsAppDeviceMode) As String
        Select Case mode
            Case VelratoWhatsAppDeviceMode.Independent
                Return "مستقل"
            Case VelratoWhatsAppDeviceMode.SharedQueueDispatcher
                Return "موزع طابور مشترك"
            Case VelratoWhatsAppDeviceMode.SharedQueueMember
                Return "عضو في طابور مشترك"
            Case Else
                Return "غير معروف"
        End Select
    End Function

    ''' <summary>
    ''' Walks the exception and its inner exceptions from the outside in. A provider exception with
    ''' a non-blank DiagnosticCode wins; otherwise an InvalidOperationException whose message starts
    ''' with WA_ supplies the message itself. For example, an outer exception wrapping an
    ''' InvalidOperationException("WA_X") returns WA_X, and a chain with neither kind returns
    ''' fallback.
    ''' </summary>
    Private Shared Function SafeOperationCode(ex As Exception, fallback As String) As String
        Dim current = ex
        While current IsNot Nothing
            Dim providerException = TryCast(current, VelratoWhatsAppProviderException)
            If providerException IsNot Nothing AndAlso
               Not String.IsNullOrWhiteSpace(providerException.DiagnosticCode) Then
                Return providerException.DiagnosticCode
            End If
            If TypeOf current Is InvalidOperationException AndAlso
               current.Message.StartsWith("WA_", StringComparison.Ordinal) Then
                Return current.Message
            End If
            current = current.InnerException
        End While
        Return fallback
    End Function

    ''' <summary>
    ''' Records the code before showing the dialog, so the capture happens even if the dialog is
    ''' closed at once; a blank message falls back to a generic retry text.
    ''' </summary>
    Private Shared Sub ShowSafeError(message As String, code As String)
        RecordSafeFailureCode(code)
        XtraMessageBox.Show(If(String.IsNullOrWhiteSpace(message), "تعذر إكمال العملية. حاول مرة أخرى.", message.Trim()),
                            "مركز واتساب",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Any error raised while recording is swallowed, so recording a diagnostic never stops the
    ''' message box or the caller's flow.
    ''' </summary>
    Private Shared Sub RecordSafeFailureCode(code As String)
        Try
            If Not ShouldRecordCenterFailure(code) Then
                Return
            End If

            ' Only the code is wrapped in a new exception, so the capture carries the code rather
            ' than any original message.
            VelratoFailureDiagnostics.Capture(
                New InvalidOperationException(code),
                "WhatsApp.Center." & code,
                "",
                Nothing)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same code extraction as the UI path, so the throttle key and the capture tag both
    ''' come from the resolved code.
    ''' </summary>
    Private Shared Sub RecordCenterFailure(failure As Exception, fallbackCode As String)
        Try
            Dim code = SafeOperationCode(failure, fallbackCode)
            If Not ShouldRecordCenterFailure(code) Then
                Return
            End If

            VelratoFailureDiagnostics.Capture(failure, "WhatsApp.Center." & code, "", Nothing)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Throttles captures to one per code every 60 seconds, under a lock on the shared timestamp
    ''' map. For example, a code recorded at 10:00:00 is refused at 10:00:30 and accepted again at
    ''' 10:01:05, when its timestamp resets. A refused call does not refresh the timestamp, and a
    ''' null code shares the empty-string key.
    ''' </summary>
    Private Shared Function ShouldRecordCenterFailure(code As String) As Boolean
        SyncLock CenterFailureTimes
            Dim key = If(code, String.Empty)
            Dim previous As DateTime
            If CenterFailureTimes.TryGetValue(key, previous) AndAlso
               DateTime.UtcNow - previous < TimeSpan.FromSeconds(60) Then
                Return False
            End If
            CenterFailureTimes(key) = DateTime.UtcNow
            Return True
        End SyncLock
    End Function

    Private Sub ShowQrPayload(payload As String)
        ' The old image is detached from the picture box before it is disposed, so the control
        ' never holds a disposed image; passing Nothing therefore also releases the image.
        Dim old = QrPicture.Image
        QrPicture.Image = Nothing
        If old IsNot Nothing Then
            old.Dispose()
        End If

        If String.IsNullOrWhiteSpace(payload) Then
            QrGroup.Visible = False
            Return
        End If

        ' The trimmed payload is rendered at scale 6, and the group is shown only once an image
        ' exists.
        Dim encoder As New QRCodeEncoder With {
            .QRCodeScale = 6
        }
        QrPicture.Image = encoder.Encode(payload.Trim())
        QrGroup.Visible = True
        QrPicture.Visible = True
    End Sub

    Private Sub ArchiveSendClosing(sender As Object, e As FormClosingEventArgs) _
        Handles Me.FormClosing
        ' While an individual send command is still running, closing is refused outright with no
        ' prompt.
        If _archiveFiles IsNot Nothing AndAlso _individualCommandInFlight Then
            e.Cancel = True
            Return
        End If
        ' An archive file with OutboxId 0 and a failure diagnostic means its queue insertion was
        ' never confirmed. Only a user-initiated close asks first, and the default button is No,
        ' so pressing Enter keeps the form open.
        If _archiveFiles IsNot Nothing AndAlso e.CloseReason = CloseReason.UserClosing AndAlso
           _archiveFiles.Any(Function(f) f.OutboxId = 0 AndAlso Not String.IsNullOrEmpty(f.FailureDiagnostic)) Then
            Dim decision = "بعض ملفات الأرشيف لم يتأكد إدراجها في طابور واتساب، وقد تكون أُدرجت فعلًا." & Environment.NewLine &
                "أعد المحاولة من هذه النافذة بالمستلم نفسه، أو راجع الطابور قبل إرسالها من جديد حتى لا تتكرر الرسالة." & Environment.NewLine &
                "هل تريد الإغلاق الآن؟"
            If XtraMessageBox.Show(Me, decision, "إرسال الأرشيف", MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub FrmWhatsAppCenter_FormClosed(sender As Object, e As FormClosedEventArgs) _
        Handles Me.FormClosed
        ' The closing flag is set first and the timers are stopped before the cancellations, so no
        ' tick or pending callback starts new work during teardown.
        _closing = True
        QrStatusTimer.Enabled = False
        BatchRefreshTimer.Enabled = False
        _uiCancellation.Cancel()
        CancelActiveLogLoad()
        ClearSensitiveInput()
        If _bulkVerificationCancellation IsNot Nothing Then
            _bulkVerificationCancellation.Cancel()
        End If
        ShowQrPayload(Nothing)
        ResetQueueTechnicalDetails()
        ' The runtime is disposed before _uiCancellation, so cancellation has already been
        ' signalled by the time its source is disposed.
        If _runtime IsNot Nothing Then
            _runtime.Dispose()
        End If
        _runtime = Nothing
        _uiCancellation.Dispose()
    End Sub

    ''' <summary>
    ''' Does nothing once the form is disposing; blank text shows the default "ready" text.
    ''' </summary>
    Friend Sub SetStatus(text As String)
        If StatusLabel IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing Then
            StatusLabel.Text = If(String.IsNullOrWhiteSpace(text), "جاهز.", text.Trim())
        End If
    End Sub

    ''' <summary>
    ''' _railWanted records intent and is kept apart from visibility, so a button stays wanted while
    ''' its tab is hidden and reappears when the tab is selected again.
    ''' </summary>
    Private Sub SetRail(button As DevExpress.XtraEditors.SimpleButton, wanted As Boolean)
        If wanted Then _railWanted.Add(button) Else _railWanted.Remove(button)
        ApplyRailVisibility(button)
    End Sub

    Private Function IsRailWanted(button As DevExpress.XtraEditors.SimpleButton) As Boolean
        Return _railWanted.Contains(button)
    End Function

    Private Sub ApplyRailVisibility(button As DevExpress.XtraEditors.SimpleButton)
        Dim owner As XtraTabPage = Nothing
        ' A button with no owning tab in _railTab counts as always on an active tab; a registered
        ' button shows only while its tab is selected.
        Dim ownerActive = Not _railTab.TryGetValue(button, owner) OrElse MainTabs.SelectedTabPage Is owner
        button.Visible = _railWanted.Contains(button) AndAlso ownerActive
    End Sub

    ''' <summary>
    ''' Only buttons registered in _railTab are refreshed here, so a wanted button with no owning
    ''' tab changes visibility only through SetRail.
    ''' </summary>
    Private Sub UpdateRail()
        For Each button In _railTab.Keys
            ApplyRailVisibility(button)
        Next
    End Sub

    ''' <summary>
    ''' Maps each toolbar button to the tab it belongs to, then marks the default set as wanted;
    ''' session buttons other than refresh stay unwanted until ApplySessionAvailability enables
    ''' them.
    ''' </summary>
    Private Sub RegisterRailButtons()
        For Each button In {BtnCreateSession, BtnLinkExistingSession, BtnConnectSession,
                            BtnCompleteDeletion, BtnDisconnectSession, BtnRestartSession,
                            BtnTestSession, BtnDeleteSession, BtnRefreshStatus}
            _railTab(button) = TabConnectionStatus
        Next
        _railTab(BtnIndividualEnqueue) = TabIndividualSend
        For Each button In {BtnBulkEnqueue, BtnBulkPreview, BtnPauseBatch, BtnResumeBatch, BtnCancelBatch}
            _railTab(button) = TabBulkSend
        Next
        For Each button In {BtnTemplateAdd, BtnTemplateEdit, BtnTemplateDelete, BtnRuleAdd, BtnRuleEdit, BtnRuleDelete}
            _railTab(button) = TabTemplatesRules
        Next
        For Each button In {BtnQueueRefresh, BtnToggleQueueDetails, BtnQueuePause, BtnQueueResume, BtnQueueCancel}
            _railTab(button) = TabQueueHistory
        Next

        For Each button In {
            BtnRefreshStatus, BtnIndividualEnqueue, BtnBulkEnqueue, BtnBulkPreview,
            BtnTemplateAdd, BtnTemplateEdit, BtnTemplateDelete, BtnRuleAdd, BtnRuleEdit,
            BtnRuleDelete, BtnQueueRefresh, BtnToggleQueueDetails
        }
            _railWanted.Add(button)
        Next
        UpdateRail()
    End Sub

    Private Sub MainTabs_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) _
        Handles MainTabs.SelectedPageChanged
        UpdateRail()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' All five checks must pass, including that the current user is still the one captured at
    ''' authentication, so a different signed-in user is refused. With showMessage False it only
    ''' reports the result.
    ''' </summary>
    Private Function VerifySessionAdmin(showMessage As Boolean) As Boolean
        Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim allowed = _runtime IsNot Nothing AndAlso
                      userNumber = _authenticatedUserNumber AndAlso
                      SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(userNumber) AndAlso
                      GlobalVariables.FormAccess("الواتساب", False) AndAlso
                      VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(userNumber)
        If Not allowed AndAlso showMessage Then
            XtraMessageBox.Show("إدارة جلسة واتساب متاحة لمدير النظام فقط، مع ترخيص واتساب فعال.",
                                "مركز واتساب",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
        End If
        Return allowed
    End Function

    ''' <summary>
    ''' Any exception, or a missing runtime, yields Nothing, which callers treat as no pending
    ''' deletion.
    ''' </summary>
    Private Function ReadPendingDeletionSafe() As String
        If _runtime Is Nothing Then
            Return Nothing
        End If
        Try
            Return _runtime.ReadPendingDeletion()
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function HasSessionId(state As SilaWhatsAppCenterDeviceState) As Boolean
        Return state IsNot Nothing AndAlso
               state.Exists AndAlso
               Not String.IsNullOrWhiteSpace(state.SessionId)
    End Function

    ''' <summary>
    ''' Precedence is: pending deletion first, then a missing session id, then the session status.
    ''' Administrators get an action to take, while other users are told to ask the administrator.
    ''' </summary>
    Friend Shared Function ConnectionSentence(
            state As SilaWhatsAppCenterDeviceState,
            pendingDeletion As Boolean,
            isAdministrator As Boolean) As String
        If pendingDeletion Then
            Return If(isAdministrator,
                "حذف الجلسة السابقة لم يكتمل. اضغط «إكمال الحذف».",
                "حذف الجلسة السابقة لم يكتمل. اطلب من مدير النظام إكماله.")
        End If
        If Not HasSessionId(state) Then
            Return If(isAdministrator,
                "لا توجد جلسة. أنشئ جلسة أو اربط جلسة موجودة.",
                "لا توجد جلسة واتساب بعد. اطلب من مدير النظام إنشاءها.")
        End If
        Select Case state.SessionStatus
            Case SilaWhatsAppSessionStatus.Connected
                Return "متصل وجاهز للإرسال."
            Case SilaWhatsAppSessionStatus.NeedScan
                Return If(isAdministrator,
                    "امسح رمز QR من واتساب لإكمال الربط.",
                    "الجلسة بانتظار مسح رمز الربط. اطلب من مدير النظام إكمال الربط.")
            ' Connecting and NeedPasskey give the same wait-and-refresh text for both roles.
            Case SilaWhatsAppSessionStatus.Connecting,
                 SilaWhatsAppSessionStatus.NeedPasskey
                Return "جارٍ إكمال الاتصال. انتظر قليلًا ثم اضغط «تحديث الحالة»."
            Case SilaWhatsAppSessionStatus.LoggedOut,
                 SilaWhatsAppSessionStatus.Expired
                Return If(isAdministrator,
                    "انتهت الجلسة. اضغط «عرض QR» لإعادة الربط.",
                    "انتهت الجلسة. اطلب من مدير النظام إعادة ربطها.")
            Case SilaWhatsAppSessionStatus.Disconnected
                Return If(isAdministrator,
                    "الجلسة غير متصلة. اضغط «عرض QR» لإعادة الاتصال.",
                    "الجلسة غير متصلة. اطلب من مدير النظام إعادة الاتصال.")
            Case Else
                Return "تعذر معرفة حالة الجلسة. اضغط «تحديث الحالة»."
        End Select
    End Function

    ''' <summary>
    ''' Stores the state, derives permission flags and then sets button wants, input enablement and
    ''' the note text from them.
    ''' </summary>
    Private Sub ApplySessionAvailability(state As SilaWhatsAppCenterDeviceState)
        _lastDeviceState = state
        Dim admin = _runtime IsNot Nothing AndAlso SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber)
        Dim lacksSession = state Is Nothing OrElse Not state.Exists
        Dim hasSession = HasSessionId(state)
        ' Pending deletion is read only for administrators; for others it is always False.
        Dim pendingDeletion = admin AndAlso ReadPendingDeletionSafe() IsNot Nothing
        Dim canManage = _runtime IsNot Nothing AndAlso _runtime.CanAdministerSessions
        ' With no device record any mode is accepted; otherwise the device must be enabled and in
        ' Independent or SharedQueueDispatcher mode, so a SharedQueueMember device gets no create
        ' or recovery actions.
        Dim supportedMode = lacksSession OrElse
                            (state.IsEnabled AndAlso
                             (state.Mode = VelratoWhatsAppDeviceMode.Independent OrElse
                              state.Mode = VelratoWhatsAppDeviceMode.SharedQueueDispatcher))
        ' A running operation or unsaved configuration blocks creating and recovering sessions.
        ' Complete Deletion below checks only the running operation, so it stays available with
        ' unsaved configuration.
        Dim idle = Not _operationInFlight AndAlso Not _configurationDirty
        ' For example, an idle administrator on a device with no session id and no pending
        ' deletion gets canCreate True and hasSessionRecovery False, so only Create and Link are
        ' wanted.
        Dim canCreate = admin AndAlso supportedMode AndAlso Not hasSession AndAlso
                        Not pendingDeletion AndAlso idle
        Dim hasSessionRecovery = admin AndAlso supportedMode AndAlso hasSession AndAlso
                                 Not pendingDeletion AndAlso idle
        SetRail(BtnCreateSession, canCreate)
        SetRail(BtnLinkExistingSession, canCreate OrElse hasSessionRecovery)
        SetRail(BtnConnectSession, hasSessionRecovery)
        SetRail(BtnDisconnectSession, hasSessionRecovery)
        SetRail(BtnRestartSession, hasSessionRecovery)
        SetRail(BtnTestSession, hasSessionRecovery)
        ' Delete additionally requires the runtime to allow session administration.
        SetRail(BtnDeleteSession, hasSessionRecovery AndAlso canManage)
        SetRail(BtnCompleteDeletion, pendingDeletion AndAlso Not _operationInFlight)
        SessionGroup.Visible = admin AndAlso (pendingDeletion OrElse Not hasSession)
        TxtSessionName.Enabled = canCreate
        TxtPhone.Enabled = canCreate
        TxtExistingSession.Enabled = admin AndAlso supportedMode AndAlso Not pendingDeletion AndAlso idle
        TabAdvSettings.PageEnabled = hasSessionRecovery
        TabAdvLogs.PageEnabled = hasSessionRecovery
        CmbDispatcherDevice.Enabled = state IsNot Nothing AndAlso
                                      state.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember AndAlso
                                      Not _operationInFlight
        ' The first matching condition sets the note, so a pending deletion overrides every other
        ' message and the empty text applies only when none match.
        If pendingDeletion Then
            LblSessionNote.Text = "حذف الجلسة السابقة لم يكتمل، فلا يمكن إنشاء جلسة جديدة قبل إكماله. اضغط «إكمال الحذف»."
        ElseIf Not hasSession AndAlso Not canManage AndAlso _runtime IsNot Nothing Then
            LblSessionNote.Text = "إدارة الجلسات تتم عبر خدمة سيلا ولا تتوفر الآن من هذا الجهاز. أعد المحاولة لاحقًا أو تواصل مع الدعم الفني."
        ElseIf canCreate Then
            LblSessionNote.Text = "اكتب اسم الجلسة ورقم الهاتف ثم اضغط «إنشاء جلسة»، أو الصق مفتاح جلسة موجودة واضغط «ربط جلسة»."
        ElseIf state IsNot Nothing AndAlso state.Exists AndAlso state.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember Then
            LblSessionNote.Text = "هذا الجهاز عضو في طابور مشترك ولا يستضيف جلسة محلية. لتغيير ذلك افتح «متقدم»."
        ElseIf _configurationDirty Then
            LblSessionNote.Text = "لم تحفظ إعداد الجهاز بعد. احفظه من «متقدم» للمتابعة."
        Else
            LblSessionNote.Text = String.Empty
        End If
    End Sub

End Class
