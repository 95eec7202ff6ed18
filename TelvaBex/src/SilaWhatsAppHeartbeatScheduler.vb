Imports System.Threading

''' <summary>
''' Hosts the periodic heartbeat loop for the integration module and invokes a
''' callback once when a heartbeat reports that the lease was lost.
''' </summary>
''' <remarks>
''' <para>
''' Cadence default is 20 seconds.
''' </para>
''' <para>
''' The loop is wrapped in Try/Catch: an unexpected error invokes the
''' lease-lost callback (whose own errors are ignored) and ends the loop;
''' cancellation ends it silently.
''' </para>
''' </remarks>
Public NotInheritable Class SilaWhatsAppHeartbeatScheduler
    Implements ISilaWhatsAppHeartbeatScheduler

    Private ReadOnly _cadence As TimeSpan
    ' Holds the loop's token source while code runs inside that loop.
    Private Shared ReadOnly CurrentLoop As New AsyncLocal(Of CancellationTokenSource)()

    Public Sub New(Optional cadence As TimeSpan? = Nothing)
        _cadence = If(cadence.HasValue, cadence.Value, TimeSpan.FromSeconds(20))
    End Sub

    Public Function Start(heartbeat As Func(Of Boolean),
                          onLeaseLost As Action,
                          cancellationToken As CancellationToken) As IDisposable _
                   Implements ISilaWhatsAppHeartbeatScheduler.Start
        Dim cts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
        Dim worker = Task.Run(Async Function()
                                  CurrentLoop.Value = cts
                                  Try
                                      While Not cts.Token.IsCancellationRequested
                                          ' The first heartbeat is sent one full cadence after
                                          ' Start (20 s by default), not right away.
                                          Await Task.Delay(_cadence, cts.Token).ConfigureAwait(False)
                                          ' Cancellation can arrive just as the delay completes,
                                          ' so this check stops a heartbeat from being sent after
                                          ' Dispose has begun.
                                          If cts.Token.IsCancellationRequested Then Exit While
                                          If Not heartbeat() Then
                                              ' Callback errors are ignored here so that the outer
                                              ' catch does not call onLeaseLost a second time.
                                              Try
                                                  onLeaseLost()
                                              Catch
                                              End Try
                                              Exit While
                                          End If
                                      End While
                                  Catch ex As OperationCanceledException
                                  Catch ex As Exception
                                      ' An exception from the heartbeat counts as a lost lease;
                                      ' the callback still fires only once per loop.
                                      Try
                                          onLeaseLost()
                                      Catch
                                      End Try
                                  End Try
                              End Function, cts.Token)
        Return New HeartbeatHandle(cts, worker)
    End Function

    Private NotInheritable Class HeartbeatHandle
        Implements IDisposable

        Private ReadOnly _cts As CancellationTokenSource
        Private ReadOnly _task As Task
        Private _disposed As Integer

        Public Sub New(cts As CancellationTokenSource, task As Task)
            _cts = cts
            _task = task
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The exchange makes Dispose idempotent, so a second call returns before it touches
            ' the source that was already disposed.
            If Interlocked.Exchange(_disposed, 1) <> 0 Then Return
            _cts.Cancel()
            Try
                ' Off the worker the caller waits for the loop to end; on the worker itself,
                ' as from onLeaseLost, waiting would deadlock.
                If Not Object.ReferenceEquals(CurrentLoop.Value, _cts) Then
                    _task.GetAwaiter().GetResult()
                End If
            Catch ex As OperationCanceledException
                ' Intentional cancellation — swallow.
            Finally
                _cts.Dispose()
            End Try
        End Sub
    End Class
End Class

''' <summary>
''' In-memory, process-wide gate that lets an hourly maintenance scan run
''' at most once per hour for each owner key.
''' </summary>
Friend NotInheritable Class SilaWhatsAppHourlyMaintenanceGate

    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Keys are case-sensitive after trimming. Entries are never removed, so the map grows by one
    ''' for each distinct owner.
    ''' </summary>
    Private Shared ReadOnly LastRunByOwner As New Dictionary(Of String, DateTime)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns <c>True</c> AND advances the per-owner cursor the FIRST
    ''' time this method is called for a given <paramref name="ownerKey"/>
    ''' within an hour of the last recorded run; returns <c>False</c> for
    ''' every subsequent call within that hour. Empty/null owner keys fall
    ''' into a shared bucket keyed by the machine name.
    ''' </summary>
    Public Shared Function TryEnter(ownerKey As String, nowUtc As DateTime) As Boolean
        ' Null or blank keys share the machine-name bucket. The keys " a " and "a" are the same
        ' owner.
        Dim key As String = If(String.IsNullOrWhiteSpace(ownerKey), Environment.MachineName, ownerKey.Trim())
        SyncLock Gate
            Dim last As DateTime
            ' If the last run was at 10:00, a call at 10:59 is refused and a call at 11:00 is
            ' admitted. A nowUtc earlier than the last run is also refused.
            If LastRunByOwner.TryGetValue(key, last) AndAlso nowUtc < last.AddHours(1) Then
                Return False
            End If
            ' The cursor moves only when a call is admitted, so refused calls do not extend the
            ' hour.
            LastRunByOwner(key) = nowUtc
            Return True
        End SyncLock
    End Function

End Class

''' <summary>
''' In-memory, process-wide gate that lets a status sync run at most once
''' every <see cref="Interval"/> (5 minutes) for each owner key.
''' </summary>
Friend NotInheritable Class SilaWhatsAppStatusSyncGate

    Private Shared ReadOnly Gate As New Object()
    Private Shared ReadOnly LastRunByOwner As New Dictionary(Of String, DateTime)(StringComparer.Ordinal)
    Friend Shared ReadOnly Interval As TimeSpan = TimeSpan.FromMinutes(5)

    Private Sub New()
    End Sub

    Public Shared Function TryEnter(ownerKey As String, nowUtc As DateTime) As Boolean
        Dim key As String = If(String.IsNullOrWhiteSpace(ownerKey), Environment.MachineName, ownerKey.Trim())
        SyncLock Gate
            Dim last As DateTime
            ' If the last run was at 10:00, calls before 10:05 are refused.
            If LastRunByOwner.TryGetValue(key, last) AndAlso nowUtc < last.Add(Interval) Then
                Return False
            End If
            LastRunByOwner(key) = nowUtc
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' After a reset, the next TryEnter for this owner is admitted at once.
    ''' </summary>
    Public Shared Sub Reset(ownerKey As String)
        Dim key As String = If(String.IsNullOrWhiteSpace(ownerKey), Environment.MachineName, ownerKey.Trim())
        SyncLock Gate
            LastRunByOwner.Remove(key)
        End SyncLock
    End Sub

End Class
