' Holds a connection reply with a success flag, a message, and a status with QR code text.
Imports Newtonsoft.Json

Class MVWhatsAppConnectionResponse
    ''' <summary>
    ''' With no JsonProperty attributes, Newtonsoft.Json matches JSON names to property names,
    ''' ignoring case by default.
    ''' </summary>
    Public Property Success As Boolean
    Public Property Data As MVWhatsAppConnectionResult
    Public Property Message As String
End Class

Public Class MVWhatsAppConnectionResult
    Public Property Status As String
    Public Property QRCode As String
End Class
