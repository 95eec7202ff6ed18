' Runs the account-statement form's startup and column handling. On load it checks hospital and
' licence permissions, sets up the master grid (wrapped memo cells, date format, custom balance
' summary, detail expansion), applies party, project, branch, cost-center and work-order layout
' filters, resets the form, and can preload an account passed through shared selection variables
' and search it at once. Column visibility works in layers: ApplyStatementDefaultColumns sets a
' default set only when the hospital or multi-currency state changes, EnforceStatementColumnRules
' then hides columns that must stay hidden, and a lazily attached column plan orders or fits them
' using StatementColumnOrder and StatementPrintWeight. The hospital check boxes keep at least one
' option ticked, and the entry-number field loads an account only while the account may be
' changed.
Option Strict Off
Imports System.Globalization
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraPrinting
Imports TelvaBex.GlobalVariables
Imports TelvaBex.TelvaBexModule
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Refuses to give totals when the last search no longer matches the current state, raising an
    ''' error that tells the user to search again. Otherwise returns a copy of the cached
    ''' per-currency totals, so the caller can change the result without touching the cache. With no
    ''' cached totals it returns an empty table.
    ''' </summary>
    Private Function StatementFinalCurrencyBalances(unrestrictedSql As String) As DataTable
        If Not StatementResultIsCurrent() Then
            Throw New InvalidOperationException("أعد البحث لتحديث كشف الحساب قبل الطباعة.")
        End If
        Return If(_statementCurrencyTotals Is Nothing, New DataTable(), _statementCurrencyTotals.Copy())
    End Function

    ''' <summary>
    ''' Reapplies the selection policy each time the form is activated, so the restrictions are
    ''' checked again when the user returns from another window.
    ''' </summary>
    Private Sub StatementSelectionContext_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ApplyStatementSelectionPolicy()
    End Sub

    ''' <summary>
    ''' Runs only when FinalAccountDrilldownKey is set. A missing initial date clears that date box.
    ''' Each dimension is filled only when its filter is both enabled and shown in the layout, so a
    ''' hidden dimension keeps no value.
    ''' </summary>
    Private Sub ApplyFinalAccountDrilldownFilters()
        If String.IsNullOrEmpty(FinalAccountDrilldownKey) Then Exit Sub
        FromDate.EditValue = If(InitialReportFromDate.HasValue, CObj(InitialReportFromDate.Value), Nothing)
        ToDate.EditValue = If(InitialReportToDate.HasValue, CObj(InitialReportToDate.Value), Nothing)
        If TreeCostName.Enabled AndAlso ReportLayoutTreeCostName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
            ' A cost center of zero or less clears both boxes. Otherwise the name query reads the
            ' ID just written to TreeCostID.Text, so the ID line must run first.
            TreeCostID.Text = If(InitialReportCostCenter > 0, InitialReportCostCenter.ToString(CultureInfo.InvariantCulture), "")
            TreeCostName.Text = If(InitialReportCostCenter > 0, OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & TreeCostID.Text, "TreeCostName"), "")
        End If
        If ProjectName.Enabled AndAlso ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
            ProjectID.Text = If(InitialReportProject > 0, InitialReportProject.ToString(CultureInfo.InvariantCulture), "")
            ProjectName.Text = SilaDimensionUi.ProjectName(InitialReportProject)
        End If
        If BranchName.Enabled AndAlso ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always Then
            BranchID.Text = If(InitialReportBranch > 0, InitialReportBranch.ToString(CultureInfo.InvariantCulture), "")
            BranchName.Text = SilaDimensionUi.BranchName(InitialReportBranch)
        End If
    End Sub

    ''' <summary>
    ''' Two gates close the form before any setup: a requested hospital report without
    ''' HospitalColumns permission, then FormAccess on the form's Tag. Exit Sub after Close stops
    ''' the rest of the load from running on a closing form.
    ''' </summary>
    Private Sub FrmItemJard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If _hospitalColumnsRequested AndAlso Not HospitalColumns Then
            XtraMessageBox.Show("لا تتوفر صلاحية هذا التقرير الطبي في النشاط والترخيص الحاليين.", "صلاحيات كشف الحساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If

        If Not FormAccess(Me.Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        EnsureQaidTaswyaPopupItem()
        GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets its own memo editor with word wrap, so long text makes the row taller
        ' under RowAutoHeight instead of being cut off.
        For Each columm As GridColumn In GridView1.Columns
            Dim Newcol As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(columm.Name)
            Newcol.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            Dim rep As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
            Newcol.ColumnEdit = rep
        Next
        Dim documentDateColumn As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByName(colDocumentDate.Name)
        documentDateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        documentDateColumn.DisplayFormat.FormatString = SysDateFormat
        ' The expansion handler is attached in code here rather than through a Handles clause.
        AddHandler GridView1.MasterRowExpanding, New DevExpress.XtraGrid.Views.Grid.MasterRowCanExpandEventHandler(AddressOf GridView1_MasterRowExpanding)
        ApplyFatoraDetailColumnRules()
        AttachFatoraDetailNumberFormat(FatoraDetailsView)

        ' The Melsavel footer item added below is of type Custom, so its value comes from
        ' CustomSummaryHandler through this event, formatted with three decimals.
        AddHandler GridView1.CustomSummaryCalculate, New DevExpress.Data.CustomSummaryEventHandler(AddressOf CustomSummaryHandler)
        'enable the master view mode
        GridView1.OptionsDetail.EnableMasterViewMode = True
        ' Detail tabs are hidden, and rows whose detail is empty cannot be expanded.
        GridView1.OptionsDetail.ShowDetailTabs = False
        GridView1.OptionsDetail.AllowExpandEmptyDetails = False
        Dim Gcs As New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, colMelsavel.FieldName, "{0:N3}")
        GridView1.Columns(colMelsavel.FieldName).Summary.Add(Gcs)

        ' When the work-order filter helper returns False, the state text is cleared so no
        ' leftover work-order state stays on the form.
        If Not SilaReportDimensions.ApplyWorkOrderLayoutFilter(GarmetraAmalID, GarmetraAmalName, ReportLayoutGarmetraAmalName) Then GarmetraAmalState.Text = ""
        ' A single-currency system hides the currency name and rate columns.
        If IsSysMultiCurr = False Then
            GridView1.Columns.ColumnByName(colCurrName.Name).Visible = False
            GridView1.Columns.ColumnByName(colCurrSarf.Name).Visible = False
        End If

        SetHospitalColumnsVisible()
        InitializeStatementSelectionScope()

        ' The callback clears the selected account's ID and name. SilaPartyFilterUi decides when
        ' to call it.
        SilaPartyFilterUi.ApplyPartyLayoutFilter(PartyID, PartyName, ReportLayoutPartyName, Sub()
                                                                                            TreeID.Text = ""
                                                                                            TreeName.Text = ""
                                                                                        End Sub)
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        InitializeStatementBranchFilter()
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        EnsureReportShell()

        ' The reset runs before the drill-down filters and the preselected account are applied, so
        ' it does not wipe them.
        BtnNew_Click(Nothing, Nothing)
        ApplyFinalAccountDrilldownFilters()
        ' When the selection is under the TreeID_Khazena parent and the user has a non-zero
        ' KhazenaID, the user's KhazenaID replaces the selected account. A ShowAllDocument of 0
        ' also locks the account name box.
        If Not IsNothing(UserDr) AndAlso SelectedTreeParentID = TreeDr("TreeID_Khazena") AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 Then
            SelectedTreeID = UserDr("KhazenaID")
            If UserDr("ShowAllDocument") = 0 Then
                TreeName.Enabled = False
            End If
        End If
        If SelectedTreeID <> 0 Then
            TreeID.Text = SelectedTreeID

            ' Builds the display name as TreeNum-TreeName and the phone as ContCode followed by
            ' MobileNo with one leading zero removed; for example ContCode '44' and MobileNo
            ' '0712' give '44712'.
            Dim accountTable As DataTable = OBJ.GetDataTable("SELECT (TreeNum + '-' + TreeName) AS TreeName, ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & SelectedTreeID)
            Dim accountRow As DataRow = Nothing
            ' An account that is not found leaves the name and mobile boxes empty instead of
            ' failing.
            If accountTable IsNot Nothing AndAlso accountTable.Rows.Count > 0 Then accountRow = accountTable.Rows(0)
            TreeName.Text = If(accountRow Is Nothing, "", Convert.ToString(accountRow("TreeName")))
            TreeMelsavel.Text = ""
            MobileNo.Text = If(accountRow Is Nothing, "", Convert.ToString(accountRow("MobileNo")))
            ' A currency is preset only when a non-system currency was chosen. The name is the
            ' text before the first hyphen, so "USD - Dollar" gives "USD".
            If SelectedCurrID <> 0 AndAlso SelectedCurrID <> SysCurrID Then
                CurrID.Text = SelectedCurrID
                CurrName.Text = SelectedCurrName.Split("-"c)(0).Trim
            End If
            ' After the automatic search the shared selection variables are cleared, so the next
            ' opening of this or another form does not reuse them.
            BtnSearch_Click(Nothing, Nothing)
            SelectedTreeID = 0
            SelectedTreeName = ""
            SelectedCurrID = 0
            SelectedCurrName = ""
        End If
        ' Work-order preload happens only when work orders are visible. It matches both ID and
        ' document type, and shows the name as "ID - name".
        If TempGarmetraAmalID <> 0 AndAlso SilaReportDimensions.WorkOrdersVisible() Then
            Dim GarmetraAmalTable As DataTable = OBJ.GetDataTable("SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(TempGarmetraAmalID, Nothing) & " AND DocumentType=" & OBJ.ToDec(TempGarmetraAmalDocumentType, Nothing) & "")
            If Not IsNothing(GarmetraAmalTable) AndAlso GarmetraAmalTable.Rows.Count > 0 Then
                GarmetraAmalID.Text = GarmetraAmalTable.Rows(0)("GarmetraAmalID")
                GarmetraAmalState.Text = GarmetraAmalTable.Rows(0)("GarmetraAmalState")
                GarmetraAmalName.Text = GarmetraAmalID.Text & " - " & GarmetraAmalTable.Rows(0)("GarmetraAmalName")
            End If
        End If

        ' The selection policy is applied last, after every value above is set. When the user may
        ' not choose a general account and no opening scope exists, EnsureStatementScopeForAction
        ' is called.
        ApplyStatementSelectionPolicy()
        If Not _canChooseGeneralAccount AndAlso Not _openingStatementScope.HasScope Then EnsureStatementScopeForAction()
    End Sub

    ''' <summary>
    ''' Creates the pay-channel column once and adds it to the grid; later calls do nothing. Every
    ''' method that uses colPayChannelName calls this first, because the field stays Nothing until
    ''' then.
    ''' </summary>
    Private Sub EnsurePayChannelNameColumn()
        If colPayChannelName Is Nothing Then
            colPayChannelName = New DevExpress.XtraGrid.Columns.GridColumn()
            colPayChannelName.Name = "colPayChannelName"
            colPayChannelName.FieldName = "PayChannelName"
            colPayChannelName.Caption = "قناة التحصيل"
            colPayChannelName.MinWidth = 90
            colPayChannelName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            colPayChannelName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridView1.Columns.Add(colPayChannelName)
            SilaGridAlignment.CenterColumn(colPayChannelName)
        End If
    End Sub

    Private Sub SetHospitalColumnsVisible()
        GroupHospitalFilters.Visible = HospitalColumns
        GroupHospitalFilters.Height = 48
        ' The width is changed only when the container is wider than 4 pixels, so it never goes to
        ' zero or below.
        If GroupControl1.Width > 4 Then GroupHospitalFilters.Width = GroupControl1.Width - 4
        SidePanelTop.Height = If(HospitalColumns, 178, 130)
        ' The state key looks like "True|False". Defaults are reapplied only when it differs from
        ' the last call, so column choices the user made survive repeated calls with the same
        ' state.
        Dim newColumnState = HospitalColumns.ToString() & "|" & IsSysMultiCurr.ToString()
        Dim columnStateChanged = Not String.Equals(newColumnState, _columnState, StringComparison.Ordinal)
        _columnState = newColumnState
        EnsurePayChannelNameColumn()
        If columnStateChanged Then ApplyStatementDefaultColumns()
        EnforceStatementColumnRules()
        ' Hospital-only columns can be shown or hidden by the user only in hospital mode. The
        ' three filter-helper columns after them never can.
        colPayChannelName.OptionsColumn.AllowShowHide = HospitalColumns : colPayChannelName.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colEnterNo.OptionsColumn.AllowShowHide = HospitalColumns : colEnterNo.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colVisitFatra.OptionsColumn.AllowShowHide = HospitalColumns : colVisitFatra.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colPayMethodName.OptionsColumn.AllowShowHide = HospitalColumns : colPayMethodName.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colSickName.OptionsColumn.AllowShowHide = HospitalColumns : colSickName.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colEiadaName.OptionsColumn.AllowShowHide = HospitalColumns : colEiadaName.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colDocName.OptionsColumn.AllowShowHide = HospitalColumns : colDocName.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colComName.OptionsColumn.AllowShowHide = HospitalColumns : colComName.OptionsColumn.ShowInCustomizationForm = HospitalColumns
        colPayMethod.OptionsColumn.AllowShowHide = False : colPayMethod.OptionsColumn.ShowInCustomizationForm = False
        colChPrivate.OptionsColumn.AllowShowHide = False : colChPrivate.OptionsColumn.ShowInCustomizationForm = False
        colChCompany.OptionsColumn.AllowShowHide = False : colChCompany.OptionsColumn.ShowInCustomizationForm = False
        ' Motalaba printing is offered only in hospital mode and only when the selected parent is
        ' the TreeID_HospitalCompany account.
        Dim motalabaEnabled = HospitalColumns AndAlso SelectedTreeParentID = TreeDr("TreeID_HospitalCompany")
        ReportActionBtnPrintMotalaba.Visibility = If(motalabaEnabled, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        BtnPrintMotalaba.Enabled = motalabaEnabled
        ReportHospitalFilters.Visibility = If(HospitalColumns, DevExpress.XtraLayout.Utils.LayoutVisibility.Always, DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
        SilaReportDimensions.ApplyDimensionColumns(GridView1, {colTreeCostName}, {colProjectName}, Nothing, {colBranchName})
        ' On a state change the plan reapplies the column order. Otherwise it only calls Fit on
        ' the current layout.
        If columnStateChanged Then ColumnPlan().ApplyOrder() Else ColumnPlan().Fit()
        If _shell IsNot Nothing Then _shell.RefreshLayout()
    End Sub

    ''' <summary>
    ''' Attaches the plan once and caches it. It receives the layout version and the order, default,
    ''' rule and print-weight callbacks defined below.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(
                Me, GridView1, StatementLayoutVersion, AddressOf StatementColumnOrder,
                AddressOf ApplyStatementDefaultColumns, AddressOf EnforceStatementColumnRules, AddressOf StatementPrintWeight)
        End If
        Return _columnPlan
    End Function

    Private Function StatementColumnOrder() As DevExpress.XtraGrid.Columns.GridColumn()
        EnsurePayChannelNameColumn()
        ' The hospital order drops the document-type and currency columns and adds the entry,
        ' visit, payment, patient, clinic, doctor and company columns.
        If HospitalColumns Then Return {colDocumentDate, colDocumentNo, colEnterNo, colTreeName, colTreeCostName, colProjectName, colBranchName, colVisitFatra, colPayMethodName, colPayChannelName, colSickName, colEiadaName, colDocName, colComName, ColNote, colma, colda, colMelsavel}
        Return {colDocumentDate, colDocumentTypeName, colDocumentNo, colTreeName, colTreeCostName, colProjectName, colBranchName, ColNote, colma, colda, colMelsavel, colCurrName, colCurrSarf}
    End Function

    Private Sub ApplyStatementDefaultColumns()
        Dim hospital As Boolean = HospitalColumns
        EnsurePayChannelNameColumn()
        ' Technical and filter-helper columns always start hidden.
        For Each column In {colDocumentID, colQaidID, colFatoraDetailsNote, colPayMethod, colChPrivate, colChCompany}
            column.Visible = False
        Next
        For Each column In {colDocumentDate, colDocumentNo, colTreeName, ColNote, colma, colda, colMelsavel}
            column.Visible = True
        Next
        colDocumentTypeName.Visible = Not hospital
        colTreeCostName.Visible = SilaReportDimensions.CostCentersVisible()
        colProjectName.Visible = SilaReportDimensions.ProjectsVisible()
        colBranchName.Visible = SilaReportDimensions.BranchesVisible()
        colCurrName.Visible = (Not hospital) AndAlso IsSysMultiCurr
        colCurrSarf.Visible = (Not hospital) AndAlso IsSysMultiCurr
        For Each column In {colEnterNo, colVisitFatra, colPayMethodName, colPayChannelName, colSickName, colEiadaName, colDocName, colComName}
            column.Visible = hospital
        Next
    End Sub

    ''' <summary>
    ''' Only hides columns and never makes one visible, so it can safely run after defaults or a
    ''' saved user layout to remove columns the current mode does not allow.
    ''' </summary>
    Private Sub EnforceStatementColumnRules()
        For Each column In {colPayMethod, colChPrivate, colChCompany}
            column.Visible = False
        Next
        If Not HospitalColumns Then
            EnsurePayChannelNameColumn()
            For Each column In {colEnterNo, colVisitFatra, colPayMethodName, colPayChannelName, colSickName, colEiadaName, colDocName, colComName}
                column.Visible = False
            Next
        Else
            colDocumentTypeName.Visible = False
        End If
        If HospitalColumns OrElse Not IsSysMultiCurr Then
            colCurrName.Visible = False
            colCurrSarf.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Gives relative print widths by field name. Note at 200 against DocumentDate at 105 gets
    ''' almost twice the width. Any field not listed gets 90.
    ''' </summary>
    Private Shared Function StatementPrintWeight(column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Select Case column.FieldName
            Case "Note" : Return 200
            Case "TreeName" : Return 180
            Case "SickName", "ComName" : Return 130
            Case "DocumentTypeName", "DocName" : Return 120
            Case "TreeCostName", "EiadaName" : Return 115
            Case "ProjectName", "BranchName" : Return 110
            Case "DocumentDate" : Return 105
            Case "PayChannelName", "ma", "da", "Melsavel", "DocumentNo", "CurrSarf" : Return 100
            Case "PayMethodName" : Return 90
            Case "CurrName", "EnterNo", "VisitFatra" : Return 80
            Case Else : Return 90
        End Select
    End Function

    ''' <summary>
    ''' Trims the value and doubles each single quote for use inside a quoted SQL literal; for
    ''' example "O'Ha " becomes "O''Ha". A Nothing value throws on Trim.
    ''' </summary>
    Private Function SqlText(Value As String) As String
        Return Value.Trim.Replace("'", "''")
    End Function

    Private Sub HospitalSickType_CheckedChanged(sender As Object, e As EventArgs) Handles ChPrivate.CheckedChanged, ChCompany.CheckedChanged
        ' Unticking the last ticked box ticks the sender again, so at least one patient type stays
        ' selected. The re-tick raises this event again, but the condition is then false.
        If Not ChPrivate.Checked AndAlso Not ChCompany.Checked Then CType(sender, CheckEdit).Checked = True
    End Sub

    Private Sub HospitalPayType_CheckedChanged(sender As Object, e As EventArgs) Handles ChNaqdy.CheckedChanged, ChAllCompany.CheckedChanged, ChCard.CheckedChanged, ChAjel.CheckedChanged
        ' Applies the same rule as the patient-type boxes across the four payment types: at least
        ' one always stays ticked.
        If Not ChNaqdy.Checked AndAlso Not ChAjel.Checked AndAlso Not ChCard.Checked AndAlso Not ChAllCompany.Checked Then CType(sender, CheckEdit).Checked = True
    End Sub

    Private Sub FromEnterNo_DoubleClick(sender As Object, e As EventArgs) Handles FromEnterNo.DoubleClick
        If Not CanChangeStatementAccount() Then Exit Sub
        ' A value of zero leaves the field and the loaded account unchanged.
        Dim EnterNo As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الـدخـول...", "الـبـحـث عـن مـلـف", ""), Nothing)
        If EnterNo = 0 Then Exit Sub
        FromEnterNo.Text = EnterNo
        LoadHospitalEnterNoAccount()
    End Sub

    ''' <summary>
    ''' While the account may not change, every key is swallowed, which makes the box read-only.
    ''' Otherwise only Enter loads the account for the typed entry number.
    ''' </summary>
    Private Sub FromEnterNo_KeyDown(sender As Object, e As KeyEventArgs) Handles FromEnterNo.KeyDown
        If Not CanChangeStatementAccount() Then
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub
        End If
        If e.KeyCode <> Keys.Enter Then Exit Sub
        LoadHospitalEnterNoAccount()
    End Sub

End Class
