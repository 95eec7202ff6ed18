' Handles the tree search form's load and activation events and the per-account currency balance
' popup. Load resets closing and request state, prepares the sub-ledger scope either in the
' background or inline, and sets up grid columns from program and user settings. It sets
' FormLoadOk only after any background scope preload has finished. An activation that arrives
' before then is recorded in _activatedDuringLoad and replayed at the end of load. The balance
' popup captures company source, user, branch, permission identity and balance version before each
' await, and it drops the result if any of them has changed.
Imports System.Collections.Concurrent
Imports System.Threading
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports ZaldaTor
Imports ZaldaTor.Core

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub FrmSearchTree_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If IsFormUnavailable() Then Return
        ' An activation that arrives while load is still running is not handled here; load replays
        ' it once FormLoadOk becomes True.
        If Not FormLoadOk Then
            _activatedDuringLoad = True
            Exit Sub
        End If
        Try
            SearchBalanceIdentityTick(Me, EventArgs.Empty)
            Await AwaitSubLedgerScopeAsync()
            If IsFormUnavailable() Then Return
            ' The grid is reloaded only when the request signature built from the normalized
            ' search text differs from the last one applied, so reactivating with an unchanged
            ' search does not fetch again.
            Dim activeSignature As String = BuildFillGridSignature(NormalizeSearchText(GetCurrentSearchText()))
            If String.Equals(activeSignature, _lastAppliedRequestSignature, StringComparison.Ordinal) Then Return
            Await RefreshCurrentGridAsync(False)
        Catch ex As OperationCanceledException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            ' Cancellation and disposal exceptions, caught just above, end silently. Any other
            ' failure is shown only while the form can still display it.
            If Not IsFormUnavailable() Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.FrmSearchTree_Activated", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Async Sub FrmTreeSearch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Per-instance state is reset here so that a reopened form starts clean.
        ' _activatedDuringLoad must be False before any await, so that only activations during
        ' this load get replayed.
        FormLoadOk = False
        _isFormClosing = False ' إعادة تعيين لتفادي بقايا حالة إغلاق سابقة
        _lastAppliedRequestUtc = Date.MinValue
        EnsureGridFormattingInitialized()
        _activatedDuringLoad = False
        Dim scopePreload As Task = Nothing
        ' With the memo switch on, scope preparation runs in the background and is awaited near
        ' the end of load; otherwise it completes synchronously before the grid is configured.
        If VelratoStartupPerformanceSwitches.AccountSearchScopeMemo Then
            scopePreload = EnsureSubLedgerScopeAsync()
        Else
            EnsureSubLedgerScope()
        End If
        SilaAccountQuickActions.AttachGrid(GridView1, "TreeID", "TreeName", AddressOf CreateQuickActionContext, Nothing)
        TxtSearch.Properties.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered
        ' Buffered firing delays EditValueChanged by this many milliseconds after typing stops,
        ' which groups keystrokes into one search.
        TxtSearch.Properties.EditValueChangedDelay = FullTableCompareRowLimit
        ApplyRememberedTreeStateBeforeFirstLoad()
        ' A non-Nothing InitialSearchText wins over the box's current text. Whitespace-only text
        ' trims to empty and leaves the box unchanged.
        Dim effectiveSearchText As String = If(InitialSearchText, GetCurrentSearchText()).Trim()
        If effectiveSearchText <> "" Then TxtSearch.Text = effectiveSearchText

        ' Tree type 1 hides the parent-name column. Other types hide the type column and show the
        ' balance column, though the check below may hide it again.
        If ProgDr("TreeType") = 1 Then
            GridView1.Columns.ColumnByName(colTreeParentName.Name).Visible = False
        Else
            GridView1.Columns.ColumnByName(colTreeType.Name).Visible = False
            GridView1.Columns.ColumnByName(colTreeMelsavel.Name).Visible = True
        End If
        ResetSelectedTreeValues()

        ' Column best-fit runs only on the first load of this form instance.
        If Not _loadInitialized Then
            GridView1.BestFitColumns()
        End If
        TxtSearch.Select()
        TxtSearch.SelectAll()

        ' In multi-currency systems the balance column binds to a preformatted text field, so
        ' numeric formatting is cleared and the column is widened.
        If IsSysMultiCurr = True Then
            colTreeMelsavel.FieldName = ScopedBalanceTextColumn
            colTreeMelsavel.DisplayFormat.FormatType = DevExpress.Utils.FormatType.None
            colTreeMelsavel.DisplayFormat.FormatString = ""
            colTreeMelsavel.MinWidth = LargeSearchGridRowAutoHeightLimit
            colTreeMelsavel.Width = 260
        End If
        ' Because Or and And do not short-circuit, both sides are evaluated. The balance column is
        ' hidden when the user may not see balances, or when the tree is shown as a cost tree with
        ' a selected cost ID.
        If (Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0) Or (ProgDr("ShowTreeAsTreeCost") = 1 And SelectedTreeCostID <> Nothing) Then
            GridView1.Columns.ColumnByName(colTreeMelsavel.Name).Visible = False
        Else
            GridView1.Columns.ColumnByName(colTreeMelsavel.Name).Visible = True
        End If

        ' Restaurant mode with shortcut buttons switches to a touch layout: large fonts, tall
        ' rows, a centred fixed height, and no filter row, headers, type or number columns.
        If ProgDr("SystemEdit_Resturant") = 1 AndAlso Not IsNothing(UserDr) AndAlso UserDr("ShowUserShortCutButton") = 1 Then
            GridView1.Appearance.Row.Font = New Drawing.Font("Segoe UI", 14)
            GridView1.Appearance.HeaderPanel.Font = New Drawing.Font("UI", 11)
            GridView1.RowHeight = 60
            GridView1.OptionsView.RowAutoHeight = True
            GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Me.Height = 600
            Me.StartPosition = FormStartPosition.CenterParent

            GridView1.OptionsView.ShowAutoFilterRow = False ' إخفاء سطر الفلتر
            GridView1.OptionsView.ShowColumnHeaders = False ' إخفاء عناوين الأعمدة
            GridView1.Columns.ColumnByName(colTreeType.Name).Visible = False
            GridView1.Columns.ColumnByName(colTreeNum.Name).Visible = False
        End If

        _loadInitialized = True
        ' Preload failures are swallowed, so the form still becomes ready. Only disposal during
        ' the wait stops the load.
        If scopePreload IsNot Nothing Then
            Try
                Await scopePreload
            Catch
            End Try
            If IsFormUnavailable() Then Exit Sub
        End If
        FormLoadOk = True

        If _activatedDuringLoad Then
            _activatedDuringLoad = False
            ' The replayed handler is an Async Sub and is not awaited. It runs up to its first
            ' await and then continues alongside the search below.
            FrmSearchTree_Activated(Me, EventArgs.Empty)
        End If
        ' The initial search is skipped only when both the search text and SQLQuery are empty.
        If GetCurrentSearchText = ("") AndAlso String.IsNullOrEmpty(SQLQuery) Then
        Else
            Try
                Await SearchTreeAsync(False)
            Catch ex As OperationCanceledException
            Catch ex As ObjectDisposedException
            Catch ex As Exception
                If Not IsFormUnavailable() Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.FrmTreeSearch_Load", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
            If TxtSearch IsNot Nothing AndAlso Not TxtSearch.IsDisposed Then
                TxtSearch.Select()
                ' After the search, the caret is placed at the end of the text, if the box still
                ' exists.
                TxtSearch.SelectionStart = TxtSearch.Text.Length
            End If
        End If
        TxtSearch.SelectAll()
    End Sub

