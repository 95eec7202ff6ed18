' Keeps the form's final balances in step with the session work branch and writes the printed
' invoice balance line. A branch-change event is marshalled to the UI thread before it starts an
' async refresh. Disposal raises both version counters and detaches that handler.
Imports DevExpress.XtraReports.UI
Imports DevExpress.Spreadsheet

Partial Public Class FrmFinalTableFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FinalWorkBranchChanged(sender As Object, e As EventArgs)
        ' Events that arrive during or after disposal are dropped, so no refresh runs against a
        ' dead form.
        If IsDisposed OrElse Disposing Then Return

        If InvokeRequired Then
            ' The same handler is queued on the UI thread, because the event may be raised from
            ' another thread.
            BeginInvoke(New Action(Of Object, EventArgs)(AddressOf FinalWorkBranchChanged), sender, e)
            Return
        End If

        RefreshFinalBalancesAsync()
    End Sub

    Private Sub FinalBalanceDisposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _finalDisplayVersion += 1
        _finalCompanyVersion += 1

        ' The handler is removed only when the flag shows it was attached.
        If _finalBranchHook Then
            RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf FinalWorkBranchChanged
        End If
    End Sub

    Private Sub ApplyFinalBranchBalanceOutputPolicy(report As DevExpress.XtraReports.UI.XtraReport,
                                                    balance As SilaScopedAccountBalanceResult,
                                                    currencyName As String)
        ' A balance that is missing, incomplete or not current hides the balance fields instead of
        ' printing them.
        If balance Is Nothing OrElse
           Not balance.IsComplete OrElse
           Not SilaScopedAccountBalance.IsCurrent(balance) Then
            VelratoCustomerPrintFields.HideUnavailableBalance(report)
            Return
        End If

        Dim branchName As String = SilaScopedAccountBalance.PrintBranchName(balance)
        If branchName <> "" Then
            branchName &= " — "
        End If

        Dim balanceText As String
        ' A zero or positive amount takes the "owed by you" wording, and a negative one takes
        ' "owed to you". The sign stays in the number, so -12.5 prints as -12.500.
        If balance.Amount.Value >= 0D Then
            balanceText = "الرصيد عليكـم عند طباعة الفاتورة : [ "
        Else
            balanceText = "الرصيد لـكـم عند طباعة الفاتورة : [ "
        End If

        report.Parameters("LblTreeMelsavel").Value =
            branchName &
            balanceText &
            balance.Amount.Value.ToString("n3") &
            " ] " & currencyName
    End Sub
End Class
