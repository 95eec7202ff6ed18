' Keeps the invoice form's order-path combo and history button in step with the stored order
' status, and lets the user change that status. RefreshOrderPathSafelyAsync is the single reload
' path. It bumps a version counter and reads either the store's order status or a snapshot from
' VelratoFatoraOrderPathService on a worker thread. It applies the result only if the form,
' invoice, document type and connection are unchanged and no newer refresh has started. The combo
' handler confirms the new stage, writes it with the snapshot's current status as the expected
' value, then reloads; the history button reloads before showing the snapshot's history.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Function RefreshOrderPathSafelyAsync() As Task
        If Me.IsDisposed OrElse Me.Disposing Then Return

        ' Set before any combo change so that SetOrderPathComboValue does not re-enter the
        ' selection handler; only the latest refresh clears it in Finally.
        Me._orderPathUpdatingUi = True
        ' Each call takes a new version, and after each await the captured value is compared with
        ' the field. For example, if calls A (version 5) and B (version 6) overlap, the field
        ' holds 6 when A's read finishes, so A returns without touching the UI.
        Dim refreshVersion = Me._orderPathRefreshVersion + 1
        Me._orderPathRefreshVersion = refreshVersion
        Me._orderPathRefreshInProgress = True
        Try
            ' Reset on every pass; it is set again only when the store supplies the status.
            Me._storeManagedOrderPath = False
            ' A result of zero or less sends the form to the unsaved-invoice branch further down.
            Dim invoiceId As Long = CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing))
            ' A pending or failed header write takes priority over the id check, so the combo
            ' shows a saving or save-failed caption with no value.
            If Me._orderPathHeaderWritePending Then
                Me._orderPathSnapshot = Nothing
                Me.SetOrderPathComboValue(Nothing, "جاري حفظ الفاتورة")
                Return
            End If

            If Me._orderPathHeaderKnownMissing Then
                Me._orderPathSnapshot = Nothing
                Me.SetOrderPathComboValue(Nothing, "تعذر حفظ الفاتورة")
                Return
            End If

            If invoiceId <= 0 OrElse Me.DocumentType_Sheet <= 0 Then
                Me._orderPathSnapshot = Nothing
                Me.SetOrderPathComboValue(Nothing, "احفظ الفاتورة أولاً")
                Return
            End If

            Dim storeStage As String = Nothing
            ' When the store integration is available, its order status wins over the local path;
            ' the document type and repository are captured before the read moves off the UI
            ' thread.
            If VelratoStoreAvailability.IsAvailable Then
                Dim storeRepository = SilaStoreDesktop.Repository()
                Dim storageDocumentType = Me.DocumentType_Sheet
                storeStage = Await Task.Run(Function() ReadStoreOrderStatusFor(invoiceId, storageDocumentType, storeRepository))
                ' Drops the store result if the form closed, a newer refresh began, or the invoice
                ' id changed during the await.
                If Me.IsDisposed OrElse Me.Disposing OrElse refreshVersion <> Me._orderPathRefreshVersion OrElse _
                   Not invoiceId = CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing)) Then Return
            End If

            If storeStage IsNot Nothing Then
                Me._storeManagedOrderPath = True
                Me._orderPathSnapshot = Nothing
                ' Store stages map by position to statuses 1 to 4, so "confirmed" is index 2 and
                ' becomes status 3. An unknown stage gives -1, which leaves the combo empty while
                ' the path stays marked as store-managed.
                Dim storeStatusIndex = Array.IndexOf({"processing", "pending_review", "confirmed", "delivered"}, storeStage)
                Me.SetOrderPathComboValue(
                    If(storeStatusIndex >= 0, New Nullable(Of SilaFatoraOrderPathStatus)(CType(CByte(storeStatusIndex + 1), SilaFatoraOrderPathStatus)), Nothing),
                    "إدارة الحالة من قائمة طلبات المتجر")
                Return
            End If

            ' These inputs are captured so that the check after the await can tell whether the
            ' invoice, document type or connection changed while loading.
            Dim documentType = CLng(Me.DocumentType_Sheet)
            Dim connectionString = OBJ.SQLconn.ConnectionString
            ' Both controls stay disabled during the load; ApplyOrderPathMutationState in Finally
            ' decides their final state.
            Me.OrderPathCombo.Enabled = False
            Me.BtnOrderPathHistory.Enabled = False

            Dim snapshot = Await Task.Run(
                Function() New VelratoFatoraOrderPathService(connectionString).Load(Me.DocumentType_Sheet, invoiceId))

            ' Also discards the snapshot if a header write started or failed during the load,
            ' because those states own the combo caption.
            If Me.IsDisposed OrElse Me.Disposing OrElse refreshVersion <> Me._orderPathRefreshVersion _
                OrElse Me._orderPathHeaderWritePending OrElse Me._orderPathHeaderKnownMissing _
                OrElse invoiceId <> CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing)) OrElse Not documentType = CLng(Me.DocumentType_Sheet) _
                OrElse Not String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then Return

            Me._orderPathSnapshot = snapshot
            ' A snapshot without a stored record is treated as an unsaved invoice.
            If Not Me._orderPathSnapshot.Exists Then
                Me.SetOrderPathComboValue(Nothing, "احفظ الفاتورة أولاً")
                Return
            End If

            Me.SetOrderPathComboValue(
                Me._orderPathSnapshot.CurrentStatus,
                If(Not Me._orderPathSnapshot.CurrentStatus.HasValue,
                    "لم يتم تحديد مسار الطلب",
                    "الحالة الحالية: " & VelratoFatoraOrderPathService.GetStatusCaption(Me._orderPathSnapshot.CurrentStatus.Value)))
            ' History is offered only when at least one change is recorded.
            Me.BtnOrderPathHistory.Enabled = Me._orderPathSnapshot.History.Count > 0
            Me.ApplyOrderPathMutationState()
        Catch ex As Exception
            ' A stale failure is ignored so that it cannot overwrite a newer refresh's result.
            If Me.IsDisposed OrElse Me.Disposing OrElse refreshVersion <> Me._orderPathRefreshVersion Then Return
            Me._orderPathSnapshot = Nothing
            Me.SetOrderPathComboValue(Nothing, "تعذر قراءة مسار الطلب")
            Me.OrderPathCombo.Enabled = False
            Me.BtnOrderPathHistory.Enabled = False
            ' The failure text goes to the history button's tooltip, the only place where the
            ' reason is shown.
            Me.BtnOrderPathHistory.ToolTip =
                VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmFatora.RefreshOrderPathSafelyAsync", ex.Message)
        Finally
            ' An older refresh that finishes late must not unlock the combo while a newer one is
            ' still running.
            If refreshVersion = Me._orderPathRefreshVersion Then
                Me._orderPathRefreshInProgress = False
                Me._orderPathUpdatingUi = False
                If Not Me.IsDisposed AndAlso Not Me.Disposing Then
                    Me.ApplyOrderPathMutationState()
                End If
            End If
        End Try
    End Function

    Private Async Sub OrderPathCombo_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles OrderPathCombo.SelectedIndexChanged

        ' Ignores selections made by the refresh itself.
        If Me._orderPathUpdatingUi Then Return

        Dim selectedIndex = Me.OrderPathCombo.SelectedIndex
        ' Only the four stage entries map to statuses; any other index restores the previous
        ' selection.
        If selectedIndex < 0 OrElse selectedIndex > 3 Then
            Me.RestoreOrderPathSelection(Nothing)
            Return
        End If

        ' The status value is the combo position plus one (index 0 gives status 1, index 3 gives
        ' status 4), matching the store mapping in the refresh.
        Dim requestedStatus = CType(CByte(selectedIndex + 1), SilaFatoraOrderPathStatus)
        Dim invoiceId As Long = CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing))
        If invoiceId <= 0 Then
            Me.RestoreOrderPathSelection("احفظ الفاتورة أولاً")
            Return
        End If

        If Not Me.CanChangeOrderPath() Then
            Me.RestoreOrderPathSelection("ليس لديك صلاحية تغيير مسار الطلب لهذه الفاتورة")
            Return
        End If

        ' Without a loaded snapshot there is no expected status, so one is loaded before the user
        ' is asked.
        If Me._orderPathSnapshot Is Nothing OrElse Not Me._orderPathSnapshot.Exists Then
            Await Me.RefreshOrderPathSafelyAsync()
        End If

        ' The user may have switched invoices or closed the form while the refresh awaited.
        If Me.IsDisposed OrElse Me.Disposing OrElse invoiceId <> CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing)) Then Return
        If Me._orderPathSnapshot Is Nothing OrElse Not Me._orderPathSnapshot.Exists Then
            Me.RestoreOrderPathSelection("احفظ الفاتورة أولاً")
            Return
        End If

        Dim previousCaption As String = "لم يتم تحديد مسار الطلب"
        ' The snapshot's current status is passed as the expected value, so TryChange can report
        ' StateConflict if someone changed it in the meantime; Nothing means no stage was set.
        Dim expectedStatus As Nullable(Of SilaFatoraOrderPathStatus) = Nothing
        If Me._orderPathSnapshot IsNot Nothing AndAlso Me._orderPathSnapshot.CurrentStatus.HasValue Then
            expectedStatus = Me._orderPathSnapshot.CurrentStatus
            previousCaption = VelratoFatoraOrderPathService.GetStatusCaption(Me._orderPathSnapshot.CurrentStatus.Value)
        End If

        Dim requestedCaption = VelratoFatoraOrderPathService.GetStatusCaption(requestedStatus)
        Dim answer = DevExpress.XtraEditors.XtraMessageBox.Show(
            "الحالة السابقة: " & previousCaption & Environment.NewLine &
            "الحالة الجديدة: " & requestedCaption & Environment.NewLine & Environment.NewLine &
            "هل تريد اعتماد هذا التغيير؟", "تغيير مسار الطلب",
            MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        ' Any answer other than Yes puts the combo back without writing.
        If answer <> DialogResult.Yes Then
            Me.RestoreOrderPathSelection(Nothing)
            Return
        End If

        Try
            ' The user id is converted from TelvaBexModule.User in the same way as the invoice id.
            Dim changeResult = Me.CreateOrderPathService().TryChange(
                Me.DocumentType_Sheet, invoiceId, requestedStatus,
                CLng(OBJ.ToDec(TelvaBexModule.User, Nothing)), expectedStatus)
            Select Case changeResult.Outcome
                Case SilaFatoraOrderPathChangeOutcome.Changed
                    ' Uses the status the service reports as replaced, which can differ from the
                    ' one shown in the confirmation.
                    Dim previousChangeCaption = "لم يتم تحديد مسار الطلب"
                    If changeResult.PreviousStatus.HasValue Then
                        previousChangeCaption =
                            VelratoFatoraOrderPathService.GetStatusCaption(changeResult.PreviousStatus.Value)
                    End If

                    Dim historyDetail = "تغيير مسار الطلب للفاتورة رقم: [ " & invoiceId &
                        " ] من [ " & previousChangeCaption & " ] إلى [ " & requestedCaption & " ]"
                    ' Only a real change is written to the user history.
                    SetUserHistory(Me.DocumentType_Sheet, invoiceId, "تغيير مسار الطلب", historyDetail)
                Case SilaFatoraOrderPathChangeOutcome.StateConflict
                    DevExpress.XtraEditors.XtraMessageBox.Show(
                        "تم تغيير مسار الطلب من مستخدم آخر. تم تحديث البيانات؛ راجع الحالة ثم اختر المرحلة مرة أخرى.", "مسار الطلب",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case SilaFatoraOrderPathChangeOutcome.PermissionDenied
                    DevExpress.XtraEditors.XtraMessageBox.Show("ليس لديك صلاحية تعديل الفاتورة", "مسار الطلب",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case SilaFatoraOrderPathChangeOutcome.DeletedDocument
                    DevExpress.XtraEditors.XtraMessageBox.Show(
                        "الفاتورة محذوفة، ويمكن عرض أرشيف المسار فقط", "مسار الطلب",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' NoChange shows no message; the refresh below displays the unchanged state.
                Case SilaFatoraOrderPathChangeOutcome.NoChange
                Case Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("تعذر تغيير مسار الطلب", "مسار الطلب",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Select
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر تغيير مسار الطلب.", ex, "FrmFatora.OrderPathCombo_SelectedIndexChanged", Me,
                "تعذر تغيير مسار الطلب." & Environment.NewLine & ex.Message, MessageBoxIcon.Error, "")
        End Try

        ' Runs after every write attempt, including conflicts and errors, so the combo shows what
        ' is stored rather than the user's pick.
        Await Me.RefreshOrderPathSafelyAsync()
    End Sub

    Private Async Sub BtnOrderPathHistory_Click(sender As Object, e As EventArgs) _
        Handles BtnOrderPathHistory.Click

        ' Reloads first so the dialog shows current history rather than the snapshot from the last
        ' refresh.
        Await Me.RefreshOrderPathSafelyAsync()
        If Me.IsDisposed OrElse Me.Disposing Then Return

        ' A failed refresh leaves no snapshot, which is reported the same way as having no
        ' history.
        If Me._orderPathSnapshot Is Nothing OrElse Me._orderPathSnapshot.History.Count = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا توجد تغييرات مسجلة في مسار الطلب", "مسار الطلب",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Using disposes the modal dialog once it closes.
        Using FrmHistory As New FrmFatoraOrderPathHistory(Me._orderPathSnapshot.History)
            FrmHistory.ShowDialog(Me)
        End Using
    End Sub

    Private Async Sub RunQueuedOrderWorkflowRefresh()
        ' The flag is cleared before the refresh so that a request arriving during it can queue
        ' another run.
        Me._orderWfRefreshQueued = False
        Await RefreshOrderWorkflowStripAsync()
    End Sub
End Class
