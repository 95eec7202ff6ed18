''' <summary>
''' Result of creating the center runtime, with diagnostic code, UserMessageArabic text and a
''' partner-credential flag.
''' </summary>
Public NotInheritable Class SilaWhatsAppRuntimeCreateResult
    Public Property Runtime As SilaWhatsAppCenterRuntime

    Public Property DiagnosticCode As String

    Public Property UserMessageArabic As String

    Public Property PartnerCredentialConfigured As Boolean

    ''' <summary>
    ''' Success depends only on Runtime being set, not on DiagnosticCode.
    ''' </summary>
    Public ReadOnly Property Succeeded As Boolean
        Get
            Return Runtime IsNot Nothing
        End Get
    End Property
End Class
