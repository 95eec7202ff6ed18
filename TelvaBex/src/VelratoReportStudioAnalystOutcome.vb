' Plain data holder pairing a kind, defaulting to "message", with optional JSON definition, run
' result, text and arrays, plus call counts, cost and elapsed time.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class VelratoReportStudioAnalystOutcome

  Public Property Kind As String = "message"
  Public Property Definition As JObject
  Public Property Run As VelratoReportRunResult
  Public Property Message As String = ""
  ''' <summary>
  ''' Choices and Suggestions start as empty arrays, not Nothing, so callers can iterate them
  ''' straight away.
  ''' </summary>
  Public Property Choices As JArray = New JArray()
  Public Property Suggestions As JArray = New JArray()

  Public Property ModelCalls As Integer
  Public Property ToolCalls As Integer
  Public Property CostUsd As Decimal
  Public Property ElapsedMs As Long

End Class
