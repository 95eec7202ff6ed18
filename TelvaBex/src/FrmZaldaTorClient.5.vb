' Backs the support client form's display and command flow. It formats ticket and attachment grid
' cells, derives default requester names and subjects, and enables or shows commands according to
' the selected ticket's status, its commercial action and the busy state. User operations are
' bracketed by TryBeginOperation and EndOperation, which share the operation gate and recompute
' availability through ApplyOperationAvailability. The problem-capture region toggles a timed
' recording and refreshes its status line on a timer tick. BuildProblemBundle packs the
' environment snapshot, trace files, staged files and failure diagnostics into one exported
' bundle. On close, the closing flag and the lifetime token are set first so that CanContinue
' stops late callbacks before timers, the recorder and players are disposed.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json
Imports ZaldaTor.Core
Imports ZaldaTor.Models
Imports Task = System.Threading.Tasks.Task

Partial Public Class FrmZaldaTorClient
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' تلوين موحّد للحالة المختارة بألوان DevExpress السمانتكية.
    ''' </summary>
    Private Sub ApplySelectedStatusAppearance(ByVal status As String)
        ' Status is trimmed and lower-cased before matching, so "Closed " and "CLOSED" both take
        ' the Information colour. Any status not listed falls back to Question.
        Select Case status.Trim().ToLowerInvariant()
            Case "closed", "resolvedawaitingcustomer"
                lblSelectedStatus.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Information
            Case "disputed", "cancelled"
                lblSelectedStatus.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Critical
            Case "awaitingcustomerapproval"
                lblSelectedStatus.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning
            Case Else
                lblSelectedStatus.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Question
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the raw grid values of three attachment columns with readable text. Any other
    ''' column keeps the grid's default text.
    ''' </summary>
    Private Sub viewAttachments_CustomColumnDisplayText(
        ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) _
        Handles viewAttachments.CustomColumnDisplayText
        ' Null and DBNull cells return early, so the grid shows its default empty text instead of
        ' failing in the conversions below.
        If e.Column Is Nothing OrElse e.Value Is Nothing OrElse TypeOf e.Value Is DBNull Then Return

        If String.Equals(e.Column.FieldName, "Kind", StringComparison.OrdinalIgnoreCase) Then
            e.DisplayText = ZaldaTorCodeMapper.AttachmentKindArabic(e.Value)
        ElseIf String.Equals(e.Column.FieldName, "FileSizeBytes", StringComparison.OrdinalIgnoreCase) Then
            ' Sizes under 1024 are shown as whole bytes. Larger sizes are shown in kilobytes with
            ' one decimal, e.g. 1536 becomes 1536/1024.0 = 1.5.
            Dim size As Long = Convert.ToInt64(e.Value, System.Globalization.CultureInfo.InvariantCulture)
            e.DisplayText = If(size < 1024L,
                size.ToString(System.Globalization.CultureInfo.InvariantCulture) & " بايت",
                (size / 1024.0).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & " ك.ب")
        ElseIf String.Equals(e.Column.FieldName, "CreatedAtUtc", StringComparison.OrdinalIgnoreCase) AndAlso
               TypeOf e.Value Is Date Then
            ' The stored value is treated as UTC and shown in local time. The invariant culture
            ' keeps the digits and separators the same on every machine.
            e.DisplayText = DirectCast(e.Value, Date).ToLocalTime().ToString(
                "yyyy-MM-dd  HH:mm", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' Maps stored priority and status codes to Arabic labels for display only. The bound values,
    ''' and any sorting or filtering on them, stay as the raw codes.
    ''' </summary>
    Private Sub viewTickets_CustomColumnDisplayText(
        ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) _
        Handles viewTickets.CustomColumnDisplayText

        ' Only the column is guarded here. A null value is still passed to the mapper, which
        ' decides how to show it.
        If e.Column Is Nothing Then
            Return
        End If

        If String.Equals(e.Column.FieldName, "Priority", StringComparison.OrdinalIgnoreCase) Then
            e.DisplayText = ZaldaTorCodeMapper.PriorityArabic(e.Value)
        ElseIf String.Equals(e.Column.FieldName, "Status", StringComparison.OrdinalIgnoreCase) Then
            e.DisplayText = ZaldaTorCodeMapper.StatusArabic(e.Value)
        End If
    End Sub

    ''' <summary>
    ''' Builds a key that is identical for a repeated upload of the same file to the same ticket.
    ''' For example, ticket 42, file "Log.TXT" and kind K give "42|client|K|log.txt|" followed by
    ''' the content hash. The file name is lower-cased, so a change of letter case alone does not
    ''' produce a new scope.
    ''' </summary>
    Private Shared Function BuildUploadScope(ByVal ticketId As Long, ByVal fileName As String,
                                             ByVal content As Byte(), ByVal kind As SupportAttachmentKind) As String
        Return ticketId.ToString(System.Globalization.CultureInfo.InvariantCulture) & "|client|" & kind.ToString() &
               "|" & fileName.ToLowerInvariant() & "|" & SupportAttachmentPolicy.ComputeSha256Hex(content)
    End Function

    ''' <summary>
    ''' A null name is treated as empty, and the extension check ignores case, so "memo.WAV" counts
    ''' as a wave file.
    ''' </summary>
    Private Shared Function IsWaveAttachment(ByVal fileName As String) As Boolean
        Return String.Equals(
            System.IO.Path.GetExtension(If(fileName, String.Empty)), ".wav", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Delegates to the player factory. The expected hash stays Nothing unless the caller has one
    ''' to pass.
    ''' </summary>
    Private Sub OpenVoicePlayer(ByVal fileName As String, ByVal content As Byte(),
                                Optional ByVal expectedSha256 As Byte() = Nothing)

        _voicePlayerFactory.Open(Me, fileName, content, expectedSha256)
    End Sub

    ''' <summary>
    ''' Cleanup runs on the default scheduler ten minutes later, off the UI thread. It still runs
    ''' after the form has closed and regardless of how the delay task ended.
    ''' </summary>
    Private Shared Sub SchedulePreviewCleanup(ByVal directoryPath As String)
        Task.Delay(TimeSpan.FromMinutes(10)).ContinueWith(
            Sub(previous As Task)
                ZaldaTorAttachmentPreview.Cleanup(directoryPath)
            End Sub, TaskScheduler.Default)
    End Sub

    ''' <summary>
    ''' A usable selection needs a live transport, a positive ticket id and a row version. All three
    ''' are cleared or replaced together by ResetTicketSelection and the selection code.
    ''' </summary>
    Private Function HasSelection() As Boolean
        Return _transport IsNot Nothing AndAlso _selectedTicketId > 0 AndAlso _selectedRowVersion IsNot Nothing
    End Function

    ''' <summary>
    ''' Clears every field read by HasSelection and the command policy, so no button stays enabled
    ''' for a ticket that is no longer selected.
    ''' </summary>
    Private Sub ResetTicketSelection()
        _selectedTicketId = 0
        _selectedRowVersion = Nothing
        _selectedCommercialActionId = 0
        _selectedStatus = String.Empty
        BindConversationNotice("اختر أحد طلبات الدعم من القائمة لعرض المحادثة والتفاصيل.")
        ApplyAttachmentTable(Nothing)
    End Sub

    ''' <summary>
    ''' Takes the first non-blank candidate in order: user caption, activation owner, machine name,
    ''' then a fixed Arabic label. The result is trimmed and cut to 200 characters.
    ''' </summary>
    Friend Shared Function ResolveRequesterName(ByVal userName As String,
                                                ByVal ownerName As String,
                                                ByVal machineName As String) As String
        For Each candidate As String In New String() {userName, ownerName, machineName, "مستخدم الجهاز"}
            If Not String.IsNullOrWhiteSpace(candidate) Then
                Dim value As String = candidate.Trim()
                Return If(value.Length > 200, value.Substring(0, 200), value)
            End If
        Next
        Return "مستخدم الجهاز"
    End Function

    ''' <summary>
    ''' When the subject is blank, the first non-blank line of the description is used. Windows, old
    ''' Mac and Unix line endings are all normalised to LF first. For example, an empty subject with
    ''' the description CRLF + "  Printer jams" + CRLF + "more" gives "Printer jams". The result is
    ''' cut to 250 characters.
    ''' </summary>
    Friend Shared Function ResolveRequestSubject(ByVal subject As String,
                                                 ByVal description As String) As String
        Dim value As String = If(subject, String.Empty).Trim()
        If value.Length = 0 Then
            Dim firstLine As String = (If(description, String.Empty)) _
                .Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Cr, ControlChars.Lf) _
                .Split(ControlChars.Lf).FirstOrDefault(Function(line) Not String.IsNullOrWhiteSpace(line))
            value = If(firstLine, String.Empty).Trim()
        End If
        Return If(value.Length <= 250, value, value.Substring(0, 250))
    End Function

    ''' <summary>
    ''' Fills the requester name only when the user left it blank, so a typed name is never
    ''' overwritten. The subject is always normalised.
    ''' </summary>
    Private Sub PrepareRequestIdentity()
        If String.IsNullOrWhiteSpace(txtRequesterName.Text) Then
            txtRequesterName.Text = ResolveRequesterName(
                TelvaBexModule.UserCaption,
                GlobalVariables.ActivationKeyOwner,
                Environment.MachineName)
        End If
        txtSubject.Text = ResolveRequestSubject(txtSubject.Text, memoDescription.Text)
    End Sub

    Private Sub btnAdditionalOptions_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnAdditionalOptions.Click
        ' Toggles the extra requester fields. Row 1 height (149 or 0) and the layout's minimum
        ' height (409 or 260) change together, so the hidden state leaves no gap.
        Dim show As Boolean = Not RequesterGroup.Visible
        RequesterGroup.Visible = show
        NewRequestLayout.RowStyles(1).Height = If(show, 149.0!, 0.0!)
        NewRequestLayout.MinimumSize = New Size(0, If(show, 409, 260))
        btnAdditionalOptions.Text = If(show, "إخفاء الخيارات الإضافية", "خيارات إضافية")
    End Sub

    Private Function EnsureResponseSigner() As Boolean
        ' الرسالة ملك للحساب المرتبط بالجهاز؛ الاسم نفسه للرد الداخلي والتذكرة الجديدة.
        PrepareRequestIdentity()
        Return Not String.IsNullOrWhiteSpace(txtRequesterName.Text)
    End Function

    ''' <summary>
    ''' Refuses to start while the form is closing, is disposed, or another operation already holds
    ''' the gate. Background kinds enter the gate without switching the cursor or disabling the UI.
    ''' </summary>
    Private Function TryBeginOperation(
                                        Optional ByVal operationKind As ZaldaTorOperationKind = _
                                            ZaldaTorOperationKind.UserAction) As Boolean
        If _isClosing OrElse IsDisposed OrElse Not _operationGate.TryEnter() Then Return False
        If ZaldaTorOperationVisualPolicy.ShowsBusyState(operationKind) Then
            SetBusyState(True)
        End If
        Return True
    End Function

    Private Sub EndOperation(Optional ByVal operationKind As ZaldaTorOperationKind = _
                                        ZaldaTorOperationKind.UserAction)
        ' The gate is released first and always, even when the form is closing, so a later
        ' operation cannot be locked out. UI updates follow only while the form can still
        ' continue.
        _operationGate.ExitGate()

        If CanContinue() Then
            If ZaldaTorOperationVisualPolicy.ShowsBusyState(operationKind) Then
                SetBusyState(False)
            Else
                ApplyOperationAvailability(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any state where the availability policy forbids creating a ticket counts as having an active
    ''' ticket. This includes a local ticket that is pending and not yet on the server.
    ''' </summary>
    Private Function HasActiveTicket() As Boolean
        Return _
            Not ZaldaTorNewTicketAvailability.CanCreate(_activeTicketId > 0, _ticketListLoaded, If(_hasPendingLocalTicket, 1, 0))
    End Function

    Private Function CanSelectedTicketAcceptConversation() As Boolean
        Return HasSelection() AndAlso SupportWorkflowPolicy.CanAcceptConversation(_selectedStatus)
    End Function

    Private Sub ApplyActiveTicketPolicy()
        ' The new-request page stays enabled while it is the selected page, so switching on the
        ' busy state never disables the page the user is currently on.
        Dim allowNewRequest As Boolean = Not HasActiveTicket()
        tabNewRequest.PageEnabled = allowNewRequest OrElse
                                    ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest)
    End Sub

    ''' <summary>
    ''' Switches to the history tab, then looks through the loaded rows for the active ticket. If
    ''' the id is not positive or no row matches, focus and selection stay unchanged.
    ''' </summary>
    Private Sub FocusActiveTicket()
        tabsSupport.SelectedTabPage = tabHistory
        If _activeTicketId <= 0 Then Return

        For handle As Integer = 0 To viewTickets.DataRowCount - 1
            Dim item As ZaldaTorTicketListItemViewModel = TryCast(viewTickets.GetRow(handle), _
            ZaldaTorTicketListItemViewModel)
            If item IsNot Nothing AndAlso item.TicketId = _activeTicketId Then
                _selectedTicketId = _activeTicketId
                viewTickets.FocusedRowHandle = handle
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The cursor and the command availability are always switched together here.
    ''' </summary>
    Private Sub SetBusyState(ByVal isBusy As Boolean)
        Cursor = If(isBusy, Cursors.WaitCursor, Cursors.Default)
        ApplyOperationAvailability(isBusy)
    End Sub

    Private Sub ApplyOperationAvailability(ByVal isBusy As Boolean)
        ApplyActiveTicketPolicy()
        ' Conversation commands need both an idle form and a ticket whose status accepts
        ' conversation. Staging commands need an idle form with no active ticket.
        Dim canConverse As Boolean = Not isBusy AndAlso CanSelectedTicketAcceptConversation()
        Dim canStageTicket As Boolean = Not isBusy AndAlso Not HasActiveTicket()
        btnSubmit.Enabled = canStageTicket
        btnRefresh.Enabled = Not isBusy
        gridTickets.Enabled = Not isBusy
        txtCustomerResponse.Enabled = canConverse
        btnAddMessage.Enabled = canConverse
        btnApprove.Enabled = canConverse AndAlso _selectedCommercialActionId > 0
        btnReject.Enabled = canConverse AndAlso _selectedCommercialActionId > 0
        ' Closing and disputing are offered only while the ticket waits for the customer to
        ' confirm a resolution. The comparison ignores case.
        btnResolved.Enabled = _
            Not isBusy AndAlso
            String.Equals(_selectedStatus, "ResolvedAwaitingCustomer", StringComparison.OrdinalIgnoreCase)
        btnDispute.Enabled = btnResolved.Enabled
        ' زرّا الاعتماد لا يظهران إلا عند وجود إجراء تجاري قائم
        btnApprove.Visible = Not isBusy AndAlso _selectedCommercialActionId > 0
        btnReject.Visible = btnApprove.Visible
        ' حوار التأكيد: الإغلاق (محلول) والتراجع (معترض) يظهران فقط حين تكون التذكرة موضع تأكيد
        btnResolved.Visible = Not isBusy AndAlso String.Equals(_selectedStatus, "ResolvedAwaitingCustomer", StringComparison.OrdinalIgnoreCase)
        btnDispute.Visible = btnResolved.Visible
        btnVoiceMessage.Enabled = canConverse
        btnStageVoice.Enabled = canStageTicket
        ' Retry and discard follow the voice coordinator's current state, so they stay disabled
        ' even when idle if the current recording permits neither.
        btnRetryVoice.Enabled = Not isBusy AndAlso _voiceCoordinator.Current.CanRetry
        btnDiscardVoice.Enabled = Not isBusy AndAlso _voiceCoordinator.Current.CanDiscard
        btnAttachmentAdd.Enabled = canConverse
        btnAttachmentOpen.Enabled = Not isBusy AndAlso HasSelection()
        btnAttachmentSave.Enabled = Not isBusy AndAlso HasSelection()
        btnStageAttachment.Enabled = canStageTicket
        btnRemoveStagedAttachment.Enabled = canStageTicket AndAlso _stagedAttachments.Count > 0
        UpdateConversationCommandHints(canConverse)
    End Sub

    Private Sub UpdateConversationCommandHints(ByVal conversationOpen As Boolean)
        ' Closed or cancelled tickets get a read-only explanation. Any other state where
        ' conversation is unavailable gets a prompt to pick an open ticket.
        Dim closedMessage As String =
            If(String.Equals(_selectedStatus, "Closed", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(_selectedStatus, "Cancelled", StringComparison.OrdinalIgnoreCase),
               "الطلب مقفل؛ يمكنك قراءة المحادثة والمرفقات لكن لا يمكن إضافة رسالة جديدة.",
               "اختر طلبًا مفتوحًا لإضافة رسالة أو مرفق.")
        btnAddMessage.ToolTip = If(conversationOpen, "إرسال الرسالة (Enter)", closedMessage)
        btnVoiceMessage.ToolTip = If(
            conversationOpen, "تسجيل رسالة صوتية مشتركة", closedMessage)
        btnAttachmentAdd.ToolTip =
            If(
                conversationOpen, "إضافة مرفق للتذكرة", closedMessage)
        txtCustomerResponse.ToolTip = If(conversationOpen, "اكتب ردك هنا", closedMessage)
    End Sub

    ''' <summary>
    ''' Async continuations check this before touching controls, so work that finishes after the
    ''' form closes does nothing.
    ''' </summary>
    Private Function CanContinue() As Boolean
        Return Not _isClosing AndAlso Not IsDisposed AndAlso Not _lifetimeCancellation.IsCancellationRequested
    End Function

    ''' <summary>
    ''' Returns a separate copy of the bytes, so later changes to the caller's array do not alter
    ''' the stored row version.
    ''' </summary>
    Private Shared Function CloneRowVersion(ByVal value As Byte()) As Byte()
        Return If(value Is Nothing, Nothing, DirectCast(value.Clone(), Byte()))
    End Function

    ''' <summary>
    ''' The checks run in order, and the first match consumes the key. Escape, F5 and the
    ''' new-request shortcuts therefore take priority over the reply box and Enter navigation.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' لوحة مفاتيح كاملة (دومًا): Esc خروج، F5 تحديث، Ctrl+Enter إرسال الطلب
        '   الجديد، Alt+A إضافة مرفق — والمفاتيح لا تلغي عناصر اللمس العريضة.
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        If keyData = Keys.F5 Then
            btnRefresh_Click(btnRefresh, EventArgs.Empty)
            Return True
        End If
        If keyData = (Keys.Control Or Keys.Enter) AndAlso
            ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest) Then
            btnSubmit.PerformClick()
            Return True
        End If
        If keyData = (Keys.Alt Or Keys.A) AndAlso
            ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest) Then
            btnStageAttachment.PerformClick()
            Return True
        End If
        ' داخل مربع الرد: Enter يرسل، أما Shift+Enter فيترك المستخدم يكتب سطرًا جديدًا.
        If txtCustomerResponse.ContainsFocus AndAlso (keyData And Keys.KeyCode) = Keys.Enter Then
            If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                Return MyBase.ProcessCmdKey(msg, keyData)
            End If
            ' The send is started and not awaited. The key is reported as handled at once, so the
            ' reply box never receives the Enter.
            SendCustomerMessageAsync()
            Return True
        End If
        ' يمر التنقل القياسي بـ Tab و Shift+Tab دون مقاطعة.
        If keyData = Keys.Tab OrElse keyData = (Keys.Shift Or Keys.Tab) Then
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
        ' في صفحة «طلب جديد» ينقل Enter التركيز إلى الحقل التالي، إلا في مربع الوصف
        '   وعلى الأزرار والشبكة.
        If keyData = Keys.Enter AndAlso ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest) Then
            ' Enter moves to the next control only outside the description memo, buttons and
            ' grids, where Enter must keep its usual meaning.
            Dim focused As Control = FindFocusedControl(Me)
            If focused IsNot Nothing AndAlso Not memoDescription.ContainsFocus AndAlso
               Not TypeOf focused Is DevExpress.XtraEditors.SimpleButton AndAlso
               Not TypeOf focused Is DevExpress.XtraGrid.GridControl Then
                SelectNextControl(focused, True, True, True, True)
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


    ''' <summary>
    ''' Follows ActiveControl through nested container controls down to the innermost focused
    ''' control. It stops at the first non-container or at a container with no active control.
    ''' </summary>
    Private Shared Function FindFocusedControl(ByVal root As Control) As Control
        Dim current As Control = root
        While TypeOf current Is ContainerControl
            Dim child As Control = DirectCast(current, ContainerControl).ActiveControl
            If child Is Nothing Then Exit While
            current = child
        End While
        Return current
    End Function


    Private Sub FrmZaldaTorClient_FormClosed(
        ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' The closing flag and the cancellation come before any disposal, so CanContinue is
        ' already False for operations still in flight. The gate is released so none of them stays
        ' blocked.
        _isClosing = True
        _lifetimeCancellation.Cancel()
        _operationGate.ExitGate()
        _voiceTimer.Stop()
        _supportPollTimer.Stop()
        _voiceRecorder.Cancel()
        _voiceRecorder.Dispose()
        _voicePlayerFactory.CloseActive()
        ' Deletes both the pending voice upload file and the current recording file, so no
        ' temporary audio remains after the form closes.
        If _pendingVoiceUpload IsNot Nothing Then
            DeleteVoiceFile(_pendingVoiceUpload.FilePath)
        End If
        DeleteVoiceFile(_voicePath)
        _voiceTimer.Dispose()
        _supportPollTimer.Dispose()
        _notificationPlayer.Dispose()
        DisposeActorImages()
    End Sub

    Private Sub ClearNewRequest()
        ' سلة بلاغ جديدة بعد كل حفظ، ومنطقة المرفقات مصفاة.
        _problemBundleID = Guid.NewGuid()
        _lastProblemBundleName = ""
        _environmentSnapshotAttached = False
        txtSubject.Text = String.Empty
        memoDescription.Text = String.Empty
        _stagedAttachments.Clear()
        RefreshStagedAttachments()
    End Sub

    Private Shared Function CategoryCode(ByVal index As Integer) As String
        Dim codes As String() = {
            "General", "Accounting", "Inventory", "Activation", "Technical"}
        ' The index is clamped into range, so -1 gives "General" and 7 gives "Technical" instead
        ' of throwing.
        Return codes(Math.Max(0, Math.Min(codes.Length - 1, index)))
    End Function

#Region "التقاط المشكلة (نطاق النسخة: تسجيل الأخطاء + اللقطات)"

    ''' <summary>
    ''' حالة التسجيل: زر التسجيل يبدّل بين البدء والإيقاف، وسطر الحالة يعرض الوقت
    ''' المتبقي وعدد الأخطاء واللقطات.
    ''' </summary>
    Private Sub RefreshProblemRecordingState()
        ' Recording counts as active only while its end time is still in the future. An expired
        ' end time is shown as stopped even if it was never cleared.
        Dim recordingUntil As System.Nullable(Of DateTime) = VelratoWorkspacePerformanceOptions.RecordingUntilUtc
        Dim active As Boolean = recordingUntil.HasValue AndAlso recordingUntil.Value > DateTime.UtcNow

        BtnProblemRecord.Enabled = True
        BtnProblemRecord.Text = If(active, "إيقاف التسجيل", "بدء التسجيل")
        BtnProblemRecord.AccessibleName = BtnProblemRecord.Text
        ' الأيقونة (SVG) تتبدّل بين التسجيل والإيقاف.
        If _problemRecordStartIcon Is Nothing Then
            _problemRecordStartIcon = BtnProblemRecord.ImageOptions.SvgImage
        End If
        BtnProblemRecord.ImageOptions.SvgImage =
            If(active, BtnProblemStop.ImageOptions.SvgImage, _problemRecordStartIcon)
        BtnProblemRecord.ToolTip =
            If(active,
               "أوقف التسجيل ثم أرفقه بالطلب",
               "تُصغّر هذه النافذة لتعيد المشكلة، وتُلتقط الأخطاء تلقائيًا")

        BtnProblemStop.Enabled = active

        ' Remaining minutes are rounded up and never go below zero, so 4 minutes 10 seconds left
        ' shows as 5. The error and screenshot counts come from the trace at the moment of the
        ' call.
        Dim status As String =
            If(active,
               "جاري التسجيل · متبقٍ " & Math.Max(0, CInt(Math.Ceiling((recordingUntil.Value - DateTime.UtcNow).TotalMinutes))).ToString() & " دقيقة",
               "التسجيل متوقف") & " · " &
            SilaWorkspacePerformanceTrace.RecordedErrorCount.ToString() & " أخطاء · " &
            SilaWorkspacePerformanceTrace.ScreenshotCount().ToString() & " لقطات"
        Dim compactStatus As String = status _
            .Replace(ControlChars.CrLf, " ") _
            .Replace(ControlChars.Cr, " ") _
            .Replace(ControlChars.Lf, " ")
        ' The label text is assigned only when it changes, because the timer tick calls this
        ' method repeatedly. The tooltip keeps the multi-line form.
        If Not String.Equals(LblProblemRecording.Text, compactStatus, StringComparison.Ordinal) Then
            LblProblemRecording.Text = compactStatus
        End If
        LblProblemRecording.ToolTip = status

        ' The details button is visible and enabled only after a support failure has been
        ' recorded.
        BtnProblemDetails.Enabled = _lastSupportFailure IsNot Nothing
        BtnProblemDetails.Visible = _lastSupportFailure IsNot Nothing
    End Sub

    Private Sub SetProblemStatusNote(ByVal note As String)
        ' A null note becomes empty. The label shows it on one line, and the tooltip keeps the
        ' original line breaks.
        _problemStatusNote = (If(note, "")).Trim()
        lblSupportStatus.Text = _problemStatusNote _
            .Replace(ControlChars.CrLf, " ") _
            .Replace(ControlChars.Cr, " ") _
            .Replace(ControlChars.Lf, " ")
        lblSupportStatus.ToolTip = _problemStatusNote
        RefreshProblemRecordingState()
    End Sub

    Private Sub ProblemRecordClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnProblemRecord.Click
        ' A second click while recording is active stops the recording, so one button both starts
        ' and stops it.
        Dim recordingUntil As System.Nullable(Of DateTime) = VelratoWorkspacePerformanceOptions.RecordingUntilUtc
        If recordingUntil.HasValue AndAlso recordingUntil.Value > DateTime.UtcNow Then
            ProblemStopClick(sender, e)
            Return
        End If
        Try
            VelratoWorkspacePerformanceOptions.StartRecording(
                30, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)), True)
            SetProblemStatusNote("تُلتقط الأخطاء تلقائيًا أثناء التسجيل. " &
                "أعد المشكلة ثم أوقف التسجيل وأرفقه بالطلب")
            ' تصغير النافذة ليعيد المستخدم المشكلة في البرنامج.
            WindowState = FormWindowState.Minimized
        Catch ex As Exception
            ' Failures are reported without an interactive prompt, and the form stays usable.
            PresentSupportException(ex, "بدء تسجيل المشكلة", interactive:=False)
        End Try
    End Sub

    Private Sub ProblemStopClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnProblemStop.Click
        Try
            VelratoWorkspacePerformanceOptions.StopRecording()
            SetProblemStatusNote("توقف التسجيل. اضغط «إرفاق التسجيل» لإرفاقه")
        Catch ex As Exception
            PresentSupportException(ex, "إيقاف تسجيل المشكلة", interactive:=False)
        End Try
    End Sub

    ''' <summary>
    ''' يبني حزمة البلاغ خارج واجهة المستخدم: لقطة البيئة + ملفات التتبع واللقطات
    ''' + المرفقات المجهّزة + تشخيص المراجع وآخر إخفاق.
    ''' </summary>
    Private Shared Function BuildProblemBundle(ByVal request As ProblemBundleRequest) As ProblemBundleResult
        ' Snapshot entries come first and their names are recorded. Trace files are added only
        ' when the first trace file exists and is non-empty.
        Dim outcome As New ProblemBundleResult()
        Dim snapshot As List(Of KeyValuePair(Of String, Byte())) =
            ZaldaTorEnvironmentSnapshot.Collect(request.EnvironmentSnapshot)
        Dim traceFiles As List(Of String) = SilaWorkspacePerformanceTrace.ExportForSupportWithScreenshots()
        Dim hasCurrentTrace As Boolean =
            traceFiles.Count > 0 AndAlso File.Exists(traceFiles(0)) AndAlso New FileInfo(traceFiles(0)).Length > 0
        outcome.HasTrace = hasCurrentTrace

        Dim entries As New List(Of KeyValuePair(Of String, Byte()))
        Dim reportedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each entry As KeyValuePair(Of String, Byte()) In snapshot
            reportedNames.Add(entry.Key)
        Next
        entries.AddRange(snapshot)
        Dim trace As String = String.Empty
        If hasCurrentTrace Then
            For Each tracePath As String In traceFiles
                Dim name As String = Path.GetFileName(tracePath)
                reportedNames.Add(name)
                entries.Add(New KeyValuePair(Of String, Byte())(name, File.ReadAllBytes(tracePath)))
            Next
            trace = File.ReadAllText(traceFiles(0))
        End If
        ' Staged files whose names match a snapshot or trace entry are skipped, ignoring case, so
        ' a generated file always wins over a staged copy with the same name.
        entries.AddRange(request.StagedFiles.Where(Function(file) Not reportedNames.Contains(file.Key)))

        ' تشخيص كل مرجع يظهر في ملف التتبع، مع مرجع آخر إخفاق عند طلبه.
        Dim references As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If trace.Length > 0 Then
            For Each match As System.Text.RegularExpressions.Match In _
                System.Text.RegularExpressions.Regex.Matches(trace, ";reference=([a-fA-F0-9]{32})(?:;|$)")
                references.Add(match.Groups(1).Value)
            Next
        End If
        If request.IncludeLastFailure AndAlso request.LastFailure IsNot Nothing AndAlso
           request.LastFailure.Reference.Length > 0 Then
            references.Add(request.LastFailure.Reference)
        End If
        ' The in-memory last failure is used when its reference matches, and other references are
        ' looked up. References with no record found add no file.
        For Each reference As String In references
            Dim failure As SilaFailureRecord =
                If(request.LastFailure IsNot Nothing AndAlso
                   request.LastFailure.Reference = reference,
                   request.LastFailure, VelratoFailureDiagnostics.FindRecent(reference))
            If failure IsNot Nothing Then
                entries.Add(New KeyValuePair(Of String, Byte())(
                    "تشخيص-" & reference & ".txt",
                    New UTF8Encoding(False).GetBytes(failure.Text)))
            End If
        Next
        outcome.BundlePath = ZaldaTorProblemBundle.Export(request.Info, entries, request.OutputRoot)
        outcome.BundleName = Path.GetFileName(outcome.BundlePath)
        outcome.Content = File.ReadAllBytes(outcome.BundlePath)
        ' The exported bundle is read back and checked with the attachment policy, so
        ' ReadyToAttach shows whether the policy accepts it as an attachment.
        outcome.ReadyToAttach = SupportAttachmentPolicy.Validate(New SupportAttachmentInput With {
            .FileName = outcome.BundleName, .Content = outcome.Content}, 0, 0).IsValid

        Return outcome
    End Function

    ''' <summary>
    ''' هوية حتمية لتسليم واحد: لا تتكوّن تذكرة ثانية ولا مرفق مكرر للبلاغ نفسه.
    ''' </summary>
    Private Shared Function DeterministicUploadId(ByVal issueId As Guid, ByVal fileName As String) As Guid
        ' Hashes the issue id and the file name together and keeps the first 16 bytes as the Guid.
        ' The same pair always gives the same id, and changing either value gives a different one.
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(
                issueId.ToString("N") & "|" & fileName))
            Dim seed(15) As Byte
            Array.Copy(hash, seed, 16)

            Return New Guid(seed)
        End Using
    End Function

    Private Sub ProblemDetailsClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnProblemDetails.Click
        ' Does nothing when no support failure has been recorded.
        If _lastSupportFailure IsNot Nothing Then
            Using details As New FrmVelratoErrorDetails(_lastSupportFailureCaption, _lastSupportFailure)
                details.ShowNative(Me)
            End Using
        End If
    End Sub

    Private Sub ProblemStateTick(ByVal sender As Object, ByVal e As EventArgs) Handles ProblemStateTimer.Tick
        ' The status line is refreshed only while the form is alive and the new-request page is
        ' shown, where the recording controls are visible.
        If Not _isClosing AndAlso Not IsDisposed AndAlso
           ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest) Then
            RefreshProblemRecordingState()
        End If
    End Sub

    ''' <summary>
    ''' رأس الصفحات: أزرار العمليات ترتبط بالصفحة المفتوحة.
    ''' </summary>
    Private Sub SupportPageChanged(ByVal sender As Object,
                                   ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) _
        Handles tabsSupport.SelectedPageChanged
        ' Submit appears only on the new-request page and Refresh only on the history page.
        btnSubmit.Visible = ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest)
        btnRefresh.Visible = ReferenceEquals(tabsSupport.SelectedTabPage, tabHistory)
        If ReferenceEquals(tabsSupport.SelectedTabPage, tabNewRequest) Then
            ' Refreshes right away on entering the page, so the status is current without waiting
            ' for the next timer tick.
            RefreshProblemRecordingState()
        End If
    End Sub

    Private Sub PresentSupportException(ByVal ex As Exception,
                                        ByVal operation As String,
                                        ByVal interactive As Boolean)
        ' Builds the failure details from the exception and the operation label, and passes the
        ' original exception along as well.
        PresentSupportFailure(
            ZaldaTorFailurePresenter.FromExceptionDetails(ex, operation),
            ex, interactive)
    End Sub

#End Region

End Class
