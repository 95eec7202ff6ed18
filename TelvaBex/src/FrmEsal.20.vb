' Refreshes the receipt form's balance displays asynchronously: one method reads a single balance
' for the debit or credit tree account into that side's text control, and the other loads
' per-currency balances into the grid. Each call increments its own version counter and captures
' the receipt id, document type and selection before the await. After the await it drops the
' result if the form was disposed or any of those values changed, so a slower earlier read cannot
' overwrite a newer one. Exceptions are passed to the diagnostics capture instead of being
' rethrown.
Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function RefreshReceiptBranchBalanceAsync(debit As Boolean) As Task

        If debit Then
            _branchDebitBalanceVersion += 1
        Else
            _branchCreditBalanceVersion += 1
        End If

        ' The version captured here identifies this call, because every overlapping call for the
        ' same side increments the counter, so only the latest call can write its result.
        Dim version = If(debit, _branchDebitBalanceVersion, _branchCreditBalanceVersion)
        Dim receiptId = EsalID.Text
        Dim documentType = DocumentType_Sheet
        Dim targetControl = If(debit, TreeMelsavel_ma, TreeMelsavel_da)

        targetControl.Text = ""
        targetControl.Properties.NullValuePrompt = "جاري قراءة الرصيد"

        If debit Then
            ' The cached balance for this side is cleared before reading, so a value from the
            ' previously selected account is not kept while the read runs or after it fails.
            _branchDebitBalance = Nothing
        Else
            _branchCreditBalance = Nothing
        End If

        Dim treeId = CLng(OBJ.ToDec(If(debit, TreeID_ma.Text, TreeID_da.Text), Nothing))

        Dim currencyId = CLng(OBJ.ToDec(CurrID.Text, Nothing))
        ' A zero or negative currency falls back to the system currency, and the staleness check
        ' below repeats this fallback so the two values compare equal.
        If currencyId <= 0 Then
            currencyId = CLng(SysCurrID)
        End If

        If treeId <= 0 Then
            ' The scope label is hidden only when neither side holds a balance. For example, if
            ' this debit id is empty but a credit balance is loaded, the label stays visible.
            If _branchDebitBalance Is Nothing AndAlso _branchCreditBalance Is Nothing Then
                ReceiptBalanceScopeLabel.Visible = False
            End If
            Return
        End If

        Try
            Dim balance = Await SilaScopedAccountBalance.ReadCurrentAsync(
                OBJ.SQLconn.ConnectionString,
                treeId,
                currencyId,
                CLng(SysCurrID))

            ' Each captured value is re-read here and compared. If the user changed the currency
            ' or account during the read, the method returns without touching the control.
            If IsDisposed OrElse Disposing OrElse
               version <> If(debit, _branchDebitBalanceVersion, _branchCreditBalanceVersion) OrElse
               receiptId <> EsalID.Text OrElse
               documentType <> DocumentType_Sheet OrElse
               treeId <> CLng(OBJ.ToDec(If(debit, TreeID_ma.Text, TreeID_da.Text), Nothing)) OrElse
               currencyId <> If(CLng(OBJ.ToDec(CurrID.Text, Nothing)) > 0, CLng(OBJ.ToDec(CurrID.Text, Nothing)), CLng(SysCurrID)) OrElse
               Not SilaScopedAccountBalance.IsLocallyCurrent(balance) Then
                Return
            End If

            If debit Then
                _branchDebitBalance = balance
            Else
                _branchCreditBalance = balance
            End If

            targetControl.ToolTip = balance.ScopeLabel
            targetControl.AccessibleDescription = balance.ScopeLabel
            ReceiptBalanceScopeLabel.Text = balance.ScopeLabel
            ' When the balance is incomplete, the text is emptied and the unavailable prompt shows
            ' instead; Amount.Value is read only when the balance is complete.
            targetControl.Properties.NullValuePrompt = If(balance.IsComplete, "", "الرصيد غير متاح")
            targetControl.Text = If(balance.IsComplete,
                                    balance.Amount.Value.ToString("n3"),
                                    "")

        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(
                ex,
                "Receipt.BranchBalanceDisplay", "", Nothing)
            ' The error prompt is written only if no newer call for this side has started.
            If Not IsDisposed AndAlso version = If(debit, _branchDebitBalanceVersion, _branchCreditBalanceVersion) Then
                targetControl.Properties.NullValuePrompt = "الرصيد غير متاح"
            End If
        End Try
    End Function

    Private Async Function RefreshReceiptCurrencyBalancesAsync(tree As Long) As Task

        _receiptCurrenciesVersion += 1
        Dim version = _receiptCurrenciesVersion
        Dim receiptId = EsalID.Text
        Dim documentType = DocumentType_Sheet

        ' The grid is cleared up front, so old rows do not remain during the read or after an
        ' invalid tree id.
        GridControl1.DataSource = Nothing

        If tree <= 0 Then
            Return
        End If

        Try
            Dim dt = Await SilaScopedAccountBalance.ReadCurrentCurrenciesAsync(
                OBJ.SQLconn.ConnectionString,
                tree,
                CLng(SysCurrID))

            ' The tree only needs to match either the debit or the credit id.
            If IsDisposed OrElse Disposing OrElse version <> _receiptCurrenciesVersion OrElse
               receiptId <> EsalID.Text OrElse
               documentType <> DocumentType_Sheet OrElse
               (tree <> CLng(OBJ.ToDec(TreeID_ma.Text, Nothing)) AndAlso
                tree <> CLng(OBJ.ToDec(TreeID_da.Text, Nothing))) Then
                ' The discarded table is disposed here because the grid never receives it.
                If dt IsNot Nothing Then dt.Dispose()
                Return
            End If

            GridControl1.DataSource = dt

        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(
                ex,
                "Receipt.BranchCurrencyDisplay", "", Nothing)
        End Try
    End Function

End Class
