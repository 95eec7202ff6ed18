Imports System.Threading
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio

    ' The run whose file is already stored for sending; a run is stored once.
    Private capturedRun As Guid

    ' Saves the composed report in the library as a new revision of the open report.
    Private Async Function DoSave(definitionText As String) As Task
        Dim definition = JObject.Parse(definitionText)
        Dim payload As New JObject From {
            {"report_id", reportId},
            {"expected_revision", revision},
            {"title", If(CStr(definition("title")), "")},
            {"definition", definition}}
        Dim ctx = context
        Dim saved = Await Task.Run(Function() SilaReportStudioRepository.Execute(ctx, "save", payload, Guid.NewGuid()), lifetime.Token)
        If IsDisposed Then Return
        ReadIdentity(saved)
        libraryLoaded = False
        Status("حُفظ التقرير في «تقاريري».")
    End Function

    ' Asks the brain; a result is run and shown, a question shows its choices. Returns the reply.
    Private Async Function DoSend(user As String, token As CancellationToken) As Task(Of String)
        Dim outcome = Await brain.AskAsync(context, user, CurrentForBrain(), New JArray(history), AddressOf ReportStep, token)
        If IsDisposed Then Return ""
        ApplySuggestions(outcome.Suggestions)
        Select Case outcome.Kind
            Case "result"
                Await RunDefinitionAsync(outcome.Definition, outcome.Message, token, outcome.Run)
            Case "question"
                ShowChoices(outcome.Message, outcome.Choices)
        End Select
        Return outcome.Message
    End Function

    ' Opens a saved report from the library and runs it.
    Private Async Function OpenReportAsync(id As Long) As Task
        Dim ctx = context
        Dim saved = Await Task.Run(Function() SilaReportStudioRepository.Execute(ctx, "get", New JObject From {{"report_id", id}}), lifetime.Token)
        If IsDisposed Then Return
        Dim definition = TryCast(saved("definition"), JObject)
        If definition Is Nothing Then Throw New ArgumentException("تعريف التقرير المحفوظ غير متاح.")
        ReadIdentity(saved)
        currentDefinition = definition
        ShowParameters(definition)
        Await RunDefinitionAsync(definition, Nothing, lifetime.Token)
    End Function

    ' Writes the rendered report to a file the user picks.
    Private Async Function ExportAsync(pdf As Boolean) As Task
        Await EnsureRenderedAsync()
        If IsDisposed OrElse rendered Is Nothing Then Return
        Using dialog As New SaveFileDialog With {
            .Filter = If(pdf, "PDF|*.pdf", "Excel|*.xlsx"),
            .FileName = "SilaReport-" & rendered.RunID.ToString("N") & If(pdf, ".pdf", ".xlsx")}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            IO.File.WriteAllBytes(dialog.FileName, If(pdf, rendered.Pdf, rendered.Xlsx))
        End Using
        Status("حُفظ الملف.")
    End Function

    ' Stores the rendered file once, then queues it for the chosen account.
    Private Async Function SendWhatsAppAsync(runKey As Guid, definitionKey As String, accountKeyText As String, items As JObject) As Task
        Dim output = rendered
        If output Is Nothing OrElse output.RunID <> runKey OrElse output.DefinitionHash <> definitionKey Then
            Throw New ArgumentException("تغيّر التقرير. اختر الحساب من جديد ثم أرسل.")
        End If
        Dim ctx = context
        Dim store = capturedRun <> runKey
        Dim result = Await Task.Run(Function()
                                        If store Then SilaReportStudioDelivery.Capture(ctx, output)
                                        Return SilaReportStudioDelivery.Send(ctx, items)
                                    End Function, lifetime.Token)
        capturedRun = runKey
        If IsDisposed Then Return
        DeliveryStatusLabel.Text = CStr(result("message"))
        Status("أرسل التقرير إلى الحساب " & accountKeyText & ".")
    End Function

End Class
