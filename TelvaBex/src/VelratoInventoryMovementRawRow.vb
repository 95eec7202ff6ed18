''' <summary>
''' Holds one inventory movement line as plain settable properties. Raw incoming and outgoing
''' quantities are kept beside the base quantity, together with the sale price, line value and cost
''' figures. The constructor gives every property a neutral starting value.
''' </summary>
Public Class VelratoInventoryMovementRawRow
    Public Property MovementDate As DateTime
    Public Property SortDocumentDate As DateTime
    Public Property DocumentId As Long
    Public Property DocumentReference As String
    Public Property CanonicalDocumentType As Integer
    Public Property DocumentTypeName As String
    Public Property AccountName As String
    Public Property StoreName As String
    Public Property ItemNumber As Integer
    Public Property ItemName As String
    Public Property QuantityBase As Decimal
    Public Property IncomingQtyRaw As Decimal
    Public Property OutgoingQtyRaw As Decimal
    Public Property UnitPrice As Decimal
    Public Property LineValue As Decimal
    Public Property CostPrice As Decimal
    Public Property CostValue As Decimal
    Public Property LineIndexte As String
    Public Property IsProductionRow As Boolean
    Public Property LineId As Long

    ''' <summary>
    ''' Strings start empty rather than Nothing and dates start at DateTime.MinValue, so consumers
    ''' can detect unset fields without null checks.
    ''' </summary>
    Public Sub New()
        MovementDate = DateTime.MinValue
        SortDocumentDate = DateTime.MinValue
        DocumentId = 0L
        DocumentReference = ""
        CanonicalDocumentType = 0
        DocumentTypeName = ""
        AccountName = ""
        StoreName = ""
        ItemNumber = 0
        ItemName = ""
        QuantityBase = 0D
        IncomingQtyRaw = 0D
        OutgoingQtyRaw = 0D
        UnitPrice = 0D
        LineValue = 0D
        CostPrice = 0D
        CostValue = 0D
        LineIndexte = ""
        IsProductionRow = False
        LineId = 0L
    End Sub
End Class
