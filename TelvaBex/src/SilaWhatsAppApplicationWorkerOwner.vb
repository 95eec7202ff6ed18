' Keeps at most one worker runtime per owner instance and lets callers quiesce the worker for an
' owner key. EnsureOwned disposes whatever it replaces and starts the candidate only through the
' process-wide registry. SuspendAndDrain marks the key both in that registry and locally, stops
' the matching runtime, and returns a reservation whose Release lifts both marks and can restart
' the worker. Every registry call is made while the instance lock is held, so the instance lock is
' always taken before the registry lock.
Option Strict On
Option Explicit On

Imports System.Threading

''' <summary>
''' Process-wide set shared by all owner instances; its lock makes the suspended check and the
''' worker start one atomic step, so Suspend cannot slip in between them.
''' </summary>
Friend NotInheritable Class SilaWhatsAppWorkerSuspensionRegistry
    Private Shared ReadOnly RegistrySync As New Object()
    Private Shared ReadOnly Suspended As New HashSet(Of String)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False without running startOperation for a suspended key, otherwise startOperation's
    ''' own result.
    ''' </summary>
    Friend Shared Function TryStart(ownerKey As String, startOperation As Func(Of Boolean)) As Boolean
        If startOperation Is Nothing Then Throw New ArgumentNullException(NameOf(startOperation))
        SyncLock RegistrySync
            If Suspended.Contains(ownerKey) Then Return False
            Return startOperation.Invoke()
        End SyncLock
    End Function

    Friend Shared Sub Suspend(ownerKey As String)
        SyncLock RegistrySync
            ' A second Suspend for the same key throws rather than nesting, across all owner
            ' instances.
            If Not Suspended.Add(ownerKey) Then Throw New InvalidOperationException("WA_WORKER_SUSPENSION_ACTIVE")
        End SyncLock
    End Sub

    Friend Shared Sub Release(ownerKey As String)
        SyncLock RegistrySync
            Suspended.Remove(ownerKey)
        End SyncLock
    End Sub
End Class

