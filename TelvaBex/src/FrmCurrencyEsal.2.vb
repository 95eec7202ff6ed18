' Shows and refreshes work-branch account balances for the debit (_ma) and credit (_da) sides of a
' currency receipt, and decides how a balance and its branch name are printed and whether printing
' may use a loaded record. Load, Activated, WorkBranchChanged and edits to the receipt, account or
' currency boxes all lead to QueueCurrencyBranchBalances. That method clears the shown amounts,
' increments _currencyBalanceVersion and posts at most one StartCurrencyBranchBalanceRefresh
' through BeginInvoke, and ApplyCurrencyBranchBalance writes each side's result. The
' WorkBranchChanged subscription is added once at Load and removed on Disposed. If reference mode
' refuses the screen, the form closes before any of this is set up.
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Closing before MyBase.OnLoad means the Load event is never raised, so
    ''' AttachCurrencyBalanceScope never subscribes to branch changes for a refused form.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            Close()
            Return
        End If

        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Returning without calling the base method keeps Shown, Activated, FormClosing and FormClosed
    ''' events from reaching handlers on a form that was refused during load.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If _referenceRefused Then Return
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If _referenceRefused Then Return
        MyBase.OnActivated(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If _referenceRefused Then Return
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If _referenceRefused Then Return
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Joins every input that affects the displayed balances with "|". CurrencyBalanceActivated
    ''' compares it with _currencyBalanceContext, and any differing part, such as another user or a
    ''' changed currency ID, causes a new refresh.
    ''' </summary>
    Private Function CurrencyBalanceContextKey() As String
        Return String.Join("|", {
            TelvaBexModule.OBJ.SQLconn.ConnectionString,
            TelvaBexModule.User,
            CStr(TelvaBexModule.CurrentBranchID),
            VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
            EsalID.Text,
            CStr(DocumentType_Sheet),
            CStr(FormType_Number),
            TreeID_ma.Text,
            TreeID_da.Text,
            CurrID_ma.Text,
            CurrID_da.Text,
            CStr(TelvaBexModule.SysCurrID)})
    End Function

    ''' <summary>
    ''' Always returns an empty string. Its only effect is queuing a refresh, and the amounts arrive
    ''' later through ApplyCurrencyBranchBalance.
    ''' </summary>
    Private Function CurrencyBranchBalanceText() As String
        QueueCurrencyBranchBalances()
        Return ""
    End Function

    Private Sub QueueCurrencyBranchBalances()
        ' Until Load has attached the hooks, and after disposal, this does nothing, so TextChanged
        ' events raised while the controls are first filled are ignored.
        If IsDisposed OrElse Disposing OrElse Not _currencyBalanceHooksAttached Then Return
        ' The version is incremented and the cached results are cleared before any new read
        ' starts, so the old amounts are not left showing while the refresh runs.
        _currencyBalanceVersion += 1
        _currencyBalanceMa = Nothing
        _currencyBalanceDa = Nothing
        TreeMelsavel_ma.Text = ""
        TreeMelsavel_da.Text = ""
        ReleaseCurrencyBalanceTable(GridControl1)
        ReleaseCurrencyBalanceTable(GridControl2)
        CurrencyBalanceScopeMa.Text = "رصيد فرع العمل — جاري القراءة"
        CurrencyBalanceScopeDa.Text = CurrencyBalanceScopeMa.Text
        ' A side's scope label is shown only when its account ID parses to a value above 0.
        CurrencyBalanceScopeMa.Visible = TelvaBexModule.OBJ.ToDec(TreeID_ma.Text) > 0
        CurrencyBalanceScopeDa.Visible = TelvaBexModule.OBJ.ToDec(TreeID_da.Text) > 0
        ' _currencyBalanceQueued merges a burst of edits into one posted refresh. Without a window
        ' handle nothing is posted, and the Load handler queues again.
        If IsHandleCreated AndAlso Not _currencyBalanceQueued Then
            _currencyBalanceQueued = True
            BeginInvoke(CType(AddressOf StartCurrencyBranchBalanceRefresh, Action))
        End If
    End Sub

    ''' <summary>
    ''' Every table is unbound, but only tables carrying the "ScopeLabel" extended property are
    ''' disposed. Any other DataTable bound to the grid is left for its owner.
    ''' </summary>
    Private Shared Sub ReleaseCurrencyBalanceTable(ByVal grid As DevExpress.XtraGrid.GridControl)
        Dim previous = TryCast(grid.DataSource, DataTable)
        grid.DataSource = Nothing
        If previous IsNot Nothing AndAlso previous.ExtendedProperties.ContainsKey("ScopeLabel") Then
            previous.Dispose()
        End If
    End Sub

    Private Sub StartCurrencyBranchBalanceRefresh()
        ' The flag is cleared before the refresh starts, so edits made during the refresh can post
        ' another one.
        _currencyBalanceQueued = False
        If IsDisposed OrElse Disposing Then Return
        RefreshCurrencyBranchBalancesAsync()
    End Sub

    ''' <summary>
    ''' Takes ownership of rows: it either binds them to the grid or disposes them. A debit result
    ''' goes to the _ma controls and GridControl2, and a credit result goes to the _da controls and
    ''' GridControl1.
    ''' </summary>
    Private Sub ApplyCurrencyBranchBalance(ByVal debit As Boolean, ByVal balance As SilaScopedAccountBalanceResult, ByVal rows As DataTable, ByVal tree As Long)
        Dim amountControl = If(debit, TreeMelsavel_ma, TreeMelsavel_da)
        Dim scopeLabel = If(debit, CurrencyBalanceScopeMa, CurrencyBalanceScopeDa)
        Dim grid = If(debit, GridControl2, GridControl1)
        ' An account ID of 0 or less, a missing result or one that is not locally current all end
        ' here. The label is hidden, and the amount tooltip is set only when a real account was
        ' selected.
        If tree <= 0 OrElse balance Is Nothing OrElse Not SilaScopedAccountBalance.IsLocallyCurrent(balance) Then
            If rows IsNot Nothing Then rows.Dispose()
            scopeLabel.Visible = False
            scopeLabel.Text = "رصيد فرع العمل غير متاح"
            If tree > 0 Then amountControl.ToolTip = scopeLabel.Text
            Return
        End If

        If debit Then _currencyBalanceMa = balance Else _currencyBalanceDa = balance
        scopeLabel.Visible = False
        ' The "غير متاح" suffix is added when the balance is incomplete or no rows came back.
        scopeLabel.Text = balance.ScopeLabel & If(balance.IsComplete AndAlso rows IsNot Nothing, "", " — غير متاح")
        scopeLabel.ToolTip = scopeLabel.Text
        amountControl.ToolTip = scopeLabel.Text
        amountControl.AccessibleDescription = balance.ScopeLabel
        ' For example, an amount of 1234.5 is shown as "1,234.500" in cultures that use a comma
        ' for grouping. An incomplete balance shows blank.
        amountControl.Text = If(balance.IsComplete, balance.Amount.Value.ToString("n3"), "")
        ' A complete balance binds rows even when rows is Nothing, which empties the grid.
        If balance.IsComplete Then
            grid.DataSource = rows
        ElseIf rows IsNot Nothing Then
            rows.Dispose()
        End If
    End Sub

    Private Sub CurrencyBranchBalanceInputsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EsalID.TextChanged, TreeID_ma.TextChanged, TreeID_da.TextChanged, CurrID_da.TextChanged, CurrID_ma.TextChanged
        QueueCurrencyBranchBalances()
    End Sub

    ''' <summary>
    ''' The flag keeps a repeated Load from subscribing the same handler twice.
    ''' </summary>
    Private Sub AttachCurrencyBalanceScope(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Not _currencyBalanceHooksAttached Then
            AddHandler SilaBranchSession.WorkBranchChanged, AddressOf CurrencyWorkBranchChanged
            _currencyBalanceHooksAttached = True
        End If
        QueueCurrencyBranchBalances()
    End Sub

    ''' <summary>
    ''' Refreshes on activation only when some part of the context key has changed.
    ''' </summary>
    Private Sub CurrencyBalanceActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If _currencyBalanceHooksAttached AndAlso _currencyBalanceContext <> CurrencyBalanceContextKey() Then
            QueueCurrencyBranchBalances()
        End If
    End Sub

    ''' <summary>
    ''' The event can be raised on another thread. It is re-posted to the UI thread through
    ''' BeginInvoke, and dropped if the form has no handle or is being disposed.
    ''' </summary>
    Private Sub CurrencyWorkBranchChanged(ByVal sender As Object, ByVal e As EventArgs)
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(Of Object, EventArgs)(AddressOf CurrencyWorkBranchChanged), sender, e)
        Else
            QueueCurrencyBranchBalances()
        End If
    End Sub

    ''' <summary>
    ''' Incrementing the version marks any pending result as out of date. Removing the handler stops
    ''' the branch-session event from holding a reference to the disposed form, and clearing the
    ''' flag makes later queue calls return at once.
    ''' </summary>
    Private Sub DetachCurrencyBalanceScope(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        _currencyBalanceVersion += 1
        If _currencyBalanceHooksAttached Then
            RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf CurrencyWorkBranchChanged
        End If
        _currencyBalanceHooksAttached = False
    End Sub

    ''' <summary>
    ''' Reads the balance straight from the database using only the account, the currency and the
    ''' system currency, with no work-branch scope. Text is parsed with ToDec and then truncated
    ''' with CLng.
    ''' </summary>
    Private Function CurrencyReceiptBusinessBalance(ByVal debit As Boolean) As Decimal
        Return SilaInventoryAtomicOperations.ReadAccountBalance(
            TelvaBexModule.OBJ.SQLconn.ConnectionString,
            CLng(TelvaBexModule.OBJ.ToDec(If(debit, TreeID_ma.Text, TreeID_da.Text))),
            CLng(TelvaBexModule.OBJ.ToDec(If(debit, CurrID_ma.Text, CurrID_da.Text))),
            TelvaBexModule.SysCurrID)
    End Function

    ''' <summary>
    ''' Passes no fallback, so the printout shows either a usable snapshot or no balance at all.
    ''' </summary>
    Private Sub ApplyCurrencyReceiptBranchBalanceOutputPolicy(
        ByVal report As DevExpress.XtraReports.UI.XtraReport,
        ByVal balance As SilaScopedAccountBalanceResult,
        ByVal currencyName As String,
        ByVal hideBalance As Boolean)

        ApplyCurrencyReceiptBranchBalanceOutputPolicyWithFallback(
            report,
            balance,
            currencyName,
            hideBalance,
            Nothing)
    End Sub

    Private Sub ApplyCurrencyReceiptBranchBalanceOutputPolicyWithFallback(
        ByVal report As DevExpress.XtraReports.UI.XtraReport,
        ByVal balance As SilaScopedAccountBalanceResult,
        ByVal currencyName As String,
        ByVal hideBalance As Boolean,
        ByVal fallbackAmount As Decimal?)

        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))

        ' Printing requires SilaScopedAccountBalance.IsCurrent, while the on-screen display checks
        ' IsLocallyCurrent.
        Dim canUseSnapshot = Not hideBalance AndAlso
            balance IsNot Nothing AndAlso
            balance.IsComplete AndAlso
            SilaScopedAccountBalance.IsCurrent(balance)
        ' For example, hideBalance = True hides the balance, and an unusable snapshot with no
        ' fallbackAmount also hides it.
        If hideBalance OrElse (Not canUseSnapshot AndAlso Not fallbackAmount.HasValue) Then
            VelratoCustomerPrintFields.HideUnavailableBalance(report)
            Return
        End If

        ' A zero or positive amount uses the first sentence and a red label. For example, -250
        ' uses the second sentence with "-250.000" and a green label.
        Dim amount = If(canUseSnapshot, balance.Amount.Value, fallbackAmount.Value)
        Dim sentence = (If(amount >= 0, "الرصيد عليكـم عند طباعة الإيصال : [ ", "الرصيد لـكـم عند طباعة الإيصال : [ ") &
            amount.ToString("n3") & " ] " & currencyName)
        ' The branch name and " — " are added only for a snapshot, so a fallback amount prints
        ' without a branch.
        Dim scopeLabel = If(canUseSnapshot, SilaScopedAccountBalance.PrintBranchName(balance), "")
        If scopeLabel <> "" Then scopeLabel &= " — "
        report.Parameters("LblTreeMelsavel").Value = scopeLabel & sentence

        ' Searches nested controls. If the label is missing, the parameter is still set and only
        ' the colour is skipped.
        Dim labelControl = TryCast(report.FindControl("XrLblTreeMelsavel", True), DevExpress.XtraReports.UI.XRLabel)
        If labelControl IsNot Nothing Then labelControl.ForeColor = If(amount >= 0, Color.Red, Color.Green)
    End Sub

    ''' <summary>
    ''' Allows printing only when the table has exactly one row and the user, receipt ID, sheet and
    ''' receipt type all match this form. The source must also equal the captured company source,
    ''' compared ordinally, and the record must pass the receipt's "Print" permission check.
    ''' </summary>
    Private Function CurrencyReceiptPrintSnapshotAllowed(ByVal table As DataTable, ByVal receiptID As Long, ByVal sheetID As Long, ByVal receiptType As Long, ByVal userNo As Long, ByVal source As String) As Boolean
        If IsDisposed OrElse Disposing OrElse table Is Nothing OrElse table.Rows.Count <> 1 OrElse
           CLng(TelvaBexModule.User) <> userNo OrElse
           TelvaBexModule.OBJ.ToDec(EsalID.Text) <> receiptID OrElse
           TelvaBexModule.OBJ.ToDec(DocumentType_Sheet) <> sheetID OrElse
           CLng(FormType_Number) <> receiptType Then Return False
        If String.IsNullOrWhiteSpace(source) OrElse Not String.Equals(source, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) Then Return False

        Dim recordContext As VelratoPermissionContext = Nothing
        If Not VelratoReceiptPrintRecordContext.TryCreate(table.Rows(0), receiptID, sheetID, receiptType, recordContext) Then Return False
        Return SilaPermissionEvaluator.Evaluate(SilaPermissionCatalog.ReceiptPermissionKey(receiptType, "Print"), recordContext).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Either grid's data source changing re-hides the alias columns in both views.
    ''' </summary>
    Private Sub HideCurrencyNumberAliases(ByVal sender As Object, ByVal e As EventArgs) Handles GridControl1.DataSourceChanged, GridControl2.DataSourceChanged
        VelratoNumberOutputOnly.HideAliases(GridView1, "__LegacyCurrMelsavel")
        VelratoNumberOutputOnly.HideAliases(GridView2, "__LegacyCurrMelsavel")
    End Sub

    ''' <summary>
    ''' Returns False when the shift service declines. Otherwise a shift that parses to 0 is
    ''' rewritten as 0 before saving.
    ''' </summary>
    Private Function PrepareShiftForSave() As Boolean
        If Not SilaShiftService.PrepareFinancialShift(Me, ShiftID) Then Return False
        If TelvaBexModule.OBJ.ToDec(ShiftID.Text) = 0 Then
            ShiftID.Text = 0
        End If
        Return True
    End Function
#Region " Properties "

    ''' <summary>
    ''' These three properties have no type, so they hold Object, and callers convert them with
    ''' CStr, CLng or ToDec.
    ''' </summary>
    Public Property FormType_Number
    Public Property DocumentType_Sheet
    Public Property TblEsalNo
    Public Property SelectedEsalID As Long
    Public Property TempTreeID As Long
    Public Property TempAlqema As Decimal
    Public Property TempAlkasm As Decimal
    Public Property TempNote As String
    Public Property TempFatoraMasrofID As Long
#End Region

End Class
