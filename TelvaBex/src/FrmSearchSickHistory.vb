' Lets the user pick a row from a grid: a double-click, or Enter in the grid, copies the focused
' row's visit type and FatoraID into FatType and FatNo and closes the form. Escape resets both to
' "" and 0 before closing, which marks that nothing was chosen.
Imports TelvaBex.FrmVelratoErrorDetails
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Public Class FrmSearchSickHistory
    ''' <summary>
    ''' The defaults "" and 0 mean no row was picked, and Escape restores them.
    ''' </summary>
    Public Property FatType As String = ""
    Public Property FatNo As Long = 0
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' A row with no FatoraID is ignored, so the form stays open.
            If GridView1.GetFocusedRowCellValue("FatoraID") = Nothing Then Exit Sub
            Me.FatType = GridView1.GetFocusedRowCellValue(G_visit_type)
            Me.FatNo = GridView1.GetFocusedRowCellValue(colFatoraID)
            Me.Close()
        Catch ex As Exception
            ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSearchSickHistory.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' A call with e set to Nothing acts like Enter.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ' An empty grid exits before any cell is read.
            If GridView1.RowCount = 0 Then Exit Sub
            If GridView1.GetFocusedRowCellValue(colFatoraID) = Nothing Then Exit Sub
            Me.FatType = GridView1.GetFocusedRowCellValue(G_visit_type)
            Me.FatNo = GridView1.GetFocusedRowCellValue(colFatoraID)
            Me.Close()
        End If
    End Sub

    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Up or Down pressed anywhere on the form moves focus into the grid.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            Me.FatType = ""
            Me.FatNo = 0
            Me.Close()
        End If
    End Sub

End Class
