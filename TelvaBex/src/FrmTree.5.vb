' Manages the balance column of an account tree form. Before a read, it resets balance columns on
' the bound DataTable, then loads balances asynchronously for the displayed accounts, and it sizes
' and custom-draws rows that show several currency lines. Balance tables carry extended properties
' for actor, source, permission identity and cost center, and these are compared against the
' current session before a table is treated as current. A work-branch event and a one-second
' polling timer both route into ChartBalanceScopeChanged, which records the new scope identity,
' increments version counters and starts refreshes. CancelRegisterBalanceRead and disposal cancel
' the shared pending-read token source, and disposal also unhooks the event and timer. The form
' also tracks edit status for the account entry fields.
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A table counts as current only when its stored actor, source and permission identity all
    ''' match the current session. Source and permission are compared ordinally, so they are
    ''' case-sensitive. A null table or a missing BalanceActor property gives False.
    ''' </summary>
    Private Function ListBalanceIdentityIsCurrent(data As DataTable, source As String) As Boolean
        If data IsNot Nothing AndAlso
            data.ExtendedProperties.Contains("BalanceActor") AndAlso
            CLng(data.ExtendedProperties("BalanceActor")) = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
            String.Equals(Convert.ToString(data.ExtendedProperties("BalanceSource")), source, StringComparison.Ordinal) AndAlso
            String.Equals(Convert.ToString(data.ExtendedProperties("BalancePermission")), VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal) Then
            ' With the currency register on, the stored BalanceListCost must also equal
            ' RegisterCostCenter, where a null cost center compares as 0. Without the register,
            ' the identity match alone is enough.
            Return If(SupportsCurrencyRegister,
                      data.ExtendedProperties.Contains("BalanceListCost") AndAlso
                      CLng(data.ExtendedProperties("BalanceListCost")) = RegisterCostCenter.GetValueOrDefault(),
                      True)
        End If
        Return False
    End Function

    Protected Sub CancelRegisterBalanceRead()
        Dim previousBalanceCts As Threading.CancellationTokenSource
        ' The version is incremented before cancelling. Interlocked.Exchange takes and clears the
        ' shared source in one step, so two callers can never both cancel and dispose the same
        ' source.
        _chartBalanceVersion += 1
        previousBalanceCts = Threading.Interlocked.Exchange(_chartBalanceCts, Nothing)
        If previousBalanceCts IsNot Nothing Then
            previousBalanceCts.Cancel()
            previousBalanceCts.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing unless the register has multiple currencies, the balance column is visible,
    ''' a DataTable is bound, the user may view amounts and the per-account line map exists.
    ''' </summary>
    Private Function VisibleRegisterLines(node As TreeListNode) As IReadOnlyList(Of SilaScopedAccountCurrencyLine)
        If Not RegisterHasMultipleCurrencies OrElse node Is Nothing OrElse Not colTreeMelsavel.Visible Then
            Return Nothing
        End If

        Dim data = TryCast(TreeList1.DataSource, DataTable)
        If data Is Nothing OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
            Return Nothing
        End If
        Dim linesByAccount = TryCast(
            data.ExtendedProperties("RegisterCurrencyDisplayLines"),
            Dictionary(Of Long, IReadOnlyList(Of SilaScopedAccountCurrencyLine)))
        If linesByAccount Is Nothing Then
            Return Nothing
        End If

        Dim accountId = node.GetValue("TreeID")
        Dim lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
        If accountId IsNot Nothing AndAlso Not IsDBNull(accountId) Then
            ' A null or DBNull TreeID, or an account missing from the map, leaves lines as
            ' Nothing.
            linesByAccount.TryGetValue(CLng(accountId), lines)
        End If
        Return lines
    End Function

    Private Sub AccountRegisterNodeHeight(sender As Object, e As CalcNodeHeightEventArgs) Handles TreeList1.CalcNodeHeight
        Dim lines = VisibleRegisterLines(e.Node)
        ' Rows only grow and never shrink. For example, an account with 3 currency lines gets the
        ' larger of the default height and RowHeightFor(3, font), while single-line rows keep the
        ' default height.
        If lines IsNot Nothing AndAlso lines.Count > 1 Then
            e.NodeHeight = Math.Max(e.NodeHeight, SilaAccountBalanceCellPainter.RowHeightFor(lines.Count, TreeList1.Appearance.Row.Font))
        End If
    End Sub

    Private Sub AccountRegisterDrawBalance(sender As Object, e As CustomDrawNodeCellEventArgs) Handles TreeList1.CustomDrawNodeCell
        If Not SupportsCurrencyRegister OrElse e.Column IsNot colTreeMelsavel OrElse e.Node Is Nothing OrElse Not colTreeMelsavel.Visible Then
            Return
        End If

        Dim rawBalance = e.Node.GetValue(colTreeMelsavel)
        If rawBalance Is Nothing OrElse IsDBNull(rawBalance) OrElse Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
            Return
        End If
        ' Handled takes the painter's result, so the default cell drawing still runs whenever Draw
        ' returns False. The lines passed in may be Nothing when the register has a single
        ' currency.
        e.Handled = SilaAccountBalanceCellPainter.Draw(e.Cache, e.Bounds, e.Appearance,
                                                       VisibleRegisterLines(e.Node), rawBalance, e.CellText,
                                                       TreeList1.RightToLeft = System.Windows.Forms.RightToLeft.Yes)
    End Sub

    Private Sub PrepareRegisterFields(data As DataTable)
        Dim row As DataRow

        ' Dropping the cached display lines and resetting every balance cell to DBNull keeps
        ' values from the previous scope from being shown while the new read is pending.
        data.ExtendedProperties.Remove("RegisterCurrencyDisplayLines")
        If Not data.Columns.Contains(ChartBalanceField) Then
            data.Columns.Add(ChartBalanceField, GetType(Decimal))
        End If
        If SupportsCurrencyRegister AndAlso Not data.Columns.Contains(RegisterBalanceTextField) Then
            data.Columns.Add(RegisterBalanceTextField, GetType(String))
        End If
        For Each row In data.Rows
            row(ChartBalanceField) = DBNull.Value
            ' The text column is cleared whenever it exists, even if it was added during an
            ' earlier pass.
            If data.Columns.Contains(RegisterBalanceTextField) Then
                row(RegisterBalanceTextField) = DBNull.Value
            End If
        Next
    End Sub

    Protected Shared Sub CaptureChartFamilyMembership(rows As DataTable)
        ' Stores the account-to-parent map so that ReadDisplayedRegisterBalancesAsync can reuse it
        ' instead of rebuilding it.
        rows.ExtendedProperties("ChartAuthorizedParents") = ChartParents(rows)
    End Sub

    Private Shared Function ChartParents(rows As DataTable) As Dictionary(Of Long, Long)
        ' Rows whose TreeID is null or not positive are skipped, and a null parent maps to 0. A
        ' repeated TreeID makes ToDictionary throw.
        Return rows.Rows.Cast(Of DataRow)().
            Where(Function(row) Not row.IsNull("TreeID") AndAlso CLng(row("TreeID")) > 0).
            ToDictionary(Function(row) CLng(row("TreeID")),
                         Function(row) If(row.IsNull("TreeParentID"), 0L, CLng(row("TreeParentID"))))
    End Function

    Private Function ReadDisplayedRegisterBalancesAsync(source As String, rows As DataTable, token As Threading.CancellationToken) As Task(Of SilaAccountRegisterBalances)
        ' This query is deferred, so it is only enumerated on the non-chart path below.
        Dim accountRows = rows.Rows.Cast(Of DataRow)().
            Where(Function(row) Not row.IsNull("TreeID") AndAlso CLng(row("TreeID")) > 0)
        Dim currencyId As Long = CLng(OBJ.ToDec(SysCurrID, Nothing))
        ' The chart of accounts form reads family balances from the parent map, using the captured
        ' map or building a fresh one. Other forms send a flat array of positive account ids.
        If TypeOf Me Is FrmChartOfAccounts Then
            Dim authorizedParents = TryCast(rows.ExtendedProperties("ChartAuthorizedParents"), Dictionary(Of Long, Long))
            If authorizedParents Is Nothing Then
                authorizedParents = ChartParents(rows)
            End If
            Return SilaScopedAccountBalance.ReadChartFamilyBalancesAsync(
                source, authorizedParents, currencyId, RegisterCostCenter, RegisterHasMultipleCurrencies, token)
        End If
        Return SilaScopedAccountBalance.ReadRegisterBalancesAsync(
            source,
            accountRows.Select(Function(row) CLng(row("TreeID"))).ToArray(),
            currencyId,
            RegisterCostCenter,
            RegisterHasMultipleCurrencies, token)
    End Function

    Private Sub SetRegisterBalanceNullText(text As String)
        ' Both editors get the same placeholder, and the invalidate repaints the cells that are
        ' already visible.
        _chartBalanceEditor.NullText = text
        _registerCurrencyEditor.NullText = text
        TreeList1.Invalidate()
    End Sub

    Private Sub AttachChartBalanceScope(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The identity is recorded first so that the first timer tick compares against it. The
        ' timer polls once per second for scope changes that the branch event does not signal.
        _chartScopeIdentity = ChartScopeIdentity()
        AddHandler SilaBranchSession.WorkBranchChanged, AddressOf ChartBalanceScopeChanged
        _chartScopeTimer = New Timer() With {.Interval = 1000}
        AddHandler _chartScopeTimer.Tick, AddressOf ChartBalanceScopeTick
        _chartScopeTimer.Start()
        GuardChartBalanceColumns()
    End Sub

    Protected Sub ChartBalanceScopeTick(sender As Object, e As EventArgs)
        ' Because ChartBalanceScopeChanged stores the new identity, each change triggers only
        ' once.
        If _chartScopeIdentity <> ChartScopeIdentity() Then
            ChartBalanceScopeChanged(sender, e)
        End If
    End Sub

    Protected Overridable Function RefreshAccountRegisterScope() As Boolean
        ' The base form returns False, which makes a scope change refresh chart balances. A
        ' derived form returns True when it refreshes its own register.
        Return False
    End Function

    Private Sub ChartBalanceScopeChanged(sender As Object, e As EventArgs)
        ' Skips forms that are disposed or have no handle, since BeginInvoke needs a handle. The
        ' event may arrive on a different thread, so the call is marshalled to the UI thread.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If
        If InvokeRequired Then
            BeginInvoke(New Action(Of Object, EventArgs)(AddressOf ChartBalanceScopeChanged), sender, e)
            Return
        End If

        _chartScopeIdentity = ChartScopeIdentity()
        _chartPrintVersion += 1
        If Not RefreshAccountRegisterScope() Then
            RefreshChartBalancesAsync(TryCast(TreeList1.DataSource, DataTable))
        End If
        ' Disposal is checked again after the balance refresh and before the card currency refresh
        ' starts.
        If IsDisposed OrElse Disposing Then
            Return
        End If
        RefreshCardCurrencyBalancesAsync()
    End Sub

    Private Sub DisposeChartBalanceScope(sender As Object, e As EventArgs) Handles Me.Disposed
        Dim balanceCts As Threading.CancellationTokenSource

        ' All three counters are incremented, and the pending read is cancelled and disposed.
        _chartPrintVersion += 1
        _chartBalanceVersion += 1
        _currencyBalanceVersion += 1
        balanceCts = Threading.Interlocked.Exchange(_chartBalanceCts, Nothing)
        If balanceCts IsNot Nothing Then
            balanceCts.Cancel()
            balanceCts.Dispose()
        End If
        ' Unhooking the session event stops it from calling into this disposed form. Disposing the
        ' timer stops further ticks.
        RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf ChartBalanceScopeChanged
        If _chartScopeTimer IsNot Nothing Then
            _chartScopeTimer.Dispose()
        End If
        _chartBalanceEditor.Dispose()
        _registerCurrencyEditor.Dispose()
    End Sub

    Friend Sub OpenArchiveRecord(recordId As Long)
        Dim node = TreeList1.FindNodeByFieldValue("TreeID", recordId)
        If node Is Nothing Then
            ' Thrown when the account is not present in the current user's tree.
            Throw New InvalidOperationException("الحساب غير متاح في شجرة المستخدم الحالية.")
        End If
        TreeList1.FocusedNode = node
        ' Opens the editor through the edit button handler with Nothing arguments, so that handler
        ' must tolerate a null sender and null event args.
        BarTreeEdit_ItemClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Plain properties over backing fields, with no validation.
    ''' </summary>
    Property TempParentTreeID As Long
        Get
            Return _TempParentTreeID
        End Get
        Set(value As Long)
            _TempParentTreeID = value
        End Set
    End Property
    Property TempTreeName As String
        Get
            Return _TempTreeName
        End Get
        Set(value As String)
            _TempTreeName = value
        End Set
    End Property
    Property TempTreeType As String
        Get
            Return _TempTreeType
        End Get
        Set(value As String)
            _TempTreeType = value
        End Set
    End Property
    Property SavedTreeID As Long
        Get
            Return _SavedTreeID
        End Get
        Set(value As Long)
            _SavedTreeID = value
        End Set
    End Property
    Property ReturnSavedTreeOnSave As Boolean
        Get
            Return _ReturnSavedTreeOnSave
        End Get
        Set(value As Boolean)
            _ReturnSavedTreeOnSave = value
        End Set
    End Property
    Property EntryLicensePermission As String
        Get
            Return _EntryLicensePermission
        End Get
        Set(value As String)
            _EntryLicensePermission = value
        End Set
    End Property

    Private Sub TreeStatusNameChanged(sender As Object, e As EventArgs) Handles TreeName.TextChanged
        Dim current = TreeName.Text
        ' Comparing against the last seen text means only real changes count. The stored text
        ' updates even when nothing is reported, so later edits compare against the latest value.
        Dim changed = Not String.Equals(current, _treeStatusNameText, StringComparison.Ordinal)
        _treeStatusNameText = current
        ' Reported only while the form is visible, not loading, and the name box has focus, so
        ' text set in code does not mark the record edited.
        If changed AndAlso Visible AndAlso Not RecordStatus.IsLoading AndAlso TreeName.ContainsFocus Then
            RecordStatus.ReportEdited()
        End If
    End Sub

    Private Sub TreeStatusSelectionChanged(sender As Object, e As EventArgs) _
        Handles TreeParentID.EditValueChanged, TreeCostID.EditValueChanged, TreeCurrID.EditValueChanged, AccountClass.EditValueChanged, AccountClassManual.EditValueChanged, ShiftSettlementTreeID.EditValueChanged
        ' Unlike the name box, any change in these selectors marks the record edited while visible
        ' and not loading, even without focus.
        If Visible AndAlso Not RecordStatus.IsLoading Then
            RecordStatus.ReportEdited()
        End If
    End Sub
End Class
