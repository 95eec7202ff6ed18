' Sets up a transactions report form: on load it builds a report shell around the filter and
' drawer controls, adds a pay-channel grid column if missing, attaches a column plan and then
' resets the form through the new-button handler. The column plan gets callbacks for the default
' column order, the defaults for older saved layouts and a print width per field. Report menu
' items forward to the matching button handlers, and command keys reach the shell before the base
' form.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Partial Public Class FrmHarakatEsteqbal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmHarakatEsteqbal_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Order matters: the pay-channel column is added before the column plan is attached, so
        ' the order callback can find it.
        EnsureReportShell()
        EnsurePayChannelColumn()
        ColumnPlan()
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub EnsureReportShell()
        ' Load and ProcessCmdKey both call this, so the shell is built once by whichever runs
        ' first.
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, btn_Search, PanelControl1, BtnReportMore, ReportCommandsMenu, AddressOf SyncReportCommands, TransactionDescriptions())
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    Private Function TransactionDescriptions() As Dictionary(Of BaseEdit, Func(Of String))
        ' Each description is empty unless exactly one of the two boxes is checked; both or
        ' neither checked means no transaction-type text.
        Return New Dictionary(Of BaseEdit, Func(Of String))() From {
            {ch_private, Function() If(ch_private.Checked AndAlso Not ch_company.Checked, "نوع المعاملة: خاص", "")},
            {ch_company, Function() If(ch_company.Checked AndAlso Not ch_private.Checked, "نوع المعاملة: شركة", "")}}
    End Function

    Private Sub SyncReportCommands()
        ReportActionbtn_costomiz_print.Enabled = btn_costomiz_print.Enabled
        ReportActionbtn_hospital_haraka.Enabled = btn_hospital_haraka.Enabled
    End Sub

    Private Sub ReportCommand_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ReportActionbtn_costomiz_print.ItemClick, ReportActionbtn_hospital_haraka.ItemClick
        ' Hidden or disabled items do nothing; SyncReportCommands copies the buttons' enabled
        ' state onto these items.
        If e.Item.Visibility = BarItemVisibility.Never OrElse Not e.Item.Enabled Then Return

        ' Dispatch is by item name, so renaming an item without updating this makes its click do
        ' nothing.
        Select Case e.Item.Name
            Case "ReportActionbtn_costomiz_print"
                btn_costomiz_print_Click(btn_costomiz_print, EventArgs.Empty)
            Case "ReportActionbtn_hospital_haraka"
                btn_hospital_haraka_Click(btn_hospital_haraka, EventArgs.Empty)
        End Select
    End Sub

    Private Sub Grp_2_Resize(sender As Object, e As EventArgs) Handles Grp_2.Resize
        Dim panels = New Control() {Group_2, Group_3, Group_4, Group_5, Group_6}

        ' Integer division over the five panels, floored at 60: a client width of 450 gives 90
        ' each, while 200 gives 40 and is raised to 60.
        Dim ColumnWidth As Integer = Math.Max(60, Grp_2.ClientSize.Width \ panels.Length)

        For Each panel In panels
            If panel.Width <> ColumnWidth Then
                panel.Width = ColumnWidth
            End If
        Next
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()

        ' A True result means the shell consumed the key, and the base form never sees it.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub EnsurePayChannelColumn()
        ' Guard keeps repeated calls from adding a second column.
        If GridView1.Columns.ColumnByName("G_PayMethod_channel") IsNot Nothing Then Return

        Dim gridColumn As New DevExpress.XtraGrid.Columns.GridColumn With {.Name = "G_PayMethod_channel", .FieldName = "PayChannelName", .Caption = "قناة التحصيل", .Visible = True, .MinWidth = 90, .Width = 110}
        gridColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        gridColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

        GridView1.Columns.Add(gridColumn)
        SilaGridAlignment.CenterColumn(gridColumn)
        ' A negative VisibleIndex means the pay-method column is hidden, so the new column keeps
        ' its default position.
        If G_PayMethod_name.VisibleIndex >= 0 Then
            gridColumn.VisibleIndex = G_PayMethod_name.VisibleIndex + 1
        End If
    End Sub

    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion, AddressOf HospitalColumnOrder, AddressOf HospitalDefaultsForOldLayout, Nothing, AddressOf HospitalPrintWeight)
        End If
        Return _columnPlan
    End Function

    Private Sub HospitalDefaultsForOldLayout()
        ' Hidden defaults are cleared first, then every column in the standard order is made
        ' visible.
        For Each column In HiddenByDefaultColumns()
            column.Visible = False
        Next
        For Each column In HospitalColumnOrder()
            column.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Widths by field name: PayChannelName gives 110, SaveDate 100, and any unlisted field 85.
    ''' </summary>
    Private Shared Function HospitalPrintWeight(column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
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
        Dim columns As New List(Of GridColumn) From {
            colSaveDate, G_visit_fatra, colFatoraID, colSickName, G_visit_type, colEiadaName, colDocName, G_com_name,
            G_total, G_alkhasm, G_alsafy, G_total_almadfo, G_Albaqy, G_PayMethod_name, colSaveUserName
        }
        Dim payChannelColumn = GridView1.Columns.ColumnByName("G_PayMethod_channel")
        If payChannelColumn IsNot Nothing Then
            ' G_PayMethod_name sits at index 13, so the channel column goes to 14, just before
            ' colSaveUserName.
            columns.Insert(columns.IndexOf(G_PayMethod_name) + 1, payChannelColumn)
        End If
        Return columns.ToArray()
    End Function

    Private Function HiddenByDefaultColumns() As GridColumn()
        Return New GridColumn() {G_i, colQaidID, G_FatoraNote, G_note}
    End Function

End Class
