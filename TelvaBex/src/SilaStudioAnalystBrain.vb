' Runs the report-studio analyst on a thread-pool task and converts its answer into a
' SilaStudioOutcome, keeping only non-blank string suggestions. A missing answer, or a result with
' no definition, becomes a fallback note.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaStudioAnalystBrain
    Implements ISilaStudioBrain

    Public Async Function AskAsync(context As VelratoReportStudioContext, prompt As String, current As JObject, history As JArray, progress As Action(Of String), token As Threading.CancellationToken) As Threading.Tasks.Task(Of SilaStudioOutcome) Implements ISilaStudioBrain.AskAsync
        ' Task.Run unwraps the analyst's returned task, so the await below yields its outcome.
        ' ConfigureAwait(True) resumes on the captured context.
        Dim analyst = Threading.Tasks.Task.Run(Function() VelratoReportStudioAnalyst.AskAsync(context, prompt, current, history, progress, token), token).ConfigureAwait(True)
        Dim outcome = Await analyst
        If outcome Is Nothing Then
            Return SilaStudioOutcome.Note("لم أصل إلى نتيجة لهذا الطلب. اكتبه بصيغة أبسط، أو اختر تقريرًا من «تقارير جاهزة».")
        End If
        Dim suggestions = If(outcome.Suggestions, New JArray())
        ' Numbers, objects and blank strings are dropped, so an empty or null suggestion list
        ' gives an empty array.
        Dim valid = New JArray(suggestions.Where(Function(item) item.Type = JTokenType.String AndAlso Not String.IsNullOrWhiteSpace(CStr(item))))
        Select Case outcome.Kind
            Case "result"
                If outcome.Definition Is Nothing Then
                    Return SilaStudioOutcome.Note("لم أصل إلى نتيجة لهذا الطلب. اكتبه بصيغة أبسط، أو اختر تقريرًا من «تقارير جاهزة».", valid)
                End If
                Dim result = SilaStudioOutcome.Result(outcome.Definition, outcome.Message, valid)
                ' Run is not set by the Result factory, so it is copied over here.
                result.Run = outcome.Run
                Return result
            Case "question"
                Return SilaStudioOutcome.Question(outcome.Message, outcome.Choices, valid)
            ' Any kind other than "result" or "question" becomes a note. A blank message is
            ' replaced by the fallback text.
            Case Else
                Return SilaStudioOutcome.Note(If(String.IsNullOrWhiteSpace(outcome.Message), "لم أصل إلى نتيجة لهذا الطلب. اكتبه بصيغة أبسط، أو اختر تقريرًا من «تقارير جاهزة».", outcome.Message), valid)
        End Select
    End Function

End Class
