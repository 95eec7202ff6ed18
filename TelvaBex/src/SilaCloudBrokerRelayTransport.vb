' Adapts a blocking device-session relay call to the asynchronous broker transport and wires that
' transport into the WhatsApp provider factory. CreateProvider consults IsConfigured first, so the
' provider gets a transport only when a service URL is set. Every request then goes through
' SendAsync, which copies the relay's answer into a broker answer.
Imports System.Net.Http
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Production ISilaCloudBrokerTransport over SilaWebShareRelay.SendWithDeviceSession.
''' The synchronous relay call runs through Task.Run. It is constructed only when the broker
''' is configured; otherwise consumers keep their relay-only behaviour. It carries no
''' secrets, only the route and the message body.
''' </summary>
Friend NotInheritable Class SilaCloudBrokerRelayTransport
    Implements ISilaCloudBrokerTransport

    Friend Shared Function IsConfigured() As Boolean
        Try
            ' Any exception while reading the service URL counts as not configured, so provider
            ' creation still succeeds.
            Return Not String.IsNullOrWhiteSpace(SilaCloudRuntime.ServiceUrl)
        Catch
            Return False
        End Try
    End Function

    Friend Shared Function CreateProvider(ByVal httpClient As HttpClient,
                                          ByVal phoneLookup As Func(Of String, String),
                                          ByVal keyStore As VelratoWhatsAppSessionKeyStore,
                                          ByVal cooldownPath As String) As ISilaWhatsAppProvider
        Dim transport As ISilaCloudBrokerTransport = Nothing
        If IsConfigured() Then
            transport = New SilaCloudBrokerRelayTransport()
        End If
        ' When unconfigured, a Nothing transport is passed through; the credential sink is
        ' likewise Nothing when no key store is given.
        Return New VelratoCloudBrokerWhatsAppProvider(transport, httpClient, phoneLookup, Nothing, Nothing, New SilaCloudBrokerCooldownFile(cooldownPath),
                                                   If(keyStore Is Nothing, Nothing, New VelratoWhatsAppKeyStoreCredentialSink(keyStore)))
    End Function

    Public Function SendAsync(ByVal method As HttpMethod, ByVal route As String,
                              ByVal jsonBody As String,
                              ByVal cancellationToken As CancellationToken) As Task(Of SilaCloudBrokerAnswer) Implements ISilaCloudBrokerTransport.SendAsync
        ' An already-cancelled token is rejected synchronously, before any thread-pool work is
        ' queued.
        cancellationToken.ThrowIfCancellationRequested()
        Return Task.Run(Function()
                            Dim answer = SilaWebShareRelay.SendWithDeviceSession(method, route, jsonBody, cancellationToken)
                            ' A cancellation that arrives while the blocking relay call runs
                            ' throws here, so its answer is discarded.
                            cancellationToken.ThrowIfCancellationRequested()
                            ' Null Code and Reason become empty strings, so consumers of the
                            ' answer need not null-check them.
                            Return New SilaCloudBrokerAnswer() With {.Applicable = answer.Applicable, .Status = answer.Status, .Code = If(answer.Code, String.Empty), .Body = answer.Body, .Reason = If(answer.Reason, String.Empty)}
                        End Function, cancellationToken)
    End Function

End Class
