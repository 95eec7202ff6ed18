''' <summary>
''' Carries one offline price lookup result: a status, price, reason text, price type, rate and
''' several flags.
''' </summary>
Public NotInheritable Class VelratoOfflinePrice
    Public Status As SilaOfflinePriceStatus
    Public Price As Decimal
    Public Reason As String = String.Empty
    Public PriceType As Integer
    Public AcceptsAnyPrice As Boolean
    Public Hidden As Boolean
    Public Rate As Decimal
    Public ScreenRule As Boolean
End Class
