''' <summary>
''' Property bag describing one unit of an item; UnitKmia starts at 1.
''' </summary>
Public NotInheritable Class SilaImportUnitInfo
    Public Property UnitID As Long
    Public Property ItemID As Long
    Public Property UnitName As String = ""
    Public Property UnitKmia As Decimal = 1D
    Public Property IsDefault As Boolean
End Class
