' Builds a per-doctor report with one row for each date, shift and clinic where the doctor's
' service invoices appear, plus each row's net ledger balance. Load attaches the grid column plan,
' then the filter shell, then the cost-center filter, and finally resets the form through
' BtnNew_Click, which runs the first search. btn_Search_Click builds two parallel WHERE fragments
' from the same filters, because the outer grouping query and the per-row balance query use
' swapped table aliases. MyDt holds the grid data between searches and resets.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Runtime.InteropServices.WindowsRuntime
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSplashScreen
Partial Public Class FrmDoctorMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Built once and cached in _columnPlan, so later calls reuse the same plan and its callbacks
    ''' for column order, old-layout defaults and print widths.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion,
                AddressOf HospitalColumnOrder, AddressOf HospitalDefaultsForOldLayout,
                Nothing, AddressOf HospitalPrintWeight)
        End If
        Return _columnPlan
    End Function

    ''' <summary>
    ''' Hides the hidden-by-default columns, then shows the ordered columns; the two lists share no
    ''' column, so the order of the loops does not matter.
    ''' </summary>
    Private Sub HospitalDefaultsForOldLayout()
        For Each column In HiddenByDefaultColumns()
            column.Visible = False
        Next

        For Each column In HospitalColumnOrder()
            column.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Print width weight by field name, for example 150 for SaveDate's neighbours like DocName,
    ''' 100 for SaveDate and 85 for any field not listed.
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

    Private Function HospitalColumnOrder() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {colSaveDate, G_DayName, G_visit_fatra, colEiadaName, G__doc_name, G_alsafy}
    End Function

    Private Function HiddenByDefaultColumns() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {G_IDNumber}
    End Function


    ''' <summary>
    ''' The column plan is attached before the shell binds the grid, and BtnNew_Click runs last so
    ''' its reset and search see the finished layout and filters.
    ''' </summary>
    Private Sub FrmDoctorMelsavel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ColumnPlan()
        EnsureReportShell()
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        BtnNew_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Also called from ProcessCmdKey, which can run before Load, so the shell is created lazily
    ''' and only once.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, Me.ReportFilterRoot, Me.ReportDrawerRoot,
                Me.ReportAdvancedSummary, Me.ReportFilterDrawer, Me.BtnReportFilters, Me.BtnPinReportFilters,
                Me.ReportDrawerLayout, Me.ReportFilterLayout, Me.btn_Search, Me.PanelControl1,
                Nothing, Nothing, Nothing, TransactionDescriptions())
            _shell.CommitOnBind(Me.GridControl1)
        End If
    End Sub
    ''' <summary>
    ''' Each description is non-empty only when exactly one checkbox is checked; with both checked,
    ''' both return an empty string.
    ''' </summary>
    Private Function TransactionDescriptions() As Dictionary(Of BaseEdit, Func(Of String))
        Return New Dictionary(Of BaseEdit, Func(Of String))() From {
            {ch_private, Function() If(ch_private.Checked AndAlso Not ch_company.Checked, "نوع المعاملة: خاص", "")},
            {ch_company, Function() If(ch_company.Checked AndAlso Not ch_private.Checked, "نوع المعاملة: شركة", "")}
        }
    End Function
    ''' <summary>
    ''' The shell gets the first chance at command keys, and the base handling runs only if the
    ''' shell declines.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message,
                                               keyData As Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, Me.ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub btn_Search_Click(sender As Object, e As EventArgs) Handles btn_Search.Click
        ' With no doctor number there is nothing to report, so the search stops before the wait
        ' form is shown.
        If (OBJ.ToDec(DocNo.Text, Nothing) = 0) Then Exit Sub

        SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
        Dim where As String = ""
        Dim where0 As String = ""

        ' where targets the outer query (a = TblFatoraHaraka, b = TblKhedma) and where0 targets
        ' the balance query, where the aliases are swapped, so each filter is written twice with
        ' opposite aliases.
        If (OBJ.ToDec(EiadaNo.Text, Nothing) <> 0) Then
            where &= " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing)
            where0 &= " AND b.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing)
        End If

        If (OBJ.ToDec(DocNo.Text, Nothing) <> 0) Then
            where &= " AND a.DocNo =" & OBJ.ToDec(DocNo.Text, Nothing)
            where0 &= " AND b.DocNo =" & OBJ.ToDec(DocNo.Text, Nothing)
        End If

        If (CmbAlfatra.SelectedIndex > 0) Then
            where &= " AND b.VisitFatra=N'" & CmbAlfatra.Text.Trim & "'"
            where0 &= " AND a.VisitFatra=N'" & CmbAlfatra.Text.Trim & "'"
        End If

        ' Index 0 means all methods; otherwise the stored code is the index minus one, so index 2
        ' filters PayMethod=1.
        If (CmbPayMethod.SelectedIndex > 0) Then
            where &= " AND b.PayMethod=" & CmbPayMethod.SelectedIndex - 1
            where0 &= " AND a.PayMethod=" & CmbPayMethod.SelectedIndex - 1
        End If


        ' No checkbox checked is treated as both checked, and the boxes are ticked to match.
        If (ch_private.Checked = False And ch_company.Checked = False) Then
            ch_private.Checked = True
            ch_company.Checked = True
        End If
        If (ch_private.Checked = True And ch_company.Checked = True) Then
            where &= " AND (b.ChPrivate=1 OR b.ChCompany=1)"
            where0 &= " AND (a.ChPrivate=1 OR a.ChCompany=1)"
        ElseIf (ch_private.Checked = True) Then
            where &= " AND (b.ChPrivate=1 AND b.ChCompany=0)"
            where0 &= " AND (a.ChPrivate=1 AND a.ChCompany=0)"
        ElseIf (ch_company.Checked = True) Then
            where &= " AND (b.ChPrivate=0 AND b.ChCompany=1)"
            where0 &= " AND (a.ChPrivate=0 AND a.ChCompany=1)"
        End If

        ' The date range goes only into the outer query; each balance query is already pinned to
        ' its row's single SaveDate.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            where &= " AND b.SaveDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If

        If OBJ.ToDec(TreeCostID.Text, Nothing) <> 0 Then
            where &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing)
            where0 &= " AND b.TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing)
        End If

        ' Grouping by date, shift, clinic and doctor gives one row per combination; IDNumber,
        ' DayName and Alsafy are placeholders filled in the loop below. The CASE ranks four shift
        ' names 1 to 4; any other name yields NULL, which SQL Server sorts first within a date.
        Dim sql As String = "SELECT IDNumber=0, b.SaveDate, DayName='', a.DocNo, Alsafy='', c.EiadaName, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) AS DocName, b.VisitFatra" _
            & " FROM TblFatoraHaraka a JOIN TblKhedma b ON a.FatoraID=b.FatoraID JOIN TblEiada c ON a.EiadaNo =c.EiadaNo" _
            & " WHERE a.HospitalInfo=N'fat_khedma' " + where + " AND b.Del<>1 AND (a.HideRow=0 OR a.HideRow IS NULL) GROUP BY b.SaveDate, b.VisitFatra, c.EiadaName, a.DocNo ORDER BY SaveDate ASC, CASE WHEN VisitFatra=N'صباحية' THEN 1  WHEN VisitFatra=N'مسائية' THEN 2  WHEN VisitFatra=N'ليلية' THEN 3  WHEN VisitFatra=N'مناوبة' THEN 4 END ASC"

        MyDt = OBJ.GetDataTable(sql)
        Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture

        For i = 0 To MyDt.Rows.Count - 1
            If IsDBNull(MyDt.Rows(i)("DocName")) Then
                MyDt.Rows(i)("DocName") = "بدون"
            End If
            ' Formatting and reparsing drops the time part, and the day name comes from the
            ' current culture's calendar.
            Dim d As DayOfWeek = ci.Calendar.GetDayOfWeek(CDate(Format(CDate(MyDt.Rows(i)("SaveDate")), "yyyy-MM-dd")))
            Dim dayName As String = ci.DateTimeFormat.GetDayName(d)
            MyDt.Rows(i)("DayName") = dayName

            Dim v_fatra As String = MyDt.Rows(i)("VisitFatra").ToString
            Dim dat As Date = CDate(MyDt.Rows(i)("SaveDate").ToString)
            ' The ledger account comes from the doctor in the DocNo box, which matches every row
            ' because the outer query filters on that DocNo.
            Dim tree_id As String = "(SELECT TOP(1) TreeID FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(DocNo.Text, Nothing) & ")"

            Dim qaidIds As String = "SELECT a.QaidID" _
                & " FROM TblKhedma a JOIN TblFatoraHaraka b ON a.FatoraID=b.FatoraID" _
                & " WHERE a.VisitFatra=N'" & v_fatra & "' AND a.SaveDate ='" & Format(dat, "yyyy-MM-dd") & "'  " + where0 & " AND a.Del<>1" _
                & " AND b.EiadaNo IN (SELECT EiadaNo FROM TblEiada WHERE EiadaName=@EiadaName)" _
                & " AND (b.HideRow=0 OR b.HideRow IS NULL)"

            ' Sums da minus ma over the row's ledger entries, takes the absolute value and formats
            ' it to three decimals; with no matching entries SUM is NULL and the cell becomes an
            ' empty string.
            Dim sq As String = "SELECT FORMAT(ABS(SUM(da-ma)),'n3') AS Alsafy" _
            & " FROM TblQaid WHERE TreeID=" & tree_id & " AND Del<>1 AND QaidID IN (" & qaidIds & ")"

            ' The row's clinic name is passed as a parameter.
            Using con As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString), cmd As New SqlClient.SqlCommand(sq, con)
                ' A new connection is opened for each grid row, so one search issues one balance
                ' query per row.
                cmd.Parameters.AddWithValue("@EiadaName", MyDt.Rows(i)("EiadaName").ToString)
                con.Open()
                MyDt.Rows(i)("Alsafy") = Convert.ToString(cmd.ExecuteScalar())
            End Using
        Next

        GridControl1.DataSource = MyDt
        GridView1.BestFitColumns()

        SplashScreenManager.CloseDefaultWaitForm()
        BtnPrint.Select()
    End Sub

    ''' <summary>
    ''' Resets the filters to today and to all shifts, pay methods and transaction types, then runs
    ''' a search before the user's cost-center rules are applied.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date

        If Not IsNothing(MyDt) Then MyDt.Clear()
        CmbAlfatra.SelectedIndex = 0
        CmbPayMethod.SelectedIndex = 0
        ch_private.Checked = True
        ch_company.Checked = True
        btn_Search_Click(Nothing, Nothing)

        If User <> 0 Then
            ' Users without the ChangeTreeCost right get a read-only cost center, and a non-zero
            ' assigned TreeCostID is filled in.
            If UserDr.Item("ChangeTreeCost") = 0 Then TreeCostID.ReadOnly = True
            If Not IsDBNull(UserDr.Item("TreeCostID")) Then If OBJ.ToDec(UserDr.Item("TreeCostID"), Nothing) <> 0 Then TreeCostID.Text = OBJ.ToDec(UserDr.Item("TreeCostID"), Nothing)
        End If
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
        EiadaTypeName.Select()
    End Sub

End Class
