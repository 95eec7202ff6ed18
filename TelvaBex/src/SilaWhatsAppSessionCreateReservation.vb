' Keeps one semaphore per key in a process-wide dictionary, and the lock ensures two callers never
' create separate gates for the same key. Entries stay in the dictionary after use, so later calls
' with the same key reuse the same semaphore.
Option Strict On
Option Explicit On

''' <summary>
''' Allows only one session-create operation per reservation key within one process; a concurrent attempt fails instead of waiting.
''' </summary>
Public NotInheritable Class SilaWhatsAppSessionCreateReservation
    Private Shared ReadOnly ReservationSync As New Object()
    Private Shared ReadOnly Reservations As New Dictionary(Of String, Threading.SemaphoreSlim)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    Public Shared Async Function ExecuteAsync(Of T)(
        reservationKey As String,
        operation As Func(Of Task(Of T))
    ) As Task(Of T)
        If String.IsNullOrWhiteSpace(reservationKey) Then
            Throw New ArgumentException("A session-create reservation key is required.", NameOf(reservationKey))
        End If
        If operation Is Nothing Then Throw New ArgumentNullException(NameOf(operation))

        Dim gate As Threading.SemaphoreSlim = Nothing
        SyncLock ReservationSync
            If Not Reservations.TryGetValue(reservationKey, gate) Then
                gate = New Threading.SemaphoreSlim(1, 1)
                Reservations.Add(reservationKey, gate)
            End If
        End SyncLock
        ' Wait(0) tries the gate without blocking, so if another call holds it this one throws at
        ' once rather than queueing.
        If Not gate.Wait(0) Then Throw New InvalidOperationException("WA_SESSION_CREATE_IN_PROGRESS")
        Try
            Return Await operation().ConfigureAwait(False)
        Finally
            ' Reached only after the gate was taken, so a failed operation still frees the key for
            ' the next attempt.
            gate.Release()
        End Try
    End Function
End Class
