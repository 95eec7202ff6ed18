Imports ZaldaTor.Core

Partial Public Class FrmZaldaTorClient
    ''' <summary>True when both row versions hold the same bytes, or both are Nothing.</summary>
    Private Shared Function RowVersionsEqual(left As Byte(), right As Byte()) As Boolean
        If left Is Nothing OrElse right Is Nothing Then Return left Is right
        Return left.SequenceEqual(right)
    End Function

    ''' <summary>Deletes a recording file; an empty path, a missing file or a file still in use is left alone.</summary>
    Private Shared Sub DeleteVoiceFile(filePath As String)
        If String.IsNullOrWhiteSpace(filePath) Then Return
        Try
            If IO.File.Exists(filePath) Then IO.File.Delete(filePath)
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>Shows the staged-attachment count in the staged group's header button.</summary>
    Private Sub UpdateAttachmentToggles()
        If StagedAttachmentsToggle IsNot Nothing Then StagedAttachmentsToggle.Caption = "المرفقات (" & _stagedAttachments.Count & ")"
    End Sub

    ''' <summary>Keeps the failure for «تفاصيل المشكلة» and the problem bundle, and shows it when the user started the action.</summary>
    Private Sub PresentSupportFailure(failure As ZaldaTor.Core.SupportSubmissionFailure, ex As Exception, interactive As Boolean)
        _lastSupportFailureCaption = failure.Message
        _lastSupportFailureCode = failure.DiagnosticCode
        _lastSupportFailureUtc = Date.UtcNow
        _lastSupportFailure = VelratoFailureDiagnostics.Capture(ex, "FrmZaldaTorClient.Support", failure.DiagnosticCode)
        RefreshProblemRecordingState()
        If interactive AndAlso CanContinue() Then DevExpress.XtraEditors.XtraMessageBox.Show(Me, failure.ToDisplayText(), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>The actor pictures the conversation templates name (client, velrato, system), drawn once from the designer's SVG collection.</summary>
    Private Sub EnsureConversationHtmlImages()
        If _conversationHtmlImages IsNot Nothing Then Return
        _clientActorImage = supportActorImages.GetImage("client")
        _agentActorImage = supportActorImages.GetImage("agent")
        _systemActorImage = supportActorImages.GetImage("system")
        _conversationHtmlImages = New DevExpress.Utils.ImageCollection() With {.ImageSize = supportActorImages.ImageSize}
        _conversationHtmlImages.AddImage(_clientActorImage, "client")
        _conversationHtmlImages.AddImage(_agentActorImage, "velrato")
        _conversationHtmlImages.AddImage(_systemActorImage, "system")
    End Sub

    Private Sub DisposeActorImages()
        If _conversationHtmlImages IsNot Nothing Then _conversationHtmlImages.Dispose()
        _conversationHtmlImages = Nothing
        For Each image As System.Drawing.Image In {_clientActorImage, _agentActorImage, _systemActorImage}
            If image IsNot Nothing Then image.Dispose()
        Next
        _clientActorImage = Nothing : _agentActorImage = Nothing : _systemActorImage = Nothing
    End Sub

    ''' <summary>Ticket whose details the conversation pane shows now; 0 when it shows a notice.</summary>
    Private _presentedTicketId As Long

    ''' <summary>Applies the saved default layout of the tickets grid, if one was saved.</summary>
    Private Sub RestoreLayout()
        VelratoScreenLayoutService.RestoreDefaultLayout(VelratoScreenLayoutService.CreateContext(Me, viewTickets, "GridView", gridTickets.Name, viewTickets.Name))
    End Sub

    ''' <summary>
    ''' Sends the new request (requester, subject, description, category, priority and the staged files, with the
    ''' environment snapshot unless the problem file already holds one) through the workflow under the problem
    ''' bundle's id, then clears the form and reads the list again; a failure is shown and the request stays.
    ''' </summary>
    Private Async Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        If Not Await BeginOperationAsync() Then Return
        Try
            Dim draft As New ZaldaTorTicketDraft() With {
                .ClientRequestId = _problemBundleID, .LocalCompanyKey = _companyKey, .LocalCompanyName = _companyName,
                .RequesterName = txtRequesterName.Text.Trim(), .RequesterContact = txtRequesterContact.Text.Trim(),
                .Subject = txtSubject.Text.Trim(), .Description = memoDescription.Text.Trim(),
                .Category = CategoryCode(cmbCategory.SelectedIndex), .Department = txtDepartment.Text.Trim(),
                .Priority = CType(Math.Max(0, cmbPriority.SelectedIndex), SupportPriority), .EntryPoint = _entryPoint,
                .Attachments = New List(Of ZaldaTorPendingAttachment)(_stagedAttachments)}
            Dim snapshot = If(_environmentSnapshotAttached, Nothing, ZaldaTorEnvironmentSnapshot.CaptureRequest())
            Dim systemType = Convert.ToString(TelvaBexModule.SystemTypeName), planCode = Convert.ToString(TelvaBexModule.VelratoName)
            Dim result = Await Task.Run(Function()
                                            AppendEnvironmentSnapshot(draft, snapshot)
                                            Return _workflow.Submit(systemType, planCode, draft)
                                        End Function, _lifetimeCancellation.Token)
            If Not CanContinue() OrElse result.IsDisabled Then Return
            ClearNewRequest()
            Await RefreshTicketsCoreAsync(True, False)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If CanContinue() Then PresentSupportException(ex, "إرسال الطلب", True)
        Finally
            EndOperation(ZaldaTorOperationKind.UserAction)
        End Try
    End Sub

    Private Async Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        If Not Await BeginOperationAsync() Then Return
        Try
            Await RefreshTicketsCoreAsync(True, False)
        Finally
            EndOperation(ZaldaTorOperationKind.Refresh)
        End Try
    End Sub

    ''' <summary>Polls the tickets quietly; a poll is skipped while another operation holds the gate.</summary>
    Private Async Sub SupportPollTimer_Tick(sender As Object, e As EventArgs)
        If Not TryBeginOperation(ZaldaTorOperationKind.Refresh) Then Return
        Try
            Await RefreshTicketsCoreAsync(False, False)
        Finally
            EndOperation(ZaldaTorOperationKind.Refresh)
        End Try
    End Sub

    ''' <summary>Counts the recording time once a second; the coordinator caps it at the voice-note limit.</summary>
    Private Sub VoiceTimer_Tick(sender As Object, e As EventArgs)
        Dim current = _voiceCoordinator.Current
        If current.Stage <> SupportVoiceRecordingStage.Recording Then
            _voiceTimer.Stop()
        Else
            _voiceCoordinator.UpdateElapsed(current.ElapsedSeconds + 1)
        End If
        UpdateVoicePresentation()
    End Sub

    ''' <summary>Shows the recording state on the surface that started it (new request or conversation) and the matching buttons.</summary>
    Private Sub UpdateVoicePresentation()
        Dim current = _voiceCoordinator.Current
        Dim onNewRequest = String.Equals(current.SurfaceKey, "NewRequest", StringComparison.OrdinalIgnoreCase)
        lblNewRequestVoiceRecordingState.Text = If(onNewRequest, current.Caption, String.Empty)
        lblVoiceRecordingState.Text = If(onNewRequest, String.Empty, current.Caption)
        NewRequestVoiceStateHost.Visible = onNewRequest AndAlso current.Caption.Length > 0
        ConversationVoiceStateHost.Visible = Not onNewRequest AndAlso current.Caption.Length > 0
        btnRetryNewRequestVoice.Enabled = current.CanRetry : btnRetryVoice.Enabled = current.CanRetry
        btnDiscardNewRequestVoice.Enabled = current.CanDiscard : btnDiscardVoice.Enabled = current.CanDiscard
        btnStageVoice.ImageOptions.SvgImage = If(current.UseStopIcon AndAlso onNewRequest, _voiceStopSvg, _voiceStartSvg)
    End Sub

    ''' <summary>
    ''' Sends a recorded WAV to the ticket as a voice message (worker thread). The request id comes
    ''' from the upload ledger, so a retry of the same recording is not attached twice.
    ''' </summary>
    Private Sub UploadSupportVoiceCore(ticketId As Long, rowVersion As Byte(), filePath As String, contentType As String, cancellation As Threading.CancellationToken)
        cancellation.ThrowIfCancellationRequested()
        Dim content = IO.File.ReadAllBytes(filePath)
        Dim metadata As SupportWaveAudioMetadata = Nothing
        If Not String.Equals(contentType, "audio/wav", StringComparison.OrdinalIgnoreCase) OrElse Not SupportWaveAudioMetadata.TryRead(content, metadata) Then
            Throw New IO.InvalidDataException("الرسالة الصوتية ليست ملف WAV صالحًا.")
        End If
        Dim fileName = IO.Path.GetFileName(filePath)
        Dim reservation = _uploadLedger.GetOrCreate(BuildUploadScope(ticketId, fileName, content, SupportAttachmentKind.VoiceMessage))
        cancellation.ThrowIfCancellationRequested()
        _transport.AddAttachment(ticketId, reservation, fileName, content, SupportAttachmentKind.VoiceMessage, rowVersion)
    End Sub

    ''' <summary>
    ''' Reloads the ticket list, the outbox state and the selected ticket's details, inside an
    ''' operation the caller holds. A failure is shown only when interactive; localMessageSent marks
    ''' the newest message as the user's own, so it plays no notification.
    ''' </summary>
    Private Async Function RefreshTicketsCoreAsync(interactive As Boolean, localMessageSent As Boolean) As Task
        Try
            If _transport IsNot Nothing Then
                Dim items = Await Task.Run(Function() ZaldaTorClientPresenter.BuildTicketList(_transport.GetCustomerTickets()), _lifetimeCancellation.Token)
                If Not CanContinue() Then Return
                _ticketListLoaded = True
                Dim active = items.Where(Function(item) SupportWorkflowPolicy.CanAcceptConversation(item.StatusCode)).
                    OrderByDescending(Function(item) item.UpdatedAtUtc).ThenByDescending(Function(item) item.TicketId).FirstOrDefault()
                _activeTicketId = If(active Is Nothing, 0L, active.TicketId)
                ApplyTicketList(items)
                Dim decision As ZaldaTorInitialLandingDecision = Nothing
                If _initialLandingPolicy.TryResolve(items, decision) Then
                    If decision.Target = ZaldaTorInitialLandingTarget.ActiveConversation Then
                        _selectedTicketId = decision.TicketId
                        FocusTicketRow(decision.TicketId)
                        tabsSupport.SelectedTabPage = tabHistory
                    Else
                        ResetTicketSelection()
                        tabsSupport.SelectedTabPage = tabNewRequest
                    End If
                End If
                Dim ticketId = _selectedTicketId
                If ticketId > 0 AndAlso Not items.Any(Function(item) item.TicketId = ticketId) Then ResetTicketSelection()
                If ticketId > 0 AndAlso _selectedTicketId = ticketId Then
                    Dim data = Await Task.Run(Function() _transport.GetTicketDetails(ticketId), _lifetimeCancellation.Token)
                    If Not CanContinue() OrElse _selectedTicketId <> ticketId Then Return
                    Dim previousKeys As New HashSet(Of String)(StringComparer.Ordinal)
                    Dim shown = TryCast(gridConversation.DataSource, DataTable)
                    If shown IsNot Nothing AndAlso shown.Columns.Contains("StableKey") Then
                        For Each row As DataRow In shown.Rows
                            previousKeys.Add(Convert.ToString(row("StableKey")))
                        Next
                    End If
                    PresentTicketDetails(ZaldaTorClientPresenter.BuildTicketDetails(data), ticketId, localMessageSent, _presentedTicketId = ticketId, previousKeys)
                End If
            End If
            Await ShowOutboxStatusAsync()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If CanContinue() Then PresentSupportException(ex, "تحديث طلبات الدعم", interactive)
        End Try
    End Function

    ''' <summary>Shows a ticket's header, conversation and scroll position; a new message from support on the same ticket plays the notification.</summary>
    Private Sub BindTicketDetails(model As ZaldaTorTicketDetailsViewModel, requestedTicketId As Long, localMessageSent As Boolean, sameTicket As Boolean,
                                  previousKeys As HashSet(Of String), followLatest As Boolean, anchor As ZaldaTor.Core.SupportConversationScrollAnchor)
        If model Is Nothing OrElse model.TicketId <> requestedTicketId Then Return
        _presentedTicketId = model.TicketId
        lblSelectedTicket.Text = model.PublicNumber
        lblSelectedSubject.Text = model.Subject
        lblSelectedStatus.Text = model.StatusText
        lblSelectedContext.Text = model.RequesterName & " | " & model.CategoryText & " | " & model.PriorityText
        ApplySelectedStatusAppearance(If(model.StatusCode, String.Empty))
        gridConversation.DataSource = model.Conversation
        If _conversationScrollAdapter IsNot Nothing Then
            If followLatest Then
                _conversationScrollAdapter.ScrollLatest()
            ElseIf anchor IsNot Nothing Then
                _conversationScrollAdapter.RestoreAnchor(anchor)
            End If
        End If
        If sameTicket AndAlso Not localMessageSent AndAlso previousKeys IsNot Nothing AndAlso model.Conversation IsNot Nothing AndAlso
           model.Conversation.Rows.Cast(Of DataRow)().Any(Function(row) Not previousKeys.Contains(Convert.ToString(row("StableKey")))) Then
            _notificationPlayer.Play()
        End If
    End Sub

    ''' <summary>Empties the conversation pane and shows a notice in its header.</summary>
    Private Sub BindConversationNotice(notice As String)
        _presentedTicketId = 0
        lblSelectedTicket.Text = notice
        lblSelectedSubject.Text = String.Empty
        lblSelectedStatus.Text = "—"
        lblSelectedContext.Text = String.Empty
        ApplySelectedStatusAppearance(String.Empty)
        gridConversation.DataSource = Nothing
    End Sub
End Class

Partial Friend NotInheritable Class PendingVoiceUpload
    ''' <summary>Recordings are WAV files.</summary>
    Public ReadOnly Property ContentType As String
        Get
            Return "audio/wav"
        End Get
    End Property
End Class
