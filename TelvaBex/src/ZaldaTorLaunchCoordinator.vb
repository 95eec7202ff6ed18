' Opens remote support and then tickets. A failure in the first does not stop the second, and the
' result is the tickets delegate's result.
Imports System

Public NotInheritable Class ZaldaTorLaunchCoordinator
    Private Sub New()
    End Sub

    Public Shared Function Open(openRemote As Action, openTickets As Func(Of Boolean), log As Action(Of String)) As Boolean
        Try
            openRemote()
        Catch ex As Exception
            ' Only the exception type name is logged, and TryLog ignores a missing logger and any
            ' logger exception.
            TryLog(log, "SUPPORT-REMOTE-OPEN-FAILED " & ex.[GetType]().Name)
        End Try
        Try
            Return openTickets()
        Catch ex As Exception
            TryLog(log, "SUPPORT-TICKETS-OPEN-FAILED " & ex.[GetType]().Name)
            Return False
        End Try
    End Function

    Private Shared Sub TryLog(log As Action(Of String), message As String)
        Try
            If log IsNot Nothing Then log(message)
        Catch
        End Try
    End Sub
End Class
