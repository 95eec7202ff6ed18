' Looks up earlier patient records in two ways: by phone digits or by employee number, each
' triggered by Enter. Each handler first resets the form, then builds a query for up to 50
' non-deleted TblSick rows joined to TblSickNo, newest SickNo first. ApplySickGridSqlAsync runs
' the query and binds the resulting table to the grid. The handlers then read GridView1.RowCount:
' a non-zero count warns the user how many cases exist and selects the first row, while zero moves
' focus to name entry.
Imports DevExpress.PivotGrid
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Twain64
Imports Twain64_Samples

Partial Public Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' RequestVersion 0 turns off the staleness check; both handlers here pass no token and no
    ''' version.
    ''' </summary>
    Private Async Function ApplySickGridSqlAsync(Sql As String, Optional Ct As Threading.CancellationToken = Nothing, Optional RequestVersion As Integer = 0) As Task
        Try
            Dim Dt As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(Sql, 30, Ct)
            ' Checked after the await because the form may have closed, or a newer search may have
            ' bumped SickSearchVersion, while the query ran; such results are dropped without
            ' touching the grid.
            If Ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse (RequestVersion <> 0 AndAlso RequestVersion <> SickSearchVersion) Then Exit Function
            ' The Finally ends both update scopes even if binding throws, so the grid is never
            ' left frozen.
            GridControl1.BeginUpdate()
            GridView1.BeginDataUpdate()
            Try
                GridControl1.DataSource = Dt
            Finally
                GridView1.EndDataUpdate()
                GridControl1.EndUpdate()
            End Try
        Catch OpEx As OperationCanceledException
        Catch Ex As Exception
            ' The same guard keeps errors from abandoned or superseded requests from reaching the
            ' user.
            If Ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse (RequestVersion <> 0 AndAlso RequestVersion <> SickSearchVersion) Then Exit Function
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", Ex, "FrmSick.ApplySickGridSqlAsync", Me, Ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Function

    Private Async Sub mobile_search_KeyDown(sender As Object, e As KeyEventArgs) Handles mobile_search.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                Dim num, SNo As String
                ' Validation uses the stripped digits, so "(092) 123-4567" becomes "0921234567",
                ' and the lookup below matches those same digits.
                num = mobile_search.Text.Trim.Replace("(", "") : num = num.Replace(")", "") : num = num.Replace("-", "") : num = num.Trim.Replace(" ", "") : SNo = num
                ' SickName.Tag holds "CLEAR" only while BtnNew_Click resets the form.
                SickName.Tag = "CLEAR" : BtnNew_Click(Nothing, Nothing) : SickName.Tag = ""
                Dim iptStr As Boolean
                ' Only numbers beginning 091 through 095 are accepted.
                iptStr = num.StartsWith("091") OrElse num.StartsWith("092") OrElse num.StartsWith("093") OrElse num.StartsWith("094") OrElse num.StartsWith("095")
                ' Example: "0921234567" has 10 digits and the prefix 092, so it passes;
                ' "0211234567" fails the prefix test. Val returns 0 for all-zero text or text with
                ' no leading digits.
                If num.Trim = "" OrElse Val(num) = 0 OrElse num.Length < 10 OrElse Not iptStr = True Then
                    XtraMessageBox.Show("الرجــاء التـأكـد مـن إدخال رقـم الهـاتــف بشكل صحيح", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    mobile_search.Select() : mobile_search.SelectAll()
                    Exit Sub
                End If
                ' Doubling single quotes keeps the value inside the N'' string literal.
                Dim Sql As String = "SELECT TOP(50) a.SickNo,a.SickName,a.Mobile,a.BirthDate,a.SickPlace,a.SaveDate FROM TblSick a JOIN TblSickNo b ON a.SickNo=b.SickNo WHERE a.Mobile=N'" & SNo.Replace("'", "''") & "' AND a.Del<>1 ORDER BY a.SickNo DESC"
                Await ApplySickGridSqlAsync(Sql)
                ' RowCount reflects the rows just loaded, because the loader applies its results
                ' unless the form became unavailable or the query failed.
                If GridView1.RowCount > 0 Then
                    XtraMessageBox.Show("رقـم الهـاتــف هـذا مسـجل لـعدد [ " & GridView1.RowCount & " ] حالة/ حالات مسبقـاً, يرجى التـأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    GridControl1.Select()
                    GridView1.SelectRow(0)
                Else
                    Grp_name.Enabled = True
                    name_1.Select()
                    name_1.SelectAll()
                End If : Grp_name.Enabled = True : Mobile.Text = SNo
            End If
        Catch Ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", Ex, "FrmSick.mobile_search_KeyDown", Me, Ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Async Sub EmpID_KeyDown(sender As Object, e As KeyEventArgs) Handles EmpID.KeyDown
        ' A Nothing argument skips the key check, so code can run the lookup directly.
        If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Exit Sub
        Try
            Dim EmpI As Object = TelvaBexModule.OBJ.ToDec(EmpID.Text, Nothing)
            SickName.Tag = "CLEAR" : BtnNew_Click(Nothing, Nothing) : SickName.Tag = ""
            ' A zero or unconvertible number still resets the form, but no query runs.
            If TelvaBexModule.OBJ.ToDec(EmpI, Nothing) = 0 Then Exit Sub
            Dim Sql As Object = "SELECT TOP(50) a.SickNo,a.SickName,a.Mobile,a.BirthDate,a.SickPlace,a.SaveDate FROM TblSick a JOIN TblSickNo b ON a.SickNo=b.SickNo WHERE a.EmpID=" & EmpI & " AND a.Del<>1 ORDER BY a.SickNo DESC"
            Await ApplySickGridSqlAsync(Sql)
            If GridView1.RowCount > 0 Then
                XtraMessageBox.Show("الرقـم الوظيفي هـذا مسـجل لـعدد [ " & GridView1.RowCount & " ] حالة/ حالات مسبقـاً, يرجى التـأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                GridControl1.Select() : GridView1.SelectRow(0)
            Else
                name_1.Select() : name_1.SelectAll()
            End If : SickName.Select() : SickName.SelectAll() : BtnSave.Enabled = False
        Catch Ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", Ex, "FrmSick.EmpID_KeyDown", Me, Ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
