Partial Friend Interface ISilaWhatsAppApplicationWorkerRuntime
    ''' <summary>True while the owned runtime's worker is running.</summary>
    ReadOnly Property IsWorkerRunning As Boolean
End Interface
