' Drives the search form's scope picker and merges party cards into the account results.
' ApplySubLedgerScopeWith fills SubLedgerControl with lookup rows: -1 for the screen's accounts, 0
' for all accounts, and positive tree IDs for groups or control accounts. It also picks the
' starting value. ChosenSubLedgerControlID, ChosenSearchScopeID and SubLedgerRoots read that value
' to decide which control accounts bound a search, and UpdateSubLedgerHint refreshes the button,
' link and hint from the same state. Party rows are built by page, appended to the account table
' with negated IDs, and resolved by PickPartyRow.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ApplySubLedgerScopeWith(ByVal preloadedGroups As DataTable)
        ' Group mode is used when the form is limited to financial accounts or has no visible
        ' sub-ledger scope; every later branch in this class that reads _scopeChartGroups keys off
        ' this flag.
        _scopeChartGroups = FinancialAccountsOnly OrElse _subLedgerScope Is Nothing OrElse Not _subLedgerScope.Visible
        SideSubLedger.Visible = True
        LabelSubLedger.Visible = True
        SubLedgerControl.Visible = True
        SyncSubLedgerRows(True)
        ' Marks the rebinding window while DataSource and EditValue change; the Finally clears it
        ' even when the group query throws.
        _subLedgerBinding = True
        Try
            Dim items As New List(Of VelratoSubLedgerLookupRow)()
            If _scopeChartGroups Then
                LabelSubLedger.Text = "مجموعة الحسابات :"
                ' -1 is the sentinel for the screen's own accounts and 0 for all accounts;
                ' ChosenSearchScopeID, IsAllAccountsScope and BtnAllAccounts_Click rely on exactly
                ' these two values.
                items.Add(New VelratoSubLedgerLookupRow() With {.TreeID = -1, .AccountName = "حسابات الشاشة", .DisplayName = "حسابات الشاشة"})
                If CanShowAllAccounts() Then
                    items.Add(New VelratoSubLedgerLookupRow() With {.TreeID = 0, .AccountName = "كل الحسابات", .DisplayName = "كل الحسابات"})
                End If
                ' Groups load only when no custom SQLQuery is set and a connection exists; a
                ' non-null preloadedGroups table is used instead of running the query.
                If String.IsNullOrWhiteSpace(SQLQuery) AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
                    Dim dt As DataTable = If(preloadedGroups, OBJ.GetDataTable(BuildAccountGroupsSql()))
                    For Each row As DataRow In dt.Rows
                        ' For example, TreeNum 12 and TreeName "Cash" give the caption "12 -
                        ' Cash".
                        Dim displayName As String = Convert.ToString(row("TreeNum")) & " - " & Convert.ToString(row("TreeName"))
                        items.Add(New VelratoSubLedgerLookupRow() With {.TreeID = CLng(row("TreeID")), .TypeCaption = "مجموعة", .AccountName = displayName, .DisplayName = displayName})
                    Next
                End If
            Else
                LabelSubLedger.Text = "الحساب المالي :"
                ' Party-card-only mode offers neither sentinel row, so only the scope's real
                ' control accounts remain.
                If Not PartyCardsOnly Then
                    items.Add(New VelratoSubLedgerLookupRow() With {.TreeID = -1, .AccountName = "حسابات الشاشة", .DisplayName = "حسابات الشاشة"})
                    If CanShowAllAccounts() Then
                        items.Add(New VelratoSubLedgerLookupRow() With {.TreeID = 0, .AccountName = "كل الحسابات", .DisplayName = "كل الحسابات"})
                    End If
                End If
                ' Scope rows with TreeID 0 or below are dropped, so the list never holds a second
                ' copy of a sentinel ID.
                items.AddRange(_subLedgerScope.LookupRows().Where(Function(r) r.TreeID > 0))
            End If
            SubLedgerControl.Properties.DataSource = items
            ' The first matching rule sets the value. Party-card mode keeps
            ' InitialSubLedgerControlID only if it is listed, and otherwise leaves Nothing. Group
            ' mode takes -1. Otherwise the order is a listed default control, the single row in
            ' exact-only mode, then -1. A listed InitialSearchScopeID overrides the result; for
            ' example, 0 selects the all-accounts row.
            Dim resolvedID As Object = Nothing
            If PartyCardsOnly Then
                If items.Any(Function(r) r.TreeID = InitialSubLedgerControlID) Then resolvedID = InitialSubLedgerControlID
            ElseIf _scopeChartGroups Then
                resolvedID = -1L
            ElseIf _subLedgerScope.DefaultControlID > 0 AndAlso items.Any(Function(r) r.TreeID = _subLedgerScope.DefaultControlID) Then
                resolvedID = _subLedgerScope.DefaultControlID
            ElseIf _subLedgerScope.Mode = VelratoSubLedgerPickMode.AllowedControlsExactOnly AndAlso items.Count = 1 Then
                resolvedID = items(0).TreeID
            ElseIf items.Any(Function(r) r.TreeID = -1L) Then
                resolvedID = -1L
            End If
            If InitialSearchScopeID.HasValue AndAlso items.Any(Function(r) r.TreeID = InitialSearchScopeID.Value) Then
                resolvedID = InitialSearchScopeID.Value
            End If
            SubLedgerControl.EditValue = resolvedID
            ' The editor is locked in party-card mode and whenever there is only one choice.
            SubLedgerControl.Enabled = Not PartyCardsOnly AndAlso items.Count > 1
        Finally
            _subLedgerBinding = False
        End Try
        _subLedgerOwnsRoots = True
        UpdateSubLedgerHint()
    End Sub

    Private Function SubLedgerListShown() As Boolean
        Return Not _scopeChartGroups AndAlso _subLedgerScope IsNot Nothing
    End Function

    Private Sub SyncSubLedgerRows(ByVal showList As Boolean)
        ' A negative cached height means the designer height has not been captured yet; keeping it
        ' lets a later call restore the row after it was collapsed to 0.
        If _subLedgerListRowHeight < 0 Then _subLedgerListRowHeight = SubLedgerGrid.RowStyles(0).Height
        SubLedgerGrid.RowStyles(0).Height = If(showList, _subLedgerListRowHeight, 0)
        ' The side panel height is rebuilt from padding plus both row heights, so it shrinks when
        ' the list row is collapsed; CInt rounds the Single sum.
        SideSubLedger.Height = SubLedgerGrid.Padding.Vertical + CInt(SubLedgerGrid.RowStyles(0).Height + SubLedgerGrid.RowStyles(1).Height)
    End Sub

    ''' <summary>
    ''' Returns -1 in group mode because the editor then holds group IDs rather than control
    ''' accounts, so SubLedgerRoots and party queries see no chosen control.
    ''' </summary>
    Private Function ChosenSubLedgerControlID() As Long
        If _scopeChartGroups OrElse SubLedgerControl.EditValue Is Nothing OrElse IsDBNull(SubLedgerControl.EditValue) Then Return -1
        Return Convert.ToInt64(SubLedgerControl.EditValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Unlike ChosenSubLedgerControlID, this reads the editor in group mode too, so the 0 and -1
    ''' sentinels and group IDs are all visible to callers.
    ''' </summary>
    Private Function ChosenSearchScopeID() As Long
        If SubLedgerControl.EditValue Is Nothing OrElse IsDBNull(SubLedgerControl.EditValue) Then Return -1
        Return Convert.ToInt64(SubLedgerControl.EditValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' With _buildPermissionMemo set, the ShowAllTree check runs at most once and is cached in
    ''' _buildShowAll; otherwise it is evaluated on every call. The flag passed is True when UserDr
    ''' is Nothing.
    ''' </summary>
    Private Function CanShowAllAccounts() As Boolean
        If _buildPermissionMemo Then
            If Not _buildShowAll.HasValue Then _buildShowAll = SilaPermissionEvaluator.CanExecuteLegacyField("ShowAllTree", UserDr Is Nothing)
            Return _buildShowAll.Value
        End If
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ShowAllTree", UserDr Is Nothing)
    End Function

    ''' <summary>
    ''' Requires the 0 row to be chosen outside party-card mode, with the permission re-checked.
    ''' </summary>
    Private Function IsAllAccountsScope() As Boolean
        Return Not PartyCardsOnly AndAlso ChosenSearchScopeID() = 0 AndAlso CanShowAllAccounts()
    End Function

    ''' <summary>
    ''' Same memo pattern as CanShowAllAccounts, for ShowHideTree and _buildShowHidden.
    ''' </summary>
    Private Function CanViewHiddenAccounts() As Boolean
        If _buildPermissionMemo Then
            If Not _buildShowHidden.HasValue Then _buildShowHidden = SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideTree", UserDr Is Nothing)
            Return _buildShowHidden.Value
        End If
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideTree", UserDr Is Nothing)
    End Function

    ''' <summary>
    ''' Nothing means no root restriction (group mode or Unrestricted mode), and an empty array
    ''' means nothing may be searched; otherwise the array lists control tree IDs. Example: in
    ''' party-card mode with initial control 55, choosing 55 yields {55} if it is in Controls, while
    ''' -1 yields an empty array.
    ''' </summary>
    Private Function SubLedgerRoots() As Long()
        If _scopeChartGroups Then Return Nothing
        If _subLedgerScope Is Nothing Then Return New Long() {}
        Dim chosen As Long = ChosenSubLedgerControlID()
        If PartyCardsOnly AndAlso (chosen <= 0 OrElse chosen <> InitialSubLedgerControlID) Then Return New Long() {}
        If chosen > 0 Then
            ' A chosen ID counts only while it is still in Controls; one removed by PickPartyRow's
            ' type filter gives an empty array.
            Return If(_subLedgerScope.Controls.Any(Function(c) c.TreeID = chosen), New Long() {chosen}, New Long() {})
        End If
        If _subLedgerScope.Mode = VelratoSubLedgerPickMode.AllowedControlsExactOnly Then Return New Long() {}
        If _subLedgerScope.Mode = VelratoSubLedgerPickMode.Unrestricted Then Return Nothing
        ' In the remaining modes with no control chosen, every control in scope becomes a root.
        Return _subLedgerScope.Controls.Select(Function(c) c.TreeID).ToArray()
    End Function

    Private Sub UpdateAccountScopeButton()
        ' TryCast yields Nothing when the data source is not the list built by
        ' ApplySubLedgerScopeWith, which hides the button.
        Dim rows = TryCast(SubLedgerControl.Properties.DataSource, List(Of VelratoSubLedgerLookupRow))
        BtnAllAccounts.Visible = CanShowAllAccounts() AndAlso Not PartyCardsOnly AndAlso
                                 SubLedgerControl.Enabled AndAlso rows IsNot Nothing AndAlso
                                 rows.Any(Function(row) row.TreeID = 0)
        ' The caption names the scope the click would switch to: with 0 chosen it offers the
        ' screen accounts.
        BtnAllAccounts.Text = If(ChosenSearchScopeID() = 0, "حسابات الشاشة", "كل الحسابات")
    End Sub

    Private Sub BtnAllAccounts_Click(sender As Object, e As EventArgs) Handles BtnAllAccounts.Click
        ' Refreshed first so the visibility test uses the current rows, permission and enabled
        ' state.
        UpdateAccountScopeButton()
        ' Toggles between 0 and -1; any other value, such as control 40, switches to 0.
        If BtnAllAccounts.Visible Then SubLedgerControl.EditValue = If(ChosenSearchScopeID() = 0, -1L, 0L)
    End Sub

    Private Sub UpdateSubLedgerHint()
        UpdateAccountScopeButton()
        ' Setup is manageable when the scope is enabled and either has implicit control IDs or has
        ' neither controls nor denied types.
        Dim manageable As Boolean = _subLedgerScope IsNot Nothing AndAlso _subLedgerScope.Enabled AndAlso
            (_subLedgerScope.ImplicitControlIds.Count > 0 OrElse (_subLedgerScope.Controls.Count = 0 AndAlso _subLedgerScope.DeniedTypes.Count = 0))
        LinkSubLedgerSetup.Visible = manageable AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerSetup", False)
        ' Enablement of the add button changes only when parties are allowed outside
        ' financial-only mode; otherwise it keeps its current state.
        If AllowParties AndAlso Not FinancialAccountsOnly Then BtnAddTreeName.Enabled = SilaPermissionEvaluator.CanExecuteLegacyField("BarParty", False) OrElse CanAddPickerPartyByTypeHint()
        BtnAddTreeName.ToolTip = If(AllowParties AndAlso Not FinancialAccountsOnly AndAlso VelratoPartyLinkService.Active(), "إضافة بطاقة الأستاذ المساعد (F2)", "إضافة حسـاب (F2)")
        ' The first matching branch wins, going from group mode to party-card mode to the scope's
        ' own state.
        If _scopeChartGroups Then
            SubLedgerHint.Text = "اختر مجموعة لتصفية البحث. الحسابات الظاهرة حسب نطاق الشاشة وصلاحياتك."
        ElseIf PartyCardsOnly AndAlso SelectedSubLedgerControl() Is Nothing Then
            SubLedgerHint.Text = "الحساب المالي المحدد غير متاح ضمن نطاق المستند وصلاحياتك. أعد اختياره من المستند."
        ElseIf PartyCardsOnly AndAlso SelectedSubLedgerControl() IsNot Nothing Then
            SubLedgerHint.Text = "اختر بطاقة واحدة لاستعمالها مع «" & SelectedSubLedgerControl().TreeName & "»."
        ElseIf _subLedgerScope Is Nothing OrElse _subLedgerScope.Controls.Count = 0 Then
            ' The scope's own Notice is preferred when it is non-empty.
            SubLedgerHint.Text = If(_subLedgerScope IsNot Nothing AndAlso _subLedgerScope.Notice <> "", _subLedgerScope.Notice,
                    "لا يوجد حساب مالي متاح للأستاذ المساعد ضمن نطاق الشاشة وصلاحياتك.")
        ElseIf ChosenSubLedgerControlID() > 0 Then
            SubLedgerHint.Text = "البحث ضمن الحساب المالي المختار، مع مراعاة صلاحياتك."
        ElseIf _subLedgerScope.Mode = VelratoSubLedgerPickMode.AllowedControlsExactOnly Then
            SubLedgerHint.Text = "اختر الحساب المالي أولًا لعرض حساباته التحليلية."
        Else
            SubLedgerHint.Text = "اختر الحساب المالي يدويًا لتصفية البحث حسب نوعه."
        End If
        SubLedgerHint.ToolTip = SubLedgerHint.Text
    End Sub

    ''' <summary>
    ''' Returns Nothing in group mode, without a scope, for a sentinel choice, or when the chosen ID
    ''' is no longer in Controls.
    ''' </summary>
    Private Function SelectedSubLedgerControl() As SilaSubLedgerControl
        If Not SubLedgerListShown() Then Return Nothing
        Dim chosen As Long = ChosenSubLedgerControlID()
        If chosen <= 0 Then Return Nothing
        Return _subLedgerScope.Controls.FirstOrDefault(Function(c) c.TreeID = chosen)
    End Function

    ''' <summary>
    ''' True once closing has begun or while the form is being or has been disposed.
    ''' </summary>
    Private Function IsFormUnavailable() As Boolean
        Return _isFormClosing OrElse IsDisposed OrElse Disposing
    End Function

    Private Function ShouldUseAutoRowHeight(ByVal data As DataTable) As Boolean
        ' A missing table is treated as small, so auto height stays on.
        If data Is Nothing Then Return True

        ' Keep the operational exception (restaurant screen) untouched.
        If Not IsNothing(ProgDr) AndAlso OBJ.ToDec(ProgDr("SystemEdit_Resturant"), Nothing) = 1 AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ShowUserShortCutButton"), Nothing) = 1 Then
            Return True
        End If

        ' The comparison is inclusive, so a table with exactly LargeSearchGridRowAutoHeightLimit
        ' rows still gets auto height; one more row switches to fixed heights.
        Return data.Rows.Count <= LargeSearchGridRowAutoHeightLimit
    End Function

    Private Sub ApplyGridRowHeight(ByVal data As DataTable)
        GridView1.OptionsView.RowAutoHeight = ShouldUseAutoRowHeight(data)
    End Sub

    ''' <summary>
    ''' The request signature is cleared on both paths, even when no token source exists.
    ''' </summary>
    Private Sub CancelFillGridRequest()
        If _fillGridCTS Is Nothing Then
            _fillGridRequestSignature = String.Empty
            Return
        End If

        ' Cancel can throw from registered callbacks; swallowing that still lets the source be
        ' disposed and released.
        Try
            _fillGridCTS.Cancel()
        Catch
        End Try

        _fillGridCTS.Dispose()
        _fillGridCTS = Nothing
        _fillGridRequestSignature = String.Empty
    End Sub

    ''' <summary>
    ''' Clears every selected-tree output along with the party selection.
    ''' </summary>
    Private Sub ResetSelectedTreeValues()
        TreeID = 0
        TreeParentID = 0
        TreeNum = 0
        TreeNumDoted = ""
        TreeName = ""
        TreeType = ""
        TreeLevel = 0
        TreeMelsavel = 0
        TreeCurrID = 0
        ResetSelectedParty()
    End Sub

    ''' <summary>
    ''' Clears the chosen party and its control account so no earlier pick is carried into a new
    ''' result.
    ''' </summary>
    Private Sub ResetSelectedParty()
        SelectedPartyID = 0
        SelectedPartyName = ""
        SelectedControlTreeID = 0
    End Sub

    Private Function PartyRowsActive() As Boolean
        ' Party rows require parties allowed, no financial-only limit, no custom SQL and an
        ' enabled scope; the roots must also be unrestricted (Nothing) or non-empty.
        If AllowParties AndAlso Not FinancialAccountsOnly AndAlso String.IsNullOrEmpty(SQLQuery) AndAlso _subLedgerScope IsNot Nothing AndAlso _subLedgerScope.Enabled Then
            If SubLedgerRoots() Is Nothing OrElse SubLedgerRoots().Length > 0 Then
                If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
                    ' Even when everything else passes, the party schema must be ready on the
                    ' current connection.
                    Return VelratoPartyLinkService.SchemaReady(OBJ.SQLconn.ConnectionString)
                End If
            End If
        End If
        Return False
    End Function

    Private Function BuildPartyRowsSql(ByVal normalizedSearchText As String) As String
        Return BuildPartyRowsAtOffset(normalizedSearchText, _partyPageOffset)
    End Function

    Private Function BuildPartyRowsAtOffset(ByVal normalizedSearchText As String, ByVal offsetOverride As Integer) As String
        ' A null search text becomes empty; splitting on spaces and dropping empty entries turns "
        ' ab  cd " into {"ab","cd"}.
        Dim words As String() = If(normalizedSearchText, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return VelratoPartyLinkService.PickerPartyRowsPageSql(SubLedgerTypeHint, words, 101, ChosenSubLedgerControlID(), CanViewHiddenAccounts(), SelectedTreeCostID,
            ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing) = 1,
            If(offsetOverride >= 0, offsetOverride, _partyPageOffset))
    End Function

    ''' <summary>
    ''' Writes only columns that exist; a failed type conversion is ignored and leaves the cell at
    ''' its prior value.
    ''' </summary>
    Private Shared Sub SetPartyCell(ByVal row As DataRow, ByVal columnName As String, ByVal value As Object)
        If row.Table.Columns.Contains(columnName) Then
            Try
                row(columnName) = Convert.ChangeType(value, row.Table.Columns(columnName).DataType, CultureInfo.InvariantCulture)
            Catch
            End Try
        End If
    End Sub

    Private Shared Sub AppendPartyRows(ByVal accounts As DataTable, ByVal parties As DataTable)
        If accounts IsNot Nothing AndAlso parties IsNot Nothing Then
            ' The balance-account column is added as Long when missing, so it can hold the party's
            ' linked tree ID.
            If Not accounts.Columns.Contains(BalanceAccountColumn) Then
                accounts.Columns.Add(BalanceAccountColumn, GetType(Long))
            End If
            For Each party As DataRow In parties.Rows
                Dim newRow As DataRow = accounts.NewRow()
                ' Party IDs are negated, so party 17 becomes TreeID -17 and can be told apart from
                ' positive account IDs.
                SetPartyCell(newRow, "TreeID", -Convert.ToInt64(party("PartyID"), CultureInfo.InvariantCulture))
                SetPartyCell(newRow, "TreeName", Convert.ToString(party("PartyName"), CultureInfo.InvariantCulture))
                SetPartyCell(newRow, "TreeParentName", "الأستاذ المساعد")
                SetPartyCell(newRow, "TreeType", "بطاقة الأستاذ المساعد")
                ' Account number, dotted number, Melsavel and balance account are copied only when
                ' LinkedTreeID exists and is positive.
                If parties.Columns.Contains("LinkedTreeID") AndAlso Convert.ToInt64(party("LinkedTreeID"), CultureInfo.InvariantCulture) > 0 Then
                    SetPartyCell(newRow, "TreeNum", party("LinkedTreeNum"))
                    SetPartyCell(newRow, "TreeNumDoted", party("LinkedTreeNum"))
                    SetPartyCell(newRow, "TreeMelsavel", party("LinkedTreeMelsavel"))
                    SetPartyCell(newRow, BalanceAccountColumn, party("LinkedTreeID"))
                End If
                SetPartyCell(newRow, "TreeLevel", 0)
                ' Any non-nullable column still null gets an empty string or a typed zero so
                ' Rows.Add accepts the row; other types are left alone.
                For Each column As DataColumn In accounts.Columns
                    If Not column.AllowDBNull AndAlso newRow.IsNull(column) Then
                        Try
                            If column.DataType Is GetType(String) Then
                                newRow(column) = String.Empty
                            ElseIf column.DataType.IsPrimitive OrElse column.DataType Is GetType(Decimal) Then
                                newRow(column) = Convert.ChangeType(0, column.DataType, CultureInfo.InvariantCulture)
                            End If
                        Catch
                        End Try
                    End If
                Next
                accounts.Rows.Add(newRow)
            Next
        End If
    End Sub

    Private Sub PickPartyRow(ByVal partyID As Long, ByVal partyName As String)
        ' Runs only when the company has not changed since the search was built.
        If SearchCompanyUnchanged() Then
            ' Removes controls whose party type may not be picked; this changes the shared scope,
            ' which SubLedgerRoots and the hint read afterwards.
            _subLedgerScope.Controls.RemoveAll(Function(c) Not VelratoSubLedgerPickPolicy.CanPickType(SilaSubLedgerControlService.PartyTypePermission(c.PartyType)))
            Try
                Dim chosen As Long = ChosenSubLedgerControlID()
                ' A non-positive choice is passed as 0.
                Dim decision As SilaPartyPickDecision = VelratoPartyLinkService.DecidePick(OBJ.SQLconn.ConnectionString, partyID, _subLedgerScope, SubLedgerRole, SubLedgerTypeHint, If(chosen > 0, chosen, 0L))
                Select Case decision.Outcome
                    Case VelratoPartyPickOutcome.UseExisting
                        ' Uses the first link, and closes only when the account selection
                        ' succeeds.
                        If SelectAccountForParty(decision.Links(0).TreeID, partyID, partyName) Then
                            Close()
                        End If
                    Case VelratoPartyPickOutcome.ChooseLink, VelratoPartyPickOutcome.ChooseLinkOrControl
                        ' Mixed mode lists existing links together with controls under which a new
                        ' link could be created.
                        Using pick As New FrmPartyControlPick() With {
                                .Kind = If(decision.Outcome = VelratoPartyPickOutcome.ChooseLinkOrControl, FrmPartyControlPick.PickKind.Mixed, FrmPartyControlPick.PickKind.Link),
                                .PartyName = partyName}
                            For Each link As SilaPartyLinkInfo In decision.Links
                                pick.Items.Add(New FrmPartyControlPick.PickItem() With {.Key = link.TreeID, .Caption = link.DisplayName, .TypeCaption = SilaSubLedgerControlService.PartyTypeCaption(link.PartyType)})
                            Next
                            For Each ledgerControl As SilaSubLedgerControl In decision.Controls
                                pick.Items.Add(New FrmPartyControlPick.PickItem() With {.Key = ledgerControl.TreeID, .IsControl = True, .Caption = "جديد تحت «" & ledgerControl.DisplayName & "»", .TypeCaption = SilaSubLedgerControlService.PartyTypeCaption(ledgerControl.PartyType)})
                            Next
                            ' Cancelling or returning a non-positive key leaves the search form
                            ' open.
                            If pick.ShowDialog(Me) <> DialogResult.OK OrElse pick.ChosenKey <= 0 Then
                                Return
                            End If
                            If pick.ChosenIsControl Then
                                ' Choosing a control records a pending party under it instead of
                                ' an existing account.
                                SelectPendingParty(partyID, partyName, pick.ChosenKey)
                                Close()
                            ElseIf SelectAccountForParty(pick.ChosenKey, partyID, partyName) Then
                                Close()
                            End If
                        End Using
                    Case VelratoPartyPickOutcome.CreateUnderControl
                        ' The decision's first control receives the pending party.
                        SelectPendingParty(partyID, partyName, decision.Controls(0).TreeID)
                        Close()
                    Case VelratoPartyPickOutcome.ChooseControl
                        Using pick As New FrmPartyControlPick() With {
                                .Kind = FrmPartyControlPick.PickKind.Control,
                                .PartyName = partyName}
                            For Each ledgerControl As SilaSubLedgerControl In decision.Controls
                                pick.Items.Add(New FrmPartyControlPick.PickItem() With {.Key = ledgerControl.TreeID, .Caption = ledgerControl.TreeNum & " - " & ledgerControl.TreeName, .TypeCaption = SilaSubLedgerControlService.PartyTypeCaption(ledgerControl.PartyType), .Detail = ledgerControl.Note})
                            Next
                            If pick.ShowDialog(Me) <> DialogResult.OK OrElse pick.ChosenKey <= 0 Then
                                Return
                            End If
                            SelectPendingParty(partyID, partyName, pick.ChosenKey)
                            Close()
                        End Using
                    Case Else
                        ' Any other outcome shows the decision's message and keeps the form open.
                        DevExpress.XtraEditors.XtraMessageBox.Show(decision.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Select
            Catch ex As Exception
                ' Failures are shown with details and the form stays open for another attempt.
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.PickPartyRow", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub

End Class
