' Runs the service program's Main against an empty install root. It checks the exit code 2, the
' error code written to standard error and the log line under the service root.
Imports System.IO
Imports TelvaBex.Service

''' <summary>
''' The Service root collection keeps this class from running in parallel with the other class that
''' sets VELRATO_SERVICE_ROOT.
''' </summary>
<Collection("Service root")>
Public Class ServiceStartTests
    <Fact>
    Public Sub MainRefusesAnInstallRootWithoutTheProgram()
        Dim temp = Path.Combine(Path.GetTempPath(), "svc-start-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(temp)
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Path.Combine(temp, "service"))
        Dim errors As New StringWriter()
        Dim previous = Console.Error
        Console.SetError(errors)
        Try
            Dim code = SilaServiceProgram.Main({"--console", "--once", "--install-root", temp})
            Assert.Equal(2, code)
            Assert.Contains("SILA_SERVICE_BAD_INSTALL_ROOT", errors.ToString())
            Assert.Contains("BAD_INSTALL_ROOT " & temp, File.ReadAllText(Path.Combine(temp, "service", "logs", "service.log")))
        Finally
            Console.SetError(previous)
            Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Nothing)
            Directory.Delete(temp, True)
        End Try
    End Sub
End Class