''' <summary>
''' Owns at most one application WhatsApp worker runtime.
''' </summary>
Friend NotInheritable Class SilaWhatsAppApplicationWorkerOwner
    Private ReadOnly _sync As New Object()
    Private _ownedRuntime As ISilaWhatsAppApplicationWorkerRuntime
    Private ReadOnly _suspendedOwners As New HashSet(Of String)(StringComparer.Ordinal)

    Friend ReadOnly Property IsRunning As Boolean
        Get
            SyncLock _sync
                Return _ownedRuntime IsNot Nothing AndAlso _ownedRuntime.IsWorkerRunning
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns True when a worker for the candidate's key is running afterwards and False when a
    ''' suspension blocked it; the candidate is disposed on every path that does not keep it,
    ''' including when StartWorker throws.
    ''' </summary>
    Friend Function EnsureOwned(candidate As ISilaWhatsAppApplicationWorkerRuntime) As Boolean
        If candidate Is Nothing Then Throw New ArgumentNullException(NameOf(candidate))
        If String.IsNullOrWhiteSpace(candidate.OwnerKey) Then Throw New ArgumentException("A worker owner key is required.", NameOf(candidate))

        Dim published As Boolean
        Try
            SyncLock _sync
                If _suspendedOwners.Contains(candidate.OwnerKey) Then
                    candidate.Dispose()
                    candidate = Nothing
                    Return False
                End If

                If _ownedRuntime IsNot Nothing AndAlso String.Equals(_ownedRuntime.OwnerKey, candidate.OwnerKey, StringComparison.Ordinal) Then
                    If _ownedRuntime.IsWorkerRunning Then
                        candidate.Dispose()
                        candidate = Nothing
                        Return True
                    End If
                    ' Same key but stopped: the old runtime is disposed so the candidate replaces
                    ' it.
                    Dim previousRunning = _ownedRuntime
                    _ownedRuntime = Nothing
                    Try
                        previousRunning.Dispose()
                    Catch
                    End Try
                End If

                ' A runtime with another key is disposed first, keeping one runtime per owner;
                ' dispose errors are ignored.
                Dim replaced = _ownedRuntime
                _ownedRuntime = Nothing
                If replaced IsNot Nothing Then
                    Try
                        replaced.Dispose()
                    Catch
                    End Try
                End If
                Dim toStart = candidate
                ' When another owner instance has suspended the key, False is returned; any
                ' earlier runtime is already disposed, so this owner holds none, and the finally
                ' block disposes the candidate.
                If Not SilaWhatsAppWorkerSuspensionRegistry.TryStart(toStart.OwnerKey,
                                                                     Function()
                                                                         toStart.StartWorker()
                                                                         Return True
                                                                     End Function) Then Return False
                _ownedRuntime = candidate
                published = True
                Return _ownedRuntime.IsWorkerRunning
            End SyncLock
        Finally
            If Not published AndAlso candidate IsNot Nothing Then
                Try
                    candidate.Dispose()
                Catch
                End Try
            End If
        End Try
    End Function

    Friend Function SuspendAndDrain(ownerKey As String, Optional drainTimeout As TimeSpan? = Nothing) As ISilaWhatsAppWorkerQuiescenceReservation
        If String.IsNullOrWhiteSpace(ownerKey) Then Throw New ArgumentException("A worker owner key is required.", NameOf(ownerKey))
        ' A missing timeout means 30 seconds; zero or negative, for example TimeSpan.Zero, throws.
        Dim timeout = If(drainTimeout, TimeSpan.FromSeconds(30))
        If timeout <= TimeSpan.Zero Then Throw New ArgumentOutOfRangeException(NameOf(drainTimeout))
        Dim oldActiveRuntime As ISilaWhatsAppApplicationWorkerRuntime = Nothing
        Dim suspensionInstalled = False

        SyncLock _sync
            If _suspendedOwners.Contains(ownerKey) Then Throw New InvalidOperationException("WA_WORKER_SUSPENSION_ACTIVE")
            ' Registry Suspend runs before the local add, so if it throws neither set has changed.
            SilaWhatsAppWorkerSuspensionRegistry.Suspend(ownerKey)
            _suspendedOwners.Add(ownerKey)
            If _ownedRuntime IsNot Nothing AndAlso String.Equals(_ownedRuntime.OwnerKey, ownerKey, StringComparison.Ordinal) Then oldActiveRuntime = _ownedRuntime
        End SyncLock

        Try
            If oldActiveRuntime IsNot Nothing Then
                ' StopWorker runs on the thread pool so the wait can be bounded; the suspension
                ' already blocks restarts through EnsureOwned while it drains.
                Dim drain = Task.Run(Sub() oldActiveRuntime.StopWorker())
                If Not drain.Wait(timeout) Then
                    ' On timeout the suspension stays until the stop really finishes, and this
                    ' flag keeps the catch from releasing it early.
                    suspensionInstalled = True
                    ReleaseTimedOutSuspensionAfterDrain(ownerKey, drain)
                    Throw New TimeoutException("WA_WORKER_DRAIN_TIMEOUT")
                End If
                drain.GetAwaiter().GetResult()
            End If

            Return New OwnerSuspension(Me, ownerKey)
        Catch
            If Not suspensionInstalled Then ReleaseSuspension(ownerKey, False)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Once the drain ends, whether it succeeded or faulted, the fault is swallowed and the
    ''' suspension lifted without restarting the worker.
    ''' </summary>
    Private Sub ReleaseTimedOutSuspensionAfterDrain(ownerKey As String, drain As Task)
        drain.ContinueWith(Sub(completed)
                               Try
                                   completed.GetAwaiter().GetResult()
                               Catch
                               Finally
                                   ReleaseSuspension(ownerKey, False)
                               End Try
                           End Sub, CancellationToken.None, TaskContinuationOptions.ExecuteSynchronously, TaskScheduler.Default)
    End Sub

    Private Sub ReleaseSuspension(ownerKey As String, resumeWorker As Boolean)
        Dim runtimeToResume As ISilaWhatsAppApplicationWorkerRuntime = Nothing
        SyncLock _sync
            ' Does nothing when the key is not suspended here, so a timeout continuation followed
            ' by a reservation release does no harm.
            If Not _suspendedOwners.Remove(ownerKey) Then Return
            SilaWhatsAppWorkerSuspensionRegistry.Release(ownerKey)
            If resumeWorker AndAlso _ownedRuntime IsNot Nothing AndAlso String.Equals(_ownedRuntime.OwnerKey, ownerKey, StringComparison.Ordinal) Then runtimeToResume = _ownedRuntime
        End SyncLock
        ' StartWorker runs after the lock is released, so a slow start does not block other owner
        ' calls.
        If runtimeToResume IsNot Nothing Then runtimeToResume.StartWorker()
    End Sub

    Private Function DetachOwned() As ISilaWhatsAppApplicationWorkerRuntime
        SyncLock _sync
            Dim owned = _ownedRuntime
            _ownedRuntime = Nothing
            Return owned
        End SyncLock
    End Function

    Friend Sub [Stop]()
        DisposeOwned(DetachOwned())
    End Sub

    ''' <summary>
    ''' The returned task completes when disposal finishes or after 2 seconds, whichever comes
    ''' first; disposal may keep running after that.
    ''' </summary>
    Friend Function StopForLostLinkAsync() As Task
        Dim owned = DetachOwned()
        If owned Is Nothing Then Return Task.CompletedTask
        Return WaitForLostWorkerAsync(Task.Run(Sub() DisposeOwned(owned)))
    End Function

    Private Shared Sub DisposeOwned(owned As ISilaWhatsAppApplicationWorkerRuntime)
        If owned Is Nothing Then Return
        Try
            owned.Dispose()
        Catch
        End Try
    End Sub

    Private NotInheritable Class OwnerSuspension
        Implements ISilaWhatsAppWorkerQuiescenceReservation

        Private _owner As SilaWhatsAppApplicationWorkerOwner
        Private ReadOnly _ownerKey As String

        Public Sub New(owner As SilaWhatsAppApplicationWorkerOwner, ownerKey As String)
            _owner = owner
            _ownerKey = ownerKey
        End Sub

        Public Sub Release(resumeWorker As Boolean) Implements ISilaWhatsAppWorkerQuiescenceReservation.Release
            ' The exchange makes only the first Release act, even under concurrent calls.
            Dim owner = Interlocked.Exchange(_owner, Nothing)
            If owner IsNot Nothing Then owner.ReleaseSuspension(_ownerKey, resumeWorker)
        End Sub
    End Class

    Private Shared Async Function WaitForLostWorkerAsync(stopping As Task) As Task
        Await Task.WhenAny(stopping, Task.Delay(TimeSpan.FromSeconds(2))).ConfigureAwait(False)
    End Function
End Class
