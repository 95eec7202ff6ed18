' Builds the SQL filter text that decides which accounts the tree search offers, decides whether a
' newly loaded result table needs rebinding to the grid, and handles the search form's keyboard,
' mouse, styling and close events. NativeAccountConditions stacks several layers in turn: the base
' conditional, document-card or book-root limits, the default search conditional, permission and
' scope predicates, move-target exclusions and text conditions. BuildAccountGroupsBody reuses it
' to find permitted accounts and their ancestor groups. BuildFillGridSignature keys paging on a
' signature of the generated SQL, so a changed query resets paging. ApplyGridDataSource uses that
' request signature and a table comparison to avoid needless rebinds. Enter or double-click copies
' the focused row into the form's result properties and closes the form.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor.Core

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns a fragment that starts with a space and a WHERE clause on alias a, for appending
    ''' after the account source. When includeSelection is True, the user's chosen scope and default
    ''' conditional take part in the filter.
    ''' </summary>
    Private Function NativeAccountConditions(searchText As String, includeSelection As Boolean) As String
        Dim baseConditional As String
        ' Choosing the all-accounts scope in a selection query drops SQLConditional entirely; a
        ' null SQLConditional is treated as empty.
        If includeSelection AndAlso IsAllAccountsScope() Then
            baseConditional = String.Empty
        Else
            baseConditional = If(SQLConditional, "")
        End If
        Dim strConditions As String = baseConditional.Trim
        ' The card limit applies when card roots exist and either book roots are also required or
        ' the all-accounts scope is not in force for this call. So book roots keep the card limit
        ' even under all-accounts.
        Dim limitedByDocumentCard = _documentCardRoots IsNot Nothing AndAlso
                                    (_requiredDocumentBookRoots IsNot Nothing OrElse
                                     (Not includeSelection OrElse Not IsAllAccountsScope()))
        If limitedByDocumentCard Then
            Dim rootList = String.Join(",", _documentCardRoots.
                                              Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
            Dim rootCondition = "m.CardParentID IN(" & rootList & ")"
            ' The default is a parent match, e.g. roots {5,7} give "m.CardParentID IN(5,7)".
            ' ParentOrThirdLevel widens this to either column. ParentAlways switches to a
            ' third-level-only match unless the program's TreeType is 1.
            If _cardRootMatch = CardRootMatch.ParentOrThirdLevel Then
                rootCondition = "(" & rootCondition & " OR m.CardThirdLevelID IN(" & rootList & "))"
            ElseIf _cardRootMatch = CardRootMatch.ParentAlways AndAlso
                   (ProgDr Is Nothing OrElse OBJ.ToDec(ProgDr("TreeType"), Nothing) <> 1) Then
                rootCondition = "m.CardThirdLevelID IN(" & rootList & ")"
            End If
            ' The card condition replaces the base conditional rather than joining it. An empty
            ' root list yields WHERE 1=0, so no account matches.
            strConditions = If(rootList.Length = 0,
                               "WHERE 1=0",
                               "WHERE EXISTS(SELECT 1 FROM dbo.ViewAccountCardMembership m " &
                               "WHERE m.TreeID=a.TreeID AND m.IsCardLeaf=1 AND " & rootCondition & ")")
        End If
        ' A neutral WHERE lets every later clause start with AND.
        If strConditions = "" Then
            strConditions = "WHERE 1=1"
        End If
        Dim sql As String = " " & strConditions & " AND ISNULL(a.Del,0)=0"
        If includeSelection Then
            ' The regex strips a leading WHERE or AND so the stored conditional can be wrapped,
            ' e.g. "WHERE a.X=1" becomes " AND (a.X=1)".
            If ChosenSearchScopeID() = -1 OrElse Not CanShowAllAccounts() Then
                If Not String.IsNullOrWhiteSpace(DefaultSearchConditional) Then
                    sql &=
                        " AND (" & Regex.Replace(DefaultSearchConditional.Trim,
                                                 "^(WHERE|AND)\s+", "",
                                                 RegexOptions.IgnoreCase) & ")"
                End If
            End If
        End If
        ' Book roots are skipped when the card limit is active. They filter on TreeParentID for
        ' tree type 1, otherwise on TreeID_3, and an empty list gives AND 1=0.
        If _requiredDocumentBookRoots IsNot Nothing AndAlso Not limitedByDocumentCard Then
            Dim bookColumn = If(SelectionTreeType = 1,
                                "a.TreeParentID",
                                "a.TreeID_3")
            Dim bookList = String.Join(",", _requiredDocumentBookRoots.
                                            Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
            sql &= If(bookList.Length = 0,
                      " AND 1=0",
                      " AND " & bookColumn & " IN(" & bookList & ")")
        End If
        ' Card-limited queries always pass tree type 1 to the selection predicate, whatever the
        ' program's tree type is.
        Dim predicateTreeType = If(limitedByDocumentCard, 1, SelectionTreeType)
        sql &=
            NativeSelectionPredicate(predicateTreeType, CanViewHiddenAccounts, False, 0, RequireLeafAccount) &
            BuildTreeCostQuery() & FinancialAccountPredicate & ScopeAccountPredicate(includeSelection)
        ' Groups-only mode keeps accounts that have at least one non-deleted child. This does not
        ' apply while moving an account.
        If AccountGroupsOnly AndAlso MoveSourceTreeID <= 0 Then
            sql &= " AND EXISTS(SELECT 1 FROM dbo.TblTree groupChild WHERE groupChild.TreeParentID=a.TreeID AND ISNULL(groupChild.Del,0)=0)"
        End If
        ' In move mode the source is recorded in _ancestorRoots when that set exists. Targets are
        ' then excluded if they are the source or lie under it in accountAncestors, are the
        ' source's current parent, or carry a nonzero MelsavelFirstMa/Da or any TblQaid rows. A
        ' deleted source makes the EXISTS fail, so nothing matches.
        If MoveSourceTreeID > 0 Then
            Dim sourceId = MoveSourceTreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            If _ancestorRoots IsNot Nothing Then _ancestorRoots.Add(MoveSourceTreeID)
            sql &=
                " AND NOT EXISTS(SELECT 1 FROM accountAncestors moving WHERE moving.AncestorID=" & sourceId &
                " AND moving.TreeID=a.TreeID)" & " AND EXISTS(SELECT 1 FROM dbo.TblTree src WHERE src.TreeID=" & sourceId &
                " AND ISNULL(src.Del,0)=0 AND ISNULL(src.TreeParentID,0)<>a.TreeID)" &
                " AND ISNULL(a.MelsavelFirstMa,0)=0 AND ISNULL(a.MelsavelFirstDa,0)=0" &
                " AND NOT EXISTS(SELECT 1 FROM dbo.TblQaid q WHERE q.TreeID=a.TreeID)"
        End If
        ' An empty condition list adds nothing, so an empty search keeps only the scope filters.
        Dim conditions = BuildSearchConditions(searchText, False)
        If conditions.Count > 0 Then
            sql &= " AND " & String.Join(" AND ", conditions)
        End If
        Return sql
    End Function

    ''' <summary>
    ''' Falls back to tree type 1 for groups-only mode or when no program row is loaded.
    ''' </summary>
    Private Function SelectionTreeType() As Long
        If AccountGroupsOnly OrElse ProgDr Is Nothing Then Return 1
        Return OBJ.ToDec(ProgDr("TreeType"), Nothing)
    End Function

    ''' <summary>Account containers are rendered from the same permission and root/selection scope as leaves.</summary>
    Private Function BuildAccountGroupsSql() As String
        ' Passes selection type 2 only when the program's TreeType is 2, otherwise 0, together
        ' with a builder for level-1 groups.
        Dim selectionType = If(ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("TreeType"), Nothing) = 2, 2, 0)
        Return BuildAccountSql(Function() BuildAccountGroupsBody(level:=1), selectionType)
    End Function
    Private Function BuildAccountGroupsBody(level As Integer) As String
        ' The permitted set is built with includeSelection False, so the chosen scope is ignored.
        ' The default conditional is then re-added here only for users who cannot show all
        ' accounts.
        Dim permitted = "SELECT a.TreeID" & NativeAccountSource() & NativeAccountConditions("", False)
        If Not CanShowAllAccounts() AndAlso Not String.IsNullOrWhiteSpace(DefaultSearchConditional) Then
            permitted &= " AND (" & Regex.Replace(DefaultSearchConditional.Trim,
                                                   "^(WHERE|AND)\s+", "",
                                                   RegexOptions.IgnoreCase) & ")"
        End If
        ' Returns each non-deleted group at the given level that is an ancestor of at least one
        ' permitted account. DISTINCT collapses groups reached through many descendants, hidden
        ' groups are dropped unless the user may view them, and MAXRECURSION caps CTE recursion at
        ' 100.
        Return "SELECT DISTINCT g.TreeID,g.TreeNum,g.TreeName " &
               "FROM dbo.TblTree g JOIN accountAncestors branch ON branch.AncestorID=g.TreeID " &
               "JOIN (" & permitted & ") permitted ON permitted.TreeID=branch.TreeID " &
               "WHERE g.TreeLevel=" & level.ToString & " AND ISNULL(g.Del,0)=0" &
               If(CanViewHiddenAccounts, "", " AND ISNULL(g.HideTree,0)=0") &
               " ORDER BY g.TreeNum,g.TreeID OPTION(MAXRECURSION 100)"
    End Function

    ''' <summary>
    ''' Builds two signatures. The paging key covers the account SQL and the first page of party
    ''' rows; when it changes, paging is reset before the returned signature is built. The returned
    ''' signature also carries the current party page offset, so each page counts as a distinct
    ''' request.
    ''' </summary>
    Private Function BuildFillGridSignature(Optional normalizedSearchText As String = Nothing) As String
        Dim searchText = If(normalizedSearchText, NormalizeSearchText(GetCurrentSearchText()))
        Dim sourceSignature = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim searchKey = SearchSourceSignature(sourceSignature, BuildAccountGridSql(searchText, False) & "|" &
                                              If(PartyRowsActive(), BuildPartyRowsAtOffset(searchText, 0), ""))
        If Not String.Equals(searchKey, _pagingSearchKey, StringComparison.Ordinal) Then
            ResetSearchPaging()
            _pagingSearchKey = searchKey
        End If
        Return SearchSourceSignature(sourceSignature, BuildFillGridSql(searchText) & "|" & _partyPageOffset.ToString)
    End Function

    ''' <summary>
    ''' Treats DBNull and Nothing as equal to each other and to nothing else. Byte arrays are
    ''' compared element by element, because Object.Equals on arrays compares references. Other
    ''' values use Object.Equals, so a boxed Integer 1 and Long 1 differ.
    ''' </summary>
    Private Function AreCellValuesEqual(leftValue As Object, rightValue As Object) As Boolean
        If leftValue Is DBNull.Value Then leftValue = Nothing
        If rightValue Is DBNull.Value Then rightValue = Nothing

        If leftValue Is Nothing OrElse rightValue Is Nothing Then
            Return leftValue Is Nothing AndAlso rightValue Is Nothing
        End If

        Dim leftBytes = TryCast(leftValue, Byte())
        Dim rightBytes = TryCast(rightValue, Byte())
        If leftBytes IsNot Nothing OrElse rightBytes IsNot Nothing Then
            If leftBytes Is Nothing OrElse rightBytes Is Nothing Then Return False
            If leftBytes.Length <> rightBytes.Length Then Return False
            For i As Integer = 0 To leftBytes.Length - 1
                If leftBytes(i) <> rightBytes(i) Then Return False
            Next
            Return True
        End If

        Return Object.Equals(leftValue, rightValue)
    End Function

    ''' <summary>
    ''' Runs cheap checks before the cell scan: row and column counts, then column names
    ''' (case-insensitive) and data types in the same order. Two empty tables with matching schemas
    ''' count as identical.
    ''' </summary>
    Private Function AreTablesIdentical(existingTable As DataTable, newTable As DataTable, keyColumnName As String) As Boolean
        If existingTable Is Nothing OrElse newTable Is Nothing Then Return False
        If existingTable.Rows.Count <> newTable.Rows.Count Then Return False
        If existingTable.Columns.Count <> newTable.Columns.Count Then Return False

        For columnIndex As Integer = 0 To existingTable.Columns.Count - 1
            Dim existingColumn = existingTable.Columns(columnIndex)
            Dim newColumn = newTable.Columns(columnIndex)
            If Not String.Equals(existingColumn.ColumnName, newColumn.ColumnName, StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
            If existingColumn.DataType IsNot newColumn.DataType Then
                Return False
            End If
        Next

        If existingTable.Rows.Count = 0 Then Return True

        ' The key column of the first and last rows gives a quick rejection when rows were added
        ' or shifted at either end.
        If Not String.IsNullOrWhiteSpace(keyColumnName) AndAlso
           existingTable.Columns.Contains(keyColumnName) AndAlso
           newTable.Columns.Contains(keyColumnName) Then
            If Not AreCellValuesEqual(existingTable.Rows(0)(keyColumnName), newTable.Rows(0)(keyColumnName)) Then
                Return False
            End If
            If Not AreCellValuesEqual(existingTable.Rows(existingTable.Rows.Count - 1)(keyColumnName), newTable.Rows(newTable.Rows.Count - 1)(keyColumnName)) Then
                Return False
            End If
        End If

        ' Tables larger than FullTableCompareRowLimit are always reported as different. This
        ' forces a rebind rather than paying for a full cell scan.
        If existingTable.Rows.Count > FullTableCompareRowLimit Then Return False

        For rowIndex As Integer = 0 To existingTable.Rows.Count - 1
            For columnIndex As Integer = 0 To existingTable.Columns.Count - 1
                If Not AreCellValuesEqual(existingTable.Rows(rowIndex)(columnIndex), newTable.Rows(rowIndex)(columnIndex)) Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Skips the rebind only when the request signature equals the last applied one and the grid
    ''' already holds an identical DataTable. This method does not update
    ''' _lastAppliedRequestSignature.
    ''' </summary>
    Private Function ShouldSkipGridRebind(data As DataTable, requestSignature As String, keyColumnName As String) As Boolean
        If data Is Nothing OrElse String.IsNullOrWhiteSpace(requestSignature) Then Return False
        If Not String.Equals(requestSignature, _lastAppliedRequestSignature, StringComparison.Ordinal) Then Return False

        Dim existingTable = TryCast(GridControl1.DataSource, DataTable)
        If existingTable Is Nothing Then Return False

        Return AreTablesIdentical(existingTable, data, keyColumnName)
    End Function

    Private Sub ApplyGridDataSource(data As DataTable, requestSignature As String)
        ' Even when the rebind is skipped, the remembered tree state is still reapplied.
        If ShouldSkipGridRebind(data, requestSignature, "TreeID") Then
            ApplyPendingRememberedTreeState()
            Return
        End If

        ' Row height is set from the new data before binding. The Begin/End pairs sit in
        ' Try/Finally so the grid is never left locked if binding throws.
        ApplyGridRowHeight(data)
        GridControl1.BeginUpdate()
        GridView1.BeginDataUpdate()
        Try
            GridControl1.DataSource = data
        Finally
            GridView1.EndDataUpdate()
            GridControl1.EndUpdate()
        End Try

        ApplyPendingRememberedTreeState()
    End Sub

    ''' <summary>
    ''' Does nothing when a custom SQLQuery is in use or the form is unavailable. A nonzero
    ''' requestVersion that is not the latest belongs to a stale fill and is ignored, while 0 means
    ''' apply unconditionally.
    ''' </summary>
    Private Sub UpdateTreeGroupExpansion(normalizedSearchText As String, requestVersion As Integer)
        If Not String.IsNullOrEmpty(SQLQuery) OrElse IsFormUnavailable() Then Return
        If requestVersion <> 0 AndAlso requestVersion <> _fillGridRequestVersion Then Return

        If normalizedSearchText = "" Then
            GridView1.CollapseAllGroups()
            Return
        End If

        GridView1.ExpandAllGroups()
    End Sub

    Private Sub TryFocusSearchBox()
        If IsFormUnavailable() OrElse TxtSearch Is Nothing OrElse TxtSearch.IsDisposed Then Return
        TxtSearch.Select()
    End Sub

    ''' <summary>
    ''' Uses the editor's own change delay when it is positive, otherwise 1000 ms.
    ''' </summary>
    Private Function GetSearchDelayMs() As Integer
        If TxtSearch IsNot Nothing AndAlso TxtSearch.Properties IsNot Nothing Then
            If TxtSearch.Properties.EditValueChangedDelay > 0 Then
                Return TxtSearch.Properties.EditValueChangedDelay
            End If
        End If
        Return 1000
    End Function

    ''' <summary>
    ''' Arms a one-shot skip for the automatic search the editor will fire with the same signature.
    ''' The window is the search delay plus 150 ms, e.g. 1150 ms after now with the default delay.
    ''' </summary>
    Private Sub MarkPendingAutoSearchSkip(requestSignature As String)
        _pendingAutoSearchSkipSignature = requestSignature
        _pendingAutoSearchSkipUtc = Date.UtcNow.AddMilliseconds(GetSearchDelayMs + 150)
    End Sub

    ''' <summary>
    ''' An expired or matched skip is cleared, so it fires at most once. A non-matching signature
    ''' leaves it armed until it expires.
    ''' </summary>
    Private Function ShouldSkipPendingAutoSearch(requestSignature As String) As Boolean
        If String.IsNullOrWhiteSpace(_pendingAutoSearchSkipSignature) Then Return False

        If Date.UtcNow > _pendingAutoSearchSkipUtc Then
            _pendingAutoSearchSkipSignature = String.Empty
            _pendingAutoSearchSkipUtc = Nothing
            Return False
        End If

        If String.Equals(_pendingAutoSearchSkipSignature, requestSignature, StringComparison.Ordinal) Then
            _pendingAutoSearchSkipSignature = String.Empty
            _pendingAutoSearchSkipUtc = Nothing
            Return True
        End If

        Return False
    End Function

    Private Sub FrmSearchTree_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The suppression flag covers one close only and is reset here. The closing flag is set
        ' before the pending fill is cancelled.
        If Not _suppressRememberCapture Then CaptureRememberedTreeState()
        _suppressRememberCapture = False
        _isFormClosing = True
        CancelFillGridRequest()
    End Sub

    ''' <summary>
    ''' Double-click calls this with Nothing, which is treated like Enter. TreeID 0 is ignored, and
    ''' a negative TreeID marks a party row whose id is the negated value.
    ''' </summary>
    Private Sub GridView1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles GridView1.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Return Then
            If GridView1.RowCount <> 0 AndAlso Not IsNothing(GridView1.GetFocusedRowCellValue(colTreeID)) Then
                Dim focusedTreeId = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeID), Nothing)
                If focusedTreeId <> 0 Then
                    If focusedTreeId < 0 Then
                        PickPartyRow(-CLng(focusedTreeId), Convert.ToString(GridView1.GetFocusedRowCellValue(colTreeName)))
                        Return
                    End If

                    If IsAccountResultAvailable(CLng(focusedTreeId)) Then
                        ' In financial-only mode, picking a control account that is eligible for
                        ' the current sub-ledger scope selects it as a pending party with party id
                        ' 0 and closes the form.
                        If FinancialAccountsOnly AndAlso _subLedgerScope IsNot Nothing AndAlso VelratoPartyLinkService.EligibleControls(_subLedgerScope, SubLedgerRole, SubLedgerTypeHint).Any(Function(control) control.TreeID = CLng(focusedTreeId)) Then
                            SelectPendingParty(0, Convert.ToString(GridView1.GetFocusedRowCellValue(colTreeName)), CLng(focusedTreeId))
                            Me.Close()
                            Return
                        End If

                        ' With ChildOnly, an account that has any TblTree child row (deleted
                        ' children included) is rejected silently. Otherwise the row's fields
                        ' become the form's result and the form closes.
                        If Not ChildOnly OrElse Not OBJ.CheckRecordExsist("SELECT TOP(1) TreeID FROM TblTree WHERE TreeParentID=" & focusedTreeId) Then
                            TreeID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeID), Nothing)
                            TreeParentID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeParentID), Nothing)
                            TreeNum = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeNum), Nothing)
                            TreeNumDoted = GridView1.GetFocusedRowCellValue(colTreeNumDoted).ToString.Trim
                            TreeName = GridView1.GetFocusedRowCellValue(colTreeName).ToString.Trim
                            TreeType = GridView1.GetFocusedRowCellValue(colTreeType).ToString.Trim
                            TreeLevel = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeLevel), Nothing)
                            TreeMelsavel = OBJ.ToDec(GridView1.GetFocusedRowCellValue("TreeMelsavel"), Nothing)
                            TreeCurrID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colTreeCurrID), Nothing)
                            Me.Close()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub GridView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        ' Keystrokes typed while the grid has focus are redirected to the search box.
        SilaSearchTyping.Redirect(GridView1, TxtSearch, e)
    End Sub

    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        GridView1_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub FrmTreeSearch_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Up/Down move focus into the grid, F1 opens the sub-ledger popup when it is enabled, and
        ' F2 triggers account add.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.F1 Then
            If SubLedgerControl.Enabled = True Then
                SubLedgerControl.Select()
                SubLedgerControl.ShowPopup()
            End If
        ElseIf e.KeyCode = Keys.F2 Then
            BtnAddTreeName_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape first clears any remembered search state and refreshes the grid; the form
            ' closes only when there was nothing to clear.
            If ClearRememberableSearchState() Then
                e.Handled = True
                RefreshAfterEscClear()
                Return
            End If
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click_1(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        ' Resets the selected values before closing, so the caller sees no selection after Cancel.
        ResetSelectedTreeValues()
        Me.Close()
    End Sub

    Private Sub GridView1_ColumnFilterChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnFilterChanged
        ' Typing in the find panel expands all groups, and clearing it collapses them again.
        If GridView1.FindFilterText.Trim = "" Then
            GridView1.CollapseAllGroups()
        Else
            GridView1.ExpandAllGroups()
        End If
    End Sub

    Private Sub gridView1_PopupMenuShowing(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
    End Sub

    Private Sub BarShowAllTree_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowAllTree.ItemClick
        ' When the all-accounts button is visible, the sub-ledger selection is reset to 0.
        UpdateAccountScopeButton()
        If BtnAllAccounts.Visible = True Then
            SubLedgerControl.EditValue = 0L
        End If
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        ' Each wheel event moves focus exactly one row whatever the delta size, stopping at the
        ' first and last rows. Marking the event handled stops the grid's own scrolling.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim nIndex As Integer = GridView1.FocusedRowHandle

            ' When the wheel is rotated forward (upward), set the previous row selected
            If e.Delta > 0 Then
                If nIndex > 0 Then
                    GridView1.FocusedRowHandle = nIndex - 1
                End If

            ' Otherwise set the next row selected
            ElseIf nIndex < GridView1.RowCount - 1 Then
                GridView1.FocusedRowHandle = nIndex + 1
            End If

            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub GridView1_RowCellStyle(sender As System.Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        Dim MelsavelFirst As Decimal
        ' When the balance column shows formatted text, its sign is inferred from the text: a
        ' leading "-" is negative, any digit 1–9 is positive, and anything else (e.g. "0.00") is
        ' zero.
        If colTreeMelsavel.FieldName = ScopedBalanceTextColumn Then
            Dim displayedText = Convert.ToString(GridView1.GetRowCellValue(e.RowHandle, colTreeMelsavel.FieldName)).Trim()
            If displayedText.StartsWith("-") Then
                MelsavelFirst = -1
            ElseIf displayedText <> "" AndAlso displayedText.Any(Function(ch) ch >= "1"c AndAlso ch <= "9"c) Then
                MelsavelFirst = 1
            End If
        Else
            MelsavelFirst = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colTreeMelsavel.FieldName), Nothing)
        End If

        ' Only the balance cell is tinted: negative is green, positive is coral, both at alpha
        ' 150, and zero uses the form's background.
        If e.Column.Name = colTreeMelsavel.Name Then
            If MelsavelFirst < 0 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGreen)
            ElseIf MelsavelFirst > 0 Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
            Else
                e.Appearance.BackColor = Me.Appearance.BackColor
            End If
        End If

        ' The theme's semantic appearance is applied to every cell, after any balance tint.
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub
    ''' <summary>Opens the account card at the selector's current subledger level and returns the created account.</summary>
    Public Shared Function CreatePartyUnder(owner As Form, control As SilaSubLedgerControl, initialName As String) As Long
        ' The permission is derived from the selector's party type. A user who lacks it gets a
        ' warning and 0.
        Dim permission = SilaSubLedgerControlService.PartyTypePermission(control.PartyType)
        If Not CanCreateAccountType(permission) Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        ' The card is disposed when the creation dialog returns. The new account is placed under
        ' the selector's TreeID, and a null initial name becomes an empty one.
        Using card = SilaAccountScreens.CreateCard(permission)
            card.TempParentTreeID = control.TreeID
            card.EntryLicensePermission = permission
            card.Name = "بطاقة حساب تحليلي"
            card.Text = "بطاقة حساب تحليلي — " & control.TreeName
            card.TempTreeName = If(initialName, "").Trim
            Return SilaAccountScreens.ShowForCreation(card, owner)
        End Using
    End Function

    Private Function PickerPartyAddPermission() As String
        ' An empty string means the picker may not add parties. A "BarTree" permission is also
        ' mapped to empty.
        If Not AllowParties OrElse FinancialAccountsOnly OrElse String.IsNullOrWhiteSpace(SubLedgerTypeHint) Then Return ""
        Dim permission = SilaSubLedgerControlService.PartyTypePermission(SubLedgerTypeHint)
        Return If(permission = "BarTree", "", permission)
    End Function

    Private Function CanAddPickerPartyByTypeHint() As Boolean
        Dim permission = PickerPartyAddPermission()
        Return permission <> "" AndAlso CanCreateAccountType(permission)
    End Function

    ''' <summary>Account creation uses the workspace license plus the known current-worker permission.</summary>
    Public Shared Function CanCreateAccountType(permission As String) As Boolean
        ' The license check comes first, and user number 0 passes without a per-user check.
        ' Otherwise the user row needs a non-null, nonzero value in a column named after the
        ' permission; a missing column denies access.
        If Not VelratoModuleAccessService.PermissionLicenseAllowed(permission, True) Then Return False
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 Then Return True
        Return UserDr IsNot Nothing AndAlso
               UserDr.Table.Columns.Contains(permission) AndAlso
               Not IsDBNull(UserDr(permission)) AndAlso Convert.ToInt64(UserDr(permission)) <> 0
    End Function

End Class
