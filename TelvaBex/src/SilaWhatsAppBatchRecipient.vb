''' <summary>
''' Immutable batch-send recipient: the number as returned by VelratoWhatsAppE164.Normalize, plus an
''' optional consent account id.
''' </summary>
Friend NotInheritable Class SilaWhatsAppBatchRecipient
    Private ReadOnly _recipientE164 As String
    Private ReadOnly _consentAccountId As Long

    Friend Sub New(ByVal recipient As String, ByVal consentAccountId As Long)
        _recipientE164 = VelratoWhatsAppE164.Normalize(recipient)
        _consentAccountId = consentAccountId
    End Sub

    Friend Sub New(ByVal recipient As String)
        _recipientE164 = VelratoWhatsAppE164.Normalize(recipient)
        ' Zero marks a recipient created without a consent account id.
        _consentAccountId = 0L
    End Sub

    Friend ReadOnly Property RecipientE164 As String
        Get
            Return _recipientE164
        End Get
    End Property

    Friend ReadOnly Property ConsentAccountId As Long
        Get
            Return _consentAccountId
        End Get
    End Property
End Class
