''' <summary>
''' The support agent's place in the Windows service: started after the supervisor and stopped
''' before it. It records its run in the service log; the service holds no command transport to
''' poll, so no support command reaches it here.
''' </summary>
Friend NotInheritable Class ZaldaTorAgentHost

    Private Shared _installRoot As String

    Private Sub New()
    End Sub

    Public Shared Sub Start(installRoot As String)
        _installRoot = installRoot
        VelratoServicePaths.WriteLog("service", "AGENT_START root=" & installRoot)
    End Sub

    ''' <summary>Stops once; a second call (stop, then shutdown) does nothing.</summary>
    Public Shared Sub [Stop]()
        If _installRoot Is Nothing Then Return
        _installRoot = Nothing
        VelratoServicePaths.WriteLog("service", "AGENT_STOP")
    End Sub
End Class
