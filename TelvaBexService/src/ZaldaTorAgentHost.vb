Imports System.Configuration
Imports System.Threading

' Tests hand the agent a command as the channel would, and start and stop the service host.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TelvaBexService.Tests")>

''' <summary>
''' The support agent's place in the Windows service: started after the supervisor and stopped
''' before it. While it runs it asks the support command channel of the program for this
''' device's commands, verifies each one, runs it through the recipe that its kind names, logs it
''' and reports how it ended. The channel's connection is the SupportCommandConnection setting;
''' without one the agent polls nothing.
''' </summary>
Friend NotInheritable Class ZaldaTorAgentHost

    Private Const ConnectionSetting As String = "SupportCommandConnection"
    Private Shared ReadOnly PollEvery As TimeSpan = TimeSpan.FromSeconds(60)
    Private Const MaximumCommands As Integer = 5

    Private Shared _installRoot As String
    Private Shared _cancellation As CancellationTokenSource
    Private Shared _loop As Task

    Private Sub New()
    End Sub

    Public Shared Sub Start(installRoot As String)
        _installRoot = installRoot
        VelratoServicePaths.WriteLog("service", "AGENT_START root=" & installRoot)
        Dim context = CreateContext(installRoot)
        If String.IsNullOrWhiteSpace(context.CentreConnection) Then
            VelratoServicePaths.WriteLog("service", "AGENT_NO_CHANNEL")
            Return
        End If
        Dim identity As New Global.TelvaBex.ZaldaTorDeviceIdentity With {
            .AppCode = context.AppCode, .ActivationCode = context.ActivationCode,
            .DeviceFingerprint = context.DeviceFingerprint, .DeviceName = context.DeviceName,
            .ClientVersion = context.ClientVersion}
        _cancellation = New CancellationTokenSource()
        Dim token = _cancellation.Token
        ' The first poll runs at once; cancellation ends the loop during the pause.
        _loop = Task.Run(Async Function()
                             While Not token.IsCancellationRequested
                                 PollOnce(context,
                                          Function() Global.TelvaBex.ZaldaTorSqlTransport.PollSupportCommands(
                                              context.CentreConnection, identity, context.CanElevate, MaximumCommands),
                                          Function(commandGuid, succeeded, resultJson) Global.TelvaBex.ZaldaTorSqlTransport.CompleteSupportCommand(
                                              context.CentreConnection, identity, commandGuid, succeeded, resultJson, String.Empty))
                                 Try
                                     Await Task.Delay(PollEvery, token).ConfigureAwait(False)
                                 Catch canceled As OperationCanceledException
                                     Exit While
                                 End Try
                             End While
                         End Function)
    End Sub

    ''' <summary>Stops once; a second call (stop, then shutdown) does nothing.</summary>
    Public Shared Sub [Stop]()
        If _installRoot Is Nothing Then Return
        _installRoot = Nothing
        Try
            If _cancellation IsNot Nothing Then _cancellation.Cancel()
            ' A poll under way ends within the channel's connect and command timeouts.
            If _loop IsNot Nothing Then _loop.Wait(TimeSpan.FromSeconds(30))
        Catch
        End Try
        _cancellation = Nothing
        _loop = Nothing
        VelratoServicePaths.WriteLog("service", "AGENT_STOP")
    End Sub

    ''' <summary>
    ''' The context of the service's device: the channel from the setting (bounded as the program's
    ''' support profile bounds it), the device's fingerprint, the program's version and folder, and
    ''' the company connections of the service's configuration.
    ''' </summary>
    Friend Shared Function CreateContext(installRoot As String) As ZaldaTorCommandHostContext
        Dim config = VelratoServiceConnectionConfig.Load()
        Dim setting = ConfigurationManager.AppSettings(ConnectionSetting)
        Dim profile = If(String.IsNullOrWhiteSpace(setting), Nothing, Global.TelvaBex.ZaldaTorConnectionProfile.FromEnvironment(setting))
        Dim program = VelratoProgramFileIdentity.Read(installRoot)
        Return New ZaldaTorCommandHostContext With {
            .CentreConnection = If(profile IsNot Nothing AndAlso profile.IsConfigured, profile.ConnectionString, ""),
            .AppCode = "TelvaBex",
            .DeviceFingerprint = SilaMainDeviceIdentity.Fingerprint,
            .DeviceName = SilaMainDeviceIdentity.MachineName,
            .ClientVersion = If(program Is Nothing, "", program.FileVersion),
            .CanElevate = True,
            .CompanyConnectionResolver = AddressOf config.CompanyConnectionString,
            .DefaultDatabase = config.DefaultCompany,
            .ApplicationRoot = installRoot,
            .ServiceLogRoot = VelratoServicePaths.LogFolder}
    End Function

    ''' <summary>
    ''' One poll: each command the channel hands over is verified, run, logged and completed. A
    ''' failed poll or completion is logged and never thrown. Returns the number of commands.
    ''' </summary>
    Friend Shared Function PollOnce(context As ZaldaTorCommandHostContext,
                                    poll As Func(Of Global.TelvaBex.ZaldaTorCommandPollResult),
                                    complete As Func(Of Guid, Boolean, String, String)) As Integer
        Dim polled As Global.TelvaBex.ZaldaTorCommandPollResult
        Try
            polled = poll()
        Catch ex As Exception
            VelratoServicePaths.WriteLog("service", "AGENT_POLL_FAILED " & ex.GetType().Name & ": " &
                                         ex.Message.Split({ControlChars.Cr, ControlChars.Lf})(0))
            Return 0
        End Try
        VelratoServicePaths.WriteLog("service", "AGENT_POLL " & polled.ResultCode & " commands=" & polled.Commands.Count)
        For Each sent In polled.Commands
            Dim ticket As New ZaldaTorCommandTicket With {
                .CommandGuid = sent.CommandGuid, .Kind = sent.Kind, .PayloadJson = sent.PayloadJson,
                .Elevated = sent.Elevated, .ExpiresUtc = sent.ExpiresUtc, .Signature = sent.Signature,
                .TicketId = sent.TicketId, .CustomerId = sent.CustomerId, .TargetDeviceId = sent.TargetDeviceId,
                .RequestedUtc = sent.RequestedUtc}
            Dim result = Run(context, ticket)
            ZaldaTorCommandLog.Append(ticket.Kind, ticket.CommandGuid, If(result.Succeeded, "OK", "FAILED"), result.ResultJson)
            Try
                VelratoServicePaths.WriteLog("service", "AGENT_COMMAND " & ticket.Kind & " " & ticket.CommandGuid.ToString("N") & " " &
                                             If(result.Succeeded, "OK", "FAILED") & " complete=" &
                                             complete(ticket.CommandGuid, result.Succeeded, result.ResultJson))
            Catch ex As Exception
                VelratoServicePaths.WriteLog("service", "AGENT_COMPLETE_FAILED " & ticket.CommandGuid.ToString("N") & " " & ex.GetType().Name)
            End Try
        Next
        Return polled.Commands.Count
    End Function

    ''' <summary>
    ''' A command runs only with a valid signature that has not expired; its kind names the recipe
    ''' that runs it, and a kind the service doesn't know goes to the context's own executor.
    ''' </summary>
    Friend Shared Function Run(context As ZaldaTorCommandHostContext, ticket As ZaldaTorCommandTicket) As ZaldaTorCommandResult
        Dim refusal = ZaldaTorCommandVerifier.Check(ticket, DateTime.UtcNow)
        If refusal IsNot Nothing Then Return ZaldaTorCommandResult.Failure(refusal)
        Dim payload = ZaldaTorCommandPayload.Parse(ticket.PayloadJson)
        Try
            Select Case ticket.Kind
                Case VelratoNamedSupportDiagnostic.CommandKind
                    Return VelratoNamedSupportDiagnostic.Execute(context, ticket)
                Case VelratoGuardedRemedy.SqlKind
                    Return VelratoGuardedRemedy.ExecuteSql(context, payload)
                Case VelratoGuardedRemedy.RecipeKind
                    Return VelratoGuardedRemedy.ExecuteRecipe(context, payload)
                Case VelratoGuardedRemedy.ScanLogsKind
                    Return VelratoGuardedRemedy.ExecuteScanLogs(context, payload)
                Case Else
                    If context.CustomExecutor IsNot Nothing Then Return context.CustomExecutor.Invoke(ticket, payload)
                    Return ZaldaTorCommandResult.Failure("COMMAND_KIND_UNKNOWN", ticket.Kind)
            End Select
        Catch ex As Exception
            ' Only the exception type name leaves the device.
            Return ZaldaTorCommandResult.Failure("COMMAND_FAILED", ex.GetType().Name)
        End Try
    End Function
End Class
