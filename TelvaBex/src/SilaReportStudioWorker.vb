' Handles one queued report-studio request per call. It claims the request from SQL Server under a
' lease, rebuilds the requesting web session's context and dispatches on the request's action. It
' then writes back either the result JSON or a classified failure under the same lease token.
' Report renders and template previews each run on a dedicated STA background thread, bridged back
' to the async flow through a TaskCompletionSource. Generated PDF and XLSX files are stored
' through an artifact-authority snapshot taken before any work; the report-producing branches
' check that snapshot is still current before storing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only shared members; the private constructor prevents instances.
''' </summary>
Friend NotInheritable Class SilaReportStudioWorker
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stores the rendered PDF and XLSX under one base name built from the run ID's 32-digit "N"
    ''' form. It returns a two-element array, PDF first, carrying the print job IDs that the store
    ''' handed back.
    ''' </summary>
    Private Shared Function StoreArtifacts(authority As SilaAiArtifactAuthority.Snapshot, definition As JObject, output As VelratoReportStudioRendered) As JArray
        Dim source = CType(definition("source"), JObject)
        ' Origin is "kind:" followed by dataset_id, else report_key, else kind again; {kind:"k",
        ' dataset_id:"7"} gives "k:7", while {kind:"k"} alone gives "k:k".
        Dim origin = CStr(source("kind")) & ":" & If(CStr(source("dataset_id")), If(CStr(source("report_key")), CStr(source("kind"))))
        Dim fileName = "SilaReport-" & output.RunID.ToString("N")
        Dim pdfJob = SilaAiArtifactAuthority.Store(authority, output.Pdf, fileName & ".pdf", "pdf", origin, 0L, 0L, output.RunID, output.DefinitionHash)
        Dim xlsxJob = SilaAiArtifactAuthority.Store(authority, output.Xlsx, fileName & ".xlsx", "xlsx", origin, 0L, 0L, output.RunID, output.DefinitionHash)
        Return New JArray(New JObject(New JProperty("print_job_id", pdfJob.ToString("D")), New JProperty("file_name", fileName & ".pdf"), New JProperty("format", "pdf"), New JProperty("caption", "تقرير سيلا PDF")),
                          New JObject(New JProperty("print_job_id", xlsxJob.ToString("D")), New JProperty("file_name", fileName & ".xlsx"), New JProperty("format", "xlsx"), New JProperty("caption", "تقرير سيلا Excel")))
    End Function

    ''' <summary>
    ''' Runs the template preview on its own background STA thread and completes the returned task
    ''' from that thread. Cancellation is checked only before rendering starts, not while it runs.
    ''' </summary>
    Private Shared Function TemplatePreviewAsync(context As VelratoReportStudioContext, target As VelratoReportStudioTemplates.Target, xml As Byte(), token As Threading.CancellationToken) As Task(Of Byte())
        ' RunContinuationsAsynchronously keeps the awaiting code from continuing inline on the
        ' render thread when SetResult is called.
        Dim source As New TaskCompletionSource(Of Byte())(TaskCreationOptions.RunContinuationsAsynchronously)
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   token.ThrowIfCancellationRequested()
                                                   ' The actor scope is entered on this thread itself
                                                   ' rather than relying on the scope the caller holds
                                                   ' on its own thread.
                                                   Using SilaReportStudioService.EnterActor(context)
                                                       source.SetResult(SilaReportStudioTemplatePreview.Render(context, target, xml, Nothing))
                                                   End Using
                                               Catch ex As Exception
                                                   ' Any failure, including cancellation, is handed to
                                                   ' the awaiting caller instead of escaping the
                                                   ' thread.
                                                   source.SetException(ex)
                                               End Try
                                           End Sub) With {.IsBackground = True}
        worker.SetApartmentState(Threading.ApartmentState.STA) : worker.Start()
        Return source.Task
    End Function

    ''' <summary>
    ''' Same thread-and-completion pattern as the template preview, used for the full report render
    ''' whose output supplies Pdf, Xlsx, Json, RunID and DefinitionHash.
    ''' </summary>
    Private Shared Function RenderAsync(context As VelratoReportStudioContext, definition As JObject, run As VelratoReportRunResult, token As Threading.CancellationToken) As Task(Of VelratoReportStudioRendered)
        Dim source As New TaskCompletionSource(Of VelratoReportStudioRendered)(TaskCreationOptions.RunContinuationsAsynchronously)
        Dim worker As New Threading.Thread(Sub()
            Try
                token.ThrowIfCancellationRequested()
                Using SilaReportStudioService.EnterActor(context)
                    source.SetResult(VelratoReportStudioRenderer.Render(context, definition, run))
                End Using
            Catch ex As Exception
                source.SetException(ex)
            End Try
        End Sub) With {.IsBackground = True}
        worker.SetApartmentState(Threading.ApartmentState.STA) : worker.Start() : Return source.Task
    End Function

    ''' <summary>
    ''' The source argument is a connection string. Returns False when the claim procedure is
    ''' absent, nothing is claimed or claiming throws. Once a request is claimed, it returns True
    ''' whether processing succeeded or failed.
    ''' </summary>
    Friend Shared Async Function ProcessNextAsync(source As String, token As Threading.CancellationToken) As Task(Of Boolean)
        Dim requestID As Guid, leaseToken As Guid
        Dim request As DataRow = Nothing
        Try
            Using connection As New SqlConnection(source)
                connection.Open()
                ' Checks that the claim procedure exists, so a database without it yields False
                ' instead of an exception each poll.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT CASE WHEN OBJECT_ID(N'sila_web.report_studio_claim',N'P') IS NULL THEN 0 ELSE 1 END"), CultureInfo.InvariantCulture) = 0 Then Return False
                ' Each call claims as a fresh worker GUID with a 600-second lease. The claimed row
                ' supplies RequestID, LeaseToken, SessionID, UserNo, Action and Payload.
                Dim table = VelratoStoreRepository.Table(connection, Nothing, "EXEC sila_web.report_studio_claim @WorkerID=@worker,@LeaseSeconds=600", "@worker", Guid.NewGuid())
                If table.Rows.Count = 0 Then Return False
                request = table.Rows(0)
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Worker.Claim", "", Nothing)
            Return False
        End Try
        ' Every path that leaves request unset has already returned, so the row is present here.
        ' These two IDs are what the complete and fail procedures need.
        requestID = CType(request("RequestID"), Guid) : leaseToken = CType(request("LeaseToken"), Guid)
        Try
            token.ThrowIfCancellationRequested()
            Dim sessionId = CType(request("SessionID"), Guid)
            Dim context = VelratoReportStudioContext.CaptureWeb(source, sessionId)
            ' The captured session must be valid and must belong to the same user number stored
            ' with the request; otherwise the request ends as DENIED.
            If Not context.CaptureValid OrElse context.Actor <> Convert.ToInt64(request("UserNo"), CultureInfo.InvariantCulture) Then Throw New UnauthorizedAccessException("جلسة الطلب غير صالحة.")
            ' Snapshot taken before any work, so later IsCurrent checks can detect a scope change
            ' that happens during rendering.
            Dim artifacts = SilaAiArtifactAuthority.Capture(source, context.Actor, sessionId)
            Dim payload = JObject.Parse(CStr(request("Payload"))), action = CStr(request("Action"))
            Dim result As JObject
            Using SilaReportStudioService.EnterActor(context)
                Select Case action
            Case "send_whatsapp" : result = SilaReportStudioDelivery.Send(context, payload)
            Case "catalog" : result = SilaReportStudioService.Catalog(context)
            Case "generate" : result = Await SilaReportStudioService.GenerateAsync(context, CStr(payload("prompt")), TryCast(payload("definition"), JObject), token, TryCast(payload("dialogue"), JObject), requestID, TryCast(payload("history"), JArray)).ConfigureAwait(False)
            Case "analyze"
                Dim analyst = Await VelratoReportStudioAnalyst.AskAsync(context, CStr(payload("prompt")), TryCast(payload("definition"), JObject), TryCast(payload("history"), JArray), Nothing, token).ConfigureAwait(False)
                result = New JObject(New JProperty("kind", analyst.Kind), New JProperty("message", If(analyst.Message, "")), New JProperty("choices", If(analyst.Choices, New JArray())), New JProperty("suggestions", If(analyst.Suggestions, New JArray())))
                ' Files are rendered only for a successful "result" answer carrying both a
                ' definition and a run; otherwise the reply holds just kind, message, choices and
                ' suggestions.
                If analyst.Kind = "result" AndAlso analyst.Definition IsNot Nothing AndAlso analyst.Run IsNot Nothing AndAlso analyst.Run.Ok Then
                    Dim rendered = Await RenderAsync(context, analyst.Definition, analyst.Run, token).ConfigureAwait(False)
                    If Not SilaAiArtifactAuthority.IsCurrent(artifacts) Then Throw New UnauthorizedAccessException("تغير نطاق البيانات أثناء إعداد الملفات.")
                    ' Rendered JSON values are deep-cloned in, replacing any same-named keys
                    ' already set above.
                    For Each propertyItem In rendered.Json.Properties() : result(propertyItem.Name) = propertyItem.Value.DeepClone() : Next
                    result("artifacts") = StoreArtifacts(artifacts, analyst.Definition, rendered)
                    result("badge") = SilaReportStudioReconcile.Badge(analyst.Definition)
                    result("reconciliation") = SilaReportStudioReconcile.Line(context, analyst.Run, token)
                End If
            Case "dialogue_get", "dialogue_cancel"
                Dim dialogueId = Guid.Empty
                ' A missing dialogue_id leaves Guid.Empty, but one that is present and unparsable
                ' or all-zero is rejected.
                If payload("dialogue_id") IsNot Nothing AndAlso (Not Guid.TryParse(CStr(payload("dialogue_id")), dialogueId) OrElse dialogueId = Guid.Empty) Then Throw New ArgumentException("معرف الطلب غير صالح.")
                If action = "dialogue_get" Then
                    result = SilaReportStudioDialogue.Read(context, dialogueId)
                    Exit Select
                End If
                ' Cancel requires an integer JSON revision; a string such as "3" fails the type
                ' check.
                If payload("revision") Is Nothing OrElse payload("revision").Type <> JTokenType.Integer Then Throw New ArgumentException("افتح آخر نسخة من الطلب.")
                result = SilaReportStudioDialogue.Cancel(context, dialogueId, payload.Value(Of Integer)("revision"))
            Case "save", "share", "restore", "favorite"
                result = SilaReportStudioRepository.Execute(context, action, payload, requestID)
            Case "template_get"
                result = VelratoReportStudioTemplates.PublicRead(context, payload)
            Case "template_save"
                result = VelratoReportStudioTemplates.Save(context, payload, requestID)
            Case "template_restore"
                result = VelratoReportStudioTemplates.Restore(context, payload, requestID)
            Case "template_preview"
                Dim target = VelratoReportStudioTemplates.Resolve(context, CStr(payload("report_name")), payload.Value(Of Long)("sheet_id")), saved = CType(VelratoReportStudioTemplates.Read(context, target, Nothing)("template"), JObject)
                ' Optimistic check: a client revision that differs from the saved one raises
                ' DBConcurrencyException, which is reported as CONFLICT.
                If payload("revision") IsNot Nothing AndAlso payload.Value(Of Long)("revision") <> saved.Value(Of Long)("revision") Then Throw New DBConcurrencyException("تغير القالب؛ حدّث الإصدار الحالي.")
                ' The saved layout is base64 text; an optional layout patch changes only these
                ' decoded bytes for the preview, not the saved template.
                Dim xml = Convert.FromBase64String(CStr(saved("layout_xml")))
                If payload("layout") IsNot Nothing Then xml = SilaReportStudioTemplateXml.Patch(xml, TryCast(payload("layout"), JObject))
                Dim output = Await TemplatePreviewAsync(context, target, xml, token).ConfigureAwait(False)
                Dim previewRunID = Guid.NewGuid(), fileName = "SilaTemplate-" & previewRunID.ToString("N") & ".pdf"
                ' Preview files get their own run ID, a "template:" origin, the sheet number and
                ' an empty definition hash.
                Dim previewJob = SilaAiArtifactAuthority.Store(artifacts, output, fileName, "pdf", "template:" & target.ReportName, target.Sheet, 0L, previewRunID, "")
                result = New JObject(New JProperty("run_id", previewRunID.ToString("D")), New JProperty("artifacts", New JArray(New JObject(New JProperty("print_job_id", previewJob.ToString("D")), New JProperty("file_name", fileName), New JProperty("format", "pdf"), New JProperty("caption", "معاينة قالب سيلا")))))
            Case "preview", "run"
                Dim definition = TryCast(payload("definition"), JObject)
                If action = "run" Then
                    ' "run" loads the saved definition with the same payload and deep-clones it,
                    ' so merging filters cannot alter the object that the repository returned.
                    Dim saved = TryCast(SilaReportStudioRepository.Execute(context, "get", payload, Nothing)("definition"), JObject)
                    If saved Is Nothing Then Throw New ArgumentException("تعريف التقرير المحفوظ غير متاح.")
                    definition = CType(saved.DeepClone(), JObject)
                    If payload("params") IsNot Nothing Then
                        If TypeOf payload("params") IsNot JObject Then Throw New ArgumentException("مرشحات التشغيل غير صالحة.")
                        Dim sourceDefinition = CType(definition("source"), JObject), sourceParams = TryCast(sourceDefinition("params"), JObject)
                        If sourceParams Is Nothing Then sourceParams = New JObject() : sourceDefinition("params") = sourceParams
                        ' Each supplied filter overwrites the same-named key in source.params and
                        ' leaves other keys alone; saved {a:1, b:2} with payload {b:5} runs with
                        ' {a:1, b:5}.
                        For Each filter As JProperty In CType(payload("params"), JObject).Properties() : sourceParams(filter.Name) = filter.Value.DeepClone() : Next
                    End If
                End If
                SilaReportStudioService.Validate(context, definition)
                Dim run = SilaReportStudio.Run(context, definition, token)
                ' A failed run surfaces as InvalidOperationException, which falls to REPORT_FAILED
                ' with the generic message.
                If Not run.Ok Then Throw New InvalidOperationException(run.Message)
                Dim rendered = Await RenderAsync(context, definition, run, token).ConfigureAwait(False)
                If Not SilaAiArtifactAuthority.IsCurrent(artifacts) Then Throw New UnauthorizedAccessException("تغير نطاق البيانات أثناء إعداد الملفات.")
                ' The rendered JSON object itself becomes the reply and is then extended with
                ' artifacts, badge and reconciliation.
                result = rendered.Json
                result("artifacts") = StoreArtifacts(artifacts, definition, rendered)
                result("badge") = SilaReportStudioReconcile.Badge(definition)
                result("reconciliation") = SilaReportStudioReconcile.Line(context, run, token)
            Case Else
                Throw New ArgumentException("عملية الاستوديو غير مدعومة.")
                End Select
            End Using
            ' Cancellation and the actor demand are rechecked after the work, so a request
            ' cancelled or de-authorised meanwhile is recorded as failed rather than completed.
            token.ThrowIfCancellationRequested()
            SilaReportStudioService.Demand(context)
            Using connection As New SqlConnection(source)
                connection.Open()
                ' Completion is keyed by the lease token; the result and the authority metadata
                ' are sent as compact JSON.
                VelratoStoreRepository.Exec(connection, Nothing, "EXEC sila_web.report_studio_complete @RequestID=@request,@LeaseToken=@lease,@ResultJson=@result,@AuthorityJson=@authority",
                    "@request", requestID, "@lease", leaseToken, "@result", result.ToString(Newtonsoft.Json.Formatting.None), "@authority", SilaAiArtifactAuthority.ToMetadata(artifacts).ToString(Newtonsoft.Json.Formatting.None))
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Worker", "", Nothing)
            ' Checked in order: UnauthorizedAccess or SQL 51433 gives DENIED, DBConcurrency or
            ' 51411 gives CONFLICT, ArgumentException (subclasses included) or 51410 gives
            ' INVALID_DEFINITION, OperationCanceled gives CANCELLED, and anything else gives
            ' REPORT_FAILED.
            Dim sql = TryCast(ex, SqlException), code = If(TypeOf ex Is UnauthorizedAccessException, "DENIED", If(sql IsNot Nothing AndAlso sql.Number = 51433, "DENIED", If(TypeOf ex Is DBConcurrencyException OrElse (sql IsNot Nothing AndAlso sql.Number = 51411), "CONFLICT", If(TypeOf ex Is ArgumentException OrElse (sql IsNot Nothing AndAlso sql.Number = 51410), "INVALID_DEFINITION", If(TypeOf ex Is OperationCanceledException, "CANCELLED", "REPORT_FAILED")))))
            ' The raw message is shown only for the two exact denial texts and for
            ' ArgumentException; SQL 51410, CANCELLED, REPORT_FAILED and other denials receive
            ' fixed generic texts.
            Dim message = If(code = "DENIED", If(TypeOf ex Is UnauthorizedAccessException AndAlso (String.Equals(ex.Message, "الاستعلام الحر متاح لمدير النظام الأصلي فقط على جهاز سيلا.", StringComparison.Ordinal) OrElse String.Equals(ex.Message, "التقارير المبنية على استعلام حر لا تُشارك.", StringComparison.Ordinal)), ex.Message, "تغيرت الصلاحيات أو انتهت الجلسة؛ أعد الطلب."), If(code = "CONFLICT", "تغير التقرير أو القالب منذ فتحه؛ حدّث الإصدار قبل الحفظ.", If(code = "INVALID_DEFINITION" AndAlso TypeOf ex Is ArgumentException, ex.Message, "تعذر إكمال التقرير. راجع المرشحات أو أعد المحاولة.")))
            Try
                Using connection As New SqlConnection(source)
                    connection.Open()
                    VelratoStoreRepository.Exec(connection, Nothing, "EXEC sila_web.report_studio_fail @RequestID=@request,@LeaseToken=@lease,@Code=@code,@Message=@message", "@request", requestID, "@lease", leaseToken, "@code", code, "@message", message)
                End Using
            Catch failure As Exception
                VelratoFailureDiagnostics.Capture(failure, "ReportStudio.Worker.Fail", "", Nothing)
            End Try
        End Try
        ' True means a request was claimed and handled, so a caller can keep polling until False.
        Return True
    End Function
End Class
