' Four ribbon-button handlers for the fiscal-year closing wizard: realigning opening balances with
' the prior-year archive, reopening an archived year, and building and then posting a prior-year
' adjustment. Each one confirms or gathers input on the UI thread, runs a single
' SilaFiscalYearClosingService call through Task.Run, and reports the result when the await
' resumes on the UI thread. All four share one pattern. SetBusy(True) runs before the call and
' SetBusy(False) runs in Finally, so the form is released whether the service returns or throws.
' Thrown exceptions go to ShowTechnicalFailure, while failures the service returns are reported
' from the result object.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class FrmFiscalYearClosingWizard
    Inherits XtraForm

    Private Async Sub BtnRealign_Click(sender As Object, e As ItemClickEventArgs) Handles BtnRealign.ItemClick
        ' Any answer other than Yes returns before SetBusy, so nothing is locked or run; the
        ' prompt warns that opening balances are recomputed from the archive and that new-year
        ' documents stay unchanged.
        If XtraMessageBox.Show(Me, "سيُعاد حساب أرصدة الافتتاح من أرشيف السنة السابقة لتطابقه تمامًا (بالعملة المحلية وبكل عملة)، ويأخذ الأرشيف الاسم الذي كُتب عند الترحيل. مستندات السنة الجديدة لا تتغير." & Environment.NewLine & "هل تريد الاستمرار؟", "مطابقة الافتتاح مع الأرشيف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            SetBusy(True)
            ' The service runs off the UI thread so the form stays responsive during the
            ' recomputation.
            Dim result = Await Task.Run(Function() SilaFiscalYearClosingService.RealignLastRollover(Nothing))
            ShowClosingResult(result, "مطابقة الافتتاح مع الأرشيف", False)
        Catch ex As Exception
            ShowTechnicalFailure("مطابقة الافتتاح مع الأرشيف", ex.Message)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub BtnReopenArchive_Click(sender As Object, e As ItemClickEventArgs) Handles BtnReopenArchive.ItemClick
        Dim ArchiveName$, Reason$
        ' The dialog is prefilled with the trimmed archive name from the form's text box; its
        ' values are copied into locals before Using disposes it.
        Using dlg = New FrmFiscalYearClosingActionInput() With {.InputKind = SilaFiscalYearClosingActionInputKind.ReopenArchive, .DefaultArchiveDatabaseName = ArchiveDatabaseName.Text.Trim()}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            ArchiveName = dlg.ArchiveDatabaseName
            Reason = dlg.Reason
        End Using
        Try
            SetBusy(True)
            ' Trimmed again because the user may have edited the prefilled name or typed the
            ' reason with extra spaces.
            Dim result = Await Task.Run(Function() SilaFiscalYearClosingService.ReopenArchivedYear(ArchiveName.Trim(), Reason.Trim()))
            ShowClosingResult(result, "إعادة فتح سنة مؤرشفة", False)
        Catch ex As Exception
            ShowTechnicalFailure("إعادة فتح سنة مؤرشفة", ex.Message)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub BtnBuildAdjustment_Click(sender As Object, e As ItemClickEventArgs) Handles BtnBuildAdjustment.ItemClick
        Dim RolloverID&, ApprovedIssueID&
        Using dlg = New FrmFiscalYearClosingActionInput() With {.InputKind = SilaFiscalYearClosingActionInputKind.BuildPriorYearAdjustment}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            RolloverID = dlg.RolloverID
            ApprovedIssueID = dlg.ApprovedIssueID
        End Using
        Try
            SetBusy(True)
            Dim result = Await Task.Run(Function() SilaFiscalYearClosingService.BuildPriorYearAdjustment(RolloverID, ApprovedIssueID))
            Dim message = result.Message
            ' Details are appended only on success with a positive id; for example, id 57 with 3
            ' rows in Lines adds "رقم التسوية: 57 — عدد الحسابات المتأثرة: 3", one row per
            ' affected account.
            If result.Success AndAlso result.AdjustmentID > 0 Then
                message &= Environment.NewLine & "رقم التسوية: " & result.AdjustmentID.ToString() & " — عدد الحسابات المتأثرة: " & result.Lines.Rows.Count.ToString()
            End If
            ' The full message goes to the colored status line: green on success, maroon on
            ' failure. The message box shows only a short summary.
            SetStatus("تجهيز فرق سنة سابقة — " & message, If(result.Success, Color.DarkGreen, Color.Maroon))
            XtraMessageBox.Show(If(result.Success, "تم تجهيز فرق السنة السابقة. رقم التسوية: " & result.AdjustmentID.ToString() & ". راجع التفاصيل في المعالج.", "تعذر تجهيز فرق السنة السابقة. راجع التفاصيل في المعالج."), "تجهيز فرق سنة سابقة", MessageBoxButtons.OK, If(result.Success, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        Catch ex As Exception
            ShowTechnicalFailure("تجهيز فرق سنة سابقة", ex.Message)
        Finally
            SetBusy(False)
        End Try
    End Sub

    Private Async Sub BtnPostAdjustment_Click(sender As Object, e As ItemClickEventArgs) Handles BtnPostAdjustment.ItemClick
        Dim AdjustmentID&
        Using dlg = New FrmFiscalYearClosingActionInput() With {.InputKind = SilaFiscalYearClosingActionInputKind.PostPriorYearAdjustment}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            ' This is the adjustment number the build handler reports on success.
            AdjustmentID = dlg.AdjustmentID
        End Using
        Try
            SetBusy(True)
            Dim result = Await Task.Run(Function() SilaFiscalYearClosingService.PostPriorYearAdjustment(AdjustmentID))
            SetStatus("اعتماد قيد التصحيح — " & result.Message, If(result.Success, Color.DarkGreen, Color.Maroon))
            XtraMessageBox.Show(If(result.Success, "تم اعتماد قيد التصحيح. راجع التفاصيل في المعالج.", "تعذر اعتماد قيد التصحيح. راجع التفاصيل في المعالج."), "اعتماد قيد التصحيح", MessageBoxButtons.OK, If(result.Success, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        Catch ex As Exception
            ShowTechnicalFailure("اعتماد قيد التصحيح", ex.Message)
        Finally
            SetBusy(False)
        End Try
    End Sub

End Class
