''' <summary>
''' Holds optional receipt values: credit account name, reminder, local amount, invoice links and
''' driver reservation ids. DeferLinks clears only the invoice id, the expense invoice id and the
''' link list, and keeps the invoice sheet and driver values.
''' </summary>
Public Class SilaReceiptReplayFields

    Public Property CreditAccountName As String
    Public Property ReminderDate As Date?
    Public Property ReminderTime As TimeSpan?
    Public Property ReminderNote As String
    Public Property LocalAmount As Decimal?
    Public Property InvoiceSheetId As Long
    Public Property InvoiceId As Long
    Public Property ExpenseInvoiceId As Long
    Public Property InvoiceLinks As List(Of KeyValuePair(Of Long, Long))
    Public Property DriverId As Long
    Public Property DriverReservationSheetId As Long
    Public Property DriverReservationId As Long

    Public Sub DeferLinks()
        InvoiceId = 0
        ExpenseInvoiceId = 0
        InvoiceLinks = Nothing
    End Sub

End Class
