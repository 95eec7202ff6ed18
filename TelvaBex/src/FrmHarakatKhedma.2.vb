' Lists service invoice line movements from a SQL query built from the filter controls, and shows
' them in a grid with a managed column layout and a report shell. On load, the form attaches the
' column plan and then builds the shell. It next applies the cost-center layout filter and calls
' BtnNew_Click. That handler resets every filter and finishes by running btn_Search_Click, so the
' grid is filled as soon as the form opens. The search appends one " AND ..." fragment per active
' filter to fixed conditions, binds the resulting DataTable to GridControl1, and keeps it in MyDt
' so a reset can clear it.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraSplashScreen
Partial Public Class FrmHarakatKhedma
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Created on first call and cached in _columnPlan, so Load and any later caller share one plan
    ''' with the column order, old-layout defaults and print weights below.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion,
            AddressOf HospitalColumnOrder, AddressOf HospitalDefaultsForOldLayout,
            Nothing, AddressOf HospitalPrintWeight)
        Return _columnPlan
    End Function
    ''' <summary>
    ''' Hides the default-hidden columns first, then shows the ordered ones, so a column in both
    ''' lists would end up visible.
    ''' </summary>
    Private Sub HospitalDefaultsForOldLayout()
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In HiddenByDefaultColumns() : column.Visible = False : Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In HospitalColumnOrder() : column.Visible = True : Next
    End Sub
    ''' <summary>
    ''' Gives a print width per field name; for example "SaveDate" gets 100 and any field not listed
    ''' gets 85.
    ''' </summary>
    Private Shared Function HospitalPrintWeight(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Select Case column.FieldName
            Case "SickName", "DocName", "ItemName", "ComName", "FatoraNote" : Return 150
            Case "EiadaName", "SaveUserName", "PayMethodName", "PayChannelName" : Return 110
            Case "SaveDate" : Return 100
            Case Else : Return 85
        End Select
    End Function
    ''' <summary>
    ''' G_IDNumber is absent from this order and is hidden by HiddenByDefaultColumns instead.
    ''' </summary>
    Private Function HospitalColumnOrder() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {
            colSaveDate,
            G_visit_fatra,
            colFatoraID,
            colSickName,
            colEiadaName,
            G__doc_name,
            G_com_name,
            colItemName,
            G_kmia,
            G_curr_sar,
            G_sum,
            colSaveUserName,
            G_FatoraNote
        }
    End Function
    Private Function HiddenByDefaultColumns() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {G_IDNumber}
    End Function
    ''' <summary>
    ''' The column plan must exist before the shell binds to the grid; BtnNew_Click runs last
    ''' because it triggers the first search.
    ''' </summary>
    Private Sub FrmHarakatKhedma_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ColumnPlan()
        EnsureReportShell()
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub EnsureReportShell()
        ' ProcessCmdKey also calls this method, so whichever runs first creates the single shell
        ' instance.
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout,
                                               btn_Search, PanelControl1, BtnReportMore, ReportCommandsMenu, AddressOf SyncReportCommands, TransactionDescriptions())
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub
    ''' <summary>
    ''' Each text appears only when exactly one box is checked; with both checked, each function
    ''' returns an empty string.
    ''' </summary>
    Private Function TransactionDescriptions() As Dictionary(Of DevExpress.XtraEditors.BaseEdit, Func(Of String))
        Return New Dictionary(Of DevExpress.XtraEditors.BaseEdit, Func(Of String)) From {
            {ch_private, Function() If(ch_private.Checked AndAlso Not ch_company.Checked, "نوع المعاملة: خاص", "")},
            {ch_company, Function() If(ch_company.Checked AndAlso Not ch_private.Checked, "نوع المعاملة: شركة", "")}
        }
    End Function
    ''' <summary>
    ''' Keeps the menu copies of the print commands enabled in step with the real buttons.
    ''' </summary>
    Private Sub SyncReportCommands()
        ReportActionBtnPrint_2.Enabled = BtnPrint_2.Enabled
        ReportActionbtn_costomiz_print.Enabled = btn_costomiz_print.Enabled
    End Sub
    Private Sub ReportCommand_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ReportActionBtnPrint_2.ItemClick, ReportActionbtn_costomiz_print.ItemClick
        ' Hidden or disabled menu items do nothing; the rest are dispatched by name to the same
        ' handlers as the buttons.
        If e.Item.Visibility = BarItemVisibility.Never OrElse Not e.Item.Enabled Then Exit Sub
        Select Case e.Item.Name

            Case "ReportActionBtnPrint_2"

                BtnPrint_2_Click(BtnPrint_2, EventArgs.Empty)

            Case "ReportActionbtn_costomiz_print"

                btn_costomiz_print_Click(btn_costomiz_print, EventArgs.Empty)

        End Select
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        ' The shell gets the key first; True from it stops normal key processing.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
    Private Sub btn_Search_Click(sender As Object, e As EventArgs) Handles btn_Search.Click
        Dim Mywhere, Myitem As String
        ' The wait form is closed in Finally, so a failing query still removes it.
        SplashScreenManager.ShowDefaultWaitForm()
        Try
        Mywhere = ""
        ' Numeric filters that convert to 0 add no condition, so 0 means "any".
        If OBJ.ToDec(SaveUserName.Tag) <> 0 Then
            Mywhere &= " AND b.SaveUser=" & OBJ.ToDec(SaveUserName.Tag) & " "
        End If

        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then Mywhere &= " AND a.EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then Mywhere &= " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        If OBJ.ToDec(DocNo.Text) <> 0 Then Mywhere &= " AND a.DocNo =" & OBJ.ToDec(DocNo.Text)
        If CmbAlfatra.SelectedIndex > 0 Then
            ' Single quotes are doubled so the text stays inside the N'...' literal.
            Mywhere = Mywhere & " AND b.VisitFatra=N'" & CmbAlfatra.Text.Trim.Replace("'", "''") & "'"
        End If

        ' Index 0 means all methods; other indexes map one lower, so index 2 becomes PayMethod=1.
        If CmbPayMethod.SelectedIndex > 0 Then
            Mywhere = Mywhere & " AND b.PayMethod=" & CmbPayMethod.SelectedIndex - 1
        End If
        ' Neither box checked is treated as both, and the boxes are ticked on screen to show it.
        If ch_private.Checked = False And ch_company.Checked = False Then
            ch_private.Checked = True
            ch_company.Checked = True
        End If

        ' Both boxes match rows with either flag set; a single box requires its own flag to be 1
        ' and the other to be 0.
        If ch_private.Checked = True And ch_company.Checked = True Then
            Mywhere = Mywhere & " AND (b.ChPrivate=1 OR b.ChCompany=1)"
        ElseIf ch_private.Checked = True Then
            Mywhere = Mywhere & " AND (b.ChPrivate=1 AND b.ChCompany=0)"
        ElseIf ch_company.Checked = True Then
            Mywhere = Mywhere & " AND (b.ChPrivate=0 AND b.ChCompany=1)"
        End If

        If OBJ.ToDec(ItemID.Text) <> 0 Then Mywhere &= " AND (a.ItemID=" & OBJ.ToDec(ItemID.Text) & ")"
        ' Any invoice-number bound clears both dates, which skips the date condition; from 100
        ' with to 0 gives only FatoraID>=100.
        If OBJ.ToDec(from_fat.Text) <> 0 And OBJ.ToDec(to_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
            Mywhere &= " AND a.FatoraID>=" & OBJ.ToDec(from_fat.Text) & " AND a.FatoraID<=" & OBJ.ToDec(to_fat.Text)
        ElseIf OBJ.ToDec(from_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
            Mywhere &= " AND a.FatoraID>=" & OBJ.ToDec(from_fat.Text)
        ElseIf OBJ.ToDec(to_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing : ToDate.EditValue = Nothing
            Mywhere &= " AND a.FatoraID<=" & OBJ.ToDec(to_fat.Text)
        End If
        ' Both dates are required; if only one is set, no date condition is added.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            Mywhere &= " AND b.SaveDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then Mywhere &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)

        If OBJ.ToDec(SickNo.Text) <> 0 Then Mywhere &= " AND e.SickNo =" & OBJ.ToDec(SickNo.Text)

        If FatoraNote.Text.Trim <> "" Then
            Mywhere = Mywhere & " AND b.FatoraNote=N'" & FatoraNote.Text.Trim.Replace("'", "''") & "'"
        End If
        ' The shift condition targets alias b, which is TblKhedma in the FROM clause below.
        Mywhere &= VelratoHospitalShiftGuard.BuildShiftFilter(CmbShift, "b")

        Dim Str1 As String = "SELECT a.IDNumber, b.SaveDate, b.Alkhasm, a.FatoraID, c.EiadaName, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) AS DocName, (SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=b.ComNo) AS ComName, b.VisitFatra, a.ItemName, e.SickName, " &
                             "FORMAT(a.Kmia, '0.000') AS Kmia, FORMAT(a.CurrSar, 'n3') AS CurrSar, FORMAT(a.Sum, 'n3') AS Sum, (SELECT TOP(1) UserName FROM TblUser WHERE UserNo=b.SaveUser) AS SaveUserName, b.FatoraNote, a.HospitalInfo "
        Dim Str2 As String = "FROM TblFatoraHaraka a JOIN TblKhedma b ON a.FatoraID=b.FatoraID JOIN TblEiada c ON a.EiadaNo =c.EiadaNo JOIN TblSick e ON b.SickNo =e.SickNo "
        ' Every fragment in Mywhere starts with " AND", so it can follow the fixed HospitalInfo
        ' condition directly.
        Dim Str3 As String = "WHERE a.HospitalInfo=N'fat_khedma' " & Mywhere & " AND VisitType<>N'حجز مبدئي' AND (a.HideRow=0 OR a.HideRow IS NULL) "
        Myitem = Str1 & Str2 & Str3 & "ORDER BY b.FatoraID DESC"
        MyDt = OBJ.GetDataTable(Myitem)
        ' Rows with no matching doctor or company get placeholder text instead of an empty cell.
        For i As Integer = 0 To MyDt.Rows.Count - 1
            If IsDBNull(MyDt.Rows(i).Item("DocName")) Then
                MyDt.Rows(i).Item("DocName") = "بدون"
            End If
            If IsDBNull(MyDt.Rows(i).Item("ComName")) Then
                MyDt.Rows(i).Item("ComName") = "-"
            End If
        Next
        GridControl1.DataSource = MyDt
        GridView1.BestFitColumns()
        Finally
            SplashScreenManager.CloseDefaultWaitForm()
        End Try
        ' Runs after the wait form closes, sending focus to the print button.
        BtnPrint.Select()
    End Sub


    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date

        ' Presets the logged-in user as the user filter; the search reads the user number from
        ' SaveUserName.Tag.
        If User <> 0 Then
            SaveUserName.Tag = User
            SaveUserName.Text = OBJ.GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & User, "UserName")
        End If

        If Not IsNothing(MyDt) Then MyDt.Clear()
        CmbAlfatra.SelectedIndex = 0
        CmbPayMethod.SelectedIndex = 0
        ch_private.Checked = True : ch_company.Checked = True

        If User <> 0 Then
            ' Users whose ChangeTreeCost is 0 cannot edit the cost center; a non-zero user default
            ' is filled in.
            If UserDr("ChangeTreeCost") = 0 Then TreeCostID.ReadOnly = True
            If Not IsDBNull(UserDr("TreeCostID")) Then
                If OBJ.ToDec(UserDr("TreeCostID")) <> 0 Then
                    TreeCostID.Text = OBJ.ToDec(UserDr("TreeCostID"))
                End If
            End If
        End If
        ' Runs after the user's default cost center is set.
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
        OBJ.FillDxList(FatoraNote, "SELECT DISTINCT FatoraNote FROM TblKhedma WHERE FatoraNote <> '' AND FatoraNote IS NOT NULL", "FatoraNote")
        VelratoHospitalShiftGuard.FillShiftFilterCombo(CmbShift, "TblKhedma")
        ' Dates default to today, so the search that ends a reset lists today's rows only.
        btn_Search_Click(Nothing, Nothing)
        SaveUserName.Select()
    End Sub

End Class
