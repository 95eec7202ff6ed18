' Lists the non-deleted TblAlamalyat records saved in a date range, newest first, each with its
' sick name, and returns the picked record number through AmalyaNo when the form closes. Loading
' sets both dates to today and fills the grid, and changing either date refills it. Double-click
' or Enter stores the focused row's number and closes; Escape closes with zero.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Public Class FrmSearchAmalya
    Public Property AmalyaNo As Long
    Public Sub Fill_GridView()
        Dim dt As New DataTable
        Dim strStatement As String
        Dim whereCondation_1 As String
        whereCondation_1 = "FROM TblAlamalyat a " &
                           " WHERE a.Del<>1 " &
                           "AND SaveDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(To_Date.EditValue, "yyyy-MM-dd") & "' "

        ' The subquery takes the first non-deleted TblSick name whose SickNo matches, so a record
        ' with no match gets a NULL SickName.
        strStatement = "SELECT *, (SELECT TOP(1) SickName FROM TblSick WHERE SickNo=a.SickNo AND ISNULL(Del,0)<>1) AS SickName " & whereCondation_1
        strStatement += "ORDER BY a.AmalyaNo DESC"

        dt = OBJ.GetDataTable(strStatement)
        GridControl1.DataSource = dt
        ' Each refill clears any earlier pick, so a caller sees 0 unless a row was chosen
        ' afterwards.
        AmalyaNo = 0
    End Sub
    Private Sub FrmSearchAmalya_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FromDate.EditValue = Now.Date
        To_Date.EditValue = Now.Date
        Fill_GridView()
    End Sub
    Private Sub from_date_EditValueChanged(sender As Object, e As EventArgs) Handles FromDate.EditValueChanged, To_Date.EditValueChanged
        ' Skips the refill while either date is empty.
        If FromDate.EditValue = Nothing Or To_Date.EditValue = Nothing Then Exit Sub
        Fill_GridView()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            If GridView1.GetFocusedRowCellValue(G_amalya_no) = Nothing Then Exit Sub
            AmalyaNo = CLng(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_amalya_no), Nothing))
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSearchAmalya.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ' RowCount compared with Nothing means zero, so Enter on an empty grid does nothing.
            If Not GridView1.RowCount = Nothing Then
                If GridView1.GetFocusedRowCellValue(G_amalya_no) = Nothing Then Exit Sub
                AmalyaNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_amalya_no), Nothing)
                Me.Close()
            End If
        End If
    End Sub
    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ' Moves focus to the grid so the arrow keys browse rows from anywhere on the form.
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            AmalyaNo = 0
            Me.Close()
        End If
    End Sub
End Class
