Imports System.Net.Http
Imports System.Threading

Partial Friend NotInheritable Class VelratoCloudBrokerWhatsAppProvider

    ''' <summary>
    ''' Reads the session a pasted reference names through the broker's session route. A key is
    ''' matched only against the keys this provider has noted, and must be the key the broker
    ''' returns for that session. Returns Nothing when nothing matches.
    ''' </summary>
    Public Async Function ResolveExistingSessionAsync(reference As VelratoWhatsAppSessionReference, cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppRemoteSessionSummary) Implements ISilaWhatsAppSessionAdoptionProvider.ResolveExistingSessionAsync
        If reference Is Nothing Then Throw New ArgumentNullException(NameOf(reference))
        Dim sessionId = If(reference.HasApiKey, SessionFor(reference.ApiKey.Trim()), reference.SessionId)
        If String.IsNullOrWhiteSpace(sessionId) Then Return Nothing
        Dim data = Await CallAsync(HttpMethod.Get, SessionRoute(sessionId), Nothing, cancellationToken).ConfigureAwait(False)
        Dim session = ReadSession(data, requireKey:=reference.HasApiKey)
        If reference.HasApiKey AndAlso Not String.Equals(session.ApiKey, reference.ApiKey.Trim(), StringComparison.Ordinal) Then Return Nothing
        Return New VelratoWhatsAppRemoteSessionSummary With {
            .SessionId = session.SessionId,
            .Name = GetString(data, "name"),
            .PhoneNumber = session.PhoneNumber,
            .Status = session.Status
        }
    End Function

End Class
