' SilaStudioOutcome is the reply a studio brain returns: a result with a definition, a question
' with choices, or a plain message, each with suggestions. Its factories swap a null message for
' "" and null arrays for empty ones. SilaStudioScriptedBrain replays outcomes queued in advance in
' FIFO order, records every prompt it receives, and reports its stored steps through the progress
' callback.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaStudioOutcome

    Public Property Kind As String
    Public Property Definition As JObject
    Public Property Message As String
    Public Property Choices As JArray
    Public Property Suggestions As JArray
    Public Property Run As VelratoReportRunResult

    Friend Shared Function Result(definition As JObject, message As String, Optional suggestions As JArray = Nothing) As SilaStudioOutcome
        ' A result always gets an empty Choices array; Run stays Nothing until the caller sets it.
        Return New SilaStudioOutcome With {.Kind = "result", .Definition = definition, .Message = If(message, ""), .Choices = New JArray(), .Suggestions = If(suggestions, New JArray())}
    End Function

    Friend Shared Function Question(message As String, Optional choices As JArray = Nothing, Optional suggestions As JArray = Nothing) As SilaStudioOutcome
        Return New SilaStudioOutcome With {.Kind = "question", .Message = If(message, ""), .Choices = If(choices, New JArray()), .Suggestions = If(suggestions, New JArray())}
    End Function

    Friend Shared Function Note(message As String, Optional suggestions As JArray = Nothing) As SilaStudioOutcome
        ' Note uses Kind "message", so callers that branch on Kind see "message", not "note".
        Return New SilaStudioOutcome With {.Kind = "message", .Message = If(message, ""), .Choices = New JArray(), .Suggestions = If(suggestions, New JArray())}
    End Function

End Class

Friend NotInheritable Class SilaStudioScriptedBrain
    Implements ISilaStudioBrain

    ''' <summary>
    ''' Dequeued in the order enqueued; each AskAsync call consumes at most one outcome.
    ''' </summary>
    Private ReadOnly queue As New Queue(Of SilaStudioOutcome)
    Friend ReadOnly Prompts As New List(Of String)
    Friend ReadOnly Steps As New List(Of String)

    Friend Sub EnqueueResult(definition As JObject, message As String, suggestions As JArray)
        queue.Enqueue(SilaStudioOutcome.Result(definition, message, suggestions))
    End Sub

    Friend Sub EnqueueQuestion(message As String, choices As JArray)
        queue.Enqueue(SilaStudioOutcome.Question(message, choices))
    End Sub

    Friend Sub EnqueueMessage(message As String)
        queue.Enqueue(SilaStudioOutcome.Note(message))
    End Sub

    Friend Sub AddStep(text As String)
        Steps.Add(text)
    End Sub

    Public Function AskAsync(context As VelratoReportStudioContext, prompt As String, current As JObject, history As JArray, progress As Action(Of String), token As Threading.CancellationToken) As Threading.Tasks.Task(Of SilaStudioOutcome) Implements ISilaStudioBrain.AskAsync
        ' The prompt is recorded even when the queue is empty or progress is Nothing.
        Prompts.Add(prompt)
        If progress IsNot Nothing Then
            ' Every stored step is reported on each call, not only once.
            For Each step1 In Steps
                progress(step1)
            Next
        End If
        ' With an empty queue, a fixed note is returned instead of throwing from Dequeue. The task
        ' is already completed, so the token is never observed.
        Return Threading.Tasks.Task.FromResult(If(queue.Count = 0, SilaStudioOutcome.Note("لا يوجد رد مجهز."), queue.Dequeue()))
    End Function

End Class
