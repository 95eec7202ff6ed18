Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Sends one Messages request for Sila AI and reads the reply: its text, tool calls, stop reason and
''' token usage. The request goes to the company's own Claude key when one is set in the AI settings,
''' otherwise to the LLM gateway of the Sila cloud service this device is bound to; an administrative
''' route (the studio's admin credential) replaces both.
''' </summary>
Friend NotInheritable Class SilaAiClaudeClient

    Private Const GatewayMessagesPath As String = "v1/web/gateway/llm/messages"
    Private Const GatewayUsagePath As String = "v1/web/gateway/usage"
    Private Const TimeoutSeconds As Integer = 180

    Friend NotInheritable Class Route
        Public Property Url As String
        Public Property Bearer As String
        Public Property ApiKey As String
        Public Property IsAdministrative As Boolean
        Public Property ViaGateway As Boolean = True
    End Class

    Friend NotInheritable Class Result
        Public Property Succeeded As Boolean
        Public Property ErrorCode As String = ""
        Public Property ResetUtc As Date?
        Public Property TokenRenewedAfterRefusal As Boolean
        Public Property Text As String = ""
        Public Property Content As New JArray()
        Public Property ToolUses As New List(Of JObject)
        Public Property StopReason As String = ""
        Public Property Model As String = ""
        ''' <summary>admin, gateway or direct.</summary>
        Public Property Route As String = ""
        Public Property InputTokens As Long
        Public Property OutputTokens As Long
        Public Property CacheReadTokens As Long
        Public Property CacheWriteTokens As Long
        Public Property CostUsd As Decimal
        Public Property FirstTextMs As Long
        Public Property LatencyMs As Long
    End Class

    Private Sub New()
    End Sub

    ''' <summary>An https address without credentials, query or fragment.</summary>
    Friend Shared Function GatewayUrlAllowed(url As String) As Boolean
        Dim parsed As Uri = Nothing
        Return Uri.TryCreate(If(url, "").Trim(), UriKind.Absolute, parsed) AndAlso parsed.Scheme = Uri.UriSchemeHttps AndAlso
               parsed.UserInfo = "" AndAlso parsed.Query = "" AndAlso parsed.Fragment = "" AndAlso parsed.Host <> ""
    End Function

    ''' <summary>The company's route, or Nothing when neither a key nor a cloud service is set.</summary>
    Friend Shared Function ResolveRoute() As Route
        Dim key = VelratoAiProviderSettings.CompanyApiKey()
        If key <> "" Then
            Return New Route With {.Url = VelratoAiProviderSettings.DefaultClaudeBaseUrl & "/v1/messages", .ApiKey = key, .ViaGateway = False}
        End If
        Dim service = SilaCloudRuntime.ServiceUrl
        If String.IsNullOrWhiteSpace(service) OrElse Not GatewayUrlAllowed(service) Then Return Nothing
        Return New Route With {.Url = service.TrimEnd("/"c) & "/" & GatewayMessagesPath, .ViaGateway = True}
    End Function

    ''' <summary>The company's spending against its tier limits, read from the gateway; Nothing when the
    ''' company bills its own key or the gateway cannot be read.</summary>
    Friend Shared Function ReadUsage() As JObject
        Try
            Dim route = ResolveRoute()
            If route Is Nothing OrElse Not route.ViaGateway Then Return Nothing
            Dim address = route.Url.Substring(0, route.Url.Length - GatewayMessagesPath.Length) & GatewayUsagePath
            Using http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(20)},
                  request As New HttpRequestMessage(HttpMethod.Get, address)
                Authorize(request, route)
                Using response = http.SendAsync(request).GetAwaiter().GetResult()
                    If Not response.IsSuccessStatusCode Then Return Nothing
                    Return JObject.Parse(response.Content.ReadAsStringAsync().GetAwaiter().GetResult())
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException OrElse TypeOf ex Is Newtonsoft.Json.JsonException OrElse TypeOf ex Is InvalidOperationException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends the body and returns the reply. Failures come back as a Result with an ErrorCode
    ''' (not_configured, auth, network, timeout, overloaded, rate_limited, budget_*, refusal,
    ''' claude_error); only the caller's own cancellation is thrown. onText, when given, receives the
    ''' reply's text.
    ''' </summary>
    Friend Shared Async Function SendAsync(body As JObject, onText As Action(Of String), token As CancellationToken, route As Route) As Task(Of Result)
        Dim chosen = If(route, ResolveRoute())
        If chosen Is Nothing Then Return New Result With {.ErrorCode = "not_configured"}
        Dim outcome As New Result With {.Route = If(chosen.IsAdministrative, "admin", If(chosen.ViaGateway, "gateway", "direct"))}
        Dim payload = CType(body.DeepClone(), JObject)
        ' Fallback routing is the gateway's; the provider's own endpoint does not take it.
        If Not chosen.ViaGateway Then payload.Remove("fallbacks")
        Dim clock = Stopwatch.StartNew()
        Try
            Using http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(TimeoutSeconds)},
                  request As New HttpRequestMessage(HttpMethod.Post, chosen.Url)
                Authorize(request, chosen)
                request.Content = New StringContent(payload.ToString(Newtonsoft.Json.Formatting.None), Encoding.UTF8, "application/json")
                Using response = Await http.SendAsync(request, token).ConfigureAwait(False)
                    Dim text = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                    outcome.LatencyMs = clock.ElapsedMilliseconds
                    If Not response.IsSuccessStatusCode Then
                        ReadFailure(outcome, CInt(response.StatusCode), text)
                        Return outcome
                    End If
                    ReadReply(outcome, JObject.Parse(text))
                End Using
            End Using
        Catch ex As OperationCanceledException When token.IsCancellationRequested
            Throw
        Catch ex As TaskCanceledException
            outcome.ErrorCode = "timeout"
            Return outcome
        Catch ex As HttpRequestException
            outcome.ErrorCode = "network"
            Return outcome
        Catch ex As Newtonsoft.Json.JsonException
            outcome.ErrorCode = "claude_error"
            Return outcome
        End Try
        outcome.FirstTextMs = outcome.LatencyMs
        If outcome.Succeeded AndAlso onText IsNot Nothing AndAlso outcome.Text <> "" Then onText(outcome.Text)
        Return outcome
    End Function

    Private Shared Sub Authorize(request As HttpRequestMessage, route As Route)
        request.Headers.Add("X-Sila-Product", "Sila")
        If Not String.IsNullOrEmpty(route.Bearer) Then request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", route.Bearer)
        If Not String.IsNullOrEmpty(route.ApiKey) Then
            request.Headers.Add("x-api-key", route.ApiKey)
            request.Headers.Add("anthropic-version", "2023-06-01")
        End If
    End Sub

    Private Shared Sub ReadReply(outcome As Result, reply As JObject)
        outcome.Model = If(reply.Value(Of String)("model"), "")
        outcome.StopReason = If(reply.Value(Of String)("stop_reason"), "")
        outcome.Content = If(TryCast(reply("content"), JArray), New JArray())
        Dim text As New StringBuilder()
        For Each block In outcome.Content.OfType(Of JObject)()
            Select Case block.Value(Of String)("type")
                Case "text" : text.Append(block.Value(Of String)("text"))
                Case "tool_use" : outcome.ToolUses.Add(block)
            End Select
        Next
        outcome.Text = text.ToString()
        Dim usage = TryCast(reply("usage"), JObject)
        If usage IsNot Nothing Then
            outcome.InputTokens = If(usage.Value(Of Long?)("input_tokens"), 0L)
            outcome.OutputTokens = If(usage.Value(Of Long?)("output_tokens"), 0L)
            outcome.CacheReadTokens = If(usage.Value(Of Long?)("cache_read_input_tokens"), 0L)
            outcome.CacheWriteTokens = If(usage.Value(Of Long?)("cache_creation_input_tokens"), 0L)
        End If
        ' Only the gateway prices a call; a company key is billed on the company's own account.
        outcome.CostUsd = If(reply.Value(Of Decimal?)("cost_usd"), 0D)
        If outcome.StopReason = "refusal" Then
            outcome.ErrorCode = "refusal"
        Else
            outcome.Succeeded = True
        End If
    End Sub

    Private Shared Sub ReadFailure(outcome As Result, status As Integer, text As String)
        Dim errorType = ""
        Try
            Dim failure = TryCast(JObject.Parse(text)("error"), JObject)
            If failure IsNot Nothing Then
                errorType = If(failure.Value(Of String)("type"), "")
                outcome.ResetUtc = failure.Value(Of Date?)("reset_utc")
            End If
        Catch ex As Newtonsoft.Json.JsonException
        End Try
        If errorType.StartsWith("budget_", StringComparison.Ordinal) Then
            outcome.ErrorCode = errorType
        ElseIf status = 401 OrElse status = 403 Then
            outcome.ErrorCode = "auth"
        ElseIf status = 429 Then
            outcome.ErrorCode = "rate_limited"
        ElseIf status = 529 OrElse status = 503 OrElse errorType = "overloaded_error" Then
            outcome.ErrorCode = "overloaded"
        Else
            outcome.ErrorCode = "claude_error"
        End If
    End Sub
End Class
