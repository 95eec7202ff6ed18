' Validates and runs free-form SQL analysis queries for the report studio, but only for callers
' whose access evaluation allows AI generation. Validate sends the SQL through the SQL guard
' against the context's pack catalogue. It then checks that every requested column and summed
' metric matches a guard result column. Run takes its date range either from the definition's
' period or from strict date_from/date_to params, and executes the query through the pack runner
' with a fixed timeout. It then materializes the table and marks up the preview JSON with an
' unverified state, a label and a provenance block, which SilaReportStudioReconcile.Line later
' reads. ResultMetadata supplies the synthetic dataset metadata used for materialization.
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaReportStudioAnalysis

    ''' <summary>
    ''' Query timeout handed to the pack runner on every Run.
    ''' </summary>
    Friend Const TimeoutSeconds As Integer = 30

    ''' <summary>
    ''' Used both as the exception text in Validate and as the DENIED message returned by Run.
    ''' </summary>
    Friend Const DenialText As String = "التحليل الحر متاح لمن له صلاحية سيلا AI."

    ''' <summary>
    ''' Added to the preview's validation messages and to the metadata notes, so the result is
    ''' labelled as analysis in both places.
    ''' </summary>
    Friend Const LabelText As String = "تحليل حر كتبه سيلا AI على بيانات سيلا الموثقة؛ ليس تقرير سيلا رسميًا."

    ''' <summary>
    ''' Private constructor so the class, which has only shared members, is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any exception from the access evaluation is swallowed and treated as denial, so callers only
    ''' ever see True or False.
    ''' </summary>
    Friend Shared Function Available(context As VelratoReportStudioContext) As Boolean
        If context Is Nothing OrElse Not context.CaptureValid Then Return False
        Try
            Return SilaReportStudioAccess.Evaluate(context, False).CanGenerateAi
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Throws UnauthorizedAccessException when access is denied, and ArgumentException when the
    ''' guard rejects the SQL or a column or metric is not in the guard's result.
    ''' </summary>
    Friend Shared Sub Validate(context As VelratoReportStudioContext,
                               definition As VelratoReportDefinition)
        If Not Available(context) Then Throw New UnauthorizedAccessException(DenialText)
        Dim verdict As SilaReportStudioSqlGuard.Verdict
        ' The guard check runs inside the actor scope, and the Using block ends that scope before
        ' the verdict is inspected.
        Using SilaReportStudioService.EnterActor(context)
            verdict = SilaReportStudioSqlGuard.Check(
                definition.FreeQuerySql, SilaReportStudioPacks.GuardCatalogue(context))
        End Using
        If Not verdict.Ok Then Throw New ArgumentException(verdict.Message)
        ' Names are matched ordinally, so case matters, and two result columns with the same name
        ' make ToDictionary throw ArgumentException.
        Dim byName = verdict.Columns.ToDictionary(
            Function(column As SilaReportStudioSqlGuard.ResultColumn) column.Name, StringComparer.Ordinal)
        For Each column In definition.Columns
            If Not byName.ContainsKey(column.Key) Then
                Throw New ArgumentException("العمود " & column.Key & " ليس من أعمدة ناتج الاستعلام.")
            End If
        Next
        For Each metric In definition.Metrics
            ' A metric must both exist and be additive, so an existing non-additive column is
            ' rejected just like a missing one.
            If Not byName.ContainsKey(metric.Key) OrElse Not byName(metric.Key).Additive Then
                Throw New ArgumentException("العمود " & metric.Key & " لا يُجمع أسفل الجدول.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Most failures come back as a result with an error code rather than as an exception, while a
    ''' cancelled token still throws.
    ''' </summary>
    Friend Shared Function Run(ctx As VelratoReportStudioContext,
                               definition As VelratoReportDefinition,
                               token As System.Threading.CancellationToken) As VelratoReportRunResult
        ' Access is checked before cancellation and before the definition itself, so a denied
        ' caller always gets DENIED.
        If Not Available(ctx) Then Return Failed("DENIED", DenialText)
        token.ThrowIfCancellationRequested()
        If definition Is Nothing OrElse
                String.IsNullOrWhiteSpace(definition.FreeQuerySql) Then
            Return Failed("INVALID_DEFINITION", "sql مطلوب للتحليل الحر.")
        End If
        Dim problems As New List(Of String)
        Dim dateFrom As Date? = Nothing
        Dim dateTo As Date? = Nothing
        ' A period, when present, takes precedence and the date_from/date_to params are then
        ' ignored.
        If definition.Period IsNot Nothing Then
            Dim yearStart As Date? = Nothing
            ' A failure reading the program year start is ignored, and Resolve is then called with
            ' no year start.
            Try
                Dim programYearStart = SilaSchemaCatalog.GetProgramYearStartDate()
                If programYearStart.HasValue Then yearStart = programYearStart.Value
            Catch
            End Try
            Dim range = definition.Period.Resolve(Date.Today, yearStart)
            ' A range whose start is Date.MinValue means no range, so both dates stay Nothing and
            ' are reported as null in the provenance.
            If range.Key <> Date.MinValue Then
                dateFrom = range.Key
                dateTo = range.Value
            End If
        Else
            ' StrictDate appends to problems instead of throwing, so both bad params are reported
            ' together in one joined message.
            dateFrom = VelratoReportDefinition.StrictDate(definition.Params, "date_from", problems)
            dateTo = VelratoReportDefinition.StrictDate(definition.Params, "date_to", problems)
        End If
        If problems.Count > 0 Then Return Failed("INVALID_DEFINITION", String.Join(" | ", problems))
        ' Only checked when both ends are set; equal dates pass, and a from date one day after the
        ' to date fails.
        If dateFrom IsNot Nothing AndAlso dateTo IsNot Nothing AndAlso
                dateFrom.Value > dateTo.Value Then
            Return Failed("INVALID_DEFINITION", "بداية الفترة بعد نهايتها.")
        End If
        Dim outcome = SilaReportStudioPackRunner.Execute(
            ctx, definition.FreeQuerySql, dateFrom, dateTo, TimeoutSeconds, token)
        If Not outcome.Ok Then
            ' Runner codes are mapped: DENIED stays DENIED, INVALID_QUERY becomes
            ' INVALID_DEFINITION, and any other code becomes REPORT_FAILED.
            Select Case outcome.ErrorCode
                Case "DENIED" : Return Failed("DENIED", outcome.Message)
                Case "INVALID_QUERY" : Return Failed("INVALID_DEFINITION", outcome.Message)
                Case Else : Return Failed("REPORT_FAILED", outcome.Message)
            End Select
        End If
        Try
            Dim materialized = SilaReportStudio.Materialize(
                definition, ResultMetadata(outcome.Verdict, outcome.Table),
                outcome.Table, outcome.Complete)
            ' The casts expect Materialize to produce preview, validation and messages nodes; if
            ' one is missing, indexing fails and the general catch turns it into INVALID_RESULT.
            Dim previewBody = CType(materialized.Json("preview"), JObject)
            Dim validationNode = CType(previewBody("validation"), JObject)
            ' Overwrites whatever state Materialize set, so analysis results are never shown as
            ' verified.
            validationNode("state") = "unverified"
            CType(validationNode("messages"), JArray).Add(LabelText)
            ' When the verdict forbids automatic totals, a message explains that rows may repeat
            ' values across joined sources.
            If Not outcome.Verdict.AutoTotals Then
                CType(validationNode("messages"), JArray).Add(
                    "النتيجة ربط بين أكثر من مصدر، وقد تتكرر القيمة في أكثر من صف؛ " &
                    "لذلك لا مجاميع أسفل الجدول.")
            End If
            Dim plainSumsNode As New JArray
            ' Plain sums are recorded only for a single-pack partition and otherwise stay an empty
            ' array, which is what Reconcile relies on before comparing against official totals.
            If outcome.Verdict.SinglePackPartition Then
                For Each plain In outcome.Verdict.PlainSums
                    plainSumsNode.Add(New JObject(
                        New JProperty("column", plain.ResultColumn),
                        New JProperty("pack", plain.PackName),
                        New JProperty("measure", plain.Measure)))
                Next
            End If
            ' Reconcile reads analysis, single_pack, plain_sums, date_from and date_to from this
            ' block. Dates are written as invariant yyyy-MM-dd strings or JSON null.
            previewBody("provenance") = New JObject(
                New JProperty("analysis", True),
                New JProperty("purpose", If(definition.FreeQueryPurpose, "")),
                New JProperty("packs", New JArray(outcome.Verdict.Packs.ToArray())),
                New JProperty("auto_totals", outcome.Verdict.AutoTotals),
                New JProperty("single_pack", outcome.Verdict.SinglePackPartition),
                New JProperty("plain_sums", plainSumsNode),
                New JProperty("date_from",
                              If(dateFrom Is Nothing, CType(JValue.CreateNull(), JToken),
                                 CType(dateFrom.Value.ToString("yyyy-MM-dd",
                                           Globalization.CultureInfo.InvariantCulture), JToken))),
                New JProperty("date_to",
                              If(dateTo Is Nothing, CType(JValue.CreateNull(), JToken),
                                 CType(dateTo.Value.ToString("yyyy-MM-dd",
                                           Globalization.CultureInfo.InvariantCulture), JToken))),
                New JProperty("row_cap", 50000))
            ' RawTable keeps the runner's table, while OutputTable is the materialized one that
            ' Reconcile sums.
            Return New VelratoReportRunResult With {
                .Ok = True, .PreviewJson = materialized.Json,
                .OutputTable = materialized.OutputTable, .RawTable = outcome.Table}
        Catch ex As ArgumentException
            Return Failed("INVALID_DEFINITION", ex.Message)
        Catch ex As InvalidOperationException
            Return Failed("INVALID_DEFINITION", ex.Message)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Analysis", "", Nothing)
            Return Failed("INVALID_RESULT", "تعذر بناء نتيجة التحليل.")
        End Try
    End Function

    ' Dataset metadata synthesized from the guard verdict: each result column
    ' becomes a dimension, or a measure when it is numeric.
    Friend Shared Function ResultMetadata(verdict As SilaReportStudioSqlGuard.Verdict,
                                          table As DataTable) As SilaReportDatasetMetadata
        Dim metadata As New SilaReportDatasetMetadata With {
            .DatasetId = "analysis", .Title = "تحليل حر", .Implemented = True,
            .Description = "نتيجة استعلام كتبه سيلا AI على حزم البيانات؛ ليست تقرير سيلا رسميًا.",
            .Grain = "صفوف نتيجة الاستعلام"}
        metadata.Notes.Add(LabelText)
        ' Declares the same two param keys that Run reads, and registers them as date params.
        metadata.Params.Add(New SilaReportFieldMetadata With {
            .Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata With {
            .Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        metadata.DateParamKeys.Add("date_from")
        metadata.DateParamKeys.Add("date_to")
        For Each column In verdict.Columns
            Dim field As New SilaReportFieldMetadata With {.Key = column.Name, .Caption = column.Name}
            Dim isNumeric As Boolean
            Dim isDate As Boolean = False
            Dim isBool As Boolean = False
            ' The actual DataTable column type wins when available. The TypeCode range SByte
            ' through Decimal covers the integer types, Single, Double and Decimal, so an Int64
            ' column becomes a number and a String column becomes text.
            If table IsNot Nothing AndAlso table.Columns.Contains(column.Name) Then
                Dim dataType = table.Columns(column.Name).DataType
                Dim code = Type.GetTypeCode(dataType)
                isNumeric = code >= TypeCode.SByte AndAlso code <= TypeCode.Decimal
                ' Only DateTime counts as a date here, so for example a DateTimeOffset column
                ' falls through to text.
                isDate = (dataType Is GetType(DateTime))
                isBool = (dataType Is GetType(Boolean))
            Else
                ' No result table: classify from the guard verdict.
                isNumeric = column.Additive OrElse column.Kind <> SilaReportStudioSqlGuard.ColumnKind.Unknown
                isDate = column.Role = SilaReportStudioSqlGuard.ColumnRole.DateValue
            End If
            If isNumeric Then
                field.Type = "number"
                ' Sum is offered only for additive columns, while count, distinct, min and max are
                ' offered for every numeric column.
                If column.Additive Then field.Aggregates.Add("sum")
                field.Aggregates.AddRange({"count", "distinct", "min", "max"})
                metadata.Measures.Add(field)
            Else
                ' A column that is not numeric is classed as a date first, then a boolean, and
                ' otherwise as text.
                field.Type = If(isDate, "date", If(isBool, "boolean", "text"))
                metadata.Dimensions.Add(field)
            End If
        Next
        Return metadata
    End Function

    ''' <summary>
    ''' Builds the uniform failure result used by every error path in Run.
    ''' </summary>
    Private Shared Function Failed(code As String, message As String) As VelratoReportRunResult
        Return New VelratoReportRunResult With {.Ok = False, .ErrorCode = code, .Message = message}
    End Function

End Class
