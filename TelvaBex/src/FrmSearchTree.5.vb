' Builds the SQL for the account search grid and turns the row a user picks into the dialog's
' result fields. Every grid or availability query goes through BuildAccountSql. It resets the
' shared ancestor-expansion fields, runs a body builder whose " AND ..." predicates record root
' accounts in _ancestorRoots, and only then writes the accountAncestors CTE those predicates refer
' to. A choice is accepted only after IsAccountResultAvailable reruns the unpaged grid body for
' that account. After that, the Tree* and Selected* fields are filled from the account row. Paging
' state lives in the offset fields cleared by ResetSearchPaging.
Imports System.Collections.Generic
Imports System.Data
Imports System.Security.Cryptography
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary> Takes the account chosen for a party as the result, after checking that it is still
    ''' available within the search scope. Returns False when it is not. </summary>
    Private Function SelectAccountForParty(chosenTreeID As Long, partyID As Long, partyName As String) As Boolean
        ' The availability check runs first, so an account outside the current scope, or a company
        ' change that closes the form, rejects the choice before any row is read.
        If Not IsAccountResultAvailable(chosenTreeID) Then Return False
        Dim tbl As DataTable = OBJ.GetDataTable("SELECT TreeID,TreeParentID,TreeNum,TreeNumDoted,TreeName,TreeType,TreeLevel,ISNULL(TreeMelsavel,0) AS TreeMelsavel,TreeCurrID FROM TblTree WHERE TreeID=" & chosenTreeID.ToString(System.Globalization.CultureInfo.InvariantCulture) _
                                       & " AND ISNULL(Del,0)<>1")
        ' Returning here leaves every result field untouched, because all assignments come after
        ' this check.
        If tbl Is Nothing OrElse tbl.Rows.Count = 0 Then
            XtraMessageBox.Show("الحساب التحليلي للبطاقة لم يعد موجودًا في دليل الحسابات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim row As DataRow = tbl.Rows(0)
        TreeID = chosenTreeID
        TreeParentID = OBJ.ToDec(row("TreeParentID"))
        TreeNum = OBJ.ToDec(row("TreeNum"))
        TreeNumDoted = Convert.ToString(row("TreeNumDoted")).Trim()
        ' The fallback text is "number - name" built from the row; for TreeNum 1201 and TreeName
        ' "Cash" it is "1201 - Cash".
        TreeName = VelratoPartyLinkService.AccountDisplayName(OBJ.SQLconn.ConnectionString,
                                                           chosenTreeID,
                                                           Convert.ToString(row("TreeNum")).Trim() & " - " & Convert.ToString(row("TreeName")).Trim())
        TreeType = Convert.ToString(row("TreeType")).Trim()
        TreeLevel = OBJ.ToDec(row("TreeLevel"))
        TreeMelsavel = OBJ.ToDec(row("TreeMelsavel"))
        TreeCurrID = OBJ.ToDec(row("TreeCurrID"))
        SelectedPartyID = partyID
        SelectedPartyName = partyName
        ' Math.Max turns a negative control ID into zero; for example, -1 is stored as 0.
        SelectedControlTreeID = Math.Max(0L, ChosenSubLedgerControlID())
        Return True
    End Function

    ''' <summary> Selects the party without a detailed account: the control account is kept as the parent
    ''' and the currency is the system currency. </summary>
    Private Sub SelectPendingParty(partyID As Long, partyName As String, controlTreeID As Long)
        ' A TreeID of 0 marks that no account is selected, and TreeParentID carries the control
        ' account instead.
        TreeID = 0L : TreeParentID = controlTreeID : TreeNum = 0L
        TreeNumDoted = ""
        TreeName = partyName
        TreeType = "" : TreeLevel = 0L : TreeMelsavel = Decimal.Zero
        TreeCurrID = OBJ.ToDec(SysCurrID)
        SelectedPartyID = partyID : SelectedPartyName = partyName : SelectedControlTreeID = controlTreeID
    End Sub

    ''' <summary>
    ''' The count is wrapped by BuildAccountSql, so the CTEs gathered while building the body are
    ''' prepended exactly as they are for the grid.
    ''' </summary>
    Private Function AccountAvailabilitySql(id As Long) As String
        ' This reuses the unpaged grid body with the account number as the search text.
        ' Availability is therefore judged by the same scope, permission and sub-ledger predicates
        ' as the grid.
        ' The body's closing ORDER BY and OPTION can't stand inside a derived table: the count leaves them out and
        ' takes the OPTION itself.
        Return BuildAccountSql(Function()
                                   ' The body is built unpaged, so the OFFSET of the current grid
                                   ' page cannot hide the account from the count.
                                   Dim body = BuildAccountGridBody(AccountNumberSearchText(id), False)
                                   ' Cutting at the last " ORDER BY " drops the ordering and the
                                   ' body's own OPTION; both grid body branches put that clause
                                   ' last.
                                   Return "SELECT COUNT(*) AS N FROM (" & body.Substring(0, body.LastIndexOf(" ORDER BY ", StringComparison.Ordinal)) & ") scoped OPTION(MAXRECURSION 100)"
                               End Function)
    End Function

    ' The account's number as search text. An account that no longer exists gets a word that
    ' matches no account, so it is judged unavailable rather than matching everything.
    Private Function AccountNumberSearchText(id As Long) As String
        ' Opens its own connection, which the Using block disposes once the number is read.
        Using c As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
            c.Open()
            ' The number goes through the same normalization as typed text, so it splits into the
            ' same search terms the grid would produce.
            Dim number = NormalizeSearchText(Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "SELECT TreeNum FROM dbo.TblTree WHERE TreeID=@t", "@t", id)))
            ' A missing or blank number becomes a 32-character hex GUID text.
            Return If(number = "", Guid.NewGuid().ToString("N"), number)
        End Using
    End Function

    Private Function IsAccountResultAvailable(id As Long) As Boolean
        ' A company change has already closed the form inside SearchCompanyUnchanged, so no
        ' availability message is shown.
        If Not SearchCompanyUnchanged() Then Return False
        If OBJ.ToDec(OBJ.GetValue(AccountAvailabilitySql(id), "N")) > 0 Then Return True
        XtraMessageBox.Show("الحساب لم يعد متاحًا ضمن نطاق البحث وصلاحياتك. أعد اختيار الحساب.", "رسالة",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    Public Sub ClearSelectedTreeResult()
        ResetSelectedTreeValues()
    End Sub

    ''' <summary>
    ''' Called before the form is shown again. It clears the closing flag and the previous result so
    ''' that a reused form starts empty.
    ''' </summary>
    Public Sub PrepareForDialog(Optional searchText As String = Nothing)
        _isFormClosing = False
        ClearSelectedTreeResult()

        ' Nothing keeps the current search box text, while an empty string is still written to the
        ' box.
        If searchText Is Nothing Then Return

        InitialSearchText = searchText
        If TxtSearch IsNot Nothing AndAlso Not TxtSearch.IsDisposed Then
            TxtSearch.Text = searchText
            ' Puts the caret after the text so typing continues at the end.
            TxtSearch.SelectionStart = TxtSearch.Text.Length
        End If
    End Sub

    Private Sub EnsureGridFormattingInitialized()

        ' The guard makes the setup run once, so repeated calls don't add more repository items.
        If _gridFormattingInitialized Then
            Return
        End If

        GridView1.OptionsView.RowAutoHeight = True

        ' One memo editor is shared by every column. Together with RowAutoHeight, long wrapped
        ' text makes the row taller instead of being cut off.
        _treeMemoEdit = New RepositoryItemMemoEdit()
        GridControl1.RepositoryItems.Add(_treeMemoEdit)

        For Each c As GridColumn In GridView1.Columns
            Dim Col = GridView1.Columns.ColumnByName(c.Name)
            If Col Is Nothing Then Continue For

            Col.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
            Col.ColumnEdit = _treeMemoEdit
        Next

        _gridFormattingInitialized = True

    End Sub

    Private Function GetCurrentSearchText() As String
        ' A missing or disposed search box reads as empty text, so search building still works
        ' while the form closes.
        If TxtSearch Is Nothing OrElse TxtSearch.IsDisposed Then
            Return String.Empty
        End If

        Return TxtSearch.Text.Trim()
    End Function

    Private Function NormalizeSearchText(searchText As String) As String
        ' Null becomes empty. Otherwise hyphens become spaces, so "12-05 cash" yields the terms
        ' "12", "05" and "cash" once split.
        Dim search = If(searchText, String.Empty).Trim()
        If search = String.Empty Then
            Return String.Empty
        End If

        Return NormalizeArabicText(search.Replace("-", " "))
    End Function

    Private Function BuildSearchConditions(normalizedSearchText As String, useJoinedTreeDetails As Boolean) As List(Of String)
        Dim conditions As New List(Of String)

        ' No text yields no conditions, so the caller adds no search filter at all.
        If String.IsNullOrWhiteSpace(normalizedSearchText) Then
            Return conditions
        End If

        ' Each term becomes one parenthesized OR over all fields, and the caller joins the groups
        ' with AND. "12 cash" therefore needs both terms to appear, each in some field.
        Dim terms = normalizedSearchText.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim fields As String()
        ' The joined variant reads the detail columns from alias b; the other reads every column
        ' from alias a.
        If useJoinedTreeDetails Then
            fields = {"a.TreeName", "a.TreeNum", "b.MobileNo", "b.TreeNote", "b.TreeGroup", "b.TreeAddress", "b.TreeDetails", "b.TreeNat", "b.TreeCity", "b.TreeLocation", "b.TreeIdNumber", "b.CarName", "b.CarIDNo", "b.CarColor", "b.CarCountry", "b.CarMeter", "b.CarYearMade", "b.CarEngine", "b.CarMoreInfo"}
        Else
            fields = {"a.TreeName", "a.TreeNum", "a.TreeNum", "a.MobileNo", "a.TreeNote", "a.TreeGroup", "a.TreeAddress", "a.TreeDetails", "a.TreeNat", "a.TreeCity", "a.TreeLocation", "a.TreeIdNumber", "a.CarName", "a.CarIDNo", "a.CarColor", "a.CarCountry", "a.CarMeter", "a.CarYearMade", "a.CarEngine", "a.CarMoreInfo"}
        End If

        For Each term In terms
            ' A term that is empty after escaping adds no condition.
            Dim search = VelratoSqlText.EscapeLikeText(term.Trim())
            If search = String.Empty Then Continue For

            Dim parts = New List(Of String)()
            For Each field In fields
                parts.Add(field & " LIKE N'%" & search & "%'")
            Next

            conditions.Add("( " & String.Join(" OR ", parts) & " )")
        Next

        Return conditions
    End Function

    ''' <summary> The selection predicate of the grid: tree type 2 excludes the first level; hidden accounts
    ''' show only when allowed; a cost filter keeps the accounts of that cost or those shown in all costs;
    ''' and when <paramref name="leafOnly"/> is set only leaf accounts are kept. </summary>
    Friend Shared Function NativeSelectionPredicate(treeType As Long, showHidden As Boolean,
                                                    filterByCost As Boolean, cost As Long, leafOnly As Boolean) As String
        ' Each fragment starts with " AND ", so the result is appended to a query that already has
        ' a WHERE clause.
        Dim predicate As String = ""
        If treeType = 2 Then
            predicate &= " AND a.TreeLevel>1"
        End If
        If Not showHidden Then
            predicate &= " AND a.HideTree=0 "
        End If
        ' A cost of zero adds no cost filter even when filtering is requested.
        If filterByCost AndAlso cost <> 0 Then
            predicate &= " AND (a.TreeCostID=" & cost.ToString(System.Globalization.CultureInfo.InvariantCulture) _
                              & " OR a.ChShowInAllTreeCost=1) "
        End If
        If leafOnly Then
            ' Any child row, whether deleted or not, makes an account a non-leaf here.
            predicate &= " AND NOT EXISTS(SELECT 1 FROM dbo.TblTree children WHERE children.TreeParentID=a.TreeID) "
        End If
        Return predicate
    End Function

    Private Function BuildTreeCostQuery() As String
        ' Tree type 1 and showHidden True suppress the level and hidden filters, so only the cost
        ' clause is produced.
        If ProgDr("ShowTreeAsTreeCost") = 1 AndAlso SelectedTreeCostID <> 0 Then
            Return NativeSelectionPredicate(1, True, True, SelectedTreeCostID, False)
        End If

        Return String.Empty
    End Function

    ''' <summary> On a financial-account search only the accounts linked to the allowed subledger controls, or
    ''' leaf accounts not linked to any party, are kept. </summary>
    Private Function FinancialAccountPredicate() As String
        ' Returns nothing unless a financial-account search has an enabled subledger scope.
        If Not FinancialAccountsOnly OrElse _subLedgerScope Is Nothing OrElse Not _subLedgerScope.Enabled Then Return ""
        Dim controls = VelratoPartyLinkService.EligibleControls(_subLedgerScope, SubLedgerRole, SubLedgerTypeHint) _
            .Where(Function(c) VelratoSubLedgerPickPolicy.CanPickType(SilaSubLedgerControlService.PartyTypePermission(c.PartyType))) _
            .ToList()
        ' With no eligible controls, the list becomes "0" so the IN clause stays valid SQL.
        Dim ids As String = If(controls.Count = 0, "0", String.Join(",", controls.Select(Function(c) c.TreeID.ToString(System.Globalization.CultureInfo.InvariantCulture))))
        ' Besides the listed controls, it keeps leaf accounts that no live party link uses and
        ' that no live party uses as its customer or supplier account.
        Return " AND (a.TreeID IN(" & ids & ") OR (NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=a.TreeID)" _
               & " AND NOT EXISTS(SELECT 1 FROM dbo.TblPartyLink pl WHERE pl.TreeID=a.TreeID AND pl.Del=0)" _
               & " AND NOT EXISTS(SELECT 1 FROM dbo.TblParty pp WHERE pp.Del=0 AND (pp.CustomerTreeID=a.TreeID OR pp.SupplierTreeID=a.TreeID))))"
    End Function

    Private Function BuildFillGridSql(Optional normalizedSearchText As String = Nothing) As String
        ' The grid fill is always paged.
        Return BuildAccountGridSql(normalizedSearchText, True)
    End Function

    Private Function BuildAccountGridSql(normalizedSearchText As String, paged As Boolean) As String
        Return BuildAccountSql(Function() BuildAccountGridBody(normalizedSearchText, paged))
    End Function

    Private Function BuildAccountGridBody(normalizedSearchText As String, paged As Boolean) As String
        ' Nothing means read the search box; an empty string passed in stays empty.
        Dim searchText = If(normalizedSearchText, NormalizeSearchText(GetCurrentSearchText()))

        ' A caller-supplied query gets the predicates appended directly, so it must end where an "
        ' AND " condition can follow. A trailing semicolon is removed first.
        If Not IsAllAccountsScope() AndAlso Not String.IsNullOrWhiteSpace(SQLQuery) Then
            Dim query = SQLQuery.Trim().TrimEnd(";"c) & NativeSelectionPredicate(SelectionTreeType(), CanViewHiddenAccounts(), False, 0L, RequireLeafAccount) _
                & BuildTreeCostQuery() & ScopeAccountPredicate()
            Dim searchConditions = BuildSearchConditions(searchText, False)
            If searchConditions.Count > 0 Then
                query &= " AND " & String.Join(" AND ", searchConditions)
            End If

            ' The derived table lets ORDER BY and paging apply to the caller's query as a whole.
            Return "SELECT * FROM (" & query & ") scoped " &
                "ORDER BY scoped.TreeNum,scoped.TreeID" & AccountPageClause(paged) & " OPTION(MAXRECURSION 100)"
        End If

        ' TreeName is shown as "number - name", and TreeMelsavel is returned as text formatted
        ' with three decimals.
        Dim colums = "(CONVERT(nvarchar(100),a.TreeNum)+N' - '+a.TreeName) AS TreeName,a.TreeNumDoted,a.TreeLevel,a.TreeCurrID,FORMAT(ISNULL(a.TreeMelsavel,0),'n3') AS TreeMelsavel,ISNULL(a.TreeName_3,a.TreeName) AS TreeParentName,a.TreeID,a.TreeParentID,a.TreeNum,a.TreeType"
        ' Adds the ten ancestor level columns, TreeID_1/TreeName_1 through TreeID_10/TreeName_10,
        ' exposed by NativeAccountSource.
        For x = 1 To 10
            colums &= ",a.TreeID_" & x.ToString & ",a.TreeName_" & x.ToString
        Next

        ' On a financial-account search list the allowed subledger controls first.
        Dim preferredAccountOrdering = "a.TreeNum,a.TreeID"
        If FinancialAccountsOnly AndAlso _subLedgerScope IsNot Nothing Then
            Dim controls = VelratoPartyLinkService.EligibleControls(_subLedgerScope, SubLedgerRole, SubLedgerTypeHint)
            If controls.Count > 0 Then
                ' The CASE sorts eligible controls as 0 and all other accounts as 1, so controls
                ' come first and each group stays in number order.
                preferredAccountOrdering = "CASE WHEN a.TreeID IN(" &
                                           String.Join(",", controls.Select(Function(c) c.TreeID.ToString())) &
                                           ") THEN 0 ELSE 1 END," & preferredAccountOrdering
            End If
        End If

        Return "SELECT " & colums &
               NativeAccountSource() &
               NativeAccountConditions(searchText, True) &
               If(PartyCardsOnly, " AND 1=0", "") &
               " ORDER BY " & preferredAccountOrdering & AccountPageClause(paged) & " OPTION(MAXRECURSION 100)"
    End Function

    Private Function AccountPageClause(paged As Boolean) As String
        If Not paged Then
            Return ""
        End If

        ' OFFSET needs the ORDER BY that both body branches place just before this clause. With
        ' offset 0, rows 1 to 101 are fetched.
        Return " OFFSET " & _accountPageOffset.ToString(System.Globalization.CultureInfo.InvariantCulture) &
               " ROWS FETCH NEXT " & (101).ToString() & " ROWS ONLY"
    End Function

    ''' <summary> Drop any paging cursor so the next load starts from the first page. </summary>
    Private Sub ResetSearchPaging()
        _accountPageOffset = 0
        _partyPageOffset = 0
        _nextAccountPageOffset = 0
        _nextPartyPageOffset = 0
        _appendPage = False
        ' Clearing the key too means the next search cannot be taken for a continuation of the old
        ' one.
        _pagingSearchKey = ""
    End Sub

    Private Shared Function SearchSourceSignature(source As String, query As String) As String
        Using hasher = SHA256.Create()
            ' The SHA-256 of the source is 32 bytes, so the base64 part is always 44 characters.
            ' Equal source and query pairs give equal signatures.
            Return Convert.ToBase64String(hasher.ComputeHash(Encoding.UTF8.GetBytes(source))) & "|" & query
        End Using
    End Function

    Private Function SearchCompanyUnchanged() As Boolean
        ' An empty captured source means there is nothing to compare against, so the search counts
        ' as unchanged.
        If _dialogCompanySource = "" OrElse
           String.Equals(_dialogCompanySource, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) Then
            Return True
        End If

        ' On a change, the result is cleared and the grid unbound before the form closes, so no
        ' stale row from the old company can be returned.
        ResetSelectedTreeValues()

        GridControl1.DataSource = Nothing

        XtraMessageBox.Show("تغيرت الشركة أثناء البحث. أعد فتح البحث من المستند الحالي.", "رسالة", MessageBoxButtons.OK,
                            MessageBoxIcon.Information)

        Close()

        Return False
    End Function

    ''' <summary> Builds the account search SQL inside an isolated window of the ancestor-expansion state, so
    ''' nested builds cannot leak their roots, group level or switches into each other.
    ''' <paramref name="groupLevel"/> lets a group read expand only the groups at that tree level. </summary>
    Private Function BuildAccountSql(buildBody As Func(Of String), Optional groupLevel As Integer = -1) As String
        ' Snapshot of the shared build state. The Finally block restores it even on an exception,
        ' so a nested build, such as an availability count, hands the outer build back its own
        ' roots and switches.
        Dim roots = _ancestorRoots, level = _ancestorGroupLevel, memo = _buildPermissionMemo
        Dim showAll = _buildShowAll, showHidden = _buildShowHidden
        ' A fresh set collects the roots that RootAccountPredicate adds while the body is built.
        _ancestorRoots = New SortedSet(Of Long)()
        _ancestorGroupLevel = groupLevel
        _buildPermissionMemo = VelratoStartupPerformanceSwitches.AccountSearchScopeMemo
        _buildShowAll = Nothing
        _buildShowHidden = Nothing
        Try
            ' The body must be built before the CTE, since building it is what fills
            ' _ancestorRoots.
            Dim body = buildBody()

            Dim ctes = AccountAncestorsCte()

            ' This recursive CTE follows CardParentOverrideID where set and TreeParentID
            ' otherwise. It is written only under the same conditions in which
            ' CallerScopePredicate refers to it.
            If _callerRootsAreCardCategories AndAlso AllowedAccountRoots IsNot Nothing AndAlso AllowedAccountRoots.Length > 0 Then
                Dim rootList = String.Join(",", AllowedAccountRoots.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                ' Starts the WITH clause when no ancestor CTE was written, and otherwise appends
                ' with a comma.
                ctes &= If(ctes.Length = 0, "WITH ", ", ") &
                        "permittedCardAccounts AS(SELECT TreeID FROM dbo.TblTree WHERE TreeID IN(" & rootList &
                        ") UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN permittedCardAccounts p ON COALESCE(t.CardParentOverrideID,t.TreeParentID)=p.TreeID) "
            End If

            Return ctes & body
        Finally
            _ancestorRoots = roots
            _ancestorGroupLevel = level
            _buildPermissionMemo = memo
            _buildShowAll = showAll
            _buildShowHidden = showHidden
        End Try
    End Function

    ''' <summary> The accountAncestors CTE. Without <see cref="VelratoStartupPerformanceSwitches.AccountSearchScopeMemo"/>
    ''' it spans every account; with it, only the roots gathered by the predicates and, when a group level is
    ''' set, the groups at that level. With neither, no CTE is written. </summary>
    Private Function AccountAncestorsCte() As String
        ' Without the switch, the CTE pairs every account with itself and with each of its
        ' ancestors, whatever roots were gathered.
        If Not VelratoStartupPerformanceSwitches.AccountSearchScopeMemo OrElse _ancestorRoots Is Nothing Then
            Return "WITH accountAncestors AS(SELECT TreeID,TreeID AS AncestorID FROM dbo.TblTree UNION ALL SELECT t.TreeID,p.AncestorID" &
                   " FROM dbo.TblTree t JOIN accountAncestors p ON t.TreeParentID=p.TreeID) "
        End If
        Dim rootsFilter As String = If(_ancestorRoots.Count <= 0, "", "TreeID IN(" & String.Join(",", _ancestorRoots.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture))) & ")")
        Dim level As String = If(_ancestorGroupLevel >= 0, "TreeLevel=" & _ancestorGroupLevel.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)=0", "")
        ' No roots and no level means no RootAccountPredicate added a reference, so the CTE can be
        ' left out.
        If rootsFilter = "" AndAlso level = "" Then Return ""
        ' Roots {5,9} with level 2 give "TreeID IN(5,9) OR (TreeLevel=2 AND ISNULL(Del,0)=0)".
        Dim both As String = If(rootsFilter = "", level, If(level = "", rootsFilter, rootsFilter & " OR (" & level & ")"))
        Return "WITH accountAncestors AS(SELECT TreeID,TreeID AS AncestorID FROM dbo.TblTree WHERE " & both &
               " UNION ALL SELECT t.TreeID,p.AncestorID" &
               " FROM dbo.TblTree t JOIN accountAncestors p ON t.TreeParentID=p.TreeID) "
    End Function

    Private Function NativeAccountSource() As String
        ' Reads TblTree joined with ViewTree for the ancestor columns.
        Dim selectedColumns As New List(Of String)
        For x = 1 To 10
            selectedColumns.Add("h.TreeID_" & x.ToString)
            selectedColumns.Add("h.TreeName_" & x.ToString)
        Next

        Dim source As String
        ' These modes left-join ViewTree so accounts without a ViewTree row are kept; otherwise
        ' the inner join drops them.
        If FinancialAccountsOnly OrElse AccountGroupsOnly OrElse _documentCardRoots IsNot Nothing OrElse IsAllAccountsScope() Then
            source = "TblTree b LEFT JOIN ViewTree h ON h.TreeID=b.TreeID"
        Else
            source = "ViewTree h JOIN TblTree b ON b.TreeID=h.TreeID"
        End If

        ' The derived table is aliased a and exposes every TblTree column plus the ancestor
        ' columns that the predicates and the column list use.
        Return " FROM (SELECT b.*," & String.Join(",", selectedColumns) & " FROM " & source & ") a "
    End Function

    Private Function ScopeAccountPredicate(Optional includeSelection As Boolean = True) As String
        ' The "display all accounts" switch bypasses every searchable-account scope and the
        ' chart-group dropdown selection. Document card categories remain the narrower scope
        ' for a party booking.
        If includeSelection AndAlso IsAllAccountsScope() Then
            ' Even in all-accounts mode, document card categories still narrow a party booking
            ' when caller roots exist.
            Return If(_documentCardRoots IsNot Nothing AndAlso AllowedAccountRoots IsNot Nothing, CallerScopePredicate(), "")
        End If

        ' With no scope chosen and without permission to show all accounts, nothing is searchable.
        If includeSelection AndAlso ChosenSearchScopeID() = 0 AndAlso Not CanShowAllAccounts() Then
            Return " AND 1=0"
        End If

        Dim rootPredicate = ""

        If AllowedAccountRoots IsNot Nothing Then
            rootPredicate &= CallerScopePredicate()
        End If

        ' Book roots apply when the user may not show all accounts, or when the chosen scope is
        ' -1.
        If BookAccountRoots IsNot Nothing AndAlso (Not CanShowAllAccounts() OrElse (includeSelection AndAlso ChosenSearchScopeID() = -1)) Then
            rootPredicate &= RootAccountPredicate(BookAccountRoots)
        End If

        If FinancialAccountsOnly AndAlso _subLedgerScope IsNot Nothing AndAlso _subLedgerScope.Mode <> VelratoSubLedgerPickMode.Disabled Then
            Dim controlRoots = VelratoPartyLinkService.EligibleControls(_subLedgerScope, SubLedgerRole, SubLedgerTypeHint) _
                .Select(Function(c) c.TreeID).ToArray()
            ' The allowed controls bound the accounts themselves; in the exact mode only the controls are kept.
            rootPredicate &= RootAccountPredicate(controlRoots)
            If _subLedgerScope.Mode = VelratoSubLedgerPickMode.AllowedControlsExactOnly Then
                ' With no controls, this becomes IN(0) and stays valid SQL.
                rootPredicate &= " AND a.TreeID IN(" & If(controlRoots.Length = 0, "0", String.Join(",", controlRoots)) & ")"
            End If
        End If

        ' Each part appended below adds another AND condition, so every scope can only narrow the
        ' result further.
        If includeSelection Then

            If _scopeChartGroups Then

                Dim chosenGroupID As Long = ChosenSearchScopeID()

                If chosenGroupID > 0 Then
                    ' A chosen group that is no longer in the dropdown's list yields no accounts.
                    Dim dataSource = TryCast(SubLedgerControl.Properties.DataSource, List(Of VelratoSubLedgerLookupRow))
                    If dataSource Is Nothing OrElse Not dataSource.Any(Function(g) g.TreeID = chosenGroupID) Then
                        Return rootPredicate & " AND 1=0"
                    End If
                    ' The chosen group keeps itself and its descendants.
                    rootPredicate &= RootAccountPredicate({chosenGroupID})
                End If

                ' "Empty" selection: without the permission, show no accounts; with it, the scope set is kept as is.
                If chosenGroupID = 0 AndAlso Not CanShowAllAccounts() Then
                    rootPredicate &= " AND 1=0"

                End If

            Else

                Dim selectedRoots = SubLedgerRoots()
                ' Nothing from SubLedgerRoots adds no restriction.
                If selectedRoots IsNot Nothing Then
                    rootPredicate &= RootAccountPredicate(selectedRoots)
                End If

            End If

        End If

        Return rootPredicate
    End Function

    Private Function CallerScopePredicate() As String
        If Not _callerRootsAreCardCategories Then
            Return RootAccountPredicate(AllowedAccountRoots)
        End If
        ' An empty category list matches no accounts; otherwise only accounts in the
        ' permittedCardAccounts CTE are kept.
        Return If(AllowedAccountRoots.Length = 0, " AND 1=0", " AND a.TreeID IN(SELECT TreeID FROM permittedCardAccounts)")
    End Function

    Private Function RootAccountPredicate(roots() As Long) As String
        ' An empty root set matches nothing and records no roots.
        If roots.Length = 0 Then Return " AND 1=0"
        ' Recording the roots lets AccountAncestorsCte seed its expansion from them.
        If _ancestorRoots IsNot Nothing Then _ancestorRoots.UnionWith(roots)
        ' The CTE pairs each account with itself as well as its ancestors, so roots {12} keep
        ' account 12 and all its descendants.
        Return " AND a.TreeID IN(SELECT TreeID FROM accountAncestors WHERE AncestorID IN(" &
               String.Join(",", roots.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture))) & "))"
    End Function

End Class
