' Builds the list of reports a session may use, turns one list entry into dataset metadata, and
' runs a report definition against its native source. On the web path, Entries tags the SQL
' session with the web session id, reads the catalog view, drops cost-only columns where the row
' lacks cost visibility, and normalizes parameter keys and labels. It then appends statement and
' comparison entries from SilaWebPrints; off the web path it returns SilaWebPrints' native catalog
' instead. Run resolves its source through Entry and Metadata, validates, loads data by one of
' four routes, and materializes a preview marked unverified.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds Shared members only; the private constructor prevents instances.
''' </summary>
Friend NotInheritable Class VelratoReportStudioCatalog
    Private Sub New()
    End Sub

    Friend Shared Function Entries(context As VelratoReportStudioContext) As JArray
        Dim result As New JArray()
        ' Outside the web this returns before Demand is called and before any database access.
        If Not context.IsWeb Then Return SilaWebPrints.StudioNativeCatalog(context)
        SilaReportStudioService.Demand(context)
        Using connection As New SqlConnection(context.Source)
            connection.Open()
            ' Session context belongs to this connection, so the catalog query must run on the
            ' same open connection after this call.
            VelratoStoreRepository.Exec(connection, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session", "@session", context.WebSessionID)
            Dim table = VelratoStoreRepository.Table(connection, Nothing, "SELECT * FROM sila_web.v1_report_catalog ORDER BY SortOrder,ReportKey")
            For Each row As DataRow In table.Rows
                ' Statement and comparison keys are skipped here because they are appended from
                ' SilaWebPrints after the query, which keeps each key from appearing twice.
                If SilaWebPrints.IsStudioNativeStatementKey(Convert.ToString(row("ReportKey"))) OrElse SilaWebPrints.IsStudioComparisonKey(Convert.ToString(row("ReportKey"))) Then Continue For
                Dim allColumns = JArray.Parse(Convert.ToString(row("Columns")))
                Dim columns As New JArray()
                For Each column As JObject In allColumns
                    ' A column is dropped only when CanSeeCost is false and costOnly is true; a
                    ' missing costOnly gives Nothing, which the If treats as false, so the column
                    ' stays.
                    If Not Convert.ToBoolean(row("CanSeeCost"), Globalization.CultureInfo.InvariantCulture) AndAlso column.Value(Of Boolean?)("costOnly") Then Continue For
                    columns.Add(column.DeepClone())
                Next
                Dim params = JArray.Parse(Convert.ToString(row("Params")))
                For Each parameter As JObject In params
                    ' Key is filled first so the label fallback chain below can end at the
                    ' normalized key, for example a parameter with only "name":"from" gets key and
                    ' label "from".
                    parameter("key") = If(CType(parameter("key"), String), CType(parameter("name"), String))
                    parameter("label") = If(CType(parameter("label"), String), If(CType(parameter("caption"), String), CType(parameter("key"), String)))
                Next
                result.Add(New JObject(
                    New JProperty("key", Convert.ToString(row("ReportKey"))),
                    New JProperty("title", Convert.ToString(row("Title"))),
                    New JProperty("group", Convert.ToString(row("GroupKey"))),
                    New JProperty("params", params),
                    New JProperty("columns", columns),
                    New JProperty("orientation", Convert.ToString(row("Orientation"))),
                    New JProperty("source", Convert.ToString(row("Source"))),
                    New JProperty("desktop_form", Convert.ToString(row("DesktopForm"))),
                    New JProperty("coverage", "native-catalog-adapter; parity requires per-source integration")))
            Next
        End Using
        ' Permission is demanded again after the connection closes, before the statement and
        ' comparison entries are added.
        SilaReportStudioService.Demand(context)
        For Each item As JObject In SilaWebPrints.StudioNativeStatementEntries(context)
            result.Add(item)
        Next
        For Each item As JObject In SilaWebPrints.StudioComparisonEntries(context)
            result.Add(item)
        Next
        Return result
    End Function

    Friend Shared Function Entry(context As VelratoReportStudioContext, key As String) As JObject
        ' Rebuilds the full catalog on every call and matches the key with a case-sensitive
        ' comparison.
        Dim found = Entries(context).OfType(Of JObject)().FirstOrDefault(Function(value) CType(value("key"), String) = key)
        ' An unknown key and a key hidden by session permissions raise the same exception, so
        ' callers cannot tell them apart.
        If found Is Nothing Then Throw New UnauthorizedAccessException("التقرير الأصلي غير متاح بصلاحيات الجلسة الحالية.")
        Return found
    End Function

    Friend Shared Function Metadata(item As JObject) As SilaReportDatasetMetadata
        Dim result As New SilaReportDatasetMetadata With {
            .DatasetId = CType(item("key"), String),
            .Title = CType(item("title"), String),
            .Description = "بيانات تقرير سيلا الأصلي وبنفس معايير المصدر",
            .Grain = "صف المصدر الأصلي؛ لا يضاف ربط جداول من النموذج"}
        ' Columns of numeric types become measures and all other columns become dimensions;
        ' "money" maps to a number measure, "date" to a date dimension, and an absent type to a
        ' text dimension.
        For Each column As JObject In CType(item("columns"), JArray)
            Dim type = If(CType(column("type"), String), "text")
            Dim numeric = {"number", "money", "quantity", "percent", "int"}.Contains(type)
            Dim field As New SilaReportFieldMetadata With {
                .Key = CType(column("key"), String),
                .Caption = If(CType(column("label"), String), If(CType(column("caption"), String), CType(column("key"), String))),
                .Type = If(numeric, "number", If(type = "date", "date", "text"))}
            If numeric Then result.Measures.Add(field) Else result.Dimensions.Add(field)
        Next
        For Each parameter As JObject In CType(item("params"), JArray)
            ' An explicit "type" wins over "kind"; if both are missing, the parameter is treated
            ' as text.
            Dim kind = If(CType(parameter("type"), String), If(CType(parameter("kind"), String), "text"))
            Dim key = If(CType(parameter("key"), String), CType(parameter("name"), String))
            Dim isDate = kind = "date"
            result.Params.Add(New SilaReportFieldMetadata With {
                .Key = key,
                .Caption = If(CType(parameter("label"), String), If(CType(parameter("caption"), String), key)),
                .Type = If(isDate, "date", If({"number", "int", "account", "branch", "item", "currency", "store", "cost", "costcenter", "project", "user"}.Contains(kind), "number", "text"))})
            ' Date parameter keys are gathered separately so later steps can find them without
            ' scanning Params.
            If isDate Then result.DateParamKeys.Add(key)
        Next
        Return result
    End Function

    Friend Shared Function Run(context As VelratoReportStudioContext, definition As VelratoReportDefinition, token As Threading.CancellationToken) As VelratoReportRunResult
        SilaReportStudioService.Demand(context)
        ' Going through Entry means a definition can run only against a source that the current
        ' session's catalog lists.
        Dim datasetMetadata = Metadata(Entry(context, definition.SourceKey))
        Dim errors As New List(Of String)
        ' All validation errors are reported together in one exception, joined with " | ".
        If Not SilaReportStudio.Validate(definition, datasetMetadata, errors) Then Throw New ArgumentException(String.Join(" | ", errors))
        ' A deep copy is taken so the period dates written below do not change the definition's
        ' own Params.
        Dim resolvedParams = CType(definition.Params.DeepClone(), JObject)
        If definition.Period IsNot Nothing Then
            Dim yearStart As Date? = Nothing
            ' A failure while reading the program year start is ignored, and Resolve then receives
            ' Nothing.
            Try
                Dim y = SilaSchemaCatalog.GetProgramYearStartDate()
                If y.HasValue Then yearStart = y.Value
            Catch
            End Try
            Dim range = definition.Period.Resolve(Date.Today, yearStart)
            ' The resolved period replaces any value already under the from and to keys, written
            ' as invariant yyyy-MM-dd text.
            resolvedParams(definition.Period.FromKey) = range.Key.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            resolvedParams(definition.Period.ToKey) = range.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        token.ThrowIfCancellationRequested()
        Dim report As SilaWebPrints.ReportResult
        ' Comparison keys are checked first, then statement keys, then the web print path, with
        ' the native loader as the last fallback; only the comparison loader receives the
        ' cancellation token.
        If SilaWebPrints.IsStudioComparisonKey(definition.SourceKey) Then
            report = SilaWebPrints.LoadStudioComparison(context, definition.SourceKey, resolvedParams, token)
        ElseIf SilaWebPrints.IsStudioNativeStatementKey(definition.SourceKey) Then
            report = SilaWebPrints.LoadStudioNativeStatement(context, definition.SourceKey, resolvedParams)
        ElseIf context.IsWeb Then
            Dim print As New DataTable()
            print.Columns.Add("ReportKey", GetType(String))
            print.Columns.Add("Params", GetType(String))
            print.Columns.Add("SessionID", GetType(Guid))
            ' A one-row table carries the key, the compact JSON parameters and the web session id
            ' into LoadReport.
            Dim row = print.Rows.Add(definition.SourceKey, resolvedParams.ToString(Newtonsoft.Json.Formatting.None), context.WebSessionID)
            Dim sessionUser = SilaWebPrints.LoadPrintUser(context.Source, context.Actor)
            ' The print user's session is replaced with the web session so the report loads under
            ' the caller's session.
            sessionUser.SessionID = context.WebSessionID
            report = SilaWebPrints.LoadReport(context.Source, sessionUser, row, True)
        Else
            report = SilaWebPrints.LoadStudioNativeReport(context, definition.SourceKey, resolvedParams)
        End If
        token.ThrowIfCancellationRequested()
        SilaReportStudioService.Demand(context)
        ' The last argument is true only when the raw report was not truncated.
        Dim materialized = SilaReportStudio.Materialize(definition, datasetMetadata, report.Raw, Not report.Truncated)
        materialized.Json("preview")("provenance") = New JObject(
            New JProperty("native_report_key", definition.SourceKey),
            New JProperty("resolved_params", resolvedParams),
            New JProperty("dictionary_version", 1))
        ' A non-blank financial scope is recorded in the provenance and is also shown as a
        ' validation message.
        If Not String.IsNullOrWhiteSpace(report.FinancialScope) Then
            materialized.Json("preview")("provenance")("financial_scope") = report.FinancialScope
            CType(materialized.Json("preview")("validation")("messages"), JArray).Add(report.FinancialScope)
        End If
        ' The state is set to unverified whatever Materialize produced, and a fixed notice about
        ' native report data follows.
        materialized.Json("preview")("validation")("state") = "unverified"
        CType(materialized.Json("preview")("validation")("messages"), JArray).Add("البيانات من تقرير سيلا الأصلي؛ لا تعني المعاينة اعتماد جميع دلالات التجميع المخصص لهذا المصدر.")
        ' A further notice is added when filters, having conditions, a limit or a time bucket are
        ' applied to native report data.
        If definition.Filters.Count > 0 OrElse definition.Having.Count > 0 OrElse definition.Limit.HasValue OrElse definition.Columns.Any(Function(c) c.Bucket IsNot Nothing) Then
            CType(materialized.Json("preview")("validation")("messages"), JArray).Add("طُبِّقت تصفية أو حد أو تجميع زمني على بيانات تقرير أصلي؛ تبقى النتيجة غير معتمدة وتحتاج تحققًا يدويًا.")
        End If
        ' Ok is always true here; failures reach the caller only as exceptions.
        Return New VelratoReportRunResult With {.Ok = True, .RawTable = report.Raw, .OutputTable = materialized.OutputTable, .PreviewJson = materialized.Json}
    End Function
End Class
