''' <summary>
''' Clock implementation that returns the current UTC time from Date.UtcNow.
''' </summary>
Friend NotInheritable Class SilaWhatsAppSystemClock
    Implements ISilaWhatsAppClock

    Public Function UtcNow() As Date Implements ISilaWhatsAppClock.UtcNow
        Return Date.UtcNow
    End Function
End Class
