' Decides how the tree's balance column is bound, edited, formatted and shown, and prepares loaded
' tree data for balances that are filled in later. Derived forms opt into a currency register
' through two overridable properties; with multi-currency on, the column switches to a text field
' and a currency editor. BindChartBalanceRows strips old balance columns, blanks the current one,
' stamps who loaded the data, binds it, then calls GuardChartBalanceColumns before starting the
' asynchronous balance refresh. ChartBalancesVisible feeds both the column guard and
' ChartScopeIdentity, so the same visibility rule shapes the display and the scope string.
Imports System.Data.Common
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList.Nodes
Imports ZaldaTor
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.Spreadsheet

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpNickName As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents EmpDepart As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents EmpBioID As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl30 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpDateStart As DevExpress.XtraEditors.DateEdit
    Protected Friend WithEvents LabelControl32 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpNote As DevExpress.XtraEditors.MemoEdit
    Protected Friend WithEvents LabelControl34 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpPayrollGroup As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LblEmpPayrollGroup As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpPayrollActive As DevExpress.XtraEditors.ToggleSwitch
    Protected Friend WithEvents LblEmpPayrollActive As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents EmpIdNo As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl35 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LblAccountClass As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents AccountClassPicker As DevExpress.XtraEditors.ImageComboBoxEdit
    Protected Friend WithEvents LblAccountClassState As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents AccountClass As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents AccountClassManual As DevExpress.XtraEditors.CheckEdit
    ''' <summary>
    ''' ChartBalancesVisible reads this text as a number; a nonzero value hides balances when the
    ''' program row's ShowTreeAsTreeCost is 1.
    ''' </summary>
    Protected Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents colTreeCostID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeCostName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeCity As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeAddress As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colSaveDate As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colEmpDepart As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents BtnAddTreeCost As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents LabelControl36 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents IsMa As DevExpress.XtraEditors.ToggleSwitch
    Protected Friend WithEvents IsDa As DevExpress.XtraEditors.ToggleSwitch
    Protected Friend WithEvents ChShowInAllTreeCost As DevExpress.XtraEditors.CheckEdit
    Protected Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Protected Friend WithEvents BtnRenumberTreeChildren As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' The base form returns False. A derived form returning True keeps balances visible whenever
    ''' the user may view amounts, and gets the register layout in GuardChartBalanceColumns.
    ''' </summary>
    Protected Overridable ReadOnly Property SupportsCurrencyRegister As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' ChartScopeIdentity writes this as 0 through GetValueOrDefault, so Nothing and cost center 0
    ''' give the same identity.
    ''' </summary>
    Protected Overridable ReadOnly Property RegisterCostCenter As Long?
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property RegisterHasMultipleCurrencies As Boolean
        Get
            ' Both must hold, so a form without register support stays on the plain decimal field
            ' even in a multi-currency system.
            Return SupportsCurrencyRegister AndAlso CBool(IsSysMultiCurr)
        End Get
    End Property

    Protected ReadOnly Property ActiveRegisterBalanceField As String
        Get
            Return If(RegisterHasMultipleCurrencies, RegisterBalanceTextField, ChartBalanceField)
        End Get
    End Property

    Private Function ChartScopeIdentity() As String
        ' Joins nine scope inputs with "|" in a fixed order. A change in user, permission, branch,
        ' currency, session, cost center, multi-currency flag or balance visibility yields a
        ' different string. A missing session adds an empty segment.
        Return VelratoReadOnlyDataLoader.CaptureCompanySource() & "|" & VelratoWorkspaceAuthorizationService.CurrentUserNumber().ToString() & "|" & VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() & "|" & Convert.ToString(CurrentBranchID) & "|" & Convert.ToString(SysCurrID) & "|" & If(VelratoSessionContext.Current Is Nothing, "", VelratoSessionContext.Current.CacheKey) & "|" & RegisterCostCenter.GetValueOrDefault().ToString() & "|" & CBool(IsSysMultiCurr).ToString() & "|" & ChartBalancesVisible().ToString()
    End Function

    Private Function ChartBalancesVisible() As Boolean
        If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Return False
        ' For the chart of accounts, the column's current visibility is returned as it stands, so
        ' a user who hid the column keeps it hidden.
        If TypeOf Me Is FrmChartOfAccounts Then Return colTreeMelsavel.Visible
        If SupportsCurrencyRegister Then Return True
        ' AndAlso binds tighter than OrElse. Balances are hidden when ShowTreeAsTreeCost is 1 with
        ' a nonzero TreeCostID, or when the system is multi-currency. For example,
        ' ShowTreeAsTreeCost 1 with TreeCostID "12" gives False, and ShowTreeAsTreeCost 0 on a
        ' single-currency system gives True.
        Return Not (ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("ShowTreeAsTreeCost"), Nothing) = 1 AndAlso OBJ.ToDec(TreeCostID.Text, Nothing) <> 0 OrElse CBool(IsSysMultiCurr))
    End Function

    Private Sub GuardChartBalanceColumns()
        Dim useCurrencyEditor = RegisterHasMultipleCurrencies
        colTreeMelsavel.FieldName = ActiveRegisterBalanceField
        Dim expectedEditor = If(useCurrencyEditor, CType(_registerCurrencyEditor, RepositoryItem), _chartBalanceEditor)
        ' The editor is added to the tree's RepositoryItems before it is assigned. The Contains
        ' check stops repeated guards from adding it twice.
        If colTreeMelsavel.ColumnEdit IsNot expectedEditor Then
            If Not TreeList1.RepositoryItems.Contains(expectedEditor) Then TreeList1.RepositoryItems.Add(expectedEditor)
            colTreeMelsavel.ColumnEdit = expectedEditor
        End If

        Dim coaBalanceVisible = TypeOf Me Is FrmChartOfAccounts AndAlso VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts()
        Dim balanceVisible = If(TypeOf Me Is FrmChartOfAccounts, coaBalanceVisible, ChartBalancesVisible())
        ' For the chart of accounts, when the user may view amounts, visibility is left untouched
        ' so the user's layout survives. Without that permission, or on other forms, visibility is
        ' forced to the computed value.
        If Not TypeOf Me Is FrmChartOfAccounts OrElse Not coaBalanceVisible Then colTreeMelsavel.Visible = balanceVisible
        If SupportsCurrencyRegister Then
            TreeList1.OptionsBehavior.AutoNodeHeight = False
            ' The currency editor formats its own text, so no column format is set. The plain
            ' decimal field uses "n3", which shows 1234.5 as 1,234.500 in a culture that uses
            ' commas for grouping.
            colTreeMelsavel.Format.FormatType = If(useCurrencyEditor, FormatType.None, FormatType.Numeric)
            colTreeMelsavel.Format.FormatString = If(useCurrencyEditor, "", "n3")
            ' Skipped when the name column is hidden, because it then has a VisibleIndex of -1 and
            ' no position to follow.
            If Not TypeOf Me Is FrmChartOfAccounts AndAlso balanceVisible AndAlso colTreeName.VisibleIndex >= 0 Then colTreeMelsavel.VisibleIndex = colTreeName.VisibleIndex + 1
        End If
        colTreeMelsavel.OptionsColumn.ShowInCustomizationForm = balanceVisible
        ' Only the chart of accounts lets users move the column; on other forms its position is
        ' fixed.
        colTreeMelsavel.OptionsColumn.AllowMove = If(TypeOf Me Is FrmChartOfAccounts, balanceVisible, False)
        For Each column As TreeListColumn In TreeList1.Columns
            ' Old per-period balance columns such as TreeMelsavel or TreeMelsavel2 are always hidden and
            ' kept out of the customization form.
            If System.Text.RegularExpressions.Regex.IsMatch(column.FieldName, "^TreeMelsavel\d*$") Then
                column.Visible = False
                column.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
        ' Runs last, so the chart form's own column rules override everything set above.
        If TypeOf Me Is FrmChartOfAccounts Then CType(Me, FrmChartOfAccounts).ApplyChartColumnRules()
    End Sub

    Private Sub BindChartBalanceRows(data As DataTable)
        If data Is Nothing Then Return
        ' Bumped on every non-null bind, so a version value captured earlier no longer matches
        ' once newer data is bound.
        _chartPrintVersion += 1
        ' ToArray takes a snapshot, so the loop below can remove columns without changing the
        ' collection it is enumerating.
        Dim obsoleteBalanceColumns = data.Columns.Cast(Of DataColumn)().Where(Function(c) System.Text.RegularExpressions.Regex.IsMatch(c.ColumnName, "^TreeMelsavel\d*$")).ToArray()
        For Each column As DataColumn In obsoleteBalanceColumns : data.Columns.Remove(column) : Next
        If Not data.Columns.Contains(ChartBalanceField) Then data.Columns.Add(ChartBalanceField, GetType(Decimal))
        ' Every balance starts empty, so no value carried in the loaded data shows before the
        ' asynchronous refresh fills it in.
        For Each row As DataRow In data.Rows : row(ChartBalanceField) = DBNull.Value : Next
        ' Stores the user, permission identity and company source the data was loaded under as
        ' properties of the table itself.
        data.ExtendedProperties("BalanceActor") = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        data.ExtendedProperties("BalancePermission") = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        data.ExtendedProperties("BalanceSource") = VelratoReadOnlyDataLoader.CaptureCompanySource()
        TreeList1.DataSource = data
        ' The guard runs after binding, so field name, editor and visibility apply to the newly
        ' bound tree before the refresh starts.
        GuardChartBalanceColumns()
        RefreshChartBalancesAsync(data)
    End Sub

End Class
