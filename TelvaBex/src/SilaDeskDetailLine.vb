''' <summary>
''' One line of an offline document's details, already formatted for display; properties, so a
''' grid can bind to them.
''' </summary>
Public NotInheritable Class SilaDeskDetailLine
    Public Property Name As String = String.Empty
    Public Property UnitName As String = String.Empty
    Public Property Quantity As String = String.Empty
    Public Property Price As String = String.Empty
    Public Property Total As String = String.Empty
End Class
