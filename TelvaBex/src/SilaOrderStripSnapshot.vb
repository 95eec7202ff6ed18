Option Strict On

''' <summary>
''' An order or quotation, viewed through the STRIP: its links (how much was
''' fulfilled / billed / produced) and what they mean for tracking.
''' </summary>
Public NotInheritable Class SilaOrderStripSnapshot

    ''' <summary>Is the STRIP active for this order/quotation?</summary>
    Public Property Active As Boolean

    ''' <summary>Which side of the link the order is.</summary>
    Public Property Role As VelratoOrderStripRole

    ''' <summary>The order's or quotation's sheet.</summary>
    Public Property SheetID As Long

    ''' <summary>The order's FatoraID.</summary>
    Public Property FatoraID As Long

    ''' <summary>FatoraCheck.BookType.</summary>
    Public Property BookType As Integer

    ''' <summary>Resolved billing rule.</summary>
    Public Property BillingPolicy As VelratoOrderBillingPolicy = VelratoOrderBillingPolicy.FromFulfilled

    ''' <summary>Days the delivery date may lag.</summary>
    Public Property DocumentWait As Integer

    ''' <summary>Is there any link at all?</summary>
    Public Property Exists As Boolean

    ''' <summary>Is the order still a live demand?</summary>
    Public Property OrderState As SilaOrderState

    ''' <summary>Fulfilment side of tracking.</summary>
    Public Property FulfilState As SilaOrderProgressState

    ''' <summary>Billing side of tracking.</summary>
    Public Property BillState As SilaOrderProgressState

    ''' <summary>Ordered minus received, floored at zero.</summary>
    Public Property RemainingToFulfil As Decimal

    ''' <summary>Qty − fulfilled qty, floored at zero.</summary>
    Public Property RemainingToBillReceived As Decimal

    ''' <summary>Qty − billed qty, floored at zero.</summary>
    Public Property RemainingToBillOrdered As Decimal

    ''' <summary>
    ''' How much can still be placed on an order: the unserved part the
    ''' document is still short.
    ''' </summary>
    Public Property RemainingToOrder As Decimal

    ''' <summary>Header NetAmount.</summary>
    Public Property NetAmount As Decimal

    ''' <summary>Approval amount for orders.</summary>
    Public Property ApprovalLimit As Decimal

    ''' <summary>Suppliers chosen in sent RFQs.</summary>
    Public Property RfqSupplierCount As Integer

    ''' <summary>Is the WorkOrders feature switched on?</summary>
    Public Property WorkOrdersActive As Boolean

    ''' <summary>Does the order have real product lines to produce?</summary>
    Public Property HasProductLines As Boolean

    Public Property RemainingToProduce As Decimal
    Public Property NeedsPricing As Boolean

    ''' <summary>
    ''' These lists are created with the snapshot and are never Nothing. Callers add to them;
    ''' they cannot replace them.
    ''' </summary>
    Public ReadOnly Property FulfilDocuments As New List(Of SilaLinkedDocument)
    Public ReadOnly Property BillDocuments As New List(Of SilaLinkedDocument)
    Public ReadOnly Property OrderDocuments As New List(Of SilaLinkedDocument)
    Public ReadOnly Property SourceDocuments As New List(Of SilaLinkedDocument)
    Public ReadOnly Property ProduceDocuments As New List(Of SilaLinkedDocument)

    ''' <summary>Each line's progress, keyed by the line's LineID.</summary>
    Public ReadOnly Property LineProgress As New Dictionary(Of Long, SilaOrderStripLineProgress)

    '------------------------------------------------------------------------
    'The snapshot of an order whose STRIP is not active.
    '------------------------------------------------------------------------
    Public Shared Function Inactive() As SilaOrderStripSnapshot
        ' Every member keeps its default: Active and Exists are False, BillingPolicy is
        ' FromFulfilled, all amounts and counts are zero, and the document lists and
        ' LineProgress are empty.
        Return New SilaOrderStripSnapshot
    End Function

    '------------------------------------------------------------------------
    'What the billing policy still allows.
    '------------------------------------------------------------------------
    Public ReadOnly Property RemainingToBill As Decimal
        Get
            ' Under Both, the larger of the two remainders is returned. For example, 2 left
            ' against received and 6 left against ordered gives 6.
            Select Case BillingPolicy
                Case VelratoOrderBillingPolicy.FromOrdered
                    Return RemainingToBillOrdered

                Case VelratoOrderBillingPolicy.Both
                    Return Math.Max(RemainingToBillReceived, RemainingToBillOrdered)

                ' Covers FromFulfilled and any other policy value, so an unrecognised policy
                ' bills against received quantities.
                Case Else
                    Return RemainingToBillReceived
            End Select
        End Get
    End Property

End Class
