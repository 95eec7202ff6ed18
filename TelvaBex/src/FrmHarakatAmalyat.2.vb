' Sets up this report form's grid columns and filter shell, and routes command keys through the
' shell. On load, a column plan is attached to GridView1 with callbacks for column order, default
' visibility and print weights; then the shell binder is built and bound to GridControl1, the
' cost-center filter is applied, and BtnNew_Click resets the form. The plan and the shell are each
' created once and cached in fields.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmHarakatAmalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(
                Me, GridView1, ColumnLayoutVersion,
                AddressOf HospitalColumnOrder,
                AddressOf HospitalDefaultsForOldLayout,
                Nothing,
                AddressOf HospitalPrintWeight)
        End If
        Return _columnPlan
    End Function

    ''' <summary>
    ''' Hides the hidden-by-default columns first, then shows every ordered column, so a column in
    ''' both lists would end up visible; G_IDNumber is only in the first list and stays hidden.
    ''' </summary>
    Private Sub HospitalDefaultsForOldLayout()
        Dim hiddenByDefault = HiddenByDefaultColumns()
        For i = 0 To hiddenByDefault.Length - 1
            hiddenByDefault(i).Visible = False
        Next

        Dim columns = HospitalColumnOrder()
        For i = 0 To columns.Length - 1
            columns(i).Visible = True
        Next
    End Sub

    ''' <summary>
    ''' For example, "SaveDate" gives 100, and any field name not listed falls through to 85.
    ''' </summary>
    Private Shared Function HospitalPrintWeight(column As GridColumn) As Integer
        Select Case column.FieldName
            Case "SickName", "DocName", "ItemName", "ComName", "FatoraNote"
                Return 150
            Case "EiadaName", "SaveUserName", "PayMethodName", "PayChannelName"
                Return 110
            Case "SaveDate"
                Return 100
            Case Else
                Return 85
        End Select
    End Function

    Private Function HospitalColumnOrder() As GridColumn()
        Return New GridColumn() {
            colSaveDate,
            G_amalya_no,
            colSickName,
            colEiadaName,
            G__doc_name,
            G_com_name,
            colItemName,
            G_doc_type,
            G_doc_alqema,
            colSaveUserName
        }
    End Function

    Private Function HiddenByDefaultColumns() As GridColumn()
        Return New GridColumn() {G_IDNumber}
    End Function

    Private Sub FrmHarakatAmalyat_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ColumnPlan()
        EnsureReportShell()
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)

        ' Runs with Nothing arguments after the plan and shell exist, so the handler cannot rely
        ' on sender or e.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(
                Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary,
                ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters,
                ReportDrawerLayout, ReportFilterLayout,
                btn_Search, PanelControl1, Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Ensures _shell is not Nothing here even if Load has not run; keys the shell handles
        ' return True and skip base processing.
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
