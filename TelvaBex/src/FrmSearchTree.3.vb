' Holds the tree search dialog's caller-set options, keeps per-session search state in a shared
' dictionary, and resolves a sub-ledger scope whenever the form is shown. Visibility drives the
' lifecycle: showing the form resets paging and selection and then resolves the scope, either
' synchronously or as a task. Hiding it releases the scope and resets most caller options.
' Remembered state is written to RememberedTreeStates under RememberedTreeStatesLock and restored
' in two steps: the search text before the first load, then the filter and focus once rows exist.
' Root restrictions narrow the scope's controls through a recursive SQL walk of the tree below the
' permitted roots.
Imports System.Globalization

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property TreeNumDoted As String
    Public Property TreeName As String
    Public Property TreeType As String
    Public Property TreeLevel As Long
    Public Property TreeMelsavel As Decimal
    Public Property TreeCurrID As Long
    Public Property SelectedTreeCostID As Long
    Public Property ChildOnly As Boolean
    Public Property SQLConditional As String
    Public Property SQLQuery As String
    Public Property InitialSearchText As String
    Friend Property InitialSearchScopeID As Long?
    ''' <summary>
    ''' Reads the live search text on each access, so it reflects edits made after the dialog
    ''' opened.
    ''' </summary>
    Friend ReadOnly Property DialogSearchText As String
        Get
            Return GetCurrentSearchText()
        End Get
    End Property
    Friend ReadOnly Property DialogSearchScopeID As Long?
        Get
            Return CType(ChosenSearchScopeID(), Long?)
        End Get
    End Property
    Public Property AllowedAccountRoots As Long()
    Public Property BookAccountRoots As Long()
    Public Property RequireLeafAccount As Boolean
    Friend Sub UseDocumentCardRoots(ParamArray roots As Long())
        UseCardRoots(CardRootMatch.ChartSetting, roots)
    End Sub
    ''' <summary>
    ''' UseCardRoots resets _requiredDocumentBookRoots to Nothing, so this assignment must come
    ''' after the call. The kept roots are positive and de-duplicated.
    ''' </summary>
    Friend Sub UseRestrictedDocumentRoots(ParamArray roots As Long())
        UseDocumentCardRoots(roots)
        _requiredDocumentBookRoots = roots.
            Where(Function(id) id > 0).
            Distinct().
            ToArray()
    End Sub
    ''' <summary>
    ''' Clears both root arrays first, so a previous call's restriction never carries over. Card
    ''' roots are kept only when the connection uses the membership view, after zero and negative
    ''' ids and duplicates are dropped, e.g. {5,0,5,-1} becomes {5}.
    ''' </summary>
    Friend Sub UseCardRoots(match As CardRootMatch, ParamArray roots As Long())
        _requiredDocumentBookRoots = Nothing
        _documentCardRoots = Nothing
        _cardRootMatch = match
        If SilaAccountCardMembership.UsesMembershipView(OBJ.SQLconn.ConnectionString) Then
            _documentCardRoots = roots.Where(Function(id) id > 0).Distinct().ToArray()
        End If
    End Sub
    ''' <summary>
    ''' The flag is True only if card roots are already active, so this must be called after
    ''' UseCardRoots or UseDocumentCardRoots to take effect.
    ''' </summary>
    Friend Sub UseCardCategoryPermissions(roots As Long())
        AllowedAccountRoots = roots
        _callerRootsAreCardCategories = _documentCardRoots IsNot Nothing
    End Sub
    Public Property AccountGroupsOnly As Boolean
    Friend Property MoveSourceTreeID As Long
    Public Property SubLedgerRole As VelratoSubLedgerPickRole
    Public Property SubLedgerTypeHint As String
    Public Property AllowParties As Boolean
    Public Property FinancialAccountsOnly As Boolean
    Public Property PartyCardsOnly As Boolean
    Public Property InitialSubLedgerControlID As Long
    Public Property SelectedPartyID As Long
    Public Property SelectedPartyName As String
    Public Property SelectedControlTreeID As Long
    Friend Property RememberStateKey As String
    ''' <summary>
    ''' Joins the caller key, permission and scope identities, connection string, role, ChildOnly
    ''' and both SQL filters with "|", so state saved under one user, database or filter is never
    ''' restored in another. Returns Nothing when no key is set or there is no connection, which
    ''' turns remembering off.
    ''' </summary>
    Private Function RememberedTreeStateKeyForSession() As String
        Return If(String.IsNullOrWhiteSpace(RememberStateKey) OrElse OBJ.SQLconn Is Nothing,
            Nothing,
            String.Join("|",
                RememberStateKey,
                VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
                VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
                OBJ.SQLconn.ConnectionString,
                CInt(SubLedgerRole).ToString(CultureInfo.InvariantCulture),
                ChildOnly.ToString(),
                If(SQLConditional, ""),
                If(SQLQuery, "")))
    End Function
    ''' <summary>
    ''' Returns 0 when the grid is empty or the focus sits on a non-data row such as a group row, so
    ''' 0 means nothing is focused.
    ''' </summary>
    Private Function FocusedSearchTreeID() As Long
        Return If(GridView1.RowCount = 0 OrElse Not GridView1.IsDataRow(GridView1.FocusedRowHandle),
            0,
            CLng(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeID), Nothing)))
    End Function
    ''' <summary>
    ''' Snapshots the text, column filter, focused tree id and scroll position. Any failure is
    ''' logged and not rethrown, so remembering never blocks the dialog.
    ''' </summary>
    Private Sub CaptureRememberedTreeState()
        Dim key = RememberedTreeStateKeyForSession()
        If key Is Nothing Then Return
        Try
            Dim state = New RememberedTreeSearchState With {
                .Text = GetCurrentSearchText(),
                .FilterString = If(GridView1.ActiveFilterString, ""),
                .FocusTreeID = FocusedSearchTreeID(),
                .TopRowIndex = GridView1.TopRowIndex
            }
            SyncLock RememberedTreeStatesLock
                RememberedTreeStates(key) = state
            End SyncLock
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchTree.CaptureRememberedState", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The key is computed before RememberStateKey is cleared, because afterwards the key function
    ''' returns Nothing and the entry could no longer be found.
    ''' </summary>
    Private Sub ForgetRememberedTreeState()
        _pendingRememberedTreeState = Nothing
        _suppressRememberCapture = True
        Dim key = RememberedTreeStateKeyForSession()
        If key IsNot Nothing Then
            SyncLock RememberedTreeStatesLock
                RememberedTreeStates.Remove(key)
            End SyncLock
        End If
        RememberStateKey = Nothing
    End Sub
    ''' <summary>
    ''' Skipped when the caller supplies InitialSearchText, so explicit text overrides remembered
    ''' text. Only the text is applied here; the filter and focus wait in
    ''' _pendingRememberedTreeState until rows are loaded.
    ''' </summary>
    Private Sub ApplyRememberedTreeStateBeforeFirstLoad()
        If Not String.IsNullOrEmpty(InitialSearchText) Then Return
        Dim key = RememberedTreeStateKeyForSession()
        Dim state As RememberedTreeSearchState = Nothing
        If key IsNot Nothing Then
            SyncLock RememberedTreeStatesLock
                RememberedTreeStates.TryGetValue(key, state)
            End SyncLock
        End If
        If state Is Nothing Then Return
        Try
            TxtSearch.Text = If(state.Text, "")
            _pendingRememberedTreeState = state
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchTree.ApplyRememberedState", "", Nothing)
        End Try
    End Sub
    Private Sub ApplyPendingRememberedTreeState()
        Dim state = _pendingRememberedTreeState
        If state Is Nothing Then Return
        ' Cleared before use, so the state is applied at most once, even if applying it throws.
        _pendingRememberedTreeState = Nothing
        If IsFormUnavailable() Then Return
        Try
            If Not String.IsNullOrEmpty(state.FilterString) Then GridView1.ActiveFilterString = state.FilterString
            If state.FocusTreeID <= 0 OrElse GridView1.RowCount = 0 Then Return
            For visibleIndex = 0 To GridView1.RowCount - 1
                Dim rowHandle = GridView1.GetVisibleRowHandle(visibleIndex)
                If Not GridView1.IsDataRow(rowHandle) Then Continue For
                If CLng(OBJ.ToDec(GridView1.GetRowCellValue(rowHandle, colTreeID), Nothing)) <> state.FocusTreeID Then Continue For
                GridView1.FocusedRowHandle = rowHandle
                ' Clamps the top row to the range 0 to visibleIndex so the focused row is not
                ' above the viewport. A saved top of 40 with the row at index 12 gives 12; a saved
                ' top of 5 stays 5.
                GridView1.TopRowIndex = Math.Max(0, Math.Min(state.TopRowIndex, visibleIndex))
                GridView1.MakeRowVisible(rowHandle)
                Exit For
            Next
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmSearchTree.ApplyRememberedFocus", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True if the text, find filter or column filter was non-empty. Only then is
    ''' remembered state forgotten, so a clear that changes nothing keeps it. Exceptions are
    ''' swallowed, and the result reflects only the steps done before the failure.
    ''' </summary>
    Private Function ClearRememberableSearchState() As Boolean
        Dim cleared = False
        Try
            If GetCurrentSearchText() <> "" Then
                TxtSearch.Text = ""
                cleared = True
            End If

            If GridView1.FindFilterText <> "" Then
                GridView1.ClearFindFilter()
                cleared = True
            End If

            If GridView1.ActiveFilterString <> "" Then
                GridView1.ActiveFilterString = ""
                cleared = True
            End If
        Catch
        End Try

        If cleared Then ForgetRememberedTreeState()
        Return cleared
    End Function
    Private Sub FrmSearchTree_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            _isFormClosing = False
            ' The last request signature and time are reset, so the first request of this showing
            ' is not compared with one from an earlier showing.
            ResetSearchPaging()
            _lastAppliedRequestSignature = ""
            _lastAppliedRequestUtc = Date.MinValue
            ResetSelectedTreeValues()
            If VelratoStartupPerformanceSwitches.AccountSearchScopeMemo Then
                EnsureSubLedgerScopeAsync()
            Else
                EnsureSubLedgerScope()
            End If
        Else
            ReleaseSubLedgerScope()
        End If
    End Sub
    ''' <summary>
    ''' Returns the caller options to their defaults, so a reused form starts clean.
    ''' AllowedAccountRoots, ChildOnly and the SQL filters are left as they are.
    ''' </summary>
    Private Sub ReleaseSubLedgerScope()
        _subLedgerScopeVersion += 1
        _subLedgerScopeTask = Nothing
        _subLedgerOwnsRoots = False
        _subLedgerResolved = False
        _subLedgerScope = Nothing
        SubLedgerRole = VelratoSubLedgerPickRole.Auto
        SubLedgerTypeHint = ""
        AllowParties = False
        FinancialAccountsOnly = False
        PartyCardsOnly = False
        InitialSubLedgerControlID = 0
        InitialSearchScopeID = Nothing
        BookAccountRoots = Nothing
        AccountGroupsOnly = False
        _documentCardRoots = Nothing
        _requiredDocumentBookRoots = Nothing
        _callerRootsAreCardCategories = False
        MoveSourceTreeID = 0
    End Sub
    Private Sub EnsureSubLedgerScope()
        If _subLedgerResolved Then Return
        ' Set before the work, so a re-entrant call during this showing returns at once.
        _subLedgerResolved = True
        _dialogCompanySource = VelratoReadOnlyDataLoader.CaptureCompanySource()
        _subLedgerOwnsRoots = False
        _subLedgerScope = Nothing
        _subLedgerCallerRoots = AllowedAccountRoots
        ' A scope is resolved only when groups-only mode is off, there is no root restriction or
        ' parties are allowed, no custom SQLQuery is set, and a connection exists.
        If Not AccountGroupsOnly AndAlso (AllowedAccountRoots Is Nothing OrElse AllowParties) AndAlso
           String.IsNullOrEmpty(SQLQuery) AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
            Try
                _subLedgerScope = VelratoSubLedgerPickPolicy.ResolveFor(
                    OBJ.SQLconn.ConnectionString,
                    SubLedgerRole,
                    SubLedgerTypeHint,
                    If(CanShowAllAccounts(), "", SQLConditional))
                ' Filtering by caller roots and then by book roots intersects them: a control
                ' survives only if it lies under both.
                If Not CanShowAllAccounts() Then FilterSubLedgerControlsByRoots(_subLedgerCallerRoots)
                If Not CanShowAllAccounts() Then FilterSubLedgerControlsByRoots(BookAccountRoots)
            Catch
                ' On any failure the scope is Nothing, and the dialog continues unscoped.
                _subLedgerScope = Nothing
            End Try
        End If
        If _subLedgerScope IsNot Nothing AndAlso _subLedgerScope.Controls.Count > 0 Then
            ' Keeps only controls that are not deleted, not hidden (unless the user may view
            ' hidden accounts), and that pass the cost filter. For example, with controls 10, 11
            ' and 12 where 11 is hidden, 10 and 12 remain.
            Dim visibleIds = New HashSet(Of Long)(OBJ.GetDataTable(
                "SELECT a.TreeID FROM dbo.TblTree a WHERE ISNULL(a.Del,0)=0 AND a.TreeID IN(" &
                String.Join(",", _subLedgerScope.Controls.Select(Function(c) c.TreeID.ToString(CultureInfo.InvariantCulture))) & ")" &
                If(CanViewHiddenAccounts(), "", " AND ISNULL(a.HideTree,0)=0") & BuildTreeCostQuery()
            ).Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("TreeID"))))
            _subLedgerScope.Controls.RemoveAll(Function(c) Not visibleIds.Contains(c.TreeID))
        End If
        ApplySubLedgerScope()
    End Sub

    Private Function EnsureSubLedgerScopeAsync() As Task
        ' Once resolved, returns the stored task or a completed one, so repeated calls share one
        ' resolution.
        If _subLedgerResolved Then Return If(_subLedgerScopeTask, Task.CompletedTask)
        _subLedgerScopeTask = ResolveSubLedgerScopeAsync()
        Return _subLedgerScopeTask
    End Function
    Private Function VisibleControlsSql(controls As IEnumerable(Of SilaSubLedgerControl)) As String
        Return "SELECT a.TreeID FROM dbo.TblTree a WHERE ISNULL(a.Del,0)=0 AND a.TreeID IN(" &
            String.Join(",", controls.Select(Function(c) c.TreeID.ToString(CultureInfo.InvariantCulture))) & ")" &
            If(CanViewHiddenAccounts(), "", " AND ISNULL(a.HideTree,0)=0") & BuildTreeCostQuery()
    End Function
    ''' <summary>
    ''' The recursive CTE yields the listed roots plus every descendant through TreeParentID, capped
    ''' at 100 recursion levels. An empty array becomes IN(0).
    ''' </summary>
    Private Shared Function PermittedRootsSql(roots As Long()) As String
        Dim values = If(roots.Length = 0, "0",
            String.Join(",", roots.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))))
        Return ";WITH permitted AS(" &
            "SELECT TreeID FROM dbo.TblTree WHERE TreeID IN(" & values & ") " &
            "UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN permitted p ON t.TreeParentID=p.TreeID" &
            ") SELECT TreeID FROM permitted OPTION(MAXRECURSION 100)"
    End Function
    Private Sub ApplyPermittedRoots(allowed As DataTable)
        If _subLedgerScope IsNot Nothing Then
            ' Keeps controls whose TreeID is in the permitted set. If none remain, it sets the
            ' scope's Notice text for display.
            Dim allowedIds = New HashSet(Of Long)(allowed.AsEnumerable().Select(Function(r) CLng(OBJ.ToDec(r("TreeID"), Nothing))))
            _subLedgerScope.Controls.RemoveAll(Function(c) Not allowedIds.Contains(c.TreeID))
            If _subLedgerScope.Controls.Count = 0 Then _subLedgerScope.Notice = "لا يوجد حساب مالي مسموح للأستاذ المساعد ضمن نطاق هذا المستند."
        End If
    End Sub
    Private Sub FilterSubLedgerControlsByRoots(roots As Long())
        ' Nothing roots means no restriction, so no query runs.
        If roots Is Nothing OrElse _subLedgerScope Is Nothing Then Return
        ApplyPermittedRoots(OBJ.GetDataTable(PermittedRootsSql(roots)))
    End Sub
    Private Sub ApplySubLedgerScope()
        ApplySubLedgerScopeWith(Nothing)
    End Sub
End Class
