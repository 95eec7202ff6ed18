''' <summary>
''' Carries a QR code string inside a success-and-message response envelope.
''' </summary>
Public Class MVWhatsAppQRCode
Public Property QRCode As String
End Class
Class MVWhatsAppQRCodeResponse

    Public Property Success As Boolean

    Public Property Data As MVWhatsAppQRCode

    Public Property Message As String

End Class
