' Grid data is refreshed asynchronously here, and after each await the code rechecks version
' counters and form state so that late results are dropped. RefreshSearchOtherBalancesAsync writes
' markers into a column of the table bound to the grid, but only if that table is still the grid's
' data source. ResolveSubLedgerScopeAsync resolves a pick scope and then sends its SQL as one
' batch, recording each statement's result-table position. It then trims the scope and hands the
' account groups to ApplySubLedgerScopeWith. The two Async Sub methods call
' RefreshCurrentGridAsync and report their own failures.
Imports System.Linq

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function RefreshSearchOtherBalancesAsync(data As DataTable, ids() As Long, source As String, version As Long, ct As Threading.CancellationToken) As System.Threading.Tasks.Task
        ' Stale or pointless calls stop here: a newer version means a later load has started, and
        ' markers are only shown beside the visible colTreeMelsavel column.
        If ids Is Nothing OrElse ids.Length = 0 OrElse IsFormUnavailable() OrElse version <> _searchBalanceVersion OrElse Not colTreeMelsavel.Visible Then Return
        Try
            ' The same period value is passed as both the start and the end arguments of the
            ' marker read.
            Dim periodId As Long = OBJ.ToDec(SysCurrID)
            Dim markers = Await SilaScopedAccountBalance.ReadOtherBalanceMarkersAsync(source, ids, periodId, periodId,
                                                                                      IsSysMultiCurr = True, Nothing, Nothing, Nothing, ct)
            ' Everything is checked again after the await, because the grid may have been rebound
            ' to another table or a newer load may have started while the read ran.
            If ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse version <> _searchBalanceVersion OrElse Not ReferenceEquals(GridControl1.DataSource, data) OrElse Not data.Columns.Contains(OtherBalancesColumn) Then Return
            ' An empty result matters only once the column has been shown; in that case the loop
            ' below still runs and clears the old markers.
            If markers.Count = 0 AndAlso Not _otherBalancesShown Then Return

            ' Batching the writes stops the grid from redrawing for each row, and the Finally
            ' block makes sure the update is closed even if a write throws.
            GridView1.BeginDataUpdate()
            Try
                For Each row As DataRow In data.Rows
                    Dim marker As String = Nothing
                    ' Rows with a null account, or an account missing from the dictionary, get
                    ' DBNull so that no marker from an earlier load survives. For markers {5:"x"},
                    ' the row for account 5 gets "x" and the row for account 7 gets DBNull.
                    If Not row.IsNull(BalanceAccountColumn) AndAlso markers.TryGetValue(CLng(row(BalanceAccountColumn)), marker) Then row(OtherBalancesColumn) = marker Else row(OtherBalancesColumn) = DBNull.Value
                Next
            Finally
                GridView1.EndDataUpdate()
            End Try

            ' Nothing here resets _otherBalancesShown, so later empty results leave the column
            ' visible but blank.
            If markers.Count > 0 AndAlso Not _otherBalancesShown Then
                _otherBalancesShown = True
                colOtherBalances.Visible = True
                ' The column is revealed only once and placed right after colTreeMelsavel.
                colOtherBalances.VisibleIndex = colTreeMelsavel.VisibleIndex + 1
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' Cancellation is ignored silently; any other failure is logged and not rethrown.
            VelratoFailureDiagnostics.Capture(ex, "AccountSearch.OtherBalances", "", Nothing)
        End Try
    End Function
    Private Async Sub RefreshAfterEscClear()
        ' Failures are handled here because an Async Sub has no caller to observe them.
        Try
            Await RefreshCurrentGridAsync(False)
        Catch ex As OperationCanceledException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            ' Errors are shown only while the form is still usable, so failures that happen during
            ' closing stay silent.
            If Not IsFormUnavailable() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", _
                    ex, "FrmSearchTree.RefreshAfterEscClear", Me, ex.Message, _
                    MessageBoxIcon.Exclamation, "")
            End If
        End Try
    End Sub
    Private Async Function AwaitSubLedgerScopeAsync() As System.Threading.Tasks.Task
        ' The field is copied into a local so that the same task is checked and awaited. A task
        ' that has already completed is not awaited, so its exception is not rethrown here.
        Dim subTask As System.Threading.Tasks.Task = _subLedgerScopeTask
        If subTask IsNot Nothing AndAlso Not subTask.IsCompleted Then Await subTask
    End Function
    ' =====================================================================
    ' حل SubLedgerScope بشكل غير متزامن.
    ' القراءة غير متزامنة، وتحديث الواجهة في نفس الخيط.
    ' =====================================================================
    Private Async Function ResolveSubLedgerScopeAsync() As System.Threading.Tasks.Task
        ' The flag is set before any await, so it stays true even if this call later returns early
        ' as stale.
        _subLedgerResolved = True
        ' After each await this version is compared with the field. If a newer resolve has
        ' started, or the form has been disposed, the method returns without applying anything.
        Dim version As Integer = _subLedgerScopeVersion
        Try
            _dialogCompanySource = VelratoReadOnlyDataLoader.CaptureCompanySource()
            _subLedgerOwnsRoots = False
            _subLedgerScope = Nothing
            _subLedgerCallerRoots = AllowedAccountRoots
            Dim showAll As Boolean = CanShowAllAccounts()
            Dim scope As VelratoSubLedgerPickScope = Nothing
            ' The scope lookup is skipped for groups-only mode, for fixed caller roots without
            ' parties, for a custom SQLQuery, or when there is no connection. When all accounts
            ' may be shown, an empty condition is passed.
            If Not (AccountGroupsOnly OrElse (AllowedAccountRoots IsNot Nothing AndAlso Not AllowParties) OrElse Not String.IsNullOrEmpty(SQLQuery) OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing) Then
                Try
                    scope = Await VelratoSubLedgerPickPolicy.ResolveForCachedAsync(OBJ.SQLconn.ConnectionString, SubLedgerRole, SubLedgerTypeHint, If(showAll, "", SQLConditional))
                Catch
                    scope = Nothing
                End Try
                If version <> _subLedgerScopeVersion OrElse IsDisposed Then Return
            End If

            ' Each index holds the position of its statement's table in the batch result, and -1
            ' means the statement was not sent. With no caller roots but with book roots and
            ' controls, book roots is 0 and controls is 1.
            Dim batch As New List(Of String)()
            Dim callerRootsIndex As Integer = -1
            Dim bookRootsIndex As Integer = -1
            Dim controlsIndex As Integer = -1
            Dim groupsIndex As Integer = -1
            If scope IsNot Nothing AndAlso Not showAll Then
                If _subLedgerCallerRoots IsNot Nothing Then
                    callerRootsIndex = batch.Count
                    batch.Add(PermittedRootsSql(_subLedgerCallerRoots).TrimStart(";"c))
                End If
                If BookAccountRoots IsNot Nothing Then
                    bookRootsIndex = batch.Count
                    batch.Add(PermittedRootsSql(BookAccountRoots).TrimStart(";"c))
                End If
            End If
            If scope IsNot Nothing AndAlso scope.Controls.Count > 0 Then
                controlsIndex = batch.Count
                batch.Add(VisibleControlsSql(scope.Controls))
            End If
            ' Groups are needed for financial-only mode, when there is no scope, or when the scope
            ' is not visible.
            Dim needGroups As Boolean = FinancialAccountsOnly OrElse scope Is Nothing OrElse Not scope.Visible
            Dim loadGroups As Boolean = needGroups AndAlso String.IsNullOrWhiteSpace(SQLQuery) AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing
            If loadGroups Then
                ' In financial-only mode with a scope, the groups are left out of the batch and
                ' fetched by a separate query further down.
                If Not FinancialAccountsOnly OrElse scope Is Nothing Then
                    groupsIndex = batch.Count
                    batch.Add(BuildAccountGroupsSql())
                End If
            End If

            Dim results As DataSet = Nothing
            If batch.Count > 0 Then
                Try
                    results = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataSetBatchAsync(batch.ToArray(), _dialogCompanySource, 30, Threading.CancellationToken.None)
                Catch
                    results = Nothing
                    ' If the batch fails, the scope is dropped as well, and the form carries on as
                    ' if there were no scope.
                    scope = Nothing
                End Try
                If version <> _subLedgerScopeVersion OrElse IsDisposed Then Return
            End If

            _subLedgerScope = scope
            Dim groups As DataTable = Nothing
            If results IsNot Nothing Then
                If callerRootsIndex >= 0 Then ApplyPermittedRoots(results.Tables(callerRootsIndex))
                If bookRootsIndex >= 0 Then ApplyPermittedRoots(results.Tables(bookRootsIndex))
                ' Only controls whose TreeID comes back from the query are kept. For controls 1, 2
                ' and 3 with rows 1 and 3 returned, control 2 is removed.
                If controlsIndex >= 0 AndAlso _subLedgerScope.Controls.Count > 0 Then
                    Dim visibleIds As New HashSet(Of Long)(results.Tables(controlsIndex).Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("TreeID"))))
                    _subLedgerScope.Controls.RemoveAll(Function(ctl) Not visibleIds.Contains(ctl.TreeID))
                End If
                If groupsIndex >= 0 Then groups = results.Tables(groupsIndex)
            End If

            ' This covers the financial-only-with-scope case that was left out of the batch.
            If groups Is Nothing AndAlso loadGroups AndAlso _subLedgerScope IsNot Nothing AndAlso FinancialAccountsOnly Then
                Try
                    groups = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(BuildAccountGroupsSql(), _dialogCompanySource, 30, Threading.CancellationToken.None)
                Catch
                    groups = Nothing
                End Try
                If version <> _subLedgerScopeVersion OrElse IsDisposed Then Return
            End If

            ApplySubLedgerScopeWith(groups)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "AccountSearch.SubLedgerScope", "", Nothing)
        End Try
    End Function
    Private Async Sub SubLedgerControl_EditValueChanged(sender As Object, e As EventArgs) Handles SubLedgerControl.EditValueChanged
        If _subLedgerBinding Then Exit Sub
        ' The handler does nothing while values are being bound in code, or when the scope does
        ' not own the roots.
        If Not _subLedgerOwnsRoots Then Exit Sub
        ' Paging, the hint and the selected values are reset before the reload so that nothing
        ' from the previous scope carries over.
        ResetSearchPaging()
        UpdateSubLedgerHint()
        ResetSelectedTreeValues()
        ' Before the form has finished loading, only the resets above take effect.
        If Not FormLoadOk Then Exit Sub
        Try
            Await RefreshCurrentGridAsync(True)
        Catch ex As OperationCanceledException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            If Not IsFormUnavailable() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", _
                    ex, "FrmSearchTree.SubLedgerControl_EditValueChanged", Me, ex.Message, _
                    MessageBoxIcon.Exclamation, "")
            End If
        End Try
        ' Focus returns to the search box whether the refresh succeeded or failed.
        TryFocusSearchBox()
    End Sub
End Class
