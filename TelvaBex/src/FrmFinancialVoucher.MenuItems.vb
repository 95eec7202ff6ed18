''' <summary>The line menu's print item and the category menu's manage item.</summary>
Partial Public Class FrmFinancialVoucher

    ''' <summary>Prints the voucher the way the print button does.</summary>
    Private Sub PrintVoucher()
        PrintClick(BtnPrint, EventArgs.Empty)
    End Sub

    ''' <summary>Opens the category definitions, then reads the categories again for the menu.</summary>
    Private Sub ManageCategories(sender As Object, e As EventArgs)
        Using dlg As New FrmAccountTxnCategories
            dlg.ShowDialog(Me)
        End Using
        Try
            _categories = SilaAccountTransactionService.LoadCategories(ConnectionString)
        Catch ex As Exception
            _categories = New DataTable()
        End Try
    End Sub

End Class
