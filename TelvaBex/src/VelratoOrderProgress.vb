''' <summary>
''' Per-line progress quantities for an Order -> Delivery -> Invoice -> Return chain.
'''
''' All quantities carry the SAME unit (the order line unit) so they can be compared
''' and summed directly.
''' </summary>
Public NotInheritable Class VelratoOrderLineProgress
    Public Property OrderDocType As Long
    Public Property OrderFatoraID As Long
    Public Property LineID As Long
    Public Property ItemID As Long

    Public Property ItemName As String = String.Empty
    Public Property UnitID As Long
    ''' <summary>Factor to convert a base-quantity into the ORDER line unit (base / factor = inLineUnit).</summary>
    Public Property UnitFactor As Decimal = 1D

    ' === Fulfilment side (goods out) ===
    ''' <summary>Ordered quantity (order unit).</summary>
    Public Property Ordered As Decimal
    ''' <summary>Delivered on posted documents.</summary>
    Public Property FulfilledPosted As Decimal
    ''' <summary>Delivered on pending documents.</summary>
    Public Property FulfilledPending As Decimal

    ' === Billing side ===
    ''' <summary>Invoiced on posted documents.</summary>
    Public Property BilledPosted As Decimal
    ''' <summary>Invoiced on pending documents.</summary>
    Public Property BilledPending As Decimal

    ' === Downstream demand ===
    ''' <summary>Quantity already promised on follow-on documents.</summary>
    Public Property OrderedDownstream As Decimal

    ' === Production metadata ===
    ''' <summary>Quantity produced on posted production documents.</summary>
    Public Property ProducedPosted As Decimal
    ''' <summary>Quantity produced on pending production documents.</summary>
    Public Property ProducedPending As Decimal
    Public Property UnderProcessAll As Decimal
    Public Property ItemType As Integer
    Public Property ProductionCapped As Boolean

    Public Property Sar As Decimal
    Public Property CurrSar As Decimal
    Public Property StoreID As Long
    Public Property TreeCostID As Long
    Public Property ExpectedDate As Date?

    ' --- Derived ---
    Public ReadOnly Property FulfilledAll As Decimal
        Get
            Return FulfilledPosted + FulfilledPending
        End Get
    End Property

    Public ReadOnly Property BilledAll As Decimal
        Get
            Return BilledPosted + BilledPending
        End Get
    End Property

    Public ReadOnly Property ProducedAll As Decimal
        Get
            Return ProducedPosted + ProducedPending
        End Get
    End Property

    ''' <summary>Goods never yet shipped, after reserving what pending documents already claimed.</summary>
    Public ReadOnly Property RemainingToFulfil As Decimal
        Get
            ' Over-delivery clamps to 0 rather than going negative.
            Dim remaining = Math.Max(0D, Ordered - FulfilledAll)
            ' Worked example of the production cap: with Ordered 10, FulfilledAll 3 and
            ' ProducedPosted 5, the result is Min(7, 2) = 2. Pending production never counts
            ' toward what can ship.
            If ProductionCapped Then
                ' Downstream pull-through must respect what has actually been produced.
                remaining = Math.Min(remaining, Math.Max(0D, ProducedPosted - FulfilledAll))
            End If
            Return remaining
        End Get
    End Property

    ''' <summary>Quantity still to produce (ProductionCapped only).</summary>
    Public ReadOnly Property RemainingToProduce As Decimal
        Get
            ' Only capped lines with ItemType 3 report anything to produce; every other line
            ' returns 0.
            If Not ProductionCapped OrElse ItemType <> 3 Then Return 0D
            ' Pending production and UnderProcessAll both count as covering demand, so they are
            ' not planned twice.
            Return Math.Max(0D, Ordered - ProducedAll - UnderProcessAll)
        End Get
    End Property

    ''' <summary>Quantity not yet promised on any downstream document.</summary>
    Public ReadOnly Property RemainingToOrder As Decimal
        Get
            ' Over-promising downstream clamps to 0.
            Return Math.Max(0D, Ordered - OrderedDownstream)
        End Get
    End Property

    ''' <summary>Quantity still to bill, under the selected billing policy.</summary>
    Public Function RemainingToBill(policy As VelratoOrderBillingPolicy, Optional basis As SilaOrderBillBasis = SilaOrderBillBasis.Auto) As Decimal
        ' EffectiveBasis resolves Auto against the policy before the basis is compared.
        If SilaOrderFulfilmentService.EffectiveBasis(policy, basis) = SilaOrderBillBasis.Ordered Then
            Return Math.Max(0D, Ordered - BilledAll)
        End If
        ' Here only posted deliveries are billable, while BilledAll also subtracts pending
        ' invoices. Delivered 6, billed 4 posted plus 1 pending leaves 1.
        Return Math.Max(0D, FulfilledPosted - BilledAll)
    End Function

    ''' <summary>Converts a base-quantity to this line's unit (base / factor).</summary>
    Public Function InLineUnit(baseQuantity As Decimal) As Decimal
        ' A zero or negative factor would divide by zero or flip the sign, so the base quantity
        ' passes through unchanged.
        If UnitFactor <= 0D Then Return baseQuantity
        ' Rounded to 3 decimals. For example, 25 base at factor 12 gives 2.083.
        Return Math.Round(baseQuantity / UnitFactor, 3)
    End Function
End Class

''' <summary>
''' Leftover fulfilment for a single item, expressed both in base units and in the order unit.
''' </summary>
Public NotInheritable Class VelratoOrderRemainingLine
    Public Property Line As VelratoOrderLineProgress
    Public Property RemainingBase As Decimal
    Public Property RemainingInLineUnit As Decimal
End Class

''' <summary>Per-order header summary of fulfilment, billing and quantity progress.</summary>
Public NotInheritable Class VelratoOrderProgressSummary
    Public Property OrderDocType As Long
    Public Property OrderFatoraID As Long
    Public Property BookType As Integer
    ''' <summary>
    ''' Starts as an empty list, so lines can be added without a null check.
    ''' </summary>
    Public Property Lines As List(Of VelratoOrderLineProgress) = New List(Of VelratoOrderLineProgress)()

    Public Property FulfilState As SilaOrderProgressState
    Public Property BillState As SilaOrderProgressState
    Public Property Ordered As Decimal
    Public Property Fulfilled As Decimal
    Public Property Billed As Decimal
End Class
