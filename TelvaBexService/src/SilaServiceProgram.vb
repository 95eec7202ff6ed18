' Runs a supervisor and an agent host either as a Windows service or, with --console, in the
' console. Main takes the install root from --install-root or from install-root.txt and checks it.
' It then starts console mode or hands a SilaServiceHost to ServiceBase.Run. Both long-running
' paths start VelratoServiceSupervisor before ZaldaTorAgentHost and stop them in reverse order.
' The exit code is 2 for a bad root and 0 otherwise.
Imports System.ServiceProcess

''' <summary>
''' Service-Host: startet als Windows-Service oder in der
''' Konsole mit --console.
''' </summary>
Public NotInheritable Class SilaServiceProgram
    Private Sub New()
    End Sub

    <STAThread>
    Public Shared Function Main(args As String()) As Integer
        ' The command-line value wins; only an empty or whitespace value falls back to the file.
        Dim installRoot = ArgumentValue(args, "--install-root")
        If String.IsNullOrWhiteSpace(installRoot) Then
            installRoot = ReadInstallRootFile()
        End If

        ' The root is accepted only if it holds TelvaBex.exe; otherwise the process exits with
        ' code 2.
        If String.IsNullOrWhiteSpace(installRoot) OrElse
           Not System.IO.File.Exists(System.IO.Path.Combine(installRoot, "TelvaBex.exe")) Then
            VelratoServicePaths.WriteLog("service", "BAD_INSTALL_ROOT " & If(installRoot, "<empty>"))
            If HasFlag(args, "--console") Then
                Console.Error.WriteLine("SILA_SERVICE_BAD_INSTALL_ROOT")
            End If
            Return 2
        End If

        If HasFlag(args, "--console") Then
            ' With --once, one supervisor pass runs and the agent host is never started.
            Return RunConsole(installRoot, HasFlag(args, "--once"))
        Else
            ' ServiceBase.Run blocks while the service control manager drives OnStart and OnStop,
            ' so 0 is returned only after the service ends.
            System.ServiceProcess.ServiceBase.Run(New SilaServiceHost(installRoot))
            Return 0
        End If
    End Function

    Private Shared Function RunConsole(installRoot As String, once As Boolean) As Integer
        Dim supervisor As New VelratoServiceSupervisor(installRoot)
        If once Then
            supervisor.RunOnce(True)
            Console.WriteLine("SILA_SERVICE_ONCE_OK")
            supervisor.Stop()
            Return 0
        End If

        supervisor.Start()
        ZaldaTorAgentHost.Start(installRoot)
        Console.WriteLine("SILA_SERVICE_CONSOLE_RUNNING (Enter to stop)")
        ' Blocks until Enter or end of input, then stops the agent before the supervisor, the
        ' reverse of the start order.
        Console.ReadLine()
        ZaldaTorAgentHost.Stop()
        supervisor.Stop()
        Return 0
    End Function

    Private Shared Function ReadInstallRootFile() As String
        Try
            ' The file is looked up beside the executable, not in the working directory; any read
            ' error is swallowed and gives an empty string, which Main then rejects.
            Dim file = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "install-root.txt")
            If System.IO.File.Exists(file) Then
                Return System.IO.File.ReadAllText(file).Trim()
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    Private Shared Function HasFlag(args As String(), flag As String) As Boolean
        Return args.Any(Function(a) String.Equals(a, flag, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function ArgumentValue(args As String(), flag As String) As String
        ' The bound skips the last argument, so a trailing flag with no value returns empty. For
        ' example, {"--install-root", "C:\App\"} yields "C:\App".
        For index = 0 To args.Length - 2
            If String.Equals(args(index), flag, StringComparison.OrdinalIgnoreCase) Then
                Return args(index + 1).Trim().TrimEnd("\"c)
            End If
        Next
        Return String.Empty
    End Function
End Class

Friend NotInheritable Class SilaServiceHost
    Inherits ServiceBase

    Private ReadOnly _installRoot As String
    Private _supervisor As VelratoServiceSupervisor

    Public Sub New(installRoot As String)
        _installRoot = installRoot
        ServiceName = "VelratoService"
        CanStop = True
        CanShutdown = True
        CanPauseAndContinue = False
        AutoLog = True
    End Sub

    Protected Overrides Sub OnStart(args As String())
        ' The supervisor is created here rather than in the constructor, which is why the stop
        ' handlers check it for Nothing.
        _supervisor = New VelratoServiceSupervisor(_installRoot)
        _supervisor.Start()
        ZaldaTorAgentHost.Start(_installRoot)
    End Sub

    Protected Overrides Sub OnStop()
        ' Asks the service control manager for 60 more seconds to finish stopping; mono-service has
        ' no such request (Mono's ServiceBase throws NotImplementedException), so it stops as it is.
        Try
            RequestAdditionalTime(60000)
        Catch ex As NotImplementedException
        End Try
        ZaldaTorAgentHost.Stop()
        If _supervisor IsNot Nothing Then
            _supervisor.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Runs at system shutdown with the same stop order as OnStop but without asking for extra
    ''' time.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        ZaldaTorAgentHost.Stop()
        If _supervisor IsNot Nothing Then
            _supervisor.Stop()
        End If
    End Sub
End Class
