''' <summary>
''' Single UtcNow call returning a DateTime for time reads.
''' </summary>
Public Interface ISilaWhatsAppClock
    Function UtcNow() As System.DateTime
End Interface
