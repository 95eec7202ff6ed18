' Adapts the queue repository to the session-administration interfaces. The deletion store binds
' one device fingerprint to the repository's three deletion steps. Each fence takes a two-minute
' lease from the repository and returns a disposable that releases it, or Nothing when the lease
' is not granted. The quiescence controller forwards to the worker owner.
Option Strict On
Option Explicit On

''' <summary>
''' Every call passes the fingerprint fixed at construction, so one instance always targets that
''' same device.
''' </summary>
Friend NotInheritable Class SilaWhatsAppPreparedDeletionStore
    Implements ISilaWhatsAppPreparedDeletionStore

    Private ReadOnly _repository As SilaWhatsAppQueueRepository
    Private ReadOnly _deviceFingerprint As String

    Public Sub New(repository As SilaWhatsAppQueueRepository, deviceFingerprint As String)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        If String.IsNullOrWhiteSpace(deviceFingerprint) Then Throw New ArgumentException("A device fingerprint is required.", NameOf(deviceFingerprint))
        _repository = repository
        _deviceFingerprint = deviceFingerprint
    End Sub

    Public Sub BeginConfirmedDeletion(sessionId As String, userId As Long) Implements ISilaWhatsAppPreparedDeletionStore.BeginConfirmedDeletion
        _repository.BeginConfirmedSessionDeletion(_deviceFingerprint, sessionId, userId)
    End Sub

    Public Sub CompleteRemoteDeletion(sessionId As String, userId As Long) Implements ISilaWhatsAppPreparedDeletionStore.CompleteRemoteDeletion
        _repository.CompleteRemoteSessionDeletion(_deviceFingerprint, sessionId, userId)
    End Sub

    Public Sub CompleteLocalDeletion(sessionId As String) Implements ISilaWhatsAppPreparedDeletionStore.CompleteLocalDeletion
        _repository.CompleteLocalCleanup(_deviceFingerprint, sessionId)
    End Sub

End Class

Friend NotInheritable Class SilaWhatsAppRepositoryWorkerFence
    Implements ISilaWhatsAppWorkerFence

    Private ReadOnly _repository As SilaWhatsAppQueueRepository

    Public Sub New(repository As SilaWhatsAppQueueRepository)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
    End Sub

    Public Function AcquireFence(deviceFingerprint As String, sessionId As String) As IDisposable Implements ISilaWhatsAppWorkerFence.AcquireFence
        ' A single timestamp is used for both start and expiry, so the window is exactly two
        ' minutes.
        Dim nowUtc As DateTime = DateTime.UtcNow
        ' A blank token means the repository refused the lease, and callers get Nothing rather
        ' than an exception.
        Dim token As String = _repository.TryAcquireWorkerLease(deviceFingerprint, sessionId, "TelvaBex-SessionAdministration", nowUtc, nowUtc.AddMinutes(2))
        If String.IsNullOrWhiteSpace(token) Then Return Nothing
        Return New WorkerFenceReservation(_repository, deviceFingerprint, token)
    End Function

    Private NotInheritable Class WorkerFenceReservation
        Implements IDisposable

        Private ReadOnly _repository As SilaWhatsAppQueueRepository
        Private ReadOnly _deviceFingerprint As String
        Private ReadOnly _token As String
        ''' <summary>
        ''' Stays 0 until the first Dispose; Interlocked.Exchange sets it to 1 atomically, so the
        ''' lease is released once even if Dispose runs twice or on two threads.
        ''' </summary>
        Private _disposed As Integer

        Public Sub New(repository As SilaWhatsAppQueueRepository, deviceFingerprint As String, token As String)
            _repository = repository
            _deviceFingerprint = deviceFingerprint
            _token = token
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Threading.Interlocked.Exchange(_disposed, 1) = 0 Then
                _repository.ReleaseWorkerLease(_deviceFingerprint, _token)
            End If
        End Sub

    End Class

End Class

''' <summary>
''' Same shape as the worker fence, but the lease is requested through the administration acquire
''' call under the recovery holder name.
''' </summary>
Friend NotInheritable Class SilaWhatsAppRepositoryRecoveryFence
    Implements ISilaWhatsAppWorkerFence

    Private ReadOnly _repository As SilaWhatsAppQueueRepository

    Public Sub New(repository As SilaWhatsAppQueueRepository)
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
    End Sub

    Public Function AcquireFence(deviceFingerprint As String, sessionId As String) As IDisposable Implements ISilaWhatsAppWorkerFence.AcquireFence
        Dim nowUtc As DateTime = DateTime.UtcNow
        ' The window is two minutes from the current UTC time, and a blank token yields Nothing.
        Dim token As String = _repository.TryAcquireAdministrationLease(deviceFingerprint, sessionId, "TelvaBex-SessionRecovery", nowUtc, nowUtc.AddMinutes(2))
        If String.IsNullOrWhiteSpace(token) Then Return Nothing
        Return New RecoveryFenceReservation(_repository, deviceFingerprint, token)
    End Function

    Private NotInheritable Class RecoveryFenceReservation
        Implements IDisposable

        Private ReadOnly _repository As SilaWhatsAppQueueRepository
        Private ReadOnly _deviceFingerprint As String
        Private ReadOnly _token As String
        Private _disposed As Integer

        Public Sub New(repository As SilaWhatsAppQueueRepository, deviceFingerprint As String, token As String)
            _repository = repository
            _deviceFingerprint = deviceFingerprint
            _token = token
        End Sub

        ''' <summary>
        ''' Release happens at most once per reservation, guarded the same way as in the worker
        ''' reservation.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Threading.Interlocked.Exchange(_disposed, 1) = 0 Then
                _repository.ReleaseWorkerLease(_deviceFingerprint, _token)
            End If
        End Sub

    End Class

End Class

''' <summary>
''' Wraps a synchronous owner call in the async interface, using an owner key supplied at
''' construction.
''' </summary>
Friend NotInheritable Class SilaWhatsAppApplicationWorkerQuiescenceController
    Implements ISilaWhatsAppWorkerQuiescenceController

    Private ReadOnly _owner As SilaWhatsAppApplicationWorkerOwner
    Private ReadOnly _ownerKey As String

    Public Sub New(owner As SilaWhatsAppApplicationWorkerOwner, ownerKey As String)
        _owner = owner
        _ownerKey = ownerKey
    End Sub

    Public Function SuspendAndDrainAsync(cancellationToken As Threading.CancellationToken) As Task(Of ISilaWhatsAppWorkerQuiescenceReservation) Implements ISilaWhatsAppWorkerQuiescenceController.SuspendAndDrainAsync
        ' Cancellation is checked only before the call; SuspendAndDrain receives Nothing as its
        ' second argument, so the token cannot cancel it.
        cancellationToken.ThrowIfCancellationRequested()
        Return Task.FromResult(Of ISilaWhatsAppWorkerQuiescenceReservation)(_owner.SuspendAndDrain(_ownerKey, Nothing))
    End Function

End Class
