' Approves the current document through the shared receipt lifecycle helper, prints only when
' approval succeeds, and shows any exception in an error-details dialog.
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Sub ApproveThenPrint()
        Try
            ' The lambdas let the helper read the current ID, wait state and pending-save flag
            ' when it needs them; a False result skips printing.
            If Not Await SilaReceiptLifecycle.ApproveBeforePrintAsync(Me, Function() CurrentEsalID(), Function() CurrentDocumentWait(), Function() IsSavePending()) Then Return
            PrintAfterShortcut()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر اعتماد الإذن وطباعته.", ex, "FrmCurrencyEsal.ApproveThenPrint", Me, "", "")
        End Try
    End Sub

End Class
