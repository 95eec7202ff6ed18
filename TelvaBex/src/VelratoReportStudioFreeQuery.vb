''' <summary>
''' Runs administrator-written SQL after validation and a licence check, with a timeout and row cap.
''' Validation, licence and execution failures are logged, as are successes.
''' </summary>
Friend NotInheritable Class VelratoReportStudioFreeQuery
    Friend Const MaxSqlLength As Integer = 8000
    Friend Const MaxPurposeLength As Integer = 200
    Friend Const MaxRows As Integer = 5000
    Friend Const TimeoutSeconds As Integer = 30
    Friend Const SourceKeyValue As String = "free_query"
    Friend Const DenialText As String = "الاستعلام الحر متاح لمدير النظام الأصلي فقط على جهاز سيلا."
    Friend Const LabelText As String = "استعلام حر للمدير — ليس تقرير سيلا رسميًا؛ راجع الأرقام قبل الاعتماد عليها."
    Friend Const ShareRefusalText As String = "التقارير المبنية على استعلام حر لا تُشارك."

    Private Sub New()
    End Sub

    Friend Shared Function Available(context As VelratoReportStudioContext) As Boolean
        ' Never available on the web or when capture is invalid. Actor 0 passes without the
        ' administrator or credential check.
        If context Is Nothing OrElse Not context.CaptureValid OrElse context.IsWeb Then Return False
        If context.Actor = 0 Then Return True
        Return SilaReportStudioRepository.IsAdministrator(context) AndAlso SilaAiAdminCredential.IsConfigured()
    End Function

    ''' <summary>
    ''' Runs the checks in order: availability, rights, non-empty SQL, validation, licence,
    ''' execution, then building the result. Each failure returns a non-Ok result with a code
    ''' (DENIED, INVALID_DEFINITION, REPORT_FAILED or INVALID_RESULT) rather than throwing.
    ''' Cancellation is rethrown unlogged.
    ''' </summary>
    Friend Shared Function Run(ctx As VelratoReportStudioContext, definition As VelratoReportDefinition, token As Threading.CancellationToken) As VelratoReportRunResult
        ' The availability gate runs before Demand, so web contexts and invalid captures are
        ' refused without a rights lookup.
        If Not Available(ctx) Then Return Failed("DENIED", DenialText)
        token.ThrowIfCancellationRequested()
        Try
            ' Only UnauthorizedAccessException becomes DENIED; any other exception from Demand
            ' propagates.
            SilaReportStudioService.Demand(ctx)
        Catch ex As UnauthorizedAccessException
            Return Failed("DENIED", ex.Message)
        End Try
        If definition Is Nothing OrElse String.IsNullOrWhiteSpace(definition.FreeQuerySql) Then
            Return Failed("INVALID_DEFINITION", "sql مطلوب للاستعلام الحر.")
        End If
        ' The same list is passed to Validate, then given to the licence check and copied into the
        ' provenance tables array.
        Dim referenced As List(Of String) = Nothing
        Dim safeSql As String
        Try
            ' From here on the SQL returned by Validate is what gets licensed, executed and
            ' logged. The caller's text is only logged when validation itself fails.
            safeSql = SilaAgentReadonlySqlTool.Validate(definition.FreeQuerySql, True, False, SilaAgentKnowledge.KnownObjectNames(), referenced, MaxRows)
        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception
            Log(ctx, definition.FreeQueryPurpose, definition.FreeQuerySql, False, 0, ex.Message)
            Return Failed("INVALID_DEFINITION", ex.Message)
        End Try
        ' The licence is judged on the objects Validate reported, not on a fresh parse of the SQL.
        Dim denial = VelratoAiSqlLicence.Denial(referenced)
        ' An empty denial means every referenced object is allowed.
        If denial <> "" Then
            Log(ctx, definition.FreeQueryPurpose, safeSql, False, 0, denial)
            Return Failed("DENIED", denial)
        End If
        token.ThrowIfCancellationRequested()
        Dim table As DataTable
        Try
            ' Execution uses the context's source with the 30-second timeout. Any non-cancellation
            ' failure is logged and its message is cut to 300 characters for the caller.
            table = SilaAgentReadonlySqlTool.ExecuteSafe(ctx.Source, safeSql, True, TimeoutSeconds)
        Catch ex As OperationCanceledException
            Throw
        Catch ex As Exception
            Log(ctx, definition.FreeQueryPurpose, safeSql, False, 0, ex.Message)
            Return Failed("REPORT_FAILED", "فشل تنفيذ الاستعلام الحر: " & Truncate(ex.Message, 300))
        End Try
        token.ThrowIfCancellationRequested()
        Try
            ' Reaching the cap counts as truncated. A query that returns exactly 5000 rows is
            ' flagged even if nothing was cut.
            Dim truncated As Boolean = table.Rows.Count >= MaxRows
            ' The metadata comes from the returned columns, not from a catalog entry. Completeness
            ' is passed as the opposite of the cap flag.
            Dim materialized = SilaReportStudio.Materialize(definition, ResultMetadata(table), table, Not truncated)
            ApplyLabel(materialized, definition, referenced)
            Log(ctx, definition.FreeQueryPurpose, safeSql, True, table.Rows.Count, "")
            Return New VelratoReportRunResult With {.Ok = True, .PreviewJson = materialized.Json, .OutputTable = materialized.OutputTable, .RawTable = table}
        Catch ex As ArgumentException
            Log(ctx, definition.FreeQueryPurpose, safeSql, False, table.Rows.Count, ex.Message)
            Return Failed("INVALID_DEFINITION", ex.Message)
        Catch ex As InvalidOperationException
            Log(ctx, definition.FreeQueryPurpose, safeSql, False, table.Rows.Count, ex.Message)
            Return Failed("INVALID_DEFINITION", ex.Message)
        Catch ex As Exception
            ' Any other error goes to failure diagnostics instead of the runtime log, so that run
            ' leaves no STUDIO_FREE_QUERY event.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.FreeQuery", "", Nothing)
            Return Failed("INVALID_RESULT", "تعذر بناء نتيجة الاستعلام الحر: " & Truncate(ex.Message, 300))
        End Try
    End Function

    ''' <summary>
    ''' For example, an Int32 column "Total" becomes a number measure with sum, count, distinct, min
    ''' and max. A DateTime column becomes a date dimension, and a String column becomes a text
    ''' dimension. The caption is always the column name.
    ''' </summary>
    Private Shared Function ResultMetadata(table As DataTable) As SilaReportDatasetMetadata
        Dim meta As New SilaReportDatasetMetadata With {
            .DatasetId = SourceKeyValue,
            .Title = "استعلام حر",
            .Implemented = True,
            .Description = "نتيجة استعلام حر كتبه مدير النظام؛ ليست تقرير سيلا رسميًا.",
            .Grain = "صفوف نتيجة الاستعلام كما كتبها المدير"}
        meta.Notes.Add(LabelText)
        For Each column As DataColumn In table.Columns
            Dim field As New SilaReportFieldMetadata With {.Key = column.ColumnName, .Caption = column.ColumnName}
            ' The TypeCode range SByte through Decimal covers the integer, floating and decimal
            ' types. Those columns become measures.
            If System.Type.GetTypeCode(column.DataType) >= TypeCode.SByte AndAlso System.Type.GetTypeCode(column.DataType) <= TypeCode.Decimal Then
                field.Type = "number"
                field.Aggregates.AddRange({"sum", "count", "distinct", "min", "max"})
                meta.Measures.Add(field)
            Else
                ' Non-numeric types other than Date and Boolean, such as Guid or byte arrays, fall
                ' through to text.
                field.Type = If(column.DataType Is GetType(Date), "date", If(column.DataType Is GetType(Boolean), "boolean", "text"))
                meta.Dimensions.Add(field)
            End If
        Next
        Return meta
    End Function

    ''' <summary>
    ''' Overwrites the state Materialize set with unverified and adds the label message. The
    ''' "free_query" property set to true marks the provenance as coming from this path.
    ''' </summary>
    Private Shared Sub ApplyLabel(materialized As SilaReportMaterialized, definition As VelratoReportDefinition, referenced As List(Of String))
        Dim preview = CType(materialized.Json("preview"), Newtonsoft.Json.Linq.JObject)
        preview("validation")("state") = "unverified"
        CType(preview("validation")("messages"), Newtonsoft.Json.Linq.JArray).Add(LabelText)
        ' Provenance is replaced whole, not merged into whatever Materialize produced.
        preview("provenance") = New Newtonsoft.Json.Linq.JObject(
            New Newtonsoft.Json.Linq.JProperty(SourceKeyValue, True),
            New Newtonsoft.Json.Linq.JProperty("purpose", If(definition.FreeQueryPurpose, "")),
            New Newtonsoft.Json.Linq.JProperty("tables", New Newtonsoft.Json.Linq.JArray(referenced.Select(Function(name) name).ToArray())),
            New Newtonsoft.Json.Linq.JProperty("row_cap", MaxRows))
    End Sub

    ''' <summary>
    ''' Success and failure both go through here. Rows is 0 for failures before execution and the
    ''' fetched count afterwards.
    ''' </summary>
    Private Shared Sub Log(ctx As VelratoReportStudioContext, purpose As String, sql As String, succeeded As Boolean, rows As Integer, errorText As String)
        ' Log fields are capped: purpose at 200, SQL at 4000 and error at 300 characters. user_no
        ' is -1 when there is no context.
        SilaAiRuntimeLogger.WriteRuntimeEvent("STUDIO_FREE_QUERY", "", New Dictionary(Of String, Object) From {
            {"user_no", If(ctx Is Nothing, -1L, ctx.Actor)},
            {"purpose", Truncate(If(purpose, ""), MaxPurposeLength)},
            {"sql", Truncate(If(sql, ""), 4000)},
            {"succeeded", succeeded},
            {"rows", rows},
            {"error", Truncate(If(errorText, ""), 300)}})
    End Sub

    ''' <summary>
    ''' For example, a 450-character message with length 300 returns its first 300 characters. A
    ''' null input gives an empty string, so log fields are never null.
    ''' </summary>
    Private Shared Function Truncate(text As String, length As Integer) As String
        If text Is Nothing Then Return ""
        Return If(text.Length <= length, text, text.Substring(0, length))
    End Function

    ''' <summary>
    ''' Only Ok, ErrorCode and Message are set. The preview and tables stay unset on failure.
    ''' </summary>
    Private Shared Function Failed(code As String, message As String) As VelratoReportRunResult
        Return New VelratoReportRunResult With {.Ok = False, .ErrorCode = code, .Message = message}
    End Function
End Class
