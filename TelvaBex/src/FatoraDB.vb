' Reads of an invoice's linked legacy expense vouchers for the invoice form.
Friend NotInheritable Class FatoraDB

    Private Sub New()
    End Sub

    ' Returns every legacy source row of the invoice; postedTotal sums the posted ones only, and
    ' stockAccount is the debit account of the first posted source (0 when none is posted).
    Friend Shared Function GetLinkedExpenseSources(invoice As Long, sheet As Long, connectionString As String,
                                                   ByRef stockAccount As Long, ByRef postedTotal As Decimal) As List(Of DataRow)
        Dim rows = VelratoInvoiceExpenseService.LoadLegacySources(connectionString, invoice, sheet).Rows.Cast(Of DataRow)().ToList()
        Dim posted = rows.Where(Function(row) CBool(row("IsPosted"))).ToList()
        postedTotal = posted.Sum(Function(row) Convert.ToDecimal(row("BaseAmount")))
        stockAccount = If(posted.Count > 0, Convert.ToInt64(posted(0)("SourceTreeID")), 0L)
        Return rows
    End Function

End Class
