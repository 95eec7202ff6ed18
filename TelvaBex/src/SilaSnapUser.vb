''' <summary>
''' User record. Pricing returns a hidden Unknown when CanSeePrice is False. In sale pricing, a
''' nonzero UserSarType selects type UserSarType minus one when the book has no locked type.
''' </summary>
Public NotInheritable Class SilaSnapUser
    Public UserNo As Long
    Public Name As String = String.Empty
    Public GroupNo As Long
    Public StoreId As Integer
    Public CashBoxId As Long
    Public CardBoxId As Long
    Public TreeCostId As Integer
    Public IsShiftEmployee As Boolean
    Public UserSarType As Integer
    Public MaxDiscountPercent As Decimal
    Public CanChangePrice As Boolean
    Public CanSeePrice As Boolean
    Public CanSeeCost As Boolean
    Public ShowSarPay As Boolean
End Class
