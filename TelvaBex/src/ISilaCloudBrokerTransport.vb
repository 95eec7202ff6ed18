' Sends an HTTP method, route and JSON body text, returning a SilaCloudBrokerAnswer task;
' cancellable.
Imports System.Threading
Imports System.Net.Http

Friend Interface ISilaCloudBrokerTransport
    Function SendAsync(ByVal method As HttpMethod, ByVal route As String, ByVal jsonBody As String, ByVal cancellationToken As CancellationToken) As Task(Of SilaCloudBrokerAnswer)
End Interface
