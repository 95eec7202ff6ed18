''' <summary>
''' Administrative preview of a QR reconnection performed before the admin
''' confirms it. Exposes how many other devices hold a binding of the same
''' WhatsApp account and how many queued orders would follow it, so the device
''' never applies a silent reconnection.
''' </summary>
Public NotInheritable Class VelratoWhatsAppSessionLinkPreview
    Public Property SessionId As String
    Public Property Name As String
    Public Property PhoneNumber As String
    Public Property Status As SilaWhatsAppSessionStatus
    Public Property CurrentSessionId As String
    Public Property CurrentPhoneNumber As String
    Public Property ReplacesOtherSession As Boolean
    ''' <summary>
    ''' Shown to the admin before confirming. Zero means no other device holds a binding of the same
    ''' account.
    ''' </summary>
    Public Property OtherDevicesBound As Integer
    Public Property QueuedToMove As Integer
End Class

''' <summary>
''' Reports the outcome after a link is applied, unlike the preview, which is taken before
''' confirmation.
''' </summary>
Public NotInheritable Class VelratoWhatsAppSessionLinkResult
    Public Property SessionId As String
    Public Property Status As SilaWhatsAppSessionStatus
    Public Property PhoneNumber As String
    Public Property MovedMessages As Integer
End Class
