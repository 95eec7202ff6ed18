' Start takes a Boolean heartbeat, a lease-lost callback and a token, returning an IDisposable
' handle.
Imports System.Threading

Public Interface ISilaWhatsAppHeartbeatScheduler
    Function Start(ByVal heartbeat As Func(Of Boolean), ByVal onLeaseLost As Action, ByVal cancellationToken As CancellationToken) As IDisposable
End Interface
