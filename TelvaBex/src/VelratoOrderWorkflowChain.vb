''' <summary>أنواع دفاتر دورة الأوامر والأزواج المسموح بربطها بين المستندات.</summary>
Public NotInheritable Class VelratoOrderWorkflowChain
    ''' <summary>
    ''' The values are the DocumentType codes stored on books in TblSheet. The settings class writes
    ''' the literals 18, 17 and 16 directly into its SQL, so changing a constant here does not
    ''' change those queries.
    ''' </summary>
    Public Const PurchaseRequestType As Integer = 13
    Public Const PurchaseOrderType As Integer = 18
    Public Const ReceiptType As Integer = 16
    Public Const PurchaseInvoiceType As Integer = 2
    Public Const PurchaseReturnType As Integer = 4
    Public Const SalesQuoteType As Integer = 5
    Public Const SalesOrderType As Integer = 17
    Public Const IssueType As Integer = 15
    Public Const SalesInvoiceType As Integer = 1
    Public Const SalesReturnType As Integer = 3
    Public Const RfqType As Integer = 26

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only these two types can be the source of a Fulfil or Bill link in IsValidPair.
    ''' </summary>
    Public Shared Function IsOrderType(bookType As Integer) As Boolean
        Return bookType = PurchaseOrderType OrElse bookType = SalesOrderType
    End Function

    ''' <summary>
    ''' These are the documents an order can be opened from. OrderTypeFor maps each of them to its
    ''' order type.
    ''' </summary>
    Public Shared Function IsPredecessorType(bookType As Integer) As Boolean
        Return bookType = PurchaseRequestType OrElse bookType = RfqType OrElse
            bookType = SalesQuoteType
    End Function

    Public Shared Function IsReturnType(bookType As Integer) As Boolean
        Return bookType = SalesReturnType OrElse bookType = PurchaseReturnType
    End Function

    ''' <summary>+1 للفواتير والإذون، و−1 للمرتجعات.</summary>
    Public Shared Function Sign(targetBookType As Integer) As Integer
        ' For example, SalesReturnType (3) gives -1. Every other value gives +1, including 0 and
        ' unknown types.
        Return If(IsReturnType(targetBookType), -1, 1)
    End Function

    ''' <summary>
    ''' Types not listed here return False, including 0 and unknown codes. SalesQuoteType,
    ''' SalesOrderType, IssueType, SalesInvoiceType and SalesReturnType also return False.
    ''' </summary>
    Public Shared Function IsPurchaseSide(bookType As Integer) As Boolean
        Select Case bookType
            Case PurchaseRequestType, PurchaseOrderType, ReceiptType, PurchaseInvoiceType, PurchaseReturnType, RfqType
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns 0 for any source that is not an order type. IsValidPair checks IsOrderType first so
    ''' that this 0 is never matched against a target of 0.
    ''' </summary>
    Public Shared Function FulfilTargetType(orderBookType As Integer) As Integer
        If orderBookType = PurchaseOrderType Then Return ReceiptType
        If orderBookType = SalesOrderType Then Return IssueType
        Return 0
    End Function

    Public Shared Function BillTargetType(orderBookType As Integer) As Integer
        If orderBookType = PurchaseOrderType Then Return PurchaseInvoiceType
        If orderBookType = SalesOrderType Then Return SalesInvoiceType
        Return 0
    End Function

    Public Shared Function ReturnTargetType(orderBookType As Integer) As Integer
        If orderBookType = PurchaseOrderType Then Return PurchaseReturnType
        If orderBookType = SalesOrderType Then Return SalesReturnType
        Return 0
    End Function

    ''' <summary>
    ''' Both purchase predecessors, PurchaseRequestType (13) and RfqType (26), lead to
    ''' PurchaseOrderType (18). Any other type gives 0.
    ''' </summary>
    Public Shared Function OrderTypeFor(predecessorBookType As Integer) As Integer
        If predecessorBookType = PurchaseRequestType OrElse
            predecessorBookType = RfqType Then Return PurchaseOrderType
        If predecessorBookType = SalesQuoteType Then Return SalesOrderType
        Return 0
    End Function

    ''' <summary>
    ''' For a PurchaseOrderType (18) source, Fulfil accepts targets 16 or 4, and Bill accepts
    ''' targets 2 or 4. The return type is valid under both kinds. A target of 2 under Fulfil
    ''' returns False.
    ''' </summary>
    Public Shared Function IsValidPair(sourceBookType As Integer,
                                       targetBookType As Integer,
                                       kind As SilaDocumentLinkKind) As Boolean
        Select Case kind
            Case SilaDocumentLinkKind.Fulfil
                ' The order-type guard must come first. Without it, a non-order source paired with
                ' a target of 0 would pass, because the target helpers return 0 for such sources.
                Return IsOrderType(sourceBookType) AndAlso
                    (targetBookType = FulfilTargetType(sourceBookType) OrElse
                     targetBookType = ReturnTargetType(sourceBookType))
            Case SilaDocumentLinkKind.Bill
                Return IsOrderType(sourceBookType) AndAlso
                    (targetBookType = BillTargetType(sourceBookType) OrElse
                     targetBookType = ReturnTargetType(sourceBookType))
            Case SilaDocumentLinkKind.OrderFromRequest
                ' The IsPredecessorType guard plays the same role here, since OrderTypeFor returns
                ' 0 for other sources.
                Return IsPredecessorType(sourceBookType) AndAlso
                    targetBookType = OrderTypeFor(sourceBookType)
            Case SilaDocumentLinkKind.Produce
                ' Produce is the only pair that crosses sides: a sales order linked to a
                ' purchase-side receipt.
                Return sourceBookType = SalesOrderType AndAlso targetBookType = ReceiptType
        End Select
        ' Any kind not handled by the Select falls through to here, so unknown link kinds are
        ' never valid.
        Return False
    End Function
End Class
