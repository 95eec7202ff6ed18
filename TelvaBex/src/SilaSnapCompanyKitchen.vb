''' <summary>
''' Holds two sets of header texts, a note, a logo setting and Base64 logo text.
''' </summary>
Public NotInheritable Class SilaSnapCompany
    Public Title As String = String.Empty
    Public SubTitle As String = String.Empty
    Public Address As String = String.Empty
    Public Title2 As String = String.Empty
    Public SubTitle2 As String = String.Empty
    Public Address2 As String = String.Empty
    Public Note As String = String.Empty
    Public LogoSetting As Integer
    Public LogoBase64 As String = String.Empty
End Class

''' <summary>
''' Holds on and off switches for kitchen and receipt printing and ticket grouping.
''' </summary>
Public NotInheritable Class SilaSnapKitchen
    Public Enabled As Boolean
    Public GroupTickets As Boolean
    Public AllowKitchenPrint As Boolean
    Public AllowReceiptPrint As Boolean
End Class
