Imports System.Net.Http
Imports System.Threading

Partial Public NotInheritable Class SilaMailboxClient
    ' Called by ForOwner and ForDevice. A service address the cloud policy refuses leaves the
    ' client without an HTTP client, so every operation fails locally as bad_service_url.
    ' Each call bounds itself, so the HTTP client has no overall timeout of its own.
    Private Sub New(serviceUrl As String, mailboxId As String, deviceKey As Guid, devicePrivateKeyXml As String,
                    ownerToken As Func(Of CancellationToken, Task(Of String)))
        _mailboxId = If(mailboxId, "")
        _deviceKey = deviceKey
        _devicePrivateKeyXml = devicePrivateKeyXml
        _ownerToken = ownerToken
        _deviceGate = New SemaphoreSlim(1, 1)
        Dim address As Uri = Nothing
        Try
            address = SilaCloudPolicy.ServiceUri(serviceUrl)
        Catch ex As InvalidOperationException
            Return
        End Try
        _http = New HttpClient(If(HandlerFactory Is Nothing, New HttpClientHandler(), HandlerFactory.Invoke())) With {
            .BaseAddress = address, .Timeout = Timeout.InfiniteTimeSpan}
    End Sub
End Class
