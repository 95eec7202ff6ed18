''' <summary>
''' Data holders for matching purchase invoices against orders. Each variance ties one invoice line
''' to one order line and item, and records the ordered, invoiced and received figures with the
''' difference, its percentage and the tolerance applied. A match result gathers these variances
''' under one outcome. NeedsAcceptance is worked out on each read: it is true as soon as any
''' variance falls outside tolerance, and false when the list is empty. Figures on a variance line
''' can be null, so one side may be left out.
''' </summary>
Public NotInheritable Class VelratoPurchaseVariance
    Public Property InvoiceDocType As Long
    Public Property InvoiceFatoraID As Long
    Public Property InvoiceLineID As Long
    Public Property OrderDocType As Long
    Public Property OrderFatoraID As Long
    Public Property OrderLineID As Long
    Public Property ItemID As Long
    Public Property ItemName As String = String.Empty

    Public Property Kind As VelratoPurchaseVarianceKind
    Public Property OrderedPrice As Decimal
    Public Property InvoicedPrice As Decimal
    Public Property OrderedQty As Decimal
    Public Property InvoicedQty As Decimal
    Public Property ReceivedQty As Decimal
    Public Property Difference As Decimal
    Public Property DifferencePercent As Decimal
    Public Property TolerancePercent As Decimal
    Public Property WithinTolerance As Boolean
End Class

Public NotInheritable Class VelratoPurchaseMatchResult
    Public Property Outcome As VelratoPurchaseMatchOutcome
    Public Property TolerancePercent As Decimal
    ''' <summary>
    ''' The list is created with the result and cannot be replaced. Callers add variances to it in
    ''' place.
    ''' </summary>
    Public ReadOnly Property Variances As List(Of VelratoPurchaseVariance) = New List(Of VelratoPurchaseVariance)()
    Public Property Recorded As Integer
    Public Property Message As String = String.Empty

    Public ReadOnly Property NeedsAcceptance As Boolean
        Get
            Return Variances.Any(Function(item) Not item.WithinTolerance)
        End Get
    End Property
End Class

Public NotInheritable Class VelratoPurchaseLineOverride
    Public Property BasePrice As Decimal
    Public Property BaseQty As Decimal
End Class

Public NotInheritable Class VelratoPurchaseVarianceLine
    Public Property InvoiceLineID As Long
    Public Property ItemName As String = String.Empty
    Public Property OrderPrice As Decimal?
    Public Property InvoicePrice As Decimal?
    Public Property PriceDifferencePercent As Decimal?
    Public Property OrderedQty As Decimal?
    Public Property ReceivedQty As Decimal?
    Public Property InvoicedQty As Decimal?
    Public Property QtyDifferencePercent As Decimal?
    Public Property PriceAboveTolerance As Boolean
    Public Property QtyAboveTolerance As Boolean
End Class
