' Applies or reverses a manufacturing correction with its own effective date for the revision
' shown on the form, running each service call on a background task. After each await it checks
' again that the form still shows the same revision, sheet, user and connection. Form fields keep
' a pending-result state, so a save whose outcome is unknown, or known but not yet displayed, is
' checked on the next call instead of being posted again. The normal path runs through guards, an
' optional draft commit, a preview, user confirmation, book choice, the save, a refresh, and
' clearing the pending state.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.Drawing
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' approved True applies the correction and False reverses it. The method exits silently when
    ''' there is no connection or while the batch UI is being changed or a header is being created.
    ''' </summary>
    Private Async Function ApplyManufacturingEffectAsync(ByVal approved As Boolean) As Task
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse _manufacturingBatchUiMutating OrElse _manufacturingBatchHeaderCreating Then Exit Function

        Dim Conn As String = OBJ.SQLconn.ConnectionString
        ' The revision number is read from FatoraID.Text through OBJ.ToDec and then converted to
        ' Long. It is the key passed to every service call below.
        Dim SourceRevision As Long = CLng(OBJ.ToDec(FatoraID.Text))
        Dim SourceSheet As Long = CLng(DocumentType_Sheet)
        Dim ExpectedActor As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()

        ' A nonzero Del.Text value, or a context that no longer matches, ends the call before
        ' anything is read or saved.
        If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) OrElse OBJ.ToDec(Del.Text) <> 0 Then Exit Function
        ' A non-empty pending revision means an earlier save threw with a revision attached or
        ' saved without finishing its display. This branch only checks that result and never sends
        ' a new save.
        If Not String.IsNullOrEmpty(_manufacturingEffectPendingRevision) Then
            ' The pending result is tied to the exact source, sheet, user and connection string,
            ' compared ordinally. Any mismatch throws so the result is never confirmed under a
            ' different context.
            If SourceRevision <> _manufacturingEffectPendingSource OrElse SourceSheet <> _manufacturingEffectPendingSheet OrElse ExpectedActor <> _manufacturingEffectPendingActor OrElse Not String.Equals(Conn, _manufacturingEffectPendingConnection, StringComparison.Ordinal) Then Throw New InvalidOperationException("توجد نتيجة تصحيح معلقة في سياق سابق؛ أعد فتح مصدرها للتحقق منها أولاً.")
            If _manufacturingEffectPendingKnown Then
                Dim knownResult As VelratoInvoicePostingResult = _manufacturingEffectPendingResult
                If knownResult Is Nothing Then Throw New InvalidOperationException("لم تُثبت هوية النتيجة المعروفة؛ لم يُرسل حفظ آخر.")
                ' When the result object is already held, it is re-read from the server against
                ' that object. A Nothing reply throws and leaves the pending state as it was.
                Dim verifiedResult As VelratoInvoicePostingResult = Await Task.Run(Function() SilaInvoiceDocumentPostingService.ReadManufacturingCorrectionPublication(Conn, SourceRevision, SourceSheet, knownResult))
                If verifiedResult Is Nothing Then Throw New InvalidOperationException("تعذر التحقق من النتيجة المحفوظة؛ لم يُرسل حفظ آخر.")
            Else
                ' When the outcome was unknown, the result is looked up by the book, revision and
                ' approved flag recorded before the save. Once found it is stored as known, so a
                ' later retry takes the re-read path instead.
                Dim postResult As VelratoInvoicePostingResult = Await Task.Run(Function() SilaInvoiceDocumentPostingService.ReadManufacturingCorrectionResult(Conn, SourceRevision, SourceSheet, _manufacturingEffectPendingBook, _manufacturingEffectPendingRevision, _manufacturingEffectPendingApproved))
                If postResult Is Nothing Then Throw New InvalidOperationException("لم تُثبت نتيجة الطلب بعد؛ لم يُرسل تصحيح آخر. راجع النتيجة المحفوظة قبل أي إجراء مالي جديد.")
                _manufacturingEffectPendingKnown = True
                _manufacturingEffectPendingResult = postResult
            End If
            If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) Then Exit Function
            Await RefreshManufacturingBatchReadAsync(Conn, SourceRevision, SourceSheet, False)
            ' If the refresh does not leave a ready snapshot, the pending fields stay set.
            ' Pressing the same button then repeats this check without saving again.
            If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) OrElse Not ManufacturingBatchSnapshotReady Then Throw New InvalidOperationException("النتيجة محفوظة ولم يكتمل عرض المصدر؛ استخدم الزر نفسه لإعادة القراءة دون حفظ جديد.")
            ' Pending state is cleared only after the result is checked and the source is shown
            ' again.
            _manufacturingEffectPendingRevision = Nothing
            _manufacturingEffectPendingKnown = False
            _manufacturingEffectPendingResult = Nothing
            XtraMessageBox.Show(Me, "تم التحقق من التصحيح المحفوظ دون إنشاء أثر جديد.", "تصحيح التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        If Not ManufacturingBatchSnapshotReady OrElse HasPendingItemEntry() Then Exit Function
        If _manufacturingBatchDocument.HasNewerRevision Then Throw New InvalidOperationException("توجد مراجعة أحدث؛ افتح المراجعة لتعديلها أو اعتمادها مع بقاء هذا الأصل محفوظاً.")
        ' Approving a document with no effective history first commits the draft atomically and
        ' reloads the approval draft state. If it has history and unsaved edits or expense edits,
        ' the call throws instead of overwriting the original.
        If approved AndAlso Not _manufacturingBatchDocument.HasEffectiveHistory Then
            If Not CommitInvoiceDocumentAtomic(1, True, Nothing, Nothing) Then Exit Function
            ReloadManufacturingApprovalDraftState()
        ElseIf approved AndAlso (is_Dirty OrElse HasPendingInvoiceExpenseEdits) Then
            Throw New InvalidOperationException("توجد تعديلات غير محفوظة على المصدر التاريخي. افتح مراجعة جديدة بدلاً من استبدال الأصل.")
        End If
        If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) Then Exit Function
        Dim preview As VelratoInventoryValuationPreview = Await Task.Run(Function() SilaInvoiceDocumentPostingService.PreviewManufacturingCorrection(Conn, SourceRevision, SourceSheet, approved))
        If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) Then Exit Function
        ' When the preview is not limited to an effective-date plan, the user is sent to the
        ' normal approval button and nothing is saved.
        If Not preview.EffectivePlanOnly Then
            XtraMessageBox.Show(Me, "هذه المذكرة لا تحتاج تصحيحاً بتاريخ نفاذ مستقل؛ استخدم زر الاعتماد الأصلي للمذكرة.", "التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If
        ' An empty or blank decision id means the user did not confirm the preview.
        Dim decisionId As String = ConfirmManufacturingValuationPreview(approved, True)
        If String.IsNullOrWhiteSpace(decisionId) Then Exit Function

        Dim books As DataTable = Await Task.Run(Function() SilaInvoiceDocumentPostingService.ManufacturingCorrectionBooks(Conn, SourceRevision, SourceSheet, approved))
        If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) Then Exit Function
        ' The service returns only books the user may use. Zero rows throws, one row is used
        ' directly, and several rows are offered in FrmSearch.
        If books.Rows.Count = 0 Then Throw New UnauthorizedAccessException("لا يوجد دفتر حركة مخزون وقيد متاح لهذا التصحيح ضمن صلاحياتك ومخازن المصدر.")
        Dim bookNo As Long
        If books.Rows.Count = 1 Then
            bookNo = CLng(books.Rows(0)("SheetID"))
        Else
            Dim dt As New DataTable()
            dt.Columns.Add("no", GetType(Long))
            dt.Columns.Add("name", GetType(String))
            For Each r As DataRow In books.Rows : dt.Rows.Add(CLng(r("SheetID")), Convert.ToString(r("SheetName"), CultureInfo.CurrentCulture)) : Next
            Using search As New FrmSearch With {.Text = "اختر دفتر تصحيح التصنيع", .DT = dt}
                search.ShowDialog(Me)
                bookNo = search.ReturnedNo
            End Using
            ' The chosen number must be one of the offered SheetID values. For example, with books
            ' 4 and 9, a returned 0 or 7 ends the call.
            If bookNo <= 0 OrElse Not books.Rows.Cast(Of DataRow)().Any(Function(r) CLng(r("SheetID")) = bookNo) Then Exit Function
        End If
        If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) Then Exit Function

        ' The snapshot is taken before the save and sent along with it, so the server can compare
        ' it with the current source.
        Dim sourceSnapshot As String = ManufacturingBatchSnapshot
        ' The context is recorded before the save, but the pending revision is set only from a
        ' thrown revision or an effective result. A failure that carries no revision leaves the
        ' next call on the normal path.
        _manufacturingEffectPendingSource = SourceRevision
        _manufacturingEffectPendingSheet = SourceSheet
        _manufacturingEffectPendingBook = bookNo
        _manufacturingEffectPendingActor = ExpectedActor
        _manufacturingEffectPendingApproved = approved
        _manufacturingEffectPendingConnection = Conn

        Dim result As VelratoInvoicePostingResult
        Try
            Dim reviewRecipient = _manufacturingReviewRecipient
            result = Await Task.Run(Function() SilaInvoiceDocumentPostingService.SaveManufacturingCorrection(Conn, SourceRevision, SourceSheet, bookNo, approved, sourceSnapshot, decisionId, reviewRecipient))
        Catch ex As VelratoManufacturingEffectiveCommitUnknownException
            _manufacturingEffectPendingRevision = ex.Revision
            Throw
        Catch ex As VelratoManufacturingEffectiveKnownResultException
            _manufacturingEffectPendingRevision = ex.Revision
            Throw
        End Try
        ' A result that is not an effective correction never sets a pending revision.
        If result.EffectiveCorrection Then
            _manufacturingEffectPendingRevision = result.EffectiveRevision
            _manufacturingEffectPendingKnown = True
            _manufacturingEffectPendingResult = result
        End If
        ' Exiting here keeps the pending state, so the next press checks the saved result.
        If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) Then Exit Function

        ' Any failure while displaying the saved result is wrapped, and the pending state is kept,
        ' so a retry checks the same result rather than creating a new one.
        Try
            UpdateInvoiceDocumentSnapshot(result.DocumentSnapshot, Conn, SourceRevision, SourceSheet)
            Await RefreshManufacturingBatchReadAsync(Conn, SourceRevision, SourceSheet, False)
            If Not ManufacturingRevisionContextCurrent(Conn, SourceRevision, SourceSheet, ExpectedActor) OrElse Not ManufacturingBatchSnapshotReady Then Exit Function
            _manufacturingEffectPendingRevision = Nothing
            _manufacturingEffectPendingKnown = False
            _manufacturingEffectPendingResult = Nothing
            ' The valuation hint is shown only when the result does not need review.
            If Not result.NeedsReview Then ShowManufacturingValuationHint()

            If result.NeedsReview Then XtraMessageBox.Show(Me, "المسودة كاملة ولم تُعتمد؛ سُجل طلب مراجعة واحد للمحاسب المختار.", "تحتاج مراجعة", MessageBoxButtons.OK, MessageBoxIcon.Information) Else XtraMessageBox.Show(Me, If(approved, "حُفظ تصحيح التصنيع وحركاته وقيوده. بقي الأصل وتاريخ الجرد المحفوظ دون تعديل.", "حُفظ عكس أثر التصنيع في حركات وقيود مستقلة. بقي المصدر وتاريخه محفوظين."), "تصحيح التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Throw New InvalidOperationException("النتيجة المالية محفوظة؛ تعذر إكمال عرضها. استخدم زر التصحيح للتحقق من النتيجة نفسها دون إعادة إنشائها.", ex)
        End Try
    End Function

End Class
