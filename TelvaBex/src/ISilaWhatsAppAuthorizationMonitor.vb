' Start takes an authorization check, a revocation callback and a token, returning an IDisposable
' handle.
Imports System.Threading

Public Interface ISilaWhatsAppAuthorizationMonitor
    Function Start(ByVal isAuthorized As Func(Of Boolean), ByVal onRevoked As Action, ByVal cancellationToken As CancellationToken) As IDisposable
End Interface
