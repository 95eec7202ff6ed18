' The batched writes that the invoice screens hand to a worker data access on a pool thread.
Friend Module ModPerformance

    ' Inserts the invoice lines in one transaction; "" means every line was saved, otherwise the
    ' failure text and none was.
    Friend Function AddInvoiceLineRowsBatch(worker As SilaDataAccess, rows As String(), invoice As Long, sheet As Long) As String
        Return worker.InsertInvoiceLineRows(rows, invoice, sheet)
    End Function
End Module
