''' <summary>
''' Holds a currency id, name and rate; DocumentRate rounds Rate to four places.
''' </summary>
Public NotInheritable Class SilaSnapCurrency
    Public Id As Integer
    Public Name As String = String.Empty
    Public Rate As Decimal
End Class
