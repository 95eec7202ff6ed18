' Lets the user pick a price-exam record and hands it back through the PriceExamNo and
' PriceExamName properties before the form closes. When Group_1 is visible, the user first chooses
' a ComTamenName group and then a company, which loads that company's price rows into the grid.
' Otherwise the grid shows only rows with no company. A double-click or Enter on a row stores its
' values and closes the form. Escape closes it with 0 and an empty name, so the caller should read
' the properties only after the form has closed.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.DXErrorProvider
Public Class FrmSearchPrice
    Public Property Frm_load As Long = 0
    Public Property PriceExamNo As Long = 0
    Public Property PriceExamName As String = ""
    ''' <summary>
    ''' Bound to Shown, not Load, so the lists fill after the form is on screen.
    ''' </summary>
    Private Sub FrmSearchPrice_Load(sender As Object, e As EventArgs) Handles Me.Shown
        If Group_1.Visible = True Then
            OBJ.FillDxList(com_tamen_name, "SELECT DISTINCT ComTamenName FROM TblCompany WHERE ISNULL(Del,0)<>1", "ComTamenName")
        Else
            OBJ.FillDataGrid(GridControl1, "SELECT * FROM TblPriceExamNo WHERE ISNULL(Del,0)<>1 AND ComNo IS NULL", False)
        End If
    End Sub

    Private Sub com_tamen_name_SelectedIndexChanged(sender As Object, e As EventArgs) Handles com_tamen_name.SelectedIndexChanged
        ' Clears the old company choice before the list is refilled, so ComNo cannot point at a
        ' company from another group.
        ComName.SelectedIndex = -1
        ComNo.Text = ""
        If com_tamen_name.Text.Trim <> "" Then
            ' Quotes are doubled to keep the name a valid N'...' literal, and each item's Value1
            ' carries ComNo.
            OBJ.FillDxList(ComName, "SELECT * FROM TblCompany WHERE ISNULL(Del,0)<>1 AND ComTamenName=N'" & com_tamen_name.Text.Trim.Replace("'", "''") & "'", "ComName", "ComNo")
        Else
            ComName.Properties.Items.Clear()
        End If
    End Sub

    Private Sub com_name_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComName.SelectedIndexChanged
        Try
            ComNo.Text = ComName.SelectedItem.Value1
            ' Looks the group name up again from the chosen ComNo, keeping the upper list
            ' consistent with the company.
            com_tamen_name.Text = OBJ.GetValue("SELECT ComTamenName FROM TblCompany WHERE ComNo=" & OBJ.ToDec(ComNo.Text, Nothing) & " AND ISNULL(Del,0)<>1", "ComTamenName")
            OBJ.FillDataGrid(GridControl1, "SELECT * FROM TblPriceExamNo WHERE ISNULL(Del,0)<>1 AND ComNo=" & OBJ.ToDec(ComNo.Text, Nothing) & "", False)

        Catch ex As Exception
            ' A failure here, such as having no selected item, leaves the grid empty rather than
            ' showing stale rows.
            GridControl1.DataSource = Nothing
        End Try
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            If IsNothing(GridView1.GetFocusedRowCellValue(G_price_exam_no)) Then Exit Sub
            PriceExamNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_price_exam_no), Nothing)
            PriceExamName = GridView1.GetFocusedRowCellDisplayText(G_price_exam_name)
            Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSearchPrice.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")

        End Try
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' Passing Nothing for e behaves like pressing Enter.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If GridView1.RowCount = 0 Then Exit Sub
            If IsNothing(GridView1.GetFocusedRowCellValue(G_price_exam_no)) Then Exit Sub
            PriceExamNo = OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_price_exam_no), Nothing)
            PriceExamName = GridView1.GetFocusedRowCellValue(G_price_exam_name)
            Me.Close()
        End If
    End Sub
    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Resetting here lets the caller treat 0 as "nothing chosen".
            PriceExamNo = 0
            PriceExamName = ""
            Me.Close()
        End If
    End Sub
End Class
