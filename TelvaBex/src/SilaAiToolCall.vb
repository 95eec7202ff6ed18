''' <summary>One tool call in an assistant turn: its id, the tool's name and the arguments as JSON text.</summary>
Public NotInheritable Class SilaAiToolCall
    Public Property Id As String = ""
    Public Property Name As String = ""
    Public Property ArgumentsJson As String = ""
End Class
