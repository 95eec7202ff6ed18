' Runs two server-side actions on an inventory memo session and refreshes the form afterwards: a
' bulk auto-fill of the session's items, and cancelling the session. Each action follows the same
' pattern. It checks and confirms on the UI thread, then runs the service call through Task.Run
' while SetBusy shows a message. After that it logs or reports the outcome, reloads the rows, and
' sends any exception to FrmVelratoErrorDetails. Cancelling an approved session unapproves it and
' reopens the session. Cancelling a draft resets the whole workspace.
Imports TelvaBex.SERVERLANG
Imports System.Globalization
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraTab
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils
Imports TelvaBex.TelvaBexModule

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Passes the same mode to both PreviewAutoFill and ExecuteAutoFill, so the confirmation
    ''' figures describe the same operation that is executed afterwards. As an Async Sub, it keeps
    ''' every failure inside its own Try block.
    ''' </summary>
    Private Async Sub RunAutoFillAsync(mode As String, confirmText As String)
        Try
            Dim SessionNo As Long
            ' The guards run in order and each one can abort: the sheet items must be usable,
            ' pending saves must finish successfully, and a session must exist.
            If Not CanUseSheetItems(True) Then Exit Sub
            If Not Await FlushSavesAsync() Then Exit Sub
            If Not EnsureSession() Then Exit Sub
            SessionNo = OBJ.ToDec(Me.SessionID.Text, Nothing)

            SetBusy(True, "جارٍ تجهيز المعاينة…")
            Dim preview As SilaItemJardMemoAutoFillPreview
            ' SetBusy(False) sits in Finally so the busy state is cleared even if the background
            ' call throws; the exception then reaches the outer Catch.
            Try
                preview = Await Task.Run(Function() SilaItemJardMemoService.PreviewAutoFill(SessionNo, mode))
            Finally
                SetBusy(False, Nothing)
            End Try

            ' When the preview finds no matching rows, an information message is shown and
            ' execution is skipped entirely.
            If preview.RowCount = 0 Then
                XtraMessageBox.Show("لا توجد أصناف ينطبق عليها هذا الأمر ضمن كامل نطاق المخزن والدفتر.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Monetary totals are formatted to three decimals, so 12.5 appears as 12.500.
            ' Answering No stops the operation before anything is executed.
            If XtraMessageBox.Show(confirmText &
                                   vbCrLf & vbCrLf & "عدد الأصناف: " & preview.RowCount &
                                   vbCrLf & "عجز: " & preview.ShortageCount & " بقيمة " & preview.TotalShortageValue.ToString("0.000") &
                                   vbCrLf & "زيادة: " & preview.SurplusCount & " بقيمة " & preview.TotalSurplusValue.ToString("0.000") &
                                   vbCrLf & "مطابق: " & preview.MatchedCount &
                                   vbCrLf & vbCrLf & "هذا الأمر يعد الكمية الفعلية صفراً، ولا يغير المخزون قبل الاعتماد.",
                                   "معاينة أداة الجرد الجماعية",
                                   MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

            SetBusy(True, "جارٍ التنفيذ على " & ItemsCountText(preview.RowCount, False) & "…")
            Dim result As SilaItemJardMemoAutoFillResult
            Try
                result = Await Task.Run(Function() SilaItemJardMemoService.ExecuteAutoFill(SessionNo, mode))
            Finally
                SetBusy(False, Nothing)
            End Try

            ' On failure, the service's error messages are appended one per line. The code then
            ' continues, so the rows are still reloaded.
            If result.HasFailures Then
                Dim msg As String = "لم تتم التعبئة، ولم يُحفظ أي صنف."
                If result.ErrorMessages.Count > 0 Then msg &= vbCrLf & vbCrLf & String.Join(vbCrLf, result.ErrorMessages.ToArray())
                XtraMessageBox.Show(msg, "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' The rows are reloaded on both success and failure, so the grid reflects whatever the
            ' server now holds.
            Await ReloadRowsAsync()

            If Not result.HasFailures Then
                Dim message As String = "تمت تعبئة " & ItemsCountText(result.SavedCount, False) & "."
                If result.SkippedCount > 0 Then message &= " والمعدود من قبل بقي كما هو: " & ItemsCountText(result.SkippedCount, True) & "."
                ' Only the first warning's text is shown. With 3 warnings, the status shows the
                ' first text followed by "(+2 …)", with the count formatted for the current
                ' culture.
                If result.Warnings.Count > 0 Then message &= " " & result.Warnings(0).Text & If(result.Warnings.Count > 1, " (+" & (result.Warnings.Count - 1).ToString("n0", CultureInfo.CurrentCulture) & " أخرى)", "")
                SetStatus(message)
            End If
        Catch ex As Exception
            ' This repeats the busy reset for exceptions raised outside the inner Try/Finally
            ' blocks.
            SetBusy(False, Nothing)
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmItemJardMemo.RunAutoFill",
                Me,
                ex.Message,
                MessageBoxIcon.Error,
                "")
        End Try
    End Sub

    Private Async Sub BtnCancelSession_Click(sender As Object, e As EventArgs) Handles BtnCancelSession.Click
        Try
            Dim SessionNo As Long
            ' The click does nothing when the session number converts to 0.
            If OBJ.ToDec(Me.SessionID.Text, Nothing) = 0 Then Exit Sub
            SessionNo = OBJ.ToDec(Me.SessionID.Text, Nothing)

            ' The status check ignores case. An approved session takes the unapprove path, which
            ' ends with Exit Sub.
            If String.Equals(Me.CurrentSessionStatus, "Approved", StringComparison.OrdinalIgnoreCase) Then
                ' On a branch database, RefuseSeededDocument can veto the unapprove based on the
                ' current movement ID and the sheet ID.
                If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Invoice, Me.CurrentFatoraID, OBJ.ToDec(Me.SheetID.Text, Nothing)) Then Exit Sub
                If XtraMessageBox.Show("سيتم حذف حركة المخزون والقيد والرأس المرتبطين، ثم إعادة نفس المذكرة إلى مسودة بأرقام جديدة عند اعتمادها لاحقاً. هل تريد المتابعة؟", "إلغاء الاعتماد وإعادة الفتح", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

                SetBusy(True, "جارٍ إلغاء الاعتماد…")
                Dim undoResult As SilaItemJardMemoUnapproveResult
                Try
                    undoResult = Await Task.Run(Function() SilaItemJardMemoService.UnapproveSession(SessionNo))
                Finally
                    SetBusy(False, Nothing)
                End Try

                ' The history entry records the IDs that UnapproveSession reports as removed, plus
                ' the current shift.
                SetUserHistory(undoResult.RemovedFatoraID, OBJ.ToDec(Me.ShiftID.Text, Nothing), "إلغاء اعتماد مذكرة جرد", "إلغاء اعتماد مذكرة جرد رقم [" & Me.SessionID.Text & "] وحركة [" & undoResult.RemovedFatoraID & "] ومستند [" & undoResult.RemovedDocumentNo & "] وقيد [" & undoResult.RemovedQaidID & "] عند الساعة " & Now)
                ' The session is reopened using the ID returned in the result, not the local
                ' SessionNo.
                Await OpenSessionAsync(undoResult.SessionID)
                Dim undoMessage As String = "تم إلغاء الاعتماد وإعادة فتح المذكرة كمسودة. لن يعاد استخدام رقم الحركة القديم."
                ' A non-empty warning from the service is appended on its own line.
                If undoResult.WarningMessage <> "" Then undoMessage &= vbCrLf & undoResult.WarningMessage
                XtraMessageBox.Show(undoMessage, "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' On the draft path, the user confirms before pending saves are flushed, and a failed
            ' flush aborts the cancel.
            If XtraMessageBox.Show("هل تريد إلغاء مسودة الجرد؟", "مذكرة الجرد", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
            If Not Await FlushSavesAsync() Then Exit Sub

            SetBusy(True, "جارٍ إلغاء المسودة…")
            Try
                Await Task.Run(Sub() SilaItemJardMemoService.CancelSession(SessionNo))
            Finally
                SetBusy(False, Nothing)
            End Try

            ' The history entry uses 0 as the movement ID.
            SetUserHistory(0, OBJ.ToDec(Me.ShiftID.Text, Nothing), "إلغاء مسودة مذكرة جرد", "إلغاء مسودة مذكرة جرد رقم [" & SessionNo & "] عند الساعة " & Now)
            ' The flag is set before the workspace is reset and the rows are reloaded. The
            ' defaults and form state are then rebuilt in that order.
            Me.SkipAutomaticDraftOpen = True
            ResetWorkspace()
            LoadStoreAndCostDefaults()
            UpdateFormState()
            Await ReloadRowsAsync()
        Catch ex As Exception
            SetBusy(False, Nothing)
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmItemJardMemo.BtnCancelSession_Click",
                Me,
                ex.Message,
                MessageBoxIcon.Error,
                "")
        End Try
    End Sub

End Class
