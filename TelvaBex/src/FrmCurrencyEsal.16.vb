' Builds journal rows for the charge legs of a currency receipt, adds a charge summary to the
' printed receipt note, reads the form's document fields, and refreshes the footer balances of the
' debit and credit accounts. ChargeLegQaidRow turns one leg into a field set, and
' AppendChargeLegRows passes each set to OBJ.AddFieldRow, adding the result into ERR. The balance
' refresh records a version number and a context key before it awaits. It drops its results if
' either has changed by the time the reads finish, so a read started for an earlier state is not
' applied.
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Currency charge leg QAID rows"
    ''' <summary>
    ''' Local amounts (ma/da) are always the absolute leg.Debit/Credit. The Curr amounts use the
    ''' leg's own currency figures only when the leg has a currency other than SysCurrID; otherwise
    ''' they repeat the local amounts with CurrID set to the base currency and rate 1. For example,
    ''' CurrID 2 with CurrDebit -50 and Debit -185 gives Currma 50, ma 185 and CurrSarf from the
    ''' leg.
    ''' </summary>
    Private Function ChargeLegQaidRow(ByVal leg As SilaCurrencyEsalChargeLeg,
                                      ByVal cashCostID As Decimal,
                                      ByVal projectTag As String) As IEnumerable(Of KeyValuePair(Of String, Object))
        Dim DebitLocal As Decimal = Math.Abs(leg.Debit)
        Dim CreditLocal As Decimal = Math.Abs(leg.Credit)
        ' A CurrID of zero or below, or one equal to the base currency, counts as no selected
        ' currency.
        Dim HasSelectedCurrency As Boolean = leg.CurrID > 0 AndAlso
            leg.CurrID <> CLng(OBJ.ToDec(SysCurrID, Nothing))
        Dim DebitAmount As Decimal = If(HasSelectedCurrency,
            Math.Abs(leg.CurrDebit), DebitLocal)
        Dim CreditAmount As Decimal = If(HasSelectedCurrency,
            Math.Abs(leg.CurrCredit), CreditLocal)

        ' CurrSarf and CurrCost both take leg.CurrSarf. The dictionary and a one-element array
        ' holding projectTag go to WithNumericDimensionFields, whose result is the row.
        Return SilaDataAccess.WithNumericDimensionFields(
            New Dictionary(Of String, Object) From {
                {"QaidID", QaidID.Text},
                {"DocumentType", DocumentType_Sheet},
                {"DocumentID", OBJ.ToDec(EsalID.Text, Nothing)},
                {"TreeID", leg.TreeID},
                {"TreeCostID", cashCostID},
                {"Currma", If(DebitAmount <> 0D, OBJ.ToDec(DebitAmount, Nothing), 0)},
                {"Currda", If(CreditAmount <> 0D, OBJ.ToDec(CreditAmount, Nothing), 0)},
                {"ma", If(DebitLocal <> 0D, OBJ.ToDec(DebitLocal, Nothing), 0)},
                {"da", If(CreditLocal <> 0D, OBJ.ToDec(CreditLocal, Nothing), 0)},
                {"DocumentWait", CLng(OBJ.ToDec(DocumentWait.Text, Nothing))},
                {"Note", leg.Note},
                {"CurrID", If(HasSelectedCurrency,
                    OBJ.ToDec(leg.CurrID, Nothing), OBJ.ToDec(SysCurrID, Nothing))},
                {"CurrSarf", If(HasSelectedCurrency,
                    OBJ.ToDec(leg.CurrSarf, Nothing), OBJ.ToDec(1, Nothing))},
                {"CurrCost", If(HasSelectedCurrency,
                    OBJ.ToDec(leg.CurrSarf, Nothing), OBJ.ToDec(1, Nothing))},
                {"Del", OBJ.ToDec(Del.Text, Nothing)}}, New String() {projectTag})
    End Function

    Private Sub AppendChargeLegRows(ByVal chargeLegs As SilaCurrencyEsalChargeLegs,
                                    ByVal cashCostID As Decimal,
                                    ByVal projectTag As String)
        ' A missing container or an empty leg list adds no rows and leaves ERR unchanged.
        If chargeLegs Is Nothing OrElse chargeLegs.Legs.Count = 0 Then Exit Sub

        For Each leg As SilaCurrencyEsalChargeLeg In chargeLegs.Legs
            ' The loop never checks the value returned for a leg, so every leg is attempted.
            ERR += OBJ.AddFieldRow("TblQaid",
                ChargeLegQaidRow(leg, cashCostID, projectTag))
        Next
    End Sub
#End Region

#Region "Charge note wording"
    Private Sub AppendChargesToPrintNote(ByVal printTable As DataTable)
        ' The printed note carries a compact summary of the charges; foreign
        ' charges are listed with their own amount and currency name.
        If printTable Is Nothing OrElse printTable.Rows.Count <> 1 Then Exit Sub

        ' Charges are loaded for the current EsalID under the sheet's document type.
        Dim Charges As List(Of SilaCurrencyEsalChargeLine) =
            SilaCurrencyEsalChargeService.Load(OBJ.SQLconn.ConnectionString,
                CLng(OBJ.ToDec(EsalID.Text, Nothing)),
                CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)))
        If Charges.Count = 0 Then Exit Sub

        Dim BaseCurrency As Long = CLng(OBJ.ToDec(SysCurrID, Nothing))
        Dim DischargeTotal As Decimal = 0D
        Dim CostTotal As Decimal = 0D
        Dim ForeignFacts As New List(Of String)
        For Each Charge As SilaCurrencyEsalChargeLine In Charges
            ' Both totals are kept in the base currency through BaseAmountOf. Negative amounts
            ' count as discharges and positive ones as costs, and a zero amount goes into neither
            ' total.
            Dim BaseAmount As Decimal = SilaCurrencyEsalChargeService.BaseAmountOf(Charge, BaseCurrency)
            If Charge.Amount < 0 Then
                DischargeTotal += BaseAmount
            ElseIf Charge.Amount > 0 Then
                CostTotal += BaseAmount
            End If
            ' Foreign charges keep their original amount and currency name. For example, -20 gives
            ' the outgoing prefix, "20.000" and CurrName. A zero amount gets the incoming prefix.
            If SilaCurrencyEsalChargeService.IsForeign(Charge, BaseCurrency) Then
                ForeignFacts.Add(If(Charge.Amount < 0, "خارج ", "داخل ") &
                    Math.Abs(Charge.Amount).ToString("n3") & " " & Charge.CurrName)
            End If
        Next

        Dim BaseNote As String = Convert.ToString(printTable.Rows(0)("EsalNote"))
        ' A line break is inserted only when the existing note has non-blank text, so an empty
        ' note does not start with a blank line.
        Dim Separator As String = If(BaseNote.Trim = "", "", vbCrLf)
        ' The foreign list, joined with an Arabic comma, is put in parentheses and added only when
        ' it has at least one entry.
        printTable.Rows(0)("EsalNote") = BaseNote & Separator & "عمولات ومصاريف: خارج " &
            DischargeTotal.ToString("n3") & " | داخل " & CostTotal.ToString("n3") &
            If(ForeignFacts.Count > 0,
                " (منها " & String.Join("، ", ForeignFacts) & ")", "")
    End Sub
#End Region

#Region "Document state helpers"
    ''' <summary>
    ''' These helpers reread the text boxes on each call, so they reflect any edit made since the
    ''' last call.
    ''' </summary>
    Private Function CurrentEsalID() As Long
        Return CLng(OBJ.ToDec(EsalID.Text, Nothing))
    End Function

    Private Function CurrentDocumentWait() As Long
        Return CLng(OBJ.ToDec(DocumentWait.Text, Nothing))
    End Function

    Private Function IsSavePending() As Boolean
        Return FastSaveGate.Pending
    End Function

    Private Sub SelectChargeTab()
        _chargeTab.SelectedTabPage = _pageCharges
    End Sub
#End Region

    ''' <summary>
    ''' The IDs start at zero and Name starts as an empty string rather than Nothing.
    ''' </summary>
    Private NotInheritable Class PendingPartySide
        Public PartyID As Long
        Public ControlTreeID As Long
        Public Name As String = ""
    End Class

