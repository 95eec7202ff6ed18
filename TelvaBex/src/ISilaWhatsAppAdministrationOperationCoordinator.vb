' AcquireAsync awaits with cancellation and hands back an IDisposable for the caller to dispose.
Imports System.Threading

Friend Interface ISilaWhatsAppAdministrationOperationCoordinator
    Function AcquireAsync(ByVal cancellationToken As CancellationToken) As Task(Of IDisposable)
End Interface