#Region "Selection Events"

    Private Async Sub BarTreeMelsavel_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarTreeMelsavel.ItemClick
        Dim availabilitySql As String
        Dim capturedSource As String
        Dim capturedUserNo As Long
        Dim capturedBranchId As Long
        Dim capturedPermissionIdentity As String
        Dim capturedBalanceVersion As Long
        Dim treeID As Long
        ' A changed company context stops the action before any query is sent.
        If IsFormUnavailable() OrElse Not SearchCompanyUnchanged() Then Exit Sub
        ' A missing or non-numeric focused TreeID falls back to the default, and any id that is
        ' not positive exits.
        treeID = OBJ.ToDec(GridView1.GetFocusedRowCellValue("TreeID"), Nothing)
        If treeID <= 0 Then Exit Sub
        ' These values are captured so that after each await the code can tell whether company,
        ' user, branch, permissions or balance version have changed; if any has, the result is
        ' discarded.
        capturedSource = VelratoReadOnlyDataLoader.CaptureCompanySource()
        capturedUserNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        capturedBranchId = CurrentBranchID
        capturedPermissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        capturedBalanceVersion = _searchBalanceVersion
        availabilitySql = AccountAvailabilitySql(treeID)
        Try
            ' The availability query is not cancellable; staleness is detected afterwards instead.
            Dim availableDataTable As DataTable = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(availabilitySql, capturedSource, 30, CancellationToken.None)
            Using doesAccountExist As DataTable = availableDataTable
                ' Exactly one row with a positive N is required, along with an unchanged snapshot.
                ' Otherwise the popup is silently skipped.
                If doesAccountExist.Rows.Count <> 1 OrElse TelvaBexModule.OBJ.ToDec(doesAccountExist.Rows(0)("N"), Nothing) <= 0 OrElse IsFormUnavailable() OrElse capturedBalanceVersion <> _searchBalanceVersion OrElse capturedUserNo <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse capturedBranchId <> TelvaBexModule.CurrentBranchID OrElse capturedPermissionIdentity <> VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() OrElse Not String.Equals(capturedSource, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) Then Exit Sub
            End Using
            Dim availableCurrencies As DataTable = Await SilaScopedAccountBalance.ReadCurrentCurrenciesAsync(capturedSource, treeID, TelvaBexModule.SysCurrID)
            Using currenciesResult As DataTable = availableCurrencies
                ' The snapshot is checked again because the currency read is a second await during
                ' which context may change.
                If IsFormUnavailable() OrElse capturedBalanceVersion <> _searchBalanceVersion OrElse capturedUserNo <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse capturedBranchId <> TelvaBexModule.CurrentBranchID OrElse Not String.Equals(capturedSource, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) OrElse capturedPermissionIdentity <> VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() Then Exit Sub
                ' A Nothing result means the balance is outside the user's current scope, which is
                ' reported instead of shown as empty.
                If currenciesResult Is Nothing Then
                    XtraMessageBox.Show(Me, "الرصيد غير متاح ضمن نطاقك الحالي.", "رصيد الحساب", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Using frm As New FrmSearch
                    ' The table follows the column layout FrmSearch uses. The i and no columns are
                    ' filled with zeros, and Col5 carries each currency's balance, shown with
                    ' three decimals.
                    Using dt As New DataTable
                        dt.Columns.Add("i", GetType(Long))
                        dt.Columns.Add("no", GetType(Long))
                        dt.Columns.Add("name", GetType(String))
                        dt.Columns.Add("Col5", GetType(Decimal))
                        For Each dr0 As DataRow In currenciesResult.Rows
                            dt.Rows.Add(0L, 0L, dr0("CurrName"), dr0("CurrMelsavel"))
                        Next
                        frm.DT = dt

                        ' The title comes from the ScopeLabel property attached to the currency
                        ' result. A missing label converts to an empty string.
                        frm.Text = Convert.ToString(currenciesResult.ExtendedProperties.Item("ScopeLabel"))
                        frm.GridView1.Columns.ColumnByName("colName").Caption = "العملة"
                        frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
                        frm.GridView1.Columns.ColumnByName("colCol5").Caption = "الرصيد"
                        frm.GridView1.Columns.ColumnByName("colCol5").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        frm.GridView1.Columns.ColumnByName("colCol5").DisplayFormat.FormatString = "n3"

                        ' The popup reference is held only while the modal dialog is open, and
                        ' Finally clears it even if ShowDialog throws.
                        _searchBalancePopup = frm
                        Try
                            frm.ShowDialog(Me)
                        Finally
                            _searchBalancePopup = Nothing
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Every failure here is recorded in diagnostics and no message is shown to the user.
            VelratoFailureDiagnostics.Capture(ex, "AccountSearch.BalancePopup", "", Nothing)
        End Try
    End Sub

#End Region

End Class
