' Restarts a Windows service for a support command. The payload supplies the service name, and the
' host context decides whether elevation is allowed. ServiceController then runs a stop, wait,
' start, wait sequence, which ends in either a JSON result with the final status or a coded
' failure. The checks run in a fixed order: the name first, then elevation, so an empty name is
' reported even on a host that may not elevate.
Imports System.ServiceProcess

''' <summary>Command steps shared by the support recipes.</summary>
Public NotInheritable Class ZaldaTorCommandExecutorCore

    ''' <summary>
    ''' The private constructor leaves the class usable only through its Shared function.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stops and starts the Windows service named by the payload's "service" value and reports
    ''' its final state. Only a host that may elevate runs it.
    ''' </summary>
    Public Shared Function ExecuteRestartService(context As ZaldaTorCommandHostContext,
                                                 payload As ZaldaTorCommandPayload) As ZaldaTorCommandResult
        ' A null value and a value of only spaces both end up with length zero, and the next line
        ' refuses them.
        Dim name = (If(payload.StringValue("service"), "")).Trim()
        If name.Length = 0 Then Return ZaldaTorCommandResult.Failure("SERVICE_NAME_REQUIRED")
        ' A null context is treated like one that may not elevate, so the call returns a failure
        ' instead of throwing.
        If context Is Nothing OrElse Not context.CanElevate Then Return ZaldaTorCommandResult.Failure("ELEVATION_REQUIRED")
        Try
            Using service As New ServiceController(name)
                ' A service that is already stopped skips the stop step and goes straight to
                ' Start.
                If service.Status <> ServiceControllerStatus.Stopped Then
                    ' When a stop is already pending, only the wait below runs.
                    If service.Status <> ServiceControllerStatus.StopPending Then service.Stop()
                    ' If the service is not stopped within 90 seconds, WaitForStatus raises the
                    ' System.ServiceProcess TimeoutException that is caught below.
                    service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(90))
                End If
                service.Start()
                service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(60))
                ' The result names the service and gives the status that the last wait refreshed.
                Return New ZaldaTorCommandResult With {
                    .Succeeded = True,
                    .ResultJson = New ZaldaTorCommandJson.Builder().Add("service", name).Add("status", service.Status.ToString()).ToJson()}
            End Using
        Catch ex As System.ServiceProcess.TimeoutException
            ' The timeout failure carries the service name, while the failure below carries only
            ' the exception type.
            Return ZaldaTorCommandResult.Failure("SERVICE_RESTART_TIMEOUT", name)
        Catch ex As InvalidOperationException
            ' ServiceController raises InvalidOperationException for a service it cannot find or
            ' control; only the type name is returned, and other exception types reach the caller.
            Return ZaldaTorCommandResult.Failure("SERVICE_RESTART_FAILED", ex.GetType().Name)
        End Try
    End Function
End Class
