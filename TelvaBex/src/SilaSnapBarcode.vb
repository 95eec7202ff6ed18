''' <summary>
''' Links a code string, empty by default, to a unit id.
''' </summary>
Public NotInheritable Class SilaSnapBarcode
    Public Code As String = String.Empty
    Public UnitId As Integer
End Class
