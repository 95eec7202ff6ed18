''' <summary>
''' Immutable record of a barcoded slab's id, trimmed item barcode, length, width and sale value,
''' whose area multiplies both sides after MetersOf normalizes each one separately, so centimeter
''' and meter inputs still give square meters.
''' </summary>
Public NotInheritable Class VelratoHozmaPrintSlab
    ''' <summary>
    ''' barcodeSale is 0 when omitted; the dimensions are stored as given, so LengthMeters and
    ''' WidthMeters may still hold centimeters.
    ''' </summary>
    Public Sub New(barcodeId As Long, itemBarcode As String, lengthMeters As Decimal, widthMeters As Decimal, Optional barcodeSale As Integer = 0)
        _barcodeID = barcodeId
        ' Nothing becomes an empty barcode, and surrounding spaces are dropped.
        _itemBarcode = (If(itemBarcode, String.Empty)).Trim()
        _lengthMeters = lengthMeters
        _widthMeters = widthMeters
        _barcodeSale = barcodeSale
    End Sub

    Private ReadOnly _barcodeID As Long
    Private ReadOnly _itemBarcode As String
    Private ReadOnly _lengthMeters As Decimal
    Private ReadOnly _widthMeters As Decimal
    Private ReadOnly _barcodeSale As Integer

    Public ReadOnly Property BarcodeID As Long
        Get
            Return _barcodeID
        End Get
    End Property

    Public ReadOnly Property ItemBarcode As String
        Get
            Return _itemBarcode
        End Get
    End Property

    Public ReadOnly Property LengthMeters As Decimal
        Get
            Return _lengthMeters
        End Get
    End Property

    Public ReadOnly Property WidthMeters As Decimal
        Get
            Return _widthMeters
        End Get
    End Property

    Public ReadOnly Property BarcodeSale As Integer
        Get
            Return _barcodeSale
        End Get
    End Property

    ''' <summary>
    ''' Each side is normalized on its own, so 250 by 120 becomes 2.5 by 1.2; zero or negative sides
    ''' pass through unchanged and give a zero or negative area.
    ''' </summary>
    Public ReadOnly Property AreaSquareMeters As Decimal
        Get
            Return MetersOf(LengthMeters) * MetersOf(WidthMeters)
        End Get
    End Property

    Private Shared Function MetersOf(value As Decimal) As Decimal
        ' Values above 10 are read as centimeters; exactly 10 stays meters. Example: 250 by 1.2
        ' becomes 2.5 by 1.2, an area of 3.00 square meters.
        If value > 10D Then Return value / 100D
        Return value
    End Function
End Class