#Region "Currency balance controller"
    Private Async Function RefreshCurrencyBranchBalancesAsync() As Task
        ' The footer shows the balances of both document accounts; the base
        ' currency is used when a side has no currency selected.
        Dim BalanceVersion As Long = _currencyBalanceVersion
        Dim BalanceContext As String = CurrencyBalanceContextKey()
        _currencyBalanceContext = BalanceContext
        Dim ConnectionString As String = OBJ.SQLconn.ConnectionString
        Dim MasterCurrency As Long = CLng(SysCurrID)
        Dim DebitAccountID As Long = CLng(OBJ.ToDec(TreeID_ma.Text, Nothing))
        Dim CreditAccountID As Long = CLng(OBJ.ToDec(TreeID_da.Text, Nothing))
        Dim DebitCurrencyID As Long = CLng(OBJ.ToDec(CurrID_ma.Text, Nothing))
        Dim CreditCurrencyID As Long = CLng(OBJ.ToDec(CurrID_da.Text, Nothing))
        ' A side with no valid currency falls back to the base currency.
        If DebitCurrencyID <= 0 Then DebitCurrencyID = MasterCurrency
        If CreditCurrencyID <= 0 Then CreditCurrencyID = MasterCurrency
        ' The method exits only when both accounts are missing. With one account present, the
        ' other side is still read with its zero or negative ID.
        If DebitAccountID <= 0 AndAlso CreditAccountID <= 0 Then Exit Function
        Dim DebitCurrencies As DataTable = Nothing
        Dim CreditCurrencies As DataTable = Nothing
        Try
            ' Load both sides before touching any control.
            Dim DebitBalanceTask =
                SilaScopedAccountBalance.ReadCurrentAsync(ConnectionString,
                    DebitAccountID, DebitCurrencyID, MasterCurrency)
            Dim CreditBalanceTask =
                SilaScopedAccountBalance.ReadCurrentAsync(ConnectionString,
                    CreditAccountID, CreditCurrencyID, MasterCurrency)
            Dim DebitCurrenciesTask =
                SilaScopedAccountBalance.ReadCurrentCurrenciesAsync(ConnectionString,
                    DebitAccountID, MasterCurrency)
            Dim CreditCurrenciesTask =
                SilaScopedAccountBalance.ReadCurrentCurrenciesAsync(ConnectionString,
                    CreditAccountID, MasterCurrency)
            ' All four reads run at the same time, and a failure in any of them is handled by the
            ' Catch below.
            Await Task.WhenAll(
                DebitBalanceTask, CreditBalanceTask,
                DebitCurrenciesTask, CreditCurrenciesTask)
            DebitCurrencies = Await DebitCurrenciesTask
            CreditCurrencies = Await CreditCurrenciesTask
            Dim DebitBalance As SilaScopedAccountBalanceResult =
                Await DebitBalanceTask
            Dim CreditBalance As SilaScopedAccountBalanceResult =
                Await CreditBalanceTask
            ' The results are discarded if the form is closing or if the version or the context
            ' key moved while the reads were awaited.
            If Me.IsDisposed OrElse Me.Disposing OrElse
                    BalanceVersion <> _currencyBalanceVersion OrElse
                    BalanceContext <> CurrencyBalanceContextKey() Then Exit Function
            ApplyCurrencyBranchBalance(True, DebitBalance,
                DebitCurrencies, DebitAccountID)
            ' Clearing the reference after the hand-off keeps the Finally block from disposing a
            ' table that ApplyCurrencyBranchBalance received.
            DebitCurrencies = Nothing
            ApplyCurrencyBranchBalance(False, CreditBalance,
                CreditCurrencies, CreditAccountID)
            CreditCurrencies = Nothing
        Catch ex As Exception
            ' The unavailable message replaces both scope labels only while the form is alive and
            ' the version is unchanged; the context key is not rechecked here.
            VelratoFailureDiagnostics.Capture(ex, "CurrencyReceipt.BranchBalanceDisplay", "", Nothing)
            If Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso
                    BalanceVersion = _currencyBalanceVersion Then
                CurrencyBalanceScopeMa.Text = "رصيد فرع العمل غير متاح"
                CurrencyBalanceScopeDa.Text = CurrencyBalanceScopeMa.Text
            End If
        Finally
            ' Only tables that were never handed to ApplyCurrencyBranchBalance are still
            ' referenced here, which happens on an early exit or a failure.
            If DebitCurrencies IsNot Nothing Then DebitCurrencies.Dispose()
            If CreditCurrencies IsNot Nothing Then CreditCurrencies.Dispose()
        End Try
    End Function
#End Region

End Class
