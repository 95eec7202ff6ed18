Imports Newtonsoft.Json.Linq

''' <summary>A tool offered to the assistant: its name, what it does, and the JSON schema of its arguments.</summary>
Public NotInheritable Class SilaAiToolDefinition
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property ParametersSchema As JObject
End Class
