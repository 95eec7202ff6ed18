' Works out the cost effect of approving or unapproving a manufacturing document in the invoice
' form. ConfirmManufacturingValuationPreview builds a valuation preview, off the UI thread unless
' an independent correction is asked for. It then does one of four things: picks a cost reviewer,
' shows the blockers, flags an automatic correction, or returns the preview snapshot for the
' caller to apply. Its outcome is left in shared fields: a reviewer number, an auto-correction
' flag, and a one-line hint that ShowManufacturingValuationHint later shows and clears.
' ShowManufacturingCostEffect shows the same preview on demand as a dialog.
Imports System.Web
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core.SupportEngine
Imports System.Web.UI.WebControls
Imports ZaldaTor.Core.Log
Imports System.Windows.Documents
Imports System.Windows.Forms
Imports System.Numerics
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Data.SqlClient

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' True only while the form is alive and still shows the given connection string, document
    ''' number and sheet, with form type 14, and the given actor is positive and equal to the
    ''' current user. This lets a caller check that values captured earlier still match what the
    ''' form shows now.
    ''' </summary>
    Private Function ManufacturingRevisionContextCurrent(ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long, ByVal actor As Long) As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing _
            AndAlso String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) _
            AndAlso invoice = CLng(OBJ.ToDec(FatoraID.Text)) _
            AndAlso sheet = CLng(DocumentType_Sheet) _
            AndAlso actor > 0 _
            AndAlso actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber() _
            AndAlso CBool(FormType_Number = 14)
    End Function


    ''' <summary>
    ''' Any exception, including one from the preview call, counts as not available instead of being
    ''' shown to the user.
    ''' </summary>
    Private Function ManufacturingAutoCorrectionAvailable() As Boolean
        Try
            If Not SilaManufacturingAutoCorrection.Enabled() Then Return False
            ' Needs a ready batch snapshot whose document has no newer revision saved since.
            If Not ManufacturingBatchSnapshotReady OrElse _manufacturingBatchDocument Is Nothing OrElse _manufacturingBatchDocument.HasNewerRevision Then Return False
            Dim preview = SilaInvoiceDocumentPostingService.PreviewManufacturingCorrection(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet), True)
            ' The preview is taken as if approving. Auto-correction is offered only for an
            ' effective-plan-only preview that is either fully calculated or needs source review.
            Return preview IsNot Nothing AndAlso preview.EffectivePlanOnly AndAlso (preview.EffectiveCalculationComplete OrElse preview.NeedsSourceReview)
        Catch
            Return False
        End Try
    End Function
    Private Sub QueueManufacturingAutoCorrection()
        If IsDisposed OrElse Disposing Then Return
        ' BeginInvoke queues the request on the message loop, so it runs after the current handler
        ' returns instead of re-entering it. It is raised as the same "ApproveEffect" action the
        ' user could request.
        BeginInvoke(CType(Sub() ManufacturingProductActionRequested(Me, New VelratoManufacturingProductActionEventArgs("ApproveEffect", Nothing)), MethodInvoker))
    End Sub

    ''' <summary>
    ''' Connection, invoice, sheet and discount flag are read on the UI thread before the closure is
    ''' handed to the background runner, so the worker touches no controls. When no caption is
    ''' given, it depends on proposedApproved.
    ''' </summary>
    Private Function PreviewManufacturingValuationOffUiThread(ByVal proposedApproved As Boolean, Optional ByVal busyCaption As String = Nothing) As VelratoInventoryValuationPreview
        Dim connection = OBJ.SQLconn.ConnectionString
        Dim invoice = CLng(OBJ.ToDec(FatoraID.Text))
        Dim sheet = CLng(DocumentType_Sheet)
        ' The discount flag is set when the program row's CostAsSarShra value is non-zero.
        Dim withDiscount = OBJ.ToDec(ProgDr("CostAsSarShra")) <> 0
        Return RunPostingOffUiThread(Of VelratoInventoryValuationPreview)(Function() _
            SilaInventoryValuationReplayService.Preview(connection, invoice, sheet, proposedApproved, withDiscount),
            If(busyCaption, If(proposedApproved, "جارٍ الاعتماد…", "جارٍ إلغاء الاعتماد…")))
    End Function
    ''' <summary>
    ''' Returns Nothing when the caller should stop: no reviewer, picker cancelled, blockers shown,
    ''' auto-correction flagged, or the locked-journal question declined. Otherwise it returns the
    ''' snapshot, with "|SilaLockedJournalRewrite" appended if the user accepted rewriting locked
    ''' journals.
    ''' </summary>
    Friend Function ConfirmManufacturingValuationPreview(ByVal proposedApproved As Boolean, Optional ByVal independentCorrection As Boolean = False) As String
        ' Both outputs are reset first so a reviewer or hint from an earlier call cannot carry
        ' into this one.
        _manufacturingReviewRecipient = 0
        _manufacturingValuationHint = ""
        Dim preview = If(independentCorrection, SilaInvoiceDocumentPostingService.PreviewManufacturingCorrection(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet), proposedApproved), PreviewManufacturingValuationOffUiThread(proposedApproved))
        ' The reviewer route applies only when approving a document whose DocumentWait is 1.
        If preview.NeedsSourceReview AndAlso proposedApproved AndAlso OBJ.ToDec(DocumentWait.Text) = 1 Then
            Dim recipients As DataTable = SilaManufacturingReviewService.Recipients(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet))
            If recipients.Rows.Count = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "المسودة محفوظة ولم تُعتمد. لم يوجد مستخدم مخول لعرض هذه المذكرة لتكليفه بمراجعة بيانات الكلفة؛ لم يُرسل طلب مراجعة.", "تحتاج مراجعة محاسب", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Return Nothing
            End If
            Dim assignableDefault = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' The current user is preferred if listed. For example, with recipients 5 and 9 and
            ' current user 9, 9 is chosen without a prompt. A single recipient is taken as is;
            ' otherwise the user picks.
            If recipients.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) Convert.ToInt64(row("no")) = assignableDefault) IsNot Nothing Then
                _manufacturingReviewRecipient = assignableDefault
            ElseIf recipients.Rows.Count = 1 Then
                _manufacturingReviewRecipient = Convert.ToInt64(recipients.Rows(0)("no"))
            Else
                Using picker As New FrmSearch
                    picker.Text = "اختر المحاسب المكلف بمراجعة المذكرة"
                    picker.DT = recipients
                    picker.ShowDialog(Me)
                    ' Closing the picker without a choice (ReturnedNo of 0 or less) aborts.
                    If picker.ReturnedNo <= 0 Then Return Nothing
                    _manufacturingReviewRecipient = picker.ReturnedNo
                End Using
            End If
            ' This branch returns the snapshot with no locked suffix and sets no hint.
            Return preview.Snapshot
        End If
        Dim effectiveOnly = preview.EffectivePlanOnly
        ' calculated needs an effective-only plan, a complete calculation, no review issues and no
        ' negative balances. Either this or CanApply lets the flow go on.
        Dim calculated = effectiveOnly AndAlso preview.EffectiveCalculationComplete AndAlso preview.ReviewIssues.Count = 0 AndAlso preview.NegativeBalances.Rows.Count = 0
        If Not preview.CanApply AndAlso Not calculated Then
            ' When approving a waiting document and auto-correction is available, the blockers are
            ' not shown. The flag is set instead for the caller to act on.
            If Not independentCorrection AndAlso proposedApproved AndAlso OBJ.ToDec(DocumentWait.Text) = 1 AndAlso Not preview.NeedsSourceReview AndAlso ManufacturingAutoCorrectionAvailable() Then
                _manufacturingAutoCorrectionRequested = True
                Return Nothing
            End If
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, String.Join(Environment.NewLine, preview.Blockers), If(proposedApproved, "لم تُعتمد مذكرة التصنيع", "لم تكتمل العملية على مذكرة التصنيع"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return Nothing
        End If
        Dim locked As Boolean = False
        If preview.LockedLaterDocumentCount > 0 Then
            ' Any answer other than Yes aborts.
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "سيُحدَّث قيد التكلفة في " & preview.LockedLaterDocumentCount.ToString(CultureInfo.InvariantCulture) & " مستند مقفل. متابعة؟", "قيود مقفلة", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Return Nothing
            locked = True
        End If
        ' The hint is built only on this successful path.
        _manufacturingValuationHint = ManufacturingValuationHint(preview, effectiveOnly)
        Return preview.Snapshot & If(locked, "|SilaLockedJournalRewrite", "")
    End Function

    ' محتوى سطر واحد مكاناً يليق بتكلفة الحركة اللاحقة، إن حدثت؛
    ' يُحسب القياس نفسه: من الخطة الفعّالة حين تيسّرت.
    Private Function ManufacturingValuationHint(ByVal preview As VelratoInventoryValuationPreview, ByVal linkedWithdrawal As Boolean) As String
        ' Counts effective-change rows for a linked withdrawal, otherwise the Values entries. For
        ' example, 3 rows and 2 journals give "updated cost of 3 movements and 2 later journals".
        Dim lines = If(linkedWithdrawal, preview.EffectiveChanges.Rows.Count, preview.Values.Count)
        Dim journals = preview.Journals.Count
        Dim parts As New List(Of String)

        If lines > 0 OrElse journals > 0 Then parts.Add("حُدّثت تكلفة " & lines.ToString(CultureInfo.InvariantCulture) & " حركة و" & journals.ToString(CultureInfo.InvariantCulture) & " قيدًا لاحقًا.")

        ' Counts distinct items when an ItemID column exists; rows for items 7, 7 and 12 give 2.
        ' Otherwise every row counts.
        Dim negativeItems = If(preview.NegativeBalances.Columns.Contains("ItemID"),
                               preview.NegativeBalances.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture)).Distinct().Count(),
                               preview.NegativeBalances.Rows.Count)
        If negativeItems > 0 Then parts.Add("تنبيه: رصيد سالب مؤقت أثناء الفترة لعدد " & negativeItems.ToString(CultureInfo.InvariantCulture) & " صنف.")

        If preview.Warnings.Count > 0 Then parts.Add("تنبيه: " & preview.Warnings.Count.ToString(CultureInfo.InvariantCulture) & " ملاحظة على التكلفة؛ التفاصيل في «أثر التكلفة».")

        ' Parts are joined with spaces. The result is empty when nothing applies, and
        ' ShowManufacturingValuationHint skips an empty hint.
        Return String.Join(" ", parts.ToArray())
    End Function

    Private Sub ShowManufacturingValuationHint()
        ' Read-and-clear makes each hint show at most once.
        Dim hint = _manufacturingValuationHint
        _manufacturingValuationHint = ""
        If String.IsNullOrWhiteSpace(hint) OrElse IsDisposed OrElse Disposing Then Return
        SaveStatus.ShowHint(hint)
    End Sub
    Private Sub ShowManufacturingCostEffect()
        ' The document must be saved first, that is, have a positive id.
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse OBJ.ToDec(FatoraID.Text) <= 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "احفظ المذكرة أولًا ليظهر أثرها على تكلفة الحركات اللاحقة.", "أثر التكلفة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Return
        End If
        ' Previews the current state: approved when DocumentWait is 1.
        Dim proposedApproved As Object = (OBJ.ToDec(DocumentWait.Text) = 1)
        Dim preview As VelratoInventoryValuationPreview
        Dim effectiveOnly As Boolean
        Try
            preview = PreviewManufacturingValuationOffUiThread(CBool(proposedApproved), "جارٍ الحساب…")
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, ex.GetBaseException().Message, "أثر التكلفة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return
        End Try
        ' The form may have closed while the preview ran in the background.
        If IsDisposed OrElse Disposing Then Return
        effectiveOnly = preview.EffectivePlanOnly
        ' Sums all change counts, adding effective changes only for effective-only plans. A total
        ' of zero shows an information message instead of the dialog.
        If preview.Changes.Rows.Count + preview.AllocationChanges.Rows.Count + preview.JournalChanges.Rows.Count + preview.NegativeBalances.Rows.Count + If(effectiveOnly, preview.EffectiveChanges.Rows.Count, 0) = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "لا أثر لهذه المذكرة على تكلفة حركات لاحقة.", "أثر التكلفة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Return
        End If
        ShowManufacturingValuationPreviewDialog(preview, CBool(proposedApproved), effectiveOnly, True)
    End Sub

End Class
