' Shows an audit grid comparing recorded and correct values of jard documents, and lets a
' permitted user post a correcting entry for one row. Load checks a permission column on the
' current user's row before any data is fetched. The grid is filled by
' SilaItemJardValueCorrectionService.LoadAuditRows, and the same loader runs again on Refresh and
' after each successful correction so row statuses stay current. Correction, row colouring and
' double-click opening all read columns of that same row set.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Public Class FrmItemJardValueAudit
    Private Sub FrmItemJardValueAudit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A missing or zero permission closes the form before LoadAudit runs, so no audit data is
        ' ever fetched.
        If SecurityValue("BarItemJardValueCorrection") = 0 Then
            XtraMessageBox.Show("ليست لديك صلاحية مراجعة وتصحيح قيم الجرد.", "تدقيق قيم الجرد", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Close()
            Exit Sub
        End If
        LoadAudit()
    End Sub

    Private Sub LoadAudit()
        Try
            ' If LoadAuditRows throws, the assignment never happens and the grid keeps its
            ' previous data.
            GridControl1.DataSource = SilaItemJardValueCorrectionService.LoadAuditRows()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardValueAudit.LoadAudit", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        LoadAudit()
    End Sub

    Private Sub BtnCorrect_Click(sender As Object, e As EventArgs) Handles BtnCorrect.Click
        Try
            Dim row = TryCast(GridView1.GetFocusedDataRow(), DataRow)
            ' Nothing is focused, or the focused row is not a DataRow, so the click does nothing.
            If row Is Nothing Then Exit Sub
            ' Any status other than the ready-for-correction text blocks the correction, and the
            ' status text itself is shown as the reason.
            If Convert.ToString(row("CorrectionStatus")).Trim <> "جاهز للتصحيح" Then
                XtraMessageBox.Show(Convert.ToString(row("CorrectionStatus")), "تدقيق قيم الجرد", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Shows the recorded, correct and difference values to three decimals. The text says
            ' only a financial entry is created, leaving the document and its stock movement
            ' unchanged.
            If XtraMessageBox.Show(
                "سيتم إنشاء قيد مالي تصحيحي فقط، دون تعديل المستند أو حركة المخزون." & vbNewLine &
                "القيمة المسجلة: " & OBJ.ToDec(row("RecordedValue"), "0.000") & vbNewLine &
                "القيمة الصحيحة: " & OBJ.ToDec(row("CorrectValue"), "0.000") & vbNewLine &
                "فرق التصحيح: " & OBJ.ToDec(row("DifferenceValue"), "0.000") & vbNewLine & vbNewLine &
                "هل تريد المتابعة؟", "إنشاء قيد تصحيح قيمة الجرد", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                Exit Sub
            End If

            ' CLng rounds halves to even, so a fractional ID from OBJ.ToDec would not simply be
            ' truncated.
            Dim result = SilaItemJardValueCorrectionService.CreateCorrection(CLng(OBJ.ToDec(row("FatoraID"))), CLng(OBJ.ToDec(row("DocumentType"))))
            SetUserHistory(result.FatoraID, 0, "تصحيح قيمة جرد", "إنشاء قيد تصحيح قيمة جرد رقم [" & result.CorrectionQaidID & "] للمستند [" & result.FatoraID & "] دون حركة مخزون")
            Dim message = "تم إنشاء قيد التصحيح رقم " & result.CorrectionQaidID & " بقيمة " & result.DifferenceValue.ToString("0.000") & "."
            ' A non-empty warning from the service is appended to the message and switches the
            ' icon from Information to Warning.
            If Not String.IsNullOrWhiteSpace(result.WarningMessage) Then
                message &= vbNewLine & vbNewLine & result.WarningMessage
            End If
            XtraMessageBox.Show(message, "تدقيق قيم الجرد", MessageBoxButtons.OK, If(String.IsNullOrWhiteSpace(result.WarningMessage), MessageBoxIcon.Information, MessageBoxIcon.Warning))
            ' Reloading lets the corrected row pick up its new status and colour.
            LoadAudit()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardValueAudit.BtnCorrect_Click", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        ' Negative handles are not data rows, so they have no CorrectionStatus to read.
        If e.RowHandle < 0 Then Exit Sub
        Dim status = Convert.ToString(GridView1.GetRowCellValue(e.RowHandle, "CorrectionStatus")).Trim
        ' There are three colour bands: corrected, ready for correction, and every other status,
        ' including blank.
        If status = "تم التصحيح" Then
            e.Appearance.BackColor = Color.FromArgb(232, 245, 233)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf status = "جاهز للتصحيح" Then
            e.Appearance.BackColor = Color.FromArgb(255, 235, 238)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        Else
            e.Appearance.BackColor = Color.FromArgb(255, 236, 179)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        End If
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim row = TryCast(GridView1.GetFocusedDataRow(), DataRow)
        If row Is Nothing Then Exit Sub
        ' A JardDocumentType of 24 opens the memo form; any other value opens FrmItemJard with
        ' FormType_Number 7. Both open modally and are disposed by Using.
        If CLng(OBJ.ToDec(row("JardDocumentType"))) = 24 Then
            Using frm As New FrmItemJardMemo
                frm.SelectedFatoraID = CLng(OBJ.ToDec(row("FatoraID")))
                frm.DocumentType_Sheet = CLng(OBJ.ToDec(row("DocumentType")))
                frm.ShowDialog()
            End Using
        Else
            Using frm As New FrmItemJard
                frm.FormType_Number = 7
                frm.SelectedFatoraID = CLng(OBJ.ToDec(row("FatoraID")))
                frm.DocumentType_Sheet = CLng(OBJ.ToDec(row("DocumentType")))
                frm.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no user row, no table or no such column, so an unknown permission
    ''' denies access.
    ''' </summary>
    Private Function SecurityValue(columnName As String) As Long
        If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(columnName) Then Return 0
        Return CLng(OBJ.ToDec(UserDr(columnName)))
    End Function
End Class
