Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class VelratoOfflineCanonicalJson

    ''' <summary>
    ''' Loads JSON text into a token tree under the rules Canonicalize reads by: date-looking
    ''' strings stay strings, duplicate names and trailing values are refused.
    ''' </summary>
    Public Shared Function ToTree(jsonText As String) As JToken
        If jsonText Is Nothing Then Throw New VelratoOfflineCanonicalException("null")
        Try
            Using reader As New JsonTextReader(New StringReader(jsonText)) With {.DateParseHandling = DateParseHandling.None, .MaxDepth = MaxDepth}
                Dim token = JToken.Load(reader, New JsonLoadSettings() With {
                    .DuplicatePropertyNameHandling = DuplicatePropertyNameHandling.Error,
                    .CommentHandling = CommentHandling.Ignore})
                If reader.Read() Then Throw New VelratoOfflineCanonicalException("trailing")
                Return token
            End Using
        Catch ex As VelratoOfflineCanonicalException
            Throw
        Catch ex As Exception
            Throw New VelratoOfflineCanonicalException("parse")
        End Try
    End Function

End Class
