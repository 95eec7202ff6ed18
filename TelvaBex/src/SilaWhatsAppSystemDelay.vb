' Real delay implementation that waits with Task.Delay; the returned task ends as canceled if the
' token is signalled first.
Imports System.Threading.Tasks

Friend NotInheritable Class SilaWhatsAppSystemDelay
    Implements ISilaWhatsAppDelay

    Public Function DelayAsync(ByVal delay As TimeSpan, ByVal cancellationToken As Threading.CancellationToken) As Task Implements ISilaWhatsAppDelay.DelayAsync
        Return Task.Delay(delay, cancellationToken)
    End Function
End Class
