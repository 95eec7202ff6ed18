' Drives the bulk WhatsApp campaign tab and the administrator template and rule libraries of this
' form. A bulk send takes two steps: the preview handler fingerprints the selected recipients,
' message, attachment snapshot and options, gets a command id from _batchCommandCycle, and stores
' the approved preview, fingerprint and snapshot in form fields. The enqueue handler rebuilds the
' fingerprint and creates the batch only if it still resolves to that same id. The new batch id
' goes into _activeBatchId. Pause, resume, cancel and the refresh timer then read the runtime
' summary and pass it to ApplyDurableBatchUiState, which sets the counters, the progress bar and
' the button state.
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex.SilaWhatsAppCenterPresenter

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Bulk"

    ''' <summary>
    ''' Returns silently while a verification run is active (its cancellation source is set), when
    ''' no runtime exists, or when the daily access recheck fails. Each failure below becomes a code
    ''' that FocusBulkValidation uses to move focus.
    ''' </summary>
    Private Sub BtnBulkPreview_Click(sender As Object, e As EventArgs) Handles BtnBulkPreview.Click
        If _bulkVerificationCancellation IsNot Nothing OrElse _runtime Is Nothing OrElse Not RecheckDailyAccess(True) Then Return

        Try
            ' Only rows that are both eligible and ticked take part; enqueue applies the same
            ' filter so both steps see the same set.
            Dim selectedRows = _bulkRows.Where(Function(row) row.IsEligible AndAlso row.Selected).ToList()
            ' An empty selection or a blank message raises WA_BULK_REVIEW_REQUIRED.
            ' FocusBulkValidation then picks the message box or the grid, depending on which of
            ' the two is missing.
            If selectedRows.Count = 0 OrElse String.IsNullOrWhiteSpace(BulkMessage.Text) Then
                Throw New InvalidOperationException("WA_BULK_REVIEW_REQUIRED")
            End If

            Dim options = BuildBatchOptions()
            ' A non-empty code from verification aborts the preview with that exact code, so the
            ' delay or pause spin box can be focused.
            Dim validationCode = ValidateBatchVerification(selectedRows, options.ValidateNumbers)
            If validationCode.Length > 0 Then Throw New InvalidOperationException(validationCode)

            ' The first preview acquires the command identity. Reviewing the same inputs again reuses it,
            ' so operator double-clicks cannot create two drafts.
            Dim attachmentSnapshot = CaptureAttachmentSnapshot(_bulkAttachmentPath, CmbBulkAttachmentKind.Text)
            ' The fingerprint covers rows, message text, attachment snapshot and options; enqueue
            ' recomputes it from current inputs to detect any change made after approval.
            Dim previewFingerprint As String = BuildBatchFingerprint(selectedRows, BulkMessage.Text, attachmentSnapshot, options)
            Dim preview = _batchCommandCycle.CreateOrReuse(previewFingerprint)
            ' The command id doubles as the batch id, so the batch created later carries the
            ' identity the operator approved.
            options.BatchId = preview.CommandId
            ' No batch exists yet, so the preview summary shows every selected row as pending and
            ' nothing processed.
            Dim zeroSummary As New VelratoWhatsAppBatchSummary With {
                .BatchId = preview.CommandId,
                .Status = VelratoWhatsAppBatchStatus.Pending,
                .TotalCount = selectedRows.Count,
                .PendingCount = selectedRows.Count
            }
            Dim previewModel = BuildBatchPreview(preview, BulkMessage.Text, SafeAttachmentIdentity(attachmentSnapshot), zeroSummary, selectedRows, options, 10)
            Using previewForm As New FrmWhatsAppBatchPreview(previewModel)
                ' Closing the dialog without OK, or a dialog that returns a different command id,
                ' invalidates the cycle and clears all three stored fields. Enqueue then fails
                ' with WA_PREVIEW_REQUIRED until a new preview is approved.
                If previewForm.ShowDialog(Me) <> DialogResult.OK OrElse previewForm.CommandId <> preview.CommandId Then
                    _batchCommandCycle.Invalidate()
                    _bulkPreview = Nothing
                    _bulkAttachmentSnapshot = Nothing
                    _bulkPreviewFingerprint = Nothing
                    Return
                End If
            End Using

            ' The preview, snapshot and fingerprint are stored together and only after approval,
            ' because enqueue reads all three as one unit.
            _bulkPreview = preview
            _bulkAttachmentSnapshot = attachmentSnapshot
            _bulkPreviewFingerprint = previewFingerprint
            LblBulkReview.Text = "تم اعتماد معاينة الحملة لـ " & selectedRows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " مستلم."
        Catch ex As Exception
            ' The resulting code both labels the error and decides, through FocusBulkValidation,
            ' which control the operator is sent to.
            Dim code = SafeOperationCode(ex, "WA_BULK_PREVIEW_FAILED")
            ShowSafeError("تعذر تجهيز معاينة الدفعة.", code)
            FocusBulkValidation(code)
        End Try
    End Sub

    ''' <summary>
    ''' _bulkCommitInFlight is set before any work and cleared in Finally. A second click during the
    ''' commit therefore returns at this guard instead of creating another batch.
    ''' </summary>
    Private Sub BtnBulkEnqueue_Click(sender As Object, e As EventArgs) Handles BtnBulkEnqueue.Click
        If _bulkCommitInFlight OrElse _bulkVerificationCancellation IsNot Nothing OrElse _runtime Is Nothing OrElse Not RecheckDailyAccess(True) Then Return

        _bulkCommitInFlight = True
        ' Editing stays off for the whole commit and is switched back on in Finally, on success or
        ' failure.
        SetBulkEditingEnabled(False)
        Try
            If _bulkPreview Is Nothing OrElse String.IsNullOrWhiteSpace(_bulkPreviewFingerprint) Then
                Throw New InvalidOperationException("WA_PREVIEW_REQUIRED")
            End If

            Dim selectedRows = _bulkRows.Where(Function(row) row.IsEligible AndAlso row.Selected).ToList()
            Dim options = BuildBatchOptions()
            ' Uses the stored attachment snapshot, not the current path, so the fingerprint
            ' matches the preview only if rows, message and options are unchanged.
            Dim currentFingerprint = BuildBatchFingerprint(selectedRows, BulkMessage.Text, _bulkAttachmentSnapshot, options)
            Dim commandId = _batchCommandCycle.ResolveCommandId(_bulkPreview, currentFingerprint)
            options.BatchId = _bulkPreview.CommandId
            ' If any input changed since approval, the resolved id differs from the previewed one.
            ' This throws WA_BATCH_COMMAND_MISMATCH, and focus returns to the preview button.
            If commandId <> options.BatchId Then Throw New InvalidOperationException("WA_BATCH_COMMAND_MISMATCH")
            ' Each recipient is built from the row's E.164 number alone.
            Dim recipients = selectedRows.Select(Function(row) New SilaWhatsAppBatchRecipient(row.RecipientE164)).ToList()

            ' The batch id travels both inside options and as a string argument beside the
            ' "WhatsAppBulk" label, together with the approved attachment snapshot.
            Dim batchId = _runtime.CreateBatch(
                options,
                recipients,
                BulkMessage.Text,
                "WhatsAppBulk",
                options.BatchId.ToString("D"),
                _bulkAttachmentSnapshot)
            ' Only after CreateBatch succeeds is the command completed and all preview state, the
            ' attachment path and its text box cleared, so the next campaign starts from a fresh
            ' preview with no attachment.
            _batchCommandCycle.Complete(_bulkPreview)
            _bulkPreview = Nothing
            _bulkPreviewFingerprint = Nothing
            _bulkAttachmentSnapshot = Nothing
            _bulkAttachmentPath = Nothing
            BulkAttachment.Text = String.Empty
            ' Setting _activeBatchId enables the pause, resume, cancel and timer handlers, which
            ' all return while it is Nothing.
            _activeBatchId = batchId
            Dim summary = _runtime.GetBatch(batchId)
            ' ApplyDurableBatchUiState writes a total into LblBulkReview; the next line overwrites
            ' it with the creation message.
            ApplyDurableBatchUiState(summary)
            LblBulkReview.Text = "تم إنشاء الدفعة الذرية وإضافة " & selectedRows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " رسالة إلى الطابور الدائم."
            RefreshQueue()
        Catch ex As Exception
            ' Failure in the durable transaction does not authorise replaying rows as independent jobs.
            Dim code = SafeOperationCode(ex, "WA_BULK_ENQUEUE_FAILED")
            ShowSafeError("تعذر إنشاء الدفعة الذرية. لم تُعد محاولة الصفوف منفردة.", code)
            FocusBulkValidation(code)
        Finally
            _bulkCommitInFlight = False
            SetBulkEditingEnabled(True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a failure code to the control the operator has to fix. A null or unknown code falls
    ''' back to the grid.
    ''' </summary>
    Private Sub FocusBulkValidation(code As String)
        Select Case If(code, String.Empty)
            Case "WA_PREVIEW_REQUIRED", "WA_BATCH_COMMAND_MISMATCH"
                BtnBulkPreview.Focus()
            Case "WA_BATCH_DELAY_INVALID"
                SpinDelayMinSeconds.Focus()
            Case "WA_BATCH_PAUSE_INVALID"
                SpinPauseEveryCount.Focus()
            Case "WA_BULK_REVIEW_REQUIRED"
                ' With, for example, two ticked eligible rows, the missing part must be the
                ' message, so the message box gets focus; with none ticked the grid does.
                If _bulkRows.Any(Function(row) row.IsEligible AndAlso row.Selected) Then
                    BulkMessage.Focus()
                Else
                    BulkGrid.Focus()
                End If
            Case Else
                BulkGrid.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' After the runtime call the summary is re-read, so the buttons follow the stored status
    ''' rather than assuming the pause took effect.
    ''' </summary>
    Private Sub BtnPauseBatch_Click(sender As Object, e As EventArgs) Handles BtnPauseBatch.Click
        If _runtime Is Nothing OrElse _activeBatchId Is Nothing Then Return

        Try
            _runtime.PauseBatch(_activeBatchId.Value)
            ApplyDurableBatchUiState(_runtime.GetBatch(_activeBatchId.Value))
            RefreshQueue()
        Catch ex As Exception
            ShowSafeError("تعذر إيقاف إضافة الدفعة مؤقتًا.", SafeOperationCode(ex, "WA_BATCH_PAUSE_FAILED"))
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as pause: call the runtime, re-read the summary, refresh the queue.
    ''' </summary>
    Private Sub BtnResumeBatch_Click(sender As Object, e As EventArgs) Handles BtnResumeBatch.Click
        If _runtime Is Nothing OrElse _activeBatchId Is Nothing Then Return

        Try
            _runtime.ResumeBatch(_activeBatchId.Value)
            ApplyDurableBatchUiState(_runtime.GetBatch(_activeBatchId.Value))
            RefreshQueue()
        Catch ex As Exception
            ' Preserve the safe code raised by the runtime instead of hiding it behind generic text.
            ShowSafeError("تعذر استئناف إضافة الدفعة.", SafeOperationCode(ex, "WA_BATCH_RESUME_FAILED"))
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation first; any answer other than Yes returns without touching the runtime.
    ''' </summary>
    Private Sub BtnCancelBatch_Click(sender As Object, e As EventArgs) Handles BtnCancelBatch.Click
        If _runtime Is Nothing OrElse _activeBatchId Is Nothing Then Return
        If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد إلغاء الدفعة الحالية؟",
                                                      "تأكيد الإلغاء",
                                                      MessageBoxButtons.YesNo,
                                                      MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        Try
            _runtime.CancelBatch(_activeBatchId.Value)
            ApplyDurableBatchUiState(_runtime.GetBatch(_activeBatchId.Value))
            RefreshQueue()
        Catch ex As Exception
            ShowSafeError("تعذر إلغاء الدفعة.", SafeOperationCode(ex, "WA_BATCH_CANCEL_FAILED"))
        End Try
    End Sub

    Private Sub BtnExportRecipients_Click(sender As Object, e As EventArgs) Handles BtnExportRecipients.Click
        ' Export the sanitized rows only, through a temporary grid rather than the visible one.
        Try
            ' Builds rows from AllBulkRows, not only the ticked ones.
            Dim safeRows = BuildSafeExportRows(AllBulkRows())
            Using sfd As New SaveFileDialog()
                sfd.Filter = "Excel|*.xlsx"
                ' The default name uses local time formatted with the invariant culture, so the
                ' digits stay the same whatever the UI culture is.
                sfd.FileName = "WhatsAppRecipients-" & DateTime.Now.ToString("yyyyMMdd-HHmm", Globalization.CultureInfo.InvariantCulture) & ".xlsx"
                ' Returning here still disposes the dialog through its Using block.
                If sfd.ShowDialog(Me) <> DialogResult.OK Then Return
                ' The grid and view exist only for the export and are disposed afterwards. The
                ' view is set as main view and registered before the data is bound, so nothing
                ' shown on the form is touched.
                Using exportGrid As New GridControl()
                    Using exportView As New GridView()
                        exportGrid.MainView = exportView
                        exportGrid.ViewCollection.Add(exportView)
                        exportGrid.DataSource = safeRows
                        exportGrid.ExportToXlsx(sfd.FileName)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ShowSafeError("تعذر تصدير قائمة المستلمين الآمنة.", SafeOperationCode(ex, "WA_SAFE_EXPORT_FAILED"))
        End Try
    End Sub

    ''' <summary>
    ''' _batchRefreshInFlight stops a tick from starting while the previous refresh is still
    ''' running.
    ''' </summary>
    Private Sub BatchRefreshTimer_Tick(sender As Object, e As EventArgs) Handles BatchRefreshTimer.Tick
        If _batchRefreshInFlight OrElse _runtime Is Nothing OrElse _activeBatchId Is Nothing Then Return

        _batchRefreshInFlight = True
        Try
            ApplyDurableBatchUiState(_runtime.GetBatch(_activeBatchId.Value))
            RefreshQueue()
        Catch ex As Exception
            ' On failure the timer is switched off instead of failing again on every tick, and the
            ' label asks for a manual refresh. A later successful ApplyDurableBatchUiState can
            ' switch it back on.
            BatchRefreshTimer.Enabled = False
            LblBulkReview.Text = "تعذر تحديث تقدم الحملة. اضغط تحديث الطابور ثم حاول مرة أخرى."
        Finally
            _batchRefreshInFlight = False
        End Try
    End Sub

    ''' <summary>
    ''' Called from the handlers above on every status change, and from other parts of the form as
    ''' it is Friend.
    ''' </summary>
    Friend Sub ApplyDurableBatchUiState(summary As VelratoWhatsAppBatchSummary)
        Dim counters = BuildBatchCounters(summary)
        LblBulkReview.Text = "الإجمالي: " & counters.TotalCount.ToString(Globalization.CultureInfo.InvariantCulture)
        LblBulkWaitingCount.Text = "قيد الانتظار: " & counters.WaitingCount.ToString(Globalization.CultureInfo.InvariantCulture)
        LblBulkInProgressCount.Text = "قيد التنفيذ: " & counters.InProgressCount.ToString(Globalization.CultureInfo.InvariantCulture)
        LblBulkProviderAcceptedCount.Text = "قبله المزود: " & counters.ProviderAcceptedCount.ToString(Globalization.CultureInfo.InvariantCulture)
        LblBulkNotCompletedCount.Text = "غير مكتملة: " & counters.NotCompletedCount.ToString(Globalization.CultureInfo.InvariantCulture)
        ' The maximum is at least 1, so a batch whose total is zero still gets a valid range.
        BulkProgress.Properties.Maximum = Math.Max(1, counters.TotalCount)
        ' Progress counts finished rows, accepted plus not completed, capped at the total.
        ' Example: total 50, accepted 30, not completed 5 gives 35 of 50; a total of 0 gives 0 of
        ' 1.
        BulkProgress.EditValue = Math.Min(counters.TotalCount, counters.ProviderAcceptedCount + counters.NotCompletedCount)

        ' Pending, Active and Paused count as live and keep the timer running; any other status or
        ' a null summary stops it.
        Dim active = summary IsNot Nothing AndAlso (summary.Status = VelratoWhatsAppBatchStatus.Pending OrElse summary.Status = VelratoWhatsAppBatchStatus.Active OrElse summary.Status = VelratoWhatsAppBatchStatus.Paused)
        BatchRefreshTimer.Enabled = active
        Dim paused = active AndAlso summary IsNot Nothing AndAlso summary.Status = VelratoWhatsAppBatchStatus.Paused

        ' A live, unpaused batch offers pause, a paused one offers resume, and cancel is offered
        ' in all three live states; with no live batch all three are off.
        SetRail(BtnPauseBatch, active AndAlso Not paused)
        SetRail(BtnResumeBatch, paused)
        SetRail(BtnCancelBatch, active)
        BtnPauseBatch.Enabled = IsRailWanted(BtnPauseBatch)
        BtnResumeBatch.Enabled = IsRailWanted(BtnResumeBatch)
        BtnCancelBatch.Enabled = IsRailWanted(BtnCancelBatch)
    End Sub

#End Region

#Region "Templates & Rules"

    ''' <summary>
    ''' Only administrators with a runtime load anything; otherwise the grids keep whatever they
    ''' showed. The single try covers both reads, and any failure reports the fixed code
    ''' WA_TEMPLATE_RULE_READ_FAILED.
    ''' </summary>
    Private Sub RefreshTemplatesAndRules()
        If Not SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(_authenticatedUserNumber) OrElse _runtime Is Nothing Then
            Return
        End If

        Try
            TemplatesGrid.DataSource = _runtime.ReadTemplates()
            RulesGrid.DataSource = _runtime.ReadRules()
            ConfigureReadOnlyGrid(TemplatesView)
            ConfigureReadOnlyGrid(RulesView)
            ' Button states are recomputed after binding because the focused row may have changed.
            UpdateTemplateSelection()
            UpdateRuleSelection()
        Catch ex As Exception
            ShowSafeError("تعذر تحميل القوالب والقواعد.", "WA_TEMPLATE_RULE_READ_FAILED")
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both refresh buttons, so clicking either reloads both libraries.
    ''' </summary>
    Private Sub BtnRefreshLibraries_Click(sender As Object, e As EventArgs) Handles BtnRefreshTemplates.Click, BtnRefreshRules.Click
        If Not VerifyAdministrator() Then Return
        RefreshTemplatesAndRules()
    End Sub

    ''' <summary>
    ''' A change in either search box reapplies both filters, each from its own box.
    ''' </summary>
    Private Sub LibrarySearchChanged(sender As Object, e As EventArgs) Handles TxtTemplateSearch.EditValueChanged, TxtRuleSearch.EditValueChanged
        ApplyLibraryFilter(TemplatesGrid, TxtTemplateSearch.Text, New String() {"الرمز", "اسم القالب", "نص القالب", "الحالة"})
        ApplyLibraryFilter(RulesGrid, TxtRuleSearch.Text, New String() {"الرمز", "المشغل", "الحالة"})
    End Sub

    ''' <summary>
    ''' Filters through DataTable.DefaultView.RowFilter; a grid whose source is not a DataTable is
    ''' left unfiltered.
    ''' </summary>
    Private Shared Sub ApplyLibraryFilter(grid As GridControl, searchText As String, fields As String())
        Dim table = TryCast(grid.DataSource, DataTable)
        If table Is Nothing Then Return

        ' Single quotes are doubled so the search text cannot end the string literal inside the
        ' RowFilter expression. LIKE wildcard and bracket characters are wrapped in brackets so
        ' they match literally.
        Dim filterText = String.Concat(If(searchText, String.Empty).Trim().Replace("'", "''").Select(Function(c) If("%*[]".IndexOf(c) >= 0, "[" & c & "]", c.ToString())))
        ' A blank or whitespace-only search clears the filter.
        If filterText.Length = 0 Then
            table.DefaultView.RowFilter = String.Empty
            Return
        End If

        ' One LIKE clause per listed column that exists, joined with OR. CONVERT lets non-text
        ' columns match. Example: searching 50% yields LIKE '%50[%]%'. If none of the listed
        ' columns exist, the join is empty and the filter is cleared.
        table.DefaultView.RowFilter = String.Join(" OR ", fields.Where(Function(field) table.Columns.Contains(field)).Select(Function(field) "CONVERT([" & field & "], 'System.String') LIKE '%" & filterText & "%'"))
    End Sub

    Private Sub TemplatesView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles TemplatesView.FocusedRowChanged
        UpdateTemplateSelection()
    End Sub

    Private Sub RulesView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles RulesView.FocusedRowChanged
        UpdateRuleSelection()
    End Sub

    ''' <summary>
    ''' Add, edit and delete stay disabled while the edit group is open. Edit and delete also need a
    ''' focused row with a non-empty code.
    ''' </summary>
    Private Sub UpdateTemplateSelection()
        Dim hasSelection = FocusedText(TemplatesView, "الرمز").Length > 0
        Dim editing = TemplateEditGroup.Visible
        BtnTemplateAdd.Enabled = Not editing
        BtnTemplateEdit.Enabled = hasSelection AndAlso Not editing
        BtnTemplateDelete.Enabled = hasSelection AndAlso Not editing
    End Sub

    Private Sub UpdateRuleSelection()
        Dim hasSelection = FocusedText(RulesView, "الرمز").Length > 0
        Dim editing = RuleEditGroup.Visible
        BtnRuleAdd.Enabled = Not editing
        BtnRuleEdit.Enabled = hasSelection AndAlso Not editing
        BtnRuleDelete.Enabled = hasSelection AndAlso Not editing
    End Sub

    ''' <summary>
    ''' The isNew flag is kept in _templateEditNew for the save step. The code field is typed only
    ''' for a new template, and focus goes to the first field the operator can change.
    ''' </summary>
    Private Sub OpenTemplateEditor(initial As VelratoWhatsAppTemplateEditModel, isNew As Boolean)
        _templateEditNew = isNew
        TemplateEditGroup.Text = If(isNew, "قالب جديد", "تعديل القالب")
        TxtTemplateCode.Text = If(initial.Code, String.Empty)
        TxtTemplateName.Text = If(initial.Name, String.Empty)
        TxtTemplateBody.Text = If(initial.Body, String.Empty)
        TxtTemplateCode.Properties.ReadOnly = Not isNew
        TemplateEditGroup.Visible = True
        UpdateTemplateSelection()
        If isNew Then
            TxtTemplateCode.Focus()
        Else
            TxtTemplateName.Focus()
        End If
        SetStatus(If(isNew, "اكتب رمز القالب واسمه ونصه ثم اضغط «حفظ».", "عدّل القالب ثم اضغط «حفظ»."))
    End Sub

    ''' <summary>
    ''' Hides the group, clears the three fields, then re-enables the list buttons through
    ''' UpdateTemplateSelection.
    ''' </summary>
    Private Sub CloseTemplateEditor()
        TemplateEditGroup.Visible = False
        TxtTemplateCode.Text = String.Empty
        TxtTemplateName.Text = String.Empty
        TxtTemplateBody.Text = String.Empty
        UpdateTemplateSelection()
    End Sub

    ''' <summary>
    ''' Mirrors OpenTemplateEditor: _ruleEditNew feeds the save, and the code is editable only for a
    ''' new rule.
    ''' </summary>
    Private Sub OpenRuleEditor(initial As VelratoWhatsAppRuleEditModel, isNew As Boolean)
        _ruleEditNew = isNew
        RuleEditGroup.Text = If(isNew, "قاعدة جديدة", "تعديل القاعدة")
        TxtRuleCode.Text = If(initial.Code, String.Empty)
        TxtRuleTrigger.Text = If(initial.TriggerCode, String.Empty)
        TxtRuleCode.Properties.ReadOnly = Not isNew
        RuleEditGroup.Visible = True
        UpdateRuleSelection()
        If isNew Then
            TxtRuleCode.Focus()
        Else
            TxtRuleTrigger.Focus()
        End If
        SetStatus(If(isNew, "اكتب رمز القاعدة ورمز المشغل ثم اضغط «حفظ».", "عدّل القاعدة ثم اضغط «حفظ»."))
    End Sub

    ''' <summary>
    ''' Hides the rule group, clears its fields and restores the list buttons.
    ''' </summary>
    Private Sub CloseRuleEditor()
        RuleEditGroup.Visible = False
        TxtRuleCode.Text = String.Empty
        TxtRuleTrigger.Text = String.Empty
        UpdateRuleSelection()
    End Sub

    Private Sub BtnTemplateAdd_Click(sender As Object, e As EventArgs) Handles BtnTemplateAdd.Click
        If Not VerifyAdministrator() Then Return
        OpenTemplateEditor(New VelratoWhatsAppTemplateEditModel(), True)
    End Sub

    ''' <summary>
    ''' Prefills the editor from the focused row's cells and returns if no row has a code.
    ''' </summary>
    Private Sub BtnTemplateEdit_Click(sender As Object, e As EventArgs) Handles BtnTemplateEdit.Click
        If Not VerifyAdministrator() Then Return
        Dim code = FocusedText(TemplatesView, "الرمز")
        If code.Length = 0 Then Return
        OpenTemplateEditor(New VelratoWhatsAppTemplateEditModel With {
            .Code = code,
            .Name = FocusedText(TemplatesView, "اسم القالب"),
            .Body = FocusedText(TemplatesView, "نص القالب")
        }, False)
    End Sub

    ''' <summary>
    ''' Values are trimmed. When required values are missing, the checks below focus the first blank
    ''' field in order: code, then name, otherwise body.
    ''' </summary>
    Private Sub BtnTemplateSave_Click(sender As Object, e As EventArgs) Handles BtnTemplateSave.Click
        If Not VerifyAdministrator() Then Return

        Dim model As New VelratoWhatsAppTemplateEditModel With {
            .Code = TxtTemplateCode.Text.Trim(),
            .Name = TxtTemplateName.Text.Trim(),
            .Body = TxtTemplateBody.Text.Trim()
        }
        If Not model.HasRequiredValues() Then
            SetStatus("أدخل رمز القالب واسمه ونصه.")
            If String.IsNullOrWhiteSpace(model.Code) Then
                TxtTemplateCode.Focus()
                Return
            End If
            If String.IsNullOrWhiteSpace(model.Name) Then
                TxtTemplateName.Focus()
                Return
            End If
            TxtTemplateBody.Focus()
            Return
        End If

        Try
            ' _templateEditNew tells the runtime whether this is a new or an edited template and
            ' picks the error wording. On failure the editor stays open with the entered values.
            _runtime.SaveTemplate(model.Code, model.Name, model.Body, _templateEditNew)
        Catch ex As Exception
            ShowSafeError(If(_templateEditNew, "تعذر حفظ القالب.", "تعذر تعديل القالب."), SafeOperationCode(ex, "WA_TEMPLATE_SAVE_FAILED"))
            Return
        End Try

        ' Only after a successful save is the editor closed and both grids reloaded.
        CloseTemplateEditor()
        RefreshTemplatesAndRules()
        SetStatus("تم حفظ القالب.")
    End Sub

    Private Sub BtnTemplateCancel_Click(sender As Object, e As EventArgs) Handles BtnTemplateCancel.Click
        CloseTemplateEditor()
        SetStatus("أُلغي تعديل القالب دون حفظ.")
    End Sub

    ''' <summary>
    ''' The focused code is read before the confirmation dialog. Nothing is sent to the runtime
    ''' unless the answer is Yes.
    ''' </summary>
    Private Sub BtnTemplateDelete_Click(sender As Object, e As EventArgs) Handles BtnTemplateDelete.Click
        If Not VerifyAdministrator() Then Return
        Dim code = FocusedText(TemplatesView, "الرمز")
        If code.Length = 0 Then Return
        If DevExpress.XtraEditors.XtraMessageBox.Show("حذف القالب المحدد؟",
                                                      "تأكيد",
                                                      MessageBoxButtons.YesNo,
                                                      MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        Try
            _runtime.DeleteTemplate(code)
        Catch ex As Exception
            ShowSafeError("تعذر حذف القالب.", SafeOperationCode(ex, "WA_TEMPLATE_DELETE_FAILED"))
            Return
        End Try

        RefreshTemplatesAndRules()
        SetStatus("تم حذف القالب.")
    End Sub

    Private Sub BtnRuleAdd_Click(sender As Object, e As EventArgs) Handles BtnRuleAdd.Click
        If Not VerifyAdministrator() Then Return
        OpenRuleEditor(New VelratoWhatsAppRuleEditModel(), True)
    End Sub

    ''' <summary>
    ''' Prefills the rule editor from the focused row's code and trigger cells.
    ''' </summary>
    Private Sub BtnRuleEdit_Click(sender As Object, e As EventArgs) Handles BtnRuleEdit.Click
        If Not VerifyAdministrator() Then Return
        Dim code = FocusedText(RulesView, "الرمز")
        If code.Length = 0 Then Return
        OpenRuleEditor(New VelratoWhatsAppRuleEditModel With {
            .Code = code,
            .TriggerCode = FocusedText(RulesView, "المشغل")
        }, False)
    End Sub

    ''' <summary>
    ''' Trimmed values; a blank code gets focus first, otherwise the trigger field.
    ''' </summary>
    Private Sub BtnRuleSave_Click(sender As Object, e As EventArgs) Handles BtnRuleSave.Click
        If Not VerifyAdministrator() Then Return

        Dim model As New VelratoWhatsAppRuleEditModel With {
            .Code = TxtRuleCode.Text.Trim(),
            .TriggerCode = TxtRuleTrigger.Text.Trim()
        }
        If Not model.HasRequiredValues() Then
            SetStatus("أدخل رمز القاعدة ورمز المشغل.")
            If String.IsNullOrWhiteSpace(model.Code) Then
                TxtRuleCode.Focus()
                Return
            End If
            TxtRuleTrigger.Focus()
            Return
        End If

        Try
            ' _ruleEditNew selects new versus edit for the runtime and the error text; on failure
            ' the editor stays open.
            _runtime.SaveRule(model.Code, model.TriggerCode, _ruleEditNew)
        Catch ex As Exception
            ShowSafeError(If(_ruleEditNew, "تعذر حفظ القاعدة.", "تعذر تعديل القاعدة."), SafeOperationCode(ex, "WA_RULE_SAVE_FAILED"))
            Return
        End Try

        CloseRuleEditor()
        RefreshTemplatesAndRules()
        SetStatus("تم حفظ القاعدة.")
    End Sub

    Private Sub BtnRuleCancel_Click(sender As Object, e As EventArgs) Handles BtnRuleCancel.Click
        CloseRuleEditor()
        SetStatus("أُلغي تعديل القاعدة دون حفظ.")
    End Sub

    ''' <summary>
    ''' Same confirm-then-delete flow as templates; both libraries reload only after a successful
    ''' delete.
    ''' </summary>
    Private Sub BtnRuleDelete_Click(sender As Object, e As EventArgs) Handles BtnRuleDelete.Click
        If Not VerifyAdministrator() Then Return
        Dim code = FocusedText(RulesView, "الرمز")
        If code.Length = 0 Then Return
        If DevExpress.XtraEditors.XtraMessageBox.Show("حذف القاعدة المحددة؟",
                                                      "تأكيد",
                                                      MessageBoxButtons.YesNo,
                                                      MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        Try
            _runtime.DeleteRule(code)
        Catch ex As Exception
            ShowSafeError("تعذر حذف القاعدة.", SafeOperationCode(ex, "WA_RULE_DELETE_FAILED"))
            Return
        End Try

        RefreshTemplatesAndRules()
        SetStatus("تم حذف القاعدة.")
    End Sub

#End Region

End Class
