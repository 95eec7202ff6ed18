' Chat provider contract: a name, a default model, and ChatAsync taking a system prompt, message
' list, tool definitions and options, returning a VelratoAiChatResult task.
Imports System.Threading

Public Interface ISilaAiProvider
    ReadOnly Property ProviderName As String
    ReadOnly Property DefaultModel As String
    Function ChatAsync(ByVal systemPrompt As String, ByVal messages As IList(Of VelratoAiChatMessage), ByVal tools As IList(Of SilaAiToolDefinition), ByVal options As VelratoAiChatOptions, ByVal cancellationToken As CancellationToken) As Task(Of VelratoAiChatResult)
End Interface
