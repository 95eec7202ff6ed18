''' <summary>
''' Account record. Pricing reads HasGroup, GroupPriceType and GroupMarkupText to pick a customer's
''' price type and percentage markup, and a negative GroupPriceType falls back to a default. Text
''' fields start empty.
''' </summary>
Public NotInheritable Class SilaSnapAccount
    Public Id As Long
    Public Number As String = String.Empty
    Public Name As String = String.Empty
    Public Mobile As String = String.Empty
    Public CurrencyId As Integer
    Public KindMask As Integer
    Public ParentId As Long
    Public Path As String = String.Empty
    Public GroupId As Long
    Public HasGroup As Boolean
    Public GroupPriceType As Integer
    Public GroupMarkupText As String = String.Empty
    Public CreditLimit As Decimal
    Public Balance As Decimal
End Class
