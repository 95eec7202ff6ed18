''' <summary>Whether a recipient's number was checked for a WhatsApp account.</summary>
Public Enum SilaWhatsAppPhoneVerificationState
    NotRequested
    Unverified
    OnWhatsApp
    NotOnWhatsApp
End Enum
