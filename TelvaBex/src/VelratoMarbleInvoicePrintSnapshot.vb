''' <summary>
''' Bundles four DataTables passed to the Friend constructor with a settable Profit value. Dispose
''' releases all four tables but not Profit, so the snapshot owns the tables and callers should not
''' use them after disposing it.
''' </summary>
Public NotInheritable Class VelratoMarbleInvoicePrintSnapshot
    Implements IDisposable
    Public ReadOnly Property Lines As DataTable
    Public ReadOnly Property Header As DataTable
    Public ReadOnly Property RecordData As DataTable
    Public ReadOnly Property JournalWitness As DataTable
    Public Property Profit As VelratoMarbleProfit

    Friend Sub New(linesValue As DataTable, headerValue As DataTable, recordValue As DataTable, witnessValue As DataTable)
        Lines = linesValue
        Header = headerValue
        RecordData = recordValue
        JournalWitness = witnessValue
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Lines.Dispose()
        Header.Dispose()
        RecordData.Dispose()
        JournalWitness.Dispose()
    End Sub
End Class
