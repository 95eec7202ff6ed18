' Loads branch-scoped account balances in the background into the chart tree and the account
' card's currency grid, and decides whether a chart print document may still be published. Each
' async read captures a version counter, the chart scope identity and the company source before
' awaiting. After the await it compares them again and drops the result if any has changed, so a
' slower older read never overwrites a newer one. Chart balances are written into the bound
' DataTable's rows. The request that produced them is stored as a proof, which
' IsChartPrintPublishableAsync later checks.
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Windows.Forms

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Async Function RefreshChartBalancesAsync(data As DataTable) As Task
        CancelRegisterBalanceRead()
        ' The version is captured after the previous read is cancelled, and the later guards
        ' compare against it to tell whether this read is still the latest.
        Dim version As Long = _chartBalanceVersion
        If IsDisposed OrElse Disposing OrElse data Is Nothing Then Exit Function
        _chartBalanceCts = New CancellationTokenSource()
        Dim token As CancellationToken = _chartBalanceCts.Token
        Dim scope As String = ChartScopeIdentity()
        Dim company As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim field As String = ActiveRegisterBalanceField

        PrepareRegisterFields(data)
        ' The old proof is removed before reading, so a failed or discarded read leaves no proof
        ' that does not match the displayed balances.
        data.ExtendedProperties.Remove("RegisterBalanceProof")

        colTreeMelsavel.Caption = "رصيد فرع العمل"
        GuardChartBalanceColumns()
        If Not ChartBalancesVisible() OrElse Not ListBalanceIdentityIsCurrent(data, company) Then Exit Function
        ' Empty balance cells show a loading placeholder until the Finally block swaps in the
        ' unavailable text.
        SetRegisterBalanceNullText("…")

        Try
            Dim balances As SilaAccountRegisterBalances =
                Await ReadDisplayedRegisterBalancesAsync(company, data, token)
            ' Any change during the await discards the result: cancellation, a newer version, a
            ' different scope, a rebound tree, a changed company identity or stale balances.
            If IsDisposed OrElse Disposing OrElse token.IsCancellationRequested OrElse version <> _chartBalanceVersion OrElse scope <> ChartScopeIdentity() OrElse
                Not ReferenceEquals(TreeList1.DataSource, data) OrElse Not ListBalanceIdentityIsCurrent(data, company) OrElse
                Not SilaScopedAccountBalance.AreRegisterBalancesLocallyCurrent(balances) Then
                Exit Function
            End If
            TreeList1.BeginUpdate()
            Try
                For Each row As DataRow In data.Rows
                    Dim value As Object = Nothing
                    ' Rows with a null TreeID, or with no entry in the result, keep whatever value
                    ' they already had.
                    If Not row.IsNull("TreeID") AndAlso balances.Values.TryGetValue(CLng(row("TreeID")), value) Then
                        row(field) = value
                    End If
                Next
                colTreeMelsavel.Caption = balances.Request.ScopeLabel
                If RegisterHasMultipleCurrencies AndAlso balances.CurrencyLines IsNot Nothing Then
                    Dim visualLines As New Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine))()
                    For Each row As DataRow In data.Rows
                        If row.IsNull("TreeID") Then Continue For
                        Dim accountID As Long = CLng(row("TreeID"))
                        Dim lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
                        If balances.CurrencyLines.TryGetValue(accountID, lines) Then
                            ' Per-account currency lines are reduced for painting relative to the
                            ' request's currency and keyed by account id for the cell painter.
                            visualLines.Add(accountID, SilaAccountBalanceCellPainter.VisualLines(lines, balances.Request.CurrencyID))
                        End If
                    Next
                    data.ExtendedProperties("RegisterCurrencyDisplayLines") = visualLines
                End If
                data.ExtendedProperties("RegisterBalanceProof") = balances.Request
            Finally
                TreeList1.EndUpdate()
            End Try
            ' A layout pass is forced so that multi-currency cells are measured and painted again
            ' with the new lines.
            If RegisterHasMultipleCurrencies Then TreeList1.LayoutChanged()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "AccountCard.BranchBalances", "", Nothing)
            If Not IsDisposed AndAlso Not Disposing AndAlso version = _chartBalanceVersion Then colTreeMelsavel.Caption = "الرصيد غير متاح"
        Finally
            ' This runs on success too, so only cells still null after filling show the
            ' unavailable text, and only for the current version.
            If Not IsDisposed AndAlso Not Disposing AndAlso version = _chartBalanceVersion Then SetRegisterBalanceNullText("غير متاح")
        End Try
    End Function

    Private Async Function RefreshCardCurrencyBalancesAsync() As Task
        ' Incrementing the version makes any read still in flight fail the check after its await.
        _currencyBalanceVersion += 1
        Dim version As Long = _currencyBalanceVersion
        GridControl1.DataSource = Nothing
        colCurrMelsavel.Caption = "رصيد فرع العمل"
        Dim accountID As Long = CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing))
        If accountID <= 0 OrElse IsDisposed OrElse Disposing Then Exit Function
        If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
            colCurrMelsavel.Caption = "الرصيد غير متاح"
            Exit Function
        End If
        Dim scope As String = ChartScopeIdentity()
        Dim company As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        ' The card balance is shown only when the actor, the permission identity and the company
        ' source recorded for the card all still match the current session.
        Dim authorized As Boolean = _cardBalanceActor = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
            _cardBalancePermission = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() AndAlso
            String.Equals(_cardBalanceSource, company, StringComparison.Ordinal)
        If Not authorized Then colCurrMelsavel.Caption = "الرصيد غير متاح" : Exit Function
        Try
            Dim balances As DataTable = Await SilaScopedAccountBalance.ReadCurrentCurrenciesAtCostAsync(company, accountID,
                CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.SysCurrID, Nothing)), RegisterCostCenter)
            ' The result is also discarded when the card has moved to another account while the
            ' read was running.
            If IsDisposed OrElse Disposing OrElse version <> _currencyBalanceVersion OrElse
                accountID <> CLng(TelvaBexModule.OBJ.ToDec(TreeID.Text, Nothing)) OrElse scope <> ChartScopeIdentity() Then
                ' A discarded table is never bound, so it is disposed here.
                If balances IsNot Nothing Then balances.Dispose()
                Exit Function
            End If
            If balances Is Nothing Then colCurrMelsavel.Caption = "الرصيد غير متاح" : Exit Function
            If balances.Columns.Contains("__LegacyCurrMelsavel") Then
                balances.Columns.Remove("__LegacyCurrMelsavel")
            End If
            colCurrMelsavel.Caption = Convert.ToString(balances.ExtendedProperties("ScopeLabel"))
            GridControl1.DataSource = balances
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "AccountCard.CurrencyBranchBalances", "", Nothing)
            If Not IsDisposed AndAlso Not Disposing AndAlso version = _currencyBalanceVersion Then
                colCurrMelsavel.Caption = "الرصيد غير متاح"
            End If
        End Try
    End Function

    ''' <summary>
    ''' The print context is checked before and after the awaited proof check, because it can change
    ''' while waiting. A document without a proof skips the server check.
    ''' </summary>
    Friend Async Function IsChartPrintPublishableAsync(document As ChartScopedPrintDocument) As Task(Of Boolean)
        If Not ChartPrintContextCurrent(document) Then Return False
        If document.Proof IsNot Nothing AndAlso
            Not Await Task.Run(Function() SilaScopedAccountBalance.IsCurrentRequest(document.Proof)) Then
            Return False
        End If
        Return ChartPrintContextCurrent(document)
    End Function
End Class
