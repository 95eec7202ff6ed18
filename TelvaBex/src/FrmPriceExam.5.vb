Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Partial Public Class FrmPriceExam
    Inherits DevExpress.XtraEditors.XtraForm

    ' Per row: the price text shown after the last raise, and the price it was raised from.
    Private _rowBasePrices As New Dictionary(Of DataRow, Tuple(Of String, Decimal))

    Private Sub txt_khedma_nisba_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_khedma_nisba.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Clamp before the loop so the rate applied stays within 0–100.
            If OBJ.ToDec(txt_khedma_nisba.Text, Nothing) > 100 Then txt_khedma_nisba.Text = "100"
            If OBJ.ToDec(txt_khedma_nisba.Text, Nothing) < 0 Then txt_khedma_nisba.Text = "0"

            For i = 0 To GridView1.RowCount - 1
                Dim shownText = GridView1.GetRowCellDisplayText(i, G_itm_sar_pay)
                Dim itm_sar_pay = OBJ.ToDec(shownText, Nothing)
                ' If the row still shows the price from the last raise, the rate is applied to
                ' the price it was raised from. Text after "%" is dropped: "10%" on 200 gives
                ' 200 + 200*10/100 = 220.
                Dim prev As Tuple(Of String, Decimal) = Nothing
                If _rowBasePrices.TryGetValue(GridView1.GetDataRow(i), prev) AndAlso prev.Item1 = shownText Then itm_sar_pay = prev.Item2
                GridView1.SetRowCellValue(i, G_itm_sar_pay, itm_sar_pay + (itm_sar_pay * OBJ.ToDec(txt_khedma_nisba.Text.Split("%"c)(0), Nothing)) / 100)
                _rowBasePrices(GridView1.GetDataRow(i)) = Tuple.Create(GridView1.GetRowCellDisplayText(i, G_itm_sar_pay), CDec(itm_sar_pay))
            Next
        End If
    End Sub
    Private Sub BtnBack_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' F10 and F11 both save. Handlers receive Nothing for sender and args.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
        End If
    End Sub
End Class
