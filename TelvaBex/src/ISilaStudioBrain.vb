' Asks with a report context, a prompt, the current JSON object and a JSON history array,
' reporting text progress; cancellable.
Imports System.Threading

Friend Interface ISilaStudioBrain
    Function AskAsync(ByVal context As VelratoReportStudioContext, ByVal prompt As String, ByVal current As Newtonsoft.Json.Linq.JObject, ByVal history As Newtonsoft.Json.Linq.JArray, ByVal progress As Action(Of String), ByVal token As CancellationToken) As Task(Of SilaStudioOutcome)
End Interface
