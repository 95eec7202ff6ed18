''' <summary>
''' Holds a worker start outcome: running flag, diagnostic code and UserMessageArabic text.
''' </summary>
Friend NotInheritable Class SilaWhatsAppApplicationWorkerStartResult
    Friend Property IsRunning As Boolean
    Friend Property DiagnosticCode As String
    Friend Property UserMessageArabic As String
End Class
