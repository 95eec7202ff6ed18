''' <summary>
''' Unit record. Factor scales base prices, and pricing rejects a Factor of zero or less.
''' </summary>
Public NotInheritable Class SilaSnapUnit
    Public UnitId As Integer
    Public Name As String = String.Empty
    Public Factor As Decimal
    Public IsDefault As Boolean
    Public UnitPrice As Decimal?
End Class
