Imports System.Threading

''' <summary>
''' Polls an authorization check on a background task and invokes a callback
''' once when the check reports that the device is no longer authorized.
''' </summary>
''' <remarks>
''' <para>
''' Decoupled from the UI: the monitor only calls the supplied delegates.
''' When the check fails, the callback fires once and the monitor stops.
''' </para>
''' <para>
''' Cadence: <c>TimeSpan.FromMilliseconds(100)</c> by default. Any unexpected
''' error also invokes the callback and ends the monitor; cancellation ends it
''' silently.
''' </para>
''' </remarks>
Public NotInheritable Class SilaWhatsAppAuthorizationMonitor
    Implements ISilaWhatsAppAuthorizationMonitor

    Private ReadOnly _cadence As TimeSpan

    <ThreadStatic>
    Private Shared t_revokingSource As CancellationTokenSource

    Private Shared Sub Revoke(cts As CancellationTokenSource, onRevoked As Action)
        t_revokingSource = cts
        Try
            onRevoked()
        Finally
            t_revokingSource = Nothing
        End Try
    End Sub

    Public Sub New(Optional cadence As TimeSpan? = Nothing)
        _cadence = If(cadence, TimeSpan.FromMilliseconds(100))
    End Sub

    Public Function Start(isAuthorized As Func(Of Boolean),
                          onRevoked As Action,
                          cancellationToken As CancellationToken) As IDisposable _
                   Implements ISilaWhatsAppAuthorizationMonitor.Start
        ' The linked source lets Dispose stop this monitor without cancelling the caller's token,
        ' while cancelling the caller's token still stops the monitor.
        Dim cts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
        Dim worker = Task.Run(
            Async Function()
                Dim fired As Boolean = False
                Try
                    While Not cts.Token.IsCancellationRequested
                        ' The delay comes before the check, so the first check runs one cadence
                        ' after Start (100 ms by default).
                        Await Task.Delay(_cadence, cts.Token).ConfigureAwait(False)
                        ' An exception from the check lands in the general catch below and is
                        ' treated as revoked.
                        If Not isAuthorized() Then
                            fired = True
                            Revoke(cts, onRevoked)
                            Exit While
                        End If
                    End While
                Catch ex As OperationCanceledException
                Catch ex As Exception
                    If Not fired Then Revoke(cts, onRevoked)
                End Try
            End Function, cts.Token)
        Return New MonitorHandle(cts, worker)
    End Function

    Private NotInheritable Class MonitorHandle
        Implements IDisposable

        Private ReadOnly _cts As CancellationTokenSource
        Private ReadOnly _task As Task

        Public Sub New(cts As CancellationTokenSource, task As Task)
            _cts = cts
            _task = task
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _cts.Cancel()
            Try
                ' Waiting is skipped when Dispose runs from inside this monitor's onRevoked on the
                ' worker, because the task would then wait on itself.
                If t_revokingSource IsNot _cts Then _task.GetAwaiter().GetResult()
            Catch ex As OperationCanceledException
                ' Intentional cancellation — swallow.
            Finally
                _cts.Dispose()
            End Try
        End Sub
    End Class
End Class
