''' <summary>
''' Totals and the discount column the receipt list's search calls after each bind. The sums read
''' the numeric __Number_ copies of the n3 text columns, over the rows the view shows.
''' </summary>
Partial Public Class FrmEsalHaraka

    Private Function VisibleRowsSum(fieldName As String) As Decimal
        Dim sum As Decimal = 0D
        For i As Integer = 0 To GridView1.RowCount - 1
            Dim value = GridView1.GetRowCellValue(i, fieldName)
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then sum += Convert.ToDecimal(value)
        Next
        Return sum
    End Function

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        Dim total As Decimal = VisibleRowsSum("__Number_EsalAlQema")
        Dim discount As Decimal = VisibleRowsSum("__Number_EsalAlkhasm")
        TotalTotal.Text = total.ToString("n3")
        TotalAlkhasm.Text = discount.ToString("n3")
        TotalAlsafy.Text = (total - discount).ToString("n3")
    End Sub

    ''' <summary>The discount column shows only when some loaded receipt carries a discount.</summary>
    Private Sub ApplyDiscountColumnRule()
        colEsalAlkhasm.Visible = VisibleRowsSum("__Number_EsalAlkhasm") <> 0D
    End Sub

    ''' <summary>Called on a new instance with the window of this report already open: that window searches again so it shows current records.</summary>
    Public Sub RefreshCurrentRecordOpen(openForm As Form)
        Dim target = TryCast(openForm, FrmEsalHaraka)
        If target Is Nothing OrElse target.IsDisposed Then Return
        target.BtnSearch.PerformClick()
    End Sub
End Class
