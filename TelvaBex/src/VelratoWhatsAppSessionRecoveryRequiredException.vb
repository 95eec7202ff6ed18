''' <summary>
''' Safe recovery-required marker. It never carries cached/current/candidate key text.
''' </summary>
Public NotInheritable Class VelratoWhatsAppSessionRecoveryRequiredException
    Inherits InvalidOperationException

    Public Sub New()
        ' Fixed code and no arguments, so the message never holds key text.
        MyBase.New("WA_SESSION_KEY_RECOVERY_REQUIRED")
    End Sub
End Class
