Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>The Params JSON of a print job, read by key.</summary>
Friend NotInheritable Class VelratoReportParams
    Private ReadOnly values As JObject

    ' Empty Params reads as no keys; dates stay as the text that was sent.
    Public Sub New(json As String)
        values = If(String.IsNullOrWhiteSpace(json), New JObject(),
            JsonConvert.DeserializeObject(Of JObject)(json, New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None}))
    End Sub

    ' A missing or null key reads as "".
    Default Public ReadOnly Property Item(key As String) As String
        Get
            Dim token As JToken = values(key)
            Return If(token Is Nothing OrElse token.Type = JTokenType.Null, "", CStr(token))
        End Get
    End Property
End Class
