' What the invoice-from-order path reads about the order before creating its bill: the order's
' workflow book type, billing policy and whether it works through stock permits, and, for a
' stop-stock bill, the permit invoice book to use or the problem that stops the creation.
Public NotInheritable Class SilaOrderBillSources
    Public Property SourceDocType As Integer
    Public Property BillingPolicy As VelratoOrderBillingPolicy = VelratoOrderBillingPolicy.FromFulfilled
    Public Property LinkStopStockAccounting As Boolean
    Public Property Book As VelratoOrderTargetBook
    Public Property Problem As String = String.Empty
End Class
