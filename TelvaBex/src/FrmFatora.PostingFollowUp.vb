Partial Public Class FrmFatora

    Partial Friend NotInheritable Class JournalPostingRun
        ' An override account (SecondTree) took a leg of the journal, so the balance line is read again,
        ' as RefreshBalanceLine does, while the form still shows this journal's invoice; it also covers an invoice
        ' whose own account is 0, for which RefreshBalanceLine does not run.
        Friend Sub RefreshBalanceLineAfterOverride()
            If FatoraForm.IsFatoraJournalContextCurrent(JournalContext) Then FatoraForm.TreeMelsavel.Text = FatoraForm.InvoiceBranchBalanceText()
        End Sub

        ' Shows the refusal collected in RefusalText, with the suspension's outcome, once a queued posting
        ' was not committed, the way an unqueued posting's refusal is shown.
        Friend Sub ShowRefusal()
            FrmVelratoErrorDetails.ShowFailureWithSeverity(RefusalText, New InvalidOperationException(RefusalText), "FrmFatora.SaveTblQaid_FireAndForget",
                                                           FatoraForm, RefusalText, MessageBoxIcon.Exclamation, "")
        End Sub
    End Class

End Class
