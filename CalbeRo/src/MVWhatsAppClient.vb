''' <summary>
''' Entry point of the library: one HTTP client, authorised by the personal access token, shared
''' by the session and messaging calls.
''' </summary>
Public Class MVWhatsAppClient
    Public Sub New(personalAccessToken As String)
        Dim wasenderClient As New MVWasenderClient(personalAccessToken)
        Sessions = New MVWhatsAppSessions(wasenderClient)
        Messaging = New MVWhatsAppMessaging(wasenderClient)
    End Sub

    Public ReadOnly Property Sessions As MVWhatsAppSessions
    Public ReadOnly Property Messaging As MVWhatsAppMessaging
End Class
