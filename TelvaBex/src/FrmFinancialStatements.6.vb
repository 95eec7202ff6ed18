' Connects the financial statements form's buttons and selectors to the package workflow: showing,
' preparing, approving, revising and configuring statements. Prepare, approve and revision run
' their work on Task.Run, and each successful action reloads the issue list with the affected
' issue ID before calling ShowSelectedPackageAsync, so the view follows the saved state. Prepare
' and approve set the busy state and clear it in a Finally, so it is reset even on early exit. The
' HasAccountingExceptions flag of _currentPackage picks the save confirmation text and decides
' whether approval first needs an override reason.
Partial Public Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub IssueLookup_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles IssueLookup.ButtonClick
        ' Only the predefined button kind with value 2 acts here; it clears the selected issue and
        ' re-shows the package with no issue chosen, while other buttons are ignored.
        If e.Button.Kind <> CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines) Then Exit Sub
        IssueLookup.EditValue = Nothing
        Await ShowSelectedPackageAsync()
    End Sub

    Private Async Sub DisplayScaleName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DisplayScaleName.SelectedIndexChanged
        ' A scale change refreshes only a live, unissued view: it is skipped while _loading is
        ' set, when an issue is selected (non-zero ID), or when no period is selected (zero ID).
        If _loading OrElse CurrentIssueID() <> 0 OrElse CurrentPeriodID() = 0 Then Return
        Await ShowSelectedPackageAsync()
    End Sub

    Private Async Sub BtnShow_Click(sender As Object, e As EventArgs) Handles BtnShow.Click
        Await ShowSelectedPackageAsync()
    End Sub

    Private Async Sub BtnPrepare_Click(sender As Object, e As EventArgs) Handles BtnPrepare.Click
        Dim confirmation = If(_currentPackage IsNot Nothing AndAlso _currentPackage.HasAccountingExceptions,
                              "سيتم حفظ نسخة ثابتة مع الملاحظات المحاسبية الظاهرة. يمكن مراجعتها ثم اعتمادها مع ذكر سبب التجاوز. هل تريد المتابعة؟",
                              "سيتم حفظ نسخة ثابتة من القوائم الحالية لتُراجع ثم تُعتمد. هل تريد المتابعة؟")
        If DevExpress.XtraEditors.XtraMessageBox.Show(confirmation, "حفظ القوائم المالية", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Try
            SetBusy(True)
            ' The result carries Success, Message and the new issue ID, which ReloadIssues uses to
            ' select the saved copy.
            Dim result = Await Task.Run(Function() PrepareSelectedStatements())
            If Not result.Success Then
                DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "إعداد القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ReloadIssues(result.ID)
            Await ShowSelectedPackageAsync()
            DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "إعداد القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub BtnApprove_Click(sender As Object, e As EventArgs) Handles BtnApprove.Click
        Dim overrideReason As String = ""
        If _currentPackage IsNot Nothing AndAlso _currentPackage.HasAccountingExceptions Then
            ' When exceptions exist, approval needs a reason from this dialog; cancelling ends the
            ' handler before the final confirmation. Without exceptions the reason stays empty.
            Using dialog As New FrmFinancialValidationOverride With {
                    .DialogTitle = "اعتماد القوائم المالية بتجاوز محاسبي",
                    .ExplanationText = "سيتم اعتماد النسخة رغم الملاحظات المحاسبية التالية. لا يغيّر النظام الأرقام ولا ينشئ قيود تصحيح تلقائية.",
                    .DiagnosticRows = BuildAccountingOverrideRows(_currentPackage.Diagnostics)}
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                overrideReason = dialog.OverrideReason
            End Using
        End If
        If DevExpress.XtraEditors.XtraMessageBox.Show("ستصبح هذه النسخة نهائية ومعتمدة، وأي تعديل بعدها يحتاج نسخة جديدة. هل تريد الاعتماد؟",
                                                    "اعتماد القوائم المالية", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub
        Try
            SetBusy(True)
            ' The issue ID and reason are read into locals on the UI thread, so the background
            ' lambda uses fixed values and does not touch form state.
            Dim issueID = CurrentIssueID()
            Dim reason = overrideReason
            Dim result = Await Task.Run(Function() ApprovePreparedIssue(issueID, reason))
            If Not result.Success Then
                DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "اعتماد القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ReloadIssues(issueID)
            Await ShowSelectedPackageAsync()
            DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "اعتماد القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub BtnRevision_Click(sender As Object, e As EventArgs) Handles BtnRevision.Click
        ' Unlike prepare and approve, no confirmation or busy state is used here; on failure only
        ' the warning shows and nothing is reloaded.
        Dim result = Await Task.Run(Function() CreateNewRevision())
        If Not result.Success Then
            DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "نسخة جديدة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ReloadIssues(result.ID)
        Await ShowSelectedPackageAsync()
    End Sub

    Private Async Sub BtnSetup_Click(sender As Object, e As EventArgs) Handles BtnSetup.Click
        Using frm As New FrmFinancialStatementSetup With {.InitialPeriodID = CurrentPeriodID()}
            frm.ShowDialog(Me)
        End Using
        ' After the setup dialog closes, periods are reloaded with the current period passed in to
        ' be reselected.
        Await ReloadPeriodsAsync(CurrentPeriodID())
    End Sub

    Private Async Sub BtnCashFlowSetup_Click(sender As Object, e As EventArgs) Handles BtnCashFlowSetup.Click
        Using frm As New FrmCashFlowSetup
            frm.ShowDialog(Me)
        End Using
        ' The package is re-shown after the cash flow setup dialog closes.
        Await ShowSelectedPackageAsync()
    End Sub

End Class
