' Plain data classes for picking manufacturing demand. SilaManufacturingDemandSource describes a
' source document line and the quantity left on it after returns, coverage and reservations.
' SilaManufacturingDemandReturn describes a return line. It holds candidate sources and maps that
' allocate its quantity back to source lines. SilaManufacturingDemandRow groups the sources for
' one item and reports the requested base quantity and a readiness status.
Option Strict On
Option Explicit On
Option Infer Off

Imports System

Public NotInheritable Class SilaManufacturingDemandSource
    Public Property MovementID As Long
    Public Property DocumentType As Long
    Public Property FatoraID As Long
    Public Property ItemID As Long
    Public Property ItemName As String
    Public Property StoreID As Long
    Public Property StoreName As String
    Public Property DocumentDate As Date
    Public Property UnitID As Long
    Public Property UnitName As String
    Public Property UnitFactor As Decimal
    Public Property BaseQuantity As Decimal
    Public Property ReturnQuantity As Decimal
    Public Property CoveredQuantity As Decimal
    Public Property ReservedQuantity As Decimal
    Public Property Selected As Boolean
    Public Property SheetName As String = ""

    Public ReadOnly Property ReadableDescription As String
        Get
            ' When SheetName is blank, the label falls back to the word "دفتر" followed by the
            ' DocumentType number. The date uses the invariant yyyy-MM-dd format.
            Dim sheet As String = If(String.IsNullOrWhiteSpace(SheetName), "دفتر " & DocumentType.ToString(Globalization.CultureInfo.InvariantCulture), SheetName)
            Return "فاتورة " & FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & " — " & sheet & " — " & DocumentDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " — " & ItemName & " — " & BaseQuantity.ToString("n3", Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property Available As Decimal
        Get
            ' The remaining quantity is clamped at zero. For example, Base 10 minus Return 2,
            ' Covered 5 and Reserved 4 gives -1, which is reported as 0.
            Return Math.Max(0D, BaseQuantity - ReturnQuantity - CoveredQuantity - ReservedQuantity)
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            ' The quantity here is formatted with three decimals in the current culture, because
            ' no culture is passed to ToString.
            Return DocumentType.ToString(Globalization.CultureInfo.InvariantCulture) & "/" & FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & " ـ سطر " & MovementID.ToString(Globalization.CultureInfo.InvariantCulture) & " ـ " & ItemName & " ـ " & StoreName & " ـ " & BaseQuantity.ToString("n3")
        End Get
    End Property
End Class

''' <summary>
''' Each map allocates Quantity from one return line, identified by type, invoice and movement, to
''' one source line identified the same way.
''' </summary>
Public NotInheritable Class SilaManufacturingDemandReturnMap
    Public Property ReturnDocumentType As Long
    Public Property ReturnFatoraID As Long
    Public Property ReturnMovementID As Long
    Public Property SourceDocumentType As Long
    Public Property SourceFatoraID As Long
    Public Property SourceMovementID As Long
    Public Property Quantity As Decimal
End Class

Public NotInheritable Class SilaManufacturingDemandReturn
    Public Property MovementID As Long
    Public Property DocumentType As Long
    Public Property FatoraID As Long
    Public Property ItemID As Long
    Public Property ItemName As String
    Public Property DocumentDate As Date
    Public Property BaseQuantity As Decimal
    Public Property LinkedSourceSheet As Long
    Public Property LinkedSourceInvoice As Long
    ''' <summary>
    ''' Candidates and Maps start as empty lists, so Unresolved can sum Maps without a null check.
    ''' </summary>
    Public Property Candidates As List(Of SilaManufacturingDemandSource) = New List(Of SilaManufacturingDemandSource)()
    Public Property Maps As List(Of SilaManufacturingDemandReturnMap) = New List(Of SilaManufacturingDemandReturnMap)()
    Public Property AlreadyResolved As Boolean
    Public Property SheetName As String = ""

    Public ReadOnly Property ReadableDescription As String
        Get
            Dim sheet As String = If(String.IsNullOrWhiteSpace(SheetName), "دفتر " & DocumentType.ToString(Globalization.CultureInfo.InvariantCulture), SheetName)
            Return "مردود " & FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & " — " & sheet & " — " & DocumentDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " — " & ItemName & " — " & BaseQuantity.ToString("n3", Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property Unresolved As Decimal
        Get
            ' The mapped quantities are subtracted from BaseQuantity and the result is rounded to
            ' 3 decimals. For example, Base 5 with maps of 2 and 1.5 gives 1.5. With no maps the
            ' result is BaseQuantity. The value goes negative if the maps exceed the base
            ' quantity.
            Return Decimal.Round(BaseQuantity - Maps.Sum(Function(m As SilaManufacturingDemandReturnMap) m.Quantity), 3, MidpointRounding.AwayFromZero)
        End Get
    End Property
End Class

Public NotInheritable Class SilaManufacturingDemandRow
    ''' <summary>
    ''' New rows are included by default. UnitFactor starts at 1, so RequestedBaseQuantity equals
    ''' Quantity until a factor is set.
    ''' </summary>
    Public Property Include As Boolean = True
    Public Property ItemID As Long
    Public Property ItemName As String
    Public Property SourceStoreID As Long
    Public Property SourceStoreName As String
    Public Property UnitID As Long
    Public Property UnitName As String
    Public Property UnitFactor As Decimal = 1D
    Public Property Quantity As Decimal
    Public Property StoreID As Long
    Public Property OverheadPercent As Decimal
    Public Property GrossQuantity As Decimal
    Public Property ReturnQuantity As Decimal
    Public Property CoveredQuantity As Decimal
    Public Property ReservedQuantity As Decimal
    Public Property AvailableBaseQuantity As Decimal
    Public Property HasRecipe As Boolean
    Public Property Sources As List(Of SilaManufacturingDemandSource) = New List(Of SilaManufacturingDemandSource)()

    Public ReadOnly Property RequestedBaseQuantity As Decimal
        Get
            ' Converts the entered quantity to base units. For example, 2.5 × 12 = 30.000, and
            ' 1.0005 rounds away from zero to 1.001.
            Return Decimal.Round(Quantity * UnitFactor, 3, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            ' The checks run in order, so a missing recipe is reported even when quantity is
            ' available. Zero or negative availability comes next, and only then is the row marked
            ' ready.
            If Not HasRecipe Then Return "لا يوجد قالب تصنيع محفوظ؛ استبعد الصنف أو أكمل القالب أولاً"
            If AvailableBaseQuantity <= 0D Then Return "لا توجد كمية متاحة للإنتاج"
            Return "جاهز للمسودة"
        End Get
    End Property
End Class
