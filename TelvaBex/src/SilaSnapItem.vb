''' <summary>
''' Item record with its units and barcodes. The arrays start empty rather than Nothing, so loops
''' over them need no null check. Pricing scales SarJ and SarJJ by a unit's Factor.
''' </summary>
Public NotInheritable Class SilaSnapItem
    Public Id As Integer
    Public Code As String = String.Empty
    Public Name As String = String.Empty
    Public CategoryId As Integer
    Public CurrencyId As Integer
    Public ItemType As String = String.Empty
    Public HasSerial As Boolean
    Public HasExpiry As Boolean
    Public SaleStopped As Boolean
    Public MovementStopped As Boolean
    Public SarJ As Decimal?
    Public SarJJ As Decimal?
    Public Cost As Decimal?
    Public Units() As SilaSnapUnit = New SilaSnapUnit(-1) {}
    Public Barcodes() As SilaSnapBarcode = New SilaSnapBarcode(-1) {}
    Public KitchenPrinter As String = String.Empty
    Public BarPrinter As String = String.Empty
    Public CategoryPath As String = String.Empty
    Public DefaultBarcode As String = String.Empty

    ''' <summary>
    ''' True only when ItemType is exactly the string "1"; such items accept any price in pricing.
    ''' </summary>
    Public ReadOnly Property IsService As Boolean
        Get
            Return ItemType = "1"
        End Get
    End Property

    ''' <summary>
    ''' Linear search returning the first unit with the id, or Nothing when absent; pricing treats
    ''' Nothing as Unknown unit.
    ''' </summary>
    Public Function UnitById(unitId As Integer) As SilaSnapUnit
        For Each unit In Units
            If unit.UnitId = unitId Then Return unit
        Next
        Return Nothing
    End Function
End Class
