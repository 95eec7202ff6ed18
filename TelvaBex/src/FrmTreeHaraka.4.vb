' Builds an account statement report, deciding which account and work order the user may query and
' combining permission scope, branch, project, cost center and currency into SQL filter fragments.
' InitializeStatementSelectionScope records the opening scope once. ApplyStatementSelectionPolicy
' then re-reads whether a general account may be chosen and locks the editors to match, and
' EnsureStatementScopeForAction runs before actions to either refuse or restore that opening
' scope. Printing reads only the loaded result, and StatementResultIsCurrent compares the recorded
' filter key, authority identity and branch condition against the present ones. Toolbar menu items
' and command keys go through a lazily created shell binder that forwards to the existing button
' handlers.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports System.IO

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property SelectedTreeID As Long
    Friend Property InitialReportFromDate As Date?
    Friend Property InitialReportToDate As Date?
    Friend Property InitialReportCostCenter As Long
    Friend Property InitialReportProject As Long
    Friend Property InitialReportBranch As Long
    Friend Property FinalAccountDrilldownKey As String
    Public Property SelectedCurrID As Long
    Public Property SelectedTreeName As String
    Public Property SelectedCurrName As String
    Public Property SelectedTreeParentID As Long
    Public Property TempGarmetraAmalID As Long
    Public Property TempGarmetraAmalDocumentType As Long
    Public Property HospitalReportPermissionKey As String

    ''' <summary>
    ''' The setter stores only the request, so reading back can give False after setting True. The
    ''' getter also requires that the permission key is a report key and that the medical policy
    ''' allows enrichment, given whether the Hospital scope is available and whether that key can
    ''' execute.
    ''' </summary>
    Public Property HospitalColumns As Boolean
        Get
            Return _hospitalColumnsRequested AndAlso
                   SilaAccountStatementMedicalPolicy.IsReportKey(HospitalReportPermissionKey) AndAlso
                   SilaAccountStatementMedicalPolicy.CanEnrich(True,
                                                              VelratoModuleAccessService.ScopeAvailable("Hospital"),
                                                              HospitalReportPermissionKey,
                                                              SilaPermissionEvaluator.CanExecute(HospitalReportPermissionKey, False))
        End Get
        Set(value As Boolean)
            _hospitalColumnsRequested = value
        End Set
    End Property

    ''' <summary>
    ''' Resets the document branch to 0 first. If WireBranchFilter reports the filter visible, the
    ''' available-branch table decides the rest: exactly one row shows the editor read-only with an
    ''' explanatory tooltip, and zero rows hides it. The layout item follows the same visibility.
    ''' </summary>
    Private Sub InitializeStatementBranchFilter()
        Dim branchFilterVisible As Boolean = SilaDimensionUi.WireBranchFilter(BranchID, BranchName, Nothing, True)
        Dim singleBranch = False
        SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, 0)
        If branchFilterVisible Then
            Using dt = SilaBranchSession.AvailableBranches(OBJ.SQLconn.ConnectionString)
                singleBranch = dt.Rows.Count = 1
                branchFilterVisible = dt.Rows.Count >= 1
            End Using
        End If
        BranchName.Visible = branchFilterVisible
        BranchName.Properties.ReadOnly = singleBranch
        If singleBranch Then
            BranchName.ToolTip = "أنت مربوط بفرع واحد، فيظهر الكشف لهذا الفرع. الكشف الشامل لمن مُنح أكثر من فرع في بطاقة المستخدم."
        End If
        ReportLayoutBranchName.Visibility = If(branchFilterVisible, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
    End Sub

    ''' <summary>
    ''' Returns an empty string when no full balance is available. Otherwise it adds a line break, a
    ''' label, the complete-branch text after a dash when present, the amount, and the currency
    ''' name. The amount uses the snapshot format and falls back to ToDec with "n3".
    ''' </summary>
    Private Function StatementCurrentBalanceText(ByVal formats As VelratoNumberFormat.Snapshot, ByVal currencyName As String) As String
        If _statementFullBalanceAvailable = False Then Return ""
        Return vbCrLf & "الرصيد الحالي" & If(_statementCompleteBranchText <> "", " — " & _statementCompleteBranchText, "") & " : [ " & StatementPrintAmountText(formats, _statementFullBalance, OBJ.ToDec(_statementFullBalance, "n3")) & " ] " & currencyName
    End Function

    Private Function StatementBranchDescription() As String
        ' Describe the branch scope on the printed statement only when it actually
        ' narrowed the figures (a chosen branch).
        If Not SilaBranchSession.Active() Then Return ""
        ' A non-positive id from the branch box means no branch was chosen, so nothing is printed.
        If SilaDimensionTags.ToId(BranchID.Text) <= 0 Then Return ""
        Return "فرع " & BranchName.Text.Trim()
    End Function

    ''' <summary>
    ''' True only after a search has been applied and while the filter key, the user's authority
    ''' identity and the branch SQL condition all equal what was recorded then. Changing any of them
    ''' makes printing refuse until the search is run again.
    ''' </summary>
    Private Function StatementResultIsCurrent() As Boolean
        Return Not String.IsNullOrEmpty(_appliedSearchFilterKey) AndAlso
               String.Equals(_appliedSearchFilterKey, CurrentSearchFilterKey(), StringComparison.Ordinal) AndAlso
               String.Equals(_statementAuthorityIdentity, SilaAccountStatementQueryScope.CurrentAuthorityIdentity(), StringComparison.Ordinal) AndAlso
               String.Equals(_statementBranchCondition, VelratoBranchScope.SelectedDocumentCondition("b.BranchID", BranchID.Text), StringComparison.Ordinal)
    End Function

    Private Function StatementEndDateText() As String
        ' An end date of today or later becomes 9999-12-31, so movements dated after today are
        ' included. For example, a ToDate of today gives "9999-12-31", while a date last month
        ' gives that date as yyyy-MM-dd.
        If CDate(ToDate.EditValue).Date >= Now.Date Then Return "9999-12-31"
        Return Format(ToDate.EditValue, "yyyy-MM-dd")
    End Function

    Private Function StatementNativeCondition(ByVal headerAlias As String, ByVal lineAlias As String, Optional ByVal lineDocumentIdField As String = "DocumentID") As String
        ' Outside hospital mode, a user who may choose any account, or an opening scope that has a
        ' scope, gets the identity condition and skips the live permission lookup below.
        If Not HospitalColumns AndAlso (_canChooseGeneralAccount OrElse (_openingStatementScope IsNot Nothing AndAlso _openingStatementScope.HasScope)) Then
            Return SilaAccountStatementQueryScope.IdentityCondition(headerAlias, lineAlias, lineDocumentIdField)
        End If
        SilaPermissionEvaluator.RevalidateLive()
        Dim permissionKey As String = "accounting.accountmovement"
        If HospitalColumns Then
            ' Drops the trailing ".access" from the configured key, cutting exactly that many
            ' characters, so the resource scope is asked for under the base key.
            permissionKey = HospitalReportPermissionKey.Substring(0, HospitalReportPermissionKey.Length - ".access".Length)
        ElseIf Not SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", False) AndAlso _openingStatementScope IsNot Nothing AndAlso TreeDr IsNot Nothing AndAlso _openingStatementScope.BranchID = CLng(OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing)) Then
            permissionKey = "accounting.cashboxstatement"
        End If
        Dim scopePredicate As SilaResourceScopePredicate = SilaPermissionEvaluator.ResourceScopePredicate(permissionKey, "Access")
        ' A failed predicate, or a restricted one with no branches, throws
        ' UnauthorizedAccessException. Every caller that builds SQL through this method can
        ' therefore raise it.
        If scopePredicate.Failed OrElse (Not scopePredicate.Unrestricted AndAlso scopePredicate.Branches.Count = 0) Then
            Throw New UnauthorizedAccessException("صلاحية عرض حركات الحساب غير متاحة الآن.")
        End If
        Return SilaAccountStatementQueryScope.NativeCondition(scopePredicate, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), headerAlias, lineAlias, lineDocumentIdField)
    End Function

    Friend ReadOnly Property FatoraDetailsQueryCount As Integer
        Get
            Return _fatoraDetailsQueryCount
        End Get
    End Property

    ''' <summary>
    ''' Creates the binder once. ProcessCmdKey also calls this, so key handling works even if no
    ''' other path has created the shell yet.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, PanelControl1, BtnReportMore, ReportCommandsMenu, AddressOf SyncReportCommands, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    ''' <summary>
    ''' Passed to the shell as its sync callback, this copies each real button's Enabled state onto
    ''' its menu twin.
    ''' </summary>
    Private Sub SyncReportCommands()
        ReportActionBtnPrint2.Enabled = BtnPrint2.Enabled
        ReportActionBtnFinalPrint.Enabled = BtnFinalPrint.Enabled
        ReportActionBtnPrintMotalaba.Enabled = BtnPrintMotalaba.Enabled
        ReportActionSimpleButton1.Enabled = SimpleButton1.Enabled
        ReportActionBtnSetFatoraType.Enabled = BtnSetFatoraType.Enabled
    End Sub

    ''' <summary>
    ''' Hidden or disabled menu items do nothing, so the menu cannot run an action its button would
    ''' not allow. Each item calls its button's click handler with the real button as sender.
    ''' </summary>
    Private Sub ReportCommand_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReportActionBtnPrint2.ItemClick, ReportActionBtnFinalPrint.ItemClick, ReportActionBtnPrintMotalaba.ItemClick, ReportActionSimpleButton1.ItemClick, ReportActionBtnSetFatoraType.ItemClick
        If e.Item.Visibility <> DevExpress.XtraBars.BarItemVisibility.Never AndAlso e.Item.Enabled Then
            Select Case e.Item.Name
                Case "ReportActionBtnPrint2"
                    BtnPrint2_Click(BtnPrint2, EventArgs.Empty)
                Case "ReportActionBtnFinalPrint"
                    BtnFinalPrint_Click(BtnFinalPrint, EventArgs.Empty)
                Case "ReportActionBtnPrintMotalaba"
                    BtnPrintMotalaba_Click(BtnPrintMotalaba, EventArgs.Empty)
                Case "ReportActionSimpleButton1"
                    BtnEsal_Click(SimpleButton1, EventArgs.Empty)
                Case "ReportActionBtnSetFatoraType"
                    BtnSetFatoraType_Click(BtnSetFatoraType, EventArgs.Empty)
            End Select
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Only for a maximized form whose handle exists, this refreshes the bounds after the form
        ' is shown.
        If Me.WindowState = FormWindowState.Maximized AndAlso Me.IsHandleCreated Then
            Me.UpdateBounds()
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        EnsureReportShell()
        ' The shell sees command keys first; returning True consumes the key before the base form
        ' handles it.
        If _shell.HandleCommandKey(keyData, Me.ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub InitializeStatementSelectionScope()
        Dim openingBranchID As Long = OBJ.ToDec(SelectedTreeID, Nothing)
        ' Replaces the default with the user's KhazenaID when a user row exists, the parent equals
        ' TreeDr's TreeID_Khazena, and that KhazenaID is nonzero.
        If Not IsNothing(UserDr) AndAlso SelectedTreeParentID = OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing) AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 Then openingBranchID = OBJ.ToDec(UserDr("KhazenaID"), Nothing)
        _openingStatementScope = New SilaAccountStatementScope(openingBranchID, SelectedTreeParentID, TempGarmetraAmalID, TempGarmetraAmalDocumentType)
        _statementScopeInitialized = True
        ApplyStatementSelectionPolicy()
    End Sub

    Private Sub ApplyStatementSelectionPolicy()
        ' Does nothing until the opening scope exists, since the last step reads
        ' _openingStatementScope.
        If Not _statementScopeInitialized Then Return
        _canChooseGeneralAccount = SilaAccountStatementSelectionPolicy.CanChooseGeneralForCurrentUser()
        Dim canEditTree = _canChooseGeneralAccount
        ' A user tied to a KhazenaID without ShowAllDocument, opened under the TreeID_Khazena
        ' parent, stays locked even when general choice is allowed.
        If Not IsNothing(UserDr) AndAlso SelectedTreeParentID = OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing) AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 AndAlso OBJ.ToDec(UserDr("ShowAllDocument"), Nothing) = 0 Then
            canEditTree = False
        End If
        TreeName.ReadOnly = Not canEditTree
        For Each button As DevExpress.XtraEditors.Controls.EditorButton In TreeName.Properties.Buttons
            button.Enabled = canEditTree
        Next
        FromEnterNo.ReadOnly = Not canEditTree
        TreeName.ToolTip = If(canEditTree, "", "الحساب مرتبط بسياق فتح التقرير؛ اختيار حساب آخر يتطلب دخول الحسابات أو اختصار كشف حساب مصرحًا.")
        ' The work order editor is locked only when the opening scope carries a work order;
        ' otherwise its state is left alone.
        If _openingStatementScope.WorkOrderID > 0 Then GarmetraAmalName.ReadOnly = Not _canChooseGeneralAccount
    End Sub

    Private Function CanChangeStatementAccount() As Boolean
        ' Re-applies the policy first so the answer reflects permissions at the moment of the
        ' call.
        ApplyStatementSelectionPolicy()
        Return _canChooseGeneralAccount AndAlso Not TreeName.ReadOnly AndAlso TreeName.Enabled
    End Function

    Private Sub RestoreOpeningStatementScope()
        ' Nothing is restored when the user may choose any account, so their own selection stands.
        If Not _statementScopeInitialized OrElse _canChooseGeneralAccount Then Return
        SelectedTreeParentID = _openingStatementScope.BranchID
        If _openingStatementScope.AccountID > 0 Then
            TreeID.Text = _openingStatementScope.AccountID.ToString(Globalization.CultureInfo.InvariantCulture)
            ' Reloads the display text as TreeNum-TreeName for the restored id.
            TreeName.Text = OBJ.GetValue("SELECT TreeNum + '-' + TreeName AS TreeName FROM TblTree WHERE TreeID=" & TreeID.Text, "TreeName")
        Else
            TreeID.Text = ""
            TreeName.Text = ""
        End If
        If _openingStatementScope.WorkOrderID > 0 Then
            GarmetraAmalID.Text = _openingStatementScope.WorkOrderID.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim sqlKarat = "SELECT GarmetraAmalID,GarmetraAmalName,GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=" & GarmetraAmalID.Text & " AND DocumentType=" & _openingStatementScope.WorkOrderDocumentType.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim dt = OBJ.GetDataTable(sqlKarat)
            ' If no matching work order row exists, the name and state editors keep their previous
            ' text.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                GarmetraAmalName.Text = GarmetraAmalID.Text & " - " & Convert.ToString(dt.Rows(0)("GarmetraAmalName"))
                GarmetraAmalState.Text = Convert.ToString(dt.Rows(0)("GarmetraAmalState"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the grid and returns False in two cases: when hospital columns were requested but are
    ''' not allowed, or when the user cannot choose a general account and the opening scope is
    ''' empty. Each warning is shown at most once per form through its flag. On success it
    ''' overwrites the account fields with the opening scope.
    ''' </summary>
    Private Function EnsureStatementScopeForAction() As Boolean
        If _hospitalColumnsRequested AndAlso Not HospitalColumns Then
            GridControl1.DataSource = Nothing
            _scopedFinalBalanceSql = ""
            _scopedFinalCurrenciesSql = ""
            SetHospitalColumnsVisible()
            If Not _medicalAccessWarningShown Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لا تتوفر صلاحية هذا التقرير الطبي في النشاط والترخيص الحاليين.", "صلاحيات كشف الحساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _medicalAccessWarningShown = True
            End If
            Return False
        End If
        If Not _statementScopeInitialized Then InitializeStatementSelectionScope()
        ApplyStatementSelectionPolicy()
        If _canChooseGeneralAccount Then Return True
        If Not _openingStatementScope.HasScope Then
            GridControl1.DataSource = Nothing
            If Not _statementScopeWarningShown Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لا يوجد حساب أو نطاق مصرح مرتبط بفتح هذا التقرير. افتح الكشف من المستند المطلوب، أو اطلب صلاحية دخول الحسابات أو اختصار كشف الحساب.", "صلاحيات كشف الحساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _statementScopeWarningShown = True
            End If
            Return False
        End If
        RestoreOpeningStatementScope()
        Return True
    End Function

    Private Function StatementScopeQaidConstraint(ByVal treeField As String, ByVal workOrderField As String) As String
        ' An empty string means no extra constraint is added for users who may choose any account.
        If _canChooseGeneralAccount OrElse _openingStatementScope Is Nothing Then Return ""
        Return _openingStatementScope.QaidConstraint(treeField, workOrderField)
    End Function

    Private Function StatementScopeTreeConstraint(ByVal treeField As String) As String
        If _canChooseGeneralAccount OrElse _openingStatementScope Is Nothing Then Return ""
        Return _openingStatementScope.TreeConstraint(treeField)
    End Function

    Private Function StatementMedicalJournalConstraint(ByVal accountID As Long) As String
        ' Scopes the given account with the current work order, then concatenates the
        ' opening-scope, permission, branch and project fragments. Cost center and currency are
        ' appended with " AND" only when their ids are positive. Because StatementNativeCondition
        ' is called, this can throw UnauthorizedAccessException.
        Dim scope As New SilaAccountStatementScope(accountID, 0, OBJ.ToDec(GarmetraAmalID.Text, Nothing), 0)
        Dim sql = scope.QaidConstraint("q.TreeID", "q.GarmetraAmalID") &
                  StatementScopeQaidConstraint("q.TreeID", "q.GarmetraAmalID") &
                  StatementNativeCondition("n", "q") &
                  VelratoBranchScope.SelectedDocumentCondition("q.BranchID", BranchID.Text) &
                  SilaDimensionTags.ProjectCondition("q.ProjectID", ProjectID.Text)
        If SilaDimensionTags.ToId(TreeCostID.Text) > 0 Then sql &= " AND q.TreeCostID=" & SilaDimensionTags.ToId(TreeCostID.Text)
        If SilaDimensionTags.ToId(CurrID.Text) > 0 Then sql &= " AND q.CurrID=" & SilaDimensionTags.ToId(CurrID.Text)
        Return sql
    End Function

    ' Printed totals must be the same result the operator currently sees. The
    ' printing path never executes SQL; stale/empty state raises and presentation
    ' decimals remain totals of the loaded statement rather than a second balance
    ' calculation.
    Private Function StatementFinalBalance(ByVal fallback As Decimal) As Decimal
        If Not StatementResultIsCurrent() Then Throw New InvalidOperationException("أعد البحث لتحديث كشف الحساب قبل الطباعة.")
        Return _numberFinal
    End Function

    ''' <summary>
    ''' Returns the balance through ToDec with "n3" and passes back the unrounded balance in
    ''' rawFinal. It throws the same re-search error as StatementFinalBalance when the result is
    ''' stale.
    ''' </summary>
    Private Function StatementFinalPrintBalance(ByVal fallback As Decimal, ByVal formats As VelratoNumberFormat.Snapshot, ByRef rawFinal As Decimal) As Decimal
        rawFinal = StatementFinalBalance(fallback)
        Return OBJ.ToDec(rawFinal, "n3")
    End Function

    ''' <summary>
    ''' Uses the snapshot's amount formatting when it succeeds, otherwise the legacy text the caller
    ''' supplied.
    ''' </summary>
    Private Shared Function StatementPrintAmountText(ByVal formats As VelratoNumberFormat.Snapshot, ByVal raw As Object, ByVal legacy As String) As String
        Dim formatted As String = Nothing
        Return If(formats.TryFormatValue(VelratoNumberKind.Amount, raw, formatted), formatted, legacy)
    End Function
End Class
