' Opens a manufacturing revision of the saved invoice in a second instance of this form. If a
' revision already exists it is read; otherwise one is created after the user confirms.
' OpenManufacturingRevisionAsync records the context (connection string, invoice, sheet, user) in
' shared fields before and after the slow calls, and rechecks that context after every await.
' CompleteManufacturingRevisionPresentationAsync waits until the child window has loaded its
' header, products and totals. Only then does it mark the revision as published and clear the
' pending result, so a retry after a failure reuses the stored identity instead of creating a new
' revision.
Imports System.Threading.Tasks
Imports ZaldaTor.Core
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function OpenManufacturingRevisionAsync() As Task
        ' A pending correction effect must be resolved first, because it shares the same button.
        If Not String.IsNullOrEmpty(_manufacturingEffectPendingRevision) Then
            Throw New InvalidOperationException("تحقق من نتيجة التصحيح المعلقة بالزر نفسه قبل إنشاء مراجعة جديدة.")
        End If
        ' Returns silently while a snapshot or batch read is incomplete or failed, the batch UI is
        ' changing, a header is being created, an item entry is unsaved, or Del is non-zero.
        If Not ManufacturingBatchSnapshotReady OrElse _manufacturingBatchUiMutating OrElse
           _manufacturingBatchHeaderCreating OrElse _manufacturingBatchReadPending OrElse _
           _manufacturingBatchReadFailed OrElse HasPendingItemEntry() OrElse OBJ.ToDec(Del.Text, Nothing) <> 0 Then Return

        Dim connection As String = OBJ.SQLconn.ConnectionString
        Dim invoice As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim sheet As Long = CLng(DocumentType_Sheet)
        Dim actor As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If Not ManufacturingRevisionContextCurrent(connection, invoice, sheet, actor) Then Return
        ' A pending or unknown result may only be continued from the same invoice, sheet, user and
        ' connection string (compared ordinally). This keeps a retry from attaching one source's
        ' revision to another.
        If (_manufacturingRevisionPending IsNot Nothing OrElse _manufacturingRevisionUnknown) AndAlso
           (_manufacturingRevisionSource <> invoice OrElse _manufacturingRevisionSheet <> sheet OrElse
            _manufacturingRevisionActor <> actor OrElse Not String.Equals(connection, _manufacturingRevisionConnection, StringComparison.Ordinal)) Then
            Throw New InvalidOperationException("توجد نتيجة مراجعة مرتبطة بسياق سابق؛ أعد فتح مصدرها من الشركة والمستخدم نفسيهما قبل متابعتها.")
        End If

        ' Reading first means a revision that already exists is reopened and never created a
        ' second time.
        Dim result As SilaManufacturingRevisionResult = Await Task.Run(Function() _
            SilaInvoiceDocumentPostingService.ReadManufacturingRevision(connection, invoice, sheet))
        If Not ManufacturingRevisionContextCurrent(connection, invoice, sheet, actor) Then Return
        ' If the earlier create had an unknown outcome and the read still finds nothing, this
        ' throws rather than sending another create, which could duplicate the revision.
        If result Is Nothing AndAlso _manufacturingRevisionUnknown Then
            Throw New InvalidOperationException("لم يُثبت فتح المراجعة بعد؛ لم يُرسل طلب إنشاء آخر. أعد قراءة المصدر للتحقق من النتيجة.")
        End If
        If result Is Nothing AndAlso _manufacturingRevisionPending IsNot Nothing Then
            Throw New InvalidOperationException("تعذر إثبات المراجعة المحفوظة؛ لم تُنشأ نسخة أخرى.")
        End If

        If result Is Nothing Then
            ' A revision is created only when the document has effective history and the user
            ' answers Yes; a document without history returns here.
            If Not _manufacturingBatchDocument.HasEffectiveHistory OrElse
               XtraMessageBox.Show(Me,
                    "سيُسحب الأثر الحالي وتُنشأ مراجعة مستقلة من كامل البيانات المحفوظة في عملية واحدة. " &
                    "يبقى الأصل وتاريخه دون تعديل، ولا تُنسخ التعديلات غير المحفوظة في هذه النافذة. هل تريد المتابعة؟",
                    "مراجعة التصنيع", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            ' An empty or whitespace preview stops the operation, as does a context change while
            ' the dialog was open.
            Dim preview As String = ConfirmManufacturingValuationPreview(False, False)
            If String.IsNullOrWhiteSpace(preview) OrElse Not ManufacturingRevisionContextCurrent(connection, invoice, sheet, actor) Then Return

            Dim snapshot As String = ManufacturingBatchSnapshot
            ' Recorded before the create call so that, if its outcome is unknown, the check above
            ' binds any retry to this same context.
            _manufacturingRevisionSource = invoice
            _manufacturingRevisionSheet = sheet
            _manufacturingRevisionActor = actor
            _manufacturingRevisionConnection = connection
            Try
                result = Await Task.Run(Function() SilaInvoiceDocumentPostingService.BeginManufacturingRevision(connection, invoice, sheet, snapshot, preview))
            Catch ex As SilaManufacturingRevisionUnknownException
                ' Marks the outcome as unknown so the next attempt only reads and does not create.
                _manufacturingRevisionUnknown = True
                Throw New InvalidOperationException(
                    "تعذر تأكيد إنشاء المراجعة. لم تتغير هوية المصدر في الشاشة؛ استخدم فتح المراجعة للتحقق دون تكرار الإنشاء.", ex)
            End Try
        End If

        ' The result stays pending until the child window confirms a complete load.
        _manufacturingRevisionPending = result
        _manufacturingRevisionUnknown = False
        _manufacturingRevisionSource = invoice
        _manufacturingRevisionSheet = sheet
        _manufacturingRevisionActor = actor
        _manufacturingRevisionConnection = connection
        If Not ManufacturingRevisionContextCurrent(connection, invoice, sheet, actor) Then Return
        ' The sheet range check protects the CInt conversion used when the child form is built.
        If result Is Nothing OrElse result.ChildFatoraID <= 0 OrElse _
           result.SheetID <> sheet OrElse sheet > Int32.MaxValue Then
            Throw New InvalidOperationException("هوية المراجعة المحفوظة غير مكتملة؛ لم يُرسل إنشاء آخر.")
        End If

        ' An open child of form type 14 showing this sheet and revision ID is reused rather than
        ' duplicated.
        If _manufacturingRevisionChild IsNot Nothing AndAlso Not _manufacturingRevisionChild.IsDisposed Then
            If _manufacturingRevisionChild.FormType_Number = 14 AndAlso
               CLng(_manufacturingRevisionChild.DocumentType_Sheet) = sheet AndAlso
               CLng(OBJ.ToDec(_manufacturingRevisionChild.FatoraID.Text, Nothing)) = result.ChildFatoraID Then
                _manufacturingRevisionChild.Activate()
                _manufacturingRevisionChild.BringToFront()
                ' If the child was never published, it is reloaded and verified again. Unsaved
                ' edits block the reload so they are not overwritten.
                If _manufacturingRevisionPublishedChild <> result.ChildFatoraID Then
                    If _manufacturingRevisionChild.is_Dirty Then
                        Throw New InvalidOperationException("المراجعة مفتوحة وبها تعديلات غير محفوظة؛ احفظها أو ألغها صراحة قبل إعادة تحميلها.")
                    End If
                    _manufacturingRevisionChild.FatoraID_KeyDown(Nothing, Nothing)
                    Await CompleteManufacturingRevisionPresentationAsync(_manufacturingRevisionChild, connection, invoice, sheet, actor, result)
                Else
                    _manufacturingRevisionPending = Nothing
                End If
                Return
            End If
            ' The child shows something else. A published child is only detached and left open. An
            ' empty, clean child is disposed. Any other child is kept, and the operation fails.
            If _manufacturingRevisionPublishedChild > 0 Then
                _manufacturingRevisionChild = Nothing
                _manufacturingRevisionPublishedChild = 0
            ElseIf OBJ.ToDec(_manufacturingRevisionChild.FatoraID.Text, Nothing) = 0 AndAlso Not _manufacturingRevisionChild.is_Dirty Then
                _manufacturingRevisionChild.Dispose()
                _manufacturingRevisionChild = Nothing
            Else
                Throw New InvalidOperationException(
                    "تغير المستند في نافذة المراجعة؛ لم تُستبدل تعديلات النافذة. أغلقها بعد حفظها أو إلغائها ثم افتح المراجعة نفسها.")
            End If
        End If
        Dim child As New FrmFatora With {
            .FormType_Number = 14,
            .DocumentType_Sheet = CInt(sheet),
            .SelectedFatoraID = result.ChildFatoraID
        }
        ' The published ID is reset here and set again only after presentation succeeds.
        _manufacturingRevisionPublishedChild = 0
        _manufacturingRevisionChild = child
        Try
            VelratoFormPlacement.CenterOnOwner(child, Me, False)
            child.Show(Me)
            Await CompleteManufacturingRevisionPresentationAsync(child, connection, invoice, sheet, actor, result)
        Catch
            ' A child that is still alive stays referenced, so a retry can reuse it through the
            ' check above.
            If child.IsDisposed Then _manufacturingRevisionChild = Nothing
            Throw
        End Try
    End Function

    Private Async Function CompleteManufacturingRevisionPresentationAsync(child As FrmFatora,
        connection As String, invoice As Long, sheet As Long,
        actor As Long, known As SilaManufacturingRevisionResult) As Task
        If Not Await child.WaitForInvoiceInitialLoadAsync() Then
            Throw New InvalidOperationException("لم يكتمل تحميل نافذة المراجعة؛ هويتها محفوظة ولن تتكرر.")
        End If
        ' Waits for the product grid of the new revision ID to settle before reading the batch
        ' state.
        If Not Await child.SettleProductPresentationAsync(connection, known.ChildFatoraID, sheet) Then
            Throw New InvalidOperationException("لم يكتمل عرض شبكة المراجعة؛ هويتها محفوظة ولن تتكرر.")
        End If
        Await child.RefreshManufacturingBatchReadAsync(connection, known.ChildFatoraID, sheet, False)
        ' If the context changed, this returns without publishing, and the pending result remains
        ' for a later retry.
        If Not ManufacturingRevisionContextCurrent(connection, invoice, sheet, actor) Then Return
        Dim readState As FatoraGridReadState = child.PendingFatoraGridRead
        ' The current grid read must have applied totals, reported no failure, and produced a
        ' ready batch snapshot.
        If Not child.IsCurrentFatoraGridRead(readState) OrElse Not readState.TotalsApplied OrElse
           readState.FailureReported OrElse Not child.ManufacturingBatchSnapshotReady Then
            Throw New InvalidOperationException("لم يكتمل تحميل الرأس والمنتجات والإجماليات للمراجعة؛ افتح المراجعة نفسها لإكمال القراءة.")
        End If
        ' Publishing here lets a later call simply reactivate this child instead of reloading it.
        _manufacturingRevisionPublishedChild = known.ChildFatoraID
        _manufacturingRevisionPending = Nothing
        child.Activate()
    End Function

End Class
