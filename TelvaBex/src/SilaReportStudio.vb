' Turns a JSON report definition into a checked, materialized result. Run delegates to RunCore and
' then optionally fills a narrative block. RunCore parses the definition and checks the context.
' It hands catalog, analysis and query sources to their own runners. For registered datasets it
' validates against the dataset metadata inside an isolated execution-user scope, resolves any
' relative period into concrete date params, and loads the source table. Materialize then filters,
' buckets, computes expressions, groups, sorts, limits and totals that table locally. Validate is
' shared by RunCore and Materialize and appends every problem it finds to a caller-supplied list.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports Newtonsoft.Json.Linq

''' <summary>
''' مُنسّق تقارير الاستوديو: يحوّل تعريفًا منظمًا إلى نتيجة محقّقة. يسحب البيانات من المصدر كما هي،
''' ثم ينفّذ التصفية والتعبيرات والتجميع والترتيب والتقطيع والتنسيق محليًا على الجدول الناتج من المصدر.
''' النتيجة تُرجع مجسّدة ومغلفة بحالة تحقّق وجزء عرضي مقيّد.
''' </summary>
Public NotInheritable Class SilaReportStudio

    ''' <summary>
    ''' Upper bound on rows written into the preview "rows" array. row_count and OutputTable still
    ''' carry every row kept after result filters and limit, so 350 kept rows give 200 preview rows,
    ''' row_count 350 and a 350-row OutputTable.
    ''' </summary>
    Public Const PreviewRowCap As Integer = 200

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>قاموس الحقول المصرّح بها من الأبعاد والمقاييس (المكشوف المعتمد).</summary>
    Private Shared Function AuthorizedFields(metadata As SilaReportDatasetMetadata) As Dictionary(Of String, SilaReportFieldMetadata)
        ' Ordinal comparer, so keys match case-sensitively. Dimensions are enumerated before
        ' measures, so a key declared in both keeps its dimension entry and the measure duplicate
        ' is skipped instead of making Add throw.
        Dim result As New Dictionary(Of String, SilaReportFieldMetadata)(StringComparer.Ordinal)
        For Each field In metadata.Dimensions.Concat(metadata.Measures)
            If Not result.ContainsKey(field.Key) Then result.Add(field.Key, field)
        Next
        Return result
    End Function

    ''' <summary>تحقق من «تعريف» موجود ضد مجموعة بيانات؛ للمعاينة والتنفيذ.</summary>
    Public Shared Function Validate(definition As VelratoReportDefinition,
                                    metadata As SilaReportDatasetMetadata,
                                    errors As List(Of String)) As Boolean
        ' Every later check dereferences both arguments, so a missing one stops here with a single
        ' error. The errors list itself must be non-null.
        If definition Is Nothing OrElse metadata Is Nothing Then
            errors.Add("تعريف أو مصدر ناقص.")
            Return False
        End If

        ' An unimplemented dataset is recorded but checking continues, so the caller sees every
        ' other problem too. The final Count test still returns False.
        If Not metadata.Implemented Then
            errors.Add("مجموعة البيانات """ & metadata.DatasetId & """ غير مطبّقة بعد.")
        End If

        ' فحص البارامترات: أسماء معلنة وأنواع سليمة.
        If definition.Params IsNot Nothing Then
            ' Each supplied param must match a declared dataset param by exact, case-sensitive
            ' name. Unknown names and non-scalar values are reported, and the loop moves to the
            ' next param.
            For Each item In definition.Params.Properties()
                Dim p = metadata.Params.FirstOrDefault(Function(q) String.Equals(q.Key, item.Name, StringComparison.Ordinal))
                If p Is Nothing Then
                    errors.Add("بارامتر غير معلن في المصدر: " & item.Name)
                    Continue For
                End If
                ' Only scalar JSON tokens are accepted; an array or object given as a param value
                ' is rejected here.
                Dim v = TryCast(item.Value, JValue)
                If v Is Nothing Then
                    errors.Add("قيمة مرشح غير صالحة: " & item.Name)
                    Continue For
                End If
                ' An explicit JSON null means "no value" and skips the type checks.
                If v.Type = JTokenType.Null Then Continue For
                ' The type checks below run on the text form of the scalar, so a JSON number 5 is
                ' checked as "5".
                Dim text = Convert.ToString(v.Value)
                Select Case p.Type
                    Case "date"
                        Dim d As Date
                        ' Exact invariant pattern: a month or day written with a single digit, or
                        ' any time part, fails the parse.
                        If Not Date.TryParseExact(text, "yyyy-MM-dd",
                                                  CultureInfo.InvariantCulture,
                                                  DateTimeStyles.None, d) Then
                            errors.Add("بارامتر """ & item.Name & """ ليس تاريخًا صالحًا (yyyy-MM-dd).")
                        End If
                    Case "number"
                        Dim n As Long
                        ' NumberStyles.Integer allows a sign and surrounding whitespace but no
                        ' decimal point or group separator. "12.5" fails to parse, and "-3" parses
                        ' but is then rejected by the n < 0 test.
                        If Not Long.TryParse(text, NumberStyles.Integer,
                                             CultureInfo.InvariantCulture, n) OrElse n < 0 Then
                            errors.Add("بارامتر """ & item.Name & """ ليس رقمًا صالححًا غير سالب.")
                        End If
                    Case Else
                        ' Any declared type other than date or number is treated as text and
                        ' capped at 80 characters.
                        If text.Length > 80 Then
                            errors.Add("بارامتر """ & item.Name & """ أطول من الحد.")
                        End If
                End Select
            Next
        End If

        ' RunCore later writes the resolved period dates into these two keys, so both must be
        ' declared date params of this dataset.
        If definition.Period IsNot Nothing Then
            If Not metadata.DateParamKeys.Contains(definition.Period.FromKey) OrElse
               Not metadata.DateParamKeys.Contains(definition.Period.ToKey) Then
                errors.Add("مفاتيح الفترة النسبية ليست بارامتري تاريخ معلنين لهذا المصدر.")
            End If
        End If

        ' The authorized set comes from the policy helper, which may also append its own errors.
        ' Column, metric, group, sort, bucket and chart checks below use this set, while filters
        ' use the dataset's full field list.
        Dim authorized = SilaReportStudioPolicy.Fields(definition, metadata, errors)
        For Each column In definition.Columns
            ' Expression columns are checked through ValidateExpression: every field they
            ' reference must exist and be numeric. Plain columns must be authorized.
            If column.Expression IsNot Nothing Then
                ValidateExpression(column.Expression, column.Key, AuthorizedFields(metadata), errors)
            ElseIf Not authorized.ContainsKey(column.Key) Then
                ' When a dataset note mentions hidden values, an unauthorized key is reported as
                ' withheld by current permissions rather than as nonexistent. Otherwise it is
                ' reported as unknown.
                If metadata.Notes.Any(Function(n) n.Contains("مخفية")) Then
                    errors.Add("الحقل """ & column.Key & """ غير متاح بصلاحياتك الحالية " &
                               "(قيمة مالية محجوبة).")
                Else
                    errors.Add("حقل غير معروف في المصدر: " & column.Key)
                End If
            End If
        Next

        For Each metric In definition.Metrics
            Dim metricColumn = definition.Columns.FirstOrDefault(
                Function(c) c.Key = metric.Key AndAlso c.Expression IsNot Nothing)
            ' A weighted average needs an authorized weight key. The numeric type of that weight
            ' is checked further down.
            If metric.Aggregate = SilaReportAggregate.WeightedAverage AndAlso
               Not authorized.ContainsKey(metric.WeightKey) Then
                errors.Add("مفتاح الوزن غير معروف أو غير مصرح: " & metric.WeightKey)
            End If
            Dim field As SilaReportFieldMetadata = Nothing
            ' A metric on an unknown field skips all remaining aggregate checks for that metric.
            If Not authorized.TryGetValue(metric.Key, field) Then
                errors.Add("قياس على حقل غير معروف أو غير مصرح: " & metric.Key)
                Continue For
            End If
            ' Aggregate None marks a plain metric column, so no aggregate allow-list applies.
            If metric.Aggregate = SilaReportAggregate.None Then Continue For
            Dim name = AggregateName(metric.Aggregate)
            ' Count and Distinct over a dimension are always allowed, because they count rows or
            ' values rather than combine magnitudes. Every other case must appear in the field's
            ' Aggregates list. For example, sum on a field whose list holds only "min" and "max"
            ' is rejected.
            Dim countsRows = metadata.Dimensions.Any(Function(d) d.Key = metric.Key) AndAlso
                             (metric.Aggregate = SilaReportAggregate.Count OrElse metric.Aggregate = SilaReportAggregate.Distinct)
            If Not countsRows AndAlso Not field.Aggregates.Contains(name) Then
                errors.Add("تجميع """ & name & """ غير مسموح للحقل """ & metric.Key &
                           """؛ المسموح: " & String.Join("، ", field.Aggregates))
            End If
            ' For a weighted average the weight must be an authorized number field. If the policy
            ' ties the metric to a ratio weight, the chosen weight must be exactly that one.
            If metric.Aggregate = SilaReportAggregate.WeightedAverage Then
                Dim weight As SilaReportFieldMetadata = Nothing
                If Not authorized.TryGetValue(metric.WeightKey, weight) OrElse
                   weight.Type <> "number" Then
                    errors.Add("الوزن يجب أن يكون حقلًا رقميًا مصرحًا.")
                End If
                Dim policy = SilaReportStudioPolicy.MetricPolicy(metric, definition,
                                                                  metadata, errors)
                If policy.RatioWeight <> "" AndAlso policy.RatioWeight <> metric.WeightKey Then
                    errors.Add("وزن النسبة يجب أن يطابق مقامها: " & policy.RatioWeight)
                End If
            End If
        Next

        ' A group key may be an authorized field or the key of an expression column.
        For Each g In definition.GroupBy
            If Not authorized.ContainsKey(g) AndAlso
               Not definition.Columns.Any(Function(c) c.Key = g AndAlso
                                                      c.Expression IsNot Nothing) Then
                errors.Add("تجميع-على حقل غير معروف أو غير مصرح: " & g)
            End If
        Next

        ' ApplySort reads values from the output table, and BuildFlatTable and BuildGroupedTable
        ' only create columns for declared columns and group keys. A sort key therefore has to be
        ' a declared column; a hidden one is enough.
        For Each sort In definition.Sort
            If Not authorized.ContainsKey(sort.Item1) AndAlso
               Not definition.Columns.Any(Function(c) c.Key = sort.Item1) Then
                errors.Add("ترتيب على حقل غير معروف: " & sort.Item1)
            End If
            If Not definition.Columns.Any(Function(c) c.Key = sort.Item1) Then
                errors.Add("أضف حقل الترتيب إلى الأعمدة، ويمكن إخفاؤه: " & sort.Item1)
            End If
        Next

        ' Filters are checked against every dataset dimension and measure. Prepare then checks the
        ' filter's operator and value against that field's declared type.
        Dim allowed = AuthorizedFields(metadata)
        For Each filter As SilaReportFilter In definition.Filters
            Dim field As SilaReportFieldMetadata = Nothing
            If Not allowed.TryGetValue(filter.Key, field) Then
                If metadata.Notes.Any(Function(n) n.Contains("مخفية")) Then
                    errors.Add("الحقل """ & filter.Key & """ غير متاح بصلاحياتك الحالية " &
                               "(قيمة مالية محجوبة).")
                Else
                    errors.Add("حقل تصفية غير معروف في المصدر: " & filter.Key)
                End If
                Continue For
            End If
            SilaReportStudioFilters.Prepare(filter, field.Type, errors)
        Next

        ' Result filters are typed through the same map Materialize uses: expression columns are
        ' numeric, bucketed columns are text, and any key missing from the map defaults to text.
        Dim compiledTypes = BuildTypeMap(definition, metadata)
        For Each clause In definition.Having
            ' Result filters run on output columns, so the key must be a declared report column.
            If Not definition.Columns.Any(Function(c) c.Key = clause.Key) Then
                errors.Add("تصفية الناتج على عمود غير معلن في التقرير: " & clause.Key)
                Continue For
            End If
            Dim resultType As String = Nothing
            If Not compiledTypes.TryGetValue(clause.Key, resultType) Then resultType = "text"
            SilaReportStudioFilters.Prepare(clause, resultType, errors)
        Next

        For Each column In definition.Columns
            ' Time bucketing rewrites the values of a source date column, so it needs an
            ' authorized field of type date, not an expression column.
            If column.Bucket IsNot Nothing Then
                Dim field As SilaReportFieldMetadata = Nothing
                If Not authorized.TryGetValue(column.Key, field) OrElse field.Type <> "date" Then
                    errors.Add("التجميع الزمني يتطلب حقل تاريخ من المصدر: " & column.Key)
                End If
            End If
        Next

        ' With grouping, each column needs one value per group. Every column must therefore be a
        ' group key or carry a metric with a real aggregate.
        If definition.GroupBy.Count > 0 Then
            For Each column In definition.Columns
                If Not definition.GroupBy.Contains(column.Key) AndAlso
                   Not definition.Metrics.Any(Function(m) m.Key = column.Key AndAlso m.Aggregate <> SilaReportAggregate.None) Then
                    errors.Add("العمود المجمع يحتاج قاعدة تجميع صريحة: " & column.Key)
                End If
            Next
        End If

        ' Chart rules: the type must be bar, line or pie. There must be one to eight distinct
        ' series, and exactly one for pie. The category must be a visible column. Each series must
        ' be a visible, authorized number field. For example, series {"a","a"} has Count 2 but one
        ' distinct key, so it is rejected.
        If definition.ChartType IsNot Nothing Then
            If Not {"bar", "line", "pie"}.Contains(definition.ChartType) Then
                errors.Add("نوع مخطط غير مدعوم: " & definition.ChartType)
            End If
            If definition.ChartValueKeys.Count < 1 OrElse
               definition.ChartValueKeys.Count > 8 OrElse
               definition.ChartValueKeys.Distinct().Count() <> definition.ChartValueKeys.Count Then
                errors.Add("اختر من سلسلة واحدة إلى ثماني سلاسل مختلفة للرسم.")
            End If
            If definition.ChartType = "pie" AndAlso definition.ChartValueKeys.Count <> 1 Then
                errors.Add("الرسم الدائري يحتاج سلسلة قيم واحدة.")
            End If
            If String.IsNullOrWhiteSpace(definition.ChartCategoryKey) OrElse
               Not definition.Columns.Any(Function(c) c.Key = definition.ChartCategoryKey AndAlso c.Visible) Then
                errors.Add("المخطط يحتاج حقل تصنيف ظاهرًا في التقرير.")
            End If
            For Each key In definition.ChartValueKeys
                If Not authorized.ContainsKey(key) OrElse authorized(key).Type <> "number" OrElse
                   Not definition.Columns.Any(Function(c) c.Key = key AndAlso c.Visible) Then
                    errors.Add("قيمة المخطط تحتاج عمودًا رقميًا ظاهرًا: " & key)
                End If
            Next
        End If

        ' The result reflects the whole list, including any errors the caller had already put in
        ' it before the call.
        Return errors.Count = 0
    End Function

    ''' <summary>يتحقق من أن كل حقل في التعبير معلوم للمستخدم ورقمي.</summary>
    Private Shared Sub ValidateExpression(expression As VelratoReportExpression,
                                          owner As String,
                                          known As Dictionary(Of String, SilaReportFieldMetadata),
                                          errors As List(Of String))
        ' CollectFields returns each referenced key once. Each key is looked up in the supplied
        ' field map and must have type "number"; an expression over a text field is rejected.
        For Each key In CollectFields(expression)
            Dim field As SilaReportFieldMetadata = Nothing
            If Not known.TryGetValue(key, field) Then
                errors.Add("تعبيق العمود """ & owner & """ يشير إلى حقل غير معروف أو غير مصرح: " & key)
            ElseIf field.Type <> "number" Then
                errors.Add("تعبيق العمود """ & owner & """ يشير إلى حقل غير رقمي: " & key)
            End If
        Next
    End Sub

    ''' <summary>يجمع أسماء الحقول في شجرة التعبير.</summary>
    Public Shared Function CollectFields(expression As VelratoReportExpression) As List(Of String)
        ' Depth-first walk, left before right, with duplicates dropped. For (a+b)*a the result is
        ' [a, b].
        Dim result As New List(Of String)
        CollectInto(expression, result)
        Return result
    End Function

    Private Shared Sub CollectInto(expression As VelratoReportExpression, fields As List(Of String))
        ' Only field leaves and binary nodes are walked; any other node type adds no fields.
        Dim leaf = TryCast(expression, SilaReportFieldExpression)
        If leaf IsNot Nothing Then
            If Not fields.Contains(leaf.Field) Then fields.Add(leaf.Field)
            Return
        End If
        Dim binary = TryCast(expression, SilaReportBinaryExpression)
        If binary IsNot Nothing Then
            CollectInto(binary.Left, fields)
            CollectInto(binary.Right, fields)
        End If
    End Sub

    ''' <summary>
    ''' Produces the names used in a field's Aggregates allow-list and in error text. Any unmapped
    ''' value yields "none".
    ''' </summary>
    Private Shared Function AggregateName(aggregate As SilaReportAggregate) As String
        Select Case aggregate
            Case SilaReportAggregate.Sum : Return "sum"
            Case SilaReportAggregate.Count : Return "count"
            Case SilaReportAggregate.Distinct : Return "distinct"
            Case SilaReportAggregate.Min : Return "min"
            Case SilaReportAggregate.Max : Return "max"
            Case SilaReportAggregate.WeightedAverage : Return "weighted_average"
            Case Else : Return "none"
        End Select
    End Function

    ''' <summary>
    ''' يشغّل «تعريفًا» (قالب JSON) ضمن سياق تنفيذ، ويعيد جسم معاينة JSON
    ''' (الأعمدة المصرّح بها وأنواعها وعناوينها، الصفوف، المجاميع، التحقّق، الأصل)
    ''' مغلفًا بـ RunResult، ثم يضيف نص السرد الاختياري إن وُجد.
    ''' </summary>
    ''' <param name="ctx">
    ''' سياق التنفيذ: المستخدم الفاعل، صلاحيات الجلسة، لقطة البرنامج وفرع العمل.
    ''' </param>
    Public Shared Function Run(ctx As VelratoReportStudioContext,
                               json As JObject,
                               token As Threading.CancellationToken) As VelratoReportRunResult
        ' RunCore does all of the report work. The narrative step below only runs on a successful
        ' result that has both an output table and a preview.
        Dim result = RunCore(ctx, json, token)
        Try
            If result IsNot Nothing AndAlso result.Ok AndAlso
               result.OutputTable IsNot Nothing AndAlso result.PreviewJson IsNot Nothing Then
                ' The narrative is taken only from a string token. A missing token, or one of
                ' another type, becomes empty and the step is skipped.
                Dim narrative As String = If(json Is Nothing OrElse json("narrative") Is Nothing OrElse
                                             json("narrative").Type <> JTokenType.String,
                                             "", CType(json("narrative"), String))
                Dim preview = TryCast(result.PreviewJson("preview"), JObject)
                If narrative.Trim() <> "" AndAlso preview IsNot Nothing Then
                    ' A missing "complete" flag counts as true. A missing provenance object or
                    ' auto_totals flag also makes autoTotals true.
                    Dim complete = preview.Value(Of Boolean?)("complete").GetValueOrDefault(True)
                    Dim prov = TryCast(preview("provenance"), JObject)
                    Dim autoTotals = prov Is Nothing OrElse
                                     prov.Value(Of Boolean?)("auto_totals").GetValueOrDefault(True)
                    Dim narrativeOutcome = SilaReportStudioNarrative.Fill(
                        narrative, result.OutputTable, complete, autoTotals,
                        If(json.Value(Of String)("title"), ""))
                    ' The preview gets a narrative only when Fill succeeds and returns non-empty
                    ' text.
                    If narrativeOutcome.Ok AndAlso narrativeOutcome.Text <> "" Then
                        preview("narrative") = narrativeOutcome.Text
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any narrative failure is logged and swallowed, and the result is returned without a
            ' narrative. This step can never turn a successful run into a failure.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.Narrative", "", Nothing)
        End Try
        Return result
    End Function

    ''' <summary>تشغيل القالب الخام قبل إلحاق كتلة السرد الاختيارية.</summary>
    Private Shared Function RunCore(ctx As VelratoReportStudioContext,
                                    json As JObject,
                                    token As Threading.CancellationToken) As VelratoReportRunResult
        ' Parsing comes first, so a malformed definition is reported as INVALID_DEFINITION even
        ' when the context is no longer valid.
        Dim parsed = VelratoReportDefinition.Parse(json)
        If Not parsed.Ok Then
            Return Failed("INVALID_DEFINITION", String.Join(" | ", parsed.Errors))
        End If

        ' The context is checked before any data source is touched.
        If ctx Is Nothing OrElse Not ctx.StillValid() Then
            Return Failed("DENIED", "السياق غير مصرح أو تغير المستخدم أو الشركة.")
        End If

        ' المصدر الأصيل: التقارير على قوائم الواجهة مباشرة بلا مجموعة بيانات وسيطة.
        If parsed.Definition.SourceKind = "catalog" Then
            ' Exceptions from the catalog runner map to result codes. Cancellation is rethrown so
            ' the caller sees it. Unauthorized access maps to DENIED, argument errors to
            ' INVALID_DEFINITION, and invalid-operation errors to UNAVAILABLE with their message.
            ' The final catch-all logs the exception and returns a generic message, so it must
            ' stay last.
            Try
                Return VelratoReportStudioCatalog.Run(ctx, parsed.Definition, token)
            Catch ex As OperationCanceledException
                Throw
            Catch ex As UnauthorizedAccessException
                Return Failed("DENIED", "مصدر التقرير غير متاح بصلاحيات الجلسة الحالية.")
            Catch ex As ArgumentException
                Return Failed("INVALID_DEFINITION", ex.Message)
            Catch ex As InvalidOperationException
                ' خطأ تحقّق صريح — ليس إخفاقًا نظاميًا.
                Return Failed("UNAVAILABLE", ex.Message)
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "ReportStudio.NativeCatalog", "", Nothing)
                Return Failed("REPORT_FAILED", "تعذر قراءة المصدر الأصيل للتقرير.")
            End Try
        End If

        If parsed.Definition.SourceKind = "analysis" Then
            ' Analysis and query sources return whatever their runners produce, without the catch
            ' mapping used for catalog sources.
            Return SilaReportStudioAnalysis.Run(ctx, parsed.Definition, token)
        End If

        If parsed.Definition.SourceKind = "query" Then
            Return VelratoReportStudioFreeQuery.Run(ctx, parsed.Definition, token)
        End If

        ' Every other source kind names a dataset registered under SourceKey.
        Dim dataset = VelratoReportDatasetRegistry.Find(parsed.Definition.SourceKey)
        If dataset Is Nothing Then
            Return Failed("UNKNOWN_DATASET", "مجموعة بيانات غير مسجلة: " & parsed.Definition.SourceKey)
        End If

        ' Archived-year reports are refused on web contexts and require a dataset that supports
        ' years.
        If parsed.Definition.YearsRequested Then
            If ctx.IsWeb Then Return Failed("DENIED", "تقارير السنوات المؤرشفة متاحة من سطح المكتب على جهاز سيلا فقط.")
            If Not dataset.SupportsYears Then Return Failed("INVALID_DEFINITION", "هذا المصدر يقرأ السنة الحالية فقط.")
        End If

        Dim metadata As SilaReportDatasetMetadata = Nothing
        Dim providerResult As SilaReportProviderResult = Nothing
        Dim providerProblems As New List(Of String)
        ' With no period these MinValue bounds are still passed to the loader and the years
        ' executor.
        Dim periodBounds = New KeyValuePair(Of Date, Date)(Date.MinValue, Date.MinValue)
        ' This copy is parsed from a deep clone of the JSON, so writing resolved dates into its
        ' Params leaves parsed.Definition untouched. parsed.Definition keeps its Period for
        ' validation and provenance.
        Dim materialized As VelratoReportDefinition = VelratoReportDefinition.Parse(CType(json.DeepClone(), JObject)).Definition

        ' The isolated scope sets the current user, program snapshot and branch while metadata is
        ' described and data is loaded. Using ends the scope even on the early Returns inside.
        Using SilaExecutionUserContext.BeginIsolatedScope()
            With SilaExecutionUserContext.Current
                .User = ctx.Actor.ToString(CultureInfo.InvariantCulture)
                .UserDr = ctx.UserRow
                If ctx.ProgramSnapshot IsNot Nothing Then
                    .ProgDt = ctx.ProgramSnapshot
                    ' The first row of the program snapshot is used as the program row, so a
                    ' supplied snapshot must contain at least one row.
                    .ProgDr = ctx.ProgramSnapshot.Rows(0)
                End If
                .CurrentBranchID = ctx.WorkBranch

                ' Metadata depends on the context. For year requests it is extended before
                ' validation, so year-specific fields and params are accepted.
                metadata = dataset.Describe(ctx)
                If parsed.Definition.YearsRequested Then metadata = SilaReportStudioYears.ExtendMetadata(metadata)
                Dim validationErrors As New List(Of String)
                ' The original definition, still carrying its Period, is the one validated. That
                ' is why the period keys are checked against the declared date params.
                If Not Validate(parsed.Definition, metadata, validationErrors) Then
                    Return Failed("INVALID_DEFINITION", String.Join(" | ", validationErrors))
                End If

                If parsed.Definition.Period IsNot Nothing Then
                    Dim ownFromDate As Date? = Nothing
                    ' The program year start is optional: any failure reading it is ignored and
                    ' Resolve receives Nothing.
                    Try
                        Dim programStart = SilaSchemaCatalog.GetProgramYearStartDate()
                        If programStart.HasValue Then ownFromDate = programStart.Value
                    Catch
                    End Try
                    ' The preset is resolved against the local date. The bounds are written back
                    ' as yyyy-MM-dd strings, and Period is cleared on the copy so the loader sees
                    ' only concrete params.
                    periodBounds = parsed.Definition.Period.Resolve(Date.Today, ownFromDate)
                    materialized.Params(parsed.Definition.Period.FromKey) =
                        periodBounds.Key.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                    materialized.Params(parsed.Definition.Period.ToKey) =
                        periodBounds.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                    materialized.Period = Nothing
                End If
                ' StrictDate reads the date_from and date_to params specifically. A start later
                ' than the end is rejected even when each date parses on its own.
                Dim fromDate = VelratoReportDefinition.StrictDate(materialized.Params, "date_from", validationErrors)
                Dim toDate = VelratoReportDefinition.StrictDate(materialized.Params, "date_to", validationErrors)
                If fromDate.HasValue AndAlso toDate.HasValue AndAlso fromDate.Value > toDate.Value Then
                    validationErrors.Add("بداية الفترة بعد نهايتها.")
                End If
                ' Errors from StrictDate or from the ordering check stop the run before any data
                ' is loaded.
                If validationErrors.Count > 0 Then Return Failed("INVALID_DEFINITION", String.Join(" | ", validationErrors))

                ' The loader appends its problems to the same list. That list is kept as
                ' providerProblems so an Invalid state with an empty message can still explain
                ' itself.
                If parsed.Definition.YearsRequested Then
                    providerResult = SilaReportStudioYears.Execute(ctx, dataset, materialized, metadata, periodBounds, token, validationErrors)
                Else
                    providerResult = dataset.Load(ctx, materialized, periodBounds, token, validationErrors)
                End If
                providerProblems = validationErrors
            End With
        End Using

        ' Only Denied, Unavailable and Invalid return early; any other provider state continues to
        ' materialization.
        Select Case providerResult.State
            Case SilaReportProviderState.Denied
                Return Failed("DENIED", providerResult.Message)
            Case SilaReportProviderState.Unavailable
                Return Failed("UNAVAILABLE", providerResult.Message)
            Case SilaReportProviderState.Invalid
                Return Failed("INVALID_DEFINITION",
                              If(String.IsNullOrEmpty(providerResult.Message) AndAlso providerProblems.Count > 0,
                                 String.Join(" | ", providerProblems),
                                 providerResult.Message))
        End Select

        ' Loading can take time, so validity is checked again. A result built under a session,
        ' user or company that has since changed is discarded.
        If Not ctx.StillValid() Then
            Return Failed("DENIED", "تغيّرت الصلاحيات أو الجلسة أو الشركة أثناء التنفيذ؛ أعد المحاولة.")
        End If

        Try
            ' Materialize receives parsed.Definition with its Period, validates it again, and may
            ' throw. Its own preview provenance is replaced below by this fuller object, which
            ' holds the resolved params.
            Dim report = Materialize(parsed.Definition, metadata, providerResult.Table, providerResult.Complete)

            ' بيان المنشأ والتنفيذ: المعاملات المحلولة للتقرير كما نُفّذ، وأساس اليوم.
            Dim provenance As New JObject From {
                New JProperty("resolved_params", materialized.Params.DeepClone()),
                New JProperty("date_basis", "local-today"),
                New JProperty("timezone", TimeZoneInfo.Local.Id)}
            ' The resolved dates recorded here match the dates written into the materialized
            ' params.
            If parsed.Definition.Period IsNot Nothing Then
                provenance("period_preset") = parsed.Definition.Period.Preset
                provenance("resolved_from") = periodBounds.Key.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                provenance("resolved_to") = periodBounds.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            End If
            ' Optional metadata on the provider table: the financial scope text is recorded in
            ' provenance and also shown as a validation message.
            If providerResult.Table.ExtendedProperties.ContainsKey("SilaFinancialScope") Then
                Dim scopeText = Convert.ToString(providerResult.Table.ExtendedProperties("SilaFinancialScope"), CultureInfo.InvariantCulture)
                provenance("financial_scope") = scopeText
                CType(report.Json("preview")("validation")("messages"), JArray).Add(scopeText)
            End If
            ' Fiscal years arrive as comma-separated integers, and empty entries are dropped. For
            ' example, "1,2," becomes the array [1, 2].
            If providerResult.Table.ExtendedProperties.ContainsKey("SilaFiscalYears") Then
                Dim years = Convert.ToString(providerResult.Table.ExtendedProperties("SilaFiscalYears"),
                                              CultureInfo.InvariantCulture)
                provenance("fiscal_years") = New JArray(years.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).
                    Select(Function(value) CInt(value)))
            End If
            report.Json("preview")("provenance") = provenance

            Return New VelratoReportRunResult With {.Ok = True,
                                                 .PreviewJson = report.Json,
                                                 .OutputTable = report.OutputTable,
                                                 .RawTable = providerResult.Table}
        Catch ex As Exception When TypeOf ex Is OverflowException OrElse
                                   TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is ArgumentException
            ' Only overflow, invalid-operation and argument exceptions become INVALID_RESULT; any
            ' other exception propagates. Materialize raises its own rejections as
            ' InvalidOperationException or ArgumentException, so they surface here with their
            ' message.
            Return Failed("INVALID_RESULT", "تعذر التحقق من بنية أو حسابات نتيجة التقرير: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A failed result carries only the code and message: no preview, output table or raw table.
    ''' </summary>
    Private Shared Function Failed(code As String, message As String) As VelratoReportRunResult
        Return New VelratoReportRunResult With {.Ok = False, .ErrorCode = code, .Message = message}
    End Function

    ''' <summary>
    ''' يحوّل «تعريف + جدول المصدر» إلى نتيجة مجسّدة محقّقة: التصفية والتعبيرات والتجميع
    ''' والترتيب والتقطيع والمجاميع. إذا كان المصدر غير مكتمل رُفض التجميع والرسم والحد
    ''' وتصفية الناتج، وحُجبت المجاميع. تُرجع النتيجة معلّمة بـ complete.
    ''' </summary>
    Public Shared Function Materialize(definition As VelratoReportDefinition,
                                       metadata As SilaReportDatasetMetadata,
                                       table As DataTable,
                                       providerComplete As Boolean) As SilaReportMaterialized
        ' Materialize is public and can be called without RunCore, so it repeats validation
        ' itself.
        Dim validationErrors As New List(Of String)
        If Not Validate(definition, metadata, validationErrors) Then
            Throw New InvalidOperationException(String.Join(" | ", validationErrors))
        End If
        ' A null table is an error, never an empty report.
        If table Is Nothing Then Throw New InvalidOperationException("مصدر التقرير غير متاح؛ لا يمكن اعتباره جدولًا فارغًا.")

        Dim notes As New List(Of String)
        ' Every declared dimension and measure must exist as a table column, even when the
        ' definition does not use it.
        For Each field In metadata.Dimensions.Concat(metadata.Measures)
            If Not table.Columns.Contains(field.Key) Then Throw New InvalidOperationException("حقل المصدر غير متاح: " & field.Key)
        Next
        Dim authorized = AuthorizedFields(metadata)

        ' الأعمدة المعروضة (مستثنية المخفية) والحسابية.
        Dim columns = definition.Columns.Where(Function(c) c.Visible).ToList()
        ' The output JSON uses visible columns only, but computed includes hidden expression
        ' columns so sorts, metrics and result filters can use them. Work is done on a copy of the
        ' source table, so the table RunCore returns as RawTable is never changed by added columns
        ' or bucket rewrites.
        Dim computed As Dictionary(Of String, VelratoReportExpression) =
            definition.Columns.Where(Function(c) c.Expression IsNot Nothing).ToDictionary(
                Function(c) c.Key, Function(c) c.Expression)

        ' نبدأ بنسخة من الجدول الخام ونزيد فيها أعمدة التعبير (للتقييم والتجميع).
        Dim frame As DataTable = table.Copy()

        ' التصفية المقرّرة على الصفوف، ثم تحويل المجموعات الزمنية.
        Dim filtered As List(Of DataRow) = SilaReportStudioFilters.ApplyRowFilters(frame, definition.Filters, authorized)
        ' Buckets are applied after row filters and before expressions and grouping, so groups
        ' form on the bucketed values.
        For Each column In definition.Columns
            If column.Bucket IsNot Nothing Then SilaReportStudioFilters.TransformBucket(filtered, column.Key, column.Bucket)
        Next

        ' احسب التعبيرات على الصفوف المصفّاة وأضفها كأعمدة.
        For Each kv In computed
            frame.Columns.Add(kv.Key, GetType(Decimal))
            For Each row As DataRow In filtered
                Dim value = kv.Value.Evaluate(row, notes)
                row(kv.Key) = If(value.HasValue, CObj(value.Value), DBNull.Value)
            Next
        Next

        ' With an incomplete source, grouping, charts, result filters and limits are refused. Each
        ' would summarize or rank truncated data. The throw reaches RunCore as INVALID_RESULT.
        If Not providerComplete AndAlso (definition.GroupBy.Count > 0 OrElse definition.ChartType IsNot Nothing) Then
            Throw New InvalidOperationException(
                "المصدر غير مكتمل؛ لا تُنتج مجموعات أو رسومًا تلخص جزءًا من البيانات. ضيّق الفترة أو المرشحات.")
        End If
        If Not providerComplete AndAlso (definition.Having.Count > 0 OrElse definition.Limit.HasValue) Then
            Throw New InvalidOperationException(
                "المصدر غير مكتمل؛ لا يصح حد أعلى ولا تصفية بعد التجميع على بيانات مبتورة. ضيّق الفترة أو المرشحات.")
        End If

        Dim shownGroups As List(Of List(Of DataRow)) = Nothing
        ' In the flat case a source-row list per output row is only needed when result filters or
        ' a limit can drop rows.
        Dim needGroupLists As Boolean = definition.Having.Count > 0 OrElse definition.Limit.HasValue
        Dim aggregated As DataTable
        If definition.GroupBy.Count > 0 Then
            ' The grouped path always fills shownGroups, in the same order as the rows of the
            ' aggregated table.
            aggregated = BuildGroupedTable(definition, metadata, filtered, computed, notes, shownGroups)
        Else
            aggregated = BuildFlatTable(definition, filtered, computed, notes)
            If needGroupLists Then
                ' Each flat output row comes from one filtered row in the same order, so index i
                ' of shownGroups matches output row i.
                shownGroups = New List(Of List(Of DataRow))
                For Each row As DataRow In filtered
                    shownGroups.Add(New List(Of DataRow) From {row})
                Next
            End If
        End If

        Dim rows As List(Of DataRow) = aggregated.AsEnumerable().ToList()

        ' خريطة أنواع الأعمدة.
        Dim typeMap = BuildTypeMap(definition, metadata)

        ' الترتيب ثم الحد: أول N بعد الترتيب، والمجاميع المعروضة والملخص تطابق صفوفًا واحدة.
        ' صفوف المجموعات المعروضة (عند وجوب الحدّ) لتُغذى المجاميع والملخص بها لا بالكل.
        Dim preRows As Integer = rows.Count
        ' groupOf links each output row to the source rows behind it by position. This relies on
        ' the aggregated rows and shownGroups being built in the same order.
        Dim groupOf As Dictionary(Of DataRow, List(Of DataRow)) = Nothing
        If shownGroups IsNot Nothing Then
            groupOf = New Dictionary(Of DataRow, List(Of DataRow))()
            For displayIndex = 0 To rows.Count - 1
                groupOf(rows(displayIndex)) = shownGroups(displayIndex)
            Next
        End If
        ' The order is result filters, then sort, then limit. The limit counts rows that survive
        ' the result filters.
        SilaReportStudioFilters.ApplyResultFilters(rows, Nothing, definition.Having, typeMap)
        ApplySort(definition, rows)
        Dim totalBeforeLimit As Integer = rows.Count
        Dim limited = False
        ' TakeFirst reports whether it actually removed rows.
        If definition.Limit.HasValue Then limited = SilaReportStudioFilters.TakeFirst(rows, Nothing, definition.Limit.Value)
        ' Totals normally cover every filtered source row. When result filters or the limit
        ' dropped output rows, totals cover only the source rows behind the rows still shown. For
        ' example, with 10 groups and a limit of 3, totals cover the members of the 3 kept groups.
        Dim totalsScope As IEnumerable(Of DataRow) = filtered
        If (limited OrElse rows.Count <> preRows) AndAlso groupOf IsNot Nothing Then
            totalsScope = rows.SelectMany(Function(shown) groupOf(shown)).ToList()
        End If
        ' The table is rebuilt in sorted and limited order, so OutputTable matches the preview
        ' order and excludes dropped rows.
        Dim preferredTable As DataTable = aggregated.Clone()
        For Each shown As DataRow In rows
            preferredTable.ImportRow(shown)
        Next
        aggregated = preferredTable
        rows = aggregated.AsEnumerable().ToList()

        Dim complete As Boolean = providerComplete

        Dim previewRows As List(Of DataRow) = If(rows.Count <= PreviewRowCap, rows,
                                                 rows.Take(PreviewRowCap).ToList())

        Dim outColumns As New JArray()
        ' Caption fallback order: the column caption, then the metric caption, then the field
        ' caption, then the key itself.
        For Each column In columns
            Dim type As String = Nothing
            typeMap.TryGetValue(column.Key, type)
            Dim title = column.Caption
            Dim metricDef = definition.Metrics.FirstOrDefault(Function(m) m.Key = column.Key)
            If String.IsNullOrWhiteSpace(title) AndAlso metricDef IsNot Nothing Then title = metricDef.Caption
            If String.IsNullOrWhiteSpace(title) AndAlso authorized.ContainsKey(column.Key) Then title = authorized(column.Key).Caption
            If String.IsNullOrWhiteSpace(title) Then title = column.Key
            outColumns.Add(New JObject From {
                New JProperty("key", column.Key),
                New JProperty("caption", title),
                New JProperty("type", If(type, "text"))
            })
        Next

        Dim outRows As New JArray()
        For Each row As DataRow In previewRows
            Dim cells As New JObject()
            For Each column In columns
                ' Cells are read from the output table, so a key missing from it would throw.
                ' Validation ensures every column is declared.
                cells(column.Key) = CellToken(row, column.Key, computed.ContainsKey(column.Key), typeMap)
            Next
            outRows.Add(cells)
        Next

        ' Each chart series is checked for a compatible basis, such as a single currency or unit,
        ' across all filtered rows. A failure throws ArgumentException, which RunCore turns into
        ' INVALID_RESULT.
        If definition.ChartType IsNot Nothing Then
            For Each key In definition.ChartValueKeys
                If Not SilaReportStudioPolicy.AggregateCompatible(
                    New SilaReportMetric With {.Key = key, .Aggregate = SilaReportAggregate.None},
                    definition, metadata, filtered, notes) Then
                    Throw New ArgumentException("المخطط لا يقارن عملات أو وحدات مختلفة بلا أساس موحد: " & key)
                End If
            Next
        End If

        Dim totals As New JObject()
        ' Only real aggregates get totals. A total is null when the source is incomplete or the
        ' policy rejects combining the rows. Numbers are emitted as strings through NumericJson.
        If definition.ShowTotals Then
            For Each metric In definition.Metrics
                If metric.Aggregate <> SilaReportAggregate.None Then
                    totals(metric.Key) = If(complete AndAlso SilaReportStudioPolicy.AggregateCompatible(metric, definition, metadata, totalsScope, notes), NumericJson(ComputeAggregate(metric, totalsScope, computed, notes)), JValue.CreateNull())
                End If
            Next
        End If

        Dim finalNotes As New List(Of String)
        ' Messages are ordered as incompleteness, then the limit, then distinct evaluation notes.
        If Not complete Then finalNotes.Add("مجموعة البيانات غير مكتملة من المصدر؛ حُجبت المجاميع حتى اكتمال المصدر.")
        If limited Then finalNotes.Add("حد العرض أبقى أول " & definition.Limit.Value.ToString(CultureInfo.InvariantCulture) &
                                       " من " & totalBeforeLimit.ToString(CultureInfo.InvariantCulture) &
                                       " صفًا بعد الترتيب؛ المجاميع أسفل الجدول تغطي الصفوف المعروضة فقط.")
        If notes.Count > 0 Then finalNotes.AddRange(notes.Distinct())

        ' The state is unverified when the source is incomplete or any note was raised while
        ' filtering, evaluating or aggregating. The limit message alone does not change the state.
        Dim validationState = If(Not complete OrElse notes.Count > 0, "unverified", "verified")

        Dim validation As New JObject From {
            New JProperty("state", validationState),
            New JProperty("messages", New JArray(finalNotes.Distinct().
            Select(Function(n) n)))}
        Dim preview As New JObject From {
            New JProperty("columns", outColumns),
            New JProperty("rows", outRows),
            New JProperty("totals", totals),
            New JProperty("row_count", rows.Count)}
        ' The limited and rows_before_limit fields appear only when a limit is defined, even if it
        ' removed nothing.
        If definition.Limit.HasValue Then
            preview("limited") = limited
            preview("rows_before_limit") = totalBeforeLimit
        End If
        preview("complete") = complete
        ' The timestamp uses local time with no offset.
        preview("generated_at") = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        preview("validation") = validation
        ' This provenance is replaced by RunCore when called from there.
        If definition.Period IsNot Nothing Then
            preview("provenance") = New JObject From {
                New JProperty("period_preset", definition.Period.Preset),
                New JProperty("from_key", definition.Period.FromKey),
                New JProperty("to_key", definition.Period.ToKey),
                New JProperty("date_basis", "local-today")}
        End If
        For Each limitation In metadata.Notes
            notes.Add(limitation)
        Next

        Dim doc As New JObject()
        ' The definition is echoed as a deep clone of its raw JSON, or as an empty object when
        ' none was kept.
        doc("definition") = If(definition.Raw IsNot Nothing, definition.Raw.DeepClone(), New JObject())
        doc("preview") = preview
        doc("source_notes") = New JArray(metadata.Notes.Select(Function(n) n))

        Return New SilaReportMaterialized With {.Json = doc,
                                                .OutputTable = aggregated}
    End Function

    ''' <summary>ينشئ جدولًا غير مجمّع: أعمدة العرض مع أعمدة الحساب.</summary>
    Private Shared Function BuildFlatTable(definition As VelratoReportDefinition,
                                           rows As List(Of DataRow),
                                           computed As Dictionary(Of String, VelratoReportExpression),
                                           notes As List(Of String)) As DataTable
        ' All columns are typed Object, and a key that appears twice creates only one column. Each
        ' source row yields one output row. Expression cells are re-evaluated through CellValue,
        ' so their notes are recorded again. Plain keys missing from the source stay DBNull.
        Dim table As New DataTable("studio_output")
        For Each c In definition.Columns
            If Not table.Columns.Contains(c.Key) Then table.Columns.Add(c.Key, GetType(Object))
        Next
        For Each row In rows
            Dim newRow = table.NewRow()
            For Each column In definition.Columns
                If column.Expression IsNot Nothing Then
                    newRow(column.Key) = CellValue(row, column.Key, computed, notes)
                ElseIf row.Table.Columns.Contains(column.Key) Then
                    newRow(column.Key) = row(column.Key)
                End If
            Next
            table.Rows.Add(newRow)
        Next
        Return table
    End Function

    ''' <summary>ينشئ جدول تقرير مجمّع على المجموعات.</summary>
    Private Shared Function BuildGroupedTable(definition As VelratoReportDefinition,
                                              metadata As SilaReportDatasetMetadata,
                                              rows As List(Of DataRow),
                                              computed As Dictionary(Of String, VelratoReportExpression),
                                              notes As List(Of String),
                                              Optional ByRef groupRows As List(Of List(Of DataRow)) = Nothing) As DataTable
        ' Groups are keyed by the typed values of the GroupBy fields. The order list keeps groups
        ' in order of first appearance, which makes output order stable before sorting. An empty
        ' row list produces a table with columns but no rows.
        Dim groups As New Dictionary(Of VelratoReportTypedKey, List(Of DataRow))()
        Dim order As New List(Of VelratoReportTypedKey)()
        For Each row In rows
            Dim key = New VelratoReportTypedKey(row, definition.GroupBy)
            Dim existing As List(Of DataRow) = Nothing
            If Not groups.TryGetValue(key, existing) Then
                groups.Add(key, New List(Of DataRow)())
                order.Add(key)
                existing = groups(key)
            End If
            existing.Add(row)
        Next

        ' groupRows is replaced on every call and gets one entry per output row, in output order.
        groupRows = New List(Of List(Of DataRow))()
        Dim table As New DataTable("studio_output")
        For Each g In definition.GroupBy
            table.Columns.Add(g, GetType(Object))
        Next
        For Each column In definition.Columns
            If Not table.Columns.Contains(column.Key) Then table.Columns.Add(column.Key, GetType(Object))
        Next

        For Each key In order
            Dim memberRows = groups(key)
            groupRows.Add(memberRows)
            Dim newRow = table.NewRow()
            For i = 0 To definition.GroupBy.Count - 1
                ' Group key values are copied from the group's first row; all members share them
                ' by construction.
                newRow(definition.GroupBy(i)) = If(memberRows(0).Table.Columns.Contains(definition.GroupBy(i)), CObj(memberRows(0)(definition.GroupBy(i))), CObj(DBNull.Value))
            Next
            For Each metric In definition.Metrics
                ' Aggregates are written only for metrics whose key is a table column. A group the
                ' policy rejects, for example for mixed units, gets a null instead of a misleading
                ' figure.
                If metric.Aggregate <> SilaReportAggregate.None AndAlso table.Columns.Contains(metric.Key) Then
                    If SilaReportStudioPolicy.AggregateCompatible(metric, definition, metadata, memberRows, notes) Then
                        Dim value = ComputeAggregate(metric, memberRows, computed, notes)
                        newRow(metric.Key) = If(value.HasValue, CObj(value.Value), DBNull.Value)
                    Else
                        newRow(metric.Key) = DBNull.Value
                    End If
                End If
            Next
            table.Rows.Add(newRow)
        Next
        Return table
    End Function

    ''' <summary>يرتب بواسطة الترتيب المقرر، ترتيبًا آمنًا للنوعية.</summary>
    Private Shared Sub ApplySort(definition As VelratoReportDefinition, rows As List(Of DataRow))
        ' Sort keys are compared in priority order. A key missing from either row is skipped, and
        ' desc negates the comparison. List.Sort is not stable, so rows equal on every key have no
        ' guaranteed relative order.
        If definition.Sort.Count = 0 Then Return
        Dim comparer As VelratoReportValueComparer = VelratoReportValueComparer.Instance
        rows.Sort(Function(a, b)
                      For Each item In definition.Sort
                          If a.Table.Columns.Contains(item.Item1) AndAlso
                             b.Table.Columns.Contains(item.Item1) Then
                              Dim direction = comparer.Compare(a(item.Item1), b(item.Item1))
                              If item.Item2 = "desc" Then direction = -direction
                              If direction <> 0 Then Return direction
                          End If
                      Next
                      Return 0
                  End Function)
    End Sub

    ''' <summary>يحسب مقياسًا.</summary>
    Public Shared Function ComputeAggregate(metric As SilaReportMetric,
                                            rows As IEnumerable(Of DataRow),
                                            computed As Dictionary(Of String, VelratoReportExpression),
                                            notes As List(Of String)) As Decimal?
        ' The rows are listed once, because each case may enumerate them again.
        Dim materialized As List(Of DataRow) = rows.ToList()
        Select Case metric.Aggregate
            Case SilaReportAggregate.None
                Return Nothing
            ' Count counts rows whose value is present: expression keys count rows where the
            ' expression evaluates to a value, and other keys count non-null cells.
            Case SilaReportAggregate.Count
                Dim n = 0D
                For Each row In materialized
                    If HasValue(row, metric.Key, computed) Then n += 1D
                Next
                Return n
            Case SilaReportAggregate.Distinct
                ' Distinct compares raw values through type-prefixed keys. Decimal 1 and string
                ' "1" become "d:1" and "s:1" and stay distinct, while Decimal 1.50 and 1.5 both
                ' become "d:1.5".
                Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
                For Each row In materialized
                    Dim value As Object = RawValue(row, metric.Key)
                    If value IsNot Nothing AndAlso Not IsDBNull(value) Then seen.Add(InvariantKey(value))
                Next
                Return CDec(seen.Count)
            Case SilaReportAggregate.Sum, SilaReportAggregate.Min, SilaReportAggregate.Max
                ' Null or non-numeric rows are skipped. If no row has a value the result is null,
                ' not zero. Decimal addition can throw OverflowException on very large sums.
                Dim best As Decimal? = Nothing
                For Each row In materialized
                    Dim value = NumericOf(row, metric.Key, computed, notes)
                    If value.HasValue Then
                        If Not best.HasValue Then
                            best = value.Value
                        Else
                            Select Case metric.Aggregate
                                Case SilaReportAggregate.Sum
                                    best = best.Value + value.Value
                                Case SilaReportAggregate.Min
                                    best = If(value.Value < best.Value, value.Value, best.Value)
                                Case Else
                                    best = If(value.Value > best.Value, value.Value, best.Value)
                            End Select
                        End If
                    End If
                Next
                Return best
            Case SilaReportAggregate.WeightedAverage
                ' Rows missing either the value or the weight are ignored. For example, value 10
                ' with weight 1 and value 20 with weight 3 give (10 + 60) / 4 = 17.5.
                Dim sumWeight As Decimal = 0
                Dim sumValue As Decimal = 0
                For Each row In materialized
                    Dim value = NumericOf(row, metric.Key, computed, notes)
                    Dim weight = NumericOf(row, metric.WeightKey, computed, notes)
                    If value.HasValue AndAlso weight.HasValue Then
                        sumValue += value.Value * weight.Value
                        sumWeight += weight.Value
                    End If
                Next
                ' A zero total weight, including when no row qualified, yields null plus a note
                ' instead of a divide error.
                If sumWeight = 0 Then
                    notes.Add("متوسط موزون بوزن صفري: النتيجة فارغة وليست صفرًا.")
                    Return Nothing
                End If
                Return sumValue / sumWeight
        End Select
        Return Nothing
    End Function

    ''' <summary>هل يملك الصف قيمة صالحة للمقياس المجمّع (فراغ = غياب الأصل).</summary>
    Private Shared Function HasValue(row As DataRow, key As String,
                                     computed As Dictionary(Of String, VelratoReportExpression)) As Boolean
        ' Expression keys are evaluated with a throwaway notes list, so counting never adds notes.
        ' A key that is neither an expression nor a column counts as absent.
        Dim expression As VelratoReportExpression = Nothing
        If computed.TryGetValue(key, expression) Then
            Return expression.Evaluate(row, New List(Of String)).HasValue
        End If
        If Not row.Table.Columns.Contains(key) Then Return False
        Dim value = row(key)
        Return value IsNot Nothing AndAlso Not IsDBNull(value)
    End Function

    ''' <summary>القيمة الخام من الصف.</summary>
    Private Shared Function RawValue(row As DataRow, key As String) As Object
        ' A missing column reads as DBNull, so absent fields behave like empty cells.
        If Not row.Table.Columns.Contains(key) Then Return DBNull.Value
        Return row(key)
    End Function

    ''' <summary>عددي من قيمة خام بقراءة ثابتة وإشعار على غير الرقمي.</summary>
    Private Shared Function ToDecimalOrNull(value As Object, key As String, notes As List(Of String)) As Decimal?
        ' Any conversion failure adds a note and yields null. For example, "abc" in a numeric
        ' field gives a note and null; it does not stop the report.
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Try
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            notes.Add("قيمة غير رقمية في: " & key)
            Return Nothing
        End Try
    End Function

    ''' <summary>مفتاح متمايز ثابت الأساس من قيمة خام، مسبوق بنوع القيمة.</summary>
    Private Shared Function InvariantKey(value As Object) As String
        ' Each key is prefixed with its type so equal-looking values of different types stay
        ' apart. G29 drops trailing zeros. Dates keep full tick precision. Types other than
        ' Decimal, Long and Date, including Integer, fall through to the string form.
        If TypeOf value Is Decimal Then
            Return "d:" & CDec(value).ToString("G29", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is Long Then
            Return "l:" & CLng(value).ToString(CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is Date Then
            Return "t:" & CDate(value).ToString("yyyy-MM-ddTHH:mm:ss.fffffff", CultureInfo.InvariantCulture)
        End If
        Return "s:" & Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>عددي لحقل من صف، محسوبًا إن كان تعبيرًا.</summary>
    Private Shared Function NumericOf(row As DataRow, key As String,
                                      computed As Dictionary(Of String, VelratoReportExpression),
                                      notes As List(Of String)) As Decimal?
        ' Expression keys are evaluated on the row, and their notes go to the shared list.
        ' Everything else is converted from the raw cell.
        Dim expression As VelratoReportExpression = Nothing
        If computed IsNot Nothing AndAlso computed.TryGetValue(key, expression) Then
            Return expression.Evaluate(row, notes)
        End If
        Return ToDecimalOrNull(RawValue(row, key), key, notes)
    End Function

    ''' <summary>قيمة خلية: حسابية أو خام.</summary>
    Private Shared Function CellValue(row As DataRow, key As String,
                                      computed As Dictionary(Of String, VelratoReportExpression),
                                      notes As List(Of String)) As Object
        ' Expression keys are evaluated again here rather than read from the added frame column. A
        ' null result becomes DBNull.
        Dim expression As VelratoReportExpression = Nothing
        If computed.TryGetValue(key, expression) Then
            Dim value = expression.Evaluate(row, notes)
            Return If(value.HasValue, CObj(value.Value), DBNull.Value)
        End If
        Return RawValue(row, key)
    End Function

    ''' <summary>قيمة JSON لخلية: رقمية للأعمدة الحسابية والرقمية، وتاريخ أو نص لغيرها.</summary>
    Private Shared Function CellToken(row As DataRow, key As String,
                                      isComputed As Boolean,
                                      typeMap As Dictionary(Of String, String)) As JToken
        ' Expression columns and number-typed columns are converted to decimal strings. Conversion
        ' notes are discarded, so a non-numeric cell shows as null. Dates keep only the date part,
        ' and everything else becomes invariant text.
        Dim value = row(key)
        If value Is Nothing OrElse IsDBNull(value) Then Return JValue.CreateNull()
        If isComputed Then Return NumericJson(ToDecimalOrNull(value, key, New List(Of String)))
        Dim declared As String = Nothing
        If typeMap.TryGetValue(key, declared) AndAlso declared = "number" Then
            Return NumericJson(ToDecimalOrNull(value, key, New List(Of String)))
        End If
        If TypeOf value Is Date Then
            Return New JValue(CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        End If
        Return New JValue(Convert.ToString(value, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>خريطة أنواع مفتاح → نوع: الحقول المصرح بها، والأعمدة الحسابية رقمية.</summary>
    Private Shared Function BuildTypeMap(definition As VelratoReportDefinition,
                                         metadata As SilaReportDatasetMetadata) As Dictionary(Of String, String)
        ' Types start from the dataset's fields, with dimensions winning on duplicate keys.
        ' Expression columns become number and bucketed columns become text; bucket is applied
        ' last, so it wins if a column has both.
        Dim result As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each field In metadata.Dimensions.Concat(metadata.Measures)
            If Not result.ContainsKey(field.Key) Then result.Add(field.Key, field.Type)
        Next
        For Each column In definition.Columns
            If column.Expression IsNot Nothing Then result(column.Key) = "number"
            If column.Bucket IsNot Nothing Then result(column.Key) = "text"
        Next
        Return result
    End Function

    ''' <summary>
    ''' Numbers are written as JSON strings in G29 form to keep decimal precision, so 2.50 becomes
    ''' "2.5". A missing value becomes JSON null.
    ''' </summary>
    Public Shared Function NumericJson(value As Decimal?) As JToken
        If Not value.HasValue Then Return JValue.CreateNull()
        Return New JValue(value.Value.ToString("G29", CultureInfo.InvariantCulture))
    End Function

End Class
