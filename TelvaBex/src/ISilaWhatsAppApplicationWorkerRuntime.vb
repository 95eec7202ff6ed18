''' <summary>
''' Disposable worker runtime with an owner key, a Boolean-returning start and a stop.
''' </summary>
Friend Interface ISilaWhatsAppApplicationWorkerRuntime
    Inherits IDisposable
    ReadOnly Property OwnerKey As String
    Function StartWorker() As Boolean
    Sub StopWorker()
End Interface
