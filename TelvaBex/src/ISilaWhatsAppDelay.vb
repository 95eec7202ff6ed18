''' <summary>
''' Awaitable delay of a TimeSpan that takes a cancellation token.
''' </summary>
Public Interface ISilaWhatsAppDelay
    Function DelayAsync(ByVal delay As System.TimeSpan, ByVal cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task
End Interface
