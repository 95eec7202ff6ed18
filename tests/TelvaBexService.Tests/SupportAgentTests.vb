' Drives the service's support agent under a temporary service root. One test feeds PollOnce a
' single polled command and records completions through a callback. The other starts and stops the
' host the way mono-service does. Both check what was recorded in the service log under that root.
Imports System.IO
Imports System.Reflection
Imports TelvaBex.Service

''' <summary>
''' Sharing the Service root collection means no test running in parallel changes the environment
''' variable.
''' </summary>
<Collection("Service root")>
Public Class SupportAgentTests
    <Fact>
    Public Sub AgentVerifiesAPolledCommandBeforeItRunsAndCompletesIt()
        Dim temp = Path.Combine(Path.GetTempPath(), "svc-agent-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", temp)
        Try
            Dim polled As New TelvaBex.ZaldaTorCommandPollResult With {.ResultCode = "OK"}
            polled.Commands.Add(New TelvaBex.ZaldaTorCommandTicket With {
                .CommandGuid = Guid.NewGuid(), .Kind = "recipe", .PayloadJson = "{""id"":""restart-sila-service""}",
                .ExpiresUtc = Date.UtcNow.AddMinutes(5), .Signature = New Byte(255) {}, .CustomerId = 1})
            Dim id = polled.Commands(0).CommandGuid.ToString("N")
            Dim completed As New List(Of String)
            ' PollOnce takes a context on the temp root, a function returning the poll result and
            ' a completion callback. It must return 1 for the single polled command.
            Assert.Equal(1, ZaldaTorAgentHost.PollOnce(ZaldaTorAgentHost.CreateContext(temp), Function() polled,
                                                       Function(commandGuid, succeeded, resultJson)
                                                           completed.Add(commandGuid.ToString("N") & " " & succeeded & " " & resultJson)
                                                           ' The "OK" returned here is what the service log
                                                           ' records as complete=OK.
                                                           Return "OK"
                                                       End Function))
            ' The signature is not the support server's, so the recipe never runs.
            Assert.Equal({id & " False {""error"":""SIGNATURE_INVALID""}"}, completed)
            ' The last entry in the command log marks the recipe FAILED.
            Assert.Contains("|recipe|" & id & "|FAILED|", ZaldaTorCommandLog.ReadTail(1))
            Assert.Contains("AGENT_COMMAND recipe " & id & " FAILED complete=OK", File.ReadAllText(Path.Combine(temp, "logs", "service.log")))
        Finally
            Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Nothing)
            If Directory.Exists(temp) Then Directory.Delete(temp, True)
        End Try
    End Sub

    <Fact>
    Public Sub StopOnMonoStopsTheAgentAndTheSupervisor()
        Dim temp = Path.Combine(Path.GetTempPath(), "svc-stop-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", temp)
        Try
            Dim host As New SilaServiceHost(temp)
            ' As mono-service starts the service, and stops it on SIGTERM (Stop runs OnStop on Mono).
            GetType(SilaServiceHost).GetMethod("OnStart", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(host, {New String() {}})
            host.Stop()
            Dim log = File.ReadAllText(Path.Combine(temp, "logs", "service.log"))
            Assert.Contains("AGENT_STOP", log)
            ' The STOP line must be the last one written, after the agent has logged AGENT_STOP.
            Assert.EndsWith("  STOP" & Environment.NewLine, log)
        Finally
            Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Nothing)
            If Directory.Exists(temp) Then Directory.Delete(temp, True)
        End Try
    End Sub
End Class
