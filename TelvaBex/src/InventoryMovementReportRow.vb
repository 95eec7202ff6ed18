''' <summary>
''' A plain data holder for one line of an inventory movement report: the document and item it
''' refers to, incoming and outgoing quantities, a running balance, and price and cost values. A
''' Boolean flag marks opening-balance rows. Every property starts at a non-null default (empty
''' string, zero or DateTime.MinValue), so fields never set read as empty values rather than
''' Nothing.
''' </summary>
Public Class InventoryMovementReportRow
    Public Property IsOpeningBalanceRow As Boolean = False
    Public Property MovementDate As DateTime = DateTime.MinValue
    Public Property DocumentId As Long = 0
    Public Property ItemNumber As Integer = 0
    Public Property ItemName As String = ""
    Public Property DocumentType As String = ""
    Public Property DocumentReference As String = ""
    Public Property AccountName As String = ""
    Public Property StoreName As String = ""
    Public Property IncomingQuantity As Decimal = 0D
    Public Property OutgoingQuantity As Decimal = 0D
    Public Property RunningBalance As Decimal = 0D
    Public Property UnitPrice As Decimal = 0D
    Public Property LineValue As Decimal = 0D
    Public Property CostPrice As Decimal = 0D
    Public Property CostValue As Decimal = 0D
    Public Property Note As String = ""
End Class
