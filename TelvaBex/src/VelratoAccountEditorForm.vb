' Edits accounts in one of two modes, chosen by the flag passed to InitializeEditor: a
' chart-of-accounts tree with a modal edit dialog, or an account card beside a searchable list.
' InitializeEditor and the bind/configure methods wire the handlers first. OnLoad then captures
' the working context (company source, user number, permission identity, default cost center),
' sets _ready and loads the list through RefreshAccountList. Load, save, delete, move, renumber
' and export each re-check that context first, and RefreshAccountRegisterScope closes or reloads
' the form on activation when the context has changed. LoadAccountFields fills the editors listed
' in _fields and keeps a snapshot of their values, so SaveAccount sends only the fields the user
' changed. _binding and RecordStatus loading scopes stop programmatic data and text changes from
' starting the handlers again.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils.Layout
Imports TelvaBex.TelvaBexModule
Imports System.Windows.Forms
Imports ZaldaTor.Core

''' <summary>
''' Shared editor for the chart and the card screens; the derived form calls InitializeEditor, then
''' BindDesignedAccountFields and either BindCardCommands or ConfigureChartActions, and the base
''' form's handler events drive the rest.
''' </summary>
Friend Class VelratoAccountEditorForm
    Inherits FrmTree
    ''' <summary>
    ''' True in chart-of-accounts mode, False in card mode. It selects which handlers
    ''' InitializeEditor wires, which columns ApplyColumnLayout shows, what F1/F10/F11 do, and
    ''' whether new and edited accounts open in the modal dialog.
    ''' </summary>
    Private _chart As Boolean
    Private _heading As LabelControl
    ' ─── Account-name search ─────────────────────────────────
    Private _lookingUpAccount As Boolean
    ''' <summary>
    ''' Name text saved when a Ctrl+F lookup starts. EndAccountNameLookup writes it back, so search
    ''' text typed into TreeName never stays there as the account name.
    ''' </summary>
    Private _nameBeforeLookup As String
    ''' <summary>
    ''' Debounce for the card's name search: each text change stops and restarts it, so
    ''' ApplyAccountNameFilter runs once, 300 ms after the last keystroke.
    ''' </summary>
    Private ReadOnly _nameFilterDelay As New System.Windows.Forms.Timer With {.Interval = 300}
    ' ─── Renumbering entry point ─────────────────────────────
    Private _changeNumber As ButtonEdit
    ''' <summary>
    ''' Set while a posted refresh from QueueListRefresh is waiting, so a burst of triggers produces
    ''' one RefreshAccountList.
    ''' </summary>
    Private _refreshPending As Boolean
    ''' <summary>
    ''' True while TreeList1.DataSource is being replaced. The DataSourceChanged and TextChanged
    ''' handlers check it and return early, which stops RestoreIndependentList and the filter from
    ''' running again inside a rebind.
    ''' </summary>
    Private _binding As Boolean
    ''' <summary>
    ''' False until OnLoad has captured the context. RefreshAccountRegisterScope sets it back to
    ''' False before closing the form, which makes every refresh and context check after that point
    ''' fail.
    ''' </summary>
    Private _ready As Boolean
    ''' <summary>
    ''' Table last bound to the tree. RefreshAccountList stores the list cost center in its
    ''' ExtendedProperties("BalanceListCost"), and SameEditorContext compares that value with the
    ''' current one.
    ''' </summary>
    Private _activeList As DataTable
    ''' <summary>
    ''' Company source, user number and permission identity captured in OnLoad; SameEditorContext
    ''' requires all three to still match before any read or write.
    ''' </summary>
    Private _source As String
    Private _actor As Long
    Private _permissionIdentity As String
    Private _chartName As TextEdit
    ''' <summary>
    ''' Set only while ShowChartDialog's modal dialog is open. While it is set, Warn and
    ''' MessageOwner target the dialog, and SaveAccount can keep the dialog open for the next draft.
    ''' </summary>
    Private _chartDialog As FrmChartAccountDialog
    Private Const CardLayoutVersion As String = "S-C1482"
    ''' <summary>
    ''' Set in BeforeLoadLayout when the stored layout version is not CardLayoutVersion.
    ''' CardLayoutRestored uses it once to decide whether to reset the card columns to their
    ''' defaults.
    ''' </summary>
    Private _cardLayoutIsOld As Boolean
    Private _renumberMenu As BarButtonItem
    Private _changeNumberMenu As BarButtonItem
    Private _reparentMenu As BarButtonItem
    ' ─── Selection restored after a refresh ──────────────────
    Private _selectRecordAfterRefresh As Long
    ' ─── Account-card state ──────────────────────────────────
    Private _loadedRecordId As Long
    ''' <summary>
    ''' Snapshot taken by CaptureValues(False) right after a record loads. SaveAccount compares
    ''' against it to send only changed fields. Nothing means no record is loaded, and edit saves
    ''' are refused.
    ''' </summary>
    Private _loadedValues As Dictionary(Of String, Object)
    ''' <summary>
    ''' User's default cost center. New drafts use it, and so do saves by users who may not change
    ''' the cost center. RefreshAccountRegisterScope reloads when it changes.
    ''' </summary>
    Private _defaultCostCenterId As Long
    Private _settlementAccount As Boolean
    ''' <summary>
    ''' Sub-ledger control accounts, loaded only in chart mode when the display is enabled. When the
    ''' list is not empty, RefreshAccountList runs ApplyAnalyticScope and SaveAccount blocks new
    ''' children under these accounts.
    ''' </summary>
    Private _analyticControls As List(Of SilaSubLedgerControl) = New List(Of SilaSubLedgerControl)
    ''' <summary>
    ''' Editors read and written by control name in CaptureValues and LoadAccountFields.
    ''' BindDesignedAccountFields fills it, so it stays empty until that method runs.
    ''' </summary>
    Private ReadOnly _fields As New List(Of Control)
    ''' <summary>
    ''' Compared with "BarEmployee" for the employee tab and with "BarKhazena"/"BarBank" for
    ''' settlement support.
    ''' </summary>
    Friend Property CardPermission As String = ""
    Friend Property ForceEmployeeTab As Boolean
    ''' <summary>Wires the handlers shared by the chart and card editors.</summary>
    Protected Sub InitializeEditor(heading As LabelControl, chart As Boolean)
        _chart = chart
        _heading = heading
        ApplyColumnLayout()

        If Not _chart Then
            TreeName.Properties.TextEditStyle = TextEditStyles.Standard
            TreeName.Properties.NullValuePrompt = "اكتب اسم الحساب أو رقمه"
            AddHandler TreeName.TextChanged,
                Sub()
                    ' Programmatic writes made while binding or inside a RecordStatus loading
                    ' scope do not restart the search, so loading a record never filters the list
                    ' by its own name.
                    If _ready AndAlso Not _binding AndAlso Not RecordStatus.IsLoading Then
                        _nameFilterDelay.Stop()
                        _nameFilterDelay.Start()
                    End If
                End Sub
            ' ApplyAccountNameFilter runs on the UI thread when the debounce timer fires.
            AddHandler _nameFilterDelay.Tick, AddressOf ApplyAccountNameFilter
            AddHandler TreeList1.DoubleClick, AddressOf OpenCardAccount
            AddHandler TreeName.KeyDown, AddressOf AccountNameKeyDown
            AddHandler TreeList1.CustomColumnDisplayText, AddressOf FrmChartOfAccounts.FormatChartAccountName
            AddHandler TreeList1.BeforeLoadLayout,
                Sub(sender, e)
                    ' A missing previous version compares as empty, so a layout saved without a
                    ' version counts as old and its columns are reset.
                    _cardLayoutIsOld = Not String.Equals(If(e.PreviousVersion, String.Empty), CardLayoutVersion, StringComparison.Ordinal)
                End Sub
            AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf CardLayoutRestored
            ' The restore event belongs to the service, not the form, so the handler is detached
            ' on dispose and the service stops calling CardLayoutRestored on this form.
            AddHandler Disposed, Sub() RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf CardLayoutRestored
            ' The name editor's dropdown never opens; opening it moves focus to the first matching
            ' row of the list instead.
            AddHandler TreeName.QueryPopUp, Sub(sender, e)
                                               e.Cancel = True
                                               FocusRegisterMatches()
                                           End Sub
        End If
        ' When other code replaces the tree's data source, RestoreIndependentList binds
        ' _activeList again.
        AddHandler TreeList1.DataSourceChanged, AddressOf LegacyListRefreshed
        AddHandler TreeName.EditValueChanged, AddressOf RestoreIndependentList
        AddHandler Disposed, Sub() _nameFilterDelay.Dispose()
        AddHandler TreeList1.KeyDown,
            Sub(sender, e)
                ' Enter in the card list loads the focused account; the key is consumed so the
                ' tree does not also handle it.
                If Not _chart AndAlso e.KeyCode = Keys.Enter AndAlso FocusedAccountId() > 0 Then
                    ReloadSelected(FocusedAccountId())
                    e.SuppressKeyPress = True
                End If
            End Sub
        AddHandler TreeList1.FocusedNodeChanged, Sub() UpdateNumberActions()
        AddHandler TreeName.ButtonClick,
            Sub()
                ' The name editor's button reloads the account whose id is in TreeID when it
                ' differs from the one loaded, for example after TreeID was set without a load.
                Dim currentId As Long = CLng([OBJ].ToDec(TreeID.Text, Nothing))
                If currentId > 0 AndAlso _loadedRecordId <> currentId Then
                    ReloadSelected(currentId)
                End If
            End Sub
        AddHandler TreeID.TextChanged, Sub() UpdateNumberActions()
        ' The refresh is posted rather than run, because this handler also fires during binding
        ' and repeated toggles collapse into one reload.
        AddHandler ShowSubLedgerParties.CheckedChanged, AddressOf QueueListRefresh
        ' Keeps TreeCostID pinned to the list cost center for users who may not change it.
        AddHandler TreeCostID.TextChanged, AddressOf RetainLegacyPickerScope
        AddHandler ParentChanged, Sub() UpdateNumberActions()
    End Sub
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Nothing runs in the designer; it has no database or user context.
        If DesignMode OrElse LicenseManager.UsageMode = LicenseUsageMode.Designtime Then Return
        MyBase.OnLoad(e)
        ' Stops if the form was disposed during base loading or if InitializeEditor was never
        ' called.
        If IsDisposed OrElse Disposing OrElse _heading Is Nothing Then Return
        ' These values form the context that SameEditorContext compares on each later operation.
        _source = VelratoReadOnlyDataLoader.CaptureCompanySource()
        _actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        _defaultCostCenterId = UserDefaultCostCenter()
        _permissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        If Not _chart Then
            ' Removes an existing title prefix before adding it again, so "الحسابات | X" gives
            ' heading X and the title keeps one prefix.
            Dim title As String = If(Text.StartsWith("الحسابات | ", StringComparison.Ordinal),
                                     Text.Substring("الحسابات | ".Length), Text)
            _heading.Text = title
            Text = "الحسابات | " & title
        End If

        ' Applied again so ApplyCardColumns sees the CardPermission and ForceEmployeeTab values
        ' set when the form loads.
        If Not _chart Then ApplyColumnLayout()
        ' The employee tab shows only in card mode: when forced, when the card permission is
        ' "BarEmployee", or when the parent account equals TreeDr's TreeID_Employee value.
        XtraTabPageEmp.PageVisible = Not _chart AndAlso (ForceEmployeeTab OrElse String.Equals(CardPermission, "BarEmployee", StringComparison.Ordinal) OrElse (TreeDr IsNot Nothing AndAlso TempParentTreeID > 0 AndAlso TempParentTreeID = CLng([OBJ].ToDec(TreeDr("TreeID_Employee"), Nothing))))
        ShowAllTree.Visible = False ' واجهة الحساب دائماً تضم جميع الحسابات
        ' If loading fails, the error is logged and the chart loads without sub-ledger badges or
        ' hidden-node filtering.
        If _chart AndAlso SilaSubLedgerDisplay.IsEnabledCached() Then
            Try
                _analyticControls = SilaSubLedgerControlService.LoadControls([OBJ].SQLconn.ConnectionString)
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "AccountEditors.AnalyticControls", "", Nothing)
            End Try
        End If
        ' Settlement fields depend on the parent account's card kind; SupportsSettlement always
        ' returns False in chart mode.
        _settlementAccount = SupportsSettlement(TempParentTreeID)
        UpdateNumberActions()
        ' _ready must be True before RefreshAccountList, which otherwise returns without loading.
        _ready = True
        RefreshAccountList()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Depth 0 collapses every node (Level < 0 is never true), so the chart opens with only its
        ' root accounts showing.
        If _chart Then ExpandToLevel(0)
        ' Posted so the command state is computed after the form and its menus have finished
        ' showing.
        If _ready Then BeginInvoke(New MethodInvoker(AddressOf UpdateNumberActions))
    End Sub
    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        ' Checked on each activation: another screen may have switched the user, company or cost
        ' center, and this may close the form.
        RefreshAccountRegisterScope()
        UpdateNumberActions()
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Ctrl+F in chart mode edits the auto-filter cell of the name column. In card mode it
        ' starts a lookup in TreeName and saves the previous name only on the first press, so
        ' Escape restores the original even after repeated Ctrl+F.
        If e.Control AndAlso e.KeyCode = Keys.F Then
            If _chart Then
                TreeList1.Focus()
                TreeList1.FocusedColumn = colTreeName
                TreeList1.FocusedNode = TreeList1.Nodes.AutoFilterNode
                TreeList1.ShowEditor()
            Else
                If Not _lookingUpAccount Then _nameBeforeLookup = TreeName.Text
                _lookingUpAccount = True
                TreeName.Focus()
                TreeName.SelectAll()
            End If
            e.SuppressKeyPress = True
        ElseIf _chart AndAlso e.Shift AndAlso e.KeyCode = Keys.F10 Then
            ChartTreeKeyDown(TreeList1, e)
        Else
            ' F1 opens a root draft (chart) or a child of the screen's parent (card). F10 saves
            ' only in card mode. F11 deletes; in chart mode the focused account is loaded first.
            Select Case e.KeyCode
                Case Keys.F1 : If _chart Then PrepareRoot() Else PrepareNew()
                Case Keys.F10 : If Not _chart Then SaveAccount(False, False)
                Case Keys.F11 : If _chart Then RunForFocused(AddressOf DeleteAccount) Else DeleteAccount()
                Case Keys.F5 : RefreshAccountList()
                ' Keys not handled here go to the base form and are not suppressed.
                Case Else : MyBase.OnKeyDown(e)
                    Return
            End Select
            e.SuppressKeyPress = True
        End If
    End Sub
    ''' <summary>Command handlers used by both the tree and designed-card views.</summary>
    Protected Sub BindCardCommands(save As DevExpress.XtraEditors.SimpleButton, [remove] As DevExpress.XtraEditors.SimpleButton,
                             create As DevExpress.XtraEditors.SimpleButton, ledger As DevExpress.XtraEditors.SimpleButton,
                             refresh As DevExpress.XtraEditors.SimpleButton,
                             openItem As BarButtonItem, ledgerItem As BarButtonItem,
                             exportItem As BarButtonItem,
                             numberItem As BarButtonItem, moveItem As BarButtonItem)
        ' Passing True asks for confirmation before an existing account is updated.
        AddHandler save.Click, Sub() SaveAccount(True, False)
        AddHandler [remove].Click, Sub() DeleteAccount()
        AddHandler create.Click, Sub() PrepareNew()
        AddHandler ledger.Click, Sub() OpenAccountLedger(_loadedRecordId)
        AddHandler refresh.Click, Sub() RefreshAccountList()
        AddHandler openItem.ItemClick, Sub() ReloadSelected(FocusedAccountId())
        AddHandler ledgerItem.ItemClick, Sub() OpenAccountLedger(FocusedAccountId())
        AddHandler exportItem.ItemClick, Sub() ExportExcel()
        AddHandler numberItem.ItemClick, Sub() ShowRenumber(False)
        AddHandler moveItem.ItemClick, Sub() MoveAccount()
        _renumberMenu = numberItem
        ' Recomputes button visibility from the current rights. A new record (TreeID 0) always
        ' shows Save; an existing one needs ChEditHaraka. Runs on Shown, Activated and each TreeID
        ' change, so it follows loads and user switches.
        Dim refreshCommandState As Action = Sub()
                                                Dim canEditAccount As Boolean = UserCan("ChEditHaraka")
                                                Dim canReadLedger As Boolean = UserCan("BarTreeHaraka")
                                                save.Visible = If(CLng([OBJ].ToDec(TreeID.Text, Nothing)) = 0, True, canEditAccount)
                                                [remove].Visible = UserCan("ChDeleteHaraka")
                                                ledger.Visible = canReadLedger
                                                ledgerItem.Visibility = If(canReadLedger, BarItemVisibility.Always, BarItemVisibility.Never)
                                                moveItem.Visibility = If(canEditAccount, BarItemVisibility.Always, BarItemVisibility.Never)
                                            End Sub
        AddHandler Shown, Sub() refreshCommandState()
        AddHandler Activated, Sub() refreshCommandState()
        AddHandler TreeID.TextChanged, Sub() refreshCommandState()
    End Sub
    ''' <summary>
    ''' A left double-click on the select image of a parent node's name cell toggles the node open
    ''' or closed.
    ''' </summary>
    Private Sub NavigateChartAccount(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then
            Return
        End If

        Dim hitInfo As TreeListHitInfo = TreeList1.CalcHitInfo(e.Location)
        If hitInfo.HitInfoType = HitInfoType.SelectImage AndAlso hitInfo.Column Is colTreeName AndAlso hitInfo.Node IsNot Nothing AndAlso
           hitInfo.Node.HasChildren Then
            hitInfo.Node.Expanded = Not hitInfo.Node.Expanded
        End If
    End Sub

    ''' <summary>Creates menus and shortcuts for the chart-of-accounts workspace.</summary>
    Protected Sub ConfigureChartActions(chart As FrmChartOfAccounts)
        ' Chart-only wiring; the three number menu items are kept so UpdateNumberActions can show
        ' and enable them.
        AddHandler TreeList1.MouseDoubleClick, AddressOf NavigateChartAccount

        _changeNumberMenu = chart.ChangeNumberItem
        _renumberMenu = chart.RenumberItem
        _reparentMenu = chart.ReparentItem
        AddHandler chart.NewRoot.ItemClick, Sub() PrepareRoot()
        AddHandler chart.NewChild.ItemClick, Sub() PrepareRelative(True)
        AddHandler chart.NewPeer.ItemClick, Sub() PrepareRelative(False)
        AddHandler chart.EditAccountItem.ItemClick, Sub() EditFocusedAccount()
        AddHandler chart.LedgerItem.ItemClick, Sub() OpenAccountLedger(FocusedAccountId())
        AddHandler chart.NewAccount.Click, Sub() ShowCommandMenu(chart.NewAccountCommands, chart.NewAccount)
        AddHandler chart.AccountLedger.Click, Sub() OpenAccountLedger(FocusedAccountId())
        AddHandler chart.RefreshAccounts.Click, Sub() RefreshAccountList()
        AddHandler chart.CloseAction.Click, Sub() Close()
        For Each levelItem As BarButtonItem In chart.LevelItems
            ' Each level item expands to its own index, so the item at index 2 expands roots and
            ' level-1 nodes (Level < 2) and leaves deeper nodes collapsed.
            Dim capturedLevel As Integer = Array.IndexOf(chart.LevelItems, levelItem)
            AddHandler levelItem.ItemClick,
                Sub()
                    ExpandToLevel(capturedLevel)
                    chart.StatusLabel.Text = $"مستوى عرض الدليل: {capturedLevel}"
                End Sub
        Next
        AddHandler chart.AnalyticsItem.ItemClick, Sub() ShowSubLedgerParties.Checked = Not ShowSubLedgerParties.Checked
        ' Both go through RunForFocused, which loads the focused account into the editors first so
        ' ShowRenumber reads its TreeID and TreeNum. True is the change-number variant and refuses
        ' system accounts.
        AddHandler chart.ChangeNumberItem.ItemClick, Sub() RunForFocused(Sub() ShowRenumber(True))
        AddHandler chart.RenumberItem.ItemClick, Sub() RunForFocused(Sub() ShowRenumber(False))
        AddHandler chart.ReparentItem.ItemClick, Sub() MoveHierarchy()
        AddHandler chart.MoveActivity.ItemClick, Sub() RunForFocused(AddressOf MoveAccount)
        AddHandler chart.DeleteItem.ItemClick, Sub() RunForFocused(AddressOf DeleteAccount)
        AddHandler chart.ExportItem.ItemClick, Sub() ExportExcel()
        AddHandler chart.LegacyItem.ItemClick, Sub() SilaAccountScreens.OpenLegacyForSupport(Me)
        AddHandler chart.MoreActions.Click, Sub() ShowCommandMenu(chart.MoreAccountCommands, chart.MoreActions)
        ' Each popup recalculates visibility and enabled state just before it opens, so it shows
        ' the current focus and rights.
        AddHandler chart.MoreAccountCommands.BeforePopup, Sub() UpdateChartCommands(chart)
        AddHandler chart.AccountRecordCommands.BeforePopup, Sub() UpdateChartCommands(chart)
        AddHandler chart.NewAccountCommands.BeforePopup, Sub() UpdateChartCommands(chart)
        AddHandler TreeList1.KeyDown, AddressOf ChartTreeKeyDown

        AddHandler TreeList1.FocusedNodeChanged,
            Sub()
                If _ready AndAlso Not _binding Then
                    UpdateChartStatus("")
                End If
            End Sub

        UpdateNumberActions()
    End Sub

    ''' <summary>True when sub-ledger control accounts were loaded for the chart.</summary>
    Protected ReadOnly Property ChartHasSubLedgerControls As Boolean
        Get
            ' Empty when chart mode was off, the display was disabled, or loading failed in
            ' OnLoad.
            Return _analyticControls.Count > 0
        End Get
    End Property

    Private Sub UpdateChartCommands(chart As FrmChartOfAccounts)
        ' FocusedAccountId returns 0 on the auto-filter row, so commands that need an account are
        ' disabled while filtering.
        Dim hasAccount As Boolean = FocusedAccountId() > 0
        ' The legacy screen is offered only to user number 0.
        chart.LegacyItem.Visibility =
            If(VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0,
               DevExpress.XtraBars.BarItemVisibility.Always,
               DevExpress.XtraBars.BarItemVisibility.Never)
        chart.AnalyticsItem.Visibility =
            If(_analyticControls.Count > 0,
               DevExpress.XtraBars.BarItemVisibility.Always,
               DevExpress.XtraBars.BarItemVisibility.Never)
        chart.MoveActivity.Visibility =
            If(UserCan("ChEditHaraka"),
               DevExpress.XtraBars.BarItemVisibility.Always,
               DevExpress.XtraBars.BarItemVisibility.Never)
        chart.DeleteItem.Visibility =
            If(UserCan("ChDeleteHaraka"),
               DevExpress.XtraBars.BarItemVisibility.Always,
               DevExpress.XtraBars.BarItemVisibility.Never)
        chart.NewChild.Enabled = hasAccount
        chart.NewPeer.Enabled = hasAccount
        chart.EditAccountItem.Enabled = hasAccount
        chart.LedgerItem.Enabled = hasAccount
        chart.MoveActivity.Enabled = hasAccount
        chart.DeleteItem.Enabled = hasAccount
        UpdateNumberActions()
    End Sub

    Private Sub UpdateChartStatus(Optional result As String = "")
        ' Has an effect only when this form is the chart window; in any other form it returns at
        ' once.
        Dim chart As FrmChartOfAccounts = TryCast(Me, FrmChartOfAccounts)
        If chart Is Nothing Then Return

        Dim focused As TreeListNode = TreeList1.FocusedNode
        Dim path As String = ""
        If focused IsNot Nothing AndAlso FocusedAccountId() > 0 Then
            path = Convert.ToString(focused.GetValue("TreeNum"), Globalization.CultureInfo.CurrentCulture) & " - " & Convert.ToString(focused.GetValue("TreeName"), Globalization.CultureInfo.CurrentCulture)
        End If
        chart.AccountLedger.Enabled = path.Length > 0
        ' An operation result is shown together with the focused account; for example result "R"
        ' and account 101 "Cash" give "R  |  101 - Cash". With no result, the label shows the
        ' account or a hint based on whether any rows are visible.
        If result.Length > 0 AndAlso path.Length > 0 Then
            chart.StatusLabel.Text = result & "  |  " & path
        ElseIf result.Length > 0 Then
            chart.StatusLabel.Text = result
        Else
            chart.StatusLabel.Text = If(
                path.Length > 0,
                path,
                If(TreeList1.VisibleNodesCount > 0,
                   "اختر حسابًا من النتائج.",
                   "لا توجد حسابات معروضة."))
        End If
    End Sub

    Private Sub ChartTreeKeyDown(sender As Object, e As KeyEventArgs)
        ' Handles only the Apps key and Shift+F10, and only when a node is focused.
        If e.KeyCode <> Keys.Apps AndAlso Not (e.Shift AndAlso e.KeyCode = Keys.F10) Then
            Return
        End If

        If TreeList1.FocusedNode Is Nothing Then
            Return
        End If

        ' Shows the menu near the top-right of the tree, just under the header row, with x at
        ' least 16 on a narrow tree.
        PopupMenu1.ShowPopup(
            TreeList1.PointToScreen(
                New Point(
                    Math.Max(16, TreeList1.ClientSize.Width - 72),
                    TreeList1.ColumnPanelRowHeight + 18)))
        e.SuppressKeyPress = True
    End Sub

    Private Shared Sub ShowCommandMenu(menu As DevExpress.XtraBars.PopupMenu, anchor As Control)
        menu.ShowPopup(anchor.PointToScreen(New Point(anchor.Width, 0)))
    End Sub

    ''' <summary>Loads the focused account, then runs a command for it.</summary>
    Private Sub RunForFocused(action As Action)
        Dim recordId As Long = FocusedAccountId()
        If recordId <= 0 OrElse Not SameEditorContext() Then Return
        Try
            LoadAccountFields(recordId)
            action()
        Catch ex As Exception
            ReportFailure(ex, "تعذر إكمال أمر الحساب المحدد.")
        End Try
    End Sub

    Private Sub EditFocusedAccount()
        RunForFocused(AddressOf ShowChartDialog)
    End Sub

    Private Sub MoveHierarchy()
        Dim accountId As Long = FocusedAccountId()
        ' Needs edit rights on the moved account, and again on the chosen target parent below.
        If accountId <= 0 OrElse Not CheckWriteContext("ChEditHaraka", accountId) Then
            Return
        End If

        ' The picker lists only group accounts, limited to the list cost center, and receives the
        ' source id through MoveSourceTreeID.
        Using picker As New FrmSearchTree With {
            .Text = "اختر الحساب الرئيسي الجديد",
            .AccountGroupsOnly = True,
            .MoveSourceTreeID = accountId,
            .SelectedTreeCostID = ListCostCenter()
        }
            picker.ShowDialog(Me)
            ' A closed picker leaves an id of 0 or less, which ends the method without a move.
            Dim targetParentId As Long = CLng([OBJ].ToDec(picker.TreeID, Nothing))
            If targetParentId <= 0 OrElse Not CheckWriteContext("ChEditHaraka", targetParentId) Then
                Return
            End If

            Try
                ' The target parent must be visible in the current cost scope, loaded with hidden
                ' accounts only if the user may see them.
                If Not AccountIsInCostScope(
                    SilaAccountCardService.LoadAccount(
                        [OBJ].SQLconn.ConnectionString,
                        targetParentId,
                        UserCan("ShowHideTree"))) Then

                    Warn("الحساب الرئيسي غير متاح في النطاق الحالي.")
                    Return
                End If

                ' Only an OK result from the preview records the history entry and refreshes; any
                ' other result returns with no further change.
                Using preview As New FrmTreeRenumberPreview(accountId, targetParentId, picker.TreeName)
                    If preview.ShowDialog(Me) <> DialogResult.OK Then
                        Return
                    End If

                    SetUserHistory(0, 0, "نقل حساب",
                        "نقل الحساب " & accountId.ToString() & " إلى " & targetParentId.ToString())
                End Using

                ' The moved account is focused again once the list is rebuilt.
                _selectRecordAfterRefresh = accountId
                RefreshAccountList()
            Catch ex As Exception
                ReportFailure(ex, "تعذر نقل الحساب إلى الحساب الرئيسي المحدد.")
            End Try
        End Using
    End Sub

    Private Sub ShowChartDialog()
        ' Nothing opens in card mode or while a dialog is already open, so dialogs never nest.
        If Not _chart OrElse _chartDialog IsNot Nothing Then
            Return
        End If

        Using dialog As New FrmChartAccountDialog
            dialog.Width = Math.Min(
                Width,
                Screen.FromControl(Me).WorkingArea.Width)
            _chartDialog = dialog
            dialog.HeaderLabel.Text = If(_loadedRecordId > 0, "تعديل الحساب", "إضافة حساب")
            dialog.Text = "الحسابات | " & dialog.HeaderLabel.Text
            dialog.StatusLabel.Text = If(_loadedRecordId > 0, "الحساب المحدد: " & TreeNum.Text, "حساب جديد")
            Dim canEditAccount = _loadedRecordId <= 0 OrElse UserCan("ChEditHaraka")
            dialog.SaveAccount.Visible = canEditAccount
            dialog.SaveAndNewAccount.Visible = canEditAccount
            ' The shared editor group is moved into the dialog; the Finally block puts it back
            ' into SidePanelTop even if the dialog throws.
            dialog.ChartAccountEditorHost.Controls.Add(GroupControl1)
            ' The dialog has its own name editor. Its text is copied into TreeName before each
            ' save because SaveAccount and CaptureValues read TreeName.
            _chartName.Text = TreeName.Text
            AddHandler dialog.Shown, Sub()
                                         _chartName.Select()
                                     End Sub
            AddHandler dialog.SaveAccount.Click, Sub()
                                                     TreeName.Text = _chartName.Text
                                                     SaveAccount(False, False)
                                                 End Sub
            AddHandler dialog.SaveAndNewAccount.Click, Sub()
                                                           TreeName.Text = _chartName.Text
                                                           SaveAccount(False, True)
                                                       End Sub
            Try
                dialog.ShowDialog(Me)
            Finally
                SidePanelTop.Controls.Add(GroupControl1)
                ' Clearing the reference sends Warn and MessageOwner back to the form itself.
                _chartDialog = Nothing
            End Try
        End Using

        TreeList1.Focus()
    End Sub

    Protected Sub BindDesignedAccountFields(number As ButtonEdit, level As LabelControl,
                                            visibility As ComboBoxEdit, Optional chartName As TextEdit = Nothing,
                                            Optional chartParent As TextEdit = Nothing)
        ' Keeps the HideTree toggle and the visibility combo in step: index 0 means shown, 1 means
        ' hidden. Each side changes the other only when they differ, so the two handlers do not
        ' keep calling each other.
        Dim syncVisibility As Action =
            Sub()
                Dim selected As Integer = If(HideTree.IsOn, 1, 0)
                If visibility.SelectedIndex <> selected Then
                    visibility.SelectedIndex = selected
                End If
            End Sub
        AddHandler HideTree.EditValueChanged, Sub() syncVisibility()
        AddHandler visibility.SelectedIndexChanged,
            Sub()
                ' No selection (index -1) resets the combo from the toggle instead of changing the
                ' toggle.
                If visibility.SelectedIndex < 0 Then
                    syncVisibility()
                    Return
                End If
                Dim hidden As Boolean = visibility.SelectedIndex = 1
                If HideTree.IsOn <> hidden Then
                    HideTree.IsOn = hidden
                End If
            End Sub
        syncVisibility()
        _changeNumber = number
        _chartName = chartName
        ' The tooltip goes on whichever name editor is in use and falls back to its AccessibleName
        ' when the text is blank.
        Dim activeName As TextEdit = If(chartName, TreeName)
        AddHandler activeName.TextChanged,
            Sub()
                activeName.ToolTip = If(
                    String.IsNullOrWhiteSpace(activeName.Text),
                    activeName.AccessibleName,
                    activeName.Text)
            End Sub

        _changeNumber.Text = TreeNum.Text
        level.Text = TreeLevel.Text
        AddHandler _changeNumber.ButtonClick, Sub() ShowRenumber(True)
        ' The number button and level label copy TreeNum and TreeLevel on each change, so loads
        ' and renumbers show up in the designed layout.
        AddHandler TreeNum.TextChanged, Sub() _changeNumber.Text = TreeNum.Text
        AddHandler TreeLevel.TextChanged, Sub() level.Text = TreeLevel.Text
        ' These editors are read and written in both modes. Chart mode returns after this list;
        ' card mode adds contact, employee, settlement and car editors.
        _fields.AddRange(New Control() {TreeName, TreeType, TreeGroup, TreeCurrID, TreeCostID, IsMa, IsDa, HideTree,
                                        ChShowInAllTreeCost, AccountClass, AccountClassManual, TreeNote, MelsavelFirstMa, MelsavelFirstDa})
        If chartParent IsNot Nothing Then
            chartParent.Text = TreeParentName.Text
            AddHandler TreeParentName.TextChanged, Sub() chartParent.Text = TreeParentName.Text
            Return
        End If
        _fields.AddRange(New Control() {ContCode, MobileNo, TreeAddress, TreeLocation, TreeCity, TreeNat,
                                    TreeIdType, TreeIdNumber, TreeDetails, ShiftSettlementTreeID,
                                    EmpNickName, EmpDepart, EmpIdNo, EmpDateStart, EmpBank, EmpBankNo, EmpBioID, EmpPayrollGroup,
                                    EmpMoratab, EmpHoures, EmpHouresMoratab, EmpHouresPlusMoratab, EmpPayrollActive, EmpNote,
                                    CarName, CarIDNo, CarEngine, CarCountry, CarYearMade, CarColor, CarMeter, CarMoreInfo})
    End Sub

    Private Sub OpenAccountLedger(id As Long)
        ' Checks in order: context, a saved id, ledger rights, then cost scope of the freshly
        ' loaded account. The ledger opens modally in the system currency.
        If Not SameEditorContext() Then Return
        If id <= 0 Then
            Warn("افتح حساباً محفوظاً لعرض كشفه.")
            Return
        End If
        If Not UserCan("BarTreeHaraka") Then
            Warn("ليس لديك صلاحية عرض كشف الحساب.")
            Return
        End If
        Try
            If Not AccountIsInCostScope(
                SilaAccountCardService.LoadAccount([OBJ].SQLconn.ConnectionString, id, UserCan("ShowHideTree"))) Then

                Warn("الحساب غير متاح في النطاق الحالي.")
                Return
            End If
            Using ledger As New FrmTreeHaraka With {
                .SelectedTreeID = id,
                .SelectedCurrID = CLng([OBJ].ToDec(SysCurrID, Nothing)),
                .SelectedCurrName = Convert.ToString(SysCurrName, Globalization.CultureInfo.CurrentCulture),
                .MinimizeBox = False
            }
                ledger.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ReportFailure(ex, "تعذر فتح كشف الحساب.")
        End Try
    End Sub
    Private Sub ApplyColumnLayout()
        ' The built-in find panel is turned off; card mode searches through TreeName and chart
        ' mode through the auto-filter row shown only when _chart is True.
        TreeList1.OptionsFind.AlwaysVisible = False
        TreeList1.OptionsFind.AllowFindPanel = False
        TreeList1.HideFindPanel()
        TreeList1.OptionsView.AutoWidth = True
        TreeList1.OptionsView.ShowAutoFilterRow = _chart
        TreeList1.OptionsView.ShowFilterPanelMode = DevExpress.XtraTreeList.ShowFilterPanelMode.Never
        TreeList1.OptionsFilter.AllowAutoFilterConditionChange = DefaultBoolean.False
        colTreeName.OptionsFilter.AutoFilterCondition = AutoFilterCondition.Contains
        For Each hidden As TreeListColumn In {colTreeNumDoted, colTreeGroup, colMobileNo, colTreeNote, colFirstTreeMelsavel, colTreeCostName}
            hidden.Visible = False
        Next
        ' Index -1 hides the account number column by default, although ApplyAccountNameFilter
        ' still matches TreeNum.
        SetDefaultColumn(colTreeNum, -1, 64, 100)
        colTreeNum.Caption = "رقم الحساب"
        SetDefaultColumn(colTreeName, 0, 102, If(_chart, 440, 242))
        colTreeName.Caption = "اسم الحساب"
        colTreeLevel.Visible = False
        colTreeType.Visible = _chart
        If _chart Then
            TreeList1.HierarchyColumn = colTreeName
            TreeList1.OptionsView.ShowHorzLines = True
            SetDefaultColumn(colTreeType, 1, 95, 130)
            colTreeName.FilterMode = ColumnFilterMode.DisplayText
            colTreeNum.OptionsColumn.FixedWidth = True
            colTreeType.OptionsColumn.FixedWidth = True
            colTreeMelsavel.OptionsColumn.FixedWidth = True
            colTreeLevel.MinWidth = 63
            colTreeLevel.Caption = "المستوى"
        End If
        colTreeMelsavel.MinWidth = 110
        colTreeMelsavel.Width = 165
        ' The balance column is hidden in the chart and placed second in the card.
        colTreeMelsavel.VisibleIndex = If(_chart, -1, 1)
        If Not _chart Then
            ' The layout is stamped with CardLayoutVersion; a saved layout with another version
            ' sets _cardLayoutIsOld before it loads.
            TreeList1.OptionsLayout.LayoutVersion = CardLayoutVersion
            ApplyCardColumns(True)
        End If
        SilaGridAlignment.CenterAllColumns(TreeList1)
        For Each col As TreeListColumn In TreeList1.Columns
            col.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
            col.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' With showNew True, the default card arrangement is rebuilt; with False, columns are only
    ''' made available in the customization form and the user's saved order stays.
    ''' </summary>
    Private Sub ApplyCardColumns(showNew As Boolean)
        If _chart Then
            Return
        End If
        ' The department column can be customized only on employee cards.
        Dim canEditEmployee As Boolean = String.Equals(CardPermission, "BarEmployee", StringComparison.Ordinal) OrElse ForceEmployeeTab
        For Each col In {colTreeNum, colTreeGroup, colTreeCostName, colFirstTreeMelsavel,
                         colSaveDate, colMobileNo, colTreeCity, colTreeAddress, colTreeNote}
            col.OptionsColumn.ShowInCustomizationForm = True
            col.OptionsColumn.AllowMove = True
            col.OptionsColumn.AllowMoveToCustomizationForm = True
        Next
        colEmpDepart.OptionsColumn.ShowInCustomizationForm = canEditEmployee
        colEmpDepart.OptionsColumn.AllowMove = canEditEmployee
        colEmpDepart.OptionsColumn.AllowMoveToCustomizationForm = canEditEmployee
        colTreeNum.Caption = "رقم الحساب"
        colSaveDate.Caption = "تاريخ الإضافة"
        colTreeName.FilterMode = ColumnFilterMode.DisplayText
        If Not showNew Then
            Return
        End If
        For Each col As TreeListColumn In {colTreeNum, colTreeGroup, colTreeCostName, colFirstTreeMelsavel, colSaveDate, colEmpDepart}
            col.Visible = False
        Next
        With colTreeName
            .Visible = True
            .VisibleIndex = 0
            .MinWidth = 150
            .Width = 300
        End With
        If colTreeMelsavel.Visible Then
            colTreeMelsavel.VisibleIndex = 1
        End If
        Dim movable() As DevExpress.XtraTreeList.Columns.TreeListColumn =
            {colMobileNo, colTreeCity, colTreeAddress, colTreeNote}
        Dim widths() As Integer = {120, 100, 220, 200}
        For Each col As TreeListColumn In movable
            col.Visible = False
        Next
        ' Columns go in from last to first at the same index, and each insert pushes the earlier
        ' ones right. With the balance column visible, Note goes to 2, then Address, City and
        ' MobileNo, ending as MobileNo 2, City 3, Address 4, Note 5.
        Dim index As Integer = If(colTreeMelsavel.Visible, 2, 1)
        For position As Integer = movable.Length - 1 To 0 Step -1
            movable(position).Visible = True
            movable(position).VisibleIndex = index
            movable(position).Width = widths(position)
        Next
    End Sub

    Private Sub CardLayoutRestored(view As Object)
        ' Other views and chart mode are ignored, as is a form that is being disposed.
        If _chart OrElse Not ReferenceEquals(TreeList1, view) OrElse IsDisposed OrElse Disposing Then
            Return
        End If
        ' The flag is read and cleared, so only the restore that follows an outdated layout resets
        ' the columns; later restores keep the user's layout.
        Dim newLayout As Boolean = _cardLayoutIsOld
        _cardLayoutIsOld = False
        ApplyCardColumns(newLayout)
        SilaGridAlignment.CenterAllColumns(TreeList1)
    End Sub

    Private Shared Sub SetDefaultColumn(column As TreeListColumn, index As Integer, minimum As Integer, width As Integer)
        column.MinWidth = minimum
        column.Width = width
        column.VisibleIndex = index
    End Sub

    ' ─── Account name search ─────────────────────────────────

    Private Sub ApplyAccountNameFilter()
        ' Stopping the timer first makes each burst of typing apply the filter once, also when
        ' FocusRegisterMatches calls this directly.
        _nameFilterDelay.Stop()
        If Not _ready OrElse _binding OrElse RecordStatus.IsLoading OrElse _chart Then Return
        Dim query As String = TreeName.Text.Trim()
        ' An empty query removes the filter and shows every account.
        If query.Length = 0 Then
            TreeList1.ActiveFilterCriteria = Nothing
            Return
        End If
        ' A row matches when the query is part of its name or its number; "12" matches number 1203
        ' and any name that contains "12".
        Dim byName As New FunctionOperator(FunctionOperatorType.Contains,
            New OperandProperty("TreeName"), New OperandValue(query))
        Dim byNumber As New FunctionOperator(FunctionOperatorType.Contains,
            New OperandProperty("TreeNum"), New OperandValue(query))
        TreeList1.ActiveFilterCriteria = CriteriaOperator.Or(byName, byNumber)
    End Sub

    Private Sub FocusRegisterMatches()
        ' A filter still waiting on the timer is applied now, so focus lands on matches for the
        ' text as typed.
        If _nameFilterDelay.Enabled Then ApplyAccountNameFilter()
        If TreeList1.VisibleNodesCount = 0 Then Return
        TreeList1.Focus()
        TreeList1.FocusedNode = TreeList1.GetNodeByVisibleIndex(0)
    End Sub

    Private Sub AccountNameKeyDown(sender As Object, e As KeyEventArgs)
        ' Down always moves into the list; Enter does so only during a Ctrl+F lookup, so outside a
        ' lookup Enter keeps its normal meaning in the editor.
        If e.KeyCode = Keys.Down OrElse (_lookingUpAccount AndAlso e.KeyCode = Keys.Enter) Then
            FocusRegisterMatches()
            e.SuppressKeyPress = True
            Return
        End If
        ' Escape has an effect only during a lookup.
        If Not _lookingUpAccount OrElse e.KeyCode <> Keys.Escape Then Return
        EndAccountNameLookup()
        e.SuppressKeyPress = True
    End Sub

    Private Sub EndAccountNameLookup()
        If Not _lookingUpAccount Then Return
        _lookingUpAccount = False
        _nameFilterDelay.Stop()
        ' Writing the saved name inside a loading scope keeps the TextChanged handler from
        ' restarting the search timer.
        Using RecordStatus.BeginLoading()
            TreeName.Text = _nameBeforeLookup
        End Using
        TreeList1.ActiveFilterCriteria = Nothing
    End Sub

    Private Sub LegacyListRefreshed(sender As Object, e As EventArgs)
        RestoreIndependentList()
    End Sub

    Private Sub RestoreIndependentList()
        ' Nothing happens while binding, after the context is lost, or before any list has loaded.
        If _binding OrElse AccountTreeUnavailable() OrElse _activeList Is Nothing Then
            Return
        End If

        ' Rebinds when the source was swapped, or refreshes when the bound table has rows but the
        ' tree shows no nodes. _binding stops the DataSourceChanged event raised by this rebind
        ' from coming back here.
        If Not ReferenceEquals(TreeList1.DataSource, _activeList) OrElse (_activeList.Rows.Count <> 0 AndAlso TreeList1.Nodes.Count <= 0) Then
            _binding = True
            Try
                If ReferenceEquals(TreeList1.DataSource, _activeList) Then
                    TreeList1.RefreshDataSource()
                Else
                    TreeList1.DataSource = _activeList
                End If
            Finally
                _binding = False
            End Try
        End If
    End Sub

    Private Function AccountTreeUnavailable() As Boolean
        Return Not _ready OrElse IsDisposed OrElse Disposing OrElse Not SameEditorContext()
    End Function

    Private Sub QueueListRefresh()
        ' BeginInvoke needs a window handle. The pending flag lets only one refresh wait at a
        ' time.
        If Not _ready OrElse _binding OrElse _refreshPending OrElse IsDisposed OrElse Not IsHandleCreated Then Return

        _refreshPending = True
        BeginInvoke(
            New MethodInvoker(
                Sub()
                    ' Cleared before refreshing, so a trigger during the refresh can queue
                    ' another.
                    _refreshPending = False
                    If Not IsDisposed AndAlso Not Disposing Then
                        RefreshAccountList()
                    End If
                End Sub))
    End Sub

    Protected Overrides ReadOnly Property SupportsCurrencyRegister As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the list is not limited to a cost center (ListCostCenter returns 0).
    ''' </summary>
    Protected Overrides ReadOnly Property RegisterCostCenter As Long?
        Get
            Dim costCenterId As Long = ListCostCenter()
            Return If(costCenterId > 0, CType(costCenterId, Long?), Nothing)
        End Get
    End Property

    Private Function CurrentSource() As String
        Return VelratoReadOnlyDataLoader.CaptureCompanySource()
    End Function

    Private Function HasLiveAccountProfile() As Boolean
        ' User number 0 always counts as live. A negative number or a missing user row fails.
        If _actor = 0 Then Return True
        If _actor < 0 OrElse UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return False
        ' The user row must still belong to the captured user when it has a UserNo column.
        If UserDr.Table.Columns.Contains("UserNo") AndAlso
           (UserDr.IsNull("UserNo") OrElse CLng([OBJ].ToDec(UserDr("UserNo"), Nothing)) <> _actor) Then
            Return False
        End If
        ' When accounts are listed per cost center (ShowTreeAsTreeCost = 1), the user row must
        ' also carry TreeCostID.
        Return ProgDr IsNot Nothing AndAlso
            (CDec([OBJ].ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing)) <> 1D OrElse UserDr.Table.Columns.Contains("TreeCostID"))
    End Function

    Protected Overrides Function RefreshAccountRegisterScope() As Boolean
        If Not _ready OrElse IsDisposed OrElse Disposing Then Return False
        ' A change of user, company source or profile cannot be recovered here: the list is
        ' dropped, any balance read is cancelled, an open dialog is cancelled, and the form
        ' closes. True tells the caller that the form acted.
        If _actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse Not String.Equals(_source, CurrentSource(), StringComparison.Ordinal) OrElse Not HasLiveAccountProfile() Then
            _ready = False
            _activeList = Nothing
            CancelRegisterBalanceRead()
            TreeList1.DataSource = Nothing
            If _chartDialog IsNot Nothing Then _chartDialog.DialogResult = DialogResult.Cancel
            Close()
            Return True
        End If

        Dim permissionIdentity As String = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Dim costCenterId As Long = UserDefaultCostCenter()
        Dim listCostCenterId As Long = ListCostCenter()
        If String.Equals(_permissionIdentity, permissionIdentity, StringComparison.Ordinal) AndAlso
           _defaultCostCenterId = costCenterId AndAlso
           (_activeList Is Nothing OrElse CLng(_activeList.ExtendedProperties("BalanceListCost")) = listCostCenterId) Then
            Return False
        End If

        ' After a permission or cost change, the list reloads. The card then reopens the record it
        ' had if it is still listed, and otherwise starts a new draft.
        Dim editedRecord As Long = _loadedRecordId
        If _chartDialog IsNot Nothing Then
            _chartDialog.DialogResult = DialogResult.Cancel
        End If
        _loadedRecordId = 0
        _loadedValues = Nothing
        _activeList = Nothing
        TreeList1.DataSource = Nothing
        _defaultCostCenterId = costCenterId
        _permissionIdentity = permissionIdentity
        RefreshAccountList()
        If Not _chart Then
            If editedRecord > 0 AndAlso TreeList1.FindNodeByFieldValue("TreeID", editedRecord) IsNot Nothing Then
                ReloadSelected(editedRecord)
            Else
                PrepareNew()
            End If
        End If
        Return True
    End Function

    Private Function SameEditorContext() As Boolean
        ' Every captured value must still match the live session; the list's stored cost center is
        ' checked only once a list exists.
        Return _ready AndAlso HasLiveAccountProfile() AndAlso
            (_activeList Is Nothing OrElse CLng(_activeList.ExtendedProperties("BalanceListCost")) = ListCostCenter()) AndAlso
            _actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
            String.Equals(_source, CurrentSource(), StringComparison.Ordinal) AndAlso
            String.Equals(_permissionIdentity, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal)
    End Function

    Private Function UserCan(field As String) As Boolean
        ' User number 0 passes every check. Any other user needs the named column in the user row,
        ' not null and not zero.
        Return VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 OrElse (
            UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains(field) AndAlso
            Not UserDr.IsNull(field) AndAlso CDec([OBJ].ToDec(UserDr(field), Nothing)) <> 0)
    End Function

    Private Shared Function UserDefaultCostCenter() As Long
        If UserDr Is Nothing OrElse Not UserDr.Table.Columns.Contains("TreeCostID") Then Return 0
        ' A missing or negative value gives 0, which means no default cost center.
        Return Math.Max(0, CLng([OBJ].ToDec(UserDr("TreeCostID"), Nothing)))
    End Function

    Private Function ListCostCenter() As Long
        ' Only when ShowTreeAsTreeCost equals 1 is the list limited to the user's cost center;
        ' otherwise 0 means unrestricted.
        Return If(ProgDr Is Nothing OrElse CDec([OBJ].ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing)) <> 1D, 0, UserDefaultCostCenter())
    End Function


    Protected Function CanChangeAccountCostCenter() As Boolean
        ' Needs both access to the cost-center screen and the ChangeTreeCost right.
        Return GlobalVariables.FormAccess("مراكز التكلفة", False) AndAlso UserCan("ChangeTreeCost")
    End Function

    Private Sub RetainLegacyPickerScope()
        If Not _ready OrElse CanChangeAccountCostCenter() Then Return
        Dim costCenterId As Long = ListCostCenter()
        ' For users without the right, an edited cost center is put back; with list cost center 3,
        ' typing 5 sets the text to 3 again.
        If costCenterId > 0 AndAlso CLng([OBJ].ToDec(TreeCostID.Text, Nothing)) <> costCenterId Then
            TreeCostID.Text = costCenterId.ToString(Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    Private Function AccountIsInCostScope(row As DataRow) As Boolean
        ' A missing row is out of scope. With no restriction every row is in scope; otherwise the
        ' row must match the cost center or be flagged ChShowInAllTreeCost = 1.
        If row Is Nothing Then Return False
        Dim costCenterId As Long = ListCostCenter()
        Return costCenterId = 0 OrElse CLng([OBJ].ToDec(row("TreeCostID"), Nothing)) = costCenterId OrElse
            CDec([OBJ].ToDec(row("ChShowInAllTreeCost"), Nothing)) = 1D
    End Function

    Private Function RefreshRequest() As VelratoAccountCardListRequest
        ' The card list always loads all accounts under the screen's parent, with no server-side
        ' search; name filtering is done in the tree.
        Return New VelratoAccountCardListRequest With {
            .ParentID = TempParentTreeID,
            .ChartType = If(ProgDr Is Nothing, 0, CInt([OBJ].ToDec(ProgDr("TreeType"), Nothing))),
            .IncludeHidden = UserCan("ShowHideTree"),
            .TreeCostID = ListCostCenter(),
            .ShowAll = True,
            .SearchText = String.Empty
        }
    End Function

    Private Sub RefreshAccountList()
        ' Not run during a rebind or before OnLoad has finished.
        If _binding OrElse Not _ready Then Return

        ' When the context is lost, the tree is emptied and pending balance reads are cancelled
        ' instead of loading data for the wrong user or company.
        If Not SameEditorContext() Then
            CancelRegisterBalanceRead()
            _activeList = Nothing
            TreeList1.DataSource = Nothing
            If _chart Then UpdateChartStatus("تغيّر سياق الحسابات. أعد فتح الدليل.")
            Return
        End If

        Dim request As VelratoAccountCardListRequest = RefreshRequest()
        ' Expanded ids and the focused id are collected from the old tree before the data source
        ' changes, so they can be set again on the new nodes.
        Dim expanded As New List(Of Long)()
        ExpandedKeys(TreeList1.Nodes, expanded)
        Dim focusedID As Long = FocusedAccountId()
        Dim data As DataTable
        Try
            data = SilaAccountCardService.LoadList([OBJ].SQLconn.ConnectionString, request)
            If _analyticControls.Count > 0 Then
                ' The family capture runs on the full table before ApplyAnalyticScope removes
                ' hidden nodes.
                If _chart AndAlso Not ShowSubLedgerParties.Checked Then FrmTree.CaptureChartFamilyMembership(data)
                ApplyAnalyticScope(data, request.ChartType)
            End If
        Catch ex As Exception
            ' On a load failure the tree is emptied under _binding, so RestoreIndependentList does
            ' not bind a stale list.
            VelratoFailureDiagnostics.Capture(ex, "AccountEditors.RefreshAccountList", "", Nothing)
            _activeList = Nothing
            _binding = True
            Try
                TreeList1.DataSource = Nothing
            Finally
                _binding = False
            End Try
            If _chart Then UpdateChartStatus("تعذر تحديث دليل الحسابات.")
            Return
        End Try
        ' These stamps record the context the table was loaded under; SameEditorContext and
        ' RefreshAccountRegisterScope read BalanceListCost.
        data.ExtendedProperties("BalanceSource") = _source
        data.ExtendedProperties("BalanceActor") = _actor
        data.ExtendedProperties("BalancePermission") = _permissionIdentity
        data.ExtendedProperties("BalanceListCost") = request.TreeCostID
        _activeList = data
        _binding = True
        ' BeginUpdate batches the rebind with the re-expansion and refocus that follow.
        TreeList1.BeginUpdate()
        Try
            TreeList1.DataSource = data
            For Each treeID As Long In expanded
                Dim expandedNode As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", treeID)
                If expandedNode IsNot Nothing Then expandedNode.Expanded = True
            Next
            ' A requested selection (after save, move or renumber) takes priority over the node
            ' that was focused before.
            Dim selectedID As Long = If(_selectRecordAfterRefresh > 0, _selectRecordAfterRefresh, focusedID)
            If selectedID > 0 Then
                Dim selectedNode As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", selectedID)
                If selectedNode IsNot Nothing Then TreeList1.FocusedNode = selectedNode
            End If
        Finally
            TreeList1.EndUpdate()
            _binding = False
        End Try
        If _chart Then UpdateChartStatus("الحسابات: " & data.Rows.Count.ToString("n0", Globalization.CultureInfo.CurrentCulture))
        ' Cleared so the requested selection applies to one refresh only.
        _selectRecordAfterRefresh = 0
        RefreshChartBalancesAsync(data)
    End Sub

    ''' <summary>
    ''' Only expanded nodes are visited, so expansion inside a collapsed branch is not kept across a
    ''' refresh.
    ''' </summary>
    Private Shared Sub ExpandedKeys(nodes As TreeListNodes, keys As List(Of Long))
        For Each node As TreeListNode In nodes
            If node.Expanded Then
                keys.Add(CLng([OBJ].ToDec(node.GetValue("TreeID"), Nothing)))
                ExpandedKeys(node.Nodes, keys)
            End If
        Next
    End Sub

    Private Sub ApplyAnalyticScope(data As DataTable, chartType As Integer)
        Dim connectionString As String = [OBJ].SQLconn.ConnectionString
        Dim partyCounts As Dictionary(Of Long, Integer) =
            SilaSubLedgerControlService.LoadPartyCounts(
                connectionString, _analyticControls, chartType)
        ' Hidden nodes are loaded only when sub-ledger parties are not shown; with parties shown,
        ' no rows are removed.
        Dim hiddenNodes As HashSet(Of Long) =
            If(ShowSubLedgerParties.Checked, Nothing,
               SilaSubLedgerControlService.LoadHiddenNodeIds(connectionString))
        If Not data.Columns.Contains("SubLedgerBadge") Then
            data.Columns.Add("SubLedgerBadge", GetType(String))
        End If

        ' Iterates backwards so RemoveAt does not shift rows that have not been visited yet.
        For index As Integer = data.Rows.Count - 1 To 0 Step -1
            Dim row As DataRow = data.Rows(index)
            Dim treeID As Long = CLng(row("TreeID"))
            If hiddenNodes IsNot Nothing AndAlso hiddenNodes.Contains(treeID) Then
                data.Rows.RemoveAt(index)
            Else
                Dim control As SilaSubLedgerControl =
                    _analyticControls.FirstOrDefault(Function(candidate) candidate.TreeID = treeID)
                If control IsNot Nothing Then
                    Dim partyCount As Integer
                    ' An account with no count entry keeps partyCount at 0 and still gets a badge.
                    partyCounts.TryGetValue(treeID, partyCount)
                    row("SubLedgerBadge") =
                        "حساب إجمالي — " & SilaSubLedgerControlService.PartyTypeCaption(control.PartyType) &
                        " (حسابات تحليلية: " & partyCount.ToString("n0") & ")"
                End If
            End If
        Next
    End Sub

    Private Function FocusedAccountId() As Long
        ' The auto-filter row and an empty tree both give 0, which callers treat as no account.
        Return If(TreeList1.FocusedNode Is Nothing OrElse TreeList1.IsAutoFilterNode(TreeList1.FocusedNode),
                  0, CLng([OBJ].ToDec(TreeList1.FocusedNode.GetValue("TreeID"), Nothing)))
    End Function

    Private Sub OpenCardAccount(sender As Object, e As EventArgs)
        ' Hit-tests where the mouse is now; double-clicks on empty space or on the badge column do
        ' nothing.
        Dim hitInfo As TreeListHitInfo = TreeList1.CalcHitInfo(TreeList1.PointToClient(MousePosition))
        If hitInfo Is Nothing OrElse hitInfo.Node Is Nothing OrElse hitInfo.Column Is colSubLedgerBadge Then Return
        Dim treeID As Long = CLng([OBJ].ToDec(hitInfo.Node.GetValue("TreeID"), Nothing))
        If treeID <= 0 Then Return
        TreeList1.FocusedNode = hitInfo.Node
        ReloadSelected(treeID)
    End Sub

    Private Sub ExpandToLevel(depth As Integer)
        TreeList1.BeginUpdate()
        Try
            For Each root As TreeListNode In TreeList1.Nodes
                ExpandNodeToLevel(root, depth)
            Next
        Finally
            TreeList1.EndUpdate()
        End Try
    End Sub

    Private Shared Sub ExpandNodeToLevel(node As TreeListNode, level As Integer)
        ' Nodes above the given depth open and the rest close, so calling it with depth 1 shows
        ' roots and their children only.
        node.Expanded = node.Level < level
        For Each child As TreeListNode In node.Nodes
            ExpandNodeToLevel(child, level)
        Next
    End Sub

    Private Sub PrepareNew()
        OpenDraft(TempParentTreeID)
    End Sub

    Private Sub PrepareRoot()
        OpenDraft(0)
    End Sub

    Private Sub PrepareRelative(asChild As Boolean)
        Dim parent As TreeListNode = TreeList1.FocusedNode
        If parent Is Nothing Then
            Warn("اختر الحساب الذي سيحدد موضع الحساب الجديد.") : Return
        End If
        ' A new child takes the focused account as parent; a new peer takes the focused account's
        ' own parent.
        OpenDraft(CLng([OBJ].ToDec(parent.GetValue(If(asChild, "TreeID", "TreeParentID")), Nothing)))
    End Sub

    Private Sub OpenDraft(parentId As Long)
        ' A new draft opens only while the context still matches; the search timer and the card's
        ' filter are cleared so the whole list shows.
        If Not SameEditorContext() Then Return
        _nameFilterDelay.Stop()
        _lookingUpAccount = False
        If Not _chart Then
            TreeList1.ActiveFilterCriteria = Nothing
        End If
        Dim parent As DataRow
        Try
            parent = SilaAccountCardService.LoadAccount([OBJ].SQLconn.ConnectionString, parentId, UserCan("ShowHideTree"))
            ' parentId 0 opens a root draft. A non-zero parent must exist and, in chart mode, be
            ' in cost scope.
            If parentId > 0 AndAlso (parent Is Nothing OrElse (_chart AndAlso Not AccountIsInCostScope(parent))) Then
                Warn("الحساب الرئيسي غير متاح في النطاق الحالي.") : Return
            End If
            _settlementAccount = SupportsSettlement(parentId)
            _loadedRecordId = 0
            _loadedValues = Nothing
            ' All writes in this scope count as loading, so the filter handler and change tracking
            ' ignore them.
            Using RecordStatus.BeginLoading()
                TelvaBexModule.[OBJ].ClearControls(Me, "CLEAR")
                ' While the dialog is open, the editor group sits inside it, so it is cleared on
                ' its own as well.
                If _chartDialog IsNot Nothing Then
                    TelvaBexModule.[OBJ].ClearControls(GroupControl1, "CLEAR")
                    TreeParentName.Text = ""
                End If
                ResetClassification()
                TreeID.Text = "0"
                TreeNum.Text = "" : TreeNumDoted.Text = "" : TreeName.Text = ""
                TreeType.Text = If(parent Is Nothing, "", Convert.ToString(parent("TreeType"), Globalization.CultureInfo.CurrentCulture))
                TreeParentID.Text = parentId.ToString(Globalization.CultureInfo.InvariantCulture) : ShowParent(parent)
                ' A new account sits one level below its parent; a parent at level 2 gives 3, and
                ' a root draft gives level 0.
                TreeLevel.Text = If(parent Is Nothing, "0", (CInt([OBJ].ToDec(parent("TreeLevel"), Nothing)) + 1).ToString(Globalization.CultureInfo.InvariantCulture))
                MelsavelFirstDa.Text = "0.000" : MelsavelFirstMa.Text = "0.000"
                MelsavelFirstDa.Properties.ReadOnly = False : MelsavelFirstMa.Properties.ReadOnly = False
                TreeCurrID.Text = Convert.ToString(SysCurrID, Globalization.CultureInfo.CurrentCulture)
                TreeCurrName.Text = Convert.ToString(SysCurrName, Globalization.CultureInfo.CurrentCulture)
                ContCode.EditValue = "+218" : EmpPayrollActive.IsOn = True
                ' A new account starts in the user's default cost center, with its name looked up
                ' only when that id is not 0.
                Dim costCenterId As Long = _defaultCostCenterId
                TreeCostID.Text = costCenterId.ToString(Globalization.CultureInfo.InvariantCulture)
                TreeCostName.Text = If(costCenterId = 0, "",
                                       Convert.ToString([OBJ].GetValue("SELECT TreeCostName FROM dbo.TblTreeCost WHERE TreeCostID=" & costCenterId.ToString(Globalization.CultureInfo.InvariantCulture), "TreeCostName"), Globalization.CultureInfo.CurrentCulture))
                XtraTabControl1.SelectedTabPage = XtraTabPage1
            End Using
            ' Reported after the loading scope ends, so the status shows a new, unchanged record.
            RecordStatus.ReportNew()
            If _chart Then
                ShowChartDialog()
            Else
                TreeName.Select()
            End If
        Catch ex As Exception
            ReportFailure(ex, "تعذر تجهيز بطاقة حساب جديد.")
        End Try
    End Sub

    Private Sub ResetClassification()
        AccountClassManual.Checked = False : AccountClass.Text = ""
    End Sub

    Private Function CreateAccountImportContext(parentId As Long) As VelratoImportHostContext
        Return New VelratoImportHostContext With {
            .ConnectionString = [OBJ].SQLconn.ConnectionString,
            .TreeParentID = parentId,
            .TreeNumberingMode = CLng([OBJ].ToDec(ProgDr("TreeType"), Nothing)),
            .SysCurrID = CLng([OBJ].ToDec(SysCurrID, Nothing)),
            .CanCreateAccounts = True,
            .CanCreateAccountType = AddressOf FrmSearchTree.CanCreateAccountType,
            .UseStoredParentDetails = True,
            .TreeCostID = _defaultCostCenterId,
            .AccountCostCenterLocked = Not CanChangeAccountCostCenter()
        }
    End Function

    Protected Overrides Sub ImportAccounts()
        ' Checked once before any dialog and again after the confirmation below, since the context
        ' may change while a prompt is open.
        If Not CheckWriteContext(Nothing, 0) Then Return
        Try
            ' The import parent is the screen's own parent when set, otherwise the parent shown on
            ' the card; in chart mode the focused account is used instead.
            Dim parentId As Long = If(TempParentTreeID > 0, TempParentTreeID, CLng([OBJ].ToDec(TreeParentID.Text, Nothing)))
            Dim selectedId As Long = If(_chart, FocusedAccountId(), parentId)
            Dim parent As DataRow =
                SilaAccountCardService.LoadAccount([OBJ].SQLconn.ConnectionString, selectedId,
                                              UserCan("ShowHideTree"))
            If selectedId > 0 AndAlso (parent Is Nothing OrElse (_chart AndAlso Not AccountIsInCostScope(parent))) Then
                Warn("الحساب الرئيسي غير متاح في النطاق الحالي.") : Return
            End If
            Dim context As VelratoImportHostContext = CreateAccountImportContext(selectedId)
            Dim targetName As String
            ' A root import has no parent to copy from, so the account type is asked for with a
            ' picker holding TreeType's items.
            If parent Is Nothing Then
                targetName = "جذر دليل الحسابات"
                Using typePicker As New ComboBoxEdit()
                    typePicker.Properties.TextEditStyle = TreeType.Properties.TextEditStyle
                    For Each accountType As Object In TreeType.Properties.Items
                        typePicker.Properties.Items.Add(accountType)
                    Next
                    Dim selectedType As Object = XtraInputBox.Show(
                        New XtraInputBoxArgs() With {
                            .Owner = Me, .Editor = typePicker, .Caption = "الاستيراد إلى جذر دليل الحسابات",
                            .Prompt = "نوع الحسابات الرئيسية المستوردة:"})
                    context.TreeType = Convert.ToString(selectedType, System.Globalization.CultureInfo.CurrentCulture).Trim()
                End Using
            Else
                context.TreeParentNum = Convert.ToString(parent("TreeNum"), Globalization.CultureInfo.CurrentCulture)
                context.TreeParentLevel = CLng([OBJ].ToDec(parent("TreeLevel"), Nothing))
                context.TreeLevel = context.TreeParentLevel + 1
                context.TreeType = Convert.ToString(parent("TreeType"), Globalization.CultureInfo.CurrentCulture).Trim()
                targetName = context.TreeParentNum & " - " & Convert.ToString(parent("TreeName"), Globalization.CultureInfo.CurrentCulture)
                Using connection As New System.Data.SqlClient.SqlConnection(context.ConnectionString)
                    connection.Open()
                    ' The parent is validated on its own connection; any non-empty message stops
                    ' the import.
                    Dim parentError As String =
                        VelratoTreeImportProfile.CheckParentById(
                            connection, Nothing, selectedId)
                    If parentError.Length <> 0 Then
                        Warn(parentError)
                        Return
                    End If
                End Using
            End If
            ' An empty type stops the import; the warning appears only in the parent case, because
            ' an empty root answer means the user left the prompt without a type.
            If context.TreeType.Length = 0 Then
                If parent IsNot Nothing Then
                    Warn("حدّد نوع الحساب الرئيسي قبل الاستيراد.")
                End If
                Return
            End If
            If _chart AndAlso XtraMessageBox.Show(
                Me, "الحساب الرئيسي الافتراضي للأسطر المستوردة: " & targetName & Environment.NewLine & "هل تريد المتابعة؟",
                "استيراد الحسابات", MessageBoxButtons.YesNo,
                MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            If Not CheckWriteContext(Nothing, 0) Then Return
            Using importDialog As New FrmSmartImport(New VelratoTreeImportProfile(), context)
                importDialog.ShowDialog(Me)
            End Using
            ' The card's name filter is cleared so newly imported accounts are visible.
            If Not _chart Then
                _nameFilterDelay.Stop()
                TreeList1.ActiveFilterCriteria = Nothing
            End If
            RefreshAccountList()
            ' The import target is expanded so the new children show.
            If _chart AndAlso selectedId > 0 Then
                Dim parentNode As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", selectedId)
                If parentNode IsNot Nothing Then parentNode.Expanded = True
            End If
        Catch ex As Exception
            ReportFailure(ex, "تعذر استيراد الحسابات.")
        End Try
    End Sub

    Private Function IsSystemAccount(id As Long) As Boolean
        ' An account counts as a system account when any TreeDr column whose name starts with
        ' "TreeID_" holds its id.
        Return id > 0 AndAlso TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Cast(Of DataColumn)().Any(Function(column) column.ColumnName.StartsWith("TreeID_", StringComparison.OrdinalIgnoreCase) AndAlso Not TreeDr.IsNull(column) AndAlso CLng([OBJ].ToDec(TreeDr(column), Nothing)) = id)
    End Function
    Private Sub UpdateNumberActions()
        ' Nothing to update until BindDesignedAccountFields has supplied the number editor.
        If _changeNumber Is Nothing Then Return
        Dim currentId As Long = CLng([OBJ].ToDec(TreeID.Text, Nothing))
        ' Number changes are never offered in a branch database or without ChEditHaraka.
        Dim canEditNumber As Boolean = Not SilaBranchMode.IsBranchDatabase AndAlso UserCan("ChEditHaraka")
        _changeNumber.Properties.Buttons(0).Visible = canEditNumber
        _changeNumber.Properties.Buttons(0).Enabled = canEditNumber AndAlso currentId > 0 AndAlso Not IsSystemAccount(currentId)
        ' Chart menus act on the focused row; the card acts on the loaded account.
        Dim actionId As Long = If(_chart, FocusedAccountId(), currentId)
        For Each numberAction As BarButtonItem In {_renumberMenu, _changeNumberMenu, _reparentMenu}
            If numberAction Is Nothing Then Continue For
            numberAction.Visibility = If(canEditNumber, BarItemVisibility.Always, BarItemVisibility.Never)
            ' Renumbering is allowed for system accounts; changing a number or moving under
            ' another parent is not.
            numberAction.Enabled = canEditNumber AndAlso actionId > 0 AndAlso
                (numberAction Is _renumberMenu OrElse Not IsSystemAccount(actionId))
        Next
    End Sub

    Private Sub ShowRenumber(changeAnchor As Boolean)
        Dim currentId As Long = CLng([OBJ].ToDec(TreeID.Text, Nothing))
        Dim selectedId As Long = currentId
        ' Only the renumber variant falls back to the focused row when no account is loaded on the
        ' card.
        If selectedId = 0 AndAlso Not changeAnchor Then
            selectedId = FocusedAccountId()
        End If
        If selectedId <= 0 OrElse Not CheckWriteContext("ChEditHaraka", selectedId) Then
            Return
        End If
        If SilaBranchMode.IsBranchDatabase Then
            Warn("إعادة ترقيم الحسابات متاحة من قاعدة الشركة الرئيسية.")
            Return
        End If
        If changeAnchor AndAlso IsSystemAccount(selectedId) Then
            Warn("رقم الحساب مرتبط بإعدادات النظام.")
            Return
        End If

        ' The preview gets the account, the variant flag and the current number; anything but OK
        ' ends without history or refresh.
        Using preview As New FrmTreeRenumberPreview(selectedId, changeAnchor, TreeNum.Text)
            If preview.ShowDialog(MessageOwner()) <> DialogResult.OK Then
                Return
            End If
            SetUserHistory(0, 0, "إعادة ترقيم الحسابات",
                "إعادة ترقيم " & preview.UpdatedCount.ToString(Globalization.CultureInfo.InvariantCulture) &
                " حسابًا عند الحساب " & selectedId.ToString(Globalization.CultureInfo.InvariantCulture))
        End Using
        _selectRecordAfterRefresh = selectedId
        RefreshAccountList()

        ' After the refresh, only the number fields of the open card are updated, so other unsaved
        ' edits on the card stay as they are.
        If currentId <= 0 OrElse Not SameEditorContext() Then Return
        Dim row As DataRow = SilaAccountCardService.LoadAccount(
                [OBJ].SQLconn.ConnectionString, currentId, UserCan("ShowHideTree"))
        If AccountIsInCostScope(row) Then
            SetEditorValue(TreeNum, row("TreeNum"))
            SetEditorValue(TreeNumDoted, row("TreeNumDoted"))
        End If
    End Sub


    Private Function CheckWriteContext(Optional requiredPermission As String = Nothing, Optional seededId As Long = 0) As Boolean
        If Not SameEditorContext() Then
            Warn("تغيّر سياق المستخدم أو قاعدة الشركة. أغلق شاشة الحساب وافتحها من جديد.")
            Return False
        End If
        ' A top-level screen (no parent) needs access to the form named in Tag. An embedded screen
        ' needs access to the accounts form, or a licensed EntryLicensePermission.
        If (TempParentTreeID <= 0 AndAlso Not GlobalVariables.FormAccess(Convert.ToString(Tag, Globalization.CultureInfo.CurrentCulture), False)) OrElse
           (TempParentTreeID > 0 AndAlso Not GlobalVariables.FormAccess("الحسابات", False) AndAlso
            (String.IsNullOrWhiteSpace(EntryLicensePermission) OrElse
             Not VelratoModuleAccessService.PermissionLicenseAllowed(EntryLicensePermission, False))) Then
            Warn("ترخيصك الحالي لا يتيح حفظ بيانات الحساب.")
            Return False
        End If
        If Not String.IsNullOrEmpty(requiredPermission) AndAlso Not UserCan(requiredPermission) Then
            Warn("ليس لديك صلاحية تنفيذ هذه العملية.")
            Return False
        End If
        ' seededId 0 skips the branch check; otherwise a branch database may refuse accounts that
        ' came with the seeded data.
        Return seededId <= 0 OrElse Not SilaBranchMode.IsBranchDatabase OrElse Not SilaBranchMode.RefuseSeededCard(Me, SilaBranchCard.Account, seededId)
    End Function

    Private Function SupportsSettlement(treeId As Long) As Boolean
        If _chart OrElse treeId <= 0 Then Return False
        ' Settlement applies to card screens opened as "BarKhazena" or "BarBank", or to accounts
        ' whose resolved card kind has one of those permissions.
        If CardPermission = "BarKhazena" OrElse CardPermission = "BarBank" Then Return True
        Dim kind As SilaAccountQuickActions.AccountCardKind = Nothing
        Dim recordId As Long
        Return SilaAccountQuickActions.ResolveAccountCard(treeId, kind, recordId) AndAlso
               (kind.Permission = "BarKhazena" OrElse kind.Permission = "BarBank")
    End Function

    Private Function CaptureValues(create As Boolean) As Dictionary(Of String, Object)
        Dim values As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Dim canChangeCostCenter As Boolean = CanChangeAccountCostCenter()
        For Each field As Control In _fields
            Dim name As String = field.Name
            ' Fields on hidden employee or car tabs, and settlement when not supported, are left
            ' out, so saving never overwrites them.
            If name.StartsWith("Emp", StringComparison.Ordinal) AndAlso Not XtraTabPageEmp.PageVisible Then Continue For
            If name.StartsWith("Car", StringComparison.Ordinal) AndAlso Not XtraTabPage_Service.PageVisible Then Continue For
            If name = "ShiftSettlementTreeID" AndAlso Not _settlementAccount Then Continue For
            ' Without the right to change the cost center, a new account gets the default one and
            ' an edit leaves the field out, so the stored value stays.
            If name = "TreeCostID" AndAlso Not canChangeCostCenter Then
                If create Then values.Add(name, _defaultCostCenterId)
                Continue For
            End If
            values.Add(name, EditorValue(field))
        Next
        If values.ContainsKey("ContCode") AndAlso String.IsNullOrWhiteSpace(Convert.ToString(values("ContCode"), Globalization.CultureInfo.CurrentCulture)) Then
            values("ContCode") = "+218"
        End If
        ' An account with neither IsDa nor IsMa set is saved with both set. The snapshot goes
        ' through the same rule, so this does not count as a change.
        If Not CBool(values("IsDa")) AndAlso Not CBool(values("IsMa")) Then
            values("IsDa") = True : values("IsMa") = True
        End If
        Return values
    End Function

    ''' <summary>
    ''' Values are returned with stable types (Boolean, Long, Decimal, trimmed String), so
    ''' Object.Equals against the snapshot from CaptureValues(False) detects real changes only. For
    ''' example, "5" and "5.000" in MelsavelFirstMa both become 5D.
    ''' </summary>
    Private Shared Function EditorValue(field As Control) As Object
        Select Case True
            Case TypeOf field Is ToggleSwitch : Return CType(field, ToggleSwitch).IsOn
            Case TypeOf field Is CheckEdit : Return CType(field, CheckEdit).Checked
            Case TypeOf field Is DateEdit : Return CType(field, DateEdit).EditValue
            Case Else
                Select Case field.Name
                    Case "TreeCostID", "TreeCurrID", "ShiftSettlementTreeID"
                        Return CLng([OBJ].ToDec(field.Text, Nothing))
                    Case "EmpMoratab", "EmpHoures", "EmpHouresMoratab", "EmpHouresPlusMoratab", "MelsavelFirstMa", "MelsavelFirstDa"
                        Return CDec([OBJ].ToDec(field.Text, Nothing))
                    Case "ContCode"
                        ' Reads the lookup's EditValue, not its display text.
                        Return Convert.ToString(CType(field, SearchLookUpEdit).EditValue, Globalization.CultureInfo.CurrentCulture)
                    Case Else
                        Return field.Text.Trim()
                End Select
        End Select
    End Function

    Private Sub SaveAccount(confirmEdit As Boolean, Optional keepDialogOpen As Boolean = False)
        ' Ends any lookup first, so the name field holds the account name and not the search text.
        EndAccountNameLookup()
        Dim currentId As Long = CLng([OBJ].ToDec(TreeID.Text, Nothing))
        Dim savedParentId As Long = CLng([OBJ].ToDec(TreeParentID.Text, Nothing))
        ' TreeID 0 means a new account; creation needs no extra right, while editing needs
        ' ChEditHaraka.
        Dim create As Boolean = currentId = 0
        If Not CheckWriteContext(If(create, Nothing, "ChEditHaraka"), currentId) Then Return
        ' An edit needs a snapshot of the same record, so a TreeID typed or changed without a load
        ' is rejected.
        If Not create AndAlso (_loadedRecordId <> currentId OrElse _loadedValues Is Nothing) Then
            Warn("أعد فتح الحساب من القائمة ثم عدّل بياناته.") : Return
        End If
        If TreeName.Text.Trim().Length = 0 OrElse TreeType.Text.Trim().Length = 0 Then
            Warn("أدخل اسم الحساب ونوعه.") : Return
        End If
        ' New accounts cannot go directly under a sub-ledger control account unless sub-ledger
        ' parties are shown.
        If create AndAlso savedParentId > 0 AndAlso Not ShowSubLedgerParties.Checked AndAlso
           _analyticControls.Any(Function(control) control.TreeID = savedParentId) Then
            Warn("هذا حساب إجمالي للأستاذ المساعد. أضف حساباته من شاشة الحسابات التحليلية أو فعّل عرض التحليلية.")
            Return
        End If
        If Not create AndAlso confirmEdit AndAlso XtraMessageBox.Show(Me, "هل تريد حفظ تعديل بيانات الحساب؟", "تعديل الحساب", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If
        Dim movePreviousData As Boolean = False
        ' When the new account's parent already has rows in TblQaid, the user must agree to move
        ' that activity to the new child; answering No cancels the save.
        If create AndAlso savedParentId > 0 AndAlso [OBJ].CheckRecordExsist("SELECT TOP (1) TreeID FROM dbo.TblQaid WHERE TreeID=" & savedParentId.ToString(Globalization.CultureInfo.InvariantCulture)) Then
            movePreviousData = XtraMessageBox.Show(MessageOwner(), "الحساب الرئيسي لديه حركة. هل تريد نقلها إلى الحساب الفرعي الجديد؟", "إضافة حساب فرعي", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes
            If Not movePreviousData Then Return
        End If
        ' Checked again because the dialogs above may have left time for the context to change.
        If Not CheckWriteContext(If(create, Nothing, "ChEditHaraka"), currentId) Then Return
        Dim operation As SilaSaveStatusOperation = RecordStatus.BeginOperation()
        Dim accountName As String = TreeName.Text.Trim()

        Dim saved As Long
        Try
            Dim request As New VelratoAccountCardSaveRequest With {
                .TreeID = currentId, .ParentID = savedParentId, .EditUser = _actor, .EditAt = Date.Now,
                .CardListScope = If(Not create AndAlso Not _chart, RefreshRequest(), Nothing),
                .CanCreate = True, .CanEdit = UserCan("ChEditHaraka"), .MoveParentMovement = movePreviousData,
                .DefaultCurrencyID = CLng([OBJ].ToDec(SysCurrID, Nothing))
            }
            For Each pair As KeyValuePair(Of String, Object) In CaptureValues(create)
                Dim oldValue As Object = Nothing
                ' A new account sends every captured field; an edit sends only fields whose typed
                ' value differs from the snapshot.
                If create OrElse Not _loadedValues.TryGetValue(pair.Key, oldValue) OrElse Not Object.Equals(oldValue, pair.Value) Then
                    ' An empty AccountClass is sent as DBNull instead of an empty string.
                    request.Values(pair.Key) = If(pair.Key = "AccountClass" AndAlso
                                                   String.IsNullOrEmpty(TryCast(pair.Value, String)), DBNull.Value, pair.Value)
                End If
            Next

            saved = SilaAccountCardService.Save([OBJ].SQLconn.ConnectionString, request)
        Catch ex As Exception
            ' On failure the status goes back to edited, so the unsaved changes remain marked.
            RecordStatus.ReportEdited()
            ReportFailure(ex, "تعذر حفظ الحساب.") : Return
        End Try
        SavedTreeID = saved
        SilaSecretAccount.AfterCardSaved(Me, saved)
        RecordStatus.ReportSaved(operation, "تم حفظ الحساب")
        If movePreviousData Then
            ' After moving parent activity, the balances of both the new child and the parent are
            ' set again.
            SetTreeMelsavel(saved)
            SetTreeMelsavel(savedParentId)
            SetUserHistory(0, 0, "نقل حركة حساب", "نقل حركة الحساب الرئيسي إلى الحساب الفرعي «" & accountName & "»")
        End If
        Dim actionName = If(create, "إضافة حساب", "تعديل حساب")
        SetUserHistory(0, 0, actionName, actionName & " «" & accountName & "»")
        ' When the caller wants the saved id back, the form closes with OK and does not refresh.
        If ReturnSavedTreeOnSave Then
            DialogResult = DialogResult.OK
            Close()
            Return
        End If
        ' An account the user has just hidden, without rights to see hidden accounts, is no longer
        ' listed, so it is not reselected and the card opens a new draft.
        Dim hiddenByVisibility As Boolean = HideTree.IsOn AndAlso Not UserCan("ShowHideTree")
        _selectRecordAfterRefresh = If(hiddenByVisibility, 0, saved)
        RefreshAccountList()
        If hiddenByVisibility Then
            ' إذا أُخفيَ الحساب عبر التبديل (ولا صلاحية لإظهار المخفي) نجهّز بطاقة جديدة بدلاً من قائمة فارغة.
            If Not _chart Then PrepareNew()
        Else
            ReloadSelected(saved)
        End If
        ' Save-and-new keeps the dialog open for the next account; a plain save closes the dialog
        ' with OK.
        If _chartDialog IsNot Nothing Then
            If keepDialogOpen Then
                PrepareNextChartDraft(savedParentId, accountName)
            Else
                _chartDialog.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    Private Sub PrepareNextChartDraft(parentId As Long, savedName As String)
        Dim dialog As FrmChartAccountDialog = _chartDialog
        If dialog Is Nothing Then
            Return
        End If

        ' Values from the account just saved are taken before OpenDraft clears the editors, so the
        ' next draft can reuse currency, cost center and type.
        Dim savedNumber As String = TreeNum.Text.Trim()
        Dim currencyId As String = TreeCurrID.Text
        Dim currencyName As String = TreeCurrName.Text
        Dim costCenterId As String = TreeCostID.Text
        Dim costCenterName As String = TreeCostName.Text
        Dim accountType As String = TreeType.Text
        Dim parentNode As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", parentId)
        If parentNode IsNot Nothing Then
            parentNode.Expanded = True
        End If

        OpenDraft(parentId)
        ' A non-zero TreeID means OpenDraft stopped early and kept the saved record. OpenDraft's
        ' own ShowChartDialog call returns at once because the dialog is already open.
        If CLng([OBJ].ToDec(TreeID.Text, Nothing)) <> 0 Then
            Return
        End If

        Using RecordStatus.BeginLoading()
            If currencyId.Length > 0 Then
                TreeCurrID.Text = currencyId
                TreeCurrName.Text = currencyName
            End If
            TreeCostID.Text = costCenterId
            TreeCostName.Text = costCenterName
            ' The previous type is used only when the parent supplied none.
            If TreeType.Text.Trim().Length = 0 Then
                TreeType.Text = accountType
            End If
            _chartName.Text = ""
        End Using

        dialog.HeaderLabel.Text = "إضافة حساب"
        dialog.Text = "الحسابات | " & dialog.HeaderLabel.Text
        dialog.SaveAccount.Visible = True
        dialog.SaveAndNewAccount.Visible = True
        dialog.StatusLabel.Text = "حُفظ الحساب " & savedNumber & " - " & savedName & ". اكتب الحساب التالي."
        _chartName.Select()
    End Sub

    Private Sub DeleteAccount()
        ' Delete rights are checked before the confirmation and again after it.
        Dim accountId As Long = CLng([OBJ].ToDec(TreeID.Text, Nothing)) : If accountId <= 0 OrElse Not CheckWriteContext("ChDeleteHaraka", accountId) Then Return
        If IsSystemAccount(accountId) Then
            Warn("هذا الحساب مرتبط بإعدادات النظام ولا يمكن حذفه.") : Return
        End If
        If XtraMessageBox.Show(Me, "هل تريد حذف الحساب «" & TreeNum.Text & " - " & TreeName.Text & "»؟",
                               "حذف الحساب", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes OrElse Not CheckWriteContext("ChDeleteHaraka", accountId) Then Return
        Dim accountName As String = TreeName.Text
        Dim operation As SilaSaveStatusOperation = RecordStatus.BeginOperation()
        Try
            SilaAccountCardService.Delete([OBJ].SQLconn.ConnectionString, accountId, UserCan("ChDeleteHaraka"))
        Catch ex As Exception
            ReportFailure(ex, "تعذر حذف الحساب.") : Return
        End Try
        RecordStatus.ReportSaved(operation, "تم حذف الحساب")
        SetUserHistory(0, 0, "حذف حساب", "حذف الحساب «" & accountName & "»")
        ' The card switches to a new draft before the list reloads.
        If Not _chart Then PrepareNew()
        RefreshAccountList()
    End Sub

    Private Sub MoveAccount()
        ' Moves the loaded account's activity to another account; edit rights are needed on both.
        Dim sourceID As Long = CLng([OBJ].ToDec(TreeID.Text, Nothing)) : If sourceID = 0 OrElse Not CheckWriteContext("ChEditHaraka", sourceID) Then Return
        Using form As New FrmSearchTree With {
            .Text = "اختر الحساب المراد نقل الحركة إليه",
            .ChildOnly = False,
            .SelectedTreeCostID = ListCostCenter()
        }
            ' When ProgDr's TreeType is 1, the picker groups accounts by type.
            If ProgDr IsNot Nothing AndAlso CInt([OBJ].ToDec(ProgDr("TreeType"), Nothing)) = 1 Then form.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
            form.ShowDialog(Me)
            Dim targetID As Long = CLng([OBJ].ToDec(form.TreeID, Nothing))
            ' A closed picker (0) or the same account as source ends the method without a move.
            If targetID = 0 OrElse targetID = sourceID Then Return
            Dim message As String = "هل تريد نقل حركة الحساب «" & TreeName.Text & "» إلى «" & form.TreeName & "»؟"
            If XtraMessageBox.Show(Me, message, "نقل حركة حساب", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <>
               DialogResult.Yes OrElse Not CheckWriteContext("ChEditHaraka", sourceID) OrElse Not CheckWriteContext("ChEditHaraka", targetID) Then Return
            Try
                SilaAccountCardService.Move([OBJ].SQLconn.ConnectionString, sourceID, targetID, UserCan("ChEditHaraka"))
            Catch ex As Exception
                ReportFailure(ex, "تعذر نقل حركة الحساب.") : Return
            End Try
            ' Balances of both accounts are set again after the move.
            SetTreeMelsavel(sourceID)
            SetTreeMelsavel(targetID)
            SetUserHistory(0, 0, "نقل حركة حساب", message)
        End Using
        RefreshAccountList()
        RecordStatus.ReportSaved(RecordStatus.BeginOperation(), "تم نقل حركة الحساب")
    End Sub

    Friend Sub OpenArchiveRecord(recordId As Long)
        ' Nothing happens when the context has changed; load errors go to the caller instead of
        ' being reported here.
        If SameEditorContext() Then
            LoadAccountFields(recordId)
            If _chart Then ShowChartDialog()
        End If
    End Sub

    Private Sub LoadAccountFields(recordId As Long)
        If Not SameEditorContext() Then Return
        _nameFilterDelay.Stop()
        _lookingUpAccount = False
        If Not _chart Then
            TreeList1.ActiveFilterCriteria = Nothing
        End If
        Dim node As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", recordId)
        ' An embedded screen refreshes once when the account is not in the current list; a
        ' top-level screen fails at once.
        If node Is Nothing AndAlso TempParentTreeID > 0 Then
            _selectRecordAfterRefresh = recordId
            RefreshAccountList()
            node = TreeList1.FindNodeByFieldValue("TreeID", recordId)
        End If
        If node Is Nothing Then
            ' The caller reports this message; ReloadSelected and RunForFocused both catch it.
            Throw New InvalidOperationException("الحساب غير متاح في النطاق الحالي.")
        End If
        Dim row As DataRow =
            SilaAccountCardService.LoadAccount([OBJ].SQLconn.ConnectionString, recordId, UserCan("ShowHideTree"))
        If Not AccountIsInCostScope(row) Then
            Throw New InvalidOperationException("الحساب غير متاح في النطاق الحالي.")
        End If
        Dim parentId As Long = CLng([OBJ].ToDec(row("TreeParentID"), Nothing))
        Dim parent As DataRow =
            SilaAccountCardService.LoadAccount([OBJ].SQLconn.ConnectionString, parentId, True)
        _settlementAccount = SupportsSettlement(recordId)
        Using RecordStatus.BeginLoading()
            ResetClassification() : TreeList1.FocusedNode = node
            TreeParentID.Text = parentId.ToString(Globalization.CultureInfo.InvariantCulture) : ShowParent(parent)
            For Each field As Control In _fields
                ' Editors are filled by matching column names. The classification editors are
                ' cleared when the row has no such columns, so values from a previous record do
                ' not stay.
                If row.Table.Columns.Contains(field.Name) Then
                    SetEditorValue(field, row(field.Name))
                ElseIf field Is AccountClass OrElse field Is AccountClassManual Then
                    SetEditorValue(field, DBNull.Value)
                End If
            Next
            SetEditorValue(TreeNum, row("TreeNum")) : SetEditorValue(TreeNumDoted, row("TreeNumDoted"))
            SetEditorValue(TreeLevel, row("TreeLevel")) : SetEditorValue(SaveUser, row("SaveUser"))
            SetEditorValue(SaveDate, row("SaveDate")) : SetEditorValue(SaveTime, row("SaveTime"))
            SetEditorValue(TreeCostName, row("TreeCostName"))
            Dim currencyId As Long = CLng([OBJ].ToDec(TreeCurrID.Text, Nothing))
            TreeCurrName.Text = If(currencyId = 0, "",
                                   Convert.ToString([OBJ].GetValue("SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=" & currencyId.ToString(Globalization.CultureInfo.InvariantCulture), "CurrName"), Globalization.CultureInfo.CurrentCulture))
            ' TreeID is set after the other fields, so its TextChanged handlers see the full
            ' record when they update command state.
            TreeID.Text = recordId.ToString(Globalization.CultureInfo.InvariantCulture)
            If _settlementAccount Then
                Dim settlementId As Long = CLng([OBJ].ToDec(ShiftSettlementTreeID.Text, Nothing))
                ShiftSettlementTreeName.Text = If(settlementId = 0, "",
                                                  SilaShiftService.GetTreeDisplayName(settlementId))
            End If
        End Using
        ' The snapshot is taken with the same CaptureValues as the save, after the loading scope
        ' ends, so a later comparison finds only user edits.
        _loadedValues = CaptureValues(False) : _loadedRecordId = recordId : RecordStatus.ReportLoaded()
        Dim selectedNode As TreeListNode = TreeList1.FindNodeByFieldValue("TreeID", recordId)
        If selectedNode IsNot Nothing Then
            TreeList1.MakeNodeVisible(selectedNode)
            TreeList1.FocusedNode = selectedNode
        End If
    End Sub

    Private Sub ShowParent(parent As DataRow)
        ' Without a parent, the name and number are blank and the level is "0".
        TreeParentName.Text = If(parent Is Nothing, "", Convert.ToString(parent("TreeName"), Globalization.CultureInfo.CurrentCulture))
        TreeParentNum.Text = If(parent Is Nothing, "", Convert.ToString(parent("TreeNum"), Globalization.CultureInfo.CurrentCulture))
        TreeParentLevel.Text = If(parent Is Nothing, "0", Convert.ToString(parent("TreeLevel"), Globalization.CultureInfo.CurrentCulture))
    End Sub

    Private Shared Sub SetEditorValue(field As Control, value As Object)
        Dim empty As Boolean = value Is Nothing OrElse Convert.IsDBNull(value)
        Select Case True
            Case TypeOf field Is ToggleSwitch
                ' An empty value turns toggles off, except EmpPayrollActive, which defaults to on;
                ' any non-zero number counts as on.
                CType(field, ToggleSwitch).IsOn = If(empty, field.Name = "EmpPayrollActive", CDec([OBJ].ToDec(value, Nothing)) <> 0D)
            Case TypeOf field Is CheckEdit
                CType(field, CheckEdit).Checked = Not empty AndAlso CDec([OBJ].ToDec(value, Nothing)) <> 0D
            ' Date and lookup editors take the raw value, or Nothing when the value is empty.
            Case TypeOf field Is DateEdit OrElse TypeOf field Is SearchLookUpEdit
                CType(field, BaseEdit).EditValue = If(empty, Nothing, value)
            Case Else : field.Text = If(empty, "", Convert.ToString(value, Globalization.CultureInfo.CurrentCulture))
        End Select
    End Sub

    Private Sub ReloadSelected(id As Long)
        Try : LoadAccountFields(id)
        Catch ex As Exception : ReportFailure(ex, "تعذر إعادة قراءة الحساب.")
        End Try
    End Sub

    Private Function MessageOwner() As Form
        ' Messages are owned by the open chart dialog so they appear above it.
        If _chartDialog Is Nothing Then Return Me
        Return _chartDialog
    End Function

    Private Sub Warn(message As String)
        ' In the dialog the message is also written to its status label.
        If _chartDialog IsNot Nothing Then _chartDialog.StatusLabel.Text = message
        XtraMessageBox.Show(MessageOwner(), message, "الحسابات",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Private Sub ReportFailure(ex As Exception, fallback As String)
        ' The full error is logged, and the user sees a customer message built from it, or the
        ' fallback.
        VelratoFailureDiagnostics.Capture(ex, "AccountEditors", "", Nothing)
        Warn(VelratoFailureDiagnostics.CustomerMessage(ex.Message, fallback))
    End Sub

    Private Async Sub ExportExcel()
        If Not SameEditorContext() Then Return
        Using dialog As New SaveFileDialog With {
            .Filter = "مصنف إكسل (*.xlsx)|*.xlsx",
            .DefaultExt = "xlsx",
            .FileName = String.Join("_", Text.Split(System.IO.Path.GetInvalidFileNameChars())) & ".xlsx"
        }
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            If Not SameEditorContext() Then Return
            Dim data As DataTable = TryCast(TreeList1.DataSource, DataTable)
            If data Is Nothing Then Return
            Try
                ' Branch and cost center are captured before the await, so a change during the
                ' balance refresh can be detected.
                Dim branchId As Long = TelvaBexModule.CurrentBranchID
                Dim costCenter As Long? = RegisterCostCenter
                Await RefreshChartBalancesAsync(data)
                ' Export stops when the form, context, bound table, branch or cost center changed
                ' while balances were loading.
                If IsDisposed OrElse Not SameEditorContext() OrElse Not ReferenceEquals(TreeList1.DataSource, data) OrElse
                   Not Object.Equals(TelvaBexModule.CurrentBranchID, branchId) OrElse Not Nullable.Equals(RegisterCostCenter, costCenter) Then
                    Return
                End If
                ' Exports only after the balance scope is confirmed for this table; otherwise the
                ' user is told to refresh.
                Dim publishable As Boolean = Await IsRegisterExportPublishableAsync(data)
                If Not publishable Then
                    Warn("تعذّر التحقق من نطاق الأرصدة. حدّث القائمة ثم حاول التصدير مجددًا.")
                    Return
                End If
                TreeList1.ExportToXlsx(dialog.FileName)
            Catch ex As Exception
                ReportFailure(ex, "تعذر تصدير قائمة الحسابات إلى إكسل.")
            End Try
        End Using
    End Sub

End Class
