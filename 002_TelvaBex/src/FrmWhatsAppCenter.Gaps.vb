Partial Public Class FrmWhatsAppCenter
    ''' <summary>Checks one number through the current runtime; closing the form cancels it.</summary>
    Private Function VerifyCurrentPhoneAsync(recipientE164 As String) As Task(Of SilaWhatsAppPhoneVerificationResult)
        Return _runtime.CheckWhatsAppPhoneAsync(recipientE164, _uiCancellation.Token)
    End Function
End Class
