' Supplies per-session API keys for dispatch and reports whether a session's recovery is pending,
' using the protected key store and an optional routing credential provider. Key lookup is handed
' entirely to VelratoWhatsAppSessionCredentialSource.LoadForDispatch, with the provider passed
' along even when it is Nothing.
Imports System

Friend NotInheritable Class SilaWhatsAppProtectedSessionKeyResolver
    Implements ISilaWhatsAppSessionApiKeyResolver
    Implements ISilaWhatsAppSessionRecoveryGate

    Private ReadOnly _store As VelratoWhatsAppSessionKeyStore
    Private ReadOnly _routing As ISilaWhatsAppRoutingCredentialProvider

    Public Sub New(
        ByVal store As VelratoWhatsAppSessionKeyStore,
        Optional ByVal routing As ISilaWhatsAppRoutingCredentialProvider = Nothing)

        If store Is Nothing Then Throw New ArgumentNullException(NameOf(store))
        _store = store
        _routing = routing
    End Sub

    Public Function GetSessionApiKey(ByVal sessionId As String) As String Implements ISilaWhatsAppSessionApiKeyResolver.GetSessionApiKey
        Return VelratoWhatsAppSessionCredentialSource.LoadForDispatch(_store, _routing, sessionId)
    End Function

    Public Function IsRecoveryPending(ByVal sessionId As String) As Boolean Implements ISilaWhatsAppSessionRecoveryGate.IsRecoveryPending
        Try

            Return _store.GetRecoveryStatus(sessionId).Pending

        Catch ex As SilaWhatsAppProtectedStorageException When _routing IsNot Nothing
            ' With a routing provider present, a protected-storage failure counts as no pending
            ' recovery; without one the exception reaches the caller.
            Return False
        End Try
    End Function

End Class
