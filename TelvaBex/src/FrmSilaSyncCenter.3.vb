' Runs the batch approval flow for queued web requests, colours the request and awaiting-approval
' grids by state, copies a request's error text for support, opens a request's details editor, and
' opens a row's underlying document in its own form. BatchQuestion builds a confirmation text from
' each row's ReviewJson remarks. AskBatch shows that text, ApproveOne approves one request at a
' time, and BatchResultLine reports how many were approved. AskBatch and ApproveOne use
' TestAskBatch and TestApproveRequest whenever those are set, so both the dialog and the server
' call can be replaced. OpenDocumentButton_Click relies on DocumentTarget to choose a form family
' and to check the row's sheet and document numbers.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports SilaCloudSupportConnector

Partial Public Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    ''' <summary>سؤال تأكيد متعدّد للعمليات المجدولة: عدد الوثائق + الملاحظات التي تُقبل.</summary>
    Friend Shared Function BatchQuestion(targets As List(Of DataRow)) As String
        ' The question always starts with the phrase for the number of documents. The remarks
        ' section is added only when at least one row carries batch remarks.
        Dim q As String = "سيُعتمد " & DocumentsPhrase(targets.Count) & "."

        ' Counts rows, not codes, for each remark label. Because of the Distinct below, a row
        ' holding two codes with the same label counts once: row A with two X codes and row B with
        ' one X code give counts(X) = 2.
        Dim counts As New Dictionary(Of String, Integer)()
        Dim withRemarks As Integer = 0
        For Each row In targets
            ' Only codes that IsBatchRemark accepts are considered, so other review codes never
            ' change the question.
            Dim batchCodes = SilaWebSyncCenterService.ReviewCodes(SilaWebSyncCenterService.TextOf(row, "ReviewJson")) _
                .Where(Function(code) SilaWebSyncCenterService.IsBatchRemark(code)).ToList()
            If batchCodes.Count = 0 Then Continue For
            withRemarks += 1
            For Each lbl In batchCodes.Select(Function(code) SilaWebSyncCenterService.BatchRemarkLabel(code)).Distinct()
                counts(lbl) = If(counts.ContainsKey(lbl), counts(lbl) + 1, 1)
            Next
        Next

        ' When no row has batch remarks, the question is just the document count and a request to
        ' continue.
        If withRemarks = 0 Then Return q & " هل تريد المتابعة؟"

        ' Sorting by row count puts the most common labels into the four that are shown.
        Dim labels = counts.OrderByDescending(Function(p) p.Value).ToList()
        ' For a single document, labels are listed by name only, without counts. Up to four are
        ' shown, and an "and others" word is added when there are more. The singular or plural
        ' wording follows the number of labels.
        If targets.Count = 1 Then
            Dim names = labels.Take(4).Select(Function(p) p.Key).ToList()
            If labels.Count > 4 Then names.Add("وغيرها")
            Return q & vbCrLf & "فيه " & If(labels.Count = 1, "ملاحظة تُقبل", "ملاحظات تُقبل") & " باعتماده: " & String.Join("، ", names) & "." & vbCrLf & "هل تريد اعتماده؟"
        End If

        ' For several documents, each label carries its row count. Labels past the fourth are
        ' summed into one "others" entry, so counts 5, 4, 3, 2, 1, 1 show four labels and then
        ' others (2).
        Dim items = labels.Take(4).Select(Function(p) p.Key & " (" & p.Value.ToString() & ")").ToList()
        If labels.Count > 4 Then items.Add("وغيرها (" & labels.Skip(4).Sum(Function(p) p.Value).ToString() & ")")
        ' Uses the singular sentence when exactly one row has remarks; otherwise the sentence
        ' states how many rows have them.
        q &= vbCrLf & "في " & If(withRemarks = 1, "واحد منها ملاحظة تُقبل باعتماده", withRemarks.ToString() & " منها ملاحظات تُقبل باعتمادها") & ": " & String.Join("، ", items) & "."
        Return q & vbCrLf & "هل تريد اعتمادها كلها؟"
    End Function

    Private Function AskBatch(question As String) As Boolean
        If TestAskBatch IsNot Nothing Then Return TestAskBatch(question)
        ' Offers continue and back buttons with a warning icon, and the dialog's Boolean is
        ' returned unchanged.
        Return VelratoOfflineDialogs.AskOne(Me, "اعتماد المستندات", question, "متابعة", "رجوع", True, VelratoOfflineDialogs.DialogIcon.Warning)
    End Function

    Private Function ApproveOne(connection As String, actor As Long, id As Guid) As SilaWebRequests.SilaWebBatchApproveResult
        ' When the test hook is set, no server call is made.
        If TestApproveRequest IsNot Nothing Then Return TestApproveRequest(connection, actor, id)
        Return SilaWebRequests.ApproveAwaitingRequest(connection, actor, id)
    End Function

    ''' <summary>سطر نتيجة الاعتماد مكتوب للمتمرّن، والمتبقّي صريحاً مع إحالة لا مع سبب مطموس.</summary>
    Friend Shared Function BatchResultLine(approved As Integer, total As Integer) As String
        ' The remaining count is total minus approved. Nothing is added when it is zero or
        ' negative. The values 1, 2 and above get the singular, dual and plural Arabic sentences:
        ' approved 3 of 5 leaves 2, so the dual sentence is used.
        Dim line = "اعتُمد " & approved.ToString() & " من " & total.ToString() & "."
        Dim remaining = total - approved
        If remaining = 1 Then line &= " بقي واحد في القائمة وسببه في عمود أسباب المراجعة."
        If remaining = 2 Then line &= " بقي 2 في القائمة وسبب كل منهما في عمود أسباب المراجعة."
        If remaining > 2 Then line &= " بقي " & remaining.ToString() & " في القائمة وسبب كل منها في عمود أسباب المراجعة."
        Return line
    End Function

    ''' <summary>تلوين واضح لحالات الطوابير بدل الشريطة العمياء وحدها.</summary>
    Private Sub RequestRow_Style(sender As Object, e As RowStyleEventArgs) Handles RequestsView.RowStyle, AwaitingView.RowStyle
        Dim view = TryCast(sender, GridView)
        ' Negative handles are grid group or special rows that have no DataRow, so they keep their
        ' default look.
        If view Is Nothing OrElse e.RowHandle < 0 Then Return
        ' "failed" gets a danger tint at 0.16, "pending" a warning tint at 0.16, and
        ' "awaiting_approval" a lighter warning tint at 0.08. Any other state returns before
        ' ApplySemanticAppearance, so its appearance is left untouched.
        Select Case SilaWebSyncCenterService.TextOf(view.GetDataRow(e.RowHandle), "State")
            Case "failed"
                e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.DangerColor, 0.16F)
            Case "pending", "awaiting_approval"
                e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.WarningColor, If(SilaWebSyncCenterService.TextOf(view.GetDataRow(e.RowHandle), "State") = "pending", 0.16F, 0.08F))
            Case Else
                Return
        End Select
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    Private Sub OpenDetails(id As Guid, editMode As Boolean)
        ' An empty id or a missing service opens nothing.
        If id = Guid.Empty OrElse _service Is Nothing Then Return
        ' Edit mode is granted only when the user can also manage. Using disposes the editor once
        ' its modal dialog closes.
        Using editor As New FrmSilaSyncRequestEditor(_service, id, editMode AndAlso _canManage)
            ' A new request id is expected only when the editor re-sent the request. The id is
            ' stored in PreselectRequestID, and _preselectDone is cleared so that preselection can
            ' run again for it.
            If editor.ShowDialog(Me) = DialogResult.OK AndAlso editor.NewRequestID <> Guid.Empty Then
                StatusLabel.Text = "أُرسل طلب جديد باسم مستخدم الويب نفسه؛ الأصل صار «ملغى (أُعيد)»."
                PreselectRequestID = editor.NewRequestID
                _preselectDone = False
            End If
        End Using
    End Sub

    ''' <summary>نسخ نص الخطأ للدعم بلا محتوى المستند؛ عمل الدعم هو إعادة الطلب لا الاطلاع على الحمولة.</summary>
    Private Sub CopyButton_Click(sender As Object, e As EventArgs) Handles CopyButton.Click
        ' RowId yields Guid.Empty when there is no usable focused row, and the click then does
        ' nothing.
        Dim id = RowId(FocusedRow())
        If id = Guid.Empty Then Return
        Try
            ' A failure in CopyForSupport or on the clipboard is caught and shown in the status
            ' label instead of being raised.
            Clipboard.SetText(_service.CopyForSupport(id))
            StatusLabel.Text = "نُسخ نص الخطأ للدعم (بلا محتوى المستند). الصقه في رسالة الدعم."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSilaSyncCenter.CopyButton_Click", "تعذر النسخ: " & ex.Message)
        End Try
    End Sub

    Private Sub FrmSilaSyncCenter_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only a plain Escape closes the form, and only when VelratoEscClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            ' Marking the key handled stops any other handler from acting on this Escape.
            e.Handled = True
            Close()
        End If
    End Sub

    ''' <summary>
    ''' هدف فتح المستند في نموذجه الحقيقي: هل الصف وثيقة ما زالت قائمة (منشورة أو
    ''' معلّقة) وماذا تكون. العائلة تحدد النموذج الواجب فتحه؛ الرقمان يعيّنان الوثيقة.
    ''' </summary>
    Private Shared Function DocumentTarget(row As DataRow) As DocTarget
        ' Stock count submissions qualify only while the request state is awaiting_approval. Every
        ' other kind needs a DocumentState of posted or waiting.
        Dim docState = SilaWebSyncCenterService.TextOf(row, "DocumentState")
        Dim kind = SilaWebSyncCenterService.TextOf(row, "Kind")
        If kind = "stock.count.submit" Then
            If SilaWebSyncCenterService.TextOf(row, "State") <> "awaiting_approval" Then Return Nothing
        ElseIf docState <> "posted" AndAlso docState <> "waiting" Then
            Return Nothing
        End If
        Dim family As String
        ' Any kind not listed returns Nothing, so the open-document button does nothing for it.
        Select Case kind
            Case "sale.invoice", "sale.return", "purchase.invoice", "purchase.return", "sale.quotation",
                 "sale.supplyorder", "purchase.quotation", "purchase.order", "stock.transfer", "stock.issue",
                 "stock.receipt", "stock.opening", "invoice.update", "invoice.delete", "invoice.approve"
                family = "invoice"
            Case "receipt.collection", "receipt.payment", "receipt.transfer", "receipt.update", "receipt.delete"
                family = "receipt"
            Case "currency.purchase", "currency.sale"
                family = "currency"
            Case "financialtxn.entry", "financialtxn.update", "financialtxn.approve"
                family = "voucher"
            Case "stock.count.submit"
                Dim sheet As Integer = 0
                Dim document As Integer = 0
                ' A failed TryParse leaves the value at 0, which the positive check below rejects.
                Integer.TryParse(SilaWebSyncCenterService.TextOf(row, "SheetID"), sheet)
                Integer.TryParse(SilaWebSyncCenterService.TextOf(row, "DocumentID"), document)
                If sheet <= 0 OrElse document <= 0 Then Return Nothing
                ' Count submissions return early as countmemo, after the same positive-number
                ' check used by the other families.
                Return New DocTarget() With {.Family = "countmemo", .SheetID = sheet, .DocumentID = document}
            Case "journal.entry", "journal.update", "journal.delete", "journal.post",
                 "settlement.cash", "settlement.card", "marble.dailywage"
                family = "journal"
            Case Else
                Return Nothing
        End Select
        Dim sheetID As Integer = 0
        Dim documentID As Integer = 0
        Integer.TryParse(SilaWebSyncCenterService.TextOf(row, "SheetID"), sheetID)
        Integer.TryParse(SilaWebSyncCenterService.TextOf(row, "DocumentID"), documentID)
        If sheetID <= 0 OrElse documentID <= 0 Then Return Nothing
        Return New DocTarget() With {.Family = family, .SheetID = sheetID, .DocumentID = documentID}
    End Function

    Private Sub OpenDocumentButton_Click(sender As Object, e As EventArgs) Handles OpenDocumentButton.Click
        ' A row with no valid target leaves the click without effect.
        Dim target = DocumentTarget(FocusedRow())
        If target Is Nothing Then Return
        Try
            Select Case target.Family
                Case "invoice"
                    ' Every family's form is created non-modal and owned by this form. It is
                    ' centred on the owner, its minimize box is disabled, and it is given the
                    ' sheet and document numbers.
                    Dim form As New FrmFatora() With {.DocumentType_Sheet = target.SheetID, .SelectedFatoraID = target.DocumentID, .MinimizeBox = False}
                    VelratoFormPlacement.CenterOnOwner(form, Me, False)
                    form.Show(Me)
                Case "receipt"
                    Dim form As New FrmEsal() With {.DocumentType_Sheet = target.SheetID, .SelectedEsalID = target.DocumentID, .MinimizeBox = False}
                    VelratoFormPlacement.CenterOnOwner(form, Me, False)
                    form.Show(Me)
                Case "currency"
                    Dim form As New FrmCurrencyEsal() With {.DocumentType_Sheet = target.SheetID, .SelectedEsalID = target.DocumentID, .MinimizeBox = False}
                    VelratoFormPlacement.CenterOnOwner(form, Me, False)
                    form.Show(Me)
                Case "voucher"
                    Dim form As New FrmFinancialVoucher() With {.DocumentType_Sheet = target.SheetID, .SelectedFinancialTxnID = target.DocumentID, .MinimizeBox = False}
                    VelratoFormPlacement.CenterOnOwner(form, Me, False)
                    form.Show(Me)
                Case "countmemo"
                    ' The count memo form takes a store id rather than a document id. StoreID is
                    ' read from TblItemJardMemo by matching JardSessionID to DocumentID, and
                    ' ISNULL turns a missing store into 0.
                    Dim storeID As Long = CLng(OBJ.ToDec(OBJ.GetValue("SELECT ISNULL(StoreID,0) AS StoreID FROM TblItemJardMemo WHERE JardSessionID=" & target.DocumentID.ToString(System.Globalization.CultureInfo.InvariantCulture), "StoreID"), Nothing))
                    Dim form As New FrmItemJardMemo() With {.DocumentType_Sheet = target.SheetID, .InitialStoreID = storeID, .MinimizeBox = False}
                    VelratoFormPlacement.CenterOnOwner(form, Me, False)
                    form.Show(Me)
                Case "journal"
                    Dim form As New FrmQaidMaly() With {.DocumentType_Sheet = target.SheetID, .SelectedQaidMalyID = target.DocumentID, .MinimizeBox = False}
                    VelratoFormPlacement.CenterOnOwner(form, Me, False)
                    form.Show(Me)
            End Select
        Catch ex As Exception
            ' Any failure while building or showing a document form is reported in the
            ' error-details dialog with an exclamation icon.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmSilaSyncCenter.OpenDocumentButton_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose runs even if disposing the components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
