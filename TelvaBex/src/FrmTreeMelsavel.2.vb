' Connects the balance report grid to a shared report shell and a column plan, both created on
' first use and then reused. ProcessCmdKey builds the shell before any key is handled. The column
' plan gets four callbacks from this class: column order, reset defaults, visibility rules and
' print weights. After each data source change, the order is reapplied only when the aging
' columns' visibility has changed. The display-name column is filled row by row from the account
' number and name.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Passed to the column plan when it attaches, along with the four callbacks below.
    ''' </summary>
    Private Const BalanceLayoutVersion As String = "S-C1487"

    Private Sub EnsureReportShell()
        ' Built once and reused afterwards, so ProcessCmdKey can call this on every keystroke.
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot,
                                               ReportAdvancedSummary, ReportFilterDrawer,
                                               BtnReportFilters, BtnPinReportFilters,
                                               ReportDrawerLayout, ReportFilterLayout,
                                               BtnSearch, PanelControl1,
                                               Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        EnsureReportShell()
        ' A key the shell consumes stops here; any other key falls through to the base form.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function ColumnPlan() As VelratoReportColumnPlan
        ' Attached lazily, so the callbacks are bound only once for each form instance.
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, BalanceLayoutVersion,
                AddressOf BalanceColumnOrder, AddressOf BalanceDefaultsForOldLayout,
                AddressOf EnforceBalanceColumnRules, AddressOf BalancePrintWeight)
        End If
        Return _columnPlan
    End Function

    Private Function BalanceColumnOrder() As GridColumn()
        ' Aging and currency columns keep their slots here even when hidden; the rules and
        ' defaults decide visibility separately.
        Return {colTreeDisplayName, colHarakaMa, colHarakaDa, colTreeMelsavel,
                colOtherBalances, ColMelsavelMa, ColMelsavelDa, colCurrName, colMobileNo, colTreeNote}
    End Function

    Private Sub EnforceBalanceColumnRules()
        colTreeName.Visible = False
        If Not IsSysMultiCurr Then colCurrName.Visible = False
        ' Aging-only columns stay on the strip for ordering but are suppressed
        ' when aging is off.
        If Not _balanceAging Then
            ColMelsavelMa.Visible = False
            ColMelsavelDa.Visible = False
        End If
        If Not IsNothing(ProgDr) Then
            ' When TreeType is 1, the parent-name column is hidden whatever else the form state
            ' holds.
            If ProgDr("TreeType") = 1 Then
                colTreeParentName.Visible = False
            End If
        End If
    End Sub

    ' Default visibility used on Reset-to-Default. The currency, aging and
    ' other-balances bits follow the current form state so they survive Reset.
    Private Sub BalanceDefaultsForOldLayout()
        For Each c As GridColumn In {colTreeNum, colTreeParentName, colTreeName, colBalanceStatus}
            c.Visible = False
        Next
        For Each c As GridColumn In {colTreeDisplayName, colHarakaMa, colHarakaDa, colTreeMelsavel,
                                     colMobileNo, colTreeNote}
            c.Visible = True
        Next
        ' With multi-currency off and aging off, a reset leaves the currency column and both aging
        ' columns hidden.
        colCurrName.Visible = IsSysMultiCurr
        ColMelsavelMa.Visible = _balanceAging
        ColMelsavelDa.Visible = _balanceAging
        colOtherBalances.Visible = _otherBalancesShown
    End Sub

    ''' <summary>
    ''' Reorders only when ColMelsavelMa's visibility differs from the last applied order, so an
    ''' unchanged rebind keeps the user's column arrangement. ColMelsavelDa is not checked because
    ''' every visibility rule here sets both aging columns together.
    ''' </summary>
    Private Sub BalanceColumnsAfterBind(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        If IsDisposed OrElse Disposing Then Return
        ' If _agingOrdered is False and aging is now shown, ApplyOrder runs and the flag becomes
        ' True. A later rebind with aging still shown then skips the reorder.
        If ColMelsavelMa.Visible <> _agingOrdered Then
            _agingOrdered = ColMelsavelMa.Visible
            ColumnPlan().ApplyOrder()
        End If
    End Sub

    Private Shared Function BalancePrintWeight(column As GridColumn) As Integer
        ' Matching is by field name, so a column whose field is not listed gets 90.
        Select Case column.FieldName
            Case "TreeDisplayName" : Return 230
            Case "TreeNote" : Return 150
            Case "__OtherBalances" : Return 110
            Case "MobileNo" : Return 100
            Case "HarakaMa", "HarakaDa", "TreeMelsavel", "MelsavelMa", "MelsavelDa" : Return 100
            Case "CurrName" : Return 70
            Case Else : Return 90
        End Select
    End Function

    Private Sub GridView1_CustomUnboundColumnData(sender As System.Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        ' Only reads for the display column are served; other unbound columns and set-data calls
        ' are ignored.
        If e.IsGetData AndAlso e.Column Is colTreeDisplayName Then
            Dim gridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            ' Cells are read by list source row rather than visible row, so sorting or filtering
            ' the view does not mix up which number and name are combined.
            e.Value = SilaAccountDisplay.NumberAndName(
                Convert.ToString(gridView.GetListSourceRowCellValue(e.ListSourceRowIndex, "TreeNum")),
                Convert.ToString(gridView.GetListSourceRowCellValue(e.ListSourceRowIndex, "TreeName")))
        End If
    End Sub

End Class
