''' <summary>
''' Groups charge lines with their legs, a cash cost id and a user number; the line list is created
''' once and cannot be replaced.
''' </summary>
Public NotInheritable Class SilaCurrencyEsalCharges

    Public ReadOnly Lines As New List(Of SilaCurrencyEsalChargeLine)()
    Public Property Legs As SilaCurrencyEsalChargeLegs
    Public Property CashCostId As Integer
    Public Property UserNo As Integer

End Class
