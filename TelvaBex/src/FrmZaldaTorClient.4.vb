' Drives the support-request form. It builds the HTML templates that draw the conversation and
' prepares the form on load. It stages files as pending attachments after a size check and a
' shared attachment policy. It also merges refreshed ticket lists and attachment tables into the
' grids in place. Every change to _stagedAttachments is followed by RefreshStagedAttachments,
' which rebuilds the grid and the attachment toggles. Ticket and attachment refreshes keep
' existing rows, move or update them, and then refocus the previously focused row by id.
' PresentTicketDetails stores ticket state and chooses the scroll behaviour before handing off to
' BindTicketDetails.
Imports DevExpress.XtraEditors

Partial Public Class FrmZaldaTorClient
    ''' <summary>
    ''' Rebuilds the templates only when the usable grid width changes or no template exists yet, so
    ''' repeated Resize events at the same width cost nothing. The width is the client width minus a
    ''' vertical scrollbar and a 4-pixel margin, with a floor of 120. For example, a 900-pixel
    ''' client with a 17-pixel scrollbar gives 879.
    ''' </summary>
    Private Sub InitializeConversationPresentation()
        Dim availableWidth = Math.Max(120, gridConversation.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 4)
        If availableWidth = _conversationTemplateWidth AndAlso _clientConversationTemplate IsNot Nothing Then Return
        _conversationTemplateWidth = availableWidth
        ' Bubbles may take half the usable width, but never less than 160 pixels, which matches
        ' the min-width in the style. A width of 879 gives Floor(439.5) = 439, while 250 gives
        ' 125, which is raised to 160. Invariant culture keeps locale-specific digits or
        ' separators out of the CSS number.
        Dim messageMaxWidth = Math.Max(160, CInt(Math.Floor(availableWidth * 0.5))).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' Shared markup for actor messages. ${ActorSource} is replaced per template with a literal
        ' image name taken from the view's HtmlImages. The other ${...} placeholders stay in the
        ' markup for the view to fill from each item.
        Dim baseTemplate =
            "<div class='message'>" &
            "<div class='avatar-slot'><img class='avatar' src='${ActorSource}'/></div>" &
            "<div class='bubble'>" &
            "<div class='meta'><span class='actor'>${ActorName}</span><span class='caption'>${Caption}</span><span class='time'>${DisplayTime}</span></div>" &
            "<div class='text'>${Message}</div>" &
            "</div>" &
            "</div>"
        ' Colours use skin tokens such as @WindowText and @Window, and a /alpha suffix adds
        ' transparency, so the bubbles follow the active skin. The outer row is left-to-right
        ' while the bubble and text are right-to-left, so the text aligns right whichever side the
        ' avatar is on.
        Dim baseStyle =
            ".message{direction:ltr;display:flex;width:auto;min-height:52px;padding-top:7px;padding-bottom:7px;gap:8px;align-items:flex-start;color:@WindowText}" &
            ".avatar-slot{direction:ltr;width:32px;height:32px;min-width:32px;min-height:32px;flex-shrink:0;margin-top:5px}" &
            ".avatar{width:32px;height:32px;min-width:32px;min-height:32px}" &
            ".bubble{box-sizing:border-box;direction:rtl;text-align:right;display:flex;width:auto;max-width:" & messageMaxWidth & "px;min-width:160px;flex-direction:column;align-items:stretch;padding:10px 14px;border-radius:10px;border-bottom:solid 1px @WindowText/0.12}" &
            ".meta{direction:rtl;text-align:right;display:flex;flex-direction:row-reverse;justify-content:flex-start;gap:10px;align-items:center;margin-bottom:5px}" &
            ".actor{font-weight:bold}.caption{color:@WindowText/0.82;font-weight:600}" &
            ".time{font-size:11px;color:@WindowText/0.72}" &
            ".text{direction:rtl;text-align:right;width:100%;font-size:14px;line-height:21px;overflow-wrap:anywhere}"
        ' Client messages reverse the row so the avatar sits on the right, and they get a tinted
        ' bubble with a right accent border. These rules come after the base styles, so they
        ' override the shared .message and .bubble values.
        _clientConversationTemplate = New DevExpress.Utils.Html.HtmlTemplate(baseTemplate.Replace("${ActorSource}", "client"),
            baseStyle &
            ".message{flex-direction:row-reverse;justify-content:flex-start;margin-right:24px}" &
            ".bubble{background-color:@HotTrackedColor/0.16;border-right:solid 4px @HotTrackedColor}")
        ' Messages on the other side keep the normal row order, with the avatar on the left and a
        ' window-coloured bubble with a left border, so the two parties look different.
        _velratoConversationTemplate = New DevExpress.Utils.Html.HtmlTemplate(baseTemplate.Replace("${ActorSource}", "velrato"),
            baseStyle &
            ".message{flex-direction:row;justify-content:flex-start;margin-left:24px}" &
            ".bubble{background-color:@Window;border-left:solid 4px @WindowText/0.20}")
        ' System notices use their own centred strip, with no avatar or actor name, inset 12
        ' percent on each side.
        Dim systemTemplate =
            "<div class='system'>" &
            "<span class='caption'>${Caption}</span><span class='text'>${Message}</span><span class='time'>${DisplayTime}</span>" &
            "</div>"
        Dim systemStyle =
            ".system{direction:rtl;text-align:center;display:flex;justify-content:center;gap:10px;margin:6px 12%;padding:8px 16px;color:@WindowText;font-size:12px;background-color:@WindowText/0.06;border:solid 1px @WindowText/0.16;border-radius:8px}" &
            ".caption{font-weight:bold}.text{overflow-wrap:anywhere}.time{color:@WindowText/0.72}"
        _systemConversationTemplate = New DevExpress.Utils.Html.HtmlTemplate(systemTemplate, systemStyle)
        _clientVoiceConversationTemplate = New DevExpress.Utils.Html.HtmlTemplate(
            baseTemplate.Replace("${ActorSource}", "client"),
            baseStyle & ".message{flex-direction:row-reverse;justify-content:flex-start;margin-right:24px}" &
            ".bubble{background-color:@HotTrackedColor/0.16;border-right:solid 4px @HotTrackedColor}")
        _velratoVoiceConversationTemplate = New DevExpress.Utils.Html.HtmlTemplate(
            baseTemplate.Replace("${ActorSource}", "velrato"),
            baseStyle & ".message{flex-direction:row;justify-content:flex-start;margin-left:24px}" &
            ".bubble{background-color:@Window;border-left:solid 4px @WindowText/0.20}")
        ' The neutral template hides the avatar slot and centres the bubble, so its image name is
        ' never displayed.
        _neutralVoiceConversationTemplate = New DevExpress.Utils.Html.HtmlTemplate(
            baseTemplate.Replace("${ActorSource}", "system"),
            baseStyle & ".message{justify-content:center}.avatar-slot{display:none}.bubble{background-color:@WindowText/0.06;border:solid 1px @WindowText/0.16}")
        ' The view's default markup and styles come from the client template; the other templates
        ' are only kept in fields here.
        viewConversation.HtmlTemplate.Template = _clientConversationTemplate.Template
        viewConversation.HtmlTemplate.Styles = _clientConversationTemplate.Styles
        ' Images are ensured before they are assigned, because the avatar img tags refer to them
        ' by name.
        EnsureConversationHtmlImages()
        viewConversation.HtmlImages = _conversationHtmlImages
        ' The scroll adapter is created once and survives later rebuilds on resize.
        ' PresentTicketDetails uses it to check whether the view is at the newest message.
        If _conversationScrollAdapter Is Nothing Then _conversationScrollAdapter = New ZaldaTorConversationItemsViewAdapter(viewConversation)
    End Sub

    ''' <summary>
    ''' Each resize calls the builder, which returns early unless the computed width differs from
    ''' the stored one.
    ''' </summary>
    Private Sub gridConversation_Resize(sender As Object, e As EventArgs) Handles gridConversation.Resize
        InitializeConversationPresentation()
    End Sub

    Private Sub FrmZaldaTorClient_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtRequesterName.Text = ResolveRequesterName(TelvaBexModule.UserCaption, GlobalVariables.ActivationKeyOwner, Environment.MachineName)
        ' Each combo starts at its first entry. For the staged-kind combo, index 0 is the value
        ' TryStageAttachment maps to IssueEvidence.
        cmbCategory.SelectedIndex = 0
        cmbPriority.SelectedIndex = 0
        cmbAttachmentKind.SelectedIndex = 0
        cmbStagedAttachmentKind.SelectedIndex = 0
        RefreshStagedAttachments()
        ' Without a local company name, a fixed placeholder text is shown.
        lblCompanyValue.Text = If(String.IsNullOrWhiteSpace(_companyName), "بدون شركة محلية محددة", _companyName)
        ' With no transport, the label shows the configuration diagnostic when there is one,
        ' otherwise a fixed notice, in the warning colour. With a transport, it shows a connecting
        ' message in the information colour.
        If _transport Is Nothing Then
            lblConnectionState.Text = If(String.IsNullOrWhiteSpace(_configurationDiagnostic),
                "الحفظ المحلي للطوارئ متاح",
                _configurationDiagnostic)
            lblConnectionState.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning
        Else
            lblConnectionState.Text = "جارٍ الاتصال بخدمة الدعم الفني…"
            lblConnectionState.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Information
        End If
        ' Tag holds the settled connection text. With no transport, it is the text already shown;
        ' otherwise it is one of two fixed messages chosen by IsUnregistered. Only the
        ' unregistered case copies it to the label at once, so a registered transport keeps the
        ' connecting text for now.
        lblConnectionState.Tag = If(_transport Is Nothing, lblConnectionState.Text,
            If(_transport.IsUnregistered, "بلا تفعيل — سيصل طلبك لفريق نوفا", "متصل بخدمة الدعم الفني"))
        If _transport IsNot Nothing AndAlso _transport.IsUnregistered Then lblConnectionState.Text = Convert.ToString(lblConnectionState.Tag)
        RefreshProblemRecordingState()
        ' The backup checkbox is visible only when SilaOffsiteBackupWorker reports that this
        ' install can upload.
        ChAttachBackup.Visible = TelvaBex.SilaOffsiteBackupWorker.CanUploadFromThisInstall()
        ' Restore layout after the controls get their initial designer values.
        RestoreLayout()
        ' One-shot: pending attachment paths are staged once, then consumed here.
        If Not String.IsNullOrEmpty(_pendingAttachmentPath) Then
            ' The single pending path is cleared before staging, so it is consumed even when
            ' staging rejects the file.
            Dim path = _pendingAttachmentPath
            _pendingAttachmentPath = String.Empty
            StageAttachmentFile(path)
        End If
        ' ToArray takes a snapshot, so the list can be cleared afterwards. Each path is staged on
        ' its own, a rejected path does not stop the rest, and the list is cleared whatever the
        ' outcome.
        For Each path In _pendingAttachmentPaths.ToArray()
            StageAttachmentFile(path)
        Next
        _pendingAttachmentPaths.Clear()
        ' Preset subject and description fill only empty fields, so text that is already present
        ' is kept.
        If String.IsNullOrWhiteSpace(txtSubject.Text) AndAlso Not String.IsNullOrWhiteSpace(_presetSubject) Then
            txtSubject.Text = _presetSubject
        End If
        If String.IsNullOrWhiteSpace(memoDescription.Text) AndAlso Not String.IsNullOrWhiteSpace(_presetDescription) Then
            memoDescription.Text = _presetDescription
        End If
    End Sub

    Private Sub BtnCollectedLog_Click(sender As Object, e As EventArgs) Handles BtnCollectedLog.Click
        ZaldaTorAgent.OpenLocalCommandLog()
    End Sub

    ''' <summary>
    ''' Returns True for environment snapshot files, for one fixed summary file name, and for names
    ''' that start with either of two fixed prefixes. All comparisons ignore case, and a null name
    ''' is treated as empty.
    ''' </summary>
    Private Shared Function IsProblemBundleMachineryName(fileName As String) As Boolean
        Dim name = If(fileName, String.Empty)
        Return ZaldaTorEnvironmentSnapshot.IsSnapshotFile(name) _
            OrElse name.Equals("ملخص-المشكلة.txt", StringComparison.OrdinalIgnoreCase) _
            OrElse name.StartsWith("سجل-الأداء-", StringComparison.OrdinalIgnoreCase) _
            OrElse name.StartsWith("تشخيص-", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Adds each name and content pair collected for the request to the draft. A missing draft,
    ''' request or attachment list adds nothing.
    ''' </summary>
    Private Shared Sub AppendEnvironmentSnapshot(draft As ZaldaTorTicketDraft, request As ZaldaTorEnvironmentSnapshotRequest)
        Try
            If draft Is Nothing OrElse request Is Nothing OrElse draft.Attachments Is Nothing Then Return
            For Each nugget In ZaldaTorEnvironmentSnapshot.Collect(request)
                ' Every snapshot entry gets its own upload id and is sent as issue evidence.
                draft.Attachments.Add(New ZaldaTorPendingAttachment With {
                                      .UploadRequestId = Guid.NewGuid(),
                                      .FileName = nugget.Key,
                                      .Content = nugget.Value,
                                      .Kind = ZaldaTor.Core.SupportAttachmentKind.IssueEvidence
                                      })
            Next
        Catch
            ' A failing snapshot must never discard the request.
        End Try
    End Sub

    Private Sub btnStageAttachment_Click(sender As Object, e As EventArgs) Handles btnStageAttachment.Click
        ' The filter limits the picker to a few image and document types, and StageAttachmentFile
        ' and the policy still check the chosen file. Cancelling the dialog stages nothing.
        Using dialog As New OpenFileDialog() With {.Title = "اختيار مرفق لطلب الدعم", .Filter = "الملفات المسموحة|*.jpg;*.jpeg;*.png;*.pdf;*.docx;*.xlsx;*.txt", .CheckFileExists = True, .Multiselect = False}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            StageAttachmentFile(dialog.FileName)
        End Using
    End Sub

    ' Stages one file from the client (picker, drop, or attachment pool),
    ' enforcing the size limit BEFORE reading the file into memory.  A
    ' problem bundle becomes several attachments (see ExpandForUpload).
    Private Function StageAttachmentFile(filePath As String) As Boolean
        ' A blank path, or a file that does not exist, returns False without showing any message.
        If String.IsNullOrWhiteSpace(filePath) OrElse Not System.IO.File.Exists(filePath) Then Return False
        ' 10485760 bytes is 10 × 1024 × 1024, the 10 MB limit named in the warning. A file of
        ' exactly that size passes, because the check is strictly greater-than.
        If New IO.FileInfo(filePath).Length > 10485760L Then
            XtraMessageBox.Show("حجم المرفق يتجاوز 10 ميجابايت.", "مرفقات طلب الدعم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim content As Byte()
        ' Only an IOException, such as a file locked by another program, becomes a warning; any
        ' other exception reaches the caller.
        Try
            content = System.IO.File.ReadAllBytes(filePath)
        Catch ex As System.IO.IOException
            XtraMessageBox.Show("تعذر قراءة المرفق. أغلق الملف في البرنامج الآخر ثم أعد المحاولة.", "مرفقات طلب الدعم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
        ' Only the file name, without its folder, is kept with the content.
        Return StageAttachmentContent(System.IO.Path.GetFileName(filePath), content)
    End Function

    ' Stages one in-memory attachment (also used by the problem-report dialog).
    Private Function StageAttachmentContent(fileName As String, content As Byte()) As Boolean
        ' A blank name or null content returns False silently. When ExpandForUpload yields
        ' entries, the file is treated as a bundle and each entry is staged as its own attachment.
        If String.IsNullOrWhiteSpace(fileName) OrElse content Is Nothing Then Return False
        Dim bundle = ZaldaTorProblemBundle.ExpandForUpload(fileName, content)
        If bundle IsNot Nothing Then
            Dim staged = False
            Dim rejected As New List(Of String)
            ' Entry names inside one bundle are compared without case. A later duplicate is
            ' skipped silently and is not listed as rejected.
            Dim seenNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each nugget In bundle
                If Not seenNames.Add(nugget.Key) Then Continue For
                Dim nuggetReason As String = Nothing
                If TryStageAttachment(nugget.Key, nugget.Value, nuggetReason).HasValue Then
                    ' Staging a snapshot file sets _environmentSnapshotAttached.
                    If ZaldaTorEnvironmentSnapshot.IsSnapshotFile(nugget.Key) Then _environmentSnapshotAttached = True
                    staged = True
                Else
                    rejected.Add(nugget.Key)
                End If
            Next
            ' All rejected names are reported in one warning after the loop. The result is True
            ' when at least one entry was staged, so a partly accepted bundle still counts as
            ' success. For example, a bundle of three entries with one rejected stages two and
            ' returns True.
            If rejected.Count > 0 Then
                FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", "لم تُرفق الملفات التالية: " & String.Join("، ", rejected.ToArray()) & ".", "FrmZaldaTorClient.StageAttachmentFile", Me, MessageBoxIcon.Warning)
            End If
            Return staged
        End If
        Dim reason As String = Nothing
        ' An ordinary file is staged as a single attachment. A warning appears only when the
        ' policy supplied a reason.
        Dim stagedId = TryStageAttachment(fileName, content, reason)
        If Not stagedId.HasValue AndAlso reason IsNot Nothing Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", reason, "FrmZaldaTorClient.StageAttachmentFile", Me, MessageBoxIcon.Warning)
        End If
        Return stagedId.HasValue
    End Function

    ''' <summary>
    ''' Checks one attachment against SupportAttachmentPolicy, using the totals already staged. If
    ''' it is valid, the method appends it with a fresh upload id and returns that id. Otherwise it
    ''' returns Nothing and sets failureReason to the policy's message.
    ''' </summary>
    Private Function TryStageAttachment(fileName As String, content As Byte(), ByRef failureReason As String) As Guid?
        ' Wave files are always VoiceMessage whatever the combo says. Otherwise index 0 means IssueEvidence
        ' and any other index means Other.
        Dim kind = If(IsWaveAttachment(fileName),
            ZaldaTor.Core.SupportAttachmentKind.VoiceMessage,
            If(cmbStagedAttachmentKind.SelectedIndex = 0, ZaldaTor.Core.SupportAttachmentKind.IssueEvidence, ZaldaTor.Core.SupportAttachmentKind.Other))
        ' Voice messages are counted apart from other attachments, while the byte total covers
        ' every staged file. For example, two 1 MB images and one 2 MB voice note give counts of 2
        ' and 1 and a total of 4 MB before the new file.
        Dim currentCount = _stagedAttachments.Where(Function(item) item.Kind <> ZaldaTor.Core.SupportAttachmentKind.VoiceMessage).Count()
        Dim currentVoiceCount = _stagedAttachments.Where(Function(item) item.Kind = ZaldaTor.Core.SupportAttachmentKind.VoiceMessage).Count()
        Dim currentTotalBytes = _stagedAttachments.Sum(Function(file) CLng(file.Content.LongLength))
        Dim input As New ZaldaTor.Core.SupportAttachmentInput With {.FileName = fileName, .Content = content, .Kind = kind}
        Dim policy = ZaldaTor.Core.SupportAttachmentPolicy.Validate(input, currentCount, currentVoiceCount, currentTotalBytes)
        If Not policy.IsValid Then
            failureReason = policy.ErrorMessage
            Return Nothing
        End If
        Dim uploadRequestId = Guid.NewGuid()
        ' The upload id is the key that removal and preview use to find this entry again, because
        ' the grid holds only view models.
        _stagedAttachments.Add(New ZaldaTorPendingAttachment With {.UploadRequestId = uploadRequestId, .FileName = input.FileName, .Content = content, .Kind = kind})
        RefreshStagedAttachments()
        Return uploadRequestId
    End Function

    Private Sub btnRemoveStagedAttachment_Click(sender As Object, e As EventArgs) Handles btnRemoveStagedAttachment.Click
        ' Removal matches by upload id instead of row position, so it stays correct after the grid
        ' is rebound. With no focused row, nothing happens.
        Dim selectedViewModel = TryCast(viewStagedAttachments.GetFocusedRow(), ZaldaTorPendingAttachmentViewModel)
        If selectedViewModel Is Nothing Then Return
        Dim selectedUploadId = selectedViewModel.UploadRequestId
        _stagedAttachments.RemoveAll(Function(item) item.UploadRequestId = selectedUploadId)
        RefreshStagedAttachments()
    End Sub

    Private Sub RefreshStagedAttachments()
        ' The grid is rebound to a new list of view models on every change, so it never holds
        ' _stagedAttachments itself, and the toggles are refreshed along with it.
        gridStagedAttachments.DataSource = _stagedAttachments.[Select](AddressOf ZaldaTorPendingAttachmentViewModel.Create).ToList()
        UpdateAttachmentToggles()
    End Sub

    Private Sub btnPreviewStagedAttachment_Click(sender As Object, e As EventArgs) Handles btnPreviewStagedAttachment.Click
        PreviewStagedAttachment()
    End Sub

    Private Sub viewStagedAttachments_DoubleClick(sender As Object, e As EventArgs) Handles viewStagedAttachments.DoubleClick
        PreviewStagedAttachment()
    End Sub

    Private Sub PreviewStagedAttachment()
        Dim selectedAttachment = TryCast(viewStagedAttachments.GetFocusedRow(), ZaldaTorPendingAttachmentViewModel)
        ' Preview needs a focused row marked previewable and a matching staged entry with content.
        ' If any of these is missing, the method returns quietly.
        If selectedAttachment Is Nothing OrElse Not selectedAttachment.CanPreview Then Return
        Dim stagedFile = _stagedAttachments.FirstOrDefault(Function(item) item.UploadRequestId = selectedAttachment.UploadRequestId)
        If stagedFile Is Nothing OrElse stagedFile.Content Is Nothing Then Return
        Try
            ' A voice kind or a wave file name opens the in-app player; any other file goes to the
            ' default application. Failures are shown through PresentSupportException instead of
            ' leaving the event handler.
            If stagedFile.Kind = ZaldaTor.Core.SupportAttachmentKind.VoiceMessage OrElse IsWaveAttachment(stagedFile.FileName) Then
                OpenVoicePlayer(stagedFile.FileName, stagedFile.Content, Nothing)
            Else
                _attachmentOpener.OpenWithDefaultApplication(stagedFile.FileName, stagedFile.Content)
            End If
        Catch ex As Exception
            PresentSupportException(ex, "معاينة المرفق", True)
        End Try
    End Sub

    ''' <summary>
    ''' A failed TryResolve, a missing decision or any target other than NewRequest leaves the
    ''' selection and the current tab unchanged.
    ''' </summary>
    Private Sub ApplyUnavailableInitialLanding()
        Dim decision As ZaldaTorInitialLandingDecision = Nothing
        ' The policy is asked with an empty list. Only a NewRequest decision clears the selection
        ' and switches to the new-request tab.
        If _initialLandingPolicy.TryResolve(New List(Of ZaldaTorTicketListItemViewModel)(), decision) AndAlso decision IsNot Nothing AndAlso decision.Target = ZaldaTorInitialLandingTarget.NewRequest Then
            ResetTicketSelection()
            tabsSupport.SelectedTabPage = tabNewRequest
        End If
    End Sub

    ''' <summary>
    ''' Merges the incoming list into _ticketList in place instead of rebinding, so unchanged rows
    ''' keep their objects and the focused ticket can be found again by id. A null list removes all
    ''' rows.
    ''' </summary>
    Private Sub ApplyTicketList(items As IList(Of ZaldaTorTicketListItemViewModel))
        If items Is Nothing Then items = New List(Of ZaldaTorTicketListItemViewModel)()
        Dim focusedTicket = TryCast(viewTickets.GetFocusedRow(), ZaldaTorTicketListItemViewModel)
        ' With no focused row, the previously selected ticket id is used for refocusing.
        Dim focusedTicketId = If(focusedTicket Is Nothing, _selectedTicketId, focusedTicket.TicketId)
        Dim incomingIds As New HashSet(Of Long)(items.[Select](Function(item) item.TicketId))
        ' The flag stays raised through the merge and the refocus. The Finally block resets it
        ' even if the merge throws.
        _applyingTicketList = True
        viewTickets.BeginUpdate()
        Try
            ' The first pass walks backwards so that RemoveAt does not shift rows still to be
            ' visited. It drops every ticket that is absent from the incoming list.
            For index = _ticketList.Count - 1 To 0 Step -1
                If Not incomingIds.Contains(_ticketList(index).TicketId) Then _ticketList.RemoveAt(index)
            Next
            ' The second pass makes each position match items(index). The search starts at index
            ' because earlier positions are already settled. For example, with current [5,7,9] and
            ' incoming [9,5], the first pass removes 7. Then 9 is found at position 1 and moved to
            ' 0, which gives [9,5], and 5 is already in place.
            For index = 0 To items.Count - 1
                Dim incoming = items(index)
                Dim existingIndex = -1
                For candidateIndex = index To _ticketList.Count - 1
                    If _ticketList(candidateIndex).TicketId = incoming.TicketId Then
                        existingIndex = candidateIndex
                        Exit For
                    End If
                Next
                If existingIndex < 0 Then
                    _ticketList.Insert(index, incoming)
                Else
                    If existingIndex <> index Then
                        Dim moved = _ticketList(existingIndex)
                        _ticketList.RemoveAt(existingIndex)
                        _ticketList.Insert(index, moved)
                    End If
                    ' ResetItem is called only when CopyTicketValues reports a change, so
                    ' unchanged rows raise no item notification.
                    If CopyTicketValues(_ticketList(index), incoming) Then _ticketList.ResetItem(index)
                End If
            Next
        Finally
            viewTickets.EndUpdate()
            ' Refocusing happens after EndUpdate, so the lookup sees the merged rows.
            FocusTicketRow(focusedTicketId)
            _applyingTicketList = False
        End Try
    End Sub

    ''' <summary>
    ''' Copies the compared fields from source to target and returns True. If all of them already
    ''' match, it returns False and leaves target untouched. Strings are compared ordinally, so a
    ''' difference in letter case counts as a change.
    ''' </summary>
    Private Shared Function CopyTicketValues(target As ZaldaTorTicketListItemViewModel, source As ZaldaTorTicketListItemViewModel) As Boolean
        If String.Equals(target.PublicNumber, source.PublicNumber, StringComparison.Ordinal) AndAlso
           String.Equals(target.CompanyName, source.CompanyName, StringComparison.Ordinal) AndAlso
           String.Equals(target.Subject, source.Subject, StringComparison.Ordinal) AndAlso
           String.Equals(target.PriorityCode, source.PriorityCode, StringComparison.Ordinal) AndAlso
           String.Equals(target.PriorityText, source.PriorityText, StringComparison.Ordinal) AndAlso
           String.Equals(target.StatusCode, source.StatusCode, StringComparison.Ordinal) AndAlso
           String.Equals(target.StatusText, source.StatusText, StringComparison.Ordinal) AndAlso
           target.CreatedAtUtc = source.CreatedAtUtc AndAlso
           target.UpdatedAtUtc = source.UpdatedAtUtc AndAlso
           RowVersionsEqual(target.RowVersion, source.RowVersion) Then
            Return False
        End If
        target.RowVersion = source.RowVersion
        target.PublicNumber = source.PublicNumber
        target.CompanyName = source.CompanyName
        target.Subject = source.Subject
        target.PriorityCode = source.PriorityCode
        target.PriorityText = source.PriorityText
        target.StatusCode = source.StatusCode
        target.StatusText = source.StatusText
        target.CreatedAtUtc = source.CreatedAtUtc
        target.UpdatedAtUtc = source.UpdatedAtUtc
        Return True
    End Function

    Private Sub FocusTicketRow(ticketId As Long)
        ' An id of zero or less means no ticket. An unknown id, or a row that is already focused,
        ' leaves focus unchanged.
        If ticketId <= 0 Then Return
        Dim rowHandle = viewTickets.LocateByValue("TicketId", ticketId)
        If rowHandle < 0 OrElse rowHandle = viewTickets.FocusedRowHandle Then Return
        ' The previous flag value is restored instead of being cleared, so a call from inside
        ' ApplyTicketList leaves the flag raised until that method's own Finally.
        Dim previous = _applyingTicketList
        _applyingTicketList = True
        Try
            viewTickets.FocusedRowHandle = rowHandle
        Finally
            _applyingTicketList = previous
        End Try
    End Sub

    ''' <summary>
    ''' Merges a refreshed attachment table into _attachmentTable, keyed by AttachmentId. The bound
    ''' table is kept unless the column layout changed. Afterwards the previously focused attachment
    ''' is focused again.
    ''' </summary>
    Private Sub ApplyAttachmentTable(source As Data.DataTable)
        Dim focusedRow = viewAttachments.GetFocusedDataRow()
        ' A missing row, a missing column or a null id yields 0, which later skips refocusing.
        Dim focusedAttachmentId = If(focusedRow Is Nothing OrElse Not focusedRow.Table.Columns.Contains("AttachmentId") OrElse focusedRow.IsNull("AttachmentId"), 0L, Convert.ToInt64(focusedRow("AttachmentId")))
        ' A null source, or one without AttachmentId, empties the bound table but keeps it bound
        ' to the grid.
        If source Is Nothing OrElse Not source.Columns.Contains("AttachmentId") Then
            If _attachmentTable IsNot Nothing Then _attachmentTable.Rows.Clear()
            UpdateAttachmentToggles()
            Return
        End If
        ' Clone copies the columns without rows. Rebinding happens only on first use or after a
        ' schema change, and the merge below then adds the rows.
        If _attachmentTable Is Nothing OrElse Not SameSchema(_attachmentTable, source) Then
            _attachmentTable = source.Clone()
            gridAttachments.DataSource = _attachmentTable
        End If

        ' Incoming rows with a null id are ignored. When two incoming rows share an id, the later
        ' one wins.
        Dim incomingRows As New Dictionary(Of Long, Data.DataRow)()
        For Each sourceRow As Data.DataRow In source.Rows
            If Not sourceRow.IsNull("AttachmentId") Then incomingRows(Convert.ToInt64(sourceRow("AttachmentId"))) = sourceRow
        Next
        viewAttachments.BeginUpdate()
        Try
            ' The backward pass removes rows whose id is not incoming and overwrites changed rows
            ' through ItemArray. Every id it sees is taken out of the dictionary, so only new ids
            ' remain. An existing row with a null id is looked up as 0.
            For index = _attachmentTable.Rows.Count - 1 To 0 Step -1
                Dim row = _attachmentTable.Rows(index)
                Dim attachmentId = If(row.IsNull("AttachmentId"), 0L, Convert.ToInt64(row("AttachmentId")))
                Dim replacement As Data.DataRow = Nothing
                If Not incomingRows.TryGetValue(attachmentId, replacement) Then
                    _attachmentTable.Rows.RemoveAt(index)
                ElseIf Not row.ItemArray.SequenceEqual(replacement.ItemArray) Then
                    row.ItemArray = replacement.ItemArray
                End If
                incomingRows.Remove(attachmentId)
            Next
            ' The remaining ids are appended in source order, at the end of the table rather than
            ' at their source position.
            For Each sourceRow As Data.DataRow In source.Rows
                If Not sourceRow.IsNull("AttachmentId") AndAlso incomingRows.ContainsKey(Convert.ToInt64(sourceRow("AttachmentId"))) Then _attachmentTable.Rows.Add(sourceRow.ItemArray)
            Next
            ' AcceptChanges marks the merged rows as unchanged, so the table holds no pending row
            ' states.
            _attachmentTable.AcceptChanges()
        Finally
            viewAttachments.EndUpdate()
        End Try
        If focusedAttachmentId > 0 Then
            Dim focusedHandle = viewAttachments.LocateByValue("AttachmentId", focusedAttachmentId)
            If focusedHandle >= 0 Then viewAttachments.FocusedRowHandle = focusedHandle
        End If
        UpdateAttachmentToggles()
    End Sub

    ''' <summary>
    ''' Two schemas match when their column counts are equal and, position by position, the column
    ''' names (compared case-sensitively) and data types are equal.
    ''' </summary>
    Private Shared Function SameSchema(left As Data.DataTable, right As Data.DataTable) As Boolean
        If left.Columns.Count <> right.Columns.Count Then Return False
        For index = 0 To left.Columns.Count - 1
            If Not String.Equals(left.Columns(index).ColumnName, right.Columns(index).ColumnName, StringComparison.Ordinal) OrElse left.Columns(index).DataType IsNot right.Columns(index).DataType Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Stores the ticket's row version, status and pending commercial action, refreshes the
    ''' attachments, and then works out how BindTicketDetails should scroll.
    ''' </summary>
    Private Sub PresentTicketDetails(model As ZaldaTorTicketDetailsViewModel, requestedTicketId As Long, localMessageSent As Boolean, sameTicket As Boolean, previousKeys As HashSet(Of String))
        _selectedRowVersion = CloneRowVersion(model.RowVersion)
        _selectedStatus = model.StatusCode
        _selectedCommercialActionId = model.PendingCommercialActionId
        ApplyAttachmentTable(model.Attachments)
        ' The conversation follows the newest message when the ticket is different, when no
        ' adapter exists, or when the view is already at the latest message. Otherwise the current
        ' position is kept.
        Dim followLatest = Not sameTicket OrElse _conversationScrollAdapter Is Nothing OrElse _conversationScrollAdapter.IsAtLatest()
        ' An anchor is captured only when the same ticket is shown again, so BindTicketDetails
        ' gets the current scroll position. For a different ticket it gets Nothing.
        Dim conversationAnchor As ZaldaTor.Core.SupportConversationScrollAnchor = If(sameTicket AndAlso _conversationScrollAdapter IsNot Nothing, _conversationScrollAdapter.CaptureAnchor(), Nothing)
        BindTicketDetails(model, requestedTicketId, localMessageSent, sameTicket, previousKeys, followLatest, conversationAnchor)
    End Sub

End Class
